' Stand-in for the other vendor's combo and MRU editor settings that Infragistics' ComboBoxEdit.vb, MRUEdit.vb and
' MRUEditItemCollection.vb use (DevExpress.XtraEditors.Repository.RepositoryItemComboBox: the item list and the
' search, scroll and drop-down options; RepositoryItemMRUEdit: the most-recently-used list's limit and its
' AddingMRUItem event), with the members of the list box and mask box the combo's popup list calls. Written
' from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Controls

    Public Delegate Sub AddingMRUItemEventHandler(ByVal sender As Object, ByVal e As AddingMRUItemEventArgs)

    ''' <summary>The kind of an edit mask (the combo box asks for EditMaskType.None).</summary>
    Public Enum EditMaskType
        None = 0
        Simple = 1
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>A combo box's settings: its items and how they are searched, scrolled and dropped down.</summary>
    Public Class RepositoryItemComboBox
        Inherits RepositoryItemPopupBase
        Private _items As ComboBoxItemCollection
        Private _useCtrlScroll As Boolean
        Private _cycleOnDblClick As Boolean = True
        Private _showDropDown As ShowDropDown = ShowDropDown.SingleClick
        Private _autoComplete As Boolean = True
        Private _caseSensitiveSearch As Boolean
        Private _immediatePopup As Boolean
        Private _updateEditValueFromPopup As Boolean
        Private _hotTrackDropDownItems As Boolean = True
        Private _dropDownItemHeight As Integer
        Private _dropDownRows As Integer = 7

        Public Event SelectedIndexChanged As EventHandler
        Public Event SelectedValueChanged As EventHandler
        Public Event DropDownCustomDrawItem As ListBoxDrawItemEventHandler

        Public Sub New()
            _items = CreateItemCollection()
            AddHandler _items.CollectionChanged, Sub(s, e) OnPropertiesChanged()
        End Sub

        Protected Overridable Function CreateItemCollection() As ComboBoxItemCollection
            Return New ComboBoxItemCollection(Me)
        End Function

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ComboBoxEdit"
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Items() As ComboBoxItemCollection
            Get
                Return _items
            End Get
        End Property

        Public Property UseCtrlScroll() As Boolean
            Get
                Return _useCtrlScroll
            End Get
            Set(ByVal value As Boolean)
                _useCtrlScroll = value
            End Set
        End Property

        Public Property CycleOnDblClick() As Boolean
            Get
                Return _cycleOnDblClick
            End Get
            Set(ByVal value As Boolean)
                _cycleOnDblClick = value
            End Set
        End Property

        Public Property ShowDropDown() As ShowDropDown
            Get
                Return _showDropDown
            End Get
            Set(ByVal value As ShowDropDown)
                _showDropDown = value
            End Set
        End Property

        ''' <summary>Whether typed text finds the first item it starts (not only a whole item).</summary>
        Public Property AutoComplete() As Boolean
            Get
                Return _autoComplete
            End Get
            Set(ByVal value As Boolean)
                _autoComplete = value
            End Set
        End Property

        Public Property CaseSensitiveSearch() As Boolean
            Get
                Return _caseSensitiveSearch
            End Get
            Set(ByVal value As Boolean)
                _caseSensitiveSearch = value
            End Set
        End Property

        ''' <summary>Whether typing opens the list.</summary>
        Public Property ImmediatePopup() As Boolean
            Get
                Return _immediatePopup
            End Get
            Set(ByVal value As Boolean)
                _immediatePopup = value
            End Set
        End Property

        ''' <summary>Whether the item selected in the open list is shown as the value at once.</summary>
        Public Property UpdateEditValueFromPopup() As Boolean
            Get
                Return _updateEditValueFromPopup
            End Get
            Set(ByVal value As Boolean)
                _updateEditValueFromPopup = value
            End Set
        End Property

        Public Property HotTrackDropDownItems() As Boolean
            Get
                Return _hotTrackDropDownItems
            End Get
            Set(ByVal value As Boolean)
                _hotTrackDropDownItems = value
            End Set
        End Property

        ''' <summary>The height of a list item (0: the text's height).</summary>
        Public Property DropDownItemHeight() As Integer
            Get
                Return _dropDownItemHeight
            End Get
            Set(ByVal value As Integer)
                _dropDownItemHeight = Math.Max(0, value)
            End Set
        End Property

        Public Property DropDownRows() As Integer
            Get
                Return _dropDownRows
            End Get
            Set(ByVal value As Integer)
                _dropDownRows = Math.Max(1, value)
            End Set
        End Property

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            BeginUpdate()
            Try
                MyBase.Assign(item)
                Dim source As RepositoryItemComboBox = TryCast(item, RepositoryItemComboBox)
                If source Is Nothing Then Return
                _items.Assign(source._items)
                _useCtrlScroll = source._useCtrlScroll
                _cycleOnDblClick = source._cycleOnDblClick
                _showDropDown = source._showDropDown
                _autoComplete = source._autoComplete
                _caseSensitiveSearch = source._caseSensitiveSearch
                _immediatePopup = source._immediatePopup
                _updateEditValueFromPopup = source._updateEditValueFromPopup
                _hotTrackDropDownItems = source._hotTrackDropDownItems
                _dropDownItemHeight = source._dropDownItemHeight
                _dropDownRows = source._dropDownRows
            Finally
                EndUpdate()
            End Try
        End Sub

        Protected Friend Sub RaiseSelectedIndexChanged(ByVal e As EventArgs)
            RaiseEvent SelectedIndexChanged(OwnerEdit, e)
        End Sub

        Protected Friend Sub RaiseSelectedValueChanged(ByVal e As EventArgs)
            RaiseEvent SelectedValueChanged(OwnerEdit, e)
        End Sub

        Protected Friend Sub RaiseDropDownCustomDrawItem(ByVal e As ListBoxDrawItemEventArgs)
            RaiseEvent DropDownCustomDrawItem(OwnerEdit, e)
        End Sub
    End Class

    ''' <summary>An MRU editor's settings: its most-recently-used list, at most MaxItemCount long (0: no limit).</summary>
    Public Class RepositoryItemMRUEdit
        Inherits RepositoryItemComboBox
        Private _maxItemCount As Integer = 10

        Public Event AddingMRUItem As AddingMRUItemEventHandler

        Protected Overrides Function CreateItemCollection() As ComboBoxItemCollection
            Return New MRUEditItemCollection(Me)
        End Function

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "MRUEdit"
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Shadows ReadOnly Property Items() As MRUEditItemCollection
            Get
                Return CType(MyBase.Items, MRUEditItemCollection)
            End Get
        End Property

        <DefaultValue(10)> _
        Public Property MaxItemCount() As Integer
            Get
                Return _maxItemCount
            End Get
            Set(ByVal value As Integer)
                If _maxItemCount = value Then Return
                _maxItemCount = value
                Items.CheckItemCount()
            End Set
        End Property

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            Dim source As RepositoryItemMRUEdit = TryCast(item, RepositoryItemMRUEdit)
            If source IsNot Nothing Then _maxItemCount = source._maxItemCount
            MyBase.Assign(item)
        End Sub

        Protected Friend Sub RaiseAddingMRUItem(ByVal e As AddingMRUItemEventArgs)
            RaiseEvent AddingMRUItem(OwnerEdit, e)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Mask

    Partial Public Class MaskBox

        ''' <summary>Whether an input method is composing text (never here).</summary>
        Public ReadOnly Property IsIMEProcessing() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace
