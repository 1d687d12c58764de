' Builds and lays out the UI elements for one grid row. A row element splits its rectangle left to
' right into a pre-row area, a row selector and a cell area; for a card it stacks a caption over a
' label area and a cell area instead. Abstract factory methods let subclasses such as the filter
' row element supply their own child types, reusing elements from the previous layout before the
' leftovers are disposed. The row element stores its row through InitializeRow, hooks change and
' dispose notifications only for cards, and handles card-width dragging. The row selector lays out
' the fixed-row indicator, data-error icon and row number, and handles row-height dragging,
' double-click autosize, click activation and themed drawing.
Imports Infragistics.Shared
Imports Infragistics.Win
Imports System.Drawing

Namespace Infragistics.Win.UltraWinGrid

#Region "RowUIElementBase Class"

    '
    ' RowUIElementBase
    '
    ' This is an abstract base class for the "row" UI elements.
    '
    Public MustInherit Class RowUIElementBase
        Inherits AdjustableUIElement

#Region "Private Members"

        ''' <summary>
        ''' Set by InitializeOverlapTopBorder; when True, PositionChildElements moves the row
        ''' selector down one pixel and takes one pixel off its height.
        ''' </summary>
        Private overlapTopBorderValue As Boolean
        Friend lastClipRect As Rectangle

#End Region

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent, True, False)
        End Sub

#End Region

#Region "Abstract Methods"

        ''' <summary>
        ''' Called by both PositionChildElements and PositionChildElementsForCardArea with the
        ''' previous child collection; anything the implementation does not take out of oldElems is
        ''' disposed once layout finishes.
        ''' </summary>
        Protected MustOverride Function CreateRowCellAreaUIElement(oldElems As UIElementsCollection) As RowCellAreaUIElementBase

        ''' <summary>
        ''' Only called when the row selector extent is positive and its rectangle intersects the
        ''' parent, so implementations are not asked for a selector that would be invisible.
        ''' </summary>
        Protected MustOverride Function CreateRowSelectorUIElement(oldElems As UIElementsCollection) As RowSelectorUIElementBase

        ''' <summary>
        ''' Only called when the band has a positive pre-row extent, the element is not in the row
        ''' layout designer and the pre-row rectangle intersects the parent.
        ''' </summary>
        Protected MustOverride Function CreatePreRowAreaUIElement(oldElems As UIElementsCollection) As PreRowAreaUIElement

#End Region

#Region "InitializeRow"

        ''' <summary>
        ''' Binds this element to a row and must run before layout, because Row, GetContext,
        ''' BorderStyle and the layout methods all read contextRow. Unhooking runs first because
        ''' UnhookRromRowNotifications reads Me.Row, which still holds the previous row at that
        ''' point; assigning the new row first would leave handlers attached to the old one.
        ''' </summary>
        Protected Friend Sub InitializeRow(ByVal gridRow As UltraGridRow)
            Me.UnhookRromRowNotifications()

            Me.PrimaryContext = gridRow
            Me.contextRow = gridRow
            ' Clears any clip rectangle left from a previous row, so ClipSelf stays False until
            ' InternalSetClipSelfRegion is called again.
            Me.clipSelfRect = Rectangle.Empty

            ' Only cards need to know when the row changes or goes away
            '
            If gridRow.IsCard Then
                ' The flag tells UnhookRromRowNotifications that there are handlers to remove;
                ' rows that are not cards are never hooked, so unhooking them does nothing.
                Me.hookedIntoNotifications = True
                AddHandler gridRow.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                AddHandler gridRow.SubObjectDisposed, Me.RowDisposedHandler
            End If
        End Sub

#End Region 'InitializeRow

#Region "GetRowAreaUnderCursor"

        ''' <summary>
        ''' Determines the <see cref="RowArea"/> under the cursor.
        ''' </summary>
        ''' <param name="area">The RowArea enumeration value under the cursor.</param>
        ''' <param name="grid">The UltraGrid Control.</param>
        ''' <returns>Whether the mouse cursor is over the row outside of the pre row area.</returns>
        Private Function GetRowAreaUnderCursor(ByRef area As RowArea, ByVal grid As UltraGrid) As Boolean
            ' Get the position of the mouse relative to the grid's client area
            Dim pt As Point = grid.PointToClient(System.Windows.Forms.Control.MousePosition)
            ' Get the UI element under the cursor
            Dim element As UIElement = Me.ElementFromPoint(pt)

            ' If the mouse is over anything but the PreRowArea
            Dim blnGridRow As Boolean = ( _
                (element IsNot Nothing) AndAlso _
                (element.GetAncestor(GetType(PreRowAreaUIElement)) Is Nothing) _
                )

            ' The ancestor checks run in this order and the first match wins: row selector, then
            ' auto-preview area, then cell, and anything else inside the row counts as the cell
            ' area.
            If (blnGridRow) Then
                If (element.GetAncestor(GetType(RowSelectorUIElementBase)) IsNot Nothing) Then
                    'If the mouse is over the RowSelectorUIElement
                    area = RowArea.RowSelectorArea
                ElseIf (element.GetAncestor(GetType(RowAutoPreviewUIElement)) IsNot Nothing) Then
                    'If the mouse is over the RowAutoPreviewUIElement
                    area = RowArea.RowPreviewArea
                ElseIf (element.GetAncestor(GetType(CellUIElementBase)) IsNot Nothing) Then
                    'If the mouse is over a cell
                    area = RowArea.Cell
                Else
                    'If all else fails, the mouse is over the rest of the RowCellAreaUIElement
                    area = RowArea.CellArea
                End If
            Else
                ' Reached when no element is under the point or the element lies in the pre-row
                ' area; the False result stops OnDoubleClick from raising DoubleClickRow.
                area = RowArea.GroupByRowArea
            End If
            Return blnGridRow
        End Function 'GetRowAreaUnderCursor

#End Region

#Region "OnSubObjectPropChanged/OnRowDisposed"

        ''' <summary>
        ''' Any property change on a hooked card row marks the child elements dirty, so they are
        ''' positioned again on the next layout pass.
        ''' </summary>
        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            DirtyChildElements()
        End Sub

        ''' <summary>
        ''' The row is going away, so its event handlers are removed and the element stops listening
        ''' to it.
        ''' </summary>
        Private Sub OnRowDisposed(ByVal obj As SubObjectBase)
            Me.UnhookRromRowNotifications()
        End Sub

        Protected ReadOnly Property SubObjectPropChangeHandler As SubObjectPropChangeEventHandler
            Get
                ' The delegate is created once and cached, so every AddHandler and RemoveHandler
                ' on a row uses the same instance and nothing is allocated per hook.
                If Me.cachedPropChangeHandler Is Nothing Then
                    Me.cachedPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return Me.cachedPropChangeHandler
            End Get
        End Property
        Private cachedPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

        Protected ReadOnly Property RowDisposedHandler As SubObjectDisposedEventHandler
            Get
                ' Cached the same way as the property-change delegate and used in the same hook
                ' and unhook pairs.
                If Me.cachedRowDisposedHandler Is Nothing Then
                    Me.cachedRowDisposedHandler = New SubObjectDisposedEventHandler(AddressOf Me.OnRowDisposed)
                End If

                Return Me.cachedRowDisposedHandler
            End Get
        End Property
        Private cachedRowDisposedHandler As SubObjectDisposedEventHandler = Nothing

#End Region

#Region "UnhookRromRowNotifications()"

        Private Sub UnhookRromRowNotifications()
            ' Clearing the flag before removing handlers makes repeated calls from InitializeRow,
            ' OnRowDisposed and OnDispose harmless.
            If Me.hookedIntoNotifications Then
                Me.hookedIntoNotifications = False

                Dim gridRow As UltraGridRow = Me.Row

                If gridRow IsNot Nothing Then
                    ' Unhook from the prop change and disposed notifications.
                    '
                    RemoveHandler gridRow.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    RemoveHandler gridRow.SubObjectDisposed, Me.RowDisposedHandler
                End If
            End If
        End Sub
#End Region 'UnhookRromRowNotifications()

#Region "GetItemNearestPoint"

        ''' <summary>
        ''' When the last selected item was a row, this element's row is returned whatever the
        ''' point. When it was a cell, the direct cell children of the RowCellAreaUIElement
        ''' descendant are scanned: a cell whose rectangle contains the point is returned at once,
        ''' otherwise the cell with the smallest horizontal-plus-vertical gap. For example, point
        ''' (5,50) against a cell spanning Left 10, Top 0, Right 30, Bottom 20 scores 5 + 30 = 35.
        ''' Any other item type gives Nothing.
        ''' </summary>
        Friend Overloads Function GetItemNearestPoint(ByVal point As Point, ByVal lastItem As ISelectableItem) As ISelectableItem
            ' If we're already in a row return the same row
            '
            If TypeOf lastItem Is UltraGridRow Then
                Return Me.Row
            End If

            ' If we're in a cell return the nearest cell if there is one
            '
            If TypeOf lastItem Is UltraGridCell Then

                ' Without a cell area child there are no cells to choose from, so no item is
                ' returned.
                Dim cellAreaElement As RowCellAreaUIElement = TryCast(Me.GetDescendant(GetType(RowCellAreaUIElement)), RowCellAreaUIElement)

                If cellAreaElement Is Nothing Then
                    Return Nothing
                End If

                Dim cellElement As CellUIElementBase

                Dim nearestCellElement As CellUIElementBase = Nothing
                Dim nearestDistance As Integer = 0
                Dim thisDistance As Integer = 0

                Dim i As Integer
                For i = 0 To cellAreaElement.ChildElements.Count - 1

                    cellElement = TryCast(cellAreaElement.ChildElements(i), CellUIElementBase)

                    If cellElement IsNot Nothing Then
                        Dim cellRect As Rectangle = cellElement.Rect

                        ' If our rect contains the point return it
                        '
                        If cellRect.Contains(point) Then
                            Return cellElement.Cell
                        End If

                        ' Otherwise, calculate the distance from this cell to the point
                        ' and keep track of the nearest cell
                        '
                        thisDistance = 0

                        ' Add the horizontal difference if applicable
                        '
                        If point.X < cellRect.Left Then
                            thisDistance += cellRect.Left - point.X
                        ElseIf point.X > cellRect.Right Then
                            thisDistance += point.X - cellRect.Right
                        End If


                        ' Add the vertical difference if applicable
                        '
                        If point.Y < cellRect.Top Then
                            thisDistance += cellRect.Top - point.Y
                        ElseIf point.Y > cellRect.Bottom Then
                            thisDistance += point.Y - cellRect.Bottom
                        End If

                        ' If this is the first cell or this cell is closer than
                        ' the last cell keep track of it
                        '
                        If nearestCellElement Is Nothing OrElse thisDistance < nearestDistance Then
                            nearestCellElement = cellElement
                            nearestDistance = thisDistance
                        End If
                    End If
                Next i

                ' Return the cell
                '
                If nearestCellElement IsNot Nothing Then
                    Return nearestCellElement.Cell
                End If
            End If

            Return Nothing
        End Function

#End Region 'GetItemNearestPoint

#Region "OverlapTopBorder"

        ''' <summary>
        ''' This also resets topBorderOverlappedWithHeaders, so
        ''' InitializeTopBorderOverlappedWithHeaders has to be called after it for that flag to end
        ''' up True.
        ''' </summary>
        Friend Sub InitializeOverlapTopBorder(ByVal overlap As Boolean)
            Me.overlapTopBorderValue = overlap
            Me.topBorderOverlappedWithHeaders = False
        End Sub

        Friend ReadOnly Property OverlapTopBorder As Boolean
            Get
                Return Me.overlapTopBorderValue
            End Get
        End Property

        Friend Sub InitializeTopBorderOverlappedWithHeaders(ByVal topBorderOverlappedWithHeaders As Boolean)
            Me.topBorderOverlappedWithHeaders = topBorderOverlappedWithHeaders
        End Sub

        Friend Property InFirstCardAreaCol As Boolean
            Get
                Return inFirstCardAreaColValue
            End Get
            Set(value As Boolean)
                inFirstCardAreaColValue = value
            End Set
        End Property
        Private inFirstCardAreaColValue As Boolean = False

        ''' <summary>
        ''' Copied onto the card label area and the card cell area children during card layout.
        ''' </summary>
        Friend Property InFirstCardAreaRow As Boolean
            Get
                Return inFirstCardAreaRowValue
            End Get
            Set(value As Boolean)
                inFirstCardAreaRowValue = value
            End Set
        End Property
        Private inFirstCardAreaRowValue As Boolean = False

        ''' <summary>
        ''' Copied onto the card cell area child during card layout.
        ''' </summary>
        Friend Property InLastCardAreaCol As Boolean
            Get
                Return inLastCardAreaColValue
            End Get
            Set(value As Boolean)
                inLastCardAreaColValue = value
            End Set
        End Property
        Private inLastCardAreaColValue As Boolean = False

#End Region ' OverlapTopBorder

#Region "MergeRowSelectorTop"

        ''' <summary>
        ''' Decides whether the row selector grows one pixel upward to share its top border with the
        ''' element above. For a row under a group-by row, merging is turned off only when the row
        ''' is the first child (Index 0) and its group-by parent appears before it in the visible
        ''' rows. Otherwise the visible rows are scanned for this row while tracking the row before
        ''' it. If the row is not found, merge stays True.
        ''' </summary>
        Private ReadOnly Property MergeRowSelectorTop() As Boolean
            Get
                ' Don't merge the top row selector border if this row is the first
                ' row of a group-by row that is visible above it.
                '
                Dim gridRow As UltraGridRow = Me.Row

                Dim merge As Boolean = True

                ' TypeOf on a Nothing parent gives False, so rows without a parent row take the
                ' Else branch.
                If TypeOf gridRow.ParentRow Is Infragistics.Win.UltraWinGrid.UltraGridGroupByRow Then
                    If gridRow.ParentRow IsNot Nothing Then
                        Dim scrollRegion As RowScrollRegion = CType(Me.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)

                        If gridRow.Index = 0 AndAlso scrollRegion IsNot Nothing Then
                            Dim rows As VisibleRowsCollection = scrollRegion.VisibleRows
                            Dim i As Integer
                            For i = 0 To rows.Count - 1
                                If rows(i).Row Is gridRow.ParentRow Then
                                    merge = False
                                    Exit For
                                ElseIf gridRow Is rows(i).Row Then
                                    Exit For
                                End If
                            Next i
                        End If
                    End If
                Else
                    Dim scrollRegion As RowScrollRegion = CType(Me.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)

                    If scrollRegion IsNot Nothing Then
                        Dim rows As VisibleRowsCollection = scrollRegion.VisibleRows
                        Dim lastItem As VisibleRow = Nothing
                        Dim i As Integer
                        For i = 0 To rows.Count - 1
                            If rows(i).Row Is gridRow Then

                                ' If the immediately preceding row has a RowSpacingAfter then we do
                                ' not want to merge with the bottom border of that row. Also if this
                                ' row has a RowSpacingBefore then don't merge with the preceding
                                ' row.
                                '
                                If gridRow.RowSpacingBeforeResolved > 0 OrElse _
                                    (lastItem IsNot Nothing AndAlso lastItem.Row.RowSpacingAfterResolved > 0) Then
                                    merge = False
                                    Exit For
                                End If

                                ' Merging is kept when there is no preceding row, the preceding
                                ' row is in the same band, the tier is 0 or less, the row shows a
                                ' header, or the view style has no multi-row tiers. Only a
                                ' preceding row from another band, on a later tier of a
                                ' multi-row-tier view without a header, turns it off.
                                If lastItem Is Nothing OrElse lastItem.Band Is gridRow.Band OrElse _
                                    rows(i).Tier <= 0 OrElse rows(i).HasHeader OrElse Not gridRow.Layout.ViewStyleImpl.HasMultiRowTiers Then
                                    Exit For
                                End If

                                merge = False
                                Exit For
                            Else
                                lastItem = rows(i)
                            End If
                        Next i
                    End If
                End If

                Return merge
            End Get
        End Property

#End Region 'MergeRowSelectorTop

        ''' <summary>
        ''' Returns the row stored by InitializeRow; it is Nothing until InitializeRow has been
        ''' called.
        ''' </summary>
        Friend ReadOnly Property Row() As UltraGridRow
            Get
                Return Me.contextRow
            End Get
        End Property

        ''' <summary>
        ''' Stores the row's resolved border style in rowBorderStyle, which BorderStyle, card layout
        ''' and border merging read; it is called at the start of every PositionChildElements so the
        ''' value follows current settings.
        ''' </summary>
        Friend Overloads Sub InitCachedInfo(ByVal gridRow As UltraGridRow)
            Dim band As UltraGridBand = gridRow.BandInternal
            Me.rowBorderStyle = gridRow.BorderStyleResolved
        End Sub

#Region "Offset"

        Public Overrides Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal [recursive] As Boolean)
            ' An empty rectangle is left untouched, because offsetting Rectangle.Empty would give
            ' a non-zero location, IsEmpty would turn False, and ClipSelf would start clipping by
            ' accident.
            If Not Me.clipSelfRect.IsEmpty Then
                Me.clipSelfRect.Offset(deltaX, deltaY)
            End If

            MyBase.Offset(deltaX, deltaY, [recursive])
        End Sub

#End Region 'Offset

#Region "OnDispose"

        ''' <summary>
        ''' OnDispose always calls the unhook routine; the hookedIntoNotifications flag makes it a
        ''' no-op when nothing was hooked.
        ''' </summary>
        Protected Overrides Sub OnDispose()

            ' Unhook from the row's notifications whether or not we hooked into them.
            '
            Me.UnhookRromRowNotifications()

            MyBase.OnDispose()
        End Sub

#End Region 'OnDispose

#Region "GetContext"

        ''' <summary>
        ''' Requests for the RowsCollection or the band are answered from the row itself, so
        ''' descendants get the row's parent collection and band directly. When there is no row or
        ''' no band, or for any other type, the request goes to the base implementation.
        ''' </summary>
        Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
            ' If the rows collection or the band of the row is being requested then supply 
            ' them from the row
            ' 
            If GetType(RowsCollection) Is type AndAlso Me.Row IsNot Nothing Then
                Return Me.Row.ParentCollection

            ElseIf GetType(UltraGridBand) Is type AndAlso Me.Row IsNot Nothing AndAlso Me.Row.Band IsNot Nothing Then
                Return Me.Row.Band

            Else
                Return MyBase.GetContext(type, checkParentElementContexts)
            End If
        End Function

#End Region 'GetContext

#Region "RowLayoutDesignerElement"

        ''' <summary>
        ''' True only inside a data area that reports RowLayoutDesignerElement; in that case
        ''' PositionChildElements leaves out the pre-row area.
        ''' </summary>
        Private ReadOnly Property RowLayoutDesignerElement() As Boolean
            Get
                Dim dataArea As DataAreaUIElement = CType(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
                Return (dataArea IsNot Nothing AndAlso dataArea.RowLayoutDesignerElement)
            End Get
        End Property

#End Region 'RowLayoutDesignerElement

#Region "ContinueDescendantSearch"

        ''' <summary>
        ''' Limits descendant searches to this row's subtree. The first row or cell context found
        ''' settles the result: True only for this row or a cell of this row, and later contexts are
        ''' not examined. Header contexts stop the search unless the band uses row layout with
        ''' column headers in the same layout area. Merged-cell contexts always stop it. Nothing, or
        ''' no deciding context, lets the search continue.
        ''' </summary>
        Protected Overrides Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts As Object()) As Boolean
            If contexts IsNot Nothing Then
                Dim gridRow As UltraGridRow = Me.Row

                Dim i As Integer
                For i = 0 To contexts.Length - 1

                    Dim context As Object = contexts(i)

                    If context IsNot Nothing Then
                        If TypeOf context Is UltraGridRow Then
                            Return (context Is gridRow)

                        ElseIf TypeOf context Is UltraGridCell Then
                            Return DirectCast(context, UltraGridCell).Row Is gridRow
                        End If

                        If TypeOf context Is HeaderBase AndAlso gridRow IsNot Nothing Then
                            ' Only if we care about this context
                            ' 
                            If Not gridRow.Band.UseRowLayoutResolved OrElse gridRow.Band.AreColumnHeadersInSeparateLayoutArea Then
                                Return False
                            End If
                        End If

                        If TypeOf context Is MergedCell Then
                            Return False
                        End If
                    End If
                Next i
            End If

            Return True
        End Function

#End Region 'ContinueDescendantSearch

#Region "PositionChildElements"

        ''' <summary>
        ''' Carves the row rectangle left to right. Example: X 0, width 200, pre-row extent 10,
        ''' selector extent 20 gives a pre-row area at X 0, width 10, and a selector at X 10, width
        ''' 20. The cell area then starts at X 30 with width 170, or X 29 and width 171 when borders
        ''' merge. Each child is created only if its rectangle intersects the parent's, and card
        ''' rows use the separate card layout instead.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim gridRow As UltraGridRow = Me.Row, band As UltraGridBand = gridRow.BandInternal

            ' Refreshes rowBorderStyle before anything reads it, including the card path that
            ' returns just below.
            Me.InitCachedInfo(gridRow)

            If gridRow.IsCard Then
                Me.PositionChildElementsForCardArea()
                Return
            End If


            Dim preRowAreaExtent As Integer = band.PreRowAreaExtent
            Dim rowSelectorExtent As Integer = gridRow.RowSelectorExtentResolved
            Dim areaRect As Rectangle = Me.Rect
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' The old collection is detached, so children added below go into a new one while
            ' oldElements keeps the previous children for the factories to reuse.
            Me.childElementsCollection = Nothing

            Dim preRowArea As Rectangle = New Rectangle()

            ' The width is taken from the row even when the pre-row element is not created because
            ' it lies outside the parent; the selector and cell area still start after the
            ' reserved space.
            If Not Me.RowLayoutDesignerElement AndAlso preRowAreaExtent > 0 Then
                preRowArea = areaRect
                preRowArea.Width = preRowAreaExtent

                areaRect.Width -= preRowAreaExtent
                areaRect.Offset(preRowAreaExtent, 0)

                If preRowArea.IntersectsWith(Me.Parent.Rect) Then
                    Dim preRowAreaElement As PreRowAreaUIElement = Me.CreatePreRowAreaUIElement(oldElements)
                    preRowAreaElement.Rect = preRowArea
                    Me.ChildElements.Add(preRowAreaElement)
                End If
            End If

            If rowSelectorExtent > 0 Then
                Dim rowSelectorRect As Rectangle = areaRect

                rowSelectorRect.Width = rowSelectorExtent

                areaRect.Width -= rowSelectorExtent
                areaRect.Offset(rowSelectorExtent, 0)

                ' Adjust the left edge of the cell area based on the RowSelector's left border.
                ' If the borders are being merged then offset the left edge of the cell area
                ' by -1.
                ' 
                If band.Layout.CanMergeAdjacentBorders(Me.rowBorderStyle) Then
                    areaRect.X -= 1
                    areaRect.Width += 1
                End If

                ' Keeps the row selector from drawing over the top border line that overlapping
                ' this row supplies.
                If Me.overlapTopBorderValue Then
                    rowSelectorRect.Y += 1
                    rowSelectorRect.Height -= 1
                End If

                If rowSelectorRect.IntersectsWith(Me.Parent.Rect) Then
                    Dim rowSelectorElement As RowSelectorUIElementBase = Me.CreateRowSelectorUIElement(oldElements)

                    ' Selector border merging depends on the band's row selector border style,
                    ' which is resolved apart from the row border style checked above.
                    If band.Layout.CanMergeAdjacentBorders(band.BorderStyleRowSelectorResolved) Then
                        ' Offset the left edge only for the first band of the row.
                        If band.GetOrigin(BandOrigin.RowSelector) = 0 AndAlso _
                            band.Layout.IsDisplayLayout Then
                            rowSelectorRect.X -= 1
                            rowSelectorRect.Width += 1
                        End If

                        ' Merge the top border of the row selector with the one above it.
                        If Me.MergeRowSelectorTop() Then
                            rowSelectorRect.Y -= 1
                            rowSelectorRect.Height += 1
                        End If
                    End If

                    rowSelectorElement.Rect = rowSelectorRect

                    Me.ChildElements.Add(rowSelectorElement)
                End If
            End If

            ' Only add the cell area element if it intersects with the parent.
            ' 
            If areaRect.IntersectsWith(Me.Parent.Rect) Then
                Dim rowCellAreaElement As RowCellAreaUIElementBase = Me.CreateRowCellAreaUIElement(oldElements)

                rowCellAreaElement.Rect = areaRect
                Me.ChildElements.Add(rowCellAreaElement)
            End If

            ' If there are any remaining elements in the old collection then
            ' dispose them so they don't take up resources.
            If oldElements IsNot Nothing Then
                ' Disposes whatever old children the factories did not take for reuse.
                oldElements.DisposeElements()
            End If
        End Sub

#End Region 'PositionChildElements

#Region "PositionChildElementsForCardArea"

        ''' <summary>
        ''' Lays out a card inside its borders: an optional caption strip at the top, an optional
        ''' label column on the left below it, and the cell area in the remaining space. Example:
        ''' inside borders X 1, Y 1, width 150, height 100, caption 18, label width 50 gives a
        ''' caption at (1,1,150,18), labels at (1,19,50,82) and cells at (51,19,100,82). With no row
        ''' border, cell spacing insets the caption on both sides and the labels on the left.
        ''' </summary>
        Private Sub PositionChildElementsForCardArea()
            Dim gridRow As UltraGridRow = Me.Row

            Dim captionRect As Rectangle
            Dim oldElements As UIElementsCollection = Me.ChildElements, elementRect As Rectangle
            Me.childElementsCollection = Nothing

            Dim captionHeight As Integer = 0

            ' calculate the caption rect
            '
            If gridRow.Band.CardSettings.ShowCaption Then
                ' A caption element left from the previous layout is reused, otherwise a new one
                ' is created with this row element as parent.
                Dim captionElem As CardCaptionUIElement =
                    DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(CardCaptionUIElement), True), CardCaptionUIElement)
                If captionElem Is Nothing Then
                    captionElem = New CardCaptionUIElement(Me)
                End If

                captionRect = Me.RectInsideBorders

                captionRect.Height = gridRow.Band.CardCaptionHeight

                If Me.rowBorderStyle = UIElementBorderStyle.None Then
                    captionRect.Inflate(-gridRow.Band.CellSpacingResolved, 0)
                End If

                captionElem.Rect = captionRect

                Me.ChildElements.Add(captionElem)

                captionHeight = captionRect.Height
            End If

            ' A compressed card shows only its caption; no label or cell area is built, so old
            ' ones are disposed below.
            If Not gridRow.IsCardCompressed Then
                ' generate the label area element
                '
                If Not gridRow.Band.UseRowLayoutResolved AndAlso gridRow.Band.CardSettings.StyleResolved <> CardStyle.MergedLabels AndAlso gridRow.Band.CardLabelWidthResolved > 0 Then
                    Dim elem As CardLabelAreaUIElement =
                        DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(CardLabelAreaUIElement), True), CardLabelAreaUIElement)

                    If elem Is Nothing Then
                        elem = New CardLabelAreaUIElement(Me)
                    End If

                    elem.InFirstCardAreaRow = Me.InFirstCardAreaRow

                    elementRect = Me.RectInsideBorders

                    elementRect.Y += captionHeight

                    elementRect.Height -= captionHeight

                    elementRect.Width = gridRow.Band.CardLabelWidthResolved

                    If Me.rowBorderStyle = UIElementBorderStyle.None Then
                        elementRect.X += gridRow.Band.CellSpacingResolved
                        elementRect.Width -= gridRow.Band.CellSpacingResolved
                    End If

                    elem.Rect = elementRect

                    Me.ChildElements.Add(elem)
                End If

                Dim rowCellArea As RowCellAreaUIElementBase = Me.CreateRowCellAreaUIElement(oldElements)
                rowCellArea.InFirstCardAreaRow = Me.InFirstCardAreaRow
                rowCellArea.InLastCardAreaCol = Me.InLastCardAreaCol

                elementRect = Me.RectInsideBorders

                elementRect.Y += captionHeight

                elementRect.Height -= captionHeight


                ' The label width is skipped under the same style conditions, even when no label
                ' element was created; a zero width simply moves nothing.
                If Not gridRow.Band.UseRowLayoutResolved AndAlso gridRow.Band.CardSettings.StyleResolved <> CardStyle.MergedLabels Then
                    elementRect.X += gridRow.Band.CardLabelWidthResolved
                    elementRect.Width = elementRect.Width - gridRow.Band.CardLabelWidthResolved
                End If

                rowCellArea.Rect = elementRect

                Me.ChildElements.Add(rowCellArea)
            End If

            If oldElements IsNot Nothing Then
                oldElements.DisposeElements()
            End If
        End Sub

#End Region 'PositionChildElementsForCardArea

#Region "DrawBackColor"

        ' The row element itself draws no background.

        Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        End Sub

        ''' <summary>
        ''' Like DrawBackColor, this draws nothing, so no background image is painted for the row
        ''' element either.
        ''' </summary>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        End Sub

#End Region 'DrawBackColor

#Region "BorderStyle"

        ''' <summary>
        ''' Rows that are not cards draw no border; cards use the style stored by InitCachedInfo
        ''' during the last layout.
        ''' </summary>
        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                ' Only cards draw a border around the row.
                ' 
                If Not Me.Row.IsCard Then
                    Return UIElementBorderStyle.None
                End If

                Return Me.rowBorderStyle
            End Get
        End Property

#End Region 'BorderStyle

#Region "BorderSides"

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                If Me.Row.IsCard Then
                    Return System.Windows.Forms.Border3DSide.All
                End If

                ' Zero means no border sides for rows that are not cards.
                Return CType(0, System.Windows.Forms.Border3DSide)
            End Get
        End Property

#End Region 'BorderSides


#Region "ClipChildren"

        ''' <summary>
        ''' Only a card clips its children to its own bounds.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                If Not Me.Row.IsCard Then
                    Return False
                End If

                Return True
            End Get
        End Property

#End Region 'ClipChildren

#Region "ClipSelf"

        ''' <summary>
        ''' True only after InternalSetClipSelfRegion has supplied a non-empty rectangle;
        ''' InitializeRow clears it.
        ''' </summary>
        Protected Overrides ReadOnly Property ClipSelf() As Boolean
            Get
                Return Not Me.clipSelfRect.IsEmpty
            End Get
        End Property


        ' Provides the clipping region when a clip rect has been set.
        Public Overrides ReadOnly Property Region() As System.Drawing.Region
            Get
                If Me.clipSelfRect.IsEmpty Then
                    Return MyBase.Region
                End If

                ' A new Region is built from the clip rectangle on each call.
                Return New System.Drawing.Region(Me.clipSelfRect)
            End Get
        End Property

        ' Returns the intersection of the invalid rect and clipSelfRect if it is
        ' set to a non-empty rectangle.
        Protected Overrides Function IntersectInvalidRect(ByVal invalidRect As Rectangle) As Rectangle
            If Not Me.clipSelfRect.IsEmpty Then
                ' The result is empty when the invalid rectangle lies wholly outside the clip
                ' rectangle.
                Return Rectangle.Intersect(invalidRect, Me.clipSelfRect)
            End If

            Return MyBase.IntersectInvalidRect(invalidRect)
        End Function

        Friend Sub InternalSetClipSelfRegion(ByVal clipSelfRect As Rectangle)
            Me.clipSelfRect = clipSelfRect
        End Sub

#End Region 'ClipSelf

#Region "ApplyAdjustment"

        ''' <summary>
        ''' Only the horizontal drag is used: the new card width is the current width plus delta.X,
        ''' so a 200-pixel card dragged 30 to the right becomes 230 wide. The whole control is then
        ''' marked dirty so every card is laid out again at the new band-wide width.
        ''' </summary>
        Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
            Dim gridRow As UltraGridRow = Me.Row

            ' all we do is adjust the card width.
            '
            gridRow.Band.CardSettings.Width = Me.Rect.Width + delta.X

            Me.ControlElement.DirtyChildElements()

        End Sub

#End Region 'ApplyAdjustment

#Region "GetAdjustmentRange"

        ''' <summary>
        ''' Ranges are given only when the point allows left-right adjustment. Shrinking stops at 20
        ''' pixels wide: a 200-pixel card gets maxDeltaLeft -180. Growing stops at the right edge of
        ''' the enclosing row/column region intersection, or the parent's right edge when there is
        ''' none. The bar is a zero-width line as tall as the parent, placed at the card's right
        ''' edge one pixel below the parent's top.
        ''' </summary>
        Public Overrides Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams)
            range = New UIElementAdjustmentRangeParams()

            If Me.SupportsLeftRightAdjustmentsFromPoint(point) Then
                range.maxDeltaLeft = -(Me.Rect.Width) + 20

                Dim rowColRegionIntersectionElement As RowColRegionIntersectionUIElement =
                    TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

                If rowColRegionIntersectionElement IsNot Nothing Then
                    range.maxDeltaRight = rowColRegionIntersectionElement.Rect.Right - Me.Rect.Right
                Else
                    range.maxDeltaRight = Me.Parent.Rect.Right - Me.Rect.Right
                End If

                range.leftRightAdjustmentBar.Height = Me.Parent.Rect.Height
                range.leftRightAdjustmentBar.Width = 0
                range.leftRightAdjustmentBar.Offset(Me.Rect.Right, Me.Parent.Rect.Top + 1)
            End If
        End Sub

#End Region 'GetAdjustmentRange

#Region "OnElementAdjustmentStart"

        Protected Overrides Sub OnElementAdjustmentStart(ByVal isUpDownAdjustment As Boolean, ByVal initialUpDownAdjustmentPointInBottomBorder As Boolean, ByVal isLeftRightAdjustment As Boolean, ByVal initialLeftRightAdjustmentPointInRightBorder As Boolean)

            ' cause edit cell to commit
            '
            If Me.Row.Band.Layout.ActiveCell IsNot Nothing Then
                Me.Row.Band.Layout.ActiveCell.ExitEditMode()
            End If
        End Sub 'OnElementAdjustmentStart

#End Region 'OnElementAdjustmentStart

#Region "SupportsLeftRightAdjustmentsFromRightBorder"

        ''' <summary>
        ''' Card width can be dragged only in card view with AllowSizing on and AutoFit off, and
        ''' never when the band uses row layout.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportsLeftRightAdjustmentsFromRightBorder() As Boolean
            Get
                ' Disable resizing card width when RowLayout style is on.
                If Me.Row IsNot Nothing AndAlso Me.Row.Band.UseRowLayoutResolved Then
                    Return False
                End If

                If Me.Row.Band.CardView AndAlso Me.Row.Band.CardSettings.AllowSizing AndAlso Not Me.Row.Band.CardSettings.AutoFit Then
                    Return True
                End If

                Return False
            End Get
        End Property

#End Region 'SupportsLeftRightAdjustmentsFromRightBorder

#Region "IsAccessibleElement"
        ''' <summary>
        ''' Only the element in the intersection of the layout's active row scroll region and active
        ''' column scroll region counts as accessible; the same row shown in other regions is not
        ''' reported again.
        ''' </summary>
        Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
            Get
                Dim rowColRegionIntersectionElement As RowColRegionIntersectionUIElement = _
                    TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

                If rowColRegionIntersectionElement IsNot Nothing AndAlso _
                            rowColRegionIntersectionElement.RowScrollRegion Is Me.Row.Layout.ActiveRowScrollRegion AndAlso _
                            rowColRegionIntersectionElement.ColScrollRegion Is Me.Row.Layout.ActiveColScrollRegion Then

                    Return True
                End If

                Return False
            End Get
        End Property

#End Region 'IsAccessibleElement

#Region "AccessibilityInstance"
        Public Overrides ReadOnly Property AccessibilityInstance() As System.Windows.Forms.AccessibleObject
            Get
                Return Me.Row.AccessibilityObject
            End Get
        End Property
#End Region 'AccessibilityInstance

#Region "OnDoubleClick"
        ''' <summary>
        ''' DoubleClickRow is raised only when the grid is an UltraGrid and the cursor is over the
        ''' row outside the pre-row area, with the area found under the cursor; the base
        ''' double-click handling runs in every case.
        ''' </summary>
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)

            ' First check to see if the double-clicked element has a Row context
            If Me.Row IsNot Nothing AndAlso _
                Me.Row.Band IsNot Nothing AndAlso _
                Me.Row.Band.Layout IsNot Nothing Then
                ' Get the Grid
                Dim grid As UltraGrid = TryCast(Me.Row.Band.Layout.Grid, UltraGrid)
                ' Get the row area at the cursor's position
                Dim clickArea As RowArea
                If grid IsNot Nothing AndAlso _
                    Me.GetRowAreaUnderCursor(clickArea, grid) Then
                    ' Create the event args
                    Dim e As New DoubleClickRowEventArgs(Me.Row, clickArea)
                    ' Fire the event
                    grid.FireEvent(GridEventIds.DoubleClickRow, e)
                End If
            End If

            ' Call the base class method
            MyBase.OnDoubleClick(adjustableArea)
        End Sub
#End Region ' OnDoubleClick

#Region "Variables"

        Private hookedIntoNotifications As Boolean = False

        Friend contextRow As UltraGridRow = Nothing
        Friend hasMergedCells As Boolean = False

        Friend topBorderOverlappedWithHeaders As Boolean = False
        Friend rowBorderStyle As UIElementBorderStyle = UIElementBorderStyle.Default

        Private clipSelfRect As Rectangle = Rectangle.Empty

#End Region

    End Class 'RowUIElementBase

#End Region ' RowUIElementBase Class

#Region "FilterRowUIElement Class"

    ' FilterRowUIElement
    ' 
    '
    Public Class FilterRowUIElement
        Inherits RowUIElementBase

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' DirectCast throws if the row is not an UltraGridFilterRow, so this element is meant for
        ''' filter rows only.
        ''' </summary>
        Public ReadOnly Property FilterRow() As UltraGridFilterRow
            Get
                Return DirectCast(Me.Row, UltraGridFilterRow)
            End Get
        End Property

        Protected Overrides Function CreateRowCellAreaUIElement(oldElems As UIElementsCollection) As RowCellAreaUIElementBase
            ' An element of the same type from the previous children is reused; otherwise a new
            ' one is created with this row element as its parent.
            Dim cellAreaElement As FilterRowCellAreaUIElement =
                DirectCast(UIElement.ExtractExistingElement(oldElems, GetType(FilterRowCellAreaUIElement), True), FilterRowCellAreaUIElement)

            If cellAreaElement Is Nothing Then
                Return New FilterRowCellAreaUIElement(Me)
            End If

            Return cellAreaElement
        End Function

        Protected Overrides Function CreateRowSelectorUIElement(oldElems As UIElementsCollection) As RowSelectorUIElementBase
            ' Same reuse-or-create pattern, here for the filter row selector.
            Dim rowSelectorElement As FilterRowSelectorUIElement =
                DirectCast(UIElement.ExtractExistingElement(oldElems, GetType(FilterRowSelectorUIElement), True), FilterRowSelectorUIElement)

            If rowSelectorElement Is Nothing Then
                Return New FilterRowSelectorUIElement(Me)
            End If

            Return rowSelectorElement
        End Function

        Protected Overrides Function CreatePreRowAreaUIElement(oldElems As UIElementsCollection) As PreRowAreaUIElement
            ' The filter row uses the plain PreRowAreaUIElement type, found and reused the same
            ' way.
            Dim preRowAreaElement As PreRowAreaUIElement =
                DirectCast(UIElement.ExtractExistingElement(oldElems, GetType(PreRowAreaUIElement), True), PreRowAreaUIElement)

            If preRowAreaElement Is Nothing Then
                Return New PreRowAreaUIElement(Me)
            End If

            Return preRowAreaElement
        End Function

    End Class

#End Region 'FilterRowUIElement Class

#Region "RowSelectorUIElementBase Class"

    '
    ' RowSelectorUIElementBase
    ' 
    ' This is the base class for the "rowselector" UI elements.
    ' 
    Public Class RowSelectorUIElementBase
        Inherits HeaderUIElementBase

#Region "Private Members"
        ' The area of the row selector left over for the row indicator icon.
        ' 
        Protected rowIndicatorIconRect As Rectangle = Rectangle.Empty
#End Region

#Region "Constructor"

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent, False, True)
        End Sub

#End Region 'Constructor

#Region "PositionChildElements"

        ''' <summary>
        ''' Lays out the selector's children, reusing the old error icon, fixed-row indicator and
        ''' number text elements. The indicator takes 13 pixels on the right and is 11 wide, leaving
        ''' a one-pixel gap on each side. With X 0 and width 40, the area shrinks to 27 and the
        ''' indicator sits at X 28 through 39. The error icon and row number then take space from
        ''' what remains, and the rest becomes rowIndicatorIconRect.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim areaRect As Rectangle = Me.RectInsideBorders

            Dim gridRow As UltraGridRow = Me.Row, band As UltraGridBand = gridRow.BandInternal

            ' create a child element for the fixed row indicator if needed
            '
            Dim oldRowIndicatorElement As DataErrorIconUIElement = Nothing
            Dim oldFixedRowIndicatorElement As FixedRowIndicatorUIElement = Nothing
            Dim oldRowSelectorNumberElement As TextUIElement = Nothing

            ' The three reusable children are taken out before the collection is cleared, so they
            ' can be positioned and added back below.
            If Me.childElementsCollection IsNot Nothing Then
                ' preserve the error icon element so we can reuse it
                oldRowIndicatorElement =
                    DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(DataErrorIconUIElement), True), DataErrorIconUIElement)

                ' preserve the fixed row indicator element so we can reuse it
                oldFixedRowIndicatorElement =
                    DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(FixedRowIndicatorUIElement), True), FixedRowIndicatorUIElement)

                ' preserve the row selector number element (text element).
                '
                oldRowSelectorNumberElement =
                    DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(TextUIElement), True), TextUIElement)

                ' We have preserved the elements we reuse so clear the child elements collection
                '
                Me.childElementsCollection.Clear()
            End If

            If FixedRowIndicator.Button = gridRow.FixedRowIndicatorResolved Then
                Dim rowFixedRowIndicatorRect As Rectangle = areaRect

                areaRect.Width -= 13
                rowFixedRowIndicatorRect.X = areaRect.Right + 1
                rowFixedRowIndicatorRect.Width = 11

                If oldFixedRowIndicatorElement Is Nothing Then
                    oldFixedRowIndicatorElement = New FixedRowIndicatorUIElement(Me)
                End If

                oldFixedRowIndicatorElement.Rect = rowFixedRowIndicatorRect

                Me.ChildElements.Add(oldFixedRowIndicatorElement)
            End If

            ' create a child element for the data error icon if needed
            '
            Dim hasDataError As Boolean = gridRow.HasDataError()
            Dim dataErrorAppData As AppearanceData
            Dim dataErrorImage As Image
            Dim dataErrorIconExtent As Integer
            If hasDataError Then
                ' The appearance data filled in here is used below for the icon's horizontal
                ' alignment and to initialize the icon element.
                dataErrorImage = gridRow.GetDataErrorImage(Nothing, dataErrorAppData)

                ' determine extent of element based on image height but limit
                ' it to 1/3 the width of rowheader
                '
                dataErrorIconExtent = 16
                If dataErrorImage IsNot Nothing Then
                    ' The icon is the image width scaled by the available height ratio, capped at
                    ' 1, plus 4 pixels of padding. A 16x16 image in a 27x20 area gives a ratio of
                    ' 1 and an extent of 20; the one-third cap of Max(27 \ 3, 16) = 16 then
                    ' reduces it to 16, and the full-width cap of 27 leaves 16. Without an image
                    ' the extent stays 16.
                    dataErrorIconExtent = 4 + CInt(Fix(dataErrorImage.Width * Math.Min(1.0F, CType(areaRect.Height - 4, Single) / CType(dataErrorImage.Height, Single))))

                    ' don't let icon extent take up more than 1/3 the total header width
                    '
                    dataErrorIconExtent = Math.Min(dataErrorIconExtent, Math.Max(areaRect.Width \ 3, 16))

                    ' but don't let it be bigger than the whole rowheader width
                    '
                    dataErrorIconExtent = Math.Min(dataErrorIconExtent, areaRect.Width)
                End If

                ' position the error icon
                '
                Dim rowDataErrorRect As Rectangle = areaRect

                rowDataErrorRect.Width = dataErrorIconExtent

                ' Right or Default alignment puts the icon on the right side of the remaining
                ' area; any other alignment puts it on the left and moves the area start past it.
                If HAlign.Right = dataErrorAppData.ImageHAlign OrElse HAlign.Default = dataErrorAppData.ImageHAlign Then
                    areaRect.Width -= dataErrorIconExtent
                    rowDataErrorRect.X = areaRect.Right
                Else
                    areaRect.X += dataErrorIconExtent
                    areaRect.Width -= dataErrorIconExtent
                End If

                Me.rowIndicatorIconRect = areaRect

                If oldRowIndicatorElement Is Nothing Then
                    oldRowIndicatorElement = New DataErrorIconUIElement(Me)
                End If

                oldRowIndicatorElement.InitImageAppData(dataErrorAppData)

                oldRowIndicatorElement.Rect = rowDataErrorRect
                Me.ChildElements.Add(oldRowIndicatorElement)
            End If

            ' reserve room for the row selector number if needed
            '
            Dim rowSelectorNumberColExtent As Integer = band.GetRowSelectorNumberWidth()
            ' Space for the number is reserved only for data rows when the band reports a positive
            ' number width.
            If (0 < rowSelectorNumberColExtent) AndAlso (gridRow.IsDataRow) Then
                ' Next, lets see if we are going to display the sequential number as well
                Dim selectorNumber As Integer = gridRow.RowSelectorNumer

                ' The number column takes at least the band's number width, and more when that
                ' leaves only the row icon width. Example: area width 40, number width 10 and an
                ' icon width of 16 give 24. The remaining area, to the right of the number, never
                ' goes below zero width.
                rowSelectorNumberColExtent = System.Math.Max(rowSelectorNumberColExtent, areaRect.Width - UltraGridBand.ROW_SELECTOR_ROW_ICON_WIDTH)
                Dim rowSelectorNumberRect As Rectangle = areaRect
                rowSelectorNumberRect.Width = rowSelectorNumberColExtent

                areaRect.Width = System.Math.Max(0, areaRect.Right - rowSelectorNumberRect.Right)
                areaRect.X = rowSelectorNumberRect.Right


                ' Display the selectorNumber if the row has one
                If 0 <= selectorNumber Then
                    selectorNumber += 1

                    ' reuse the row selector number element (text element).
                    '
                    If oldRowSelectorNumberElement Is Nothing Then
                        oldRowSelectorNumberElement = New TextUIElement(Me, selectorNumber.ToString())
                    Else
                        oldRowSelectorNumberElement.Text = selectorNumber.ToString()
                    End If

                    ' Position selectorNumber element
                    '
                    oldRowSelectorNumberElement.Rect = rowSelectorNumberRect
                    Me.ChildElements.Add(oldRowSelectorNumberElement)

                End If
            End If

            ' Whatever space is left after all reservations, possibly zero width, becomes the row
            ' indicator icon area.
            Me.rowIndicatorIconRect = areaRect

        End Sub

#End Region 'PositionChildElements

#Region "Row"

        ''' <summary>
        ''' The row is asked for from the parent element's context on each access rather than stored
        ''' here.
        ''' </summary>
        Public Overloads ReadOnly Property Row() As UltraGridRow
            Get
                Dim retObj As Object = Me.Parent.GetContext(GetType(UltraGridRow))
                Return DirectCast(retObj, UltraGridRow)
            End Get
        End Property

#End Region 'Row

#Region "InitAppearance"

        ''' <summary>
        ''' Base appearance is set first, then the row applies its row-selector appearance on top.
        ''' </summary>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            MyBase.InitAppearance(appearance, requestedProps)
            Me.Row.ResolveRowSelectorAppearance(appearance, requestedProps)
        End Sub

#End Region 'InitAppearance

#Region "OnClick"

        ''' <summary>
        ''' Clicks are ignored while the grid is an UltraGrid without focus; otherwise the row
        ''' becomes the active row and gets focus. When Layout.Grid is not an UltraGrid, the focus
        ''' test is skipped.
        ''' </summary>
        Protected Overrides Sub OnClick()

            Dim grid As UltraGrid = TryCast(Me.Row.Layout.Grid, UltraGrid)

            If grid IsNot Nothing AndAlso Not grid.HasFocus Then
                Return
            End If

            Me.Row.Band.Layout.Grid.ActiveRow = Me.Row
            Me.Row.SetFocusAndActivate()

        End Sub

#End Region 'OnClick

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get

                ' Resolved from the band's row-selector border setting, not from the row border
                ' style the row element uses.
                Return Me.Row.BandInternal.BorderStyleRowSelectorResolved
            End Get
        End Property

#End Region 'BorderStyle

#Region "BorderSides"

        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                Return System.Windows.Forms.Border3DSide.All
            End Get
        End Property

#End Region 'BorderSides

#Region "Adjustable"

        Public Overrides ReadOnly Property Adjustable() As Boolean
            Get
                ' Height dragging from the selector is allowed only for rows without a fixed
                ' height and when sizing is not limited to row borders.
                Return Not Me.Row.IsFixedHeight AndAlso Not (Me.Row.Band.RowSizingAreaResolved = RowSizingArea.RowBordersOnly)
            End Get
        End Property

#End Region 'Adjustable

#Region "GetAdjustableCursor"

        ''' <summary>
        ''' Inside the up-down adjustment zone, the layout's row autosize cursor is used when
        ''' autosizing applies and the cursor is set, otherwise SizeNS; outside the zone Nothing is
        ''' returned.
        ''' </summary>
        Public Overrides Function GetAdjustableCursor(ByVal point As Point) As System.Windows.Forms.Cursor
            If Me.SupportsUpDownAdjustmentsFromPoint(point) Then

                If Me.SupportsAutoSizing Then
                    Dim autoSizeCursor As System.Windows.Forms.Cursor = Me.Row.Band.Layout.RowAutoSizeCursor
                    If autoSizeCursor IsNot Nothing Then
                        Return autoSizeCursor
                    End If
                End If

                Return System.Windows.Forms.Cursors.SizeNS
            End If

            Return Nothing
        End Function

#End Region 'GetAdjustableCursor

#Region "GetAdjustmentRange"

        Public Overrides Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams)
            ' The base range is computed first and only tightened here; the early Return below
            ' keeps it as it is.
            MyBase.GetAdjustmentRange(point, range)

            ' reasonable checks
            '
            If Me.SupportsUpDownAdjustmentsFromPoint(point) Then
                Dim gridRow As UltraGridRow = Me.Row
                Dim band As UltraGridBand = Me.Row.Band

                If gridRow IsNot Nothing AndAlso band IsNot Nothing Then
                    ' if the band's row sizing is fixed then bail out.
                    '
                    If band.IsRowSizingFixed Then
                        Return
                    End If

                    ' get the RowColRegion and data area ui element containing the selector
                    '
                    Dim dataAreaElement As DataAreaUIElement =
                        DirectCast(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)

                    Dim rowColRegionIntersectionElement As RowColRegionIntersectionUIElement =
                        DirectCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

                    Dim dataAreaRect As Rectangle = dataAreaElement.Rect
                    Dim rowColRegionIntersectionRect As Rectangle = rowColRegionIntersectionElement.Rect

                    Dim minRowHeight As Integer = gridRow.MinRowHeight

                    ' set the max delta up to either the difference in the
                    ' selector height and MinRowHeight or to the difference
                    ' between the bottom of the region and the top of the selector
                    '
                    If Me.Rect.Height > minRowHeight Then
                        ' Upward drag is limited to the smaller of the room to shrink toward
                        ' MinRowHeight and the distance from the region bottom to the selector
                        ' top. With height 30, minimum 18, region bottom 500 and selector top 100,
                        ' that is Min(400, 12) = 12, so maxDeltaUp is -12. A selector already at
                        ' or below the minimum cannot shrink.
                        range.maxDeltaUp = -(Math.Min(rowColRegionIntersectionRect.Bottom - Me.Rect.Top, Me.Rect.Height - minRowHeight))
                    Else
                        range.maxDeltaUp = 0
                    End If

                    ' set the max delta down to the difference between the
                    ' the bottom of the selector and the bottom of the region.
                    '
                    range.maxDeltaDown = Math.Max(0, rowColRegionIntersectionRect.Bottom - Me.Rect.Bottom - 1)

                    ' set the adjustment bar area to the width of the data area
                    ' and offset it to the same left edge
                    '
                    range.upDownAdjustmentBar.X = dataAreaRect.Left
                    range.upDownAdjustmentBar.Width = dataAreaRect.Width

                End If
            End If


        End Sub

#End Region 'GetAdjustmentRange

#Region "ApplyAdjustment"

        ''' <summary>
        ''' The new height is BaseHeight plus delta.Y, so a 20-pixel row dragged 5 pixels down gets
        ''' 25. After the band resizes the row, it is scrolled into view in the row scroll region
        ''' from the parent's context, when there is one. Horizontal drag is ignored.
        ''' </summary>
        Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
            Dim gridRow As UltraGridRow = Me.Row

            If delta.Y <> 0 Then
                Dim height As Integer = gridRow.BaseHeight + delta.Y

                ' Cancel the resizing if the active cell was in edit mode and exited it.
                '
                If Me.Row.Layout.ActiveCell IsNot Nothing AndAlso Me.Row.Layout.ActiveCell.IsInEditMode AndAlso _
                           Me.Row.Layout.ActiveCell.ExitEditMode() Then
                    Return
                End If

                gridRow.Band.ResizeRow(gridRow, height, True)

                Dim rowScrollRegionElement As RowScrollRegion = CType(Me.Parent.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)

                If rowScrollRegionElement IsNot Nothing Then
                    rowScrollRegionElement.ScrollRowIntoView(gridRow)
                End If
            End If
        End Sub

#End Region 'ApplyAdjustment

#Region "SupportsAutoSizing"

        ''' <summary>
        ''' Autosizing applies only to adjustable selectors whose band row sizing resolves to Free
        ''' or AutoFree.
        ''' </summary>
        Private ReadOnly Property SupportsAutoSizing() As Boolean
            Get

                If Me.Row Is Nothing OrElse Not Me.Adjustable Then
                    Return False
                End If

                Dim gridRow As UltraGridRow = Me.Row

                Return RowSizing.Free = gridRow.Band.RowSizingResolved OrElse RowSizing.AutoFree = gridRow.Band.RowSizingResolved
            End Get
        End Property

#End Region 'SupportsAutoSizing

#Region "OnDoubleClick"

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)

            ' A double-click on the sizing edge autosizes the row instead of running the base
            ' double-click handling.
            If adjustableArea AndAlso Me.SupportsAutoSizing Then
                Me.Row.PerformAutoSize()
            Else
                MyBase.OnDoubleClick(adjustableArea)
            End If

        End Sub

#End Region 'OnDoubleClick

#Region "Theme Support"

        Protected Overrides ReadOnly Property ActiveThemeMouseTracking() As Boolean
            Get
                ' Hot-tracking of the mouse is turned on only for the XP command and XP themed row
                ' selector styles.
                Return Me.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand _
                    OrElse Me.HeaderStyle = Infragistics.Win.HeaderStyle.XPThemed
            End Get
        End Property


        ' Draw the theme only when the style is XPThemed, and draw the image
        ' along with it.
        '
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' Only the XPThemed style draws through the theme; when the base draws it, the image
            ' is drawn on top and True is returned, otherwise False.
            Dim hasThemes As Boolean = Me.HeaderStyle = Infragistics.Win.HeaderStyle.XPThemed
            If hasThemes AndAlso MyBase.DrawTheme(drawParams) Then

                Me.DrawImage(drawParams)

                Return True
            End If

            Return False
        End Function

#End Region 'Theme Support

#Region "HeaderState"

        Protected Overrides ReadOnly Property HeaderState() As UIElementButtonState
            Get
                ' Selected rows show the pressed header state.
                ' 
                If Me.Row.Selected OrElse Me.HasCapture Then
                    Return UIElementButtonState.MouseDownAndOver
                End If

                Return MyBase.HeaderState
            End Get
        End Property

#End Region 'HeaderState

#Region "HeaderStyle"

        Protected Overrides ReadOnly Property HeaderStyle() As HeaderStyle
            Get
                Return Me.Row.BandInternal.RowSelectorStyleResolved
            End Get
        End Property
#End Region 'HeaderStyle

#Region "RequiresSeparator"

        Protected Overrides ReadOnly Property RequiresSeparator() As Boolean
            Get
                ' A separator is needed only while the state includes the MouseOver flag.
                Return (Me.HeaderState And UIElementButtonState.MouseOver) <> 0
            End Get
        End Property
#End Region 'RequiresSeparator

#Region "Offset"

        Public Overrides Sub Offset(ByVal deltaX As Integer, ByVal deltaY As Integer, ByVal [recursive] As Boolean)
            ' An empty rectangle is not offset, since offsetting Rectangle.Empty would make it
            ' non-empty.
            If Not Me.rowIndicatorIconRect.IsEmpty Then
                Me.rowIndicatorIconRect.Offset(deltaX, deltaY)
            End If

            MyBase.Offset(deltaX, deltaY, [recursive])
        End Sub

#End Region 'Offset

    End Class 'RowSelectorUIElementBase

#End Region 'RowSelectorUIElementBase Class

#Region "FilterRowSelectorUIElement Class"

    '
    ' FilterRowSelectorUIElement
    '
    Public Class FilterRowSelectorUIElement
        Inherits RowSelectorUIElementBase

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' DirectCast throws if the parent context's row is not a filter row.
        ''' </summary>
        Public ReadOnly Property FilterRow() As UltraGridFilterRow
            Get
                Return DirectCast(Me.Row, UltraGridFilterRow)
            End Get
        End Property

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim currentFilterRow As UltraGridFilterRow = Me.FilterRow

                ' When the clear button is shown it fills the selector, so the selector draws no
                ' border of its own; otherwise the band's filter-row-selector border style
                ' applies.
                If currentFilterRow.RowSelectorHasClearButton Then
                    Return UIElementBorderStyle.None
                End If

                Dim retVal As UIElementBorderStyle = currentFilterRow.BandInternal.BorderStyleFilterRowSelectorResolved

                Return retVal

            End Get
        End Property

#End Region 'BorderStyle

        ' Return HeaderStyle.Standard if the filter row selector is showing the
        ' clear filter button.
        '
#Region "HeaderStyle"

        Protected Overrides ReadOnly Property HeaderStyle() As HeaderStyle
            Get
                ' Showing the clear button forces the Standard header style, whatever the band's
                ' row selector style.
                If Me.FilterRow.RowSelectorHasClearButton Then
                    Return Infragistics.Win.HeaderStyle.Standard
                End If

                Return MyBase.HeaderStyle
            End Get
        End Property

#End Region 'HeaderStyle

#Region "PositionChildElements"

        ''' <summary>
        ''' Replaces the base layout entirely, so filter row selectors get no fixed-row indicator,
        ''' data-error icon or row number. The clear button, when shown, covers the whole area
        ''' inside the borders, and that same area becomes rowIndicatorIconRect.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()
            Dim currentFilterRow As UltraGridFilterRow = Me.FilterRow, band As UltraGridBand = currentFilterRow.BandInternal

            ' Reuse the filter clear button element if there is one.
            '
            Dim clearButtonElement As FilterClearButtonUIElement =
                DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(FilterClearButtonUIElement), True), FilterClearButtonUIElement)

            Dim oldImageElement As ImageUIElement =
                DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(ImageUIElement), True), ImageUIElement)

            If childElementsCollection IsNot Nothing Then

                childElementsCollection.Clear()
            End If

            Dim areaRect As Rectangle = Me.RectInsideBorders

            If currentFilterRow.RowSelectorHasClearButton Then
                If clearButtonElement Is Nothing Then
                    ' A clear button left from the previous layout is reused; a new one is created
                    ' only when none existed.
                    clearButtonElement = New FilterClearButtonUIElement(Me)
                End If

                clearButtonElement.Rect = areaRect
                Me.ChildElements.Add(clearButtonElement)
            End If

            Me.rowIndicatorIconRect = areaRect
        End Sub

#End Region 'PositionChildElements

    End Class 'FilterRowSelectorUIElement

#End Region 'FilterRowSelectorUIElement Class

End Namespace
