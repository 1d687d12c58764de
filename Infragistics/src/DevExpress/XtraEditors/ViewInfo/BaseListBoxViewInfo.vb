' Computes layout and draw state for a list box's rows. CalcRects takes the content rectangle and
' scroll bar visibility from the owner's model. It then walks items from TopIndex, asking the
' model for each next row rectangle until it returns an empty one. For every row it builds an
' ItemInfo with its draw state. The painter reads VisibleItems, ItemStrFormat and ItemForeBrush
' from here. UpdateFromOwner must run for the enabled flag, text format and brush to follow the
' owner control. Point hit-testing and forwarding of custom draw events to the owner also pass
' through this class.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Collections
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.ListControls

Namespace DevExpress.XtraEditors.ViewInfo

Public Class BaseListBoxViewInfo
    Inherits BaseStyleControlViewInfo

#Region "ItemInfo"
    ''' <summary>
    ''' Layout record for one drawn row; TextRect starts equal to Bounds and both can be set
    ''' separately afterwards.
    ''' </summary>
    Public Class ItemInfo
        Private fBounds As Rectangle, fTextRect As Rectangle
        Private fItem As Object
        Public Text As String
        Public Index As Integer
        Public State As DrawItemState
        Public Sub New(ByVal bounds As Rectangle, ByVal item As Object, ByVal text As String, ByVal index As Integer)
            Me.fItem = item
            Me.fBounds = bounds
            Me.fTextRect = Me.fBounds
            Me.Index = index
            Me.Text = text
            Me.State = System.Windows.Forms.DrawItemState.None
        End Sub
        Public ReadOnly Property Item() As Object
            Get
                Return Me.fItem
            End Get
        End Property
        Public Overridable Property Bounds() As Rectangle
            Get
                Return fBounds
            End Get
            Set(ByVal value As Rectangle)
                fBounds = value
            End Set
        End Property
        Public Overridable Property TextRect() As Rectangle
            Get
                Return fTextRect
            End Get
            Set(ByVal value As Rectangle)
                fTextRect = value
            End Set
        End Property
    End Class
#End Region

    ''' <summary>
    ''' ItemInfo objects for the rows that fit, in display order from TopIndex; CalcVisibleItems
    ''' rebuilds it from scratch.
    ''' </summary>
    Protected fVisibleItems As ArrayList
    ''' <summary>
    ''' One entry of fVisibleItems, or Nothing when the selected index is scrolled out of view or
    ''' the control is in design mode.
    ''' </summary>
    Protected fSelectedItem As ItemInfo
    Protected fBorderPainter As BorderPainter
    Protected fStrFormat As StringFormat
    Protected fForeBrush As Brush
    Public Enabled As Boolean
    Public Sub New(ByVal owner As BaseStyleControl)
        MyBase.New(owner)
        fContentRect = Rectangle.Empty
        Me.fVisibleItems = New ArrayList()
        Me.fSelectedItem = Nothing
        Me.Enabled = True
        ' A copy is made so that later changes to the flags and alignment do not alter the style's
        ' own format.
        fStrFormat = New StringFormat(Style.StrFormat)
        fForeBrush = Style.ForeBrush
    End Sub
    Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
        fContentRect = Model.GetContentRect(ClientRect)
    End Sub
    Protected Overrides Sub CalcRects()
        MyBase.CalcRects()
        ' Scroll bar visibility is decided before rows are laid out.
        Model.CalcScrollBarVisibility(ClientRect)
        CalcVisibleItems()
    End Sub
    Protected Overridable Sub CalcVisibleItems()
        fVisibleItems.Clear()
        Me.fSelectedItem = Nothing
        Dim lastItemRect As Rectangle = Rectangle.Empty
        Dim i As Integer
        For i = Model.TopIndex To OwnerControl.ItemCount - 1
            ' Each rectangle is derived by the model from the previous one, starting from Empty
            ' for the top row.
            lastItemRect = Model.GetItemRect(Me, lastItemRect, i)
            ' An empty rectangle means no more room, so rows below the visible area never get an
            ' ItemInfo.
            If lastItemRect.IsEmpty Then Exit Sub
            Dim ii As ItemInfo = CalcItemInfo(lastItemRect, OwnerControl.GetItemValue(i), OwnerControl.GetItemText(i), i)
            fVisibleItems.Add(ii)
            ' The selected row is recorded before CalcItemState runs, because the Focus check
            ' there compares the row with SelectedItem.
            If i = Model.SelectedIndex AndAlso Not OwnerControl.IsDesignMode Then
                Me.fSelectedItem = CType(fVisibleItems(fVisibleItems.Count - 1), ItemInfo)
            End If
            CalcItemState(ii)
        Next i
    End Sub
    Protected Overridable Function CalcItemInfo(ByVal bounds As Rectangle, ByVal item As Object, ByVal itemText As String, ByVal itemIndex As Integer) As ItemInfo
        Return New ItemInfo(bounds, item, itemText, itemIndex)
    End Function
    Protected Overridable Sub CalcItemState(ByVal itemInfo As ItemInfo)
        If itemInfo Is Nothing Then Return
        ' When disabled, Grayed replaces any selection or focus state.
        If Not Enabled Then
            itemInfo.State = DrawItemState.Grayed
            Return
        End If
        If OwnerControl.SelectedIndices.Contains(itemInfo.Index) Then
            itemInfo.State = DrawItemState.Selected
            ' Focus is added only for the selected row of a focused control with exactly one
            ' selected index; with several selections, rows show bars but no focus rectangle.
            If itemInfo Is SelectedItem AndAlso Focused AndAlso OwnerControl.SelectedIndices.Count = 1 Then
                itemInfo.State = itemInfo.State Or DrawItemState.Focus
            End If
        Else
            ' Clears only the Selected and Focus bits and leaves any other state bits in place.
            itemInfo.State = itemInfo.State And Not (DrawItemState.Selected Or DrawItemState.Focus)
        End If
    End Sub
    Protected Overrides Sub UpdateFromOwner()
        MyBase.UpdateFromOwner()
        Me.Enabled = OwnerControl.Enabled
        ' The previous format is disposed here because a new one is created on every update.
        If fStrFormat IsNot Nothing Then fStrFormat.Dispose()
        fStrFormat = New StringFormat(Style.StrFormat)
        ' Right-to-left owners get right-to-left text direction added to whatever flags the
        ' style's format already carried.
        If OwnerControl.RightToLeft = RightToLeft.Yes Then fStrFormat.FormatFlags = fStrFormat.FormatFlags Or StringFormatFlags.DirectionRightToLeft
        If Me.OwnerControl.IsDesignMode Then fStrFormat.LineAlignment = StringAlignment.Near
        ' A disabled control draws unselected and selected-but-disabled text with GrayText.
        fForeBrush = If(Enabled, Style.ForeBrush, SystemBrushes.GrayText)
    End Sub
    Protected Overrides Function UpdateObjectState() As Boolean
        ' The previous state is kept so the return value reports whether anything changed.
        Dim prevState As ObjectState = State
        If Focused Then
            MyBase.State = ObjectState.Selected
        Else
            MyBase.State = ObjectState.Normal
        End If
        If IsDesignMode Then
            MyBase.State = ObjectState.Normal
        Else
            If Enabled Then
                ' Focused, enabled, with the mouse inside Bounds, the result is Selected Or Hot;
                ' design mode and disabled override it with Normal and Disabled.
                MyBase.State = MyBase.State Or If(Bounds.Contains(MousePosition), ObjectState.Hot, ObjectState.Normal)
            Else
                MyBase.State = ObjectState.Disabled
            End If
        End If
        Return State <> prevState
    End Function
    Protected Friend Overridable Sub CustomDrawItem(ByVal e As ListBoxDrawItemEventArgs)
        OwnerControl.RaiseDrawItem(e)
    End Sub
    Public Overridable Function GetItemInfoByPoint(ByVal pt As Point) As ItemInfo
        ' Linear scan over visible rows that returns the first one containing the point, or
        ' Nothing for points below the last row or outside every row.
        Dim item As ItemInfo, itemEnumerator As IEnumerator = VisibleItems.GetEnumerator()
        While itemEnumerator.MoveNext()
            item = CType(itemEnumerator.Current, ItemInfo)
            If item.Bounds.Contains(pt) Then Return item
        End While
        Return Nothing
    End Function
    Public Shared Function GetContrastColor(ByVal color As Color) As Color
        ' Inverts each channel with full alpha, e.g. (51, 153, 255) becomes (204, 102, 0).
        Return Color.FromArgb(255 - color.R, 255 - color.G, 255 - color.B)
    End Function
    Protected Friend ReadOnly Property Model() As ListBoxModel
        Get
            Return OwnerControl.Model
        End Get
    End Property
    Protected ReadOnly Property OwnerControl() As BaseListBoxControl
        Get
            Return TryCast(MyBase.OwnerControl, BaseListBoxControl)
        End Get
    End Property
    Public Property SelectedItem() As ItemInfo
        Get
            Return fSelectedItem
        End Get
        Set(ByVal value As ItemInfo)
            ' CalcItemState runs on the current item before the assignment and on the new item
            ' after it, so each is evaluated against the SelectedItem value in effect at that
            ' moment.
            CalcItemState(SelectedItem)
            fSelectedItem = value
            CalcItemState(SelectedItem)
        End Set
    End Property
    Public ReadOnly Property VisibleItems() As ArrayList
        Get
            Return fVisibleItems
        End Get
    End Property
    Public ReadOnly Property ControlName() As String
        Get
            ' Returns an empty string when the owner control has no site.
            Return If(OwnerControl.Site IsNot Nothing, OwnerControl.Site.Name, String.Empty)
        End Get
    End Property
    Public ReadOnly Property IsDesignMode() As Boolean
        Get
            Return OwnerControl.IsDesignMode
        End Get
    End Property
    Public ReadOnly Property ItemStrFormat() As StringFormat
        Get
            Return fStrFormat
        End Get
    End Property
    Public ReadOnly Property ItemForeBrush() As Brush
        Get
            Return fForeBrush
        End Get
    End Property
End Class
End Namespace
