Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Collections
Imports System.Windows.Forms
Imports System.Design
Imports System.Drawing.Design
Imports System.ComponentModel.Design.Serialization
Imports Microsoft.Win32
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinSchedule

Namespace Infragistics.Win.UltraWinSchedule
    ''' <summary>
    '''    Base class for the <see cref="NotesDataBinding"/> class; it contains the common functionality that would be in a 
    '''    combined <see cref="DataBindingsCollection"/>, did one exist.
    ''' </summary>
    Public MustInherit Class DataBindingsBase
        Inherits SubObjectBase

#Region "Private members"

        Private _dataSource As Object = Nothing
        Private _dataMember As String = Nothing
        Private _bindingContextControl As Control = Nothing
        Private _bindingContext As BindingContext = Nothing
        Private bindingManager As BindingManagerBase = Nothing
        Private _propertyNames() As String = Nothing
        Private _propertyDescriptors() As PropertyDescriptor = Nothing
        Private _ownerCalendarInfo As UltraCalendarInfo = Nothing
        Private _showErrorMessageBox As Boolean = True
        Private isSynchronized As Boolean = False
        Private _isInOnBindingListChanged As Boolean = False

#End Region ' Private members

#Region "Constructor..."

        ''' <summary>
        ''' <para class="body">
        '''     Constructor
        ''' </para>
        ''' </summary>
        ''' <param name="ownerCalendarInfo">
        '''     <para class="body">
        '''         A <see cref="UltraCalendarInfo"/> that owns this Data Bindings class.
        '''     </para>
        ''' </param>
        ''' <param name="size">
        '''     <para class="body">
        '''         An Integer that represents the number of columns with which this Data Bindings class works.
        '''     </para>
        ''' </param>
        Protected Sub New(ByVal ownerCalendarInfo As UltraCalendarInfo, ByVal size As Integer)
            Me._ownerCalendarInfo = ownerCalendarInfo

            ReDim Me._propertyNames(size - 1)
            ReDim Me._propertyDescriptors(size - 1)
        End Sub

#End Region

#Region "Internal properties..."

        Friend ReadOnly Property PropertyNames() As String()
            Get
                Return Me._propertyNames
            End Get
        End Property

        Friend ReadOnly Property PropertyDescriptors() As PropertyDescriptor()
            Get
                Return _propertyDescriptors
            End Get
        End Property

        Friend ReadOnly Property OwnerCalendarInfo() As UltraCalendarInfo
            Get
                Return Me._ownerCalendarInfo
            End Get
        End Property

        Friend Property ShowErrorMessageBox() As Boolean
            Get
                Return Me._showErrorMessageBox
            End Get
            Set(ByVal Value As Boolean)
                Me._showErrorMessageBox = Value
            End Set
        End Property

#End Region ' Internal properties...

#Region "Protected abstract methods..."

        'Return a PropertyDescriptor for the item of the object.
        Protected MustOverride Function ItemPropertyDescriptorCreator(ByVal type As Type, ByVal name As String) As PropertyDescriptor

        '******************** FOR SYNCHRONIZATION IMPLEMENTATION ONLY ********************
        Friend MustOverride ReadOnly Property ItemList() As DataBoundItemsBase

        Friend MustOverride Function DataBoundItemCreator(ByVal listIndex As Int32, ByVal listObject As Object, <System.Runtime.InteropServices.Out()> ByRef isValidItem As Boolean) As IDataBoundItem

        '******************** FOR SYNCHRONIZATION IMPLEMENTATION ONLY ********************

#End Region ' Protected abstract methods...

#Region "Public properties..."

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_DataBindingsBase_P_DataSource")> _
             <System.ComponentModel.TypeConverter("System.Windows.Forms.Design.DataSourceConverter, System.Design")> _
        <DefaultValue(CType(Nothing, String))> _
        <RefreshProperties(RefreshProperties.All)> _
        Public Property DataSource() As Object
            Get
                Return Me._dataSource
            End Get
            Set(ByVal Value As Object)
                ' An equal value is a no-op, but only when a source is already set; assigning
                ' Nothing over Nothing still rebuilds the binding.
                If (Not Me._dataSource Is Nothing AndAlso Me._dataSource.Equals(Value) = True) Then
                    Return
                End If

                ' Unhook Disposed before the field changes, so a source that is being replaced can
                ' no longer clear this binding when it is disposed later.
                If (Not Me._dataSource Is Nothing AndAlso TypeOf Me._dataSource Is IComponent) Then
                    RemoveHandler CType(Me._dataSource, System.ComponentModel.IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
                End If

                ' The field must hold the new source before SetDataBindingHelper runs, because
                ' that method reads it to find the binding manager.
                Me._dataSource = Value

                Me.SetDataBindingHelper()

                If (Not Me._dataSource Is Nothing AndAlso TypeOf Me._dataSource Is IComponent) Then
                    AddHandler CType(Me._dataSource, System.ComponentModel.IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
                End If

                Me.NotifyPropChange(PropertyIds.DataSource)
            End Set
        End Property

        ''' <summary>
        ''' Clears both source and member through SetDataBinding, which rebuilds the binding with no
        ''' manager and so unhooks the list events.
        ''' </summary>
        Private Sub OnDataSourceDisposed(ByVal sender As Object, ByVal e As EventArgs)
            ' Reset the ColumnsCollection if the associated DataSource is disposed.

            Me.SetDataBinding(Nothing, Nothing)
        End Sub


        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_DataBindingsBase_P_DataMember")> _
        <DefaultValue(CType(Nothing, String))> _
        <RefreshProperties(RefreshProperties.All)> _
        <Editor("System.Windows.Forms.Design.DataMemberListEditor, System.Design", _
            "System.Drawing.Design.UITypeEditor, System.Drawing")> _
        Public Property DataMember() As String
            Get
                Return Me._dataMember
            End Get
            Set(ByVal Value As String)
                If (Not Me._dataMember Is Nothing AndAlso Me._dataMember.Equals(Value) = True) Then
                    Return
                End If

                ' Nothing is stored as String.Empty; FixSingleChapteredColumn treats Nothing and
                ' an empty member alike.
                If (Value Is Nothing) Then
                    Value = String.Empty
                End If
                Me._dataMember = Value
                Me.SetDataBindingHelper()
                Me.NotifyPropChange(PropertyIds.DataMember)
            End Set
        End Property

        <LocalizedCategory("LC_Data")> _
        <LocalizedDescription("LD_DataBindingsBase_P_BindingContextControl")> _
        <DefaultValue(CType(Nothing, String))> _
        <RefreshProperties(RefreshProperties.All)> _
        <TypeConverter("System.ComponentModel.ReferenceConverter")> _
        Public Property BindingContextControl() As Control
            Get
                Return Me._bindingContextControl
            End Get
            Set(ByVal Value As Control)
                ' The context is copied from the control only at assignment; a later change to the
                ' control's BindingContext is not picked up here.
                If System.Object.ReferenceEquals(Me._bindingContextControl, Value) = True Then
                    Return
                End If

                If Not Me._bindingContextControl Is Nothing Then
                    Me._bindingContext = Nothing
                End If
                Me._bindingContextControl = Value
                If Not Me._bindingContextControl Is Nothing Then
                    Me._bindingContext = Me._bindingContextControl.BindingContext
                End If

                Me.SetDataBindingHelper()

                Me.NotifyPropChange(PropertyIds.BindingContextControl)
            End Set
        End Property

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property BindingContext() As BindingContext
            Get
                Return Me._bindingContext
            End Get
            Set(ByVal Value As BindingContext)
                If Me._bindingContext Is Value Then
                    Return
                End If

                ' Setting a context directly detaches the control, so no deferred SyncCallback is
                ' scheduled; sync then comes only from list events or RefreshData.
                Me._bindingContext = Value
                Me._bindingContextControl = Nothing
                Me.SetDataBindingHelper()

                Me.NotifyPropChange(PropertyIds.BindingContext)
            End Set
        End Property

#End Region ' Public properties

#Region "Public methods..."

        '************************************************************
        ' Class. SetDataBinding
        '
        ' Description. Associate this object with the given dataSource/dataMember pair
        ' for synchronization.
        '
        ' Parameters. dataSource, dataMember
        ' 
        ' Return value. None.
        '
        '************************************************************
        Public Sub SetDataBinding(ByVal dataSource As Object, ByVal dataMember As String)
            ' Unlike the property setters, this raises no change notification and stores
            ' dataMember as given, including Nothing.
            If (Not Me._dataSource Is Nothing AndAlso TypeOf Me._dataSource Is IComponent) Then
                RemoveHandler CType(Me._dataSource, System.ComponentModel.IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
            End If
            Me._dataSource = dataSource
            Me._dataMember = dataMember
            SetDataBindingHelper()
            If (Not Me._dataSource Is Nothing AndAlso TypeOf Me._dataSource Is IComponent) Then
                AddHandler CType(Me._dataSource, System.ComponentModel.IComponent).Disposed, New EventHandler(AddressOf Me.OnDataSourceDisposed)
            End If
        End Sub

        '******************** FOR SYNCHRONIZATION IMPLEMENTATION ONLY **********************

        'Set up a data binding associated with the current dataSource.
        'This function should only be called directly from the Set for DataSource and DataMember.
        Private Sub SetDataBindingHelper()
            ' Save the current binding manager so we can tell if it changed.

            Dim oldBindingManager As BindingManagerBase = Me.bindingManager

            ' Unhook the old datasource events.

            Me.WireDataSource(False)

            ' BindingContext returns the same manager for the same source and member pair, so
            ' reassigning an unchanged pair keeps oldBindingManager and skips the reinitialization
            ' below.
            If Not Me._dataSource Is Nothing AndAlso Not Me._bindingContext Is Nothing Then
                Me.bindingManager = Me._bindingContext.Item(Me._dataSource, Me._dataMember)
            Else
                Me.bindingManager = Nothing
            End If

            ' If the datasource is a datatable and the datamember the only chaptered column then change
            ' the binding manager to point to the chapter itself. 
            Me.FixSingleChapteredColumn()
            ' Wire only after FixSingleChapteredColumn, so the handler goes on the list that will
            ' actually be used.
            Me.WireDataSource(True)

            ' If the binding manager has changed, then reinitialize the propertyDescriptors and reset dirty flags.

            If Not Me.bindingManager Is oldBindingManager Then
                ' Throws when a mapped member name is not found on the new source; the new manager
                ' and its list wiring stay in place in that case.
                Me.InitializePropertyDescriptors()

                ' Before we get into the OnBindingListChanged logic where messge boxes should 
                ' be shown if the col mapping is incorrect, let's reset the ShowErrorMessageBox
                ' to True;

                Me._showErrorMessageBox = True

                Me.isSynchronized = False

                ' BeginInvoke needs a created handle, so without one no deferred sync is scheduled
                ' here.
                If Not Me._bindingContextControl Is Nothing AndAlso Me._bindingContextControl.IsHandleCreated = True Then
                    ' The call to SyncListObjects is turning out to be expensive as it enumerates through the entire list of 
                    ' objects that are bound.  For each of those items, it creates a DataBoundItem object and syncs it 
                    ' up with what appears at the same index in the ItemList collection.
                    ' So, at design time it can get expensive in those cases when the datasource points to a very large table.
                    ' The call to SyncCallback is being moved to the Begin/EndInvoke in designtime.
                    ' Hopefully at runtime that call will be invokved by the time UI activity takes place(?).
                    Me._bindingContextControl.BeginInvoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.SyncCallback))
                End If
            End If
        End Sub
        Friend Sub SyncCallback()
            ' Skipped when a list event already ran a full sync after the binding changed.
            If (Not Me.isSynchronized) Then

                Me.SyncListObjects()

            End If
        End Sub
        ''' <summary>
        ''' Only a CurrencyManager over an IBindingList raises ListChanged; any other manager leaves
        ''' this a no-op. RemoveHandler with a new delegate works because delegates compare by
        ''' target and method.
        ''' </summary>
        Friend Sub WireDataSource(ByVal addEvents As Boolean)
            If Not (Me.bindingManager Is Nothing) Then
                Dim currencyManager As CurrencyManager = TryCast(Me.bindingManager, CurrencyManager)
                If Not currencyManager Is Nothing Then
                    Dim list As IBindingList = TryCast(currencyManager.List, IBindingList)
                    If Not list Is Nothing Then
                        Dim handler As ListChangedEventHandler = New System.ComponentModel.ListChangedEventHandler(AddressOf OnBindingListChanged)
                        If (addEvents) Then
                            AddHandler list.ListChanged, handler
                        Else
                            RemoveHandler list.ListChanged, handler
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each case tries an incremental update and falls back to a full SyncListObjects when no
        ''' note matches or the index is negative.
        ''' </summary>
        Private Sub OnBindingListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            Try
                ' Cleared in Finally, so the flag drops even on the early Returns below or if
                ' InitializePropertyDescriptors throws.
                Me._isInOnBindingListChanged = True
                Me._showErrorMessageBox = True
                Select Case e.ListChangedType
                    Case ListChangedType.PropertyDescriptorChanged, ListChangedType.PropertyDescriptorDeleted, ListChangedType.PropertyDescriptorAdded
                        ' A schema change remaps every descriptor and dirties every note.
                        Me.InitializePropertyDescriptors()
                        Me.ItemList.DirtyList(True)
                    Case ListChangedType.ItemChanged
                        ' Only the first note carrying this ListIndex is refreshed; Return skips
                        ' the full sync.
                        If e.NewIndex >= 0 Then
                            For Each item As IDataBoundItem In Me.ItemList
                                If item.ListIndex = e.NewIndex Then
                                    item.DirtyItem(False)
                                    Return
                                End If
                            Next
                        End If
                        Me.SyncListObjects()
                    Case ListChangedType.ItemMoved
                        ' A move to the same index falls through to a full sync.
                        If e.NewIndex >= 0 AndAlso e.OldIndex >= 0 AndAlso e.NewIndex <> e.OldIndex Then
                            Dim movedItem As IDataBoundItem = Nothing
                            For Each item As IDataBoundItem In Me.ItemList
                                If movedItem Is Nothing AndAlso item.ListIndex = e.OldIndex Then
                                    movedItem = item
                                ElseIf e.OldIndex < e.NewIndex AndAlso item.ListIndex > e.OldIndex AndAlso item.ListIndex <= e.NewIndex Then
                                    item.ListIndex = item.ListIndex - 1
                                    item.ListObject = Me.CurrencyManagerList(item.ListIndex)
                                ElseIf e.OldIndex > e.NewIndex AndAlso item.ListIndex >= e.NewIndex AndAlso item.ListIndex < e.OldIndex Then
                                    item.ListIndex = item.ListIndex + 1
                                    item.ListObject = Me.CurrencyManagerList(item.ListIndex)
                                End If
                            Next
                            If Not movedItem Is Nothing Then
                                movedItem.ListIndex = e.NewIndex
                                movedItem.ListObject = Me.CurrencyManagerList(movedItem.ListIndex)
                                Return
                            End If
                        End If
                        Me.SyncListObjects()
                    Case ListChangedType.ItemAdded
                        If e.NewIndex >= 0 Then
                            Dim add As Boolean
                            ' The creator gets the row before existing notes are shifted; when it
                            ' rejects the row the notes are still shifted and no full sync runs.
                            Dim item As IDataBoundItem = Me.DataBoundItemCreator(e.NewIndex, Me.CurrencyManagerList(e.NewIndex), add)
                            For Each existingItem As IDataBoundItem In Me.ItemList
                                ' The list already holds the new row. Inserting at 2 moves
                                ' notes at 2 and 3 to 3 and 4, and each rereads its row at the
                                ' new index.
                                If existingItem.ListIndex >= e.NewIndex Then
                                    existingItem.ListIndex = existingItem.ListIndex + 1
                                    existingItem.ListObject = Me.CurrencyManagerList(existingItem.ListIndex)
                                End If
                            Next
                            If add Then
                                Me.ItemList.Add(item)
                            End If
                            Me.ItemList.DirtyList(False)
                        Else
                            Me.SyncListObjects()
                        End If
                    Case ListChangedType.ItemDeleted
                        ' The row is already gone from the list, so a note moving from 4 to 3
                        ' rereads the same row it had before.
                        If e.NewIndex >= 0 Then
                            ' Before the shift, only the deleted row's note carries NewIndex; the
                            ' first such note in ItemList order is removed.
                            Dim removed As Boolean = False
                            Dim i As Int32
                            For i = 0 To Me.ItemList.Count - 1
                                Dim item As IDataBoundItem = CType(Me.ItemList(i), IDataBoundItem)

                                If item.ListIndex = e.NewIndex Then
                                    Me.ItemList.RemoveAt(i)
                                    removed = True
                                    Exit For
                                End If
                            Next

                            For Each existingItem As IDataBoundItem In Me.ItemList
                                If existingItem.ListIndex > e.NewIndex Then
                                    existingItem.ListIndex = existingItem.ListIndex - 1
                                    existingItem.ListObject = Me.CurrencyManagerList(existingItem.ListIndex)
                                End If
                            Next

                            If removed Then
                                Me.ItemList.DirtyList(False)
                                Return
                            End If
                        End If
                        Me.SyncListObjects()
                    Case ListChangedType.Reset
                        Me.SyncListObjects()
                End Select
            Finally
                Me._isInOnBindingListChanged = False
            End Try
        End Sub

        ''' <summary>
        ''' Applies whenever every item property is a non-array IList, using the first one. Member
        ''' "Customers" with first list property "Orders" becomes "Customers.Orders". With no
        ''' properties nothing changes.
        ''' </summary>
        Private Sub FixSingleChapteredColumn()
            ' If the datasource is a datatable and the datamember only single chaptered column then change
            ' the binding manager to point to the chapter itself. 

            If Me.bindingManager Is Nothing Then
                Return
            End If

            Dim singleChapteredColumn As Boolean = True
            Dim chapteredColName As String = Nothing

            For Each pd As PropertyDescriptor In Me.bindingManager.GetItemProperties()
                If (GetType(System.Collections.IList).IsAssignableFrom(pd.PropertyType) AndAlso _
                    Not (GetType(System.Array).IsAssignableFrom(pd.PropertyType))) Then
                    If chapteredColName Is Nothing Then
                        chapteredColName = pd.Name
                    End If
                Else
                    singleChapteredColumn = False
                    Exit For
                End If
            Next

            If singleChapteredColumn AndAlso Not (chapteredColName Is Nothing) Then

                Dim newMember As String
                If Me._dataMember IsNot Nothing AndAlso Me._dataMember.Length <> 0 Then
                    newMember = Me._dataMember + "." + chapteredColName
                Else
                    newMember = chapteredColName
                End If

                Me.bindingManager = Me.BindingContext(Me._dataSource, newMember)
            End If
        End Sub

        'Get the property descriptors for the datasource. It is possible
        'to get a previously set bindingManager passed in in case of using
        'this function to refresh the descriptors.
        Protected Sub InitializePropertyDescriptors()
            Dim i As Int32

            ' Cleared first so descriptors from a previous source never survive a rebind.
            For i = 0 To Me._propertyDescriptors.Length - 1
                Me._propertyDescriptors(i) = Nothing
            Next

            If Me.bindingManager Is Nothing Then
                Return
            End If

            Dim itemProps As PropertyDescriptorCollection = DataBindingUtils.GetItemProperties(Me.bindingManager, New DataBindingUtils.ValuePropertyDescriptorCreator(AddressOf Me.ItemPropertyDescriptorCreator))

            ' List-typed fields never map, so a name that matches only such a field ends in the
            ' exception below.
            For Each pd As PropertyDescriptor In itemProps
                If (Not (GetType(System.Collections.IList).IsAssignableFrom(pd.PropertyType)) OrElse _
                    GetType(System.Array).IsAssignableFrom(pd.PropertyType)) Then
                    ' Each field fills the first unmapped slot whose name matches case-sensitively
                    ' under the current culture. If two members name the same field, only the
                    ' first is mapped and the second throws below.
                    For i = 0 To Me._propertyNames.Length - 1
                        If Not Me._propertyNames(i) Is Nothing AndAlso _
                            Me._propertyNames(i).Length > 0 AndAlso _
                            Me._propertyDescriptors(i) Is Nothing AndAlso _
                        String.Compare(Me._propertyNames(i), pd.Name, False, System.Globalization.CultureInfo.CurrentCulture) = 0 Then

                            Me._propertyDescriptors(i) = pd
                            Exit For
                        End If
                    Next
                End If
            Next

            ' Nothing or empty names are allowed and stay unmapped; any other unmatched name
            ' throws with the localized text followed by the name.
            For i = 0 To Me._propertyNames.Length - 1
                If Not Me._propertyNames(i) Is Nothing AndAlso Not Me._propertyNames(i).Length = 0 AndAlso Me._propertyDescriptors(i) Is Nothing Then

                    Throw New Exception(SR.GetString("LE_DataBinding_BadMemberName") & Me._propertyNames(i))
                End If
            Next
        End Sub

        Protected Overridable Sub SyncListObjects()
            ' In design mode no notes are built from rows and isSynchronized stays False.
            If Me.bindingManager Is Nothing OrElse Me._ownerCalendarInfo.DesignMode OrElse Me.CurrencyManagerList Is Nothing Then
                Return
            End If

            ' set this flag to keep us from calling SyncObject more then once 
            ' for the same set of notifications. This can happen when assigning 
            ' ultracombobox to ultragrid.

            Me.isSynchronized = True

            Me.FullSynchronization(Me.ItemList, Me.CurrencyManagerList)

            Me.ItemList.DirtyList(False)
        End Sub

        ''' <summary>
        ''' Rebuilds itemList to mirror boundList in row order, reusing items whose ListObject
        ''' matches a row by comparison key and creating the rest.
        ''' </summary>
        Protected Overridable Sub FullSynchronization(ByVal itemList As IList, ByVal boundList As IList)
            Dim boundListHash As New Hashtable(boundList.Count, (CType(0.9, Single)))

            Dim i As Int32 = 0
            Dim objectKey As Object
            While i < boundList.Count
                objectKey = DataBindingUtils.GetObjectForComparison(boundList(i))

                ' A row without a key aborts before itemList is touched; the caller still marks
                ' the list synchronized and raises DirtyList.
                If objectKey Is Nothing Then

                    ' if objectKey is null we can't fullsynchronize
                    Return
                End If
                ' With duplicate keys the last row index wins.
                boundListHash(objectKey) = i
                i += 1
            End While

            ' create an array of DataboundItems which
            ' we will use to synchronize the column collection
            ' based on matching listObject inside each Dbi 
            ' with objects inside boundList.
            Dim newItems() As Object = New Object(boundList.Count - 1) {}

            ' sync each dbi with objects inside the boundList
            i = 0
            While i < itemList.Count
                Dim item As IDataBoundItem = CType(itemList(i), IDataBoundItem)
                Dim listIndex As Object = Nothing
                ' Items with no ListObject, or whose row is gone, are dropped by the Clear below.
                If Not item Is Nothing AndAlso Not item.ListObject Is Nothing Then
                    listIndex = boundListHash(DataBindingUtils.GetObjectForComparison(item.ListObject))
                End If

                If listIndex IsNot Nothing Then
                    Dim index As Int32 = CType(listIndex, Int32)
                    item.ListIndex = index
                    item.ListObject = boundList(index)
                    ' A clone is stored. If two items match the same row, the later one wins.
                    newItems(index) = item.CloneItem()
                    item.DirtyItem(False)
                End If
                i += 1
            End While

            ' Cleared only after every old item has been read, since matching needs the old
            ' contents.
            itemList.Clear()
            i = 0

            While i < boundList.Count
                Dim item As IDataBoundItem = CType(newItems(i), IDataBoundItem)

                If item Is Nothing Then
                    Dim add As Boolean
                    item = Me.DataBoundItemCreator(i, boundList(i), add)
                    ' A rejected row gets no item, so after such a skip an item's position in
                    ' itemList differs from its ListIndex.
                    If Not add Then
                        i += 1
                        Continue While
                    End If
                End If

                itemList.Add(item)
                i += 1
            End While
        End Sub

        ''' <summary>
        ''' Nothing when there is no manager or it is not a CurrencyManager.
        ''' </summary>
        Protected ReadOnly Property CurrencyManagerList() As IList
            Get
                ' pick the list off the dataSource
                If Not TypeOf Me.bindingManager Is CurrencyManager Then

                    Return Nothing
                End If
                Return CType(Me.bindingManager, CurrencyManager).List
            End Get
        End Property

        Friend ReadOnly Property BindingList() As IBindingList
            Get
                ' pick the list off the dataSource
                Return TryCast(Me.CurrencyManagerList, IBindingList)
            End Get
        End Property


        '******************** FOR SYNCHRONIZATION IMPLEMENTATION ONLY **********************

        Public Sub RefreshData()
            Me.SyncListObjects()
        End Sub

        '************************************************************
        ' Class. ConvertHelper
        '
        ' Description. Conversion from the obejct to the give destinationType.
        '
        ' Parameters. source, destinationType.
        ' 
        ' Return value. The converted source.
        '
        '************************************************************
        Friend Function ConvertHelper(ByVal source As Object, ByVal destinationType As Type) As Object
            Dim conversionLoss As Boolean
            ' Invariant culture with no format string or provider; dates use ConvertDateTimeHelper
            ' instead.
            Return DataBindingUtils.DataBindConvert(source, destinationType, System.Globalization.CultureInfo.InvariantCulture, Nothing, Nothing, conversionLoss)
        End Function

        Friend Shared Sub BeginEdit(ByVal listObject As Object)
            ' Calls BeginEdit on the IEditableObject to make sure PropertyChanged events
            ' are turned off because the property changed event should be fired allways.
            Dim o As IEditableObject = TryCast(listObject, IEditableObject)

            ' Objects without IEditableObject are left as they are.
            If Not o Is Nothing Then
                o.BeginEdit()
            End If
        End Sub

        Friend Shared Sub EndEdit(ByVal listObject As Object)
            Dim o As IEditableObject = TryCast(listObject, IEditableObject)

            If Not o Is Nothing Then
                o.EndEdit()
            End If
        End Sub

#End Region ' Public methods...

#Region "Internal properties...."
        Friend ReadOnly Property IsInOnBindingListChanged() As Boolean
            Get
                Return Me._isInOnBindingListChanged
            End Get
        End Property

#End Region ' Internal properties....

#Region "Serialization..."
        Public Function ShouldSerialize() As Boolean
            Return Me._dataSource IsNot Nothing OrElse _
                   Me._dataMember IsNot Nothing OrElse _
                   Not Me._bindingContextControl Is Nothing
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub Reset()
            ' Clearing the context first also clears the control and leaves no manager, so list
            ' events are unhooked at the first step. DataMember ends up as String.Empty, not
            ' Nothing.
            Me.BindingContext = Nothing
            Me.BindingContextControl = Nothing
            Me.DataMember = Nothing
            Me.DataSource = Nothing
            Me.ResetTag()
        End Sub
#End Region ' Serialization...

    End Class

#Region "DataBoundItemsBase"

    Partial Friend MustInherit Class DataBoundItemsBase
        Implements IList, ICollection, IEnumerable

    End Class


#End Region ' DataBoundItemsBase
End Namespace
