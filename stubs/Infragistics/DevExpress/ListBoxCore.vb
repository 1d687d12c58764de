' Stand-in for the other vendor's list box core that Infragistics' ListBoxControl, CheckedListBoxControl, their view
' infos, painters, column models and selection helpers build on (DevExpress.XtraEditors.ListControls:
' BaseListBoxControl, ListBoxModel, SingleColumnModel; DevExpress.XtraEditors: BaseCheckedListBoxControl,
' BaseImageListBoxControl, ListBoxDrawItemEventArgs; DevExpress.XtraEditors.Controls: ListBoxItem,
' ListBoxItemCollection, ChangingEventArgs). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ListControls
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>A value that is about to change; a handler may cancel the change or alter the new value.</summary>
    Public Class ChangingEventArgs
        Inherits CancelEventArgs
        Private _oldValue As Object
        Private _newValue As Object

        Public Sub New(ByVal oldValue As Object, ByVal newValue As Object)
            _oldValue = oldValue
            _newValue = newValue
        End Sub

        Public ReadOnly Property OldValue() As Object
            Get
                Return _oldValue
            End Get
        End Property

        Public Property NewValue() As Object
            Get
                Return _newValue
            End Get
            Set(ByVal value As Object)
                _newValue = value
            End Set
        End Property
    End Class

    Public Delegate Sub ChangingEventHandler(ByVal sender As Object, ByVal e As ChangingEventArgs)

    ''' <summary>An item of a list box: a value (shown by its text); ItemChanged follows each change.</summary>
    Public Class ListBoxItem
        Private _value As Object

        Public Event ItemChanged As EventHandler

        Public Sub New(ByVal value As Object)
            _value = value
        End Sub

        Public Overridable Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                If Object.Equals(_value, value) Then Return
                _value = value
                Changed()
            End Set
        End Property

        Protected Sub Changed()
            RaiseEvent ItemChanged(Me, EventArgs.Empty)
        End Sub

        Public Overrides Function ToString() As String
            If _value Is Nothing Then Return String.Empty
            Return _value.ToString()
        End Function
    End Class

    ''' <summary>The items of a list box; ListChanged follows each change.</summary>
    <ListBindable(False)> _
    Public Class ListBoxItemCollection
        Inherits CollectionBase
        Private _sizes As New Dictionary(Of Integer, Size)()
        Private _lockUpdate As Integer

        Public Event ListChanged As ListChangedEventHandler

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return List(index)
            End Get
            Set(ByVal value As Object)
                List(index) = ExtractItem(value)
            End Set
        End Property

        Public Function Add(ByVal item As Object) As Integer
            Return List.Add(ExtractItem(item))
        End Function

        Public Sub AddRange(ByVal items As Object())
            BeginUpdate()
            Try
                For Each item As Object In items
                    Add(item)
                Next
            Finally
                EndUpdate()
            End Try
        End Sub

        Public Sub Insert(ByVal index As Integer, ByVal item As Object)
            List.Insert(index, ExtractItem(item))
        End Sub

        Public Sub Remove(ByVal item As Object)
            List.Remove(item)
        End Sub

        Public Function IndexOf(ByVal item As Object) As Integer
            Return List.IndexOf(item)
        End Function

        Public Function Contains(ByVal item As Object) As Boolean
            Return List.Contains(item)
        End Function

        Public Sub BeginUpdate()
            _lockUpdate += 1
        End Sub

        Public Sub EndUpdate()
            _lockUpdate -= 1
            If _lockUpdate = 0 Then RaiseListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
        End Sub

        ''' <summary>Sorts the items by their text.</summary>
        Public Sub Sort(ByVal order As SortOrder)
            If order = SortOrder.None OrElse Count < 2 Then Return
            Dim items As New ArrayList(InnerList)
            items.Sort(New TextComparer(order = SortOrder.Descending))
            BeginUpdate()
            Try
                InnerList.Clear()
                InnerList.AddRange(items)
                _sizes.Clear()
            Finally
                EndUpdate()
            End Try
        End Sub

        Private Class TextComparer
            Implements IComparer
            Private _descending As Boolean

            Public Sub New(ByVal descending As Boolean)
                _descending = descending
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim result As Integer = String.Compare(Convert.ToString(x), Convert.ToString(y), StringComparison.CurrentCulture)
                Return If(_descending, -result, result)
            End Function
        End Class

        ''' <summary>The measured size of an item (Size.Empty until measured).</summary>
        Public Function GetItemSize(ByVal index As Integer) As Size
            Dim size As Size = Size.Empty
            _sizes.TryGetValue(index, size)
            Return size
        End Function

        Public Sub SetItemSize(ByVal index As Integer, ByVal size As Size)
            _sizes(index) = size
        End Sub

        ''' <summary>The object stored for an added item.</summary>
        Protected Overridable Function ExtractItem(ByVal item As Object) As Object
            Return item
        End Function

        Protected Overridable Sub Attach(ByVal item As Object)
            Dim lbi As ListBoxItem = TryCast(item, ListBoxItem)
            If lbi IsNot Nothing Then AddHandler lbi.ItemChanged, AddressOf OnItemChanged
        End Sub

        Protected Overridable Sub Detach(ByVal item As Object)
            Dim lbi As ListBoxItem = TryCast(item, ListBoxItem)
            If lbi IsNot Nothing Then RemoveHandler lbi.ItemChanged, AddressOf OnItemChanged
        End Sub

        Protected Sub OnItemChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseListChanged(New ListChangedEventArgs(ListChangedType.ItemChanged, IndexOf(sender)))
        End Sub

        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            Attach(value)
            _sizes.Clear()
            RaiseListChanged(New ListChangedEventArgs(ListChangedType.ItemAdded, index))
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            Detach(value)
            _sizes.Clear()
            RaiseListChanged(New ListChangedEventArgs(ListChangedType.ItemDeleted, index))
        End Sub

        Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
            Detach(oldValue)
            Attach(newValue)
            _sizes.Remove(index)
            RaiseListChanged(New ListChangedEventArgs(ListChangedType.ItemChanged, index))
        End Sub

        Protected Overrides Sub OnClear()
            For Each item As Object In InnerList
                Detach(item)
            Next
        End Sub

        Protected Overrides Sub OnClearComplete()
            _sizes.Clear()
            RaiseListChanged(New ListChangedEventArgs(ListChangedType.Reset, -1))
        End Sub

        Private Sub RaiseListChanged(ByVal e As ListChangedEventArgs)
            If _lockUpdate <> 0 Then Return
            RaiseEvent ListChanged(Me, e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>An item about to be drawn; a handler that draws it sets Handled.</summary>
    Public Class ListBoxDrawItemEventArgs
        Inherits EventArgs
        Private _graphics As Graphics
        Private _style As ViewStyle
        Private _bounds As Rectangle
        Private _item As Object
        Private _index As Integer
        Private _state As DrawItemState
        Private _handled As Boolean

        Public Sub New(ByVal graphics As Graphics, ByVal style As ViewStyle, ByVal bounds As Rectangle, ByVal item As Object, ByVal index As Integer, ByVal state As DrawItemState)
            _graphics = graphics
            _style = New ViewStyle()
            _style.Assign(style)
            _bounds = bounds
            _item = item
            _index = index
            _state = state
        End Sub

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return _graphics
            End Get
        End Property

        Public Property Style() As ViewStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ViewStyle)
                _style = value
            End Set
        End Property

        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return _bounds
            End Get
        End Property

        Public ReadOnly Property Item() As Object
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                Return _index
            End Get
        End Property

        Public ReadOnly Property State() As DrawItemState
            Get
                Return _state
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub ListBoxDrawItemEventHandler(ByVal sender As Object, ByVal e As ListBoxDrawItemEventArgs)

    ''' <summary>A list box whose items carry a check state.</summary>
    Public MustInherit Class BaseCheckedListBoxControl
        Inherits BaseListBoxControl

        ''' <summary>The indexes of the checked items, in order.</summary>
        Public Class CheckedIndexCollection
            Inherits ReadOnlyCollectionBase

            Default Public ReadOnly Property Item(ByVal index As Integer) As Integer
                Get
                    Return CInt(InnerList(index))
                End Get
            End Property

            Public Function Contains(ByVal index As Integer) As Boolean
                Return InnerList.Contains(index)
            End Function

            Friend Sub SetIndexes(ByVal indexes As ArrayList)
                InnerList.Clear()
                InnerList.AddRange(indexes)
            End Sub
        End Class

        ''' <summary>The checked items' values, in order.</summary>
        Public Class CheckedItemCollection
            Implements IEnumerable
            Private _owner As BaseCheckedListBoxControl

            Public Sub New(ByVal owner As BaseCheckedListBoxControl)
                _owner = owner
            End Sub

            Public ReadOnly Property Count() As Integer
                Get
                    Return _owner.CheckedIndices.Count
                End Get
            End Property

            Default Public ReadOnly Property Item(ByVal index As Integer) As Object
                Get
                    Return _owner.GetItemValue(_owner.CheckedIndices(index))
                End Get
            End Property

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Dim values As New ArrayList()
                For i As Integer = 0 To Count - 1
                    values.Add(Item(i))
                Next
                Return values.GetEnumerator()
            End Function
        End Class

        Public Event ItemChecking As ItemCheckingEventHandler
        Public Event ItemCheck As ItemCheckEventHandler

        Protected MustOverride ReadOnly Property ItemsCore() As CheckedListBoxItemCollection
        Protected MustOverride ReadOnly Property CheckedIndicesCore() As CheckedIndexCollection
        Protected MustOverride ReadOnly Property CheckedItemsCore() As CheckedItemCollection
        Protected MustOverride Property CheckOnClickCore() As Boolean

        Public ReadOnly Property Items() As CheckedListBoxItemCollection
            Get
                Return ItemsCore
            End Get
        End Property

        Public ReadOnly Property CheckedIndices() As CheckedIndexCollection
            Get
                Return CheckedIndicesCore
            End Get
        End Property

        Public ReadOnly Property CheckedItems() As CheckedItemCollection
            Get
                Return CheckedItemsCore
            End Get
        End Property

        <DefaultValue(False)> _
        Public Property CheckOnClick() As Boolean
            Get
                Return CheckOnClickCore
            End Get
            Set(ByVal value As Boolean)
                CheckOnClickCore = value
            End Set
        End Property

        Protected Friend Shadows ReadOnly Property ViewInfo() As CheckedListBoxViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, CheckedListBoxViewInfo)
            End Get
        End Property

        Public Function GetItemCheckState(ByVal index As Integer) As CheckState
            If index < 0 OrElse index >= Items.Count Then Return CheckState.Unchecked
            Return Items(index).CheckState
        End Function

        Public Function GetItemChecked(ByVal index As Integer) As Boolean
            Return GetItemCheckState(index) = CheckState.Checked
        End Function

        ''' <summary>Sets an item's check state, after ItemChecking (which may cancel or alter it); ItemCheck follows.</summary>
        Public Sub SetItemCheckState(ByVal index As Integer, ByVal value As CheckState)
            If index < 0 OrElse index >= Items.Count Then Return
            Dim old As CheckState = Items(index).CheckState
            If old = value Then Return
            Dim e As New ItemCheckingEventArgs(index, value, old)
            RaiseEvent ItemChecking(Me, e)
            If e.Cancel OrElse e.NewValue = old Then Return
            Items(index).CheckState = e.NewValue
            RaiseEvent ItemCheck(Me, New DevExpress.XtraEditors.Controls.ItemCheckEventArgs(index, e.NewValue))
        End Sub

        Public Sub SetItemChecked(ByVal index As Integer, ByVal value As Boolean)
            SetItemCheckState(index, If(value, CheckState.Checked, CheckState.Unchecked))
        End Sub

        Public Sub ToggleItem(ByVal index As Integer)
            SetItemChecked(index, GetItemCheckState(index) <> CheckState.Checked)
        End Sub

        Protected Overrides Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            Dim indexes As New ArrayList()
            For i As Integer = 0 To Items.Count - 1
                If Items(i).CheckState <> CheckState.Unchecked Then indexes.Add(i)
            Next
            CheckedIndices.SetIndexes(indexes)
            MyBase.OnListChanged(sender, e)
        End Sub

        ''' <summary>A click on an item's check mark (or anywhere on it with CheckOnClick) toggles it.</summary>
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            Dim info As BaseListBoxViewInfo.ItemInfo = ViewInfo.GetItemInfoByPoint(e.Location)
            If info Is Nothing Then Return
            Dim inMark As Boolean = If(Model.IsRightToLeft, e.X >= info.Bounds.Right - ViewInfo.FullMarkWidth, e.X < info.Bounds.Left + ViewInfo.FullMarkWidth)
            If inMark OrElse CheckOnClick Then ToggleItem(info.Index)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.KeyCode = Keys.Space AndAlso SelectedIndex >= 0 Then
                ToggleItem(SelectedIndex)
                e.Handled = True
            End If
        End Sub
    End Class

    ''' <summary>A list box whose items show images from an image list.</summary>
    Public MustInherit Class BaseImageListBoxControl
        Inherits BaseListBoxControl
        Private _imageList As ImageList
        Private _glyphAlignment As HorzAlignment = HorzAlignment.Near

        Public Property ImageList() As ImageList
            Get
                Return _imageList
            End Get
            Set(ByVal value As ImageList)
                _imageList = value
                LayoutChanged()
            End Set
        End Property

        Public Property GlyphAlignment() As HorzAlignment
            Get
                Return _glyphAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                _glyphAlignment = value
                LayoutChanged()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Delegate Sub ItemCheckingEventHandler(ByVal sender As Object, ByVal e As ItemCheckingEventArgs)
    Public Delegate Sub ItemCheckEventHandler(ByVal sender As Object, ByVal e As ItemCheckEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.ListControls

    ''' <summary>A list box: items drawn by its view info and painter, laid out by its column model,
    ''' selected through its selection helper.</summary>
    Public MustInherit Class BaseListBoxControl
        Inherits BaseStyleControl

        ''' <summary>The selected items' indexes, in order; changes come through SetSingle, SetSelection and Invert.</summary>
        Public Class SelectedIndexCollection
            Implements ICollection
            Private _owner As BaseListBoxControl
            Private _indexes As New ArrayList()
            Private _lockUpdate As Integer

            Public Sub New(ByVal owner As BaseListBoxControl)
                _owner = owner
            End Sub

            Public ReadOnly Property Count() As Integer Implements ICollection.Count
                Get
                    Return _indexes.Count
                End Get
            End Property

            Default Public ReadOnly Property Item(ByVal index As Integer) As Integer
                Get
                    Return CInt(_indexes(index))
                End Get
            End Property

            Public Function Contains(ByVal index As Integer) As Boolean
                Return _indexes.Contains(index)
            End Function

            Public Sub SetSingle(ByVal index As Integer)
                _indexes.Clear()
                If index >= 0 Then _indexes.Add(index)
                OnChanged()
            End Sub

            Public Sub SetSelection(ByVal indexes As ArrayList)
                _indexes = New ArrayList(indexes)
                OnChanged()
            End Sub

            Public Sub Invert(ByVal index As Integer)
                If index < 0 Then Return
                If _indexes.Contains(index) Then
                    _indexes.Remove(index)
                Else
                    _indexes.Add(index)
                    _indexes.Sort()
                End If
                OnChanged()
            End Sub

            Public Sub BeginUpdate()
                _lockUpdate += 1
            End Sub

            Public Sub EndUpdate()
                _lockUpdate -= 1
                OnChanged()
            End Sub

            ''' <summary>Ends an update without telling the list box.</summary>
            Public Sub CancelUpdate()
                _lockUpdate -= 1
            End Sub

            Private Sub OnChanged()
                If _lockUpdate = 0 Then _owner.OnSelectionChanged()
            End Sub

            Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
                _indexes.CopyTo(array, index)
            End Sub

            Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
                Get
                    Return False
                End Get
            End Property

            Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
                Get
                    Return Me
                End Get
            End Property

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return _indexes.GetEnumerator()
            End Function
        End Class

        Private _model As ListBoxModel
        Private _selectionHelper As SelectionHelper
        Private _selectedIndices As SelectedIndexCollection
        Private _selectedIndex As Integer = -1
        Private _selectionMode As SelectionMode = SelectionMode.One
        Private _sortOrder As SortOrder = SortOrder.None
        Private _multiColumn As Boolean
        Private _columnWidth As Integer
        Private _itemHeight As Integer
        Private _sizeHelper As ItemSizeHelper
        Private _sorting As Boolean

        Public Event SelectedIndexChanged As EventHandler
        Public Event DrawItem As ListBoxDrawItemEventHandler
        Public Event MeasureItem As MeasureItemEventHandler

        Public Sub New()
            _selectedIndices = New SelectedIndexCollection(Me)
            _itemHeight = Font.Height + 2
            InitializeComponent()
        End Sub

        ''' <summary>Creates the list box's parts: its size helper, column model and selection helper.</summary>
        Protected Overridable Sub InitializeComponent()
            _sizeHelper = CreateSizeHelper()
            RecreateModel()
            _selectionHelper = CreateSelectionHelper()
        End Sub

        Private Sub RecreateModel()
            If _model IsNot Nothing Then _model.Dispose()
            _model = CreateListBoxModelCore()
        End Sub

        Protected MustOverride ReadOnly Property ItemCountCore() As Integer
        Protected MustOverride Function CreateListBoxModelCore() As ListBoxModel
        Protected MustOverride Function GetItemValueCore(ByVal index As Integer) As Object
        Protected MustOverride Sub SetItemValueCore(ByVal itemValue As Object, ByVal index As Integer)
        Protected MustOverride Function GetItemCore(ByVal index As Integer) As Object
        Protected MustOverride Sub SetItemCore(ByVal item As Object)
        Protected MustOverride Sub DoSort()

        ''' <summary>Keeps the items in SortOrder (the sort's own change notice does not sort again).</summary>
        Private Sub SortItems()
            If _sortOrder = SortOrder.None OrElse _sorting Then Return
            _sorting = True
            Try
                DoSort()
            Finally
                _sorting = False
            End Try
        End Sub

        Protected Friend Overridable Function CreateSizeHelper() As ItemSizeHelper
            Return Nothing
        End Function

        Protected Overridable Function CreateSelectionHelper() As SelectionHelper
            Select Case _selectionMode
                Case SelectionMode.MultiSimple
                    Return New MultiSimpleSelectionHelper(Me)
                Case SelectionMode.MultiExtended
                    Return New MultiExtendedSelectionHelper(Me)
                Case Else
                    Return New SelectionHelper(Me)
            End Select
        End Function

        Protected Friend ReadOnly Property Model() As ListBoxModel
            Get
                Return _model
            End Get
        End Property

        Protected Friend ReadOnly Property SelectionHelper() As SelectionHelper
            Get
                Return _selectionHelper
            End Get
        End Property

        Protected Friend Shadows ReadOnly Property ViewInfo() As BaseListBoxViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, BaseListBoxViewInfo)
            End Get
        End Property

        ''' <summary>A data source is bound (this list box has none).</summary>
        Protected ReadOnly Property IsValidDataSource() As Boolean
            Get
                Return _dataSource IsNot Nothing
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property ItemCount() As Integer
            Get
                If _dataSource IsNot Nothing Then Return _dataSource.Count
                Return ItemCountCore
            End Get
        End Property

        Public Function GetItemValue(ByVal index As Integer) As Object
            If index < 0 OrElse index >= ItemCount Then Return Nothing
            If _dataSource IsNot Nothing Then Return _dataSource(index)
            Return GetItemValueCore(index)
        End Function

        Public Overridable Function GetItemText(ByVal index As Integer) As String
            Dim value As Object = GetDisplayItemValue(index)
            If value Is Nothing Then Return String.Empty
            Return value.ToString()
        End Function

        ''' <summary>The value shown for an item: from the data source when one is bound.</summary>
        Public Function GetDisplayItemValue(ByVal index As Integer) As Object
            Return GetItemValue(index)
        End Function

        Private _dataSource As IList
        Private _mouseHotTrack As Boolean

        ''' <summary>A list whose items the list box shows instead of its own.</summary>
        <DefaultValue(CType(Nothing, String))> _
        Public Property DataSource() As Object
            Get
                Return _dataSource
            End Get
            Set(ByVal value As Object)
                Dim list As IList = TryCast(value, IList)
                If list Is Nothing AndAlso TypeOf value Is IListSource Then list = CType(value, IListSource).GetList()
                _dataSource = list
                UpdateBindingManager()
                LayoutChanged()
            End Set
        End Property

        ''' <summary>Ties the list box to its data source's binding manager.</summary>
        Protected Overridable Sub UpdateBindingManager()
        End Sub

        ''' <summary>Whether items follow the mouse (selected as it moves over them).</summary>
        <DefaultValue(False)> _
        Public Property MouseHotTrack() As Boolean
            Get
                Return _mouseHotTrack
            End Get
            Set(ByVal value As Boolean)
                _mouseHotTrack = value
            End Set
        End Property

        ''' <summary>Whether a click focuses the list box.</summary>
        Protected Overridable ReadOnly Property CanFocusListBox() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>The item height to use for a proposed one.</summary>
        Protected Overridable Function CheckMinItemSize(ByVal arg As Integer) As Integer
            Return Math.Max(arg, Font.Height + 2)
        End Function

        ''' <summary>The list box's style (the items are drawn in it).</summary>
        Public Overridable Shadows ReadOnly Property Style() As ViewStyle
            Get
                Return MyBase.Style
            End Get
        End Property

        <Browsable(False)> _
        Public Property TopIndex() As Integer
            Get
                Return _model.TopIndex
            End Get
            Set(ByVal value As Integer)
                _model.TopIndex = value
            End Set
        End Property

        <DefaultValue(SelectionMode.One)> _
        Public Property SelectionMode() As SelectionMode
            Get
                Return _selectionMode
            End Get
            Set(ByVal value As SelectionMode)
                If _selectionMode = value Then Return
                _selectionMode = value
                _selectionHelper = CreateSelectionHelper()
                _selectedIndices.SetSingle(_selectedIndex)
            End Set
        End Property

        <DefaultValue(SortOrder.None)> _
        Public Property SortOrder() As SortOrder
            Get
                Return _sortOrder
            End Get
            Set(ByVal value As SortOrder)
                If _sortOrder = value Then Return
                _sortOrder = value
                SortItems()
                LayoutChanged()
            End Set
        End Property

        <DefaultValue(False)> _
        Public Property MultiColumn() As Boolean
            Get
                Return _multiColumn
            End Get
            Set(ByVal value As Boolean)
                If _multiColumn = value Then Return
                _multiColumn = value
                RecreateModel()
                LayoutChanged()
            End Set
        End Property

        <DefaultValue(0)> _
        Public Property ColumnWidth() As Integer
            Get
                Return _columnWidth
            End Get
            Set(ByVal value As Integer)
                _columnWidth = Math.Max(0, value)
                LayoutChanged()
            End Set
        End Property

        Public Property ItemHeight() As Integer
            Get
                Return _itemHeight
            End Get
            Set(ByVal value As Integer)
                _itemHeight = Math.Max(1, value)
                LayoutChanged()
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SelectedIndices() As SelectedIndexCollection
            Get
                Return _selectedIndices
            End Get
        End Property

        ''' <summary>The selected (current) item's index, -1 for none.</summary>
        <Browsable(False)> _
        Public Property SelectedIndex() As Integer
            Get
                Return _selectedIndex
            End Get
            Set(ByVal value As Integer)
                If value < -1 OrElse value >= ItemCount Then value = -1
                If _selectedIndex = value Then Return
                Dim prev As Integer = _selectedIndex
                _selectedIndex = value
                _selectionHelper.SelectedIndexChanged(value)
                MakeItemVisible(value)
                If _selectionHelper.CanUpdateSelectedPosition Then ChangeSelectedItem(prev, value)
                LayoutChanged()
            End Set
        End Property

        <Browsable(False)> _
        Public Property SelectedItem() As Object
            Get
                If _selectedIndex < 0 OrElse _selectedIndex >= ItemCount Then Return Nothing
                Return GetItemCore(_selectedIndex)
            End Get
            Set(ByVal value As Object)
                SetItemCore(value)
            End Set
        End Property

        <Browsable(False)> _
        Public ReadOnly Property SelectedValue() As Object
            Get
                Return GetItemValue(_selectedIndex)
            End Get
        End Property

        Public Sub SetSelected(ByVal index As Integer, ByVal value As Boolean)
            _selectionHelper.SetSelected(index, value)
        End Sub

        ''' <summary>The selection moved from prevIndex to index: raises SelectedIndexChanged.</summary>
        Protected Friend Overridable Sub ChangeSelectedItem(ByVal prevIndex As Integer, ByVal index As Integer)
            If prevIndex = index Then Return
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnSelectionChanged()
            _selectionHelper.SelectionChanged()
            LayoutChanged()
        End Sub

        Public Sub MakeItemVisible(ByVal index As Integer)
            If index < 0 OrElse _model Is Nothing Then Return
            If ViewInfo IsNot Nothing AndAlso Not ViewInfo.IsReady AndAlso IsHandleCreated Then ViewInfo.CalcViewInfo(Nothing)
            _model.MakeItemVisible(index)
        End Sub

        Protected Overridable Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If _selectedIndex >= ItemCount Then SelectedIndex = ItemCount - 1
            If e.ListChangedType <> ListChangedType.ItemChanged Then SortItems()
            _model.CheckDecreaseScrollPosition()
            LayoutChanged()
        End Sub

        Protected Friend Overridable Sub RaiseDrawItem(ByVal e As ListBoxDrawItemEventArgs)
            RaiseEvent DrawItem(Me, e)
        End Sub

        Protected Friend Overridable Sub RaiseMeasureItem(ByVal e As MeasureItemEventArgs)
            RaiseEvent MeasureItem(Me, e)
        End Sub

        ''' <summary>The index of the item under a point of the control, -1 for none.</summary>
        Public Function IndexFromPoint(ByVal pt As Point) As Integer
            If ViewInfo Is Nothing Then Return -1
            If Not ViewInfo.IsReady Then ViewInfo.CalcViewInfo(Nothing)
            Dim info As BaseListBoxViewInfo.ItemInfo = ViewInfo.GetItemInfoByPoint(pt)
            Return If(info Is Nothing, -1, info.Index)
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If FocusOnMouseDown AndAlso CanFocusListBox Then Focus()
            If e.Button <> MouseButtons.Left Then Return
            Dim index As Integer = IndexFromPoint(e.Location)
            If index >= 0 Then _selectionHelper.MouseDown(index)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _mouseHotTrack AndAlso e.Button = MouseButtons.None Then
                Dim hot As Integer = IndexFromPoint(e.Location)
                If hot >= 0 Then SelectedIndex = hot
                Return
            End If
            If e.Button <> MouseButtons.Left Then Return
            Dim index As Integer = IndexFromPoint(e.Location)
            If index >= 0 Then _selectionHelper.MouseMove(index)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If e.Button = MouseButtons.Left Then _selectionHelper.MouseUp()
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            _model.TopIndex = Math.Max(0, _model.TopIndex - Math.Sign(e.Delta) * _model.WheelChangeCore)
        End Sub

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    _model.Navigate(e.KeyCode)
                    e.Handled = True
                Case Keys.Space
                    _selectionHelper.SpaceDown()
            End Select
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            LayoutChanged()
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            LayoutChanged()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _model IsNot Nothing Then _model.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>How a list box lays its items out and scrolls them: the scroll bar, the top item, navigation.</summary>
    Public MustInherit Class ListBoxModel
        Implements IDisposable
        Protected fListBox As BaseListBoxControl
        Protected fScrollBar As ScrollBar
        Protected fTopIndex As Integer
        Protected fLockScroll As Boolean
        Protected fTimer As New Timer()
        Protected Const ChangeDelayDistance As Integer = 20

        Public Sub New(ByVal listBox As BaseListBoxControl)
            fListBox = listBox
            AddHandler fTimer.Tick, AddressOf OnTimer
        End Sub

        ''' <summary>Puts the scroll bar on the list box, hidden until needed.</summary>
        Protected Sub InitScrollBar()
            fScrollBar.Visible = False
            fScrollBar.Minimum = 0
            fScrollBar.SmallChange = 1
            fScrollBar.LargeChange = 1
            AddHandler fScrollBar.Scroll, AddressOf OnScroll
            fListBox.Controls.Add(fScrollBar)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            fTimer.Dispose()
            If fScrollBar IsNot Nothing Then
                fListBox.Controls.Remove(fScrollBar)
                fScrollBar.Dispose()
            End If
        End Sub

        Protected ReadOnly Property SelectionHelper() As SelectionHelper
            Get
                Return fListBox.SelectionHelper
            End Get
        End Property

        ''' <summary>A graphics to measure text with.</summary>
        Protected ReadOnly Property Graphics() As Graphics
            Get
                Return fListBox.ViewInfo.GInfo.AddGraphics(Nothing)
            End Get
        End Property

        Public ReadOnly Property IsRightToLeft() As Boolean
            Get
                Return fListBox.RightToLeft = RightToLeft.Yes
            End Get
        End Property

        Public ReadOnly Property SelectedIndex() As Integer
            Get
                Return fListBox.SelectedIndex
            End Get
        End Property

        Public Property TopIndex() As Integer
            Get
                Return fTopIndex
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(0, Math.Min(value, Math.Max(0, fListBox.ItemCount - 1)))
                If fTopIndex = value Then Return
                fLockScroll = True
                Try
                    SetTopIndexCore(value)
                Finally
                    fLockScroll = False
                End Try
                fListBox.LayoutChanged()
            End Set
        End Property

        Protected Overridable Sub SetTopIndexCore(ByVal arg As Integer)
            fTopIndex = arg
            If fScrollBar IsNot Nothing Then fScrollBar.Value = Math.Min(fScrollBar.Maximum, Math.Max(fScrollBar.Minimum, arg))
        End Sub

        Public Overridable Property ColumnWidth() As Integer
            Get
                Return fListBox.ViewInfo.ContentRect.Width
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        ''' <summary>The scroll bar's largest value.</summary>
        Public Overridable ReadOnly Property Maximum() As Integer
            Get
                Return Math.Max(0, fListBox.ItemCount - GetVisibleItemsCount(fListBox.ViewInfo.ContentRect))
            End Get
        End Property

        Public Overridable Function GetContentRect(ByVal wndRect As Rectangle) As Rectangle
            Return wndRect
        End Function

        Public Overridable Function GetItemRect(ByVal vi As BaseListBoxViewInfo, ByVal prevRect As Rectangle, ByVal index As Integer) As Rectangle
            Return Rectangle.Empty
        End Function

        ''' <summary>Shows the scroll bar when the items do not fit, with its range.</summary>
        Public Overridable Sub CalcScrollBarVisibility(ByVal wndRect As Rectangle)
        End Sub

        Friend Sub UpdateScrollRange()
            If fScrollBar Is Nothing OrElse Not fScrollBar.Visible Then Return
            fLockScroll = True
            Try
                fScrollBar.Maximum = Math.Max(0, Maximum)
                fScrollBar.Value = Math.Min(fScrollBar.Maximum, Math.Max(0, fScrollBar.Value))
            Finally
                fLockScroll = False
            End Try
        End Sub

        ''' <summary>After items went away: moves the top item up so the last page stays full.</summary>
        Public Overridable Sub CheckDecreaseScrollPosition()
        End Sub

        Protected Sub CheckDecreaseScrollPositionCore(ByVal visibleCount As Integer)
            If fTopIndex > 0 AndAlso fTopIndex + visibleCount > fListBox.ItemCount Then TopIndex = Math.Max(0, fListBox.ItemCount - visibleCount)
        End Sub

        Public Overridable Sub MakeItemVisible(ByVal itemIndex As Integer)
            If itemIndex < TopIndex Then
                TopIndex = itemIndex
            ElseIf itemIndex >= TopIndex + GetVisibleItemsCount(fListBox.ViewInfo.ContentRect) Then
                TopIndex = itemIndex - GetVisibleItemsCount(fListBox.ViewInfo.ContentRect) + 1
            End If
        End Sub

        ''' <summary>Moves the current item by a navigation key.</summary>
        Public Overridable Sub Navigate(ByVal keyCode As Keys)
            Dim page As Integer = Math.Max(1, GetVisibleItemsCount(fListBox.ViewInfo.ContentRect))
            Select Case keyCode
                Case Keys.Up, Keys.Left
                    NavigateCurrent(-1)
                Case Keys.Down, Keys.Right
                    NavigateCurrent(1)
                Case Keys.PageUp
                    NavigateCurrent(-page)
                Case Keys.PageDown
                    NavigateCurrent(page)
                Case Keys.Home
                    NavigateCurrent(-fListBox.ItemCount)
                Case Keys.End
                    NavigateCurrent(fListBox.ItemCount)
            End Select
        End Sub

        Protected Sub NavigateCurrent(ByVal delta As Integer)
            Dim current As Integer = SelectionHelper.Current
            Dim target As Integer = Math.Max(0, Math.Min(fListBox.ItemCount - 1, current + delta))
            SelectionHelper.NavigateCurrent(target - current)
        End Sub

        Protected Overridable Sub OnScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
            If fLockScroll Then Return
            TopIndex = e.NewValue
        End Sub

        Protected Overridable Sub OnTimer(ByVal sender As Object, ByVal e As EventArgs)
        End Sub

        Protected Function ToClient(ByVal screenPoint As Point) As Point
            Return fListBox.PointToClient(screenPoint)
        End Function

        Protected Overridable Function GetVisibleItemsCount(ByVal wndRect As Rectangle) As Integer
            Return Math.Max(1, wndRect.Height \ Math.Max(1, fListBox.ItemHeight))
        End Function

        Protected Overridable Function GetHotTrackPoint(ByVal ptMouse As Point) As Point
            Return ptMouse
        End Function

        Protected Overridable Sub CheckChangeScrollDelay(ByVal pt As Point)
        End Sub

        Protected Overridable Function IsNeededScrollBar(ByVal wndRect As Rectangle) As Boolean
            Return False
        End Function

        Protected Overridable ReadOnly Property WheelChange() As Integer
            Get
                Return 3
            End Get
        End Property

        Friend ReadOnly Property WheelChangeCore() As Integer
            Get
                Return WheelChange
            End Get
        End Property
    End Class

    ''' <summary>Items one under another, with a vertical scroll bar when they do not fit.</summary>
    Public Class SingleColumnModel
        Inherits ListBoxModel

        Public Sub New(ByVal listBox As BaseListBoxControl)
            MyBase.New(listBox)
            fScrollBar = New VScrollBar()
            InitScrollBar()
        End Sub

        Protected Overridable Function GetItemSize(ByVal index As Integer, ByVal width As Integer) As Size
            Return New Size(width, fListBox.ItemHeight)
        End Function

        Public Overrides Function GetContentRect(ByVal wndRect As Rectangle) As Rectangle
            If IsNeededScrollBar(wndRect) Then
                If IsRightToLeft Then wndRect.X += fScrollBar.Width
                wndRect.Width -= fScrollBar.Width
            End If
            Return wndRect
        End Function

        Public Overrides Function GetItemRect(ByVal vi As BaseListBoxViewInfo, ByVal prevRect As Rectangle, ByVal index As Integer) As Rectangle
            Dim top As Integer = If(prevRect.IsEmpty, vi.ContentRect.Top, prevRect.Bottom)
            If top >= vi.ContentRect.Bottom Then Return Rectangle.Empty
            Dim size As Size = GetItemSize(index, vi.ContentRect.Width)
            Return New Rectangle(vi.ContentRect.Left, top, vi.ContentRect.Width, size.Height)
        End Function

        Public Overrides Sub CalcScrollBarVisibility(ByVal wndRect As Rectangle)
            fScrollBar.Visible = IsNeededScrollBar(wndRect)
            If fScrollBar.Visible Then
                Dim x As Integer = If(IsRightToLeft, wndRect.Left, wndRect.Right - fScrollBar.Width)
                fScrollBar.Bounds = New Rectangle(x, wndRect.Top, fScrollBar.Width, wndRect.Height)
                UpdateScrollRange()
            End If
        End Sub

        Public Overrides Sub CheckDecreaseScrollPosition()
            CheckDecreaseScrollPositionCore(GetVisibleItemsCount(fListBox.ViewInfo.ContentRect))
        End Sub

        Protected Overrides Function IsNeededScrollBar(ByVal wndRect As Rectangle) As Boolean
            Return fListBox.ItemCount * fListBox.ItemHeight > wndRect.Height
        End Function
    End Class

End Namespace
