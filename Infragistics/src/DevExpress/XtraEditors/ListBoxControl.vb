' Implements a list box whose rows come from its own ListBoxItemCollection. The collection is
' created during initialization, and its ListChanged events reach the base list logic only when no
' valid data source is bound. Reading, writing, counting, sizing and sorting items all delegate to
' that collection. The layout model chosen is single- or multi-column, depending on MultiColumn.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports System.Drawing.Design
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ListControls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Mask

Namespace DevExpress.XtraEditors
    <DefaultProperty("Items"), ToolboxItem(True)> _
    Public Class ListBoxControl
        Inherits DevExpress.XtraEditors.ListControls.BaseListBoxControl

#Region "inner classes"
#End Region ' inner classes

#Region "Fields & Properties"
        ''' <summary>
        ''' Filled in InitializeComponent from CreateItemCollection before the base initialization
        ''' runs, so overriding that factory changes the collection type.
        ''' </summary>
        Private _items As DevExpress.XtraEditors.Controls.ListBoxItemCollection

        ' Summary:
        '     Gets the collection of items in the ListBoxControl.
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content), [Editor]("System.Windows.Forms.Design.StringCollectionEditor, System.Design", GetType(UITypeEditor)), Description("Gets the collection of items in the ListBoxControl.")> _
        Public ReadOnly Property Items() As DevExpress.XtraEditors.Controls.ListBoxItemCollection
            Get
                Return Me._items
            End Get
        End Property

        ''' <summary>
        ''' The count comes straight from Items, whether or not a data source is bound.
        ''' </summary>
        Protected Overrides ReadOnly Property ItemCountCore() As Integer
            Get
                Return Items.Count
            End Get
        End Property
#End Region ' Fields & Properties

#Region "Methods"

        Protected Overridable Function CreateItemCollection() As DevExpress.XtraEditors.Controls.ListBoxItemCollection
            Return New DevExpress.XtraEditors.Controls.ListBoxItemCollection()
        End Function

        Protected Overrides Sub InitializeComponent()
            _items = CreateItemCollection()
            AddHandler Items.ListChanged, AddressOf OnCollectionChanged
            MyBase.InitializeComponent()
        End Sub

        ''' <summary>
        ''' Row measurement works over the Items collection.
        ''' </summary>
        Protected Friend Overrides Function CreateSizeHelper() As ItemSizeHelper
            Return New ItemSizeHelper(Me, Items)
        End Function

        Protected Overridable Sub OnCollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
            ' While a valid data source is bound, edits to Items are not forwarded as list
            ' changes.
            If Not IsValidDataSource Then
                MyBase.OnListChanged(sender, e)
            End If
        End Sub

        Protected Overrides Function CreateViewInfo() As DevExpress.XtraEditors.ViewInfo.BaseStyleControlViewInfo
            Return New DevExpress.XtraEditors.ViewInfo.BaseListBoxViewInfo(Me)
        End Function

        Protected Overrides Function CreatePainter() As DevExpress.XtraEditors.Drawing.BaseControlPainter
            Return New DevExpress.XtraEditors.Drawing.BasePainterListBox()
        End Function

        Protected Overrides Function CreateListBoxModelCore() As ListBoxModel
            ' The model type follows MultiColumn at the moment the model is created.
            If MultiColumn Then Return New MultiColumnModel(Me)
            Return New SingleColumnModel(Me)
        End Function

        Protected Overrides Function GetItemValueCore(ByVal index As Integer) As Object
            Return Items(index)
        End Function

        Protected Overrides Sub SetItemValueCore(ByVal itemValue As Object, ByVal index As Integer)
            ' ListBoxItem instances go through the typed indexer, and any other value is assigned
            ' through the general form.
            If TypeOf (itemValue) Is DevExpress.XtraEditors.Controls.ListBoxItem Then
                Items(index) = DirectCast(itemValue, DevExpress.XtraEditors.Controls.ListBoxItem)
                Return
            End If
            Items(index) = itemValue
        End Sub

        Protected Overrides Function GetItemCore(ByVal index As Integer) As Object
            ' An item and its value are the same object here, so the value getter is reused.
            Return GetItemValueCore(index)
        End Function

        Protected Overrides Sub SetItemCore(ByVal item As Object)
            ' Selects the first index holding the item. If the item is not found (-1), the
            ' selection stays unchanged.
            Dim i As Integer = Items.IndexOf(item)
            If i <> -1 Then SelectedIndex = i
        End Sub

        Protected Overrides Sub DoSort()
            ' Sorting is done by SortItemsHelper working directly on Items, with this control
            ' passed along.
            Dim helper As New SortItemsHelper(Items, Me)
            helper.DoSort()
        End Sub
#End Region ' Methods

    End Class
End Namespace
