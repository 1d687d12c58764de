' Acts as the header of one tree column: it resolves its look from the column's resolved settings
' and lays out up to three children (sort indicator, image, text). It reuses old child elements
' where it can. All resizing and dragging work (adjustment ranges, cursors, deltas, aborts) goes
' to the column through IAdjustableLayoutItem, and this element only decides direction and
' span-resize permission. A plain click selects the column on the tree when sorting or moving is
' allowed. The header can sit under a node's selectable area or under the column header area, and
' only the former has a Node.
Imports Infragistics.Shared
Imports Infragistics.Win.Layout
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Namespace Infragistics.Win.UltraWinTree

	''' <summary>
	''' Represents the header of a tree column.
	''' </summary>
	Public Class UltraTreeNodeColumnHeaderUIElement
		Inherits HeaderUIElementBase

		''' <summary>
		''' Set only by Initialize. Members such as BorderStyle, AllowSort and PositionChildElements
		''' dereference it without a check, so Initialize must receive a column.
		''' </summary>
		Private _column As UltraTreeNodeColumn = Nothing
		''' <summary>
		''' Used when the header is drawn inside a node's selectable area; this is the only parent
		''' kind for which Node returns a value.
		''' </summary>
		Public Sub New(ByVal parent As NodeSelectableAreaUIElement, ByVal column As UltraTreeNodeColumn)
			MyBase.New(parent, True, True)
			Initialize(column)
		End Sub

		''' <summary>
		''' Used for the shared column header area; Node returns Nothing for headers built this way.
		''' </summary>
		Public Sub New(ByVal parent As ColumnHeaderAreaUIElement, ByVal column As UltraTreeNodeColumn)
			MyBase.New(parent, True, True)
			Initialize(column)
		End Sub

		''' <summary>
		''' Also serves to re-point a reused element at another column. Setting PrimaryContext keeps
		''' the base element's context in step with the Column property.
		''' </summary>
		Public Sub Initialize(ByVal column As UltraTreeNodeColumn)
			Me._column = column
			MyBase.PrimaryContext = Me._column
		End Sub

		Public ReadOnly Property Node() As UltraTreeNode
			Get
				' Any parent other than a NodeSelectableAreaUIElement yields Nothing, which also
				' makes GetDescendant unable to match this element by its node and column
				' contexts.
				Dim nodeElem As NodeSelectableAreaUIElement = TryCast(Me.Parent, NodeSelectableAreaUIElement)
				If nodeElem Is Nothing Then
					Return Nothing
				End If

				Return nodeElem.Node
			End Get
		End Property

		Public ReadOnly Property Column() As UltraTreeNodeColumn
			Get
				Return Me._column
			End Get
		End Property

		Public ReadOnly Property UltraTree() As UltraTree
			Get
				Return TryCast(MyBase.Control, UltraTree)
			End Get
		End Property

		Friend ReadOnly Property DesignMode() As Boolean
			Get
				Return Me._column.DesignMode
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
			Get
				' All five Border3DSide flags are set, so every side plus the middle is eligible
				' for border drawing.
				Return Windows.Forms.Border3DSide.Bottom Or Windows.Forms.Border3DSide.Left Or Windows.Forms.Border3DSide.Middle Or Windows.Forms.Border3DSide.Right Or Windows.Forms.Border3DSide.Top
			End Get
		End Property

		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return Me.Column.SettingsResolved.BorderStyleColumnHeader
			End Get
		End Property

		Protected Overrides ReadOnly Property ActiveThemeMouseTracking() As Boolean
			Get
				Return True
			End Get
		End Property


		Public Overrides ReadOnly Property Adjustable() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides ReadOnly Property RequiresSeparator() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipSelf() As Boolean
			Get
				Return True
			End Get
		End Property

		Private ReadOnly Property AllowSort() As Boolean
			Get
				Return Me._column.SettingsResolved.AllowSorting
			End Get
		End Property


		Private ReadOnly Property AllowResize() As Boolean
			Get
				' True for every AllowLabelSizing value except None.
				Return (Me._column.SettingsResolved.AllowLabelSizing <> LayoutSizing.None)
			End Get
		End Property


		Private ReadOnly Property AllowSpanResize() As Boolean
			Get
				Return (Me._column.SettingsResolved.AllowLabelSpanSizing <> GridBagLayoutAllowSpanSizing.None)
			End Get
		End Property


		Private ReadOnly Property AllowReposition() As Boolean
			Get
				Return Me._column.SettingsResolved.AllowMoving
			End Get
		End Property


		' Added helper property
		Private ReadOnly Property AdjustableLayoutItem() As IAdjustableLayoutItem
			Get
				' The column itself is the layout item, so every adjustment call below acts on the
				' column's own sizing logic, with this element passed along where the method takes
				' it.
				Return Me._column
			End Get
		End Property

		Protected Overrides ReadOnly Property HeaderStyle() As HeaderStyle
			Get
				Return Me.Column.SettingsResolved.HeaderStyle
			End Get
		End Property

		Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
			' AndAlso short-circuits, so the base theme drawing is never attempted while the tree
			' has themes off.
			Return Me.UltraTree.ThemesActive AndAlso MyBase.DrawTheme(drawParams)
		End Function

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me._column.SettingsResolved.ResolveColumnHeaderAppearance(appearance, requestedProps)
		End Sub

		''' <summary>
		''' Layout order matters: the image is placed first and its size is taken out of the text
		''' area, then text padding shrinks that area, then the sort indicator takes its width from
		''' the right end, and the text element gets whatever remains.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim headerColumn As UltraTreeNodeColumn = Me.Column
			Dim settings As ColumnSettingsResolved = headerColumn.SettingsResolved
			Dim tree As UltraTree = Me.UltraTree
			Dim insideRect As Rectangle = Me.RectInsideBorders
			Dim text As String = headerColumn.SettingsResolved.Text
			Dim sortType As SortType = Me._column.SettingsResolved.SortType

			' showSortIndicator is false if settings.ShowSortIndicators is false
			' or if the column is not sorted.
			'
			Dim showSortIndicator As Boolean = settings.ShowSortIndicators AndAlso _
				 sortType <> SortType.None


			' Old children are kept in oldElements so that ExtractExistingElement can hand back
			' reusable instances. The field is cleared so the new child list holds only what is
			' added below.
			Dim oldElements As UIElementsCollection = Me.ChildElements

			Me.childElementsCollection = Nothing

			Dim appearance As New AppearanceData()

			' Only alignment and image properties are resolved, since those are all the layout
			' needs; colors and fonts are left to later drawing.
			Dim flags As AppearancePropFlags = AppearancePropFlags.TextHAlign Or _
												AppearancePropFlags.TextVAlign Or _
												AppearancePropFlags.ImageHAlign Or _
												AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image

			Me.InitAppearance(appearance, flags)

			Dim imageElement As ImageUIElement = Me.GetImageUIElement(oldElements, appearance)

			Dim textRect As Rectangle = insideRect
			Dim padding As Size

			If imageElement IsNot Nothing Then
				padding = headerColumn.Metrics.HeaderMetrics.ImagePadding

				' These branches are exclusive: a Left or Right image alignment always wins, and
				' vertical trimming happens only when the horizontal alignment is neither. For a
				' 16 pixel image with 2 pixel padding aligned Left, textRect.X grows by 18 and
				' Width shrinks by 18.
				If _
					 appearance.ImageHAlign = HAlign.Left Then
					textRect.X += imageElement.Rect.Width + padding.Width
					textRect.Width -= imageElement.Rect.Width + padding.Width
				ElseIf _
					 appearance.ImageHAlign = HAlign.Right Then
					textRect.Width -= imageElement.Rect.Width + padding.Width
				ElseIf _
					 appearance.ImageVAlign = VAlign.Top Then
					textRect.Y += imageElement.Rect.Height + padding.Height
					textRect.Height -= imageElement.Rect.Height + padding.Height
				ElseIf _
					 appearance.ImageVAlign = VAlign.Bottom Then
					textRect.Height -= imageElement.Rect.Height + padding.Height
				End If
			End If

			padding = headerColumn.Metrics.HeaderMetrics.TextPadding
			' Inflate with negative values removes the padding from both sides, so a TextPadding
			' of 3 by 2 cuts 6 from the width and 4 from the height.
			textRect.Inflate(padding.Width * -1, padding.Height * -1)

			' Get the sort indicator element
			'
			If showSortIndicator Then
				' The padding variable is reused here to hold the indicator's size, not a padding.
				padding = headerColumn.Metrics.HeaderMetrics.SortIndicatorSize
				Dim sortIndPadding As Size = headerColumn.Metrics.HeaderMetrics.SortIndicatorPadding
				' Padding is added on both sides: a size of 8 by 7 with padding 2 by 2 gives a 12
				' by 11 box.
				Dim sortIndSize As New Size(padding.Width + sortIndPadding.Width * 2, padding.Height + sortIndPadding.Height * 2)
				' Right-aligned inside the already padded text area and centered vertically. With
				' textRect.Top 4 and Height 20 and a box 11 high, the top is 4 + 10 - 5 = 9.
				Dim sortIndRect As New Rectangle(textRect.Right - sortIndSize.Width, textRect.Top + textRect.Height \ 2 - sortIndSize.Height \ 2, sortIndSize.Width, sortIndSize.Height)
				Dim sortIndUIElement As SortIndicatorUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(SortIndicatorUIElement), True), SortIndicatorUIElement)

				If sortIndUIElement Is Nothing Then
					sortIndUIElement = New SortIndicatorUIElement(Me, sortType)
				Else
					sortIndUIElement.Initialize(sortType)
				End If

				sortIndUIElement.Rect = sortIndRect

				Me.ChildElements.Add(sortIndUIElement)
				' The text area gives up the indicator's full width so the text element placed
				' later cannot overlap it.
				textRect.Width -= sortIndSize.Width
			End If

			' Get the text element too.
			'
			Dim textElement As TextUIElement = Me.GetTextUIElement(oldElements, textRect, appearance)

			' Children end up in this order: sort indicator first, then image, then text. Each one
			' is added only if it was produced.
			If imageElement IsNot Nothing Then
				Me.ChildElements.Add(imageElement)
			End If

			If textElement IsNot Nothing Then
				Me.ChildElements.Add(textElement)
			End If
		End Sub

		Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
			' Any request for UltraTreeNodeColumn or a subclass is answered with this header's
			' column directly, whatever checkParentElementContexts says.
			If type IsNot Nothing AndAlso _
				(type Is GetType(UltraTreeNodeColumn) OrElse type.IsSubclassOf(GetType(UltraTreeNodeColumn))) Then
				Return Me._column
			End If

			Return MyBase.GetContext(type, checkParentElementContexts)

		End Function

		Public Overrides Function GetDescendant(ByVal type As System.Type, ByVal contexts() As Object) As UIElement

			If type IsNot Nothing AndAlso _
				(type Is MyBase.GetType() OrElse type.IsSubclassOf(MyBase.GetType())) Then

				' Exactly two contexts are expected, one a node and one a column, in either order.
				' The nested If picks whichever slot holds each type, and a missing one leaves
				' Nothing, which fails the match.
				If contexts IsNot Nothing AndAlso contexts.Length = 2 Then

					Dim contextNode As UltraTreeNode = If(TypeOf contexts(0) Is UltraTreeNode, TryCast(contexts(0), UltraTreeNode), If(TypeOf contexts(1) Is UltraTreeNode, TryCast(contexts(1), UltraTreeNode), Nothing))
					Dim contextColumn As UltraTreeNodeColumn = If(TypeOf contexts(0) Is UltraTreeNodeColumn, TryCast(contexts(0), UltraTreeNodeColumn), If(TypeOf contexts(1) Is UltraTreeNodeColumn, TryCast(contexts(1), UltraTreeNodeColumn), Nothing))
					' Both contexts must be the very same objects this header shows. Headers under
					' the column header area have no Node, so they never match here and the search
					' falls to the base class.
					If contextNode IsNot Nothing AndAlso _
						contextNode Is Me.Node AndAlso _
						contextColumn IsNot Nothing AndAlso _
						contextColumn Is Me._column Then
						Return Me
					End If
				End If
			End If

			Return MyBase.GetDescendant(type, contexts)
		End Function

		Public Overrides Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Point) As Boolean

			' Pass the only_adjustable flag so we don't return 
			' any resizing restrictions. The reason is that it
			' would prevent splitter movement. The resizing
			'  restrictions info was already communicated
			' to the adjustment range object in the elem's
			' GetAdjustmentRange method
			' 
			' If the column is not resizable return false
			'
			If Not Me.AdjustableLayoutItem.SupportsLeftRightAdjustmentsFromPoint(point, True) Then
				Return False
			End If

			Return MyBase.SupportsLeftRightAdjustmentsFromPoint(point)
		End Function

		Public Overrides Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point) As Boolean

			' Pass the only_adjustable flag so we don't return 
			' any resizing restrictions. The reason is that it
			' would prevent splitter movement. The resizing
			'  restrictions info was already communicated
			' to the adjustment range object in the elem's
			' GetAdjustmentRange method
			' 
			' If the column is not resizable return false
			'
			If Not Me.AdjustableLayoutItem.SupportsUpDownAdjustmentsFromPoint(point, True) Then
				Return False
			End If

			Return MyBase.SupportsUpDownAdjustmentsFromPoint(point)
		End Function

		Public Overrides Sub ApplyAdjustment(ByVal delta As Point)

			' Replaced this functionality with calls to
			' the new IAdjustableLayoutItem methods
			'
			Me.AdjustableLayoutItem.ApplyAdjustment(delta, Me)

		End Sub

		Public Overrides Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams)

			Dim supportsLeftRight As Boolean = Me.SupportsLeftRightAdjustmentsFromPoint(point)
			Dim supportsUpDown As Boolean = Me.SupportsUpDownAdjustmentsFromPoint(point)
			' Both directions give All, left-right alone gives HorizontalOnly, and every other
			' case gives VerticalOnly, including when neither direction is supported.
			Dim resizeDirection As LayoutItemResizeDirection = If(supportsLeftRight AndAlso supportsUpDown, _
				LayoutItemResizeDirection.All, If(supportsLeftRight, _
				LayoutItemResizeDirection.HorizontalOnly, LayoutItemResizeDirection.VerticalOnly))

			' Replaced this functionality with calls to
			' the new IAdjustableLayoutItem methods
			Me.AdjustableLayoutItem.GetAdjustmentRange(point, range, Me, resizeDirection)

		End Sub

		Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

			If Not adjustableArea Then

				' A press outside the resize zone selects the column on the tree, but only when it
				' can be sorted or moved; otherwise the click goes straight to the base handler.
				If AllowSort OrElse AllowReposition Then
					Dim tree As UltraTree = TryCast(Me.Control, UltraTree)

					tree.SetSelectedColumn(Me._column)

				End If

			End If

			' If this is a swap resize click make sure to capture the
			' mouse for this element so we can track the movement
			' and display the resize header
			If adjustableArea AndAlso Me.AllowSpanResize AndAlso Me.UltraTree.GridBagLayoutDragManager.IsInSpanResizeMode Then
				captureMouseForElement = Me
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function

		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
			' Double-clicking the resize zone auto-sizes the column with its resolved mode, and
			' the early Return keeps the base class from also handling that double-click.
			If adjustableArea AndAlso Me._column.SettingsResolved.CanResizeHeaderHorizontal Then

				Dim autoSizeMode As ColumnAutoSizeMode = Me._column.SettingsResolved.AutoSizeMode

				' Push auto resizing to the column
				'
				Me._column.PerformAutoResize(autoSizeMode)

				Return
			End If

			' if it wasn't an resize area let the base class check
			' the rest
			'
			MyBase.OnDoubleClick(adjustableArea)

		End Sub

		Protected Overrides Function CanStartAdjustment(ByVal e As MouseEventArgs) As Boolean

			' let the column do all the work and extract just the info we need for the call
			'
			Dim orientation As Orientation = If(Me.SupportsLeftRightAdjustmentsFromPoint(New Point(e.X, e.Y)), Orientation.Horizontal, Orientation.Vertical)
			Dim spanResizeAllowed As Boolean = Me.AllowSpanResize

			Return Me.AdjustableLayoutItem.CanStartAdjustment(e, spanResizeAllowed, orientation, Me)
		End Function

		Protected Overrides Sub OnNewDeltaX(ByVal newDeltaX As Integer)
			' The column sees each delta before the base element does.
			Me.AdjustableLayoutItem.OnNewDeltaX(newDeltaX, Me)
			MyBase.OnNewDeltaX(newDeltaX)
		End Sub

		Protected Overrides Sub OnNewDeltaY(ByVal newDeltaY As Integer)
			Me.AdjustableLayoutItem.OnNewDeltaY(newDeltaY, Me)
			MyBase.OnNewDeltaY(newDeltaY)
		End Sub

		Public Overrides Function GetAdjustableCursor(ByVal point As Point) As Cursor
			Dim supportsLeftRight As Boolean = Me.SupportsLeftRightAdjustmentsFromPoint(point)
			Dim supportsUpDown As Boolean = Me.SupportsUpDownAdjustmentsFromPoint(point)
			Dim resizeDirection As LayoutItemResizeDirection = If(supportsLeftRight AndAlso supportsUpDown, _
				LayoutItemResizeDirection.All, If(supportsLeftRight, _
				LayoutItemResizeDirection.HorizontalOnly, LayoutItemResizeDirection.VerticalOnly))
			Dim spanResizeAllowed As Boolean = Me.AllowSpanResize

			Dim cursor As Cursor = Me.AdjustableLayoutItem.GetAdjustableCursor(point, spanResizeAllowed, resizeDirection)

			' When the column offers no cursor, the base element's cursor is used.
			If cursor IsNot Nothing Then
				Return cursor
			End If

			Return MyBase.GetAdjustableCursor(point)


		End Function

		Public Overrides Sub OnElementAdjustmentAborted()
			' Only the column is told about the abort; the base implementation is not called.
			Me.AdjustableLayoutItem.OnElementAdjustmentAborted()
		End Sub

		Private Function GetImageUIElement(ByVal oldElements As UIElementsCollection, ByRef appData As AppearanceData) As ImageUIElement
			Dim tree As UltraTree = Me.UltraTree
			Dim image As Image = appData.GetImage(tree.ImageList)
			' No header image in the tree's image list means no image element, and
			' PositionChildElements then leaves the text area at full width.
			If image Is Nothing Then
				Return Nothing
			End If

			Dim insideRect As Rectangle = Me.RectInsideBorders
			Dim padding As Size = Me._column.Metrics.HeaderMetrics.ImagePadding

			Dim imageElement As ImageUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)
			If imageElement Is Nothing Then
				imageElement = New ImageUIElement(Me, image)
			Else
				imageElement.Image = image
			End If

			Dim imageSize As Size = Me._column.SettingsResolved.ColumnHeaderImageSize

			' Image Sizing support. 
			' Check the imageSize for 0 width or length and just return null
			If imageSize.Width = 0 OrElse imageSize.Height = 0 Then
				Return Nothing
			End If

			' Image Sizing support. if the height is less than the width then
			' don't allow the height to go less than the original aspect ratio

			Dim aspectRatio As Double = CType(imageSize.Width, Double) / CType(imageSize.Height, Double)

			' Height is capped to the inside height less top and bottom padding. With
			' ColumnHeaderImageSize 32 by 32, an inside height of 20 and padding 2, the height
			' becomes 16, and for a 32 pixel image the width below becomes 16 * 1.0 = 16.
			imageSize.Height = Math.Min(imageSize.Height, insideRect.Height - padding.Height * 2)

			' When the capped height is below the image's own height, the width is recomputed
			' from the height and the aspect ratio.
			If imageSize.Height < image.Height Then
				imageSize.Width = CInt(Math.Truncate(imageSize.Height * aspectRatio))
			End If

			Dim middle As New Point(insideRect.Left + insideRect.Width \ 2, insideRect.Top + insideRect.Height \ 2)
			' Left and Center are tested explicitly; any other HAlign places the image at the
			' right edge less padding. The vertical line below works the same way, with any VAlign
			' other than Top or Middle meaning bottom.
			Dim imageLeft As Integer = If(appData.ImageHAlign = HAlign.Left, insideRect.Left + padding.Width, If(appData.ImageHAlign = HAlign.Center, middle.X - imageSize.Width \ 2, insideRect.Right - imageSize.Width - padding.Width))
			Dim imageTop As Integer = If(appData.ImageVAlign = VAlign.Top, insideRect.Top + padding.Height, If(appData.ImageVAlign = VAlign.Middle, middle.Y - imageSize.Height \ 2, insideRect.Bottom - imageSize.Height - padding.Height))
			Dim imageRect As New Rectangle(New Point(imageLeft, imageTop), imageSize)

			imageElement.Rect = imageRect
			Dim tic As Color = tree.ImageTransparentColor
			' When the tree names a transparent color, a single color map swaps it for
			' Color.Transparent when the image is drawn.
			If tic <> Color.Transparent Then
				Dim colorMaps(0) As ColorMap
				colorMaps(0) = New ColorMap()
				colorMaps(0).NewColor = Color.Transparent
				colorMaps(0).OldColor = tic

				imageElement.ColorMaps = colorMaps
			End If

			' Scaled is set only when the final size differs from the image's natural size in
			' either dimension.
			imageElement.Scaled = (imageSize.Width <> image.Size.Width OrElse imageSize.Height <> image.Size.Height)

			Return imageElement
		End Function

		Private Function GetTextUIElement(ByVal oldElements As UIElementsCollection, ByVal containingRect As Rectangle, ByRef appData As AppearanceData) As TextUIElement
			Dim tree As UltraTree = Me.UltraTree
			Dim insideRect As Rectangle = Me.RectInsideBorders
			Dim s As ColumnSettingsResolved = Me._column.SettingsResolved
			Dim text As String = s.Text

			' Nothing or an empty string produces no text element, so the header shows only its
			' image and sort indicator.
			If text Is Nothing OrElse text.Length = 0 Then
				Return Nothing
			End If

			Dim textElement As TextUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
			If textElement Is Nothing Then
				textElement = New TextUIElement(Me, text)
			Else
				textElement.Text = text
			End If

			' The caller's rectangle is used as given; it has already been trimmed for image,
			' padding and sort indicator. Text is always multiline, and wrapping follows
			' HeaderWrapText.
			textElement.Rect = containingRect
			textElement.TextHAlign = appData.TextHAlign
			textElement.TextVAlign = appData.TextVAlign

			textElement.MultiLine = True
			textElement.WrapText = s.HeaderWrapText

			Return textElement
		End Function
	End Class
End Namespace
