' Lays out and scrolls the card view area for one band's rows. The area holds a scroll region of
' cards, a horizontal scroll bar that moves through columns of cards, and a vertical scroll bar
' when a single row of cards is taller than the space. The element's primary context is the
' RowsCollection. The cached _firstVisibleRow, kept in step with the collection's
' FirstVisibleCard, is the anchor for column counts, visible card counts and scroll bar metrics.
' PositionChildElements decides which bars are needed, resets their metrics and then places the
' scroll region. Scroll bar events reach OnScroll, which moves the anchor by whole columns and
' dirties the child elements so layout runs again. Fixed-height styles work out columns with
' arithmetic on rows per column, while variable-height and compressed styles stack cards one by
' one until the column height runs out.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid
	''' <summary>
	''' The UI element that ecompasses the card area for a given band.
	''' </summary>
	Public Class CardAreaUIElement
		Inherits AdjustableUIElement


#Region "Infragistics Source Cleanup (Region)"

#Region "Member Variables"

		Friend lastClipRect As Rectangle

		' Scrollbar Accessibility Object - needed to describe state in Narrator to user
		'
		Private _scrollbarAccessibilityObject As AccessibleObject

		''' <summary>
		''' Set by PositionChildElements on each layout pass outside the row layout designer and
		''' exposed through HasVerticalScrollbar.
		''' </summary>
		Private _hasVerticalScrollbar As Boolean = False

		''' <summary>
		''' Created on first use by HScrollBarInfo and VScrollBarInfo, which hook Scroll and
		''' ValueChanged; any code that disposes one unhooks the same cached handlers first and then
		''' sets the field back to Nothing.
		''' </summary>
		Friend _hScrollBarInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo = Nothing
		Friend _vScrollBarInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo = Nothing

		''' <summary>
		''' Both are reset to Nothing at the start of PositionChildElements, so a non-Nothing value
		''' means that bar was placed in the latest layout pass, which OnMouseWheel relies on.
		''' </summary>
		Private hScrollbarElement As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement = Nothing
		Private vScrollbarElement As Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement = Nothing

		''' <summary>
		''' Captured by OnElementAdjustmentStart; OnNewDeltaY adds each drag delta to
		''' heightAtStartOfResize rather than to the current height, so repeated delta notifications
		''' never compound.
		''' </summary>
		Private lastProcessedResizeDelta As Integer = 0
		Private heightAtStartOfResize As Integer = 0
		''' <summary>
		''' The card shown first in the area, from which most layout math starts. It can go stale
		''' when that row is hidden, so FirstVisibleRowIndex picks a replacement and pushes it back
		''' to Rows.FirstVisibleCard.
		''' </summary>
		Private _firstVisibleRow As UltraGridRow = Nothing
		Private _band As UltraGridBand = Nothing
		''' <summary>
		''' Gates the compressed-style recalculation in ResetHorizontalScrollBarMetricsAndValue.
		''' </summary>
		Private currentlyScrolling As Boolean = False
		''' <summary>
		''' -1 means no pending restore; MaintainScrollPositionHelper stores the horizontal value,
		''' and the next ResetHorizontalScrollBarMetricsAndValue replays it and sets this back to
		''' -1.
		''' </summary>
		Private scrollBarPositionToMaintain As Integer = -1
		''' <summary>
		''' Each delegate is built once by its matching property, so every AddHandler and
		''' RemoveHandler in this class passes the same instance.
		''' </summary>
		Private _scrollHandler As ScrollEventHandler = Nothing
		Private _scrollValueChangedHandler As EventHandler = Nothing
		Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing

#End Region 'Member Variables

#End Region 'Infragistics Source Cleanup (Region)

#Region "Infragistics Source Cleanup (Region)"

#Region "Constructor"

		Friend Sub New(ByVal parent As UIElement)
			MyBase.New(parent, False, True)
		End Sub

		''' <summary>
		''' Band and Rows stay Nothing until InitializeRow binds the element to the row's parent
		''' collection and band, and most members here dereference Band, so the basic constructor
		''' alone leaves the element unusable until InitializeRow runs.
		''' </summary>
		Public Sub New(ByVal parent As UIElement, ByVal firstRow As UltraGridRow)
			Me.New(parent)
			Me.InitializeRow(firstRow)
		End Sub

#End Region 'Constructor

#End Region 'Infragistics Source Cleanup (Region)

#Region "Infragistics Source Cleanup (Region)"

#Region "Methods"

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				' The border style comes from the band's resolved card area setting, and all four
				' sides are drawn.
				Return Me.Band.BorderStyleCardAreaResolved
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				Return Border3DSide.All
			End Get
		End Property

		''' <summary>
		''' Describes how far the bottom border may be dragged. The upward limit of -(Height - 1)
		''' keeps at least one pixel; a 200 pixel area gives -199. The downward limit is the
		''' distance to the bottom of the enclosing row/column region intersection, or of the parent
		''' when there is none. The adjustment bar is a zero-height line across the parent's width
		''' at the current bottom edge.
		''' </summary>
		Public Overrides Sub GetAdjustmentRange(ByVal point As System.Drawing.Point, ByRef range As Infragistics.Win.UIElementAdjustmentRangeParams)
			' must initialize range because it is an out parameter
			range = New UIElementAdjustmentRangeParams()

			' The freshly constructed range is returned unchanged when this point cannot start a
			' vertical resize.
			If Not Me.SupportsUpDownAdjustmentsFromPoint(point) Then
				Return
			End If

			range.maxDeltaUp = -(Me.Rect.Height - 1)

			Dim rcri As RowColRegionIntersectionUIElement = TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

			If rcri IsNot Nothing Then
				range.maxDeltaDown = rcri.Rect.Bottom - Me.Rect.Bottom
			Else
				range.maxDeltaDown = Me.Parent.Rect.Bottom - Me.Rect.Bottom
			End If

			range.upDownAdjustmentBar.Width = Me.Parent.Rect.Width
			range.upDownAdjustmentBar.Height = 0
			range.upDownAdjustmentBar.Offset(Me.Parent.Rect.Left, Me.Rect.Bottom)

		End Sub

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, _
			ByRef requestedProps As AppearancePropFlags)

			' The band resolves the appearance, with a context that names this element type and
			' the properties still requested.
			Dim context As New ResolveAppearanceContext(GetType(CardAreaUIElement), requestedProps)
			Me.Band.ResolveAppearance(appearance, context)
		End Sub

		''' <summary>
		''' Each scroll bar info is unhooked before it is disposed, so the disposed object holds no
		''' delegate back to this element. The element then detaches from the rows collection. The
		''' DirectCast relies on PrimaryContext being the RowsCollection set by InitializeRow.
		''' </summary>
		Protected Overrides Sub OnDispose()
			If Me._hScrollBarInfo IsNot Nothing Then
				RemoveHandler Me._hScrollBarInfo.Scroll, Me.ScrollHandler
				RemoveHandler Me._hScrollBarInfo.ValueChanged, Me.ScrollValueChangedHandler
				Me._hScrollBarInfo.Dispose()
				Me._hScrollBarInfo = Nothing
			End If

			If Me._vScrollBarInfo IsNot Nothing Then
				RemoveHandler Me._vScrollBarInfo.Scroll, Me.ScrollHandler
				RemoveHandler Me._vScrollBarInfo.ValueChanged, Me.ScrollValueChangedHandler
				Me._vScrollBarInfo.Dispose()
				Me._vScrollBarInfo = Nothing
			End If
			If Me.PrimaryContext IsNot Nothing Then
				RemoveHandler DirectCast(Me.PrimaryContext, RowsCollection).SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			MyBase.OnDispose()
		End Sub

		Protected Overrides Sub OnElementAdjustmentStart(ByVal isUpDownAdjustment As Boolean, ByVal initialUpDownAdjustmentPointInBottomBorder As Boolean, ByVal isLeftRightAdjustment As Boolean, ByVal initialLeftRightAdjustmentPointInRightBorder As Boolean)
			' A new resize starts from a zero processed delta and the current height; the active
			' cell leaves edit mode before the layout changes under it.
			Me.lastProcessedResizeDelta = 0
			Me.heightAtStartOfResize = Me.Rect.Height

			If Me.Band.Layout.ActiveCell IsNot Nothing Then
				Me.Band.Layout.ActiveCell.ExitEditMode()
			End If
		End Sub

		Protected Overrides Sub OnNewDeltaY(ByVal newDeltaY As Integer)
			MyBase.OnNewDeltaY(newDeltaY)

			' For variable-height cards, drag movement smaller than one default label height since
			' the last processed delta is ignored; with label height 20 and last processed delta
			' 0, a delta of 15 returns early and 25 is processed and recorded.
			If Me.VariableHeight Then
				' If the cards are variable height, we can only set the height
				' when we know we should be showing a different number of rows. 
				'
				If Math.Abs(Me.lastProcessedResizeDelta - newDeltaY) < Me.Band.CardLabelHeightDefault Then
					Return
				End If
				Me.InvalidateAfterCardAreaResize()
				Me.lastProcessedResizeDelta = newDeltaY
			End If

			' Now that we know we should be increasing/decreasing the 
			' height (because the number of rows has changed), see if
			' setting the height actually worked or if it ended up being
			' what it was before because it exceeded the max height.
			Dim newHeight As Integer = Me.heightAtStartOfResize + newDeltaY
			' For example, a start height of 300 and a delta of -40 request 260. The collection
			' may keep or adjust the value, so invalidation runs only when the stored height
			' really changed.
			Dim oldHeight As Integer = Me.Rows.CardAreaHeight

			Me.Rows.CardAreaHeight = newHeight
			If Me.Rows.CardAreaHeight <> oldHeight Then
				Me.InvalidateAfterCardAreaResize()
			End If
		End Sub

		Protected Overrides ReadOnly Property SupportsUpDownAdjustmentsFromBottomBorder() As Boolean
			Get
				' The root band's card area is resizable only when the band has group-by columns.
				' Variable height can always resize; other styles need more than one allowed card
				' row and at least two visible rows to spread over.
				If Me.Band.Index = 0 AndAlso Not Me.Band.HasGroupBySortColumns Then
					Return False
				End If

				If Me.VariableHeight Then
					Return True
				End If

				If Me.Band.CardSettings.MaxCardAreaRows = 1 Then
					Return False
				End If

				If Me.Rows.VisibleRowCount < 2 Then
					Return False
				End If

				Return True
			End Get
		End Property


		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property


		Protected Overrides ReadOnly Property SupportsVerticalMousePanning() As Boolean
			Get
				' Vertical panning is offered when one row of cards is taller than the height left
				' after reserving the horizontal scroll bar.
				Return Me.NeedsVerticalScrollbar(Me.RectInsideBorders.Height - Me.Band.CardAreaHorizontalScrollbarHeightResolved)
			End Get
		End Property


		Protected Overrides ReadOnly Property SupportsHorizontalMousePanning() As Boolean
			Get
				' The field is tested first so checking panning support does not create the
				' horizontal scroll bar info.
				Return Me._hScrollBarInfo IsNot Nothing AndAlso Me.HScrollBarInfo.EnabledResolved
			End Get
		End Property


		Protected Overrides Sub OnMousePanVertical(ByVal delta As Integer)
			' Only the sign matters here: a negative delta scrolls one line down and a positive
			' one scrolls one line up. VScrollBarInfo creates the info if it does not exist yet.
			Dim absDelta As Integer = Math.Abs(delta)
			Dim action As Infragistics.Win.UltraWinScrollBar.ScrollBarAction = Infragistics.Win.UltraWinScrollBar.ScrollBarAction.First
			action = If(delta < 0, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LineDown, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LineUp)

			Me.VScrollBarInfo.PerformAction(action)

		End Sub

		Protected Overrides Sub OnMousePanHorizontal(ByVal delta As Integer)
			Dim absDelta As Integer = Math.Abs(delta)
			Dim action As Infragistics.Win.UltraWinScrollBar.ScrollBarAction = Infragistics.Win.UltraWinScrollBar.ScrollBarAction.First

			' A delta beyond 100 in either direction pages, otherwise the bar moves one line;
			' negative deltas move right. For example, -150 gives PageRight and 30 gives LineLeft.
			If delta < 0 Then
				action = If(absDelta > 100, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.PageRight, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LineRight)
			Else
				action = If(absDelta > 100, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.PageLeft, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LineLeft)
			End If

			Me.HScrollBarInfo.PerformAction(action)
		End Sub

		''' <summary>
		''' Rebuilds the children each pass. The old collection is set aside so an existing scroll
		''' bar or scroll region element can be extracted and reused, and old children that are not
		''' extracted are dropped. The scroll region finally receives the inner rectangle minus
		''' whatever bars were placed.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim oldChildElements As UIElementsCollection = Me.ChildElements

			' Detaching the collection lets the Add calls below build a new child list while
			' oldChildElements still holds the previous children for reuse.
			Me.childElementsCollection = Nothing ' we are holding onto this above
			Dim rectInsideBorders As Rectangle = Me.RectInsideBorders
			Dim cardAreaScrollRegionRect As Rectangle = rectInsideBorders
			Me.hScrollbarElement = Nothing
			Me.vScrollbarElement = Nothing

			' In the row layout designer no scroll bars are placed and the scroll region gets the
			' whole inner rectangle.
			If Not Me.RowLayoutDesignerElement Then
				' scroll bars...Need to handle height and width
				'
				Dim reqScrollbarHeight As Integer = Me.Band.CardAreaHorizontalScrollbarHeightResolved
				' The need for a vertical bar is judged on the inner height minus the space
				' reserved for the horizontal bar.
				Dim heightForCards As Integer = rectInsideBorders.Height - reqScrollbarHeight

				Dim requiredHeight As Integer = 0
				Dim needVerticalScroll As Boolean = Me.NeedsVerticalScrollbar(heightForCards, requiredHeight)

				Me._hasVerticalScrollbar = needVerticalScroll

				If Me.Band.Index <> 0 Then
					If needVerticalScroll Then
						' Child bands ask for a width as though the vertical bar's width were
						' extra room. When the cards need more than the current inner width, the
						' element grows by the bar width and both inner rectangles are recomputed.
						Dim requiredWidth As Integer = Me.CalculateRequiredCardAreaWidth(rectInsideBorders.Width + SystemInformation.VerticalScrollBarWidth)
						If requiredWidth > rectInsideBorders.Width Then
							Dim elementRect As Rectangle = Me.Rect
							elementRect.Width += SystemInformation.VerticalScrollBarWidth
							Me.Rect = elementRect
							rectInsideBorders = Me.RectInsideBorders
							cardAreaScrollRegionRect = rectInsideBorders
						End If
					End If
				End If

				' Metrics are reset before visibility is checked, which creates HScrollBarInfo
				' even when the bar ends up hidden.
				Me.ResetHorizontalScrollBarMetricsAndValue()
				' Only set the scroll bar element if there is one.
				If Me.Rows IsNot Nothing AndAlso Me.Rows.IsCardAreaHorizontalScrollbarVisible Then
					' Both bars are looked up by the same element type, so an element from the
					' previous pass may be reused for either bar.
					Me.hScrollbarElement = TryCast(UIElement.ExtractExistingElement(oldChildElements, GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement), True), Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement)

					If hScrollbarElement Is Nothing Then
						Me.hScrollbarElement = New Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement(Me, Me.HScrollBarInfo)
					End If

					Dim scrollRect As Rectangle = rectInsideBorders
					' The bar sits along the bottom of the inner rectangle at the system height,
					' and is shortened by the vertical bar width so the two bars do not overlap in
					' the corner.
					scrollRect.Y = (scrollRect.Bottom - SystemInformation.HorizontalScrollBarHeight)
					scrollRect.Height = SystemInformation.HorizontalScrollBarHeight

					If needVerticalScroll Then
						scrollRect.Width -= SystemInformation.VerticalScrollBarWidth
					End If
					Me.hScrollbarElement.Rect = scrollRect
					Me.ChildElements.Add(Me.hScrollbarElement)

					cardAreaScrollRegionRect.Height -= scrollRect.Height
				End If

				' Only set the scroll bar element if there is one.
				If needVerticalScroll Then
					' Vertical metrics are set only when a bar is needed, using the height left
					' for cards and the required height measured by NeedsVerticalScrollbar.
					Me.ResetVerticalScrollBarMetricsAndValue(heightForCards, requiredHeight)

					Me.vScrollbarElement = TryCast(UIElement.ExtractExistingElement(oldChildElements, GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement), True), Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement)
					If Me.vScrollbarElement Is Nothing Then
						Me.vScrollbarElement = New Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement(Me, Me.VScrollBarInfo)
					End If

					Dim scrollRect As Rectangle = rectInsideBorders

					' The vertical bar sits at the right edge. Its height loses the reserved
					' horizontal bar height, which is the band's resolved value and not the system
					' height used to draw the horizontal bar.
					scrollRect.X = rectInsideBorders.Right - SystemInformation.VerticalScrollBarWidth
					scrollRect.Width = SystemInformation.VerticalScrollBarWidth

					scrollRect.Height -= reqScrollbarHeight
					Me.vScrollbarElement.Rect = scrollRect
					Me.ChildElements.Add(Me.vScrollbarElement)
					cardAreaScrollRegionRect.Width -= scrollRect.Width
				Else
					' Disposing the info when no vertical bar is needed makes
					' CardAreaScrollRegionVerticalOffset read 0 until a vertical bar is needed
					' again, at which point a new info is created.
					If (Me._vScrollBarInfo IsNot Nothing) Then
						RemoveHandler Me._vScrollBarInfo.Scroll, Me.ScrollHandler
						RemoveHandler Me._vScrollBarInfo.ValueChanged, Me.ScrollValueChangedHandler
						Me._vScrollBarInfo.Dispose()
						Me._vScrollBarInfo = Nothing
					End If
				End If
			End If

			' The scroll region that holds the cards is reused when the previous pass had one; it
			' always gets added, even in the designer path.
			Dim scrollRegion As CardAreaScrollRegionUIElement = TryCast(UIElement.ExtractExistingElement(oldChildElements, GetType(CardAreaScrollRegionUIElement), True), CardAreaScrollRegionUIElement)

			If scrollRegion Is Nothing Then
				scrollRegion = New CardAreaScrollRegionUIElement(Me)
			End If

			scrollRegion.Rect = cardAreaScrollRegionRect

			Me.ChildElements.Add(scrollRegion)

		End Sub


		''' <summary>
		''' Requests for RowsCollection and UltraGridBand are answered from this element's own
		''' state; any other type goes to the base, which may consult parent elements.
		''' </summary>
		Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
			' contexts stored on this element
			If type IsNot Nothing Then
				If Me.PrimaryContext IsNot Nothing AndAlso GetType(RowsCollection) Is type Then
					Return Me.PrimaryContext
				End If

				If Me.Band IsNot Nothing AndAlso GetType(UltraGridBand) Is type Then
					Return Me.Band
				End If

			End If

			Return MyBase.GetContext(type, checkParentElementContexts)
		End Function

#End Region 'Methods

#End Region 'Infragistics Source Cleanup (Region)

#Region "Infragistics Source Cleanup (Region)"

#Region "Properties"

		''' <summary>
		''' Returns the RowsCollection for this card area.
		''' </summary>
		''' <exclude />
		Public ReadOnly Property Rows() As RowsCollection
			Get
				' Nothing until InitializeRow sets the primary context.
				Return TryCast(Me.PrimaryContext, RowsCollection)
			End Get
		End Property

		Friend ReadOnly Property RowLayoutDesignerElement() As Boolean
			Get
				Dim dataAreaElement As DataAreaUIElement = CType(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)
				' True only inside a data area flagged as the row layout designer, which
				' suppresses both scroll bars and their metrics.
				Return dataAreaElement IsNot Nothing AndAlso dataAreaElement.RowLayoutDesignerElement
			End Get
		End Property

		Friend ReadOnly Property AutoFit() As Boolean
			Get
				Return Me.Band.CardSettings.AutoFit
			End Get
		End Property

		Friend ReadOnly Property Band() As UltraGridBand
			Get
				Return Me._band
			End Get
		End Property

		Friend ReadOnly Property CardCaptionHeight() As Integer
			Get
				Return Me.Band.CardCaptionHeight
			End Get
		End Property

		Friend ReadOnly Property CardHeight() As Integer
			Get
				Return Me.Band.CardHeight
			End Get
		End Property

		Friend ReadOnly Property CardSpacing() As Integer
			Get
				Return Me.Band.CardSpacingResolved
			End Get
		End Property

		''' <summary>
		''' Without AutoFit the band's resolved width is used. With AutoFit the available width,
		''' minus the spacing between columns, is divided evenly; 620 pixels over 3 columns with
		''' spacing 10 gives (620 - 20) \ 3 = 200, and integer division drops any remainder.
		''' </summary>
		Friend ReadOnly Property CardWidth() As Integer
			Get
				If Not Me.AutoFit Then
					Return Me.Band.CardWidthResolved
				End If

				Dim availableWidth As Integer = Me.WidthAvailableForCards
				availableWidth -= (Me.TotalColsInCardArea - 1) * Me.Band.CardSpacingHorizontal

				Return availableWidth \ Me.TotalColsInCardArea
			End Get
		End Property


		Friend ReadOnly Property FirstVisibleRow() As UltraGridRow
			Get
				' A cached row that is still visible is returned directly. Otherwise the
				' FirstVisibleRowIndex getter runs for its side effect of choosing and caching a
				' replacement, which is returned, or Nothing when no visible row exists.
				If Me._firstVisibleRow IsNot Nothing AndAlso Me._firstVisibleRow.VisibleIndex > -1 Then
					Return Me._firstVisibleRow
				End If

				If Me.FirstVisibleRowIndex < 0 Then
					Return Nothing
				End If

				Return Me._firstVisibleRow
			End Get
		End Property

		Friend ReadOnly Property FirstVisibleRowIndex() As Integer
			Get
				' When the cached row is still visible its index is used. Otherwise a replacement
				' is chosen: the first visible row when nothing is cached, when the cached row has
				' a negative Index, or when all visible rows fit. If none of these apply, the row
				' after the cached one is tried, then the row before it, then the first visible
				' row.
				If Me._firstVisibleRow IsNot Nothing AndAlso Me._firstVisibleRow.VisibleIndex > -1 Then
					Return Me._firstVisibleRow.VisibleIndex
				End If

				Dim newVisibleRow As UltraGridRow = Nothing

				If Me._firstVisibleRow Is Nothing Then
					newVisibleRow = (Me.Rows.GetFirstVisibleRow())
				ElseIf Me._firstVisibleRow.Index < 0 Then
					newVisibleRow = Me.Rows.GetFirstVisibleRow()
				ElseIf Me.CanFitAllVisibleRows() Then
					newVisibleRow = Rows.GetFirstVisibleRow()
				Else
					newVisibleRow = (Me.Rows.GetRowAtVisibleIndexOffset(Me._firstVisibleRow, 1))
					If newVisibleRow Is Nothing Then
						newVisibleRow = Rows.GetRowAtVisibleIndexOffset(Me._firstVisibleRow, -1)
						If newVisibleRow Is Nothing Then
							newVisibleRow = Rows.GetFirstVisibleRow()
						End If
					End If
				End If

				If newVisibleRow Is Nothing Then
					Return -1
				End If

				' The replacement is stored both here and on the collection so the two stay in
				' step; -1 is returned only when no visible row exists.
				Me._firstVisibleRow = newVisibleRow

				' set the first visible card on the collection to this value
				Me.Rows.FirstVisibleCard = newVisibleRow

				Return newVisibleRow.VisibleIndex
			End Get
		End Property

		Friend ReadOnly Property FixedHeight() As Boolean
			Get
				' True for every style except VariableHeight and Compressed, the two styles where
				' each row has its own CardHeight.
				Return Me.Band.CardSettings.StyleResolved <> CardStyle.VariableHeight AndAlso Me.Band.CardSettings.StyleResolved <> CardStyle.Compressed
			End Get
		End Property

		Friend ReadOnly Property Grid() As UltraGrid
			Get
				' CType throws if the owning control is not an UltraGrid.
				Return CType(Me.Control, UltraGrid)
			End Get
		End Property

		Friend ReadOnly Property HeightAvailableForCards() As Integer
			Get
				Return Me.Band.GetHeightAvailableForCards(Me.Rect.Height)
			End Get
		End Property

		Friend ReadOnly Property LabelWidth() As Integer
			Get
				Return Me.Band.CardLabelWidthResolved
			End Get
		End Property

		Friend ReadOnly Property MergedLabels() As Boolean
			Get
				Return Me.Band.CardSettings.StyleResolved = CardStyle.MergedLabels
			End Get
		End Property

		Friend ReadOnly Property ScrollbarAccessibilityObject() As AccessibleObject
			Get
				' Created once, on first access, and parented to the grid's accessibility object
				' for root rows or to the parent row's for child rows; reading it also creates
				' HScrollBarInfo.
				If Me._scrollbarAccessibilityObject Is Nothing Then
					If Me.Rows.ParentRow Is Nothing Then
						Me._scrollbarAccessibilityObject = HScrollBarInfo.CreateAccessibilityInstance(Me._band.Layout.Grid.AccessibilityObject)
					Else
						Me._scrollbarAccessibilityObject = HScrollBarInfo.CreateAccessibilityInstance(Me.Rows.ParentRow.AccessibilityObject)
					End If
				End If

				Return Me._scrollbarAccessibilityObject
			End Get
		End Property

		Friend ReadOnly Property HScrollBarInfo() As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo
			Get
				' Created on first use with the grid's appearances and hooked to this element's
				' scroll handlers; PriorityScrolling is copied from the layout only at creation.
				If Me._hScrollBarInfo Is Nothing Then
					Me._hScrollBarInfo = New Infragistics.Win.UltraWinScrollBar.ScrollBarInfo(Me.Grid, Orientation.Horizontal, Me.Grid.DisplayLayout.Appearances)
					AddHandler Me._hScrollBarInfo.Scroll, Me.ScrollHandler
					AddHandler Me._hScrollBarInfo.ValueChanged, Me.ScrollValueChangedHandler
					Me._hScrollBarInfo.PriorityScrolling = Me.Grid.DisplayLayout.PriorityScrolling
				End If

				Return Me._hScrollBarInfo
			End Get
		End Property

		Friend Sub MaintainScrollPositionHelper()
			' Remembers the current horizontal value so the next metrics reset can restore it;
			' nothing is stored when the info is missing or already disposed.
			If Me._hScrollBarInfo IsNot Nothing AndAlso Not Me._hScrollBarInfo.Disposed Then
				Me.scrollBarPositionToMaintain = Me._hScrollBarInfo.Value
			End If
		End Sub

		Friend ReadOnly Property VScrollBarInfo() As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo
			Get
				If Me._vScrollBarInfo Is Nothing Then
					Me._vScrollBarInfo = New Infragistics.Win.UltraWinScrollBar.ScrollBarInfo(Me.Grid, Orientation.Vertical, Me.Grid.DisplayLayout.Appearances)
					AddHandler Me._vScrollBarInfo.Scroll, Me.ScrollHandler
					AddHandler Me._vScrollBarInfo.ValueChanged, Me.ScrollValueChangedHandler
				End If

				Return Me._vScrollBarInfo
			End Get
		End Property

		Friend ReadOnly Property TotalColsInCardArea() As Integer
			Get
				Dim areaRect As Rectangle = Me.RectInsideBorders
				' With more than one row of cards, the column count comes straight from the width.
				If Me.TotalRowsInCardArea > 1 Then
					Return Me.GetTotalColsInCardArea(areaRect.Width)
				End If

				' Otherwise, calculate for a single row.
				Dim minCardHeight As Integer = 0
				Dim availableHeight As Integer = areaRect.Height - Me._band.CardAreaHorizontalScrollbarHeightResolved

				' With a single row, columns are counted both with and without room for a vertical
				' bar. When the counts differ, the tallest card that would show decides. For
				' example, 4 columns at full width but 3 without the bar width, a tallest card of
				' 250 and margins of 10 against 240 available height means a vertical bar takes
				' width, so 3 is returned.
				Dim totalCols As Integer = Me.GetTotalColsInCardArea(areaRect.Width)
				Dim totalColsSansScrollbar As Integer = Me.GetTotalColsInCardArea(areaRect.Width - SystemInformation.VerticalScrollBarWidth)

				If totalColsSansScrollbar = totalCols Then
					Return totalColsSansScrollbar
				End If

				If Me.VariableHeight OrElse Me.Compressed Then
					Dim totalCards As Integer = Me.GetTotalVisibleCards(totalCols)
					Dim firstVisible As Integer = Me.FirstVisibleRowIndex

					' Finds the tallest card among those that would show with the wider column
					' count, starting at the first visible row.
					For i As Integer = firstVisible To firstVisible + totalCards - 1
						Dim row As UltraGridRow = Me.Rows.GetRowAtVisibleIndex(i)
						minCardHeight = Math.Max(minCardHeight, row.CardHeight)
					Next i
				Else
					minCardHeight = Me._band.CardHeight
				End If

				minCardHeight = minCardHeight + Me._band.CardAreaMarginsResolved
				If minCardHeight > availableHeight Then
					Return totalColsSansScrollbar
				End If

				Return totalCols
			End Get
		End Property

		Private Function GetTotalColsInCardArea(ByVal cardAreaWidth As Integer) As Integer
			' For fixed height, the band's width-based count is capped at the columns needed to
			' hold every visible row. For 10 rows at 3 rows per column, 10 \ 3 = 3 plus 1 for the
			' remainder gives 4, so a band that fits 6 columns returns 4.
			If Me.FixedHeight Then
				Dim minColsRequired As Integer = Me.Rows.VisibleRowCount \ Me.TotalRowsInCardArea
				If Me.Rows.VisibleRowCount Mod Me.TotalRowsInCardArea <> 0 Then
					minColsRequired += 1
				End If

				' It is more efficient and straightforward to call Math.Min rather than calculating the column width.
				Dim bandColumnCount As Integer = Me.Band.GetTotalColsInCardArea(cardAreaWidth)
				Return Math.Min(bandColumnCount, minColsRequired)
			End If

			' Variable and compressed styles count columns by stacking cards, which may also move
			' _firstVisibleRow earlier.
			Return Me.GetTotalColumnsNeededWithAdjustment(Me.FirstVisibleRow, Me.Band.GetTotalColsInCardArea(cardAreaWidth))
		End Function

		Friend ReadOnly Property TotalRowsInCardArea() As Integer
			Get
				' Rows of cards per column, worked out by the collection from the current element
				' height.
				Return Me.Rows.GetTotalActualRowsInCardArea(Me.Rect.Height)
			End Get
		End Property

		Friend ReadOnly Property TotalVisibleCards() As Integer
			Get
				Return Me.GetTotalVisibleCards(Me.TotalColsInCardArea)
			End Get
		End Property

		Private Function GetTotalVisibleCards(ByVal columnCount As Integer) As Integer
			' For fixed height, the count is the smaller of the rows left from the first visible
			' one and a full grid of cards; with 10 visible rows, first index 7 and 3 rows by 2
			' columns, that is Min(3, 6) = 3. Other styles count cards by stacking.
			If Me.FixedHeight Then
				Return Math.Min(Me.Rows.VisibleRowCount - Me.FirstVisibleRowIndex, Me.TotalRowsInCardArea * columnCount)
			End If

			Return Me.NumberOfVariableHeightCardsDisplayableInColumns(columnCount)
		End Function


		''' <summary>
		''' Gets whether it's variable height.
		''' </summary>
		Friend ReadOnly Property VariableHeight() As Boolean
			Get
				Return Me.Band.CardSettings.StyleResolved = CardStyle.VariableHeight
			End Get
		End Property

		Friend ReadOnly Property Compressed() As Boolean
			Get
				Return Me.Band.CardSettings.StyleResolved = CardStyle.Compressed
			End Get
		End Property

		Friend ReadOnly Property WidthAvailableForCards() As Integer
			Get
				Dim areaRect As Rectangle = Me.RectInsideBorders

				' The width loses the vertical bar width when one will be shown, and the band then
				' takes off its own label area and margins.
				Dim heightAvailable As Integer = areaRect.Height - Me.Band.CardAreaHorizontalScrollbarHeightResolved
				Dim width As Integer = areaRect.Width


				If Me.NeedsVerticalScrollbar(heightAvailable) Then
					width -= SystemInformation.VerticalScrollBarWidth
				End If

				Return Me.Band.GetWidthAvailableForCards(width)
			End Get
		End Property

		Friend Property CardAreaScrollRegionVerticalOffset() As Integer
			Get
				' The getter reads 0 without creating the vertical info when none exists.
				If Me._vScrollBarInfo Is Nothing Then
					Return 0
				Else
					Return Me.VScrollBarInfo.Value
				End If
			End Get
			Set(ByVal value As Integer)
				' Values outside Minimum to Maximum are ignored. An accepted value dirties the
				' parent's children so the next layout pass uses the new offset.
				If value >= Me.VScrollBarInfo.Minimum AndAlso value <= Me.VScrollBarInfo.Maximum Then
					Me.VScrollBarInfo.Value = value

					If Me.Parent IsNot Nothing Then
						Me.Parent.DirtyChildElements(True)
					End If
				End If
			End Set
		End Property

		Friend ReadOnly Property HasVerticalScrollbar() As Boolean
			Get
				Return Me._hasVerticalScrollbar
			End Get
		End Property


		Friend Function CalculateRequiredCardAreaWidth(ByVal availableWidth As Integer) As Integer
			' With AutoFit the cards stretch to the space given, so the input width is returned as
			' is.
			If Me.AutoFit Then
				Return availableWidth
			End If

			' Fixed-width columns that fit after the merged label area and both margins; 1000
			' available, a 100 label area, margins of 10 and card width 200 give (1000 - 100 - 20)
			' \ 200 = 4. A positive MaxCardAreaCols caps this count.
			Dim totalColsThatFit As Integer = _
				(availableWidth - Me.Band.CardMergedLabelAreaWidth - 2 * Me.Band.CardAreaMarginsResolved) \ Me.Band.CardWidthResolved

			If Me.Band.CardSettings.MaxCardAreaCols > 0 Then
				totalColsThatFit = Math.Min(Me.Band.CardSettings.MaxCardAreaCols, totalColsThatFit)
			End If

			' The count is trimmed to the columns actually needed, which may move
			' _firstVisibleRow, and is kept at least 1.
			Dim adjustedColumnCount As Integer = Me.GetTotalColumnsNeededWithAdjustment(Me.FirstVisibleRow, totalColsThatFit)

			adjustedColumnCount = Math.Max(adjustedColumnCount, 1)

			' Calculate the required card area width for the total cols
			Dim requiredWidth As Integer = Me.Band.CalculateRequiredCardAreaWidth(adjustedColumnCount)

			' Decrease the total col count until it fits within the given space.
			While requiredWidth > availableWidth AndAlso adjustedColumnCount > 1
				adjustedColumnCount -= 1

				requiredWidth = Me.Band.CalculateRequiredCardAreaWidth(adjustedColumnCount)
			End While

			' Double check the height so we return the right number
			Dim heightAvailable As Integer = Me.RectInsideBorders.Height - Me.Band.CardAreaHorizontalScrollbarHeightResolved

			' The vertical bar width is added on top when a bar will be needed, so callers get the
			' full width the element must have.
			If Me.NeedsVerticalScrollbar(heightAvailable) Then
				requiredWidth += SystemInformation.VerticalScrollBarWidth
			End If


			Return requiredWidth
		End Function

#End Region 'Properties

#End Region 'Infragistics Source Cleanup (Region)

#Region "Infragistics Source Cleanup (Region)"

#Region "Methods"

		Friend Function DoesDragNeedScroll(ByVal mouseLoc As Point, ByRef timerInterval As Integer) As Boolean
			' Reports whether a drag outside the card region should scroll, and how often. The
			' merged label area is cut off the left, and Y is pinned just inside the top, so only
			' horizontal position matters. mouseLoc is passed ByVal, so pinning it does not affect
			' the caller.
			Dim visibleRect As Rectangle = Me.RectInsideBorders

			' use only the card region (without the label area)
			Dim labelAreaWidth As Integer = Me.Band.CardMergedLabelAreaWidth

			If labelAreaWidth > 0 Then
				visibleRect.Width -= labelAreaWidth
				visibleRect.X += labelAreaWidth
			End If

			' set the y value to the first row for hit testing purposes
			mouseLoc.Y = visibleRect.Top + 1

			If visibleRect.Contains(mouseLoc) Then
				Return False
			End If

			Dim delta As Integer = 0
			If mouseLoc.X < visibleRect.Left Then
				delta = visibleRect.Left - mouseLoc.X
			ElseIf mouseLoc.X > visibleRect.Right Then
				delta = mouseLoc.X - visibleRect.Right
			End If

			' The timer interval shrinks as the pointer moves farther outside; 45 pixels gives 150
			' ms and 120 pixels gives 40 ms, so scrolling speeds up with distance.
			If delta > 100 Then
				timerInterval = 40
			ElseIf delta > 80 Then
				timerInterval = 65
			ElseIf delta > 60 Then
				timerInterval = 80
			ElseIf delta > 50 Then
				timerInterval = 100
			ElseIf delta > 40 Then
				timerInterval = 150
			ElseIf delta > 20 Then
				timerInterval = 200
			ElseIf delta > 10 Then
				timerInterval = 300
			ElseIf delta > 6 Then
				timerInterval = 400
			Else
				timerInterval = 500
			End If

			Return True
		End Function

		''' <summary>
		''' Returns the row that starts the column a given number of columns away, or Nothing when
		''' the reference row belongs to another collection.
		''' </summary>
		Friend Function GetColumnRelativeToColumn(ByVal firstRowInReferenceColumn As UltraGridRow, ByVal columnsToOffset As Integer) As UltraGridRow
			' First order of business, if the target row is not in this rows collection,
			' then bail.
			If Not firstRowInReferenceColumn.ParentCollection Is Me.Rows Then
				Return Nothing
			End If

			' If we're offsetting zero columns, return the current row
			If columnsToOffset = 0 Then
				Return firstRowInReferenceColumn
			End If

			' For fixed height, the jump is columns times rows per column, clamped at the ends. At
			' 3 rows per column, an offset of -2 from visible index 4 needs index -2, which does
			' not exist, so the first visible row is returned.
			If Me.FixedHeight Then
				Dim rowsInCardArea As Integer = Me.TotalRowsInCardArea

				Dim r As UltraGridRow = Me.Rows.GetRowAtVisibleIndexOffset(firstRowInReferenceColumn, columnsToOffset * rowsInCardArea)

				If r Is Nothing Then
					If columnsToOffset * rowsInCardArea < 0 Then
						r = Me.Rows.GetFirstVisibleRow()
					Else
						r = Me.Rows.GetLastVisibleRow()
					End If
				End If

				Return r
			End If

			' Variable Height Cards
			Dim moveForward As Boolean = columnsToOffset > 0

			Dim workingRow As UltraGridRow = Nothing
			If moveForward Then
				workingRow = firstRowInReferenceColumn
			Else
				workingRow = Me.Rows.GetRowAtVisibleIndexOffset(firstRowInReferenceColumn, -1)
			End If

			Dim seekColCount As Integer = Math.Abs(columnsToOffset)

			Dim target As UltraGridRow = Nothing

			While seekColCount > 0 AndAlso Not workingRow Is Nothing
				Dim firstRowInCurrentCol As UltraGridRow = Nothing
				Dim shouldAddCurrentCol As Boolean = True
				Dim remainingHeight As Integer = Me.HeightAvailableForCards
				Dim cardCount As Integer = 0

				While shouldAddCurrentCol AndAlso Not workingRow Is Nothing
					' A card that does not fit ends the column, except that the first card of a
					' column is always placed even when taller. With 300 available, spacing 10 and
					' cards of 120, the height left goes from 300 to 170, then to 50, and the
					' third card (120 > 50) starts a new column.
					If workingRow.CardHeight > remainingHeight AndAlso cardCount >= 1 Then
						shouldAddCurrentCol = False
						Exit While
					End If

					cardCount += 1
					remainingHeight -= (workingRow.CardHeight + _
						Me.Band.CardSpacingVertical)

					' Once the space left drops below one pixel the column closes after this card.
					If remainingHeight < 1 Then
						shouldAddCurrentCol = False
					End If

					If Not moveForward Then
						firstRowInCurrentCol = workingRow
					End If

					workingRow = Me.Rows.GetRowAtVisibleIndexOffset(workingRow, If(moveForward, 1, -1))

				End While

				If Not firstRowInCurrentCol Is Nothing Then
					target = firstRowInCurrentCol
				End If

				seekColCount -= 1
			End While

			If moveForward AndAlso Not workingRow Is Nothing Then
				Return workingRow
			End If

			Return target
		End Function

		''' <summary>
		''' Returns the row at the top of the column holding targetRow, or Nothing when the row
		''' belongs elsewhere or is not reached.
		''' </summary>
		Friend Function GetFirstCardInColumnContainingRow(ByVal targetRow As UltraGridRow) As UltraGridRow
			' First order of business, if the target row is not in this rows collection,
			' then bail.
			If Not targetRow.ParentCollection Is Me.Rows Then
				Return Nothing
			End If

			If Me.FixedHeight Then
				' Fixed-height columns start at multiples of rows per column counted from visible
				' index 0; index 7 with 3 rows gives 7 Mod 3 = 1, so the answer is one row back,
				' at index 6.
				Dim columnExtendIndex As Integer = targetRow.VisibleIndex Mod Me.TotalRowsInCardArea
				Return Me.Rows.GetRowAtVisibleIndexOffset(targetRow, -1 * columnExtendIndex)
			End If

			' Variable Height Cards
			Dim goUp As Boolean = targetRow.Index >= Me._firstVisibleRow.Index

			Dim workingRow As UltraGridRow = Nothing
			If goUp Then
				workingRow = Me._firstVisibleRow
			Else
				workingRow = Me.Rows.GetRowAtVisibleIndexOffset(Me._firstVisibleRow, -1)
				If workingRow Is Nothing Then
					Return Nothing
				End If
			End If


			If workingRow Is Nothing Then
				Return Nothing
			End If

			Dim firstRowInColumnContainingRow As UltraGridRow = workingRow
			Dim foundTarget As Boolean = False

			While Not firstRowInColumnContainingRow Is Nothing AndAlso Not foundTarget
				Dim firstRowInCurrentCol As UltraGridRow = Nothing
				Dim shouldAddCurrentCol As Boolean = True
				Dim remainingHeight As Integer = Me.HeightAvailableForCards
				Dim cardCount As Integer = 0

				While shouldAddCurrentCol AndAlso Not firstRowInColumnContainingRow Is Nothing
					If firstRowInColumnContainingRow.CardHeight > remainingHeight AndAlso cardCount >= 1 Then
						shouldAddCurrentCol = False
						Exit While
					End If

					cardCount += 1
					remainingHeight -= (firstRowInColumnContainingRow.CardHeight + Me.Band.CardSpacingVertical)

					If remainingHeight < 1 Then
						shouldAddCurrentCol = False
					End If

					' Forward keeps the first row placed in each column; backward keeps
					' overwriting, so it ends on the topmost row reached in that column.
					If goUp Then
						If firstRowInCurrentCol Is Nothing Then
							firstRowInCurrentCol = firstRowInColumnContainingRow
						End If
					Else
						firstRowInCurrentCol = firstRowInColumnContainingRow
					End If

					If firstRowInColumnContainingRow Is targetRow Then
						foundTarget = True
						' Forward stops at the target, but backward keeps filling the column so
						' firstRowInCurrentCol can reach the column's top before it is returned.
						If goUp Then
							Exit While
						End If
					End If

					firstRowInColumnContainingRow = Me.Rows.GetRowAtVisibleIndexOffset(firstRowInColumnContainingRow, If(goUp, 1, -1))

				End While

				If foundTarget Then
					Return firstRowInCurrentCol
				End If
			End While

			Return Nothing
		End Function

		Friend Function GetItemNearestPoint(ByVal point As Point, ByVal lastItem As ISelectableItem) As ISelectableItem
			Dim current As RowUIElementBase
			Dim closest As RowUIElementBase = Nothing
			Dim minDistance As Integer = 0
			Dim distance As Integer = 0

			' Cards are read from the scroll region's children, or from this element's own
			' children when no scroll region exists.
			Dim cardRegion As UIElement = Me.GetDescendant(GetType(CardAreaScrollRegionUIElement))
			Dim cardElements As UIElementsCollection = If(cardRegion IsNot Nothing, cardRegion.ChildElements, Me.ChildElements)

			For i As Integer = 0 To cardElements.Count - 1

				current = TryCast(cardElements(i), RowUIElementBase)
				If current IsNot Nothing AndAlso current.Row IsNot Nothing Then

					' Check to see if the cell is in a compatible selection region
					'
					Dim lastItemRow As UltraGridRow = If(TypeOf lastItem Is UltraGridCell, CType(lastItem, UltraGridCell).Row, TryCast(lastItem, UltraGridRow))
					Dim scrollRegion As RowScrollRegion

					' Rows that the row scroll region says cannot join a selection with the last
					' item's row are skipped, so the nearest item is always a valid extension.
					If lastItemRow IsNot Nothing AndAlso Not lastItemRow Is current.Row Then
						scrollRegion = CType(Me.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)
						If scrollRegion IsNot Nothing AndAlso Not scrollRegion.AreRowsSelectionCompatible(lastItemRow, current.Row) Then
							Continue For
						End If
					End If

					Dim itemRect As Rectangle = current.Rect

					' A card that contains the point answers at once through its own nearest-item
					' search.
					If itemRect.Contains(point) Then
						Return current.GetItemNearestPoint(point, lastItem)
					End If

					' Distance is the sum of the horizontal and vertical gaps to the card's edges,
					' with 0 on an axis where the point lies within the card; 30 pixels left of
					' and 10 above a card gives 40. On a tie the earlier card is kept.
					distance = 0

					If point.X < itemRect.Left Then
						distance += itemRect.Left - point.X
					ElseIf point.X > itemRect.Right Then
						distance += point.X - itemRect.Right
					End If

					If point.Y < itemRect.Top Then
						distance += itemRect.Top - point.Y
					ElseIf point.Y > itemRect.Bottom Then
						distance += point.Y - itemRect.Bottom
					End If

					If closest Is Nothing OrElse distance < minDistance Then
						closest = current
						minDistance = distance
					End If
				End If

			Next

			If Not closest Is Nothing Then
				Return closest.GetItemNearestPoint(point, lastItem)
			End If

			Return Nothing
		End Function

		Friend Function GetLastCardInColumnContainingRow(ByVal targetRow As UltraGridRow) As UltraGridRow
			' First order of business, if the target row is not in this rows collection,
			' then bail.
			If Not targetRow.ParentCollection Is Me.Rows Then
				Return Nothing
			End If

			Dim firstRow As UltraGridRow = Me.GetFirstCardInColumnContainingRow(targetRow)

			' For fixed height the column ends rows-per-column minus one after its first card, or
			' at the last visible row for a partial column; first index 9 with 3 rows and 10
			' visible rows gives 12 > 10, so the last visible row is returned.
			If Me.FixedHeight Then
				' If the column would extend past the last visible row, then
				' the last visible row is the last card in the column.
				If (firstRow.VisibleIndex + Me.TotalRowsInCardArea) > Me.Rows.VisibleRowCount Then
					Return Me.Rows.GetLastVisibleRow()
				End If
				Return Me.Rows.GetRowAtVisibleIndexOffset(firstRow, Me.TotalRowsInCardArea - 1)
			End If

			' Variable Height Cards

			Dim workingRow As UltraGridRow = firstRow
			Dim lastRowInColumn As UltraGridRow = Nothing
			Dim shouldAddCurrentCol As Boolean = True
			Dim remainingHeight As Integer = Me.HeightAvailableForCards
			Dim cardCount As Integer = 0

			While shouldAddCurrentCol AndAlso Not workingRow Is Nothing

				If workingRow.CardHeight > remainingHeight AndAlso cardCount >= 1 Then
					shouldAddCurrentCol = False
					Exit While
				End If

				cardCount += 1
				remainingHeight -= (workingRow.CardHeight + Me.Band.CardSpacingVertical)

				If remainingHeight < 1 Then
					shouldAddCurrentCol = False
				End If

				lastRowInColumn = workingRow

				workingRow = Me.Rows.GetRowAtVisibleIndexOffset(workingRow, 1)

			End While

			Return lastRowInColumn

		End Function

		Friend Function GetRelatedVisibleCard(ByVal row As UltraGridRow, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridRow
			' Above and Below move one visible row but return Nothing at the top or bottom of the
			' card's column, so vertical navigation never wraps into a neighbouring column. Next
			' and Prev cross columns freely, Topmost and Bottommost use the column bounds, and
			' First and Last span the whole collection. Any other type returns Nothing.
			Select Case navType
				Case NavigateType.Above
					If Me.GetFirstCardInColumnContainingRow(row) Is row Then
						Return Nothing
					End If

					Return Me.Rows.GetRowAtVisibleIndexOffset(row, -1)

				Case NavigateType.Below
					If Me.GetLastCardInColumnContainingRow(row) Is row Then
						Return Nothing
					End If
					Return Me.Rows.GetRowAtVisibleIndexOffset(row, 1)

				Case NavigateType.Bottommost
					Return Me.GetLastCardInColumnContainingRow(row)

				Case NavigateType.First
					Return Me.Rows.GetFirstVisibleRow()

				Case NavigateType.Last
					Return Me.Rows.GetLastVisibleRow()

				Case NavigateType.Next
					Return Me.Rows.GetRowAtVisibleIndexOffset(row, 1)

				Case NavigateType.Prev
					Return Me.Rows.GetRowAtVisibleIndexOffset(row, -1)

				Case NavigateType.Topmost
					Return Me.GetFirstCardInColumnContainingRow(row)
			End Select

			Return Nothing
		End Function

		Friend Function GetTotalColumnsNeeded(ByVal firstRow As UltraGridRow, ByVal maxAvailableColumns As Integer) As Integer
			' For fixed height the count drops while it exceeds the columns needed to hold every
			' visible row. With 10 rows at 3 per column, 5 columns gives 15 > 12 and drops to 4,
			' where 12 > 12 is false, so 4 is returned. firstRow plays no part here.
			If Me.FixedHeight Then
				Dim totalColumns As Integer = maxAvailableColumns

				While totalColumns * Me.TotalRowsInCardArea > Me.Rows.VisibleRowCount + Me.TotalRowsInCardArea - 1
					totalColumns -= 1
				End While

				Return totalColumns
			End If

			' Variable Height Cards

			Dim colCount As Integer = maxAvailableColumns
			Dim workingRow As UltraGridRow = firstRow

			While colCount > 0 AndAlso Not workingRow Is Nothing

				Dim shouldAddCurrentCol As Boolean = True
				Dim remainingHeight As Integer = Me.HeightAvailableForCards
				Dim cardCount As Integer = 0

				While shouldAddCurrentCol AndAlso Not workingRow Is Nothing
					If workingRow.CardHeight > remainingHeight AndAlso cardCount >= 1 Then
						shouldAddCurrentCol = False
						Exit While
					End If

					cardCount += 1
					remainingHeight -= (workingRow.CardHeight + Me.Band.CardSpacingVertical)

					If remainingHeight < 1 Then
						shouldAddCurrentCol = False
					End If

					workingRow = Me.Rows.GetRowAtVisibleIndexOffset(workingRow, 1)
				End While

				colCount -= 1
			End While

			Return maxAvailableColumns - colCount
		End Function

		''' <summary>
		''' Walks back from the first visible row, one column of rows at a time for fixed height and
		''' one row for variable height. Each candidate is tested with one extra column allowed, to
		''' detect overflow. The earliest start that still needs no more than maxAvailableColumns
		''' becomes _firstVisibleRow, so trailing empty columns get filled after rows vanish or the
		''' area widens.
		''' </summary>
		Friend Function GetTotalColumnsNeededWithAdjustment(ByVal firstRow As UltraGridRow, ByVal maxAvailableColumns As Integer) As Integer
			Dim columnsNeeded As Integer = 0
			Dim candidateRow As UltraGridRow = Me.FirstVisibleRow
			Dim adjustedFirstRow As UltraGridRow = Me.FirstVisibleRow

			While candidateRow IsNot Nothing AndAlso candidateRow.VisibleIndex >= 0 AndAlso columnsNeeded <= maxAvailableColumns
				columnsNeeded = Me.GetTotalColumnsNeeded(candidateRow, maxAvailableColumns + 1)

				If columnsNeeded <= maxAvailableColumns Then
					adjustedFirstRow = candidateRow

					Dim offset As Integer = If(Me.FixedHeight, -Me.TotalRowsInCardArea, -1)
					Dim previousRow As UltraGridRow = Me.Rows.GetRowAtVisibleIndexOffset(candidateRow, offset)

					' An offset that returns the same row is treated as having reached the start
					' and ends the walk.
					If previousRow Is candidateRow Then
						candidateRow = Nothing
					Else
						candidateRow = previousRow
					End If
				End If
			End While

			If Me._firstVisibleRow IsNot adjustedFirstRow Then
				Me._firstVisibleRow = adjustedFirstRow
			End If

			' The walk can end with a count one above the limit, so the result is capped.
			Return Math.Min(columnsNeeded, maxAvailableColumns)
		End Function

		Private Function CanFitAllVisibleRows() As Boolean
			Return Me.CanFitAllVisibleRows(Me.Rows)
		End Function

		''' <summary>
		''' Compares the band's grid size for the current rectangle with the visible row count; 4
		''' columns by 2 rows = 8 holds 7 visible rows, so True. A Nothing collection gives False.
		''' </summary>
		Private Function CanFitAllVisibleRows(ByVal rowCollection As RowsCollection) As Boolean
			If rowCollection IsNot Nothing Then
				Dim rowsBand As UltraGridBand = rowCollection.Band
				Dim totalCols As Integer = rowsBand.GetTotalColsInCardArea(Me.Rect.Width)
				Dim totalRows As Integer = rowsBand.GetTotalRowsInCardArea(Me.Rect.Height)

				If totalCols * totalRows >= rowCollection.VisibleRowCount Then
					Return True
				End If
			End If

			Return False
		End Function

		Protected Friend Sub InitializeRow(ByVal row As UltraGridRow)
			Dim oldRows As RowsCollection

			' When the row comes from a different collection, the old collection is unhooked and
			' the context cleared, so the first-binding path below runs.
			If Me.PrimaryContext IsNot Nothing Then
				oldRows = DirectCast(Me.PrimaryContext, RowsCollection)
				If oldRows IsNot row.ParentCollection Then
					RemoveHandler oldRows.SubObjectPropChanged, Me.SubObjectPropChangeHandler
					Me.PrimaryContext = Nothing
				End If
			End If

			Dim firstCard As UltraGridRow = If(row IsNot Nothing, row.ParentCollection.InternalFirstVisibleCard, Nothing)

			' When the collection's stored first card is now hidden, or when every visible row
			' fits, the collection restarts at its first visible row if everything fits, and the
			' element adopts that first card.
			If firstCard IsNot Nothing AndAlso firstCard.VisibleIndex < 0 Then
				If Me.CanFitAllVisibleRows(row.ParentCollection) Then
					row.ParentCollection.FirstVisibleCard = row.ParentCollection.GetFirstVisibleRow()
				End If
				Me._firstVisibleRow = row.ParentCollection.FirstVisibleCard
			ElseIf row IsNot Nothing AndAlso Me.CanFitAllVisibleRows(row.ParentCollection) Then
				If Me.CanFitAllVisibleRows(row.ParentCollection) Then
					row.ParentCollection.FirstVisibleCard = row.ParentCollection.GetFirstVisibleRow()
				End If
				Me._firstVisibleRow = row.ParentCollection.FirstVisibleCard
			End If

			' First binding sets the context, the band and the property-change hook; row must not
			' be Nothing on this path.
			If Me.PrimaryContext Is Nothing Then
				Me.PrimaryContext = row.ParentCollection
				Me._firstVisibleRow = row.ParentCollection.FirstVisibleCard
				Me._band = row.Band
				AddHandler row.ParentCollection.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				Return
			End If

			' A rebind to the same collection only refreshes the cached first card.
			If row IsNot Nothing AndAlso row.ParentCollection IsNot Nothing Then
				Me._firstVisibleRow = row.ParentCollection.FirstVisibleCard
			End If
		End Sub

		Friend Sub RefreshFirstVisibleCard()
			If Me.Rows Is Nothing Then
				Return
			End If

			' The cache is updated and the children dirtied only when the collection's first card
			' differs, so calling this again with no change costs no layout pass.
			Dim firstCard As UltraGridRow = Me.Rows.FirstVisibleCard

			If firstCard IsNot Me._firstVisibleRow Then
				Me._firstVisibleRow = firstCard
				Me.DirtyChildElements()
			End If
		End Sub

		Friend Sub ResetHorizontalScrollBarMetricsAndValue()
			If Me.RowLayoutDesignerElement Then
				Return
			End If

			Me.HScrollBarInfo.ScrollBarLook = If(Me.Band IsNot Nothing, Me.Band.Layout.ScrollBarLook, Nothing)

			' Compressed style gets its range and value from CalculateCardAreaScrollRange, with
			' Maximum clamped to the last visible row index.
			If CardStyle.Compressed = Me.Band.CardSettings.StyleResolved Then
				If Not Me.currentlyScrolling Then
					Dim visibleCards As Integer = Me.TotalVisibleCards
					Dim visibleRowCount As Integer = Me.Rows.VisibleRowCount
					Dim scrollValue As Integer = 0
					Dim scrollRange As Integer = Me.Rows.CalculateCardAreaScrollRange(Me.HeightAvailableForCards, Me.FirstVisibleRowIndex, scrollValue)

					Me.HScrollBarInfo.Minimum = 0
					Me.HScrollBarInfo.SmallChange = 1
					Me.HScrollBarInfo.LargeChange = Math.Max(1, Me.TotalColsInCardArea)
					Me.HScrollBarInfo.Maximum = Math.Max(Me.HScrollBarInfo.Minimum, Math.Min(scrollRange, visibleRowCount - 1))

					Dim atEnd As Boolean = False
					Dim atStart As Boolean = False
					Dim firstIndex As Integer = If(Me.FirstVisibleRow IsNot Nothing, Me.FirstVisibleRow.VisibleIndex, -1)

					' With no valid first row the area counts as both at the start and at the end,
					' which disables the bar.
					If firstIndex < 0 Then
						atEnd = True
						atStart = True
					Else
						If firstIndex = 0 Then
							atStart = True
						End If

						If firstIndex + visibleCards >= visibleRowCount Then
							atEnd = True
						End If
					End If

					' At the start the thumb is 0, at the end it is Maximum - LargeChange + 1, and
					' in between the value is kept off the minimum and within the maximum, so a
					' scrolled area never shows the thumb at the start.
					If atEnd AndAlso atStart Then
						Me.HScrollBarInfo.Enabled = False
					Else
						Me.HScrollBarInfo.Enabled = True

						If atStart Then
							Me.HScrollBarInfo.Value = 0
						ElseIf atEnd Then
							Me.HScrollBarInfo.Value = Me.HScrollBarInfo.Maximum - Me.HScrollBarInfo.LargeChange + 1
						Else
							If scrollValue <= Me.HScrollBarInfo.Minimum Then
								scrollValue = 1 + Me.HScrollBarInfo.Minimum
							End If

							If scrollValue > Me.HScrollBarInfo.Maximum Then
								scrollValue = Me.HScrollBarInfo.Maximum
							End If

							Me.HScrollBarInfo.Value = scrollValue
						End If
					End If
				End If
			Else
				Me.HScrollBarInfo.SmallChange = 1
				' LargeChange is the column count, so a page moves one screen of columns.
				Me.HScrollBarInfo.LargeChange = Math.Max(1, Me.TotalColsInCardArea)
				Me.HScrollBarInfo.Minimum = 0

				' With no visible rows, or no first row, the bar is zeroed and disabled.
				If Me.Rows.VisibleRowCount < 1 OrElse Me.FirstVisibleRowIndex < 0 Then
					Me.HScrollBarInfo.Maximum = 0
					Me.HScrollBarInfo.Value = 0
					Me.HScrollBarInfo.Enabled = False
					Return
				End If

				If Me.FixedHeight Then
					' Maximum is the last column index, ceiling(rows / rows per column) - 1; 10
					' rows at 3 per column give (12 \ 3) - 1 = 3, so columns run 0 to 3.
					Me.HScrollBarInfo.Maximum = (Me.Rows.VisibleRowCount + Me.TotalRowsInCardArea - 1) \ Me.TotalRowsInCardArea - 1

					Dim firstIndex As Integer = Me.FirstVisibleRowIndex

					' The first card is pulled back by whole columns while its column lies past
					' the start of the last full page; with Maximum 3 and 2 columns showing, the
					' last page starts at column 2, so first index 9 (column 3) moves to 6.
					While firstIndex > 0 AndAlso firstIndex \ Me.TotalRowsInCardArea > Me.HScrollBarInfo.Maximum + 1 - Me.HScrollBarInfo.LargeChange
						firstIndex = Math.Max(0, firstIndex - Me.TotalRowsInCardArea)
						Me._firstVisibleRow = Me.Rows.GetRowAtVisibleIndex(firstIndex)
					End While

					Dim rowsInCardArea As Integer = Me.TotalRowsInCardArea
					Me.HScrollBarInfo.Value = firstIndex \ rowsInCardArea

					' A scrolled area must not show the thumb at the minimum, so the value is
					' bumped to 1 and Maximum kept at least 2. At the start the bar is disabled
					' only when every column fits on one page.
					If firstIndex > 0 Then
						If Me.HScrollBarInfo.Value <= Me.HScrollBarInfo.Minimum Then
							Dim newValue As Integer = 1 + Me.HScrollBarInfo.Minimum
							Me.HScrollBarInfo.Maximum = Math.Max(1 + newValue, Me.HScrollBarInfo.Maximum)
							Me.HScrollBarInfo.Value = newValue
						End If

						Me.HScrollBarInfo.Enabled = True
					ElseIf Me.HScrollBarInfo.Minimum = Me.HScrollBarInfo.Maximum + 1 - Me.HScrollBarInfo.LargeChange Then
						Me.HScrollBarInfo.Enabled = False
					Else
						Me.HScrollBarInfo.Enabled = True
					End If
				Else
					Dim visibleCards As Integer = Me.TotalVisibleCards

					' Variable height disables the bar only when everything from index 0 is
					' already shown.
					If Me.FirstVisibleRowIndex = 0 AndAlso visibleCards = Me.Rows.VisibleRowCount Then
						Me.HScrollBarInfo.Enabled = False
					Else
						Me.HScrollBarInfo.Enabled = True

						' Columns are estimated from the average cards per column; 12 visible
						' cards across 3 columns gives 4 per column, and 30 rows give Maximum =
						' (30 + 3) \ 4 - 1 = 7.
						Dim cardsPerColumn As Integer = Math.Max(1, Me.TotalVisibleCards \ Me.TotalColsInCardArea)
						Me.HScrollBarInfo.Maximum = (Me.Rows.VisibleRowCount + cardsPerColumn - 1) \ cardsPerColumn - 1

						Dim atEnd As Boolean = False

						If Me.FirstVisibleRow.VisibleIndex + Me.TotalVisibleCards >= Me.Rows.VisibleRowCount Then
							atEnd = True
						End If

						If atEnd Then
							Me.HScrollBarInfo.Value = Me.HScrollBarInfo.Maximum - Me.HScrollBarInfo.LargeChange + 1
						Else
							Me.HScrollBarInfo.Value = Me.FirstVisibleRowIndex \ cardsPerColumn
						End If

						If Me.FirstVisibleRow IsNot Nothing AndAlso Me.FirstVisibleRow.VisibleIndex > 0 AndAlso Me.HScrollBarInfo.Value <= Me.HScrollBarInfo.Minimum Then
							Dim newValue As Integer = 1 + Me.HScrollBarInfo.Minimum
							Me.HScrollBarInfo.Maximum = Math.Max(1 + newValue, Me.HScrollBarInfo.Maximum)
							Me.HScrollBarInfo.Value = newValue
						End If
					End If
				End If
			End If

			' A pending restore is cleared first so the recursive call cannot repeat it. The thumb
			' is set to 0, a ThumbPosition scroll to the saved value is replayed through OnScroll,
			' which moves the first card by the difference in columns, and the metrics are then
			' recomputed. This only happens when Maximum is above 0.
			If Me.scrollBarPositionToMaintain >= 0 AndAlso Me._hScrollBarInfo IsNot Nothing Then
				Dim positionToRestore As Integer = Me.scrollBarPositionToMaintain
				Me.scrollBarPositionToMaintain = -1

				If Me.HScrollBarInfo.Minimum >= 0 AndAlso 0 < Me.HScrollBarInfo.Maximum Then
					Me.HScrollBarInfo.Value = 0
					Me.OnScroll(Me.HScrollBarInfo, New ScrollEventArgs(ScrollEventType.ThumbPosition, positionToRestore))
					Me.ResetHorizontalScrollBarMetricsAndValue()
				End If
			End If
		End Sub

		Friend Sub ScrollCardIntoView(ByVal rowToScroll As UltraGridRow, ByVal exitEditMode As Boolean)
			Dim originalFirstRow As UltraGridRow = Me._firstVisibleRow
			Dim rowElement As RowUIElementBase = Nothing
			Dim rowElementCount As Integer = 0

			' Nothing happens when the row belongs to another collection, when there is no scroll
			' region, or when the row's card element is already shown with a non-empty clip
			' rectangle.
			If rowToScroll.ParentCollection IsNot Me.Rows Then
				Return
			End If

			Dim scrollRegion As CardAreaScrollRegionUIElement = TryCast(Me.GetDescendant(GetType(CardAreaScrollRegionUIElement)), CardAreaScrollRegionUIElement)

			If scrollRegion Is Nothing Then
				Return
			End If

			For i As Integer = 0 To scrollRegion.ChildElements.Count - 1
				If TypeOf scrollRegion.ChildElements(i) Is RowUIElementBase Then
					rowElement = TryCast(scrollRegion.ChildElements(i), RowUIElementBase)

					If rowElement.Row Is rowToScroll Then
						If Not rowElement.ClipRect.IsEmpty Then
							Return
						End If
					End If

					rowElementCount += 1
				End If
			Next

			If exitEditMode AndAlso Me.Band.Layout.ActiveCell IsNot Nothing Then
				Me.Band.Layout.ActiveCell.ExitEditMode()
			End If

			' The target column becomes the first column shown.
			Dim newFirstRow As UltraGridRow = Me.GetFirstCardInColumnContainingRow(rowToScroll)

			If newFirstRow Is Nothing Then
				Return
			End If

			Dim relativeRow As UltraGridRow

			' When scrolling forward and more than one card element was laid out, the start steps
			' back by TotalColsInCardArea - 1 columns, so the target column lands at the right
			' edge instead of the left.
			If rowElementCount > 1 AndAlso originalFirstRow.Index < newFirstRow.Index Then
				relativeRow = Me.GetColumnRelativeToColumn(newFirstRow, -1 * (Me.TotalColsInCardArea - 1))

				If relativeRow IsNot Nothing Then
					newFirstRow = relativeRow
				End If
			End If

			' Setting the collection first lets RefreshFirstVisibleCard see the change and dirty
			' the children.
			Me.Rows.FirstVisibleCard = newFirstRow
			Me.RefreshFirstVisibleCard()
		End Sub

		Friend Function ScrollCardArea(ByVal columnsToScroll As Integer) As Boolean
			' Moves the first card by whole columns and dirties the children; False means no row
			' was found, such as when moving forward past the end with variable heights.
			Dim newFirstRow As UltraGridRow = Me.GetColumnRelativeToColumn(Me._firstVisibleRow, columnsToScroll)

			If newFirstRow IsNot Nothing Then
				Me.Rows.FirstVisibleCard = newFirstRow
				Me._firstVisibleRow = newFirstRow
				Me.DirtyChildElements()
				Return True
			End If

			Return False
		End Function

		Private Function NeedsVerticalScrollbar(ByVal cardAreaHeight As Integer) As Boolean
			Dim areaHeight As Integer = cardAreaHeight
			Dim heightRequired As Integer = 0
			Return Me.NeedsVerticalScrollbar(areaHeight, heightRequired)
		End Function

		Private Function NeedsVerticalScrollbar(ByVal cardAreaHeight As Integer, ByRef heightRequired As Integer) As Boolean
			heightRequired = 0

			' A vertical bar is only ever needed with a single row of cards, and heightRequired
			' then stays 0.
			Dim rowsInCardArea As Integer = Me.TotalRowsInCardArea

			If rowsInCardArea <> 1 Then
				Return False
			End If

			Dim cardBand As UltraGridBand = Me.Band

			' The required height is the tallest card shown plus margins. Variable height checks
			' TotalColsInCardArea cards from the first, compressed checks TotalVisibleCards, and
			' fixed styles use the band's card height. A tallest card of 280 with margins of 12
			' needs 292, which exceeds 260.
			If Me.VariableHeight Then
				Dim firstIndex As Integer = Me.FirstVisibleRowIndex
				Dim columnCount As Integer = Me.TotalColsInCardArea

				For i As Integer = firstIndex To firstIndex + columnCount - 1
					Dim row As UltraGridRow = Me.Rows.GetRowAtVisibleIndex(i)

					If row IsNot Nothing Then
						heightRequired = Math.Max(heightRequired, row.CardHeight)
					End If
				Next

				heightRequired = heightRequired + cardBand.CardAreaMarginsResolved
			ElseIf Me.Compressed Then
				Dim firstIndex As Integer = Me.FirstVisibleRowIndex
				Dim visibleCards As Integer = Me.TotalVisibleCards

				For i As Integer = firstIndex To firstIndex + visibleCards - 1
					Dim row As UltraGridRow = Me.Rows.GetRowAtVisibleIndex(i)

					If row IsNot Nothing Then
						heightRequired = Math.Max(heightRequired, row.CardHeight)
					End If
				Next

				heightRequired = heightRequired + cardBand.CardAreaMarginsResolved
			Else
				heightRequired = cardBand.CardHeight + cardBand.CardAreaMarginsResolved
			End If

			Return heightRequired > cardAreaHeight
		End Function

		Private Sub ResetVerticalScrollBarMetricsAndValue(ByVal cardAreaHeight As Integer, ByVal requiredCardHeight As Integer)
			If Me.RowLayoutDesignerElement Then
				Return
			End If

			Dim cardBand As UltraGridBand = Me.Band
			' When the total height fits, the metrics are left as they were.
			Dim totalHeight As Integer = requiredCardHeight + cardBand.CardAreaMarginsResolved

			If totalHeight <= cardAreaHeight Then
				Return
			End If

			Me.VScrollBarInfo.ScrollBarLook = If(cardBand IsNot Nothing, cardBand.Layout.ScrollBarLook, Nothing)
			Me.VScrollBarInfo.Minimum = 0

			' The range is the overflow, SmallChange about a tenth of it plus one, and LargeChange
			' five small steps; Maximum adds LargeChange, matching the Maximum - LargeChange + 1
			' end position used for the horizontal bar. A total of 400 against 300 gives range
			' 100, small 11, large 55 and Maximum 155.
			Dim scrollRange As Integer = totalHeight - cardAreaHeight
			Dim smallChange As Integer = Math.Max(1, scrollRange \ 10 + 1)

			Me.VScrollBarInfo.LargeChange = Math.Max(1, smallChange * 5)
			Me.VScrollBarInfo.SmallChange = smallChange

			scrollRange += Me.VScrollBarInfo.LargeChange
			Me.VScrollBarInfo.Maximum = scrollRange

			' The value is clamped so a shrinking range never leaves it past the new Maximum.
			If Me.VScrollBarInfo.Value > scrollRange Then
				Me.VScrollBarInfo.Value = scrollRange
			End If
		End Sub

		Friend Function OnMouseWheel(ByVal e As MouseEventArgs) As Boolean
			' Wheel up maps to LineUp and wheel down to LineDown. Over an enabled, placed
			' horizontal bar the wheel scrolls columns; elsewhere in the element it scrolls
			' vertically when a vertical bar is placed. The result tells the caller whether the
			' wheel was used.
			Dim action As Infragistics.Win.UltraWinScrollBar.ScrollBarAction = If(e.Delta > 0, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LineUp, Infragistics.Win.UltraWinScrollBar.ScrollBarAction.LineDown)
			Dim mousePoint As New Point(e.X, e.Y)
			Dim handled As Boolean = False

			If Me._hScrollBarInfo IsNot Nothing AndAlso Me._hScrollBarInfo.EnabledResolved AndAlso Me.hScrollbarElement IsNot Nothing AndAlso Me.hScrollbarElement.Rect.Contains(mousePoint) Then
				Me.HScrollBarInfo.PerformAction(action)
				handled = True
			ElseIf Me.vScrollbarElement IsNot Nothing AndAlso Me.Rect.Contains(mousePoint) Then
				Me.VScrollBarInfo.PerformAction(action)
				handled = True
			End If

			Return handled
		End Function

		Private Sub InvalidateAfterCardAreaResize()
			' A height change alters the space for the rows around the card area, so the row
			' scroll region's visible rows are rebuilt and the data area laid out again; nothing
			' happens outside a row/column region intersection.
			Dim rcri As RowColRegionIntersectionUIElement = TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

			If rcri IsNot Nothing Then
				rcri.RowScrollRegion.SetDestroyVisibleRows()

				Dim dataAreaElement As DataAreaUIElement = TryCast(Me.GetAncestor(GetType(DataAreaUIElement)), DataAreaUIElement)

				If dataAreaElement IsNot Nothing Then
					dataAreaElement.DirtyChildElements()
				End If
			End If
		End Sub

		''' <summary>
		''' Uses the same stacking rule as GetTotalColumnsNeeded from _firstVisibleRow, but counts
		''' the cards placed instead of the columns.
		''' </summary>
		Private Function NumberOfVariableHeightCardsDisplayableInColumns(ByVal availableColumns As Integer) As Integer
			Dim cardTotal As Integer = 0
			Dim colCount As Integer = availableColumns
			Dim workingRow As UltraGridRow = Me._firstVisibleRow

			While colCount > 0 AndAlso workingRow IsNot Nothing
				Dim shouldAddCurrentCol As Boolean = True
				Dim remainingHeight As Integer = Me.HeightAvailableForCards
				Dim cardCount As Integer = 0

				While shouldAddCurrentCol AndAlso workingRow IsNot Nothing
					If workingRow.CardHeight > remainingHeight AndAlso cardCount >= 1 Then
						shouldAddCurrentCol = False
						Exit While
					End If

					cardCount += 1
					cardTotal += 1
					remainingHeight -= (workingRow.CardHeight + Me.Band.CardSpacingVertical)

					If remainingHeight < 1 Then
						shouldAddCurrentCol = False
					End If

					workingRow = Me.Rows.GetRowAtVisibleIndexOffset(workingRow, 1)
				End While

				colCount -= 1
			End While

			Return cardTotal
		End Function

		Protected ReadOnly Property ScrollHandler() As ScrollEventHandler
			Get
				If Me._scrollHandler Is Nothing Then
					Me._scrollHandler = New ScrollEventHandler(AddressOf Me.OnScroll)
				End If

				Return Me._scrollHandler
			End Get
		End Property

		Protected ReadOnly Property ScrollValueChangedHandler() As EventHandler
			Get
				If Me._scrollValueChangedHandler Is Nothing Then
					Me._scrollValueChangedHandler = New EventHandler(AddressOf Me.OnScrollValueChanged)
				End If

				Return Me._scrollValueChangedHandler
			End Get
		End Property

		Protected Sub OnScrollValueChanged(ByVal sender As Object, ByVal args As EventArgs)
		End Sub

		Protected Sub OnScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
			' Edit mode always ends before anything moves.
			If Me.Band.Layout.ActiveCell IsNot Nothing Then
				Me.Band.Layout.ActiveCell.ExitEditMode()
			End If

			If sender Is Me._hScrollBarInfo Then
				Try
					' Except on EndScroll, the thumb movement (new value minus current value)
					' becomes a column offset for the first card. When the first card actually
					' changes, the band is reprocessed by the view style and AfterCardsScroll
					' fires.
					If args.Type <> ScrollEventType.EndScroll Then
						Dim newFirstRow As UltraGridRow = Me.GetColumnRelativeToColumn(Me._firstVisibleRow, args.NewValue - Me.HScrollBarInfo.Value)

						If newFirstRow IsNot Nothing Then
							Dim oldFirstCard As UltraGridRow = Me.Rows.FirstVisibleCard
							Me.Rows.FirstVisibleCard = newFirstRow
							Me._firstVisibleRow = newFirstRow

							If oldFirstCard IsNot Me.Rows.FirstVisibleCard Then
								If Me.Band.Layout.ViewStyleImpl IsNot Nothing Then
									Me.Band.Layout.ViewStyleImpl.OnAfterRowListCreated_ProcessBand(Me.Band)
								End If

								Dim gridControl As UltraGrid = TryCast(Me.Rows.Band.Layout.Grid, UltraGrid)
								gridControl.FireEvent(GridEventIds.AfterCardsScroll, New AfterCardsScrollEventArgs(Me.Rows))
							End If
						End If
					End If
				Catch
					Me.DirtyChildElements()
					Throw
				End Try
			End If

			' Events from the vertical bar only dirty the children, and the next layout pass picks
			' up the new vertical value.
			Me.DirtyChildElements()
		End Sub

		Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
			' Any property change in the bound collection's sub-objects triggers a new layout
			' pass.
			Me.DirtyChildElements()
		End Sub

		Protected ReadOnly Property SubObjectPropChangeHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
			Get
				If Me._subObjectPropChangeHandler Is Nothing Then
					Me._subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
				End If

				Return Me._subObjectPropChangeHandler
			End Get
		End Property

#End Region 'Methods

#End Region 'Infragistics Source Cleanup (Region)

	End Class

End Namespace
