#Region "Imports"
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Collections.Generic
Imports System.Text
#End Region

Namespace Infragistics.Win.UltraWinToolbars

    ''' <summary>
    ''' A collection of <see cref="UltraToolbar"/> objects.
    ''' </summary>
    <TypeConverterAttribute(GetType(ToolbarsCollection.ToolbarsCollectionConverter)), EditorAttribute(GetType(ToolbarsCollection.ToolbarsCollectionUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    <Serializable()> _
    Public Class ToolbarsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements System.Runtime.Serialization.ISerializable

#Region "Private Members"

        Private initialCapacityValue As Integer = 10
        Private toolbarsManagerValue As UltraToolbarsManager = Nothing
        ''' <summary>
        ''' This key is compared with ReferenceEquals against KeyLowercaseInterned, not by string
        ''' value. It therefore only matches if that property returns this same instance, so keep it
        ''' a lowercase literal.
        ''' </summary>
        Friend Shared ReadOnly MDI_MAIN_MENU_RESERVED_KEY As String = "_mdi.mainmenu.reserved.key_"

#End Region ' Private Members

#Region "Constructor"

        Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
            Me.toolbarsManagerValue = toolbarsManager
        End Sub

#End Region ' Constructor

#Region "Constructor for Serialization"

        ''' <summary>
        ''' Constructor for deserialization.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            ' Items are added straight to List, in entry order, with no handler and no manager.
            ' Initialize must run afterwards to rebind them.
            Dim serInfoEnum As SerializationInfoEnumerator = info.GetEnumerator()
            Do While (serInfoEnum.MoveNext)
                Dim serEntry As SerializationEntry = serInfoEnum.Current

                ' Note: because the items in the collection were actually simply names,
                ' and this collection has now been extended to allow the addition of 
                ' arbitrary ultra toolbar derivatives, we are serializing the actual objects.
                ' This may be a further extension for a later version, but would require upgrade code
                ' to support older version serialized information.
                ' For now, we are going to exclude non stock toolbars.
                '
                If serEntry.ObjectType Is GetType(UltraToolbar) OrElse serEntry.ObjectType.IsSubclassOf(GetType(UltraToolbar)) Then
                    Dim toolbar As UltraToolbar = DirectCast(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serEntry, GetType(UltraToolbar), Nothing), UltraToolbar)

                    If toolbar IsNot Nothing Then
                        Me.List.Add(toolbar)
                    End If
                Else
                    ' The count and the tag are serialized at the same level as the items.
                    '
                    Select Case serEntry.Name
                        Case "Count"
                            ' Count can only raise the capacity, never lower it below 10. For
                            ' example, a Count of 3 keeps 10, and a Count of 25 gives 25.
                            Me.initialCapacityValue = Math.Max(Me.initialCapacityValue, CType(Infragistics.Shared.Serialization.Utils.DeserializeProperty(serEntry, GetType(Int32), Me.initialCapacityValue), Int32))

                        Case TagSerializationName
                            ' Restore the tag that was serialized with the collection.
                            Me.DeserializeTag(serEntry)
                    End Select
                End If
            Loop
        End Sub

#End Region ' Constructor for Serialization

#Region "ISerializable.GetObjectData"

        ''' <summary>
        ''' ISerializable.GetObjectData implementation.
        ''' </summary>
        ''' <param name="info"></param>
        ''' <param name="context"></param>
        Private Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData

            Dim i As Integer

            ' The full Count is written even when non-stock toolbars are skipped below. On load it
            ' is only used as a capacity hint, so a Count larger than the number of items is
            ' harmless.
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Count", Me.Count)

            For i = 0 To Me.Count - 1


                ' Note: because the items in the collection were actually simply names,
                ' and this collection has now been extended to allow the addition of 
                ' arbitrary ultra toolbar derivatives, we are serializing the actual objects.
                ' This may be a further extension for a later version, but would require
                ' upgrade code to support older version serialized information.
                ' For now, we are going to exclude non stock toolbars.

                Dim serializeNonStockToobars As Boolean = CBool(context.Context)
                ' CBool(Nothing) is False, so a context without state saves stock toolbars only.
                ' Item names are indices and may have gaps, such as "0" and "2"; the reader
                ' ignores the names and selects items by type.
                If serializeNonStockToobars OrElse Me(i).IsStockToolbar Then

                    Infragistics.Shared.Serialization.Utils.SerializeProperty(info, i.ToString(), Me(i))

                End If

            Next

            ' Serialize the tag at the same level as the items.
            '
            Me.SerializeTag(info)
        End Sub

#End Region ' ISerializable.GetObjectData

#Region "Interface Implementation"

#Region "[Public] Implementation"

#Region "Properties"

        ''' <summary>
        ''' Bulk assignment is always refused; toolbars enter only through the add methods.
        ''' </summary>
        Public Overrides Property All() As Object()
            Get
                Return MyBase.All
            End Get
            Set(ByVal Value As Object())
                Throw New NotSupportedException()
            End Set
        End Property

        ''' <summary>
        ''' Toolbar keys must be unique.
        ''' </summary>
        Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Every toolbar must have a non-empty key.
        ''' </summary>
        Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
            Get
                Return False
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraToolbar
            Get
                Return Me.GetItem(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraToolbar
            Get
                Return Me.GetItem(key)
            End Get
        End Property

        ''' <summary>
        ''' This is 10, or the saved Count when that is larger.
        ''' </summary>
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.initialCapacityValue
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
                Return Me.toolbarsManagerValue
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Function Add(ByVal toolbar As UltraToolbar) As Integer

            If toolbar Is Nothing Then
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_57")) ' ("The toolbar to be added is null (Nothing in VB)")
            End If

            ' Created is raised only while the user is customizing. AddToolbar raises no
            ' ToolbarModified event at all.
            Dim result As Integer = Me.InternalAdd(toolbar, False)

            If Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.Customizing Then
                Dim e As New ToolbarModifiedEventArgs(toolbar, ToolbarChangeType.Created)
                Me.ToolbarsManager.FireEvent(ToolbarEventIds.ToolbarModified, e)
            End If

            Return result
        End Function

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub AddRange(ByVal toolbars As UltraToolbar())

            Dim toolbar As UltraToolbar

            ' There is no rollback: if one toolbar fails, the toolbars added before it stay in the
            ' collection.
            For Each toolbar In toolbars
                Me.Add(toolbar)
            Next

        End Sub
        Public Function AddToolbar(ByVal key As String) As UltraToolbar
            ' The key is checked before the toolbar is built, so a duplicate key leaves the
            ' collection unchanged.
            Me.ValidateKeyDoesNotExist(key)

            Dim toolbar As New UltraToolbar(key)
            Me.InternalAdd(toolbar, False)

            Return toolbar
        End Function

        Public Sub AddToolbarRange(ByVal keys As String())
            Dim key As String

            For Each key In keys
                Me.AddToolbar(key)
            Next
        End Sub

        Public Sub Clear()
            ' This will go back to each tool and dispose of them.
            Dim toolbar As UltraToolbar

            ' This loop enumerates the collection itself, so the list is emptied only after every
            ' toolbar's windows are torn down. It requires ToolbarsManager to be set.
            For Each toolbar In Me

                ' Remove the toolbar's tools.
                toolbar.Tools.Clear()

                ' Now destroy all the windows and stuff
                '
                Me.ToolbarsManager.RemoveToolbarFromDockArea(toolbar)
                Me.ToolbarsManager.DestroyFloatingWindowForToolbar(toolbar)
                Me.ToolbarsManager.DestroyPagerControlForToolbar(toolbar)

                RemoveHandler toolbar.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Next

            Me.InternalClear()

            ' Clear raises one Toolbars notification and no per-toolbar Destroyed events.
            NotifyPropChange(PropertyIds.Toolbars)
        End Sub

        Public Function GetEnumerator() As UltraWinToolbars.ToolbarsCollection.ToolbarEnumerator
            Return New UltraWinToolbars.ToolbarsCollection.ToolbarEnumerator(Me)
        End Function

        Public Sub Remove(ByVal toolbar As UltraToolbar)
            If toolbar Is Nothing Then
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_58")) ' The toolbar to be removed is null (Nothing in VB)
            End If

            Me.InternalRemove(toolbar)
        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            If index >= Me.Count OrElse index < 0 Then
                ' Invalid index.
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_8"))
            End If

            Dim toolbar As UltraToolbar = Me(index)

            If Not toolbar Is Nothing Then
                Me.InternalRemove(toolbar)
            End If
        End Sub

        ''' <summary>
        ''' The type converter falls back to ToString, so the collection row shows no text in the
        ''' property grid.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Empty
        End Function

#End Region ' Methods

#End Region ' Interface Implementation

#Region "[Friend] Implementation"

        Friend Sub AddToolbarsToDockAreas()
            For Each toolbar As UltraToolbar In Me

                If toolbar.VisibleResolved Then
                    Me.toolbarsManagerValue.AddToolbarToDockArea(toolbar)
                End If

            Next toolbar
        End Sub

        ''' <summary>
        ''' Rebinds the manager, which deserialization never sets, and attaches the change handler
        ''' to each toolbar. MDI merge toolbars start hidden.
        ''' </summary>
        Friend Sub Initialize(ByVal toolbarsManager As UltraToolbarsManager)
            Me.toolbarsManagerValue = toolbarsManager

            For Each toolbar As UltraToolbar In Me
                toolbar.Initialize(Me)

                If toolbar.IsMdiMergeToolbar Then
                    toolbar.IsHiddenByMdiMerge = True
                End If

                AddHandler toolbar.SubObjectPropChanged, SubObjectPropChangeHandler
            Next

        End Sub

        Friend Function InternalAdd(ByVal toolbar As UltraToolbar, ByVal allowMdiMainMenuReservedKeyName As Boolean) As Integer

            ' Make sure that the toolbar is not going to have its MainMenuBar property 
            ' set to true if the main menubar on the toolbars manager is already set.
            '
            If toolbar.IsMainMenuBar AndAlso Not Me.ToolbarsManager.MainMenuBar Is Nothing Then
                ' Cannot add a toolbar with the MainMenuBar property set to true to the
                ' Toolbars collection of a ToolbarsManager that already has a MainMenuBar set.
                '
                Throw New System.ArgumentException(SR.GetString("LE_V2_Exception_59"))
            End If

            ' Verify that the reserved MDI keys are not used.
            If Not allowMdiMainMenuReservedKeyName AndAlso _
                                Object.ReferenceEquals(DirectCast(toolbar, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned, Me.MDI_MAIN_MENU_RESERVED_KEY) Then

                Throw New ArgumentException(SR.GetString("LE_V2_Exception_60"))
            End If

            ' Same reference comparison as above, for the MDI child reserved key. Passing True for
            ' allowMdiMainMenuReservedKeyName skips all three reserved-key checks, but not the
            ' main menu bar check.
            If Not allowMdiMainMenuReservedKeyName AndAlso _
                                Object.ReferenceEquals(DirectCast(toolbar, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned, Me.MDI_CHILD_TOOLBAR_RESERVED_KEY) Then

                Throw New ArgumentException(SR.GetString("LE_V2_Exception_60"))
            End If

            Dim toolbarKey As String = DirectCast(toolbar, Infragistics.Shared.IKeyedSubObjectEx).KeyLowercaseInterned

            ' Rejects any key that starts with the collision prefix, ignoring case, and is
            ' strictly longer than it. For example, "_MDIchild.merge.collision.key_2" is rejected,
            ' while the bare prefix and a Nothing key pass this check.
            If Not allowMdiMainMenuReservedKeyName AndAlso _
                                toolbarKey IsNot Nothing AndAlso toolbarKey.Length > Me.MDI_CHILD_TOOLBAR_TYPE_COLLISION_KEY.Length AndAlso
                                String.Compare(toolbarKey, 0, Me.MDI_CHILD_TOOLBAR_TYPE_COLLISION_KEY, 0, Me.MDI_CHILD_TOOLBAR_TYPE_COLLISION_KEY.Length, True) = 0 Then

                Throw New ArgumentException(SR.GetString("LE_V2_Exception_60"))
            End If

            ' InternalRemove detaches this handler after the base remove, so keep the attach and
            ' the detach paired.
            AddHandler toolbar.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Dim result As Integer = MyBase.InternalAdd(toolbar)

            ' Also setup the Tools hookup.
            ' VS.NET initialization
            If Not Me.ToolbarsManager Is Nothing Then

                ' While the manager is still initializing, tools are not hooked up here.
                If Me.ToolbarsManager.Initialized Then
                    toolbar.HookupTools()
                End If

                ' Check visible resolved - toolbar can be hidden because of MDI Menu
                If toolbar.ToolbarType = Infragistics.Win.UltraWinToolbars.ToolbarType.NormalToolbar AndAlso toolbar.VisibleResolved Then
                    ' Only normal toolbars that resolve as visible are docked. A toolbar hidden by
                    ' MDI merging stays out of the dock area.
                    Me.ToolbarsManager.AddToolbarToDockArea(toolbar)
                End If
            End If

            Me.NotifyPropChange(PropertyIds.Toolbars)

            Return result
        End Function

        Friend Sub InternalRemove(ByVal toolbar As UltraToolbar)
            ' Unlike Remove, Nothing is ignored silently here.
            If toolbar Is Nothing Then
                ' Invalid index
                Exit Sub
            End If

            Dim manager As UltraToolbarsManager = Me.ToolbarsManager

            ' this function will remove the toolbar from the dock area and its windows
            Me.ToolbarsManager.RemoveToolbarFromDockArea(toolbar)

            ' Remove the Tools from the collection.
            toolbar.Tools.ClearInternal()

            ' The floating window and pager are destroyed before the base remove, while the
            ' toolbar is still a member.
            Me.ToolbarsManager.DestroyFloatingWindowForToolbar(toolbar)
            Me.ToolbarsManager.DestroyPagerControlForToolbar(toolbar)

            MyBase.InternalRemove(toolbar)
            RemoveHandler toolbar.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' Clears the tearaway tool's link so it no longer points at the removed toolbar.
            Dim tearawayToolOwner As TearawayToolBase = TryCast(toolbar.TearawayToolOwner, TearawayToolBase)
            If tearawayToolOwner IsNot Nothing Then
                tearawayToolOwner.ClearTearawayToolbar()
            End If

            ' Destroyed is raised whenever a manager exists, not only while customizing.
            If Not manager Is Nothing Then
                Dim e As New ToolbarModifiedEventArgs(toolbar, ToolbarChangeType.Destroyed)
                manager.FireEvent(ToolbarEventIds.ToolbarModified, e)
            End If

            Me.NotifyPropChange(PropertyIds.Toolbars)

        End Sub

#End Region ' [Friend] Implementation

#Region "[Protected] Implementation"

#Region "Methods"

        ''' <summary>
        ''' Detaches the handler before disposing each toolbar, so disposal does not feed change
        ''' notifications back into this collection.
        ''' </summary>
        Protected Overrides Sub OnDispose()

            For Each toolbar As UltraToolbar In Me
                RemoveHandler toolbar.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                toolbar.Dispose()
            Next

            Me.InternalClear()
        End Sub

        ''' <summary>
        ''' Wraps every toolbar change as a change of the Toolbars property of the owner.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.Toolbars, propChange)
        End Sub

#End Region ' Methods

#End Region ' [Protected] Implementation

#End Region ' Implementation

#Region "ToolbarEnumerator Class"

        Public Class ToolbarEnumerator
            Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

            Public Sub New(ByVal toolbars As UltraWinToolbars.ToolbarsCollection)
                MyBase.New(toolbars)
            End Sub

            Public ReadOnly Property Current() As UltraToolbar
                Get
                    Return CType(DirectCast(Me, IEnumerator).Current, UltraToolbar)
                End Get
            End Property
        End Class

#End Region ' ToolbarEnumerator Class

#Region "UITypeEditor"

        Public NotInheritable Class ToolbarsCollectionUITypeEditor
            Inherits System.Drawing.Design.UITypeEditor

            Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle
                ' None means no editor button; toolbars are edited by expanding the collection
                ' row.
                Return System.Drawing.Design.UITypeEditorEditStyle.None
            End Function

        End Class

#End Region ' UITypeEditor

#Region "TypeConverter"

        Public Class ToolbarsCollectionConverter
            Inherits System.ComponentModel.TypeConverter

            Public Overrides Function GetPropertiesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean

                ' the designer will not create fake properties for the items
                ' in the collection unless GetPropertiesSupported() returns
                ' true. This method will be called after the TypeEditor
                ' to determine whether GetProperties will be called
                '
                Return True
            End Function

            Public Overrides Function GetProperties(ByVal context As System.ComponentModel.ITypeDescriptorContext, _
                                ByVal value As Object, ByVal attributes() As Attribute) As System.ComponentModel.PropertyDescriptorCollection

                Dim pdc As System.ComponentModel.PropertyDescriptorCollection = Nothing
                Dim tbc As ToolbarsCollection = TryCast(value, ToolbarsCollection)

                ' An empty collection returns Nothing, so nothing is shown under the row.
                If Not tbc Is Nothing AndAlso tbc.Count > 0 Then
                    ' create a property descriptor for each item in the collection
                    ' and build its name based on the index and key
                    '
                    Dim properties(tbc.Count - 1) As System.ComponentModel.PropertyDescriptor

                    Dim i As Integer = 0
                    ' Pads each index to the width of the highest index. With 12 toolbars the
                    ' width is 2, so index 3 becomes " 3 - Standard" and sorts before "10".
                    Dim maxIndexLength As Integer = (tbc.Count - 1).ToString.Length

                    For Each toolbar As UltraToolbar In tbc
                        Dim builder As New System.Text.StringBuilder

                        Dim index As String = i.ToString

                        If index.Length < maxIndexLength Then
                            builder.Append(New String(" "c, maxIndexLength - index.Length))
                        End If

                        builder.Append(index)

                        Dim key As String = toolbar.Key

                        ' A toolbar with no key is listed by its index alone.
                        If Not key Is Nothing AndAlso key.Length > 0 Then
                            builder.Append(" - ")
                            builder.Append(key)
                        End If

                        properties(i) = New ToolbarsCollection.ToolbarPropertyDescriptor(toolbar, builder.ToString)

                        i += 1
                    Next

                    pdc = New System.ComponentModel.PropertyDescriptorCollection(properties)
                End If

                Return pdc
            End Function

        End Class

        ''' <summary>
        ''' Exposes a toolbar as an expandable grid entry. The entry cannot be replaced, and it is
        ''' never written out by the designer.
        ''' </summary>
        Private Class ToolbarPropertyDescriptor
            Inherits System.ComponentModel.PropertyDescriptor

            Private toolbar As UltraToolbar = Nothing
            Private propertyName As String = Nothing

            Public Sub New(ByVal toolbar As UltraToolbar, ByVal name As String)

                MyBase.New(name, Nothing)

                Me.toolbar = toolbar
                Me.propertyName = name
            End Sub

            Public Overrides ReadOnly Property Category() As String
                Get
                    Return GetType(UltraToolbar).Name
                End Get
            End Property

            Public Overrides ReadOnly Property ComponentType() As System.Type
                Get
                    Return GetType(UltraToolbar)
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly() As Boolean
                Get
                    Return False
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType() As System.Type
                Get
                    Return GetType(UltraToolbar)
                End Get
            End Property

            Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
                Return True
            End Function

            Public Overrides Function GetValue(ByVal component As Object) As Object

                Return Me.toolbar

            End Function

            Public Overrides Sub ResetValue(ByVal component As Object)
                ' The toolbar resets itself.
                Me.toolbar.Reset()
            End Sub

            ''' <summary>
            ''' Intentionally does nothing; only the toolbar's own properties are edited.
            ''' </summary>
            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
            End Sub

            Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
                Return False
            End Function

        End Class
#End Region ' TypeConverter

#Region "Non Public"

        ''' <summary>
        ''' The reserved key of the MDI child toolbar.
        ''' </summary>
        Friend Shared ReadOnly MDI_CHILD_TOOLBAR_RESERVED_KEY As String = "_mdichild.toolbar.reserved.key_"

        ''' <summary>
        ''' Used only as a case-insensitive prefix, never by reference, so it does not need to be
        ''' interned.
        ''' </summary>
        Friend Const MDI_CHILD_TOOLBAR_TYPE_COLLISION_KEY As String = "_mdichild.merge.collision.key_"

#End Region 'Non Public

    End Class

End Namespace
