Imports System
Imports System.Data
Imports System.Drawing
Imports System.ComponentModel
Imports System.Collections
Imports DevExpress.XtraEditors.Controls
Namespace DevExpress.XtraEditors.ListControls
    ''' <summary>
    ''' A class used in data binding
    ''' </summary>
    Public Class ListDataAdapter
        Implements IDisposable

#Region "Data Class"
        Public Event ListChanged As ListChangedEventHandler
        Public Event DataSourceChanged As EventHandler

        ''' <summary>
        ''' Creates an instance of the ListDataAdapter class
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Disposes of the ListDataAdapter instance
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            ' Clearing DataSource unhooks the Disposed and ListChanged handlers and raises
            ' DataSourceChanged.
            DataSource = Nothing
        End Sub

        ''' <summary>
        ''' Gets the index of an item with a certain data source field value
        ''' </summary>
        ''' <param name="propName">A string that specifies the name of the data source field</param>
        ''' <param name="obj">An object that specifies the searched value</param>
        ''' <returns>An integer value that specifies the index of the found item</returns>
        Public Function FindValueIndex(ByVal propName As String, ByVal obj As Object) As Integer
            Return Me.FindValueIndex(propName, obj, 0)
        End Function

        ''' <summary>
        ''' Gets the index of an item with a certain data source field value, using an index of a starting item
        ''' </summary>
        ''' <param name="propName">A string that specifies the name of the data source field</param>
        ''' <param name="obj">An object that specifies the searched value</param>
        ''' <param name="indexFrom">The index of a starting item</param>
        ''' <returns>An integer value that specifies the index of the found item</returns>
        Public Overridable Function FindValueIndex(ByVal propName As String, ByVal obj As Object, ByVal indexFrom As Integer) As Integer
            ' Returns the first match at or after indexFrom. A negative start counts as 0, and an
            ' empty list gives -1.
            Dim i As Integer
            If ItemCount = 0 Then Return -1
            If indexFrom < 0 Then indexFrom = 0
            ' Field lookup order is a property descriptor, then unbound data, then the whole item.
            ' When no field matches, propName is ignored and each item itself is compared.
            Dim propertyDescriptor As PropertyDescriptor = GetPropertyDescriptor(propName)
            If propertyDescriptor IsNot Nothing Then
                For i = indexFrom To ItemCount - 1
                    Dim listItem As Object = List(i)
                    If ObjectsEqual(obj, propertyDescriptor.GetValue(listItem)) Then Return i
                Next i
            ElseIf Me.UnboundDataExists Then
                For i = indexFrom To ItemCount - 1
                    Dim itemUnbound As Object = GetUnboundData(propName, i)
                    If ObjectsEqual(obj, itemUnbound) Then Return i
                Next i
            Else
                For i = indexFrom To ItemCount - 1
                    Dim itemObject As Object = List(i)
                    If ObjectsEqual(obj, itemObject) Then Return i
                Next i
            End If
            Return -1
        End Function

        ''' <summary>
        ''' Gets the value of item at the specified index
        ''' </summary>
        ''' <param name="fieldName">A string that specifies the name of the data source field</param>
        ''' <param name="index">An integer value that specifies the index of the required item</param>
        ''' <returns>An object that represents the value of <i>fieldName</i> in the <i>index</i>ed <b>DataSource</b> row</returns>
        Public Overridable Function GetValueAtIndex(ByVal fieldName As String, ByVal index As Integer) As Object
            ' An out-of-range index gives Null: DBNull for a DataView, otherwise Nothing. An
            ' unknown field returns the whole item.
            If index < 0 OrElse index > ItemCount - 1 Then Return [Null]
            Dim item As Object = List(index)
            Dim propertyDescriptor As PropertyDescriptor = GetPropertyDescriptor(fieldName)
            If propertyDescriptor IsNot Nothing Then
                item = propertyDescriptor.GetValue(item)
            ElseIf Me.UnboundDataExists Then
                item = GetUnboundData(fieldName, index)
            End If
            Return item
        End Function

        ''' <summary>
        ''' Changes the value of the item with the specified index for a defined data source field
        ''' </summary>
        ''' <param name="fieldName">A string that specifies the name of the data source field</param>
        ''' <param name="index">An integer value that specifies the index of the required item</param>
        ''' <param name="value">An object that specifies a new value</param>
        Public Overridable Sub SetValueAtIndex(ByVal fieldName As String, ByVal index As Integer, ByVal value As Object)
            If index < 0 OrElse index > ItemCount - 1 Then Return
            Dim prop As PropertyDescriptor = GetPropertyDescriptor(fieldName)
            If prop IsNot Nothing Then
                Dim o As Object = List(index)
                ' EndEdit sits in Finally, so an edit opened by BeginEdit is always closed.
                Dim p As IEditableObject = TryCast(o, IEditableObject)
                If p IsNot Nothing Then p.BeginEdit()

                Try
                    ' Q236751 - prevent exception if field was incorrectly marked as Identity
                    Try
                        ' A DataRowView is written through its column indexer rather than the
                        ' descriptor.
                        If TypeOf o Is DataRowView Then
                            CType(o, DataRowView)(fieldName) = value
                        Else
                            prop.SetValue(o, value)
                        End If
                    Catch
                    End Try
                Finally
                    If p IsNot Nothing Then
                        p.EndEdit()
                    End If
                End Try
            ElseIf Me.UnboundDataExists Then
                SetUnboundData(fieldName, index, value)
            Else
                ' With no field and no unbound data, the item itself is replaced.
                List(index) = value
            End If
        End Sub

        ''' <summary>
        ''' Gets the data source row with a specific index
        ''' </summary>
        ''' <param name="index">An integer value that specifies the index of the searched data source row</param>
        ''' <returns>An object that represents a data source row with the required index</returns>
        Public Overridable Function GetDataSourceRowAtIndex(ByVal index As Integer) As Object
            ' Returns Nothing, never DBNull, when there is no list or the index is out of range.
            If List Is Nothing OrElse index < 0 OrElse index > List.Count - 1 Then Return Nothing
            Return List(index)
        End Function

        ''' <summary>
        ''' Gets a property collection for the DataSource
        ''' </summary>
        Public ReadOnly Property PropertyCollection() As PropertyDescriptorCollection
            Get
                ' An ITypedList describes its fields even when empty. Other lists take their
                ' fields from the first item, so an empty list has none, and later items are read
                ' with the first item's descriptors.
                If TypeOf List Is ITypedList Then Return TryCast(List, ITypedList).GetItemProperties(Nothing)
                If ItemCount > 0 Then
                    Dim prop As PropertyDescriptorCollection = TypeDescriptor.GetProperties(List(0))
                    ' An empty collection is normalised to Nothing.
                    If prop Is Nothing OrElse prop.Count = 0 Then Return Nothing
                    Return prop
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the PropertyDescriptor object for a data source field with a specific name
        ''' </summary>
        ''' <param name="propName">A string that specifies the name of the data source field</param>
        ''' <returns>A PropertyDescriptor object that represents the required data source field</returns>
        Public Function GetPropertyDescriptor(ByVal propName As String) As PropertyDescriptor
            ' The collection is rebuilt and scanned linearly on every call, including each
            ' FindValueIndex and value access.
            Dim properties As PropertyDescriptorCollection = PropertyCollection
            If properties Is Nothing Then Return Nothing
            Dim i As Integer
            For i = 0 To properties.Count - 1
                Dim propertyDesc As PropertyDescriptor = properties(i)
                If propertyDesc.Name = propName Then Return propertyDesc
            Next i
            Return Nothing
        End Function

        ''' <summary>
        ''' Gets the type of a data source field with the specified name
        ''' </summary>
        ''' <param name="propName">A string that specifies the name of the data source field</param>
        ''' <returns>A Type value that defines the type of the required data source field</returns>
        Public Function GetFieldType(ByVal propName As String) As Type
            Dim desc As PropertyDescriptor = GetPropertyDescriptor(propName)
            If desc IsNot Nothing Then Return desc.PropertyType
            ' An unknown field reports Object rather than Nothing.
            Return GetType(Object)
        End Function

        ''' <summary>
        ''' Gets a value indicating whether a data source contains the specified field
        ''' </summary>
        ''' <param name="propName">A string that specifies the name of a data source field to check</param>
        ''' <returns>True if the <i>propName</i>-specified field is contained within the data source; otherwise, False</returns>
        Public Function PropertyIsInList(ByVal propName As String) As Boolean
            Dim desc As PropertyDescriptor = GetPropertyDescriptor(propName)
            Return desc IsNot Nothing
        End Function

        ''' <summary>
        ''' Determines whether a data source field with the specified name is hidden
        ''' </summary>
        ''' <param name="propName">A string that specifies the name of a data source field to check</param>
        ''' <returns>True if a field with the <i>propName</i>-specified name exists and is hidden; otherwise, False</returns>
        Public Function IsHiddenColumn(ByVal propName As String) As Boolean
            ' Only DataView sources can report a hidden field: a column whose ColumnMapping is
            ' Hidden.
            If TypeOf List Is DataView Then
                Dim column As DataColumn = TryCast(List, DataView).Table.Columns(propName)
                If column IsNot Nothing AndAlso column.ColumnMapping = MappingType.Hidden Then Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gets the IList object from the specified data source
        ''' </summary>
        ''' <param name="dataSource">An object that specifies the data source</param>
        ''' <returns>An IList object used to access a data source list</returns>
        Public Shared Function GetList(ByVal dataSource As Object) As IList
            ' A DataTable is replaced by its DefaultView, so a table and its default view bind the
            ' same way. IListSource is unwrapped; anything else must be an IList or the result is
            ' Nothing.
            If dataSource Is Nothing Then Return Nothing
            Dim dv As DataView = Nothing
            If TypeOf dataSource Is DataView Then
                dv = TryCast(dataSource, DataView)
            ElseIf TypeOf dataSource Is DataTable Then
                dv = CType(dataSource, DataTable).DefaultView
            End If
            If dv IsNot Nothing Then dataSource = dv
            If TypeOf dataSource Is IListSource Then Return CType(dataSource, IListSource).GetList()
            Return TryCast(dataSource, IList)
        End Function

        Private Shared Function ObjectsEqual(ByVal x As Object, ByVal y As Object) As Boolean
            ' Nothing equals only Nothing. Otherwise the searched value's Equals decides, so a
            ' boxed Integer 1 does not match a Long 1.
            If x Is Nothing Then Return y Is Nothing
            Return x.Equals(y)
        End Function
#End Region
        ''' <summary>
        ''' Gets a value that represents a data source value in case it is empty
        ''' </summary>
        Public ReadOnly Property [Null]() As Object
            Get
                ' A DataView's empty value is DBNull.Value.
                If TypeOf List Is DataView Then Return System.DBNull.Value
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the number of items contained within the List
        ''' </summary>
        Public ReadOnly Property ItemCount() As Integer
            Get
                If List IsNot Nothing Then Return List.Count
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Gets a list of data source objects exposed by the IList interface
        ''' </summary>
        Public ReadOnly Property List() As IList
            Get
                Return fList
            End Get
        End Property

        ''' <summary>
        ''' Specifies the data source used to list the items
        ''' </summary>
        Public Overridable Property DataSource() As Object
            Get
                Return Me.fDataSource
            End Get
            Set(ByVal value As Object)
                ' The same instance raises no event. The Disposed handler moves from the old
                ' source to the new, so disposing a replaced source leaves the new binding intact;
                ' disposing the current one clears it.
                If DataSource Is value Then Return
                If TypeOf DataSource Is MarshalByValueComponent Then RemoveHandler CType(DataSource, MarshalByValueComponent).Disposed, AddressOf OnDataSourceDisposed
                Me.fDataSource = value
                If TypeOf DataSource Is MarshalByValueComponent Then AddHandler CType(DataSource, MarshalByValueComponent).Disposed, AddressOf OnDataSourceDisposed
                ' The list is replaced before DataSourceChanged, so handlers see the new list.
                SetList(GetList(DataSource))
                OnDataSourceChanged()
            End Set
        End Property

        ''' <summary>
        ''' Gets a value specifying whether there is unbound data in the ListControl
        ''' </summary>
        Protected Overridable ReadOnly Property UnboundDataExists() As Boolean
            Get
                ' The base has no unbound data. Overrides returning True enable the unbound
                ' branches.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Gets unbound data from the DisplayComboBoxEdit
        ''' </summary>
        ''' <param name="propName">A string value specifying the name of the DisplayText property</param>
        ''' <param name="index">An integer value specifying the index of the list item</param>
        Protected Overridable Function GetUnboundData(ByVal propName As String, ByVal index As Integer) As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Sets unbound data to the DisplayComboBoxEdit
        ''' </summary>
        ''' <param name="propName">A string value specifying the name of the DisplayText property</param>
        ''' <param name="index">An integer value specifying the index of the list item</param>
        ''' <param name="value">An object specifying the value of the unbound data</param>
        Protected Overridable Sub SetUnboundData(ByVal propName As String, ByVal index As Integer, ByVal value As Object)
        End Sub
#Region "Private Members"

        ''' <summary>
        ''' Assigns a new data source list
        ''' </summary>
        Private Sub SetList(ByVal newList As IList)
            ' The old list's handler is removed before the new one is hooked, so only the current
            ' list's changes are forwarded, with the original sender.
            If TypeOf List Is IBindingList Then RemoveHandler CType(List, IBindingList).ListChanged, AddressOf OnListChanged
            If TypeOf newList Is IBindingList Then AddHandler CType(newList, IBindingList).ListChanged, AddressOf OnListChanged
            Me.fList = newList
        End Sub

        Private Sub OnDataSourceDisposed(ByVal sender As Object, ByVal e As EventArgs)
            DataSource = Nothing
        End Sub


        ''' <summary>
        ''' Raises the DataSourceChanged event
        ''' </summary>
        Protected Overridable Sub OnDataSourceChanged()
            RaiseEvent DataSourceChanged(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            RaiseEvent ListChanged(sender, e)
        End Sub

        Private fList As IList = Nothing
        Private fDataSource As Object = Nothing

#End Region

    End Class
End Namespace
