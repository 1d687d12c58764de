' Lays list box items out in vertical columns that fill top to bottom and then continue in the
' next column, to the right or, in right-to-left mode, to the left. Scrolling is by whole columns:
' the horizontal scroll bar value is a column index, and TopIndex is snapped to a column's first
' item. ItemsInColumn comes from the content height, and ColumnWidth comes from the widest item
' text unless it is set. Item rectangles are produced one at a time, each from the previous one.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.ListControls
    Public Class MultiColumnModel
        Inherits ListBoxModel

        Public Sub New(ByVal listBox As BaseListBoxControl)
            MyBase.New(listBox)
            Me.fScrollBar = New HScrollBar()
            InitScrollBar()
        End Sub

        ''' <summary>
        ''' Reserves the scroll bar's height only when the columns overflow the width, using the
        ''' same test as CalcScrollBarVisibility.
        ''' </summary>
        Public Overrides Function GetContentRect(ByVal wndRect As Rectangle) As Rectangle
            If IsNeededScrollBar(wndRect) Then
                wndRect.Height -= Me.fScrollBar.Height
            End If
            Return wndRect
        End Function

        Public Overrides Function GetItemRect(ByVal vi As BaseListBoxViewInfo, ByVal prevRect As Rectangle, ByVal index As Integer) As Rectangle
            If Me.IsRightToLeft Then
                Return GetRightToLeftItemRect(vi, prevRect, index)
            End If
            Return GetNormalItemRect(vi, prevRect, index)
        End Function

        ''' <summary>
        ''' An empty prevRect asks for the first item. Example: content 100 high, item height 20,
        ''' column width 50: items at Y 0 to 80 fit, and the next would end at 120, so it starts a
        ''' new column at X 50, back at the top. Rectangle.Empty, returned once a column starts past
        ''' the right edge, ends the layout.
        ''' </summary>
        Private Function GetNormalItemRect(ByVal vi As BaseListBoxViewInfo, ByVal prevRect As Rectangle, ByVal index As Integer) As Rectangle
            If prevRect.IsEmpty Then Return New Rectangle(vi.ContentRect.Location, New Size(Me.ColumnWidth, Me.fListBox.ItemHeight))
            Dim rect As Rectangle = prevRect
            rect.Y += Me.fListBox.ItemHeight
            If rect.Bottom > vi.ContentRect.Bottom Then
                rect.Location = New Point(rect.Right, vi.ContentRect.Top)
                If rect.Left > vi.ContentRect.Right Then Return Rectangle.Empty
            End If
            Return rect
        End Function

        ''' <summary>
        ''' Mirror image of the normal layout: the first column is flush right, later columns step
        ''' left by ColumnWidth, and layout ends once a column lies wholly left of the content.
        ''' </summary>
        Private Function GetRightToLeftItemRect(ByVal vi As BaseListBoxViewInfo, ByVal prevRect As Rectangle, ByVal index As Integer) As Rectangle
            If prevRect.IsEmpty Then Return New Rectangle(vi.ContentRect.Right - Me.ColumnWidth, vi.ContentRect.Top, Me.ColumnWidth, Me.fListBox.ItemHeight)
            Dim rect As Rectangle = prevRect
            rect.Y += Me.fListBox.ItemHeight
            If rect.Bottom > vi.ContentRect.Bottom Then
                rect.Location = New Point(rect.Location.X - Me.ColumnWidth, vi.ContentRect.Top)
                If rect.Right < vi.ContentRect.Left Then Return Rectangle.Empty
            End If
            Return rect
        End Function

        Public Overrides Sub CalcScrollBarVisibility(ByVal wndRect As Rectangle)
            Me.fScrollBar.Visible = IsNeededScrollBar(wndRect)
            If Me.fScrollBar.Visible Then
                Me.fScrollBar.Location = New Point(wndRect.Left, wndRect.Bottom - Me.fScrollBar.Height)
                Me.fScrollBar.Size = New Size(wndRect.Width, Me.fScrollBar.Height)
            End If
        End Sub

        Public Overrides Sub CheckDecreaseScrollPosition()
            MyBase.CheckDecreaseScrollPosition()
            Me.CheckDecreaseScrollPositionCore(GetVisibleColumnsCount(fListBox.ViewInfo.ContentRect))
        End Sub

        ''' <summary>
        ''' An item before TopIndex becomes the top. An item past the visible range scrolls so its
        ''' column becomes the last visible one: with 5 items per column, 3 visible columns,
        ''' TopIndex 0 and item 23, the item is in column 4, pos is 2, and TopIndex becomes 10,
        ''' showing items 10 to 24.
        ''' </summary>
        Public Overrides Sub MakeItemVisible(ByVal itemIndex As Integer)
            If itemIndex < Me.TopIndex Then Me.TopIndex = itemIndex
            If itemIndex >= Me.TopIndex + GetVisibleItemsCount(fListBox.ViewInfo.ContentRect) Then
                Dim pos As Integer = GetColumnIndexByItemIndex(itemIndex) - GetVisibleColumnsCount(fListBox.ViewInfo.ContentRect) + 1
                Me.TopIndex = GetItemIndexByColumnIndex(pos)
            End If
            If (Not fScrollBar.Visible OrElse (itemIndex - GetVisibleItemsCount(fListBox.ViewInfo.ContentRect) < Me.TopIndex)) Then fListBox.Refresh()
        End Sub

        ''' <summary>
        ''' With several columns, Left and Right move one column (reversed right-to-left) and
        ''' PageUp/PageDown move one screenful; any other key, or a single column, uses the base
        ''' handling.
        ''' </summary>
        Public Overrides Sub Navigate(ByVal keyCode As Keys)
            If Me.ColumnCount > 1 Then
                Dim delta As Integer = 0
                If keyCode = Keys.Left Then delta = If(IsRightToLeft, Me.ItemsInColumn, -Me.ItemsInColumn)
                If keyCode = Keys.Right Then delta = If(IsRightToLeft, -Me.ItemsInColumn, Me.ItemsInColumn)

                If keyCode = Keys.PageUp Then delta = -Me.GetVisibleItemsCount(fListBox.ViewInfo.ContentRect)
                If keyCode = Keys.PageDown Then delta = Me.GetVisibleItemsCount(fListBox.ViewInfo.ContentRect)
                If delta <> 0 Then
                    Me.NavigateCurrent(delta)
                    Return
                End If
            End If
            MyBase.Navigate(keyCode)
        End Sub

        ''' <summary>
        ''' Snaps to the column start: 5 items per column and arg 7 give column 1, TopIndex 5 and
        ''' scroll bar value 1.
        ''' </summary>
        Protected Overrides Sub SetTopIndexCore(ByVal arg As Integer)
            Me.fTopIndex = GetItemIndexByColumnIndex(GetColumnIndexByItemIndex(arg))
            Me.fScrollBar.Value = GetColumnIndexByItemIndex(TopIndex)
            fListBox.Refresh()
        End Sub

        Protected Overrides Sub OnScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
            If Me.fLockScroll Then
                Return
            End If
            Me.TopIndex = GetItemIndexByColumnIndex(e.NewValue)
        End Sub

        ''' <summary>
        ''' Auto-scroll while the pointer is held beside the content: left of it moves the selection
        ''' back one column unless TopIndex is 0, and right of it moves forward unless the top
        ''' column is the last.
        ''' </summary>
        Protected Overrides Sub OnTimer(ByVal sender As Object, ByVal e As EventArgs)
            Dim pt As Point = Me.ToClient(Cursor.Position)
            Dim change As Integer = 0
            If pt.X < fListBox.ViewInfo.ContentRect.Left AndAlso Me.TopIndex <> 0 Then
                change = -1
            End If
            If pt.X >= fListBox.ViewInfo.ContentRect.Right AndAlso Me.GetColumnIndexByItemIndex(TopIndex) <> Maximum Then
                change = 1
            End If
            Me.SelectionHelper.NavigateCurrent(change * ItemsInColumn)
        End Sub

        ''' <summary>
        ''' Counts whole visible columns only, at least one, capped by the item count: width 170,
        ''' column width 50, 5 per column and 12 items give 12.
        ''' </summary>
        Protected Overloads Overrides Function GetVisibleItemsCount(ByVal wndRect As Rectangle) As Integer
            Dim visibleColumns As Integer = GetVisibleColumnsCount(wndRect)
            Dim itemsCount As Integer = visibleColumns * Me.ItemsInColumn
            Return Math.Min(fListBox.ItemCount, itemsCount)
        End Function

        Protected Function GetVisibleColumnsCount(ByVal wndRect As Rectangle) As Integer
            Return Math.Max(1, wndRect.Width \ Me.ColumnWidth)
        End Function

        ''' <summary>
        ''' Pulls a pointer outside the content back in: within the content's width it moves to the
        ''' selected item's row, or to the top row; within its height, and with a selection, it
        ''' moves to the selected item's column.
        ''' </summary>
        Protected Overrides Function GetHotTrackPoint(ByVal ptMouse As Point) As Point
            If fListBox.ViewInfo.ContentRect.Contains(ptMouse) Then Return ptMouse
            If ptMouse.X >= fListBox.ViewInfo.ContentRect.Left AndAlso ptMouse.X < fListBox.ViewInfo.ContentRect.Right Then
                If fListBox.ViewInfo.SelectedItem IsNot Nothing Then
                    ptMouse.Y = fListBox.ViewInfo.SelectedItem.Bounds.Top + 1
                Else
                    ptMouse.Y = fListBox.ViewInfo.ContentRect.Top + 1
                End If
            ElseIf ptMouse.Y >= fListBox.ViewInfo.ContentRect.Top AndAlso ptMouse.Y < fListBox.ViewInfo.ContentRect.Bottom AndAlso fListBox.ViewInfo.SelectedItem IsNot Nothing Then
                ptMouse.X = fListBox.ViewInfo.SelectedItem.Bounds.Left + 1
            End If
            Return ptMouse
        End Function

        ''' <summary>
        ''' The interval is 30 once the pointer is more than ChangeDelayDistance beyond the left or
        ''' right edge, otherwise 120.
        ''' </summary>
        Protected Overrides Sub CheckChangeScrollDelay(ByVal pt As Point)
            Dim delta As Integer = 0
            If pt.X < fListBox.ViewInfo.ContentRect.Left Then
                delta = fListBox.ViewInfo.ContentRect.Left - pt.X
            End If
            If pt.X >= fListBox.ViewInfo.ContentRect.Right Then
                delta = pt.X - fListBox.ViewInfo.ContentRect.Right
            End If

            Me.fTimer.Interval = If(delta > ChangeDelayDistance, 30, 120)
        End Sub

        Protected Overrides Function IsNeededScrollBar(ByVal wndRect As Rectangle) As Boolean
            If wndRect.Height < fListBox.ItemHeight Then Return False
            Return ColumnCount * Me.ColumnWidth > wndRect.Width
        End Function

        ''' <summary>
        ''' Ceiling division with a floor of 1: 23 items at 5 per column gives 4, then 20 &lt; 23
        ''' raises it to 5; an empty list still reports one column.
        ''' </summary>
        Protected ReadOnly Property ColumnCount() As Integer
            Get
                Dim val As Integer = Math.Max(1, fListBox.ItemCount \ ItemsInColumn)
                If val * ItemsInColumn < fListBox.ItemCount Then val += 1
                Return val
            End Get
        End Property

        Protected Overrides ReadOnly Property WheelChange() As Integer
            Get
                Return If(Not IsRightToLeft, ItemsInColumn, -ItemsInColumn)
            End Get
        End Property

        Protected Function GetColumnIndexByItemIndex(ByVal itemIndex As Integer) As Integer
            Dim val As Integer = itemIndex \ Me.ItemsInColumn
            If GetItemIndexByColumnIndex(val + 1) < itemIndex Then
                val += 1
            End If
            Return val
        End Function

        Protected Function GetItemIndexByColumnIndex(ByVal columnIndex As Integer) As Integer
            Return columnIndex * Me.ItemsInColumn
        End Function

        ''' <summary>
        ''' At least 1: height 103 with item height 20 gives 5.
        ''' </summary>
        Protected ReadOnly Property ItemsInColumn() As Integer
            Get
                Return Math.Max(1, fListBox.ViewInfo.ContentRect.Height \ fListBox.ItemHeight)
            End Get
        End Property

        ''' <summary>
        ''' Zero means not yet measured, so the getter caches GetBestColumnWidth on first read.
        ''' Assigning 0 clears the cache and the next read measures again.
        ''' </summary>
        Public Overrides Property ColumnWidth() As Integer
            Get
                If Me.fColumnWidth = 0 Then
                    Me.fColumnWidth = GetBestColumnWidth()
                End If
                Return Me.fColumnWidth
            End Get
            Set(ByVal value As Integer)
                If ColumnWidth <> value Then
                    Me.fColumnWidth = value
                    fListBox.Refresh()
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property Maximum() As Integer
            Get
                Return ColumnCount - 1
            End Get
        End Property

        ''' <summary>
        ''' A non-zero ColumnWidth on the list box wins; otherwise the widest item text plus 5
        ''' pixels, or the full content width when nothing measures wider than zero.
        ''' </summary>
        Protected Overridable Function GetBestColumnWidth() As Integer
            If fListBox.ColumnWidth <> 0 Then Return fListBox.ColumnWidth
            Dim width As Integer = 0
            For i As Integer = 0 To fListBox.ItemCount - 1
                Dim s As String = fListBox.GetItemText(i)
                width = Math.Max(width, fListBox.ViewInfo.Style.CalcTextSize(Graphics, s, 0).ToSize().Width)

            Next i
            If width = 0 Then
                width = fListBox.ViewInfo.ContentRect.Width
            Else
                width += 5
            End If
            Return width
        End Function

        Protected fColumnWidth As Integer = 0
    End Class
End Namespace
