' Defines the item type held by a list tool and the collection that owns those items. ListToolItem
' keeps its text, value, enabled and checked state, and an appearance holder created on first use.
' Each setter raises NotifyPropChange only when the stored value changes. ListToolItemsCollection
' subscribes to each item's SubObjectPropChanged when the item is added and re-raises those
' changes as ListToolItem notifications. When a collection is deserialized, its items are buffered
' in DeserializedTools until Initialize(listTool) adds them and calls each item's Initialize,
' which connects their appearances to the toolbars manager. The nested converter and editor
' support the designer: one builds constructor calls for generated code, the other disables
' collection editing for inherited or MDI window list tools.
#Region "Imports"

Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports Infragistics.Win
Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Drawing.Design
Imports System.Text
Imports System.Windows.Forms

#End Region    ' Imports

Namespace Infragistics.Win.UltraWinToolbars
  '
  ' CLASS: ListToolItem
  ' ==============================================================================================
  '    
  '  
  ' ==============================================================================================
  '    
  '  
  <Serializable(), _
  TypeConverter(GetType(ListToolItem.ListToolItemConverter))> _
  Public Class ListToolItem
    Inherits Infragistics.Shared.KeyedSubObjectBase
    Implements ISerializable

    ''' <summary>
    ''' Default for Enabled. ShouldSerializeEnabled compares against it, and deserialization falls
    ''' back to it when the Enabled entry cannot be read.
    ''' </summary>
    Private Const EnabledDefault As Boolean = True

    ''' <summary>
    ''' Cached accessibility wrapper. GetAccessibilityObject reuses it only while its tool and item
    ''' index still match.
    ''' </summary>
    Private accessibleObjectWrapper As Infragistics.Win.UltraWinToolbars.ListTool.ListToolItemAccessibleObject

#Region "Private Variables"

    ''' <summary>
    ''' Nothing means the item has no appearance yet. The Appearance getter and setter create the
    ''' holder on demand and subscribe to its changes, and HasAppearance checks for Nothing before
    ''' asking the holder.
    ''' </summary>
    Private appearanceHolder As Infragistics.Win.AppearanceHolder = Nothing
    ''' <summary>
    ''' Set only by the three-argument constructor and copied by Clone. The collection's Add and
    ''' Insert overloads use the same flag to select the new item.
    ''' </summary>
    Private isChecked As Boolean = False
    Private itemText As String = String.Empty
    Private itemValue As Object = Nothing
    Private isEnabled As Boolean = ListToolItem.EnabledDefault

#End Region    ' Private Variables

#Region "Constructors"

    '''<summary>
    '''Initializes a new <see cref="ListToolItem"></see> instance.
    '''</summary>
    Public Sub New()
      ' Leaves Key to the base class and the other fields at their initializers: empty text,
      ' Nothing value, enabled, not checked.
      MyBase.New()
    End Sub

    '''<summary>
    '''Initializes a new <see cref="ListToolItem"></see> instance.
    '''</summary>
    ''' <param name="key"></param>
    Public Sub New(ByVal key As String)
      MyBase.New(key)
    End Sub

    '''<summary>
    '''Initializes a new <see cref="ListToolItem"></see> instance.
    '''</summary>
    Public Sub New(ByVal key As String, _
                   ByVal text As String, _
                   ByVal isChecked As Boolean)
      MyBase.New(key)
      Me.itemText = text
      Me.isChecked = isChecked
    End Sub

    '''<summary>
    ''' Initializes a <see cref="ListToolItem"/> from serialization data.
    '''</summary>
    '''<param name="info">A <see cref="SerializationInfo"/> instance.</param>
    '''<param name="context">A <see cref="StreamingContext"/> instance.</param>
    Protected Sub New(ByVal info As SerializationInfo, _
                      ByVal context As StreamingContext)
      ' Entries are matched by name, and unknown names are ignored. Each read passes the current
      ' field value as the fallback, so a missing or unreadable entry keeps the field initializer
      ' (for example, Text stays String.Empty).
      For Each de As SerializationEntry In info
        Select Case de.Name
          Case "Appearance"
            ' The restored holder is not yet subscribed to SubObjectPropChanged and has no
            ' appearances collection. Initialize adds both once the item sits in a collection.
            Me.appearanceHolder = DirectCast(Utils.DeserializeProperty(de, GetType(Infragistics.Win.AppearanceHolder), Me.appearanceHolder), Infragistics.Win.AppearanceHolder)
          Case "Key"
            Me.Key = DirectCast(Utils.DeserializeProperty(de, GetType(String), Me.Key), String)
          Case TagSerializationName
            Me.DeserializeTag(de)
          Case "Text"
            Me.itemText = DirectCast(Utils.DeserializeProperty(de, GetType(String), Me.itemText), String)
          Case "Value"
            Me.itemValue = Utils.DeserializeObjectProperty(de)
          Case "Enabled"
            Me.isEnabled = DirectCast(Utils.DeserializeProperty(de, GetType(System.Boolean), ListToolItem.EnabledDefault), System.Boolean)
        End Select
      Next de
    End Sub

    '''<summary>
    ''' Populates a <see cref="SerializationInfo"/> object with the data that is needed to serialize a <see cref="ListToolItem"/>.
    '''</summary>
    '''<param name="info">The <see cref="SerializationInfo"/> to be populated with data.</param>
    '''<param name="context">The destination (see <see cref="StreamingContext"/>) for this serialization.</param>
    Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, _
                                            ByVal context As StreamingContext) _
                                            Implements ISerializable.GetObjectData
      ' Writes only values that differ from their defaults, using the same entry names the
      ' deserialization constructor reads. A default item therefore produces just the tag data
      ' plus whatever a derived class adds.
      If ShouldSerializeAppearance() Then
        Utils.SerializeProperty(info, "Appearance", Me.appearanceHolder)
      End If
      If ShouldSerializeKey() Then
        Utils.SerializeProperty(info, "Key", Me.Key)
      End If

      Me.SerializeTag(info)

      If ShouldSerializeText() Then
        Utils.SerializeProperty(info, "Text", Me.itemText)
      End If

      If ShouldSerializeValue() Then
        Utils.SerializeObjectProperty(info, "Value", Me.itemValue)
      End If

      If ShouldSerializeEnabled() Then
        Utils.SerializeProperty(info, "Enabled", Me.isEnabled)
      End If
      ' Called last, so derived classes can append their own entries after the base ones.
      Me.GetObjectData(info, context)
    End Sub

#End Region    ' Constructors

#Region "Base Class Overrides"

#Region "OnSubObjectPropChanged"

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
      ' Only changes whose source is the holder's root appearance are forwarded, re-raised as an
      ' Appearance change wrapping the original. Any other sub-object change is dropped here.
      If Me.HasAppearance Then
        If Me.appearanceHolder.RootAppearance Is propChange.Source Then
          Me.NotifyPropChange(PropertyIds.Appearance, propChange)
        End If
      End If
    End Sub

#End Region    ' OnSubObjectPropChanged

#Region "ToString"

    ''' <summary>
    ''' Builds a designer-friendly label. Text "Red" with key "r" gives "Red - [r]". Empty text with
    ''' key "r" gives "[r]". Text "Red" with no key gives "Red ", and no text and no key gives " ".
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim returnValue As New StringBuilder()

      Dim hasText As Boolean = False

      Dim currentText As String = Me.Text
      If Not (currentText Is Nothing) AndAlso currentText.Length > 0 Then
        returnValue.Append(currentText)
        hasText = True
      End If

      Dim currentKey As String = Me.Key
      If Not (currentKey Is Nothing) AndAlso currentKey.Length > 0 Then
        If hasText Then
          returnValue.Append(" - [")
        Else
          returnValue.Append("[")
        End If

        returnValue.Append(Me.Key)
        returnValue.Append("]")
      Else
        returnValue.Append(" ")
      End If

      Return returnValue.ToString()

    End Function

#End Region    ' ToString

#End Region    ' Base Class Overrides

#Region "Properties"

#Region "Enabled"

    <LocalizedCategory("LC_Behavior"), _
    LocalizedDescription("LD_ListToolItem_P_Enabled")> _
    Public Property Enabled() As Boolean
      Get
        Return Me.isEnabled
      End Get
      Set(ByVal value As Boolean)
        ' Notifies only on a real change, so setting the current value again raises nothing.
        If Me.isEnabled <> value Then
          Me.isEnabled = value
          Me.NotifyPropChange(PropertyIds.Enabled)
        End If
      End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Friend Function ShouldSerializeEnabled() As Boolean
      ' Only a disabled item serializes Enabled, because True is the default.
      Return Me.isEnabled <> ListToolItem.EnabledDefault
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetEnabled()
      ' Goes through the property so listeners hear the change when the item was disabled.
      Me.Enabled = ListToolItem.EnabledDefault
    End Sub

#End Region    ' Enabled

#Region "Appearance"

    <LocalizedCategory("LC_Appearance"), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), _
    LocalizedDescription("LD_ListToolItem_P_Appearance")> _
    Public Property Appearance() As Infragistics.Win.AppearanceBase
      Get
        ' Reading Appearance has side effects: it creates and subscribes the holder if needed. On
        ' every read it also points the holder at the manager's Appearances, so a shared
        ' appearance resolves once the item belongs to a managed collection.
        If Me.appearanceHolder Is Nothing Then
          Me.appearanceHolder = New Infragistics.Win.AppearanceHolder()
          AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If

        Dim manager As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager = Me.ToolbarsManager

        If Not (manager Is Nothing) Then
          Me.appearanceHolder.Collection = manager.Appearances
        End If

        Return Me.appearanceHolder.Appearance
      End Get
      Set(ByVal value As Infragistics.Win.AppearanceBase)
        ' Skips the assignment only when a holder exists, already has an appearance, and that
        ' appearance is the same instance as value. In every other case the value is stored and
        ' Appearance is notified, even when the item had no appearance before.
        If Me.appearanceHolder Is Nothing OrElse _
           Not Me.appearanceHolder.HasAppearance OrElse _
           value IsNot Me.appearanceHolder.Appearance Then
          If Me.appearanceHolder Is Nothing Then

            Me.appearanceHolder = New Infragistics.Win.AppearanceHolder()
            AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler

          End If

          Dim manager As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager = Me.ToolbarsManager

          If Not (manager Is Nothing) Then
            Me.appearanceHolder.Collection = manager.Appearances
          End If

          Me.appearanceHolder.Appearance = value

          Me.NotifyPropChange(PropertyIds.Appearance)
        End If
      End Set
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property HasAppearance() As Boolean
      Get
        ' False until a holder exists and reports an appearance. Checking this does not create the
        ' holder, unlike reading Appearance.
        Return Not (Me.appearanceHolder Is Nothing) AndAlso Me.appearanceHolder.HasAppearance
      End Get
    End Property

    Protected Function ShouldSerializeAppearance() As Boolean
      ' Both conditions are needed: HasAppearance guards the Nothing holder, and the holder
      ' decides whether its content differs from default.
      Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize()
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetAppearance()
      ' The holder object is kept and only its content is reset. Nothing is raised when there was
      ' no appearance to clear.
      If Me.HasAppearance Then
        Me.appearanceHolder.Reset()
        Me.NotifyPropChange(PropertyIds.Appearance)
      End If
    End Sub

#End Region    ' Appearance

#Region "Index"

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
    MergableProperty(False)> _
    Public ReadOnly Property Index() As Integer
      Get
        ' Returns -1 for an item not held by a ListToolItemsCollection.
        If Not (Me.ParentCollection Is Nothing) Then
          Return Me.ParentCollection.IndexOf(Me)
        End If

        Return -1
      End Get
    End Property

#End Region    ' Index

#Region "Key"

    <LocalizedCategory("LC_Data"), _
    LocalizedDescription("LD_ListToolItem_P_Key"), _
    MergableProperty(False)> _
    Public Overrides Property Key() As String
      Get
        Return MyBase.Key
      End Get
      Set(ByVal value As String)
        MyBase.Key = value
      End Set
    End Property

    Public Overrides Function ShouldSerializeKey() As Boolean
      ' Key is serialized only when non-empty, matching the converter, which emits the key
      ' constructor only for a non-empty key.
      Return 0 < Me.Key.Length
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Overrides Sub ResetKey()
      Me.Key = String.Empty
    End Sub

#End Region    ' Key

#Region "ParentCollection"

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ParentCollection() As ListToolItemsCollection
      Get
        ' The base PrimaryCollection is cast to the concrete collection type. ToolbarsManager and
        ' Index both depend on this.
        Return CType(Me.PrimaryCollection, ListToolItemsCollection)
      End Get
    End Property

#End Region    ' ParentCollection

#Region "Text"

    <LocalizedCategory("LC_Data"), _
    Localizable(True), _
    LocalizedDescription("LD_ListToolItem_P_Text")> _
    Public Property Text() As String
      Get
        Return Me.itemText
      End Get
      Set(ByVal value As String)
        ' Uses String.Equals, so the comparison treats Nothing and String.Empty as different and
        ' switching between them raises Text.
        If Not String.Equals(Me.itemText, value) Then
          Me.itemText = value

          Me.NotifyPropChange(PropertyIds.Text)
        End If
      End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Friend Function ShouldSerializeText() As Boolean
      ' An empty text is the default and is not written.
      Return Not String.Equals(Me.itemText, String.Empty)
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetText()
      Me.Text = String.Empty
    End Sub

#End Region    ' Text

#Region "ToolbarsManager"

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ToolbarsManager() As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
      Get
        If Not (Me.ParentCollection Is Nothing) Then
          Return Me.ParentCollection.ToolbarsManager
        End If

        Return Nothing
      End Get
    End Property

#End Region    ' ToolbarsManager

#Region "Value"

    <LocalizedCategory("LC_Data"), _
    LocalizedDescription("LD_ListToolItem_P_Value"), _
    TypeConverter(GetType(Infragistics.Shared.PrimitiveTypeConverter)), _
    Editor(GetType(Infragistics.Shared.PrimitiveTypeUITypeEditor), GetType(UITypeEditor))> _
    Public Property Value() As Object
      Get
        Return Me.itemValue
      End Get
      Set(ByVal value As Object)
        ' Compares references, not values. Setting the number 5 twice boxes two separate objects,
        ' so both assignments store the value and notify.
        If Me.itemValue IsNot value Then
          Me.itemValue = value

          Me.NotifyPropChange(PropertyIds.Value)
        End If
      End Set
    End Property

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Protected Friend Function ShouldSerializeValue() As Boolean
      ' Any non-Nothing value is written, through SerializeObjectProperty so the stored object's
      ' type can be restored.
      Return Me.itemValue IsNot Nothing
    End Function

    <EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub ResetValue()
      Me.Value = Nothing
    End Sub

#End Region    ' Value

#End Region    ' Properties

#Region "Methods"

    ''' <summary>
    ''' Resets appearance, tag, text, value and enabled state through their properties, so each
    ''' raises a notification only if it changed. Key and the checked flag are not touched.
    ''' </summary>
    Public Sub Reset()
      Me.ResetAppearance()
      Me.ResetTag()
      Me.ResetText()
      Me.ResetValue()
      Me.ResetEnabled()
    End Sub

#End Region    ' Methods

#Region "Internal Methods"

    ''' <summary>
    ''' The new item takes the key, text and checked flag through its constructor, then gets the
    ''' enabled flag and the same value reference. The appearance holder is cloned rather than
    ''' shared. The clone belongs to no collection, and its holder is not subscribed until
    ''' Initialize or an Appearance access.
    ''' </summary>
    Friend Function Clone() As ListToolItem
      Dim retValue As New ListToolItem(Me.Key, itemText, isChecked)

      retValue.isEnabled = Me.isEnabled
      retValue.itemValue = Me.itemValue

      If Not (Me.appearanceHolder Is Nothing) Then
        retValue.appearanceHolder = Me.appearanceHolder.Clone()
      End If

      Return retValue
    End Function    ' Clone () As ListToolItem

    Friend Function GetAccessibilityObject(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool) As System.Windows.Forms.AccessibleObject
      ' A new wrapper is built when none exists, when the item is shown in a different tool, or
      ' when its position changed. For example, an item moved from index 2 to index 0 gets a fresh
      ' wrapper built with index 0.
      If Me.accessibleObjectWrapper Is Nothing OrElse _
          Me.accessibleObjectWrapper.Tool IsNot listTool OrElse _
          Me.accessibleObjectWrapper.ItemIndex <> Me.Index Then
        Me.accessibleObjectWrapper = New Infragistics.Win.UltraWinToolbars.ListTool.ListToolItemAccessibleObject(listTool, Me.Index)
      End If

      Return Me.accessibleObjectWrapper.AccessibleObject
    End Function

    Friend Sub Initialize(ByVal parentCollection As Infragistics.Win.UltraWinToolbars.ListToolItemsCollection)
      ' Uses ParentCollection rather than the argument, so the item must already be in a
      ' collection whose list tool has a toolbars manager. The collection's Initialize calls this
      ' only after InternalAdd for that reason.
      If Me.appearanceHolder IsNot Nothing Then
        AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        Me.appearanceHolder.Collection = Me.ParentCollection.ToolbarsManager.Appearances
      End If
    End Sub

#End Region    ' Internal Methods

#Region "Protected Methods"

    ''' <summary>
    ''' Extension point called at the end of ISerializable_GetObjectData. The base version writes
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub GetObjectData(ByVal info As SerializationInfo, _
                                            ByVal context As StreamingContext)
      Return
    End Sub

#End Region    ' Protected Methods

#Region "ListToolItemConverter class"

    ''' <summary>
    ''' Lets designer code generation recreate an item through a constructor call, with the
    ''' remaining properties set afterwards.
    ''' </summary>
    Public Class ListToolItemConverter
      Inherits ExpandableObjectConverter

      Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, _
                                             ByVal destinationType As System.Type) As Boolean
        If destinationType Is GetType(InstanceDescriptor) Then
          Return True
        End If

        Return MyBase.CanConvertTo(context, destinationType)
      End Function    ' CanConvertTo ( context, destinationType ) As Boolean

      Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, _
                                          ByVal culture As System.Globalization.CultureInfo, _
                                          ByVal value As Object, _
                                          ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(InstanceDescriptor) Then
          Dim toolItem As ListToolItem = DirectCast(value, ListToolItem)

          ' With a key, the String constructor of the item's actual runtime type is used.
          ' Otherwise the parameterless constructor is used. The False isComplete flag tells the
          ' serializer the constructor call alone does not restore the object, so it still emits
          ' property assignments.
          If toolItem.Key IsNot Nothing AndAlso _
             toolItem.Key <> String.Empty Then
            Dim ctor As ConstructorInfo = value.GetType().GetConstructor(New Type(0) {GetType(String)})

            Return New InstanceDescriptor(ctor, New Object() {toolItem.Key}, False)
          Else
            Dim ctor As ConstructorInfo = value.GetType().GetConstructor(New Type(-1) {})

            Return New InstanceDescriptor(ctor, New Object(-1) {}, False)
          End If
        Else
          Return MyBase.ConvertTo(context, culture, value, destinationType)
        End If
      End Function    ' ConvertTo ( context, culture, value, destinationType ) As Object
    End Class

#End Region    ' ListToolItemConverter class

  End Class    ' ListToolItem

  '
  ' CLASS: ListToolItemsCollection
  ' ==============================================================================================
  '    
  '  
  ' ==============================================================================================
  '    
  '  
  <Serializable(), _
   ListBindable(False), _
   Editor(GetType(ListToolItemsCollection.ListToolItemsCollectionUITypeEditor), GetType(UITypeEditor))> _
  Public Class ListToolItemsCollection
    Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
    Implements ISerializable
    Implements IList

    ' Default initial size of the collection
    '
    Private initialCapacityValue As Integer = 5

    ' Store the owning list tool so we can pump notifications.
    '
    Private owningListTool As ListTool = Nothing

    ''' <summary>
    ''' Holds the items read by the deserialization constructor until Initialize adds them to the
    ''' real collection. It stays Nothing for collections built in code.
    ''' </summary>
    Private deserializedToolList As ArrayList = Nothing

#Region "Constructor"

#Region "Private Constructor"

    Friend Sub New(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool)
      ' The owning tool is needed for IsReadOnly, ToolbarsManager and the selection change made by
      ' the checked Add and Insert overloads.
      Me.owningListTool = listTool
    End Sub    ' New ( listTool ) as ListToolItemsCollection

#End Region    ' Private Constructor

#Region "Protected Constructor"

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
      For Each de As SerializationEntry In info
        ' Items are recognised by their stored type, because their entry names are just the
        ' indices "0", "1" and so on. Derived item types are accepted as well.
        If de.ObjectType Is GetType(ListToolItem) OrElse de.ObjectType.IsSubclassOf(GetType(ListToolItem)) Then
          Dim toolItem As ListToolItem = DirectCast(Utils.DeserializeProperty(de, GetType(ListToolItem), Nothing), ListToolItem)

          If toolItem IsNot Nothing Then
            Me.DeserializedTools.Add(toolItem)
          End If
        Else
          Select Case de.Name
            Case "Count"
              ' ISerializable_GetObjectData writes Count before the items, so the buffer is sized
              ' before any item arrives. A Count of 12 raises the capacity to Max(5, 12) = 12. A
              ' Count of 3 keeps it at 5, but the buffer is still created with room for 3.
              Dim itemCount As Integer = DirectCast(Utils.DeserializeProperty(de, GetType(Integer), Me.initialCapacityValue), Integer)
              Me.initialCapacityValue = Math.Max(Me.initialCapacityValue, itemCount)

              If itemCount > 0 Then
                Me.deserializedToolList = New ArrayList(itemCount)
              End If
            Case TagSerializationName
              Me.DeserializeTag(de)
          End Select
        End If
      Next de
    End Sub    ' New ( info, context )

#End Region    ' Protected Constructor

#End Region    ' Constructor

#Region "Base Class Overrides"

#Region "ISerializable.GetObjectData"


    Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
      ' Writes Count first and then each item under its index as the entry name, which is the
      ' layout the deserialization constructor expects.
      Utils.SerializeProperty(info, "Count", Me.Count)
      For i As Integer = 0 To Me.Count - 1
        Utils.SerializeProperty(info, i.ToString(), Me(i))
      Next i
      Me.SerializeTag(info)
    End Sub

#End Region    ' ISerializable.GetObjectData

#End Region    ' Base Class Overrides

#Region "Properties"

#Region "Public Properties"

#Region "All"

    Public Overrides Property All() As Object()
        Get
            Return MyBase.All
        End Get
      Set(ByVal value As Object())
        ' Replacing the whole contents through All is rejected. Items must go through Add, Insert
        ' and the Remove methods so they are subscribed and unsubscribed.
        Throw New NotSupportedException()
      End Set
    End Property

#End Region    ' All

#Region "AllowDuplicateKeys"

    Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
      Get
        ' Reported to the keyed base collection: duplicate keys are refused, while empty keys are
        ' permitted.
        Return False
      End Get
    End Property

#End Region    ' AllowDuplicateKeys

#Region "AllowEmptyKeys"

    Public Overrides ReadOnly Property AllowEmptyKeys() As Boolean
      Get
        Return True
      End Get
    End Property

#End Region    ' AllowEmptyKeys

#Region "An indexer class to return a ListToolItem instance."

    '''<summary>
    ''' The <see cref="ListToolItem"/> object at the specified index.
    '''</summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As ListToolItem
      Get
        Return DirectCast(MyBase.GetItem(index), ListToolItem)
      End Get
    End Property

    '''<summary>
    ''' The <see cref="ListToolItem"/> object identified by the specified key.
    '''</summary>
    Default Public Overloads ReadOnly Property Item(ByVal key As String) As ListToolItem
      Get
        Return DirectCast(MyBase.GetItem(key), ListToolItem)
      End Get
    End Property

#End Region    ' An indexer class to return a ListToolItem instance.

#Region "InitialCapacity"

    ''' <summary>
    ''' Starts at 5 and is only raised, by a deserialized Count.
    ''' </summary>
    Protected Overrides ReadOnly Property InitialCapacity() As Integer
      Get
        Return Me.initialCapacityValue
      End Get
    End Property

#End Region    ' InitialCapacity

#Region "IsReadOnly"

    Public Overrides ReadOnly Property IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
      Get
        ' Read-only state comes from the owning list tool rather than the collection.
        Return Me.ListTool.IsListItemsCollectionReadOnly
      End Get
    End Property

#End Region    ' IsReadOnly

#Region "ListTool"

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ListTool() As ListTool
      Get
        Return Me.owningListTool
      End Get
    End Property

#End Region    ' ListTool

#Region "ToolbarsManager"

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
      Get
        If Not (Me.owningListTool Is Nothing) Then
          Return Me.owningListTool.ToolbarsManager
        End If

        Return Nothing
      End Get
    End Property

#End Region    ' ToolbarsManager

#End Region    ' Public Properties

#Region "Private Properties"

#Region "DeserializedTools"

    Private ReadOnly Property DeserializedTools() As ArrayList
      Get
        ' Created on first use with InitialCapacity, for when items arrive without an earlier
        ' Count entry.
        If Me.deserializedToolList Is Nothing Then
          Me.deserializedToolList = New ArrayList(Me.InitialCapacity)
        End If

        Return Me.deserializedToolList
      End Get
    End Property

#End Region    ' DeserializedTools

#End Region    ' Private Properties

#End Region    ' Properties

#Region "Methods"

#Region "Public Methods"

#Region "Add"

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Overloads Function Add(ByVal obj As Object) As Integer
      ' Nothing and non-ListToolItem objects are rejected with ArgumentException before anything
      ' is subscribed or added.
      If Nothing Is obj Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_12"))
      End If

      Dim toolItem As ListToolItem = TryCast(obj, ListToolItem)

      If toolItem Is Nothing Then
        Throw New ArgumentException(SR.GetString("LER_Exception_4", obj.GetType().Name))
      End If

      Return Me.InternalAdd(toolItem)
    End Function

    Public Overloads Function Add(ByVal key As String) As ListToolItem
      Dim toolItem As New ListToolItem(key)

      ' Unlike Add(Object), the key-based overloads turn any exception from InternalAdd into a
      ' Nothing result, so callers must check the returned item.
      Try
        Me.InternalAdd(toolItem)
      Catch
        Return Nothing
      End Try

      Return toolItem
    End Function

    Public Overloads Function Add(ByVal key As String, ByVal text As String) As ListToolItem
      Dim toolItem As New ListToolItem(key, text, False)

      Try
        Me.InternalAdd(toolItem)
      Catch
        Return Nothing
      End Try

      Return toolItem
    End Function

    Public Overloads Function Add(ByVal key As String, ByVal text As String, ByVal isChecked As Boolean) As ListToolItem
      Dim toolItem As New ListToolItem(key, text, isChecked)

      Dim newIndex As Integer = -1
      Try
        newIndex = Me.InternalAdd(toolItem)
      Catch
        Return Nothing
      End Try

      ' A checked item becomes the tool's selection, using the index InternalAdd returned. This
      ' requires the collection to have an owning list tool.
      If isChecked AndAlso newIndex > -1 Then
        Me.ListTool.SelectedItemIndex = newIndex
      End If

      Return toolItem
    End Function

#End Region    ' Add

#Region "Clear"

    Public Sub Clear() Implements System.Collections.IList.Clear
      ' Passes True so listeners get a ListToolItems notification after the items are unsubscribed
      ' and removed.
      Me.ClearHelper(True)
    End Sub

#End Region    ' Clear

#Region "GetEnumerator"

    Public Overloads Function GetEnumerator() As ListToolItemsCollection.ListToolItemEnumerator
      ' Returns a typed enumerator whose Current is already a ListToolItem.
      Return New ListToolItemsCollection.ListToolItemEnumerator(Me)
    End Function

#End Region    ' GetEnumerator

#Region "Insert"

    Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
      ' Same validation as Add(Object), then a direct InternalInsert with no exception handling.
      If Nothing Is value Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_16"))
      End If

      Dim toolItem As ListToolItem = TryCast(value, ListToolItem)

      If toolItem Is Nothing Then
        Throw New ArgumentException(SR.GetString("LER_Exception_4", value.GetType().Name))
      End If

      Me.InternalInsert(index, toolItem)

    End Sub

    Public Overloads Function Insert(ByVal index As Integer, ByVal key As String) As ListToolItem
      ' Valid positions run from 0 to Count inclusive, where Count appends at the end. An
      ' out-of-range index throws, while a failure inside InternalInsert returns Nothing.
      If index < 0 OrElse index > Me.Count Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_121"))
      End If

      Dim toolItem As New ListToolItem(key)

      Try
        Me.InternalInsert(index, toolItem)
      Catch
        Return Nothing
      End Try

      Return toolItem
    End Function

    Public Overloads Function Insert(ByVal index As Integer, ByVal key As String, ByVal text As String) As ListToolItem
      If index < 0 OrElse index > Me.Count Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_121"))
      End If

      Dim toolItem As New ListToolItem(key, text, False)

      Try
        Me.InternalInsert(index, toolItem)
      Catch
        Return Nothing
      End Try

      Return toolItem
    End Function

    Public Overloads Function Insert(ByVal index As Integer, ByVal key As String, ByVal text As String, ByVal isChecked As Boolean) As ListToolItem
      If index < 0 OrElse index > Me.Count Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_121"))
      End If

      Dim toolItem As New ListToolItem(key, text, isChecked)

      Try
        Me.InternalInsert(index, toolItem)
      Catch
        Return Nothing
      End Try

      ' The requested index is used as the selection because the range check guarantees the item
      ' was placed there.
      If isChecked AndAlso index > -1 Then
        Me.ListTool.SelectedItemIndex = index
      End If

      Return toolItem
    End Function

#End Region    ' Insert

#Region "IsFixedSize"

    Private ReadOnly Property System_Collections_IList_IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
      Get
        Return False
      End Get
    End Property

#End Region    ' IsFixedSize

#Region "Remove"


    ''' <summary>
    ''' Validates the object, then delegates to the typed Remove.
    ''' </summary>
    Private Sub System_Collections_IList_Remove(ByVal value As Object) Implements System.Collections.IList.Remove
      If Nothing Is value Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_18"))
      End If

      Dim toolItem As ListToolItem = TryCast(value, ListToolItem)

      If toolItem Is Nothing Then
        Throw New ArgumentException(SR.GetString("LER_Exception_5", value.GetType().Name))
      End If

      Me.Remove(toolItem)

    End Sub

    Public Overloads Sub Remove(ByVal listToolItem As ListToolItem)
      ' Nothing throws here. InternalRemove itself would silently ignore Nothing.
      If listToolItem Is Nothing Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_13"))
      End If

      Me.InternalRemove(listToolItem)
    End Sub

#End Region    ' Remove

#Region "RemoveAt"

    Public Sub RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
      ' Valid indices are 0 to Count - 1. For an empty collection, every index throws.
      If index >= Me.Count OrElse index < 0 Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_8"))
      End If

      Dim toolItem As ListToolItem = Me(index)

      If toolItem IsNot Nothing Then
        Me.InternalRemove(toolItem)
      End If
    End Sub

#End Region    ' RemoveAt

#End Region    ' Public Methods

#Region "Protected Methods"

#Region "OnDispose"

    Protected Overrides Sub OnDispose()
      ' Each item is unsubscribed and disposed before the base list is emptied. Unlike Clear, no
      ' ListToolItems notification is raised.
      For Each item As ListToolItem In Me
        RemoveHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        item.Dispose()
      Next item
      Me.InternalClear()
    End Sub

#End Region    ' OnDispose

#Region "OnSubObjectPropChanged"

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
      ' Every item change reaches the collection's listeners as a ListToolItem notification
      ' wrapping the original change.
      Me.NotifyPropChange(PropertyIds.ListToolItem, propChange)
    End Sub

#End Region    ' OnSubObjectPropChanged

#End Region    ' Protected Methods

#Region "Internal Methods"

#Region "ClearHelper"

    ''' <summary>
    ''' Unsubscribes every item before clearing so removed items no longer feed this collection.
    ''' Passing False lets internal callers empty the list without raising ListToolItems.
    ''' </summary>
    Friend Sub ClearHelper(ByVal notifyListeners As Boolean)
      For Each item As ListToolItem In Me
        RemoveHandler item.SubObjectPropChanged, Me.SubObjectPropChangeHandler
      Next item

      Me.InternalClear()

      If notifyListeners Then
        Me.NotifyPropChange(PropertyIds.ListToolItems)
      End If
    End Sub

#End Region    ' ClearHelper

#Region "Initialize"

    ''' <summary>
    ''' Must run after deserialization and before the items are used. It sets the owner, then adds
    ''' each buffered item and connects its appearance. Each add raises its own ListToolItems
    ''' notification.
    ''' </summary>
    Friend Sub Initialize(ByVal listTool As Infragistics.Win.UltraWinToolbars.ListTool)
      Me.owningListTool = listTool

      For Each item As ListToolItem In Me.DeserializedTools
        Me.InternalAdd(item)
        item.Initialize(Me)
      Next item
    End Sub

#End Region    ' Initialize

#Region "InternalAdd"

    Friend Shadows Function InternalAdd(ByVal listToolItem As ListToolItem) As Integer
      ' The subscription is made before the item enters the base list, so changes raised during or
      ' after the add are forwarded.
      AddHandler listToolItem.SubObjectPropChanged, Me.SubObjectPropChangeHandler

      ' Add the item to the base class colleciton
      '
      Dim index As Integer = MyBase.InternalAdd(listToolItem)
      ' Raised once per added item, after the base add returns its index.
      Me.NotifyPropChange(PropertyIds.ListToolItems)

      Return index
    End Function

#End Region    ' InternalAdd

#Region "InternalRemove"

    ''' <summary>
    ''' Removes first, then unsubscribes, then notifies, so listeners see a list that no longer
    ''' contains the item.
    ''' </summary>
    Friend Shadows Sub InternalRemove(ByVal listToolItem As ListToolItem)
      ' Don't attempt to remove a NULL item
      '
      If listToolItem Is Nothing Then
        Return
      End If

      ' Remove the item from the base class collection
      '
      MyBase.InternalRemove(listToolItem)

      ' Decouple the item from the list-based tool
      '
      RemoveHandler listToolItem.SubObjectPropChanged, Me.SubObjectPropChangeHandler

      Me.NotifyPropChange(PropertyIds.ListToolItems)
    End Sub

#End Region    ' InternalRemove

#End Region    ' Internal Methods

#Region "Explicit Interface Members"

    ''' <summary>
    ''' After its own checks it routes through Add(Object), which validates again and calls
    ''' InternalAdd.
    ''' </summary>
    Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
      If Nothing Is value Then
        Throw New ArgumentException(SR.GetString("LE_V2_Exception_14"))
      End If

      Dim toolItem As ListToolItem = TryCast(value, ListToolItem)

      If toolItem Is Nothing Then
        Throw New ArgumentException(SR.GetString("LER_Exception_4", value.GetType().Name))
      End If

      Return Me.Add(CObj(toolItem))

    End Function

    Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
      Get
        ' Reading by position is supported. Assigning through the IList indexer always throws
        ' NotSupportedException.
        Return MyBase.GetItem(index)
      End Get
      Set(ByVal value As Object)
        Throw New NotSupportedException(SR.GetString("LE_V2_Exception_20"))
      End Set
    End Property

#End Region    ' Explicit Interface Members

#End Region    ' Methods

#Region "ListToolItemsCollectionUITypeEditor class"

    ' Disables the editor when the tool is inherited and cannot be modified
    '
    Public NotInheritable Class ListToolItemsCollectionUITypeEditor
      Inherits CollectionEditor

      ''' <summary>
      ''' The collection type is handed to CollectionEditor, which uses it to build the editing
      ''' dialog.
      ''' </summary>
      Public Sub New(ByVal type As Type)
        MyBase.New(type)
      End Sub    ' New ( type )

      ' EDITSTYLE: Overridden to handle inherited, read-only tools
      ' ============================================================================================
      '
      Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle

        ' An MdiWindowListTool gets no editor, so its items cannot be edited from the property
        ' grid.
        If TypeOf context.Instance Is MdiWindowListTool Then
          Return UITypeEditorEditStyle.None
        End If

        ' The edited object may be the tool itself or a CustomizeToolSurrogate wrapping it. When
        ' the tool is found and InheritedResolved is True, editing is disabled. Otherwise the
        ' standard collection editor style is used.
        Dim tool As ToolBase = TryCast(context.Instance, ToolBase)

        ' The instance may be a CustomizeToolSurrogate, so retrieve the tool from it
        If tool Is Nothing Then
          Dim customizeTool As CustomizeToolSurrogate = TryCast(context.Instance, CustomizeToolSurrogate)

          If customizeTool IsNot Nothing Then
            tool = customizeTool.Tool
          End If
        End If

        ' If the tool is an inherited, readonly tool, disable the editor
        If tool IsNot Nothing AndAlso tool.InheritedResolved = True Then
          Return UITypeEditorEditStyle.None
        End If

        Return MyBase.GetEditStyle(context)

      End Function

    End Class    ' ListToolItemsCollectionUITypeEditor class

#End Region    ' ListToolItemsCollectionUITypeEditor class

#Region "ListToolItemEnumerator class"

    ''' <summary>
    ''' Enumerates the collection through the shared disposable enumerator base and exposes each
    ''' element typed as ListToolItem.
    ''' </summary>
    Public Class ListToolItemEnumerator
      Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

      Public Sub New(ByVal listToolItems As Infragistics.Win.UltraWinToolbars.ListToolItemsCollection)
        MyBase.New(listToolItems)
      End Sub    ' New ( listToolItems )

#Region "ListToolItemsCollection.ListToolItemEnumerator.Current"

      Public Overloads ReadOnly Property Current() As Infragistics.Win.UltraWinToolbars.ListToolItem
        Get
          ' The cast relies on the collection holding only ListToolItem instances, which every add
          ' and insert path enforces.
          Return CType(MyBase.Current, Infragistics.Win.UltraWinToolbars.ListToolItem)
        End Get
      End Property    ' Current {ReadOnly} As ListToolItemsCollection.ListToolItemEnumerator.Current

#End Region    ' ListToolItemsCollection.ListToolItemEnumerator.Current

    End Class    ' ListToolItemEnumerator class

#End Region    ' ListToolItemEnumerator class

  End Class    ' ListToolItemsCollection

End Namespace
