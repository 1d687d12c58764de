' Implements a keyed, serializable group of StateButtonTools that keeps at most one tool checked
' and carries an AllowAllUp flag. The group owns a lazily created ToolsCollection and acts as that
' collection's owner: it admits only StateButtonTool types with unique, non-empty keys, and it
' stamps or clears each tool's OptionSetKey as the tool is added or removed. Property changes from
' the tools flow into OnSubObjectPropChanged, which enforces the single-checked rule and re-raises
' the change as a Tool change. Runtime serialization writes the key, the tag and any non-default
' AllowAllUp. Designer code generation goes through OptionSetConverter, which emits a constructor
' call that takes only the key. Inherited sets refuse changes on a design surface.
Imports System
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Runtime.Serialization

Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars

Namespace Infragistics.Win.UltraWinToolbars

#Region "OptionSet"

    <Serializable()> _
    <TypeConverter(GetType(OptionSet.OptionSetConverter))> _
    Public Class OptionSet
        Inherits Infragistics.Shared.KeyedSubObjectBase
        Implements ISerializable, IToolsCollectionOwner
#Region "Member Variables"

        ''' <summary>
        ''' Defaults to True; ShouldSerializeAllowAllUp and ResetAllowAllUp use the same default.
        ''' </summary>
        Private allowAllUpValue As Boolean = True
        Private toolsValue As ToolsCollection = Nothing
        ''' <summary>
        ''' Read only by VerifyCanBeModified.
        ''' </summary>
        Private inheritedValue As Boolean = False

#End Region

#Region "Constructors"

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Public Sub New(ByVal key As String)
            MyBase.Key = key
        End Sub

        Friend Sub New(ByVal allowAllUp As Boolean, ByVal key As String)
            Me.allowAllUpValue = allowAllUp
            MyBase.Key = key
        End Sub

#End Region

#Region "Infrastructure"

#Region "Private"

        ''' <summary>
        ''' Entries are matched by name. Each recognized value is read through DeserializeProperty,
        ''' with the current value passed along.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)

            Dim entry As SerializationEntry

            For Each entry In info
                Select Case entry.Name

                    Case "AllowAllUp"
                        Me.allowAllUpValue = CBool(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.Boolean), Me.allowAllUpValue))

                        '	Case "Tools" - handled in base class via KeyedSubObjectBase

                    Case "Key"
                        MyBase.Key = CStr(Infragistics.Shared.Serialization.Utils.DeserializeProperty(entry, GetType(System.String), MyBase.Key))


                    Case KeyedSubObjectBase.TagSerializationName
                        Me.DeserializeTag(entry)

                        ' No default case: Let ISerializable implementations of derived classes have their turn.
                End Select
            Next

        End Sub 'New

        Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData

            ' AllowAllUp is written only when it is False, mirroring ShouldSerializeAllowAllUp.
            If Me.ShouldSerializeAllowAllUp() Then
                Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "AllowAllUp", Me.allowAllUpValue)
            End If

            ' We are always going to serialize, because it needs to be serialized always!
            '
            Infragistics.Shared.Serialization.Utils.SerializeProperty(info, "Key", Me.Key)
            Me.SerializeTag(info)
            ' The overridable hook runs after the key and tag are written.
            Me.GetObjectData(info, context)

        End Sub 'GetObjectData

#End Region

#End Region

#Region "Properties"

#Region "Public"

#Region "AllowAllUp"

        <LocalizedDescription("LD_OptionSet_P_AllowAllUp")> _
        <LocalizedCategory("LC_Behavior")> _
        Public Property AllowAllUp() As Boolean
            Get
                Return Me.allowAllUpValue
            End Get
            Set(ByVal value As Boolean)
                ' Setting the same value does nothing, so there is no verification and no
                ' notification. Verifying before assigning leaves the old value in place if the
                ' change is refused.
                If value <> Me.allowAllUpValue Then
                    Me.VerifyCanBeModified()
                    Me.allowAllUpValue = value
                    Me.NotifyPropChange(PropertyIds.AllowAllUp)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeAllowAllUp() As Boolean
            Dim defaultVal As Boolean = True
            Return Me.allowAllUpValue <> defaultVal
        End Function
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowAllUp()
            ' Going through the property means a reset is verified and notified like any other
            ' change.
            Me.AllowAllUp = True
        End Sub

#End Region 'AllowAllUp

#Region "Key"

        <MergableProperty(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        <LocalizedDescription("LD_OptionSet_P_Key")> _
        <LocalizedCategory("LC_Data")> _
        Public Overrides Property Key() As String
            Get
                Return MyBase.Key
            End Get
            Set(ByVal value As String)
                ' The key setter always verifies, even when the value is unchanged.
                Me.VerifyCanBeModified()
                MyBase.Key = value
            End Set
        End Property

        ' Added virtual ShouldSerialize... methods on key and tag props.
        '
        Public Overrides Function ShouldSerializeKey() As Boolean
            ' Returns False because the converter already passes the key to the constructor.
            Return False
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overrides Sub ResetKey()
            ' Does nothing, so the key cannot be cleared through a reset.
            Return
        End Sub

#End Region 'Key

    
#Region "ParentCollection"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ParentCollection() As OptionSetsCollection
            Get
                ' Nothing when the set has not been initialized into a collection.
                Return DirectCast(Me.PrimaryCollection, OptionSetsCollection)
            End Get
        End Property

#End Region 'ParentCollection

#Region "SelectedTool"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SelectedTool() As StateButtonTool
            Get
                Dim stateButton As StateButtonTool
                For Each tool As ToolBase In Me.Tools
                    ' The cast relies on CanAddType admitting only StateButtonTool types. The
                    ' getter returns the first checked tool, or Nothing when none is checked.
                    stateButton = DirectCast(tool, StateButtonTool)
                    If stateButton.Checked Then
                        Return stateButton

                    End If
                Next
				Return Nothing

            End Get
            Set(ByVal value As StateButtonTool)
                ' A tool whose key is not in Tools raises ArgumentException; a Nothing value fails
                ' when its Key is read.
                If Not Me.Tools.Exists(value.Key) Then
                    Throw New ArgumentException(SR.GetString("LE_V2_Exception_32"))
                End If

                Dim tool As StateButtonTool
                For Each tool In Me.Tools
                    ' Interned lowercase keys compare by reference, which gives case-insensitive
                    ' matching; "Bold" and "BOLD" match. The matching tool is checked and every
                    ' other tool is unchecked.
                    If Object.ReferenceEquals(DirectCast(tool, IKeyedSubObjectEx).KeyLowercaseInterned, DirectCast(value, IKeyedSubObjectEx).KeyLowercaseInterned) Then
                        tool.Checked = True
                    Else : tool.Checked = False
                    End If
                Next

            End Set
        End Property

#End Region 'SelectedTool

#Region "ToolbarsManager"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
            Get
				' Nothing until Initialize has set a parent collection.
				Dim collection As OptionSetsCollection = Me.ParentCollection
                If Not collection Is Nothing Then
                    Return collection.ToolbarsManager
                Else
                    Return Nothing
                End If
            End Get
        End Property

#End Region 'ToolbarsManager


#Region "Tools"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property Tools() As ToolsCollection
            Get
                If Me.toolsValue Is Nothing Then
                    Me.toolsValue = New ToolsCollection(Me)
                    ' Subscribing at creation routes every tool's property changes into
                    ' OnSubObjectPropChanged.
                    AddHandler Me.toolsValue.SubObjectPropChanged, SubObjectPropChangeHandler
                End If

                Return Me.toolsValue
            End Get
        End Property

#End Region 'Tools

#End Region 'Public

#Region "Friend"

#Region "Inherited"

        Friend Property Inherited() As Boolean
            Get
                Return Me.inheritedValue
            End Get
            Set(ByVal value As Boolean)
                Me.inheritedValue = value
            End Set
        End Property
#End Region 'Inherited
		
#End Region 'Friend

#End Region 'Properties


#Region "Methods"

#Region "Public"

#Region "Reset"

        ''' <summary>
        ''' Only AllowAllUp and the tag are reset; the key and the tools are left untouched.
        ''' </summary>
        Public Sub Reset()
            Me.ResetAllowAllUp()
            Me.ResetTag()
        End Sub

#End Region 'Reset

#End Region 'Public

#Region "Protected"

#Region "OnSubObjectPropChanged"

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)

            Dim changeInfo As Infragistics.Shared.PropChangeInfo

            ' First pass: when a tool becomes checked, every other state button in the set is
            ' unchecked.
            changeInfo = propChange.FindPropId(PropertyIds.Checked)
            If Not changeInfo Is Nothing Then
                Dim tool As StateButtonTool = TryCast(changeInfo.Source, StateButtonTool)
                If Not tool Is Nothing Then
                    ' Only one StateButtonTool in a collection can be checked at one time.
                    If tool.Checked Then
                        For Each t As ToolBase In Me.Tools
							Dim stateButtonTool As StateButtonTool = TryCast(t, StateButtonTool)
                            If Not stateButtonTool Is Nothing AndAlso Not stateButtonTool.Equals(tool) Then
                                ' Use internal member because setting Checked property in SubObjectPropChanged will
                                ' temporarily increment the transaction count.
                                stateButtonTool.CheckedInternal = False
                            End If
                        Next t
                    End If
                End If
            End If

            ' Check if the tools was changed. If so then make sure that there can be at most one
            ' checked tool.
            '
            changeInfo = propChange.FindPropId(PropertyIds.Tools)
            ' Second pass, after the tools collection changes: the first checked tool is kept and
            ' later ones are unchecked. With A and C checked and B unchecked, C is unchecked.
            If Not changeInfo Is Nothing Then
                ' Keep track of the first checked state button tool encountered. If another
                ' checked state button tool is encountered, uncheck it.
                '
                Dim foundChecked As Boolean = False
                For Each c As ToolBase In Me.Tools
                    Dim sbt As StateButtonTool = TryCast(c, StateButtonTool)
                    If Not sbt Is Nothing AndAlso sbt.Checked Then
                        If foundChecked Then
                            sbt.CheckedInternal = False
                        Else
                            foundChecked = True
                        End If
                    End If
                Next c
            End If

            ' Every change, including unrelated ones, is re-raised as a Tool change carrying the
            ' original change info.
            Me.NotifyPropChange(PropertyIds.Tool, propChange)

        End Sub

#End Region 'OnSubObjectPropChanged

#Region "GetObjectData"

        ''' <summary>
        ''' Empty hook that derived classes override to add their own serialization entries.
        ''' </summary>
        Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)

        End Sub 'GetObjectData

#End Region 'GetObjectData

#Region "Initialize"
		Protected Friend Overridable Sub Initialize(ByVal parentCollection As OptionSetsCollection)
			' ParentCollection, and through it ToolbarsManager, read this value.
			Me.PrimaryCollection = parentCollection
		End Sub

#End Region 'Initialize'

#End Region 'Protected

#Region "Internal"

#Region "VerifyCanBeModified"

        Friend Sub VerifyCanBeModified()
            ' Throws only for an inherited set that is attached to a manager in design mode.
            ' Detached sets and sets at runtime can be changed.
            If Me.inheritedValue AndAlso Not Me.ToolbarsManager Is Nothing AndAlso Me.ToolbarsManager.IsDesignMode Then
                Throw New NotSupportedException(SR.GetString("LE_V2_Exception_113"))
            End If
        End Sub 'VerifyCanBeModified

#End Region 'VerifyCanBeModified

#End Region 'Internal

#Region "Private"

#End Region 'Private

#End Region

#Region "Base Overrides"


        ''' <summary>
        ''' Example: Key "Align" with AllowAllUp True gives 'Align', [AllowAllUp = True].
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As New System.Text.StringBuilder
            sb.Append("'")
            sb.Append(Me.Key)
            sb.Append("', [AllowAllUp = ")
            sb.Append(Me.AllowAllUp.ToString())
            sb.Append("]")
            Return sb.ToString

        End Function

#End Region

#Region "IToolsCollectionOwner"

        ''' <summary>
        ''' The tools in a set must have unique, non-empty keys. They are not cloned when added, and
        ''' the collection is writable.
        ''' </summary>
        Private Function AllowDuplicateKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowDuplicateKeysInCollection
            Return False
        End Function

        Private Function AllowEmptyKeysInCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.AllowEmptyKeysInCollection
            Return False
        End Function

        Private Function CloneToolsWhenAddedToCollection(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CloneToolsWhenAddedToCollection
            Return False
        End Function

        Private Function CollectionIsReadOnly(ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CollectionIsReadOnly
            Return False
        End Function

        Private ReadOnly Property ToolbarsManager_IToolsCollectionOwner() As UltraToolbarsManager Implements IToolsCollectionOwner.ToolbarsManager
            Get
                Return Me.ToolbarsManager
            End Get
        End Property

        Private ReadOnly Property [Object]() As Object Implements IToolsCollectionOwner.Object
            Get
                Return Me
            End Get
        End Property

        Private Sub OnToolAddedToCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolAddedToCollection
            Dim stateButtonTool As StateButtonTool = TryCast(tool, StateButtonTool)
            If Not stateButtonTool Is Nothing Then
                ' Each added state button records this set's key as it is when the tool is added.
                stateButtonTool.OptionSetKey = Me.Key
            End If
        End Sub

        Private Sub OnBeforeToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnBeforeToolRemovedFromCollection
        End Sub

        Private Sub OnToolRemovedFromCollection(ByVal tool As ToolBase, ByVal toolsCollection As ToolsCollectionBase) Implements IToolsCollectionOwner.OnToolRemovedFromCollection
            Dim stateButtonTool As StateButtonTool = TryCast(tool, StateButtonTool)
            If Not stateButtonTool Is Nothing Then
                ' Removal clears the key, so the tool no longer reports belonging to a set.
                stateButtonTool.OptionSetKey = String.Empty
            End If
        End Sub

        ' Implemented IToolsCollectionOwner.CanAddType.
        '
        Private Function CanAddType(ByVal type As System.Type, ByVal toolsCollection As ToolsCollectionBase) As Boolean Implements IToolsCollectionOwner.CanAddType
            ' Accepts StateButtonTool itself and any subclass; every other tool type is refused.
            Return type Is GetType(StateButtonTool) OrElse type.IsSubclassOf(GetType(StateButtonTool))
        End Function

#End Region 'IToolsCollectionOwner

#Region "Class --> OptionSetConverter"

        ' Added OptionSetConverter so designer serialization is stable
        '
        Public Class OptionSetConverter
            Inherits System.ComponentModel.ExpandableObjectConverter

            Public Sub New()

            End Sub 'New 

            ' Added CanConvertTo method.
            '
            Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean

                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Return True
                End If

                Return MyBase.CanConvertTo(context, destinationType)
            End Function 'CanConvertTo

            Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object

                If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                    Dim type As Type = value.GetType()
                    ' The constructor is looked up on the runtime type, so a derived set needs its
                    ' own single-string constructor. Passing False marks the descriptor as
                    ' incomplete, so the designer still serializes the remaining properties after
                    ' construction.
                    Dim info As System.Reflection.ConstructorInfo = type.GetConstructor(New Type() {GetType(String)})
                    Dim optionSet As OptionSet = DirectCast(value, OptionSet)
                    Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(info, New Object() {optionSet.Key}, False)
                End If

                Return MyBase.ConvertTo(context, culture, value, destinationType)
            End Function 'ConvertTo

        End Class

#End Region
    End Class
#End Region

End Namespace
