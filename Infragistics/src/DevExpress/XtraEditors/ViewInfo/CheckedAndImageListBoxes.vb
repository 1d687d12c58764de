' Lays out and paints check boxes and images beside list box items, and keeps the item collection
' for a checked list box. For each row, the checked view info splits the row into a check-mark
' area and a text area, and stores the item's check state and glyph bounds in a CheckedItemInfo.
' The checked painter first lets the base painter draw the row, then draws the glyph with the
' painter the view info picked for the current LookAndFeel. The control keeps its own item,
' checked-index and checked-item collections, and forwards item list changes to the base unless a
' valid data source is bound. The image list box view info derives image width and glyph alignment
' from the owner's ImageList and right-to-left setting, which the image painter uses when drawing.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ListControls
Imports DevExpress.XtraEditors.ViewInfo

#If not SL
Namespace DevExpress.XtraEditors.ViewInfo
    Public Class CheckedListBoxViewInfo
        Inherits BaseListBoxViewInfo

        #Region "CheckedItemInfo"
        Public Class CheckedItemInfo
            Inherits BaseListBoxViewInfo.ItemInfo

            ''' <summary>
            ''' Holds the item's check state and glyph bounds; CalcItemInfo fills it and the painter
            ''' draws from it.
            ''' </summary>
            Private fCheckArgs As CheckObjectInfoArgs

            Public Sub New(ByVal rect As Rectangle, ByVal item As Object, ByVal text As String, ByVal index As Integer, ByVal checkState As CheckState)
                MyBase.New(rect, item, text, index)
                ' A glyph created here starts centred inside its bounds and carries the item's
                ' current check state.
                fCheckArgs = New CheckObjectInfoArgs(Nothing)
                fCheckArgs.CheckState = checkState
                fCheckArgs.GlyphAlignment = HorzAlignment.Center
            End Sub
            Public ReadOnly Property CheckArgs() As CheckObjectInfoArgs
                Get
                    Return fCheckArgs
                End Get
            End Property
        End Class
        #End Region

        ''' <summary>
        ''' Stays Nothing until CheckMarkPainter is first read, which then calls UpdatePainters.
        ''' </summary>
        Private fCheckMarkPainter As CheckObjectPainter
        Public Sub New(ByVal listBox As CheckedListBoxControl)
            MyBase.New(listBox)
            fCheckMarkPainter = Nothing
        End Sub
        Protected Overrides Function CalcItemInfo(ByVal bounds As Rectangle, ByVal item As Object, ByVal itemText As String, ByVal itemIndex As Integer) As BaseListBoxViewInfo.ItemInfo
            ' The text area skips the mark area on the near edge. If the mark is 13 wide,
            ' FullMarkWidth is 17, so a row at Left 0, Width 100 gives X 17, Width 83. In
            ' right-to-left mode, X moves back to 0, leaving the 17 pixels free on the right.
            Dim rt As Rectangle = New Rectangle(bounds.Left + FullMarkWidth, bounds.Top, bounds.Width - FullMarkWidth, bounds.Height)
            If Model.IsRightToLeft Then rt.X -= FullMarkWidth
            Dim chkinfo As CheckedItemInfo = New CheckedItemInfo(rt, item, itemText, itemIndex, OwnerControl.GetItemCheckState(itemIndex))
            ' The item was built with the narrowed text rectangle, and its Bounds is then set back
            ' to the whole row, mark area included.
            chkinfo.Bounds = bounds
            ' The glyph sits CheckMarkIndent pixels inside the mark area, on the left in
            ' left-to-right mode and on the right otherwise. It is centred vertically with integer
            ' division: a row 20 high and a glyph 13 high give a top offset of 7 \ 2 = 3.
            chkinfo.CheckArgs.Bounds = New Rectangle(New Point(If(Model.IsRightToLeft, bounds.Right - FullMarkWidth + CheckMarkIndent, bounds.Left + CheckMarkIndent), bounds.Top + (bounds.Height - CheckMarkSize.Height) \ 2), Me.CheckMarkSize)
            chkinfo.CheckArgs.LookAndFeel = OwnerControl.LookAndFeel
            ' Lets the look-and-feel painter compute the glyph's inner layout from the bounds set
            ' above.
            CheckMarkPainter.CalcObjectBounds(chkinfo.CheckArgs)
            Return chkinfo
        End Function
        Protected Overrides Sub UpdatePainters()
            ' The check painter is picked from the owner's LookAndFeel before the base painters
            ' are updated.
            fCheckMarkPainter = CheckPainterHelper.GetPainter(OwnerControl.LookAndFeel)
            MyBase.UpdatePainters()
        End Sub
        Protected Overloads ReadOnly Property OwnerControl() As BaseCheckedListBoxControl
            Get
                Return TryCast(MyBase.OwnerControl, BaseCheckedListBoxControl)
            End Get
        End Property
        ''' <summary>
        ''' Built again on each read from a fresh, unbounded argument object, so it always follows
        ''' the current painter's minimum glyph size.
        ''' </summary>
        Public ReadOnly Property CheckMarkSize() As Size
            Get
                Dim chk As CheckObjectInfoArgs = New CheckObjectInfoArgs(Nothing)
                chk.GlyphAlignment = HorzAlignment.Center
                Return CheckMarkPainter.CalcObjectMinBounds(chk).Size
            End Get
        End Property
        Protected Shared ReadOnly Property CheckMarkIndent() As Integer
            Get
                Return 2
            End Get
        End Property
        Public ReadOnly Property FullMarkWidth() As Integer
            Get
                ' One indent on each side of the glyph: a 13-pixel glyph gives 13 + 2 * 2 = 17.
                Return CheckMarkSize.Width + 2 * CheckMarkIndent
            End Get
        End Property
        Public ReadOnly Property CheckMarkPainter() As CheckObjectPainter
            Get
                ' Lazy creation means CalcItemInfo and FullMarkWidth can be used before painters
                ' have been updated explicitly.
                If fCheckMarkPainter Is Nothing Then UpdatePainters()
                Return fCheckMarkPainter
            End Get
        End Property
    End Class
End Namespace
Namespace DevExpress.XtraEditors.Drawing
    Public Class PainterCheckedListBox
        Inherits BasePainterListBox

        Protected Overrides Sub DrawItemCore(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As BaseListBoxViewInfo.ItemInfo, ByVal e As ListBoxDrawItemEventArgs)
            MyBase.DrawItemCore(info, itemInfo, e)
            ' A direct cast, so an item info that is not a CheckedItemInfo throws
            ' InvalidCastException; CheckedListBoxViewInfo.CalcItemInfo creates only this type.
            Dim itemInfo2 As DevExpress.XtraEditors.ViewInfo.CheckedListBoxViewInfo.CheckedItemInfo = CType(itemInfo, DevExpress.XtraEditors.ViewInfo.CheckedListBoxViewInfo.CheckedItemInfo)
            ' The cache is attached only for this draw call and cleared in Finally, so the item
            ' info does not keep the graphics cache after painting, even when drawing throws.
            itemInfo2.CheckArgs.Cache = info.Cache
            ' The glyph background follows the style the row was drawn with, for example the
            ' selected or hot style.
            itemInfo2.CheckArgs.BackStyle = e.Style
            Try
                CType(info.ViewInfo, DevExpress.XtraEditors.ViewInfo.CheckedListBoxViewInfo).CheckMarkPainter.DrawObject(itemInfo2.CheckArgs)
            Finally
                itemInfo2.CheckArgs.Cache = Nothing
            End Try
        End Sub
        Public Sub New()
        End Sub
    End Class
End Namespace
Namespace DevExpress.XtraEditors
    <ToolboxItem(True), DefaultProperty("Items")> _
    Public Class CheckedListBoxControl
        Inherits BaseCheckedListBoxControl

        Private fItems As DevExpress.XtraEditors.Controls.CheckedListBoxItemCollection
        Private fCheckedIndices As BaseCheckedListBoxControl.CheckedIndexCollection
        Private fCheckedItems As BaseCheckedListBoxControl.CheckedItemCollection
        Private fCheckOnClick As Boolean

        Protected Overrides Sub InitializeComponent()
            fCheckedIndices = New BaseCheckedListBoxControl.CheckedIndexCollection()
            fCheckedItems = New BaseCheckedListBoxControl.CheckedItemCollection(Me)
            fCheckOnClick = False
            fItems = CreateItemCollection()
            AddHandler Items.ListChanged, AddressOf OnCollectionChanged
            MyBase.InitializeComponent()
        End Sub
        ''' <summary>
        ''' Called from InitializeComponent before the ListChanged handler is attached, so a derived
        ''' collection gets the same change wiring.
        ''' </summary>
        Protected Overridable Overloads Function CreateItemCollection() As DevExpress.XtraEditors.Controls.CheckedListBoxItemCollection
            Return New DevExpress.XtraEditors.Controls.CheckedListBoxItemCollection()
        End Function
        Protected Overridable Sub OnCollectionChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
            ' With a valid data source bound, the rows come from that source, so changes to the
            ' internal Items collection are not passed on.
            If IsValidDataSource Then Return
            MyBase.OnListChanged(sender, e)
        End Sub
        Protected Overrides Function CreateViewInfo() As DevExpress.XtraEditors.ViewInfo.BaseStyleControlViewInfo
            Return New DevExpress.XtraEditors.ViewInfo.CheckedListBoxViewInfo(Me)
        End Function
        Protected Overrides Function CreatePainter() As DevExpress.XtraEditors.Drawing.BaseControlPainter
            Return New DevExpress.XtraEditors.Drawing.PainterCheckedListBox()
        End Function
        Protected Overrides Function CreateListBoxModelCore() As DevExpress.XtraEditors.ListControls.ListBoxModel
            ' The multi-column model widens automatic column widths by the check-mark area; the
            ' single-column model is used otherwise.
            If Not MultiColumn Then Return New DevExpress.XtraEditors.ListControls.SingleColumnModel(Me)
            Return New DevExpress.XtraEditors.ListControls.CheckedMultiColumnModel(Me)
        End Function
        Protected Overrides ReadOnly Property ItemsCore() As DevExpress.XtraEditors.Controls.CheckedListBoxItemCollection
            Get
                Return fItems
            End Get
        End Property
        Protected Overrides ReadOnly Property CheckedIndicesCore() As BaseCheckedListBoxControl.CheckedIndexCollection
            Get
                Return fCheckedIndices
            End Get
        End Property
        Protected Overrides ReadOnly Property CheckedItemsCore() As BaseCheckedListBoxControl.CheckedItemCollection
            Get
                Return fCheckedItems
            End Get
        End Property
        Protected Overrides ReadOnly Property ItemCountCore() As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Protected Overrides Property CheckOnClickCore() As Boolean
            Get
                Return fCheckOnClick
            End Get
            Set(ByVal value As Boolean)
                fCheckOnClick = value
            End Set
        End Property
        Protected Overrides Sub DoSort()
            ' Sorting reorders the Items collection itself through the helper.
            Dim helper As New DevExpress.XtraEditors.ListControls.SortItemsHelper(Items, Me)
            helper.DoSort()
        End Sub
        Protected Overrides Function GetItemCore(ByVal index As Integer) As Object
            Return Items(index)
        End Function
        Protected Overrides Sub SetItemCore(ByVal item As Object)
            ' An item that is not in the collection is ignored and the selection stays as it is.
            Dim itemIndex As Integer = Items.IndexOf(item)
            If itemIndex = -1 Then Return
            SelectedIndex = itemIndex
        End Sub
        Protected Overrides Function GetItemValueCore(ByVal index As Integer) As Object
            Return Items(index).Value
        End Function
        Protected Overrides Sub SetItemValueCore(ByVal itemValue As Object, ByVal index As Integer)
            ' A whole CheckedListBoxItem replaces the entry at index; any other value only
            ' replaces the Value of the existing item, keeping its check state.
            If TypeOf itemValue Is DevExpress.XtraEditors.Controls.CheckedListBoxItem Then
                Items(index) = CType(itemValue, DevExpress.XtraEditors.Controls.CheckedListBoxItem)
            Else
                Items(index).Value = itemValue
            End If
        End Sub
        Public Sub New()
        End Sub
    End Class
End Namespace
Namespace DevExpress.XtraEditors.Controls
    #Region "CheckedListBoxItems"
    <ListBindable(False)> _
    Public Class CheckedListBoxItemCollection
        Inherits ListBoxItemCollection

        <Description("Gets or sets an item at the specified position within the collection.")> _
        Default Public Shadows Property Item(ByVal index As Integer) As CheckedListBoxItem
            Get
                ' TryCast gives Nothing for a non-CheckedListBoxItem entry, though OnValidate
                ' admits no other type.
                Return TryCast(List(index), CheckedListBoxItem)
            End Get
            Set(ByVal value As CheckedListBoxItem)
                List(index) = value
            End Set
        End Property
        Public Overloads Sub AddRange(ByVal items() As CheckedListBoxItem)
            MyBase.AddRange(items)
        End Sub
        ''' <summary>
        ''' Items are stored as given, with no unwrapping.
        ''' </summary>
        Protected Overrides Overloads Function ExtractItem(ByVal item As Object) As Object
            Return item
        End Function
        Protected Overrides Sub OnValidate(ByVal value As Object)
            ' Anything other than a CheckedListBoxItem is refused, with the rejected type's name
            ' as the message.
            If Not TypeOf value Is CheckedListBoxItem Then Throw New ArgumentException(value.GetType().Name)
        End sub
        ''' <summary>
        ''' Subscribing each added item lets a change to its CheckState or value reach the
        ''' collection through OnItemChanged; Detach must undo exactly this handler.
        ''' </summary>
        Protected Overrides Sub Attach(ByVal item As Object)
            AddHandler CType(item, CheckedListBoxItem).ItemChanged, AddressOf OnItemChanged
        End Sub
        Protected Overrides Sub Detach(ByVal item As Object)
            RemoveHandler CType(item, CheckedListBoxItem).ItemChanged, AddressOf OnItemChanged
        End Sub
        Public Sub New()
        End Sub
    End Class

    <TypeConverter("DevExpress.XtraEditors.Design.CheckedListBoxItemTypeConverter, DevExpress.XtraEditors.Design")> _
    Public Class CheckedListBoxItem
        Inherits ListBoxItem

        Protected fCheckState As CheckState

        ''' <summary>
        ''' Chains down to the last constructor: no value, unchecked.
        ''' </summary>
        Public Sub New()
            Me.New(Nothing)
        End Sub
        Public Sub New(ByVal value As Object)
            Me.New(value, False)
        End Sub
        Public Sub New(ByVal value As Object, ByVal isChecked As Boolean)
            ' True maps to Checked and False to Unchecked; Indeterminate is reachable only through
            ' the CheckState overload.
            Me.New(value, If(isChecked, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked))
        End Sub
        Public Sub New(ByVal value As Object, ByVal checkState As CheckState)
            MyBase.New(value)
            fCheckState = checkState
        End Sub
        <Description("Gets or sets the item's state.")> _
        Public Overridable Property CheckState() As CheckState
            Get
                Return fCheckState
            End Get
            Set(ByVal value As CheckState)
                ' Assigning the current state returns early, so ItemChanged is raised only on a
                ' real change.
                If Me.CheckState = value Then Return
                fCheckState = value
                Changed()
            End Set
        End Property
    End Class
    #End Region

    ''' <summary>
    ''' Carries a pending check change for one item index, with typed access to the old and new
    ''' states.
    ''' </summary>
    Public Class ItemCheckingEventArgs
        Inherits ChangingEventArgs
        Private fIndex As Integer
        Public Sub New(ByVal index As Integer, ByVal newValue As CheckState, ByVal oldValue As CheckState)
            ' The base constructor takes the old value first, while this constructor takes the new
            ' value first.
            MyBase.New(oldValue, newValue)
            Me.fIndex = index
        End Sub
        Public ReadOnly Property Index() As Integer
            Get
                Return fIndex
            End Get
        End Property
        Public Shadows ReadOnly Property OldValue() As CheckState
            Get
                Return CType(MyBase.OldValue, CheckState)
            End Get
        End Property
        Public Shadows Property NewValue() As CheckState
            Get
                Return CType(MyBase.NewValue, CheckState)
            End Get
            Set(ByVal value As CheckState)
                ' A handler can replace the state that is about to be applied.
                MyBase.NewValue = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Reports a check change for an item after it has happened; the index and state cannot be
    ''' changed.
    ''' </summary>
    Public Class ItemCheckEventArgs
        Inherits EventArgs
        Private fIndex As Integer
        Private fState As CheckState
        Public Sub New(ByVal index As Integer, ByVal state As CheckState)
            Me.fIndex = index
            Me.fState = state
        End Sub
        Public ReadOnly Property Index() As Integer
            Get
                Return fIndex
            End Get
        End Property
        Public ReadOnly Property State() As CheckState
            Get
                Return fState
            End Get
        End Property
    End Class
End Namespace

#Region "Models and Styles"
Namespace DevExpress.XtraEditors.ListControls
    Public Class CheckedMultiColumnModel
        Inherits MultiColumnModel

        Public Sub New(ByVal listBox As BaseCheckedListBoxControl)
            MyBase.New(listBox)
        End Sub
        Protected Overrides Function GetBestColumnWidth() As Integer
            Dim width As Integer = MyBase.GetBestColumnWidth()
            ' Only automatic widths (ColumnWidth 0) are widened: a best text width of 80 and a
            ' 17-pixel mark area give 97. An explicit ColumnWidth is returned unchanged.
            If fListBox.ColumnWidth = 0 Then
                width += TryCast(fListBox, DevExpress.XtraEditors.BaseCheckedListBoxControl).ViewInfo.FullMarkWidth
            End If
            Return width
        End Function
    End Class
End Namespace
#End Region

Namespace DevExpress.XtraEditors.ViewInfo
    Public Class ImageListBoxViewInfo
        Inherits BaseListBoxViewInfo

        Public Class ImageItemInfo
            Inherits BaseListBoxViewInfo.ItemInfo

            ''' <summary>
            ''' Default values mean no image: the painter returns early while ImageIndex is -1.
            ''' </summary>
            Public ImageRect As Rectangle = Rectangle.Empty
            Public ImageIndex As Integer = -1

            Public Sub New(ByVal rect As Rectangle, ByVal item As Object, ByVal text As String, ByVal index As Integer)
                MyBase.New(rect, item, text, index)
            End Sub
        End Class

        Public Sub New(ByVal listBox As BaseImageListBoxControl)
            MyBase.New(listBox)
        End Sub
        Public ReadOnly Property FullImageWidth() As Integer
            Get
                ' With no ImageList there is no image area, so the width is 0 rather than 2 *
                ' ImageIndent.
                If ImageList Is Nothing Then Return 0
                ' A 16-pixel image gives 16 + 2 * 2 = 20.
                Return ImageSize.Width + 2 * ImageIndent
            End Get
        End Property
        Public ReadOnly Property ImageSize() As Size
            Get
                If ImageList IsNot Nothing Then
                    Return ImageList.ImageSize
                End If
                Return Size.Empty
            End Get
        End Property
        Public ReadOnly Property ImageList() As ImageList
            Get
                Return OwnerControl.ImageList
            End Get
        End Property
        ''' <summary>
        ''' Center stays centred. Far and every other setting swap Near and Far in right-to-left
        ''' mode, so the glyph keeps its side relative to the reading direction.
        ''' </summary>
        Private ReadOnly Property GlyphAlignment() As StringAlignment
            Get
                If OwnerControl.GlyphAlignment = HorzAlignment.Center Then Return StringAlignment.Center
                If OwnerControl.GlyphAlignment = HorzAlignment.Far Then
                    If Not Model.IsRightToLeft Then Return StringAlignment.Far
                    Return StringAlignment.Near
                Else
                    If Not Model.IsRightToLeft Then Return StringAlignment.Near
                    Return StringAlignment.Far
                End If
            End Get
        End Property
        Protected Shared ReadOnly Property ImageIndent() As Integer
            Get
                Return 2
            End Get
        End Property
        Protected Overloads ReadOnly Property OwnerControl() As BaseImageListBoxControl
            Get
                Return TryCast(MyBase.OwnerControl, BaseImageListBoxControl)
            End Get
        End Property
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Drawing
    Public Class PainterImageListBox
        Inherits BasePainterListBox

        Protected Overrides Sub DrawItemCore(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As BaseListBoxViewInfo.ItemInfo, ByVal e As ListBoxDrawItemEventArgs)
            MyBase.DrawItemCore(info, itemInfo, e)
            Dim ii As DevExpress.XtraEditors.ViewInfo.ImageListBoxViewInfo.ImageItemInfo = CType(itemInfo, DevExpress.XtraEditors.ViewInfo.ImageListBoxViewInfo.ImageItemInfo)
            ' -1 marks an item without an image; only the row drawn by the base painter is shown.
            If ii.ImageIndex = -1 Then Return
            Dim res As DevExpress.XtraEditors.ViewInfo.ImageListBoxViewInfo = TryCast(info.ViewInfo, DevExpress.XtraEditors.ViewInfo.ImageListBoxViewInfo)
            ' An enabled image is drawn at ImageRect's location at the list's own size. A disabled
            ' one goes through the paint helper, scaled from the full ImageSize source into
            ' ImageRect and drawn with the disabled look.
            If res.Enabled Then
                res.ImageList.Draw(info.Graphics, ii.ImageRect.Location, ii.ImageIndex)
            Else
                info.Cache.Paint.DrawImage(info.Graphics, res.ImageList.Images(ii.ImageIndex), ii.ImageRect, New Rectangle(Point.Empty, CType(info.ViewInfo, DevExpress.XtraEditors.ViewInfo.ImageListBoxViewInfo).ImageSize), res.Enabled)
            End If
        End Sub
        Protected Overrides Sub DrawItemBar(ByVal info As ControlGraphicsInfoArgs, ByVal itemInfo As BaseListBoxViewInfo.ItemInfo)
            ' The bar covers the whole row and is drawn as selected when the Selected bit is set
            ' in the item state.
            DrawBar(info, itemInfo.Bounds, (itemInfo.State And ObjectState.Selected) <> 0)
        End Sub
        Public Sub New()
        End Sub

    End Class
End Namespace
#End If
