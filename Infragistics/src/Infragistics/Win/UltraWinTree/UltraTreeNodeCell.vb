Imports System.ComponentModel
Imports System.Text
Imports System.Security.Permissions


Imports Infragistics.Win.UltraWinTree.Serialization
Imports Infragistics.Shared.Serialization

Namespace Infragistics.Win.UltraWinTree
    ''' <summary>
    ''' Sub-object of a node that represents that value of a specific cell in a <see cref="UltraTree"/>. It provides the ability to change the attributes of the cell and define the value of the cell.
    ''' </summary>
    <Serializable()> _
    Public Class UltraTreeNodeCell
        Inherits Infragistics.Shared.KeyedSubObjectBase

        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

        Private _column As UltraTreeNodeColumn = Nothing

        Private appearanceHolder As AppearanceHolder = Nothing
        Private _editor As EmbeddableEditorBase = Nothing
        Private _editorControl As System.Windows.Forms.Control = Nothing
        Private editorControlName As String = Nothing
        Private _node As UltraTreeNode = Nothing
        Private cellValue As Object = Nothing

        Private _editorContext As Int32 = -1

        ''' <summary>
        ''' Node and column stay Nothing here. Value, Text, Key and UIElement need both to be set,
        ''' for example through InitNodeAndColumn.
        ''' </summary>
        Public Sub New()
        End Sub

        Friend Sub New(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
            Me._node = node
            Me._column = column
        End Sub

#Region " Appearance "

        ''' <summary>
        ''' Gets or sets the Appearance attributes associated to the Cell
        ''' </summary>
        Public Property Appearance() As AppearanceBase
            Get
                ' The holder is created on first read and hooked to SubObjectPropChanged, so
                ' appearance edits are forwarded up through this cell.
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The holder is attached to the tree's Appearances only once the cell can reach
                ' the control through its column. Until then, every read tries again.
                If Me.appearanceHolder.Collection Is Nothing Then
                    If Not Me.Control Is Nothing Then
                        Me.appearanceHolder.Collection = Me.Control.Appearances
                    End If
                End If

                Return Me.appearanceHolder.Appearance
            End Get

            Set(ByVal Value As AppearanceBase)
                If Me.appearanceHolder Is Nothing Then
                    Me.appearanceHolder = New AppearanceHolder
                    AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' This is a reference comparison, so assigning the same appearance object again
                ' raises no change notification.
                If Not Value Is Me.appearanceHolder.Appearance Then
                    Me.appearanceHolder.Appearance = Value
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns true if the Appearance property is set to a non-default value.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' Unlike the Appearance getter, this never creates the holder, so it can be
                ' checked without allocating one.
                Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeAppearance() As Boolean
            Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the Appearance property to empty.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' Reset clears the holder's settings but keeps the holder and its event hook.
            If Me.HasAppearance Then
                Me.appearanceHolder.Reset()
            End If
        End Sub

#End Region ' Appearance

#Region " Column "

        ''' <summary>
        ''' Identifies the <see cref="UltraTreeNodeColumn"/> for this <b>UltraTreeNodeCell</b>
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property Column() As UltraTreeNodeColumn
            Get
                Return Me._column
            End Get
        End Property
        Private Sub ResetColumn()
            Me._column = Nothing
        End Sub

#End Region ' Column

#Region " Editor "

        ''' <summary>
        ''' Returns or sets the <see cref="EmbeddableEditorBase"/> derived editor object that will be used in edit mode (when the user clicks over the cell).
        ''' </summary>
        <Browsable(False)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Editor() As EmbeddableEditorBase
            Get
                Return Me._editor
            End Get

            Set(ByVal Value As EmbeddableEditorBase)
                If Value IsNot Me._editor Then
                    Me._editor = Value
                    Me.NotifyPropChange(PropertyIds.Editor)
                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeEditor() As Boolean
            Return Not Me._editor Is Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditor()
            Me.Editor = Nothing
        End Sub

#End Region ' Editor

#Region " EditorControl "

        Public Property EditorControl() As System.Windows.Forms.Control
            Get
                Dim tree As UltraTree = Me.Control

                ' A deserialized cell only has the control's name. The lookup is deferred until
                ' the tree has finished initializing and is not disposing or disposed.
                If Nothing Is Me._editorControl AndAlso _
                   Not Me.editorControlName Is Nothing AndAlso _
                    Not Nothing Is tree AndAlso Not tree.Initializing AndAlso Not tree.Disposing AndAlso tree.IsDisposed = False Then

                    Try
                        ' The assert covers walking the container's controls. If the permission is
                        ' refused, the SecurityException is swallowed, the name is kept, and the
                        ' lookup runs again on the next read.
                        Dim perm As New UIPermission(UIPermissionWindow.AllWindows)
                        perm.Assert()

                        Dim container As System.Windows.Forms.Control = tree.EditorControlContainer
                        Dim ctl As System.Windows.Forms.Control = Nothing

                        If Not Nothing Is container Then
                            ctl = Utilities.FindContainedControlByName(container, Me.editorControlName)
                        End If

                        ' A control found by name is accepted only if it supplies an editor;
                        ' otherwise the field stays Nothing.
                        If TypeOf ctl Is IProvidesEmbeddableEditor Then
                            Me._editorControl = ctl
                        End If

                        ' The name is cleared after one attempt whether or not a matching control
                        ' was found, so a missing control is not searched for again.
                        Me.editorControlName = Nothing
                    Catch ex As System.Security.SecurityException
                    End Try

                End If

                Return Me._editorControl
            End Get

            Set(ByVal Value As System.Windows.Forms.Control)
                If Value IsNot Me._editorControl Then
                    ' Nothing is allowed and clears the editor control. Any other value must
                    ' implement IProvidesEmbeddableEditor.
                    If Not Nothing Is Value AndAlso Not TypeOf Value Is IProvidesEmbeddableEditor Then
                        Throw New ArgumentException(SR.GetString("LER_Exception_ControlMustImplementIProvidesEmbeddableEditor"))
                    End If
                    Me._editorControl = Value
                    ' Clearing the pending name stops a later get from replacing the explicitly
                    ' set control with the one named in serialized data.
                    Me.editorControlName = Nothing

                    Me.NotifyPropChange(PropertyIds.EditorControl)

                End If
            End Set
        End Property

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeEditorControl() As Boolean
            Return Not Me._editorControl Is Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetEditorControl()
            Me.EditorControl = Nothing
        End Sub

#End Region ' EditorControl

#Region "EditorResolved"

        <Browsable(False), _
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EditorResolved() As EmbeddableEditorBase
            Get
                Dim retVal As EmbeddableEditorBase = Nothing
                ' Precedence is the explicit Editor, then the editor of EditorControl, then the
                ' column's resolved settings. For example, with no Editor and an EditorControl
                ' set, the control's editor wins even if the column has one.
                If Me.ShouldSerializeEditor() Then
                    retVal = Me._editor
                ElseIf Me.ShouldSerializeEditorControl() Then
                    ' TryCast yields a value here because both the setter and the name lookup only
                    ' ever store controls that implement IProvidesEmbeddableEditor.
                    Dim p As IProvidesEmbeddableEditor = TryCast(Me.EditorControl, IProvidesEmbeddableEditor)
                    retVal = p.Editor
                Else
                    retVal = Me._column.SettingsResolved.Editor
                End If
                Return retVal
            End Get
        End Property

#End Region ' EditorResolved

        <MergableProperty(False)> _
        Public Overrides Property Key() As String
            Get
                ' The key is always the column's key.
                Return _column.Key
            End Get
            Set(ByVal value As String)
                Throw New System.NotSupportedException(SR.GetString("LD_Exception_UltraTreeNodeCell_CannotSetKey"))
            End Set
        End Property

#Region " Node "

        ''' <summary>
        ''' Identifies the Node for this cell.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <Browsable(False)> _
        Public ReadOnly Property Node() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property
        Private Sub ResetNode()
            Me._node = Nothing
        End Sub

#End Region ' Node

        Public ReadOnly Property Text() As String
            Get
                ' Text and Value are held by the node per column, not in this cell, so both need
                ' node and column to be set.
                Return _node.GetCellText(_column)
            End Get
        End Property


#Region " Value "

        ''' <summary>
        ''' Gets or sets the value of the cell.
        ''' </summary>
        ''' <remarks>
        ''' <para class="note">Note: A cell can't have both., a Value and Text set for the cell, but not both. If the value is set, the displayed value (Text) represents string representation of the specified value.</para>
        ''' </remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Value() As Object
            Get
                Return Me._node.GetCellValue(Me._column)
            End Get

            Set(ByVal val As Object)
                Me._node.SetCellValue(Me._column, val)
            End Set

        End Property

        ''' <summary>
        ''' Returns true if the Value property needs to be serialized.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Function ShouldSerializeValue() As Boolean
            ' Only the locally stored value counts. SetValue on a bound cell writes to the data
            ' source and leaves this field untouched.
            Return Not Me.cellValue Is Nothing
        End Function

        ''' <summary>
        ''' Resets the value of the Value property.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetValue()
            Me.cellValue = Nothing
        End Sub

        ''' <summary>
        ''' Returns the locally stored value without consulting the node.
        ''' </summary>
        Friend Function GetValue() As Object
            Return Me.cellValue
        End Function

#End Region

#Region " UIElement "

        ''' <summary>
        ''' Returns the <see cref="Infragistics.Win.UltraWinTree.UltraTreeNodeCellUIElement"/> associated with this <b>UltraTreeNodeCell</b>. Returns null if the cell is not visible or it has never been rendered.
        ''' </summary>
        Public ReadOnly Property UIElement() As UltraTreeNodeCellUIElement
            Get
                ' The node has no element when it has not been rendered or is not visible, and
                ' then neither does the cell.
                Dim nodeElement As TreeNodeUIElement = _node.UIElement

                If Nothing Is nodeElement Then
                    Return Nothing
                End If

                Return TryCast(nodeElement.GetDescendant(GetType(UltraTreeNodeCellUIElement), Me), UltraTreeNodeCellUIElement)

            End Get
        End Property

#End Region ' UIElement

#Region " IsBound "
        ''' <summary>
        ''' Returns true if the cell is bound to a property in a data source. False, otherwise.
        ''' </summary>
        Friend ReadOnly Property IsBound() As Boolean
            Get
                Return Me._node.IsBound(Me._column)
            End Get

        End Property

#End Region ' IsBound
#Region " EditorContext "

        Friend Property EditorContext() As Int32
            Get
                Return Me._editorContext
            End Get
            Set(ByVal Value As Int32)
                Me._editorContext = Value
            End Set
        End Property

#End Region ' EditorContext

#Region " Control "
        ' Return the tree control off of the column

        Friend ReadOnly Property Control() As UltraTree
            Get
                ' Returns Nothing when the column is unset, for example after Reset. The
                ' Appearance and EditorControl getters rely on this to skip tree-dependent work.
                If Me._column Is Nothing Then
                    Return Nothing
                End If

                Return Me._column.Control

            End Get
        End Property


#End Region ' Control

#Region " Reset "

        ''' <summary>
        ''' Resets all the properties of the cell to their default value.
        ''' </summary>
        Public Overloads Sub Reset()
            ' Node and column are cleared first, so the resets that follow run without a tree. The
            ' setters they go through still raise change notifications when a value was set.
            Me.ResetNode()
            Me.ResetColumn()
            Me.ResetAppearance()
            Me.ResetEditor()
            Me.ResetEditorControl()
            Me.ResetValue()
            Me.ResetKey()
            Me.ResetTag()
        End Sub

#End Region ' Reset

#Region " ShouldSerialize "

        ''' <summary>
        ''' Returns true if any of the property settings for the cell have been changed from their default values.
        ''' </summary>
        Public Function ShouldSerialize() As Boolean
            ' Key and Tag are not considered here, although ISerializable_GetObjectData also
            ' writes them.
            Return Me.ShouldSerializeAppearance() OrElse _
                Me.ShouldSerializeEditor() OrElse _
                Me.ShouldSerializeEditorControl() OrElse _
                Me.ShouldSerializeValue()
        End Function

#End Region ' ShouldSerialize

#Region " Private "

        ''' <summary>
        ''' Points the cell at its owner without hooking events or raising notifications.
        ''' </summary>
        Friend Sub InitNodeAndColumn(ByVal node As UltraTreeNode, ByVal column As UltraTreeNodeColumn)
            Me._node = node
            Me._column = column
        End Sub

#Region " Friend SetValue "

        Friend Sub SetValue(ByVal newVal As Object)
            ' A bound cell writes through the property descriptor to the node's list object and
            ' leaves the local value untouched. An unbound cell stores the value locally, which is
            ' what ShouldSerializeValue and GetValue read.
            If Not Me._node Is Nothing AndAlso _
                Not Me.Column Is Nothing AndAlso _
                Me._node.IsBound(Me.Column) Then

                Dim pd As System.ComponentModel.PropertyDescriptor = Me._node.GetBoundPropertyDescriptor(Me.Column)
                pd.SetValue(Me._node.listObject, newVal)

            Else
                Me.cellValue = newVal

            End If

            ' Raised in both branches, so listeners see the change whether or not the cell is
            ' bound.
            Me.NotifyPropChange(PropertyIds.Value)
        End Sub

#End Region ' Friend SetValue

#Region " Private SubObjectPropChangeHandler "

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Appearance changes are re-raised as a Cells change carrying the original info, so
            ' listeners can tell which sub-object changed.
            Me.NotifyPropChange(PropertyIds.Cells, propChangeInfo)
        End Sub

#End Region ' Private SubObjectPropChangeHandler

#End Region ' Private Methods

#Region "IDeserialization Interface"

#Region " ISerializationObjectData Implementations"

        ''' <summary>
        ''' Entries written here are read back by name in the protected constructor, so the two
        ''' lists must be kept in step.
        ''' </summary>
        Private Sub ISerializable_GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            ' Appearance property
            '
            If Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.ShouldSerialize() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
            End If


            ' Editor Property - no need to serialize it anymore since we're now serializing
            ' the EditorControlName. We can just look up the editor based on the control if
            ' the editor is null; however, we're going to continue to serialize this and
            ' keep the old code which checks for the editor property in case InitializeFrom
            ' calls were made from version 2.0.
            '
            If Me.ShouldSerializeEditor() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Editor", Me.Editor)
            End If


            ' EditorControl Property
            '
            If Me.ShouldSerializeEditorControl() Then
                ' Only the control's name is stored, and the EditorControl getter looks it up
                ' again later. If the control was never resolved, the pending name is written back
                ' so it survives another round trip.
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "EditorControlName", Me.EditorControl.Name)
            ElseIf (Not Me.editorControlName Is Nothing) AndAlso (Me.editorControlName.Length > 0) Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "EditorControlName", Me.editorControlName)
            End If

            ' Value Property
            '
            If Me.ShouldSerializeValue() Then
                ' Writes the Value property, which is read through the node, so node and column
                ' must be set when serializing.
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Value", Me.Value)
            End If

            ' Tag
            '
            If Me.ShouldSerializeTag() Then
                Me.SerializeTag(info, Me.TagSerializationName)
            End If

            ' Key
            ' 
            If Me.ShouldSerializeKey() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Key", Me.Key)
            End If

            ' The overridable hook runs last, so derived classes add their entries after the base
            ' ones.
            Me.GetObjectData(info, context)
        End Sub


        ''' <summary>
        ''' Reset also clears node and column. Whoever owns the cell must reattach them, for example
        ''' through InitNodeAndColumn, before Value, Text or Key are used.
        ''' </summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' reset all properties, the following deserialization code will
            ' reset the needed properties
            Me.Reset()

#Region "Autogenerated"

            Dim entry As System.Runtime.Serialization.SerializationEntry

            For Each entry In info

                Select Case entry.Name

                    Case "Appearance"
                        ' The holder is assigned here without an event hook. OnDeserialization
                        ' adds the hook once the object graph is complete.
                        Me.appearanceHolder = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(AppearanceHolder), Nothing), AppearanceHolder)
                        Exit Select

                    Case "Editor"
                        Me._editor = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(EmbeddableEditorBase), Me._editor), EmbeddableEditorBase)
                        Exit Select

                    Case "EditorControlName"
                        Me.editorControlName = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Me.editorControlName), String)
                        Exit Select

                    Case "Value"
                        Me.cellValue = Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Object), Me.cellValue)
                        Exit Select

                    Case "Key"
                        ' The key always follows the column, so the stored entry is read and not applied.
                        Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(String), Nothing)

                        Exit Select

                    ' A VB Case may use a non-constant expression, so the tag entry is matched by
                    ' whatever TagSerializationName returns.
                    Case Me.TagSerializationName
                        Me.DeserializeTag(info, TagSerializationName)
                        Exit Select
                End Select
            Next entry
#End Region 'Autogenerated

        End Sub

        ''' <summary>
        ''' Implements ISerializable.GetObjectData to serialize this object's data
        ''' </summary>
        ''' <param name="info">The SerializationInfo in which to store the data.</param>
        ''' <param name="context">The StreamingContext specifying the scope of the serialization.</param>
        ''' <remarks>
        '''	<p class="body">Overriders should first call the base class's GetObjectData method, then use the info.SetType
        '''	method to add any necessary version information that they will check for during ISerializationObject.Deserialize.  Then 
        '''	use SerializationInfo object's AddValue methods to serialize the object.</p>
        ''' </remarks>
        Protected Overridable Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        End Sub

#Region "OnDeserialization"
        Private Sub OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
            ' Hooks a deserialized holder the same way the Appearance getter hooks one created at
            ' run time, so its changes are forwarded too.
            If Not Me.appearanceHolder Is Nothing Then
                AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If

            Me.OnDeserialization()
        End Sub

        Protected Overridable Sub OnDeserialization()
        End Sub
#End Region 'OnDeserialization


#End Region ' ISerializationObjectData Implementations

#End Region ' IDeserialization Interface

    End Class 'UltraTreeNodeCell

    ''' <summary>
    ''' TreeNodeCellsCollection Class
    ''' </summary>
    <Serializable()> _
    <ListBindable(False)> _
    Public Class TreeNodeCellsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

#Region " Fields "

        Private _node As UltraTreeNode = Nothing
        ''' <summary>
        ''' This is the capacity used when no other value is given. Every node owns one of these
        ''' collections.
        ''' </summary>
        Private _initialCapacity As Int32 = 5

#End Region ' Fields

#Region " Constructor "
        ' Added an overload that takes in the initial capacity. We don't want to increase the initial capacity
        ' of 5 drastically because it adds too many extra objects and too many empty slots for every node
        ' in the tree.
        '
        Friend Sub New(ByVal initialCapacity As Integer)
            Me._initialCapacity = initialCapacity
        End Sub

        Friend Sub New(ByVal node As UltraTreeNode)
            Me._node = node
        End Sub

        ' Needs to be protected for deserialization
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)

            Dim entry As System.Runtime.Serialization.SerializationEntry
            For Each entry In info
                ' When we serialized the class we just serialized just the
                ' cells and not wrapped them in a "Cells" object.
                '
                If TypeOf entry.Value Is UltraTreeNodeCell Then
                    Dim cell As UltraTreeNodeCell = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(UltraTreeNodeCell), Nothing), UltraTreeNodeCell)
                    If Not cell Is Nothing Then
                        AddHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                        Me.InternalAdd(cell)
                    End If
                    Continue For
                End If

                Select Case entry.Name
                    ' Math.Max keeps the current capacity as a floor. With the default of 5, a
                    ' stored Count of 12 gives 12, while a stored 3 leaves it at 5.
                    Case "Count"
                        ' Added an overload of the ctor that takes in the initial capacity. Set the value
                        ' read from serialization.
                        '
                        Me._initialCapacity = Math.Max(Me._initialCapacity, DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(Int32), Me._initialCapacity), Int32))
                        Exit Select

                        ' Handle the tag property 

                    Case Me.TagSerializationName
                        Me.DeserializeTag(info, TagSerializationName)
                        Exit Select

                End Select
            Next entry

        End Sub

#End Region ' Constructor

#Region " ISerializable.GetObjectData "

        Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)

            For i As Integer = 0 To Me.Count - 1
                ' Item synchronizes and then calls GetCell, which creates a cell for every
                ' placeholder slot, so serializing fills every slot with a cell object.
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, (i).ToString(), Me.Item(i))
            Next

            ' Serialize the tag
            Me.SerializeTag(info)
        End Sub

#End Region ' ISerializable.GetObjectData

#Region "Properties"

#Region " Item "

        ''' <summary>
        ''' The indexer for the collection. Allows you to access the cell using the node and column(either an index or a string key).
        ''' </summary>
        Default Overloads ReadOnly Property Item(ByVal key As String) As UltraTreeNodeCell
            Get
                ' Synchronizing first makes list positions equal column indexes before indexing by
                ' column.Index.
                Me.SynchronizeWithColumnsCollection()

                Dim column As UltraTreeNodeColumn = Me._node.DataColumns.Item(key)

                Return Me.GetCell(column.Index)

            End Get
        End Property

        ''' <summary>
        ''' The indexer for the collection. Allows you to access the cell using the node and column(either an index or a string key).
        ''' </summary>
        Default Overloads ReadOnly Property Item(ByVal index As Int32) As UltraTreeNodeCell
            Get
                Me.SynchronizeWithColumnsCollection()
                Return Me.GetCell(index)
            End Get
        End Property

        ''' <summary>
        ''' The indexer for the collection. Allows you to access the cell using the node and column(either an index or a string key).
        ''' </summary>
        Default Overloads ReadOnly Property Item(ByVal column As UltraTreeNodeColumn) As UltraTreeNodeCell
            Get
                Me.SynchronizeWithColumnsCollection()
                Return Me.GetCell(column.Index)
            End Get
        End Property

#End Region ' Item

#Region " IsFixedSize "

        ''' <summary>
        ''' Returns whether the column collection has a fixed size. Always returns false.
        ''' </summary>
        Public ReadOnly Property IsFixedSize() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' IsFixedSize

#Region " Node "

        ''' <summary>
        ''' Returns the node to which this collection belongs to.
        ''' </summary>
        Public ReadOnly Property Node() As UltraTreeNode
            Get
                Return Me._node
            End Get
        End Property

#End Region ' Node

#Region " Control "
        Public ReadOnly Property Control() As UltraTree
            Get
                If Me._node Is Nothing Then
                    Return Nothing
                End If

                Return Me._node.Control

            End Get
        End Property
#End Region ' Control

#Region " InitialCapacity "

        ' Made InitialCapacity property to be protected and overrode it here.
        ' Also made it not browsable since the cells collection itself is 
        ' not browsable.
        '
        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Int32
            Get
                Return Me._initialCapacity
            End Get
        End Property

#End Region ' InitialCapacity

#Region " IsReadOnly "

        ''' <summary>
        ''' Returns whether the collection is read-only.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <BrowsableAttribute(False)> _
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Outside callers see the collection as read-only. This class changes the list
                ' itself through the Internal* methods and the underlying List.
                Return True
            End Get
        End Property

#End Region ' IsReadOnly

#End Region ' Properties

#Region "Methods"

#Region " ToString "

        ''' <summary>
        ''' Overridden. Returns a string containing the name of the Collection
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Empty
        End Function

#End Region ' ToString

#Region " GetEnumerator "

        ''' <summary>
        ''' Calling this method enables the collection to be iterated within a "for each" block (For Each...Next In Visual Basic)
        ''' </summary>
        Public Function GetEnumerator() As TreeNodeCellsCollection.UltraTreeNodeCellEnumerator
            Return New TreeNodeCellsCollection.UltraTreeNodeCellEnumerator(Me)
        End Function

#End Region ' GetEnumerator

#Region " Private "

        Friend Function AddHelper(ByVal column As UltraTreeNodeColumn, ByVal notify As Boolean) As Int32
            Dim cell As UltraTreeNodeCell = New UltraTreeNodeCell(Me.Node, column)
            ' Every cell held by the collection is hooked so its changes are forwarded.
            ' RemoveHelper unhooks it again.
            AddHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Dim retVal As Int32 = Me.InternalAdd(cell)

            cell.InitNodeAndColumn(Me._node, column)

            If notify Then
                Me.NotifyPropChange(PropertyIds.Cells)
            End If

            Return retVal
        End Function

        Private Sub InsertHelper(ByVal index As Int32, ByVal cell As UltraTreeNodeCell, ByVal notify As Boolean)
            AddHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.InternalInsert(index, cell)

            If notify Then
                Me.NotifyPropChange(PropertyIds.ColumnSets)
            End If
        End Sub

        Private Sub RemoveHelper(ByVal cell As UltraTreeNodeCell, ByVal notify As Boolean)
            ' Unhooking first means a removed cell no longer raises changes through this
            ' collection.
            RemoveHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.InternalRemove(cell)

            If notify Then
                Me.NotifyPropChange(PropertyIds.ColumnSets)
            End If
        End Sub

        Friend Function ShouldSerialize() As Boolean
            Return Me.Count > 0 OrElse Me.ShouldSerializeTag()
        End Function

        Friend Sub SynchronizeWithColumnsCollection()
            ' Keeps the list aligned so that entry i is the cell for column i, with Nothing as a
            ' placeholder for cells not yet created.
            Dim treeColumns As TreeColumnsCollection = Me._node.DataColumns

            ' A null columns collection, like an empty one below, drops every cell.
            If Nothing Is treeColumns Then
                Me.InternalClear()
                Return
            End If

            Dim count As Int32 = treeColumns.Count
            Dim list As System.Collections.ArrayList = Me.List

            If treeColumns.Count = 0 Then
                Me.InternalClear()
                Return
            End If


            Dim i As Int32 = 0
            While i < list.Count
                ' If there is no cell make sure the list
                ' has a place holder 
                '
                If Not Nothing Is list(i) Then
                    Dim cell As UltraTreeNodeCell = TryCast(list(i), UltraTreeNodeCell)
                    Dim column As UltraTreeNodeColumn = cell.Column
                    Dim index As Int32 = column.Index
                    ' A negative index means the cell's column is no longer in the collection. The
                    ' cell is removed and the same position is checked again.
                    If index < 0 Then
                        MyBase.InternalRemove(i)
                        i = i - 1
                    ElseIf index < i Then
                        ' A cell whose column lies further left moves into its placeholder slot.
                        ' If that slot already holds the column's cell, this one is removed.
                        If Nothing Is list(index) Then
                            list(index) = cell
                            list(i) = Nothing
                        Else
                            MyBase.InternalRemove(i)
                            i = i - 1
                        End If
                    ElseIf index > i Then
                        ' A cell whose column lies further right gets a placeholder inserted
                        ' before it, moving it toward its index. For example, with 3 columns and
                        ' list [A] where A belongs to column 1, the insert gives [Nothing, A], A
                        ' then matches, and the padding below gives [Nothing, A, Nothing].
                        list.Insert(i, Nothing)
                    End If
                End If
                i = i + 1
            End While


            ' Trims or pads so that the list length equals the column count.
            If count < list.Count Then
                list.RemoveRange(count, list.Count - count)
            ElseIf count > list.Count Then
                While count > list.Count
                    list.Add(Nothing)
                End While
            End If

        End Sub

        Private Function GetCell(ByVal index As Int32) As UltraTreeNodeCell
            ' Cells are created on demand for placeholder slots, so index must already lie within
            ' the synchronized list.
            Dim cell As UltraTreeNodeCell = TryCast(Me.List(index), UltraTreeNodeCell)

            If Nothing Is cell Then
                cell = New UltraTreeNodeCell(Me._node, _node.DataColumns(index))
                AddHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.List(index) = cell
            End If

            Return cell
        End Function

        ''' <summary>
        ''' Returns a boolean indicating if this cell exists by providing 
        ''' the corresponding column.
        ''' </summary>
        Friend Function HasCell(ByVal column As UltraTreeNodeColumn) As Boolean
            If Nothing Is column Then
                Throw New ArgumentNullException("column")
            End If

            Me.SynchronizeWithColumnsCollection()

            ' Unlike Item, this never creates a cell, so checking for a cell does not create one.
            If column.Index < 0 OrElse column.Index >= Me.List.Count Then
                Return False
            End If

            Dim cell As UltraTreeNodeCell = TryCast(Me.List(column.Index), UltraTreeNodeCell)

            Return Not cell Is Nothing
        End Function

#End Region ' Private

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
            ' Cell changes are re-raised as a Columns change with the cell's info attached.
            Me.NotifyPropChange(PropertyIds.Columns, propChangeInfo)
        End Sub

        Public Overrides Function GetItem(ByVal index As Int32) As Object
            ' Base-class access by index takes the same synchronize-then-create path as Item, so
            ' it also creates missing cells.
            Me.SynchronizeWithColumnsCollection()
            Return Me.GetCell(index)
        End Function

#End Region ' Methods

#Region "IDeserialization Interface"

        ''' <summary>
        ''' Implemented as required for the IDeserializationCallback interface.
        ''' </summary>
        ''' <param name="sender"></param>
        Private Sub OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
            Me.OnDeserialization()
        End Sub

        Protected Overridable Sub OnDeserialization()
        End Sub

#End Region ' IDeserialization Interface

#Region "UltraTreeCellColumnEnumerator Class"

        Public Class UltraTreeNodeCellEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase
            Friend Sub New(ByVal cells As TreeNodeCellsCollection)
                MyBase.New(cells)
            End Sub

            Public Overloads ReadOnly Property Current() As UltraTreeNodeCell
                Get
                    Return DirectCast(DirectCast(Me, System.Collections.IEnumerator).Current, UltraTreeNodeCell)
                End Get
            End Property

        End Class

#End Region ' UltraTreeCellColumnEnumerator Class

    End Class 'TreeNodeCellsCollection
End Namespace
