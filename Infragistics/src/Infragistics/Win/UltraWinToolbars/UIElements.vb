' Builds the element tree for popup menus: the item area that stacks menu items, separators,
' scroll arrows and the more-items chevron; the image column inside each item; the scroll items;
' the separators; and the vertical side strip. Most elements reach the menu agent and toolbars
' manager through their hosting PopupControlBase, while the image column reaches them through its
' ancestor PopupMenuItemUIElement. Each layout runs in a PositionChildElements override that keeps
' the old child collection, clears it, and reuses matching old elements through
' ExtractExistingElement before creating new ones. In XP, 2003 and VS2005 styles, the item area
' and each separator paint the icon column themselves, sizing it from the agent's image size and
' metrics. Scroll items start, redirect or stop the agent's scrolling as the mouse enters and
' leaves them.
#Region "Infragistics Source Cleanup (Region)"

#Region "Using directives"
Imports System.Collections
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.Design
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Infragistics.Shared

#End Region ' Using directives

#End Region ' Infragistics Source Cleanup (Region)

Namespace Infragistics.Win.UltraWinToolbars


#Region "PopupMenuItemAreaUIElement"
	''' <summary>
	''' Child area of a popup menu that lays out the visible menu items from the agent's
	''' FirstItemIndex downward. It adds scroll items when items are scrolled off or do not fit, and
	''' a chevron when non-recently-used items are hidden.
	''' </summary>
	Public NotInheritable Class PopupMenuItemAreaUIElement
		Inherits UIElement

#Region "Private Variables"
		''' <summary>
		''' Accessible object created on the first read of AccessibilityInstance and returned on
		''' every later read.
		''' </summary>
		Private accessibilityObject As AccessibleObject

#End Region

#Region "Constructors"
		''' <summary>
		''' The agent is stored as PrimaryContext, but the MenuAgent property below reads the agent
		''' from the popup control, not from this context.
		''' </summary>
		Friend Sub New(ByVal parent As UIElement, ByVal agent As MenuAgentBase)
			MyBase.New(parent)
			Me.PrimaryContext = agent
		End Sub

#End Region

#Region "Properties.Overrides AccessibilityInstance"
		''' <summary>
		''' Lazily wraps this element in a UIElementAccessibleObject with the Grouping role, so the
		''' item area is exposed as a single group.
		''' </summary>
		Public Overrides ReadOnly Property AccessibilityInstance() As AccessibleObject
			Get
				If Me.accessibilityObject Is Nothing Then
					Me.accessibilityObject = New UIElementAccessibleObject(Me, AccessibleRole.Grouping).AccessibleObject
				End If

				Return Me.accessibilityObject
			End Get
		End Property

#End Region

#Region "Methods.Overrides DrawBackColor"
		''' <summary>
		''' After the base back color, XP, 2003 and VS2005 styles paint the icon column when images
		''' or the add/remove check column are shown. When both are shown, the check-column gradient
		''' blend is used; otherwise the plain one is used. The same column rect serves as both the
		''' gradient rect and the fill rect.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			MyBase.DrawBackColor(drawParams)

			If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
				If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then
					Dim appData As New AppearanceData()
					Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
					Me.MenuAgent.ResolveIconAreaAppearance(appData, flags, False)

					Dim imageAreaRect As Rectangle = Me.GetImageAreaRectForOfficeXP()

					If Me.MenuAgent.ShowAddRemoveCheckColumn AndAlso Me.MenuAgent.ShowImages Then
						drawParams.DrawBackColor(appData, imageAreaRect, imageAreaRect, True, Me.ToolbarsManager.CheckColumnGradientBlend)
					Else
						drawParams.DrawBackColor(appData, imageAreaRect, imageAreaRect, True, Me.ToolbarsManager.GradientBlend)
					End If
				End If
			End If
		End Sub

#End Region

#Region "Methods.Overrides DrawImageBackground"
		''' <summary>
		''' Paints the icon-area background image over the icon column in the same styles, only when
		''' the resolved icon-area appearance has an ImageBackground. Unlike DrawBackColor, this
		''' does not check ShowImages or the check column.
		''' </summary>
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
			MyBase.DrawImageBackground(drawParams)

			If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
				Dim appData As New AppearanceData()
				Dim flags As AppearancePropFlags = AppearancePropFlags.ImageBackgroundOrigin Or AppearancePropFlags.ImageBackgroundStyle Or AppearancePropFlags.ImageBackground Or AppearancePropFlags.ImageBackgroundAlpha
				Me.MenuAgent.ResolveIconAreaAppearance(appData, flags, False)

				If appData.ImageBackground IsNot Nothing Then
					Dim imageAreaRect As Rectangle = Me.GetImageAreaRectForOfficeXP()
					DrawUtility.DrawImageBackground(drawParams.Graphics, appData, Me.ToolbarsManager.AlphaBlendMode, imageAreaRect, Me.PopupControl, imageAreaRect, Nothing)
				End If
			End If
		End Sub

#End Region

#Region "Methods.Overrides InitAppearance"
		''' <summary>
		''' The whole area takes the menu-level appearance that the agent resolves.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.MenuAgent.ResolveMenuAppearance(appearance, requestedProps)
		End Sub

#End Region

#Region "Properties.Overrides IsAccessibleElement"
		Public Overrides ReadOnly Property IsAccessibleElement() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region

#Region "Properties.Friend MenuAgent"

			''' <summary>
			''' Reads the agent through PopupControl, so the element must be hosted in a
			''' PopupControlBase; with any other control, TryCast yields Nothing here.
			''' </summary>
			Friend ReadOnly Property MenuAgent() As MenuAgentBase
				Get
					Return Me.PopupControl.MenuAgent
				End Get
			End Property

#End Region

#Region "Properties.Friend PopupControl"
			Friend ReadOnly Property PopupControl() As PopupControlBase
				Get
					Return TryCast(Me.Control, PopupControlBase)
				End Get
			End Property

#End Region

#Region "Properties.Friend ToolbarsManager"

			Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
				Get
					Return Me.PopupControl.ToolbarsManager
				End Get
			End Property

#End Region

#Region "Methods.Friend GetImageAreaRectForOfficeXP"
		''' <summary>
		''' Width is image width plus left and right image padding, plus PaddingAroundMenuitem, plus
		''' 2 and the check mark width when the check column shows, plus 1. Top and bottom are then
		''' inset by PaddingAroundMenuitem. Example: image 16, image padding 2, item padding 3, no
		''' check column gives 16+4+3+1 = 24 px wide, and the height shrinks by 6.
		''' </summary>
		Friend Function GetImageAreaRectForOfficeXP() As Rectangle
			Dim imageAreaRect As Rectangle = Me.RectInsideBorders

			imageAreaRect.Width = Me.MenuAgent.ImageSize.Width + 2 * Me.MenuAgent.Metrics.MenuitemImagePaddingLeftRight
			imageAreaRect.Width += Me.MenuAgent.Metrics.PaddingAroundMenuitem

			Dim checkMarkSize As Size
			If Me.MenuAgent.ShowAddRemoveCheckColumn Then
				checkMarkSize = Me.ToolbarsManager.CheckMarkElementSize
				imageAreaRect.Width += 2 + checkMarkSize.Width
			End If

			imageAreaRect.Width += 1
			imageAreaRect.Y += Me.MenuAgent.Metrics.PaddingAroundMenuitem
			imageAreaRect.Height -= 2 * Me.MenuAgent.Metrics.PaddingAroundMenuitem

			Return imageAreaRect
		End Function

#End Region

#Region "Methods.Friend InitializeElement"
		''' <summary>
		''' Re-points PrimaryContext when an existing element is reused for a different agent.
		''' </summary>
		Friend Sub InitializeElement(ByVal agent As MenuAgentBase)
			Me.PrimaryContext = agent
		End Sub

#End Region

#Region "Methods.Overrides PositionChildElements"
		''' <summary>
		''' If FirstItemIndex is not zero, a scroll-up item goes first. A first pass then collects
		''' the items that fit, leaving room for the chevron. If any item fails to fit, a second
		''' pass re-admits the collected items while also leaving room for a scroll-down item. The
		''' chevron is anchored at the bottom last.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim itemRect As Rectangle
			Dim separatorRect As Rectangle
			Dim workRect As Rectangle = Me.RectInsideBorders
			' Old children are held here so ExtractExistingElement can reuse them, while the Add
			' calls below build the new child set.
			Dim oldElements As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			' Stacking starts one PaddingAroundMenuitem below the top inside the borders.
			Dim currentY As Integer = workRect.Top + Me.MenuAgent.Metrics.PaddingAroundMenuitem

			' Scroll up item when the first item is not shown
			If Me.MenuAgent.FirstItemIndex <> 0 Then
				' Reuses an old scroll item when one exists. InitializeElement resets its
				' direction, because the reused element may have been the scroll-down item last
				' time.
				Dim scrollUpElement As PopupMenuScrollItemUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(PopupMenuScrollItemUIElement), True), PopupMenuScrollItemUIElement)
				If scrollUpElement Is Nothing Then
					scrollUpElement = New PopupMenuScrollItemUIElement(Me, ScrollDirection.ScrollUp)
				Else
					scrollUpElement.InitializeElement(ScrollDirection.ScrollUp)
				End If

				' The scroll-up item spans the width minus PaddingAroundMenuitem on each side and
				' is MinimumScrollItemHeight tall.
				itemRect = workRect
				itemRect.X += Me.MenuAgent.Metrics.PaddingAroundMenuitem
				itemRect.Width -= 2 * Me.MenuAgent.Metrics.PaddingAroundMenuitem
				itemRect.Y = currentY
				itemRect.Height = Me.MenuAgent.Metrics.MinimumScrollItemHeight
				scrollUpElement.Rect = itemRect
				Me.ChildElements.Add(scrollUpElement)

				currentY += itemRect.Height
			End If

			Dim itemCount As Integer = 0
			Dim startY As Integer = currentY
			Dim hasHiddenItems As Boolean = False
			Dim allItemsFit As Boolean = True
			Dim elements As New ArrayList(Me.MenuAgent.MenuItems.Count)

			' This pass only decides whether any item is hidden as non-recently-used. That result
			' reserves chevron height in every fit test below.
			For index As Integer = 0 To Me.MenuAgent.MenuItems.Count - 1
				Dim menuItem As MenuItemBase = Me.MenuAgent.MenuItems(index)
				If Me.MenuAgent.HideNonRecentlyUsedItems AndAlso Not menuItem.RecentlyUsed Then
					hasHiddenItems = True
				End If
			Next

			' Items before FirstItemIndex are scrolled out above and take no space.
			For itemIndex As Integer = Me.MenuAgent.FirstItemIndex To Me.MenuAgent.MenuItems.Count - 1
				Dim item As MenuItemBase = Me.MenuAgent.MenuItems(itemIndex)

				' While HideNonRecentlyUsedItems is on, non-recently-used items are skipped and
				' take no vertical space.
				If Not Me.MenuAgent.HideNonRecentlyUsedItems OrElse item.RecentlyUsed Then
					Dim separator As PopupMenuSeparatorItemUIElement = Nothing

					' A separator precedes an item that starts a group, except for the first
					' placed item (itemCount 0), so the list never opens with a divider. Otherwise
					' separatorRect has zero height, which adds nothing to the sums below.
					If item.IsFirstInGroup AndAlso itemCount > 0 Then
						separator = CType(UIElement.ExtractExistingElement(oldElements, GetType(PopupMenuSeparatorItemUIElement), True), PopupMenuSeparatorItemUIElement)
						If separator Is Nothing Then
							separator = New PopupMenuSeparatorItemUIElement(Me)
						End If

						separatorRect = workRect
						separatorRect.Y = currentY
						separatorRect.Height = Me.MenuAgent.Metrics.MenuitemSeparatorHeight
						separator.Rect = separatorRect
					Else
						separatorRect = New Rectangle(0, 0, 0, 0)
					End If

					' Only font data is resolved, using the item's active state, so GetTextSize
					' can measure the text height.
					Dim appData As New AppearanceData()
					Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
					item.ResolveAppearance(appData, flags, item.DrawAsActive)

					Dim element As UIElement = UIElement.ExtractExistingElement(oldElements, item.GetMenuUIElementType(), True)
					element = item.GetMenuUIElement(Me)

					If element IsNot Nothing Then
						element.Enabled = item.Enabled

						itemRect = workRect
						' Each item is inset horizontally by the area padding plus its own
						' Padding.Width on both sides.
						itemRect.X = itemRect.X + (Me.MenuAgent.Metrics.PaddingAroundMenuitem + item.Padding.Width)
						itemRect.Width = itemRect.Width - 2 * (Me.MenuAgent.Metrics.PaddingAroundMenuitem + item.Padding.Width)

						Dim imageHeight As Integer = Me.MenuAgent.ImageSize.Height
						Dim checkMarkSize As Size = Size.Empty
						If Me.MenuAgent.ShowAddRemoveCheckColumn Then
							checkMarkSize = Me.ToolbarsManager.CheckMarkElementSize
						End If

						Dim textSize As Size = item.GetTextSize(appData)

						itemRect.Y = currentY + separatorRect.Height + item.Padding.Height
						' Height is the larger of text and image height, plus twice the top/bottom
						' padding and twice the border thickness, but at least the check mark
						' height. Example: text 13, image 16, padding 2, border 1 gives 16+4+2 =
						' 22; an 18 px check mark leaves it at 22.
						itemRect.Height = Math.Max(Math.Max(textSize.Height, imageHeight) + 2 * Me.MenuAgent.Metrics.MenuitemPaddingTopBottom + 2 * Me.MenuAgent.Metrics.MenuItemBorderThickness, checkMarkSize.Height)

						' Reserves the chevron height whenever any item is hidden, plus the item's
						' padding, so a placed item cannot run into the chevron.
						Dim extraHeight As Integer = If(hasHiddenItems, Me.MenuAgent.Metrics.MoreItemsChevronHeight, 0)
						extraHeight += item.Padding.Height

						' The item, its separator and the reserved height must end at or above
						' workRect.Bottom. The first item that fails sets allItemsFit to False and
						' ends the pass, so later items are not considered.
						If currentY + itemRect.Height + extraHeight + separatorRect.Height <= workRect.Bottom Then
							element.Rect = itemRect

							If separator IsNot Nothing Then
								elements.Add(separator)
							End If

							elements.Add(element)
							itemCount += 1

							' Moves past the separator, the item and its vertical padding.
							currentY += itemRect.Height + separatorRect.Height + item.Padding.Height
						Else
							allItemsFit = False
							Exit For
						End If
					End If
				End If
			Next

			' When every item fits, the collected separators and items are added in order and no
			' scroll-down item is needed.
			If allItemsFit Then
				For Each obj As Object In elements
					Me.ChildElements.Add(CType(obj, UIElement))
				Next
			Else
				' Not all items fit, so leave room for the scroll down item
				currentY = startY

				' Re-walks the collected elements from startY, now also reserving
				' MinimumScrollItemHeight below. Rects from the first pass are kept; only how many
				' elements are admitted changes.
				For elementIndex As Integer = 0 To elements.Count - 1
					Dim itemElement As UIElement = TryCast(elements(elementIndex), UIElement)
					Dim separatorHeight As Integer = 0
					Dim separatorElement As UIElement = Nothing

					If TypeOf itemElement Is PopupMenuSeparatorItemUIElement Then
						separatorHeight = itemElement.Rect.Height
						separatorElement = itemElement
						' A separator was collected immediately before its item, so the next entry
						' is that item; advancing the index pairs them, and the two are added or
						' dropped together.
						elementIndex += 1
						itemElement = TryCast(elements(elementIndex), UIElement)
					End If

					Dim reservedHeight As Integer = If(hasHiddenItems, Me.MenuAgent.Metrics.MoreItemsChevronHeight, 0)
					reservedHeight += Me.MenuAgent.Metrics.MinimumScrollItemHeight

					' The first pair that no longer fits with the scroll-down reservation ends the
					' pass, and the remaining collected elements are dropped.
					If currentY + itemElement.Rect.Height + reservedHeight + separatorHeight > workRect.Bottom Then
						Exit For
					End If

					If separatorElement IsNot Nothing Then
						Me.ChildElements.Add(separatorElement)
					End If

					Me.ChildElements.Add(itemElement)

					currentY += itemElement.Rect.Height + separatorHeight
				Next
			End If

			' The scroll-down item starts at currentY and stretches to the bottom of the area, or
			' to just above the chevron.
			If Not allItemsFit Then
				Dim scrollDownElement As PopupMenuScrollItemUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(PopupMenuScrollItemUIElement), True), PopupMenuScrollItemUIElement)
				If scrollDownElement Is Nothing Then
					scrollDownElement = New PopupMenuScrollItemUIElement(Me, ScrollDirection.ScrollDown)
				Else
					scrollDownElement.InitializeElement(ScrollDirection.ScrollDown)
				End If

				itemRect = workRect
				itemRect.X += Me.MenuAgent.Metrics.PaddingAroundMenuitem
				itemRect.Width -= 2 * Me.MenuAgent.Metrics.PaddingAroundMenuitem
				itemRect.Y = currentY

				If hasHiddenItems Then
					' With hidden items, the scroll-down item stops one border thickness above the
					' chevron band.
					Dim bottom As Integer = workRect.Bottom - Me.MenuAgent.Metrics.MoreItemsChevronHeight - Me.MenuAgent.Metrics.MenuItemBorderThickness
					itemRect.Height = bottom - itemRect.Y
				Else
					itemRect.Height = workRect.Bottom - itemRect.Y
				End If

				scrollDownElement.Rect = itemRect
				Me.ChildElements.Add(scrollDownElement)

				currentY += itemRect.Height
			ElseIf Me.MenuAgent.ScrollDirection = ScrollDirection.ScrollDown Then
				Me.MenuAgent.StopScroll()
			End If

			' Chevron for the items that are not recently used
			If hasHiddenItems Then
				' The chevron is anchored to the bottom regardless of currentY. Example: bottom
				' 300, chevron height 12, border 1 gives Y 286 and height 14.
				Dim chevronElement As PopupMenuChevronItemUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(PopupMenuChevronItemUIElement), True), PopupMenuChevronItemUIElement)
				If chevronElement Is Nothing Then
					chevronElement = New PopupMenuChevronItemUIElement(Me)
				End If

				itemRect = workRect
				itemRect.X += Me.MenuAgent.Metrics.PaddingAroundMenuitem
				itemRect.Width -= 2 * Me.MenuAgent.Metrics.PaddingAroundMenuitem
				itemRect.Y = workRect.Bottom - Me.MenuAgent.Metrics.MoreItemsChevronHeight - 2 * Me.MenuAgent.Metrics.MenuItemBorderThickness
				itemRect.Height = Me.MenuAgent.Metrics.MoreItemsChevronHeight + 2 * Me.MenuAgent.Metrics.MenuItemBorderThickness
				chevronElement.Rect = itemRect
				Me.ChildElements.Add(chevronElement)
			End If
		End Sub

#End Region

		End Class

#End Region

#Region "PopupMenuItemImageAreaUIElement"
	''' <summary>
	''' Image column inside a popup menu item that shows either a check mark or the item's image. It
	''' reaches the menu item and the manager through its ancestor PopupMenuItemUIElement.
	''' </summary>
	Public Class PopupMenuItemImageAreaUIElement
		Inherits UIElement

#Region "Constructors"
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#End Region

#Region "Properties.Overrides BorderStyle"
		''' <summary>
		''' No border of its own; pressed or active borders are set on the child image element
		''' instead.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Return UIElementBorderStyle.None
			End Get
		End Property

#End Region

#Region "Methods.Overrides DrawBackColor"
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' Only active or pressed items get custom painting; all other items use the base back
			' color.
			If Not Me.MenuItem.DrawAsActive AndAlso Not Me.MenuItem.DrawAsPressed Then
				MyBase.DrawBackColor(drawParams)
				Return
			End If

			Dim appData As New AppearanceData()
			Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle

			' Pressed items get a 50 percent hatch with a white second color and no gradient.
			' Those flags are cleared from the request, so ResolveAppearance is not asked for them
			' and the presets stand.
			If Me.MenuItem.DrawAsPressed Then
				appData.BackHatchStyle = BackHatchStyle.Percent50
				appData.BackColor2 = Color.White
				appData.BackGradientStyle = GradientStyle.None
				flags = flags And Not (AppearancePropFlags.BackColor2 Or AppearancePropFlags.BackGradientStyle Or AppearancePropFlags.BackHatchStyle)
			End If

			Me.MenuItem.ResolveAppearance(appData, flags, False)

			Dim backRect As Rectangle = Me.Rect
			' Inflate(1, 1) grows the rect by one pixel on each side: 20x20 at (5,5) becomes 22x22
			' at (4,4). The parent's inside rect is passed as the gradient rect.
			backRect.Inflate(1, 1)

			Dim manager As UltraToolbarsManager = Me.ToolbarsManager
			drawParams.DrawBackColor(appData, Me.Parent.RectInsideBorders, backRect, True)
		End Sub

#End Region

#Region "Methods.Overrides InitAppearance"
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.MenuItem.ResolveAppearance(appearance, requestedProps, False)
		End Sub

#End Region

#Region "Properties.Friend MenuItem"
		''' <summary>
		''' Nothing when there is no PopupMenuItemUIElement ancestor. The methods of this class
		''' dereference it directly, so the element must sit inside such an item.
		''' </summary>
		Friend ReadOnly Property MenuItem() As MenuItemBase
			Get
				Dim item As PopupMenuItemUIElement = TryCast(Me.GetAncestor(GetType(PopupMenuItemUIElement)), PopupMenuItemUIElement)
				If Not item Is Nothing Then
					Return item.MenuItem
				End If

				Return Nothing
			End Get
		End Property

#End Region

#Region "Properties.Friend ToolbarsManager"
		Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Dim item As PopupMenuItemUIElement = TryCast(Me.GetAncestor(GetType(PopupMenuItemUIElement)), PopupMenuItemUIElement)
				If Not item Is Nothing Then
					Return item.ToolbarsManager
				End If

				Return Nothing
			End Get
		End Property

#End Region

#Region "Methods.Overrides PositionChildElements"
		Protected Overrides Sub PositionChildElements()
			Dim imageRect As Rectangle
			Dim oldElements As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			' Items that show state with a check mark get a check mark child only while
			' DrawAsPressed, and no image in either case.
			If Me.MenuItem.DrawStateUsingCheckmark Then
				If Me.MenuItem.DrawAsPressed Then
					Dim checkMark As CheckMarkUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(CheckMarkUIElement), True), CheckMarkUIElement)
					If checkMark Is Nothing Then
						checkMark = New CheckMarkUIElement(Me, Me.ToolbarsManager)
					End If

					checkMark.Initialize(Me.MenuItem.DrawAsActive)

					imageRect = Me.RectInsideBorders
					Dim imageSize As Size = Me.MenuItem.MenuAgent.ImageSize
					imageRect.Height = imageSize.Height
					imageRect.Width = imageSize.Width
					' Centers the image-size box with integer division: a 24 px wide inside rect
					' and a 16 px image give X += 4.
					imageRect.X = imageRect.X + (Me.RectInsideBorders.Width - imageRect.Width) \ 2
					imageRect.Y = imageRect.Y + (Me.RectInsideBorders.Height - imageRect.Height) \ 2

					' Without the add/remove check column, an active or pressed item grows the box
					' by one pixel on each side.
					If (Me.MenuItem.DrawAsActive AndAlso Not Me.MenuItem.MenuAgent.ShowAddRemoveCheckColumn) OrElse (Me.MenuItem.DrawAsPressed AndAlso Not Me.MenuItem.MenuAgent.ShowAddRemoveCheckColumn) Then
						imageRect.Inflate(1, 1)
					End If

					checkMark.Rect = imageRect
					Me.ChildElements.Add(checkMark)
				End If
			ElseIf Me.MenuItem.DisplayImage Then
				Dim appData As New AppearanceData()
				Dim flags As AppearancePropFlags = AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image
				Me.MenuItem.ResolveAppearance(appData, flags, Me.MenuItem.DrawAsActive)

				If appData.Image IsNot Nothing Then
					' The image is fetched through the item's ImageList; if it comes back Nothing,
					' no image element is added.
					Dim menuImage As Image = appData.GetImage(Me.MenuItem.ImageList)

					If menuImage IsNot Nothing Then
						Dim imageElement As ImageUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)
						If imageElement Is Nothing Then
							imageElement = New ImageUIElement(Me, menuImage)
						Else
							imageElement.Image = menuImage
						End If

						' Without the check column, a pressed item gets InsetSoft and an active
						' item gets RaisedSoft, with pressed taking priority when both apply. With
						' the check column, there is no border.
						If Me.MenuItem.DrawAsPressed AndAlso Not Me.MenuItem.MenuAgent.ShowAddRemoveCheckColumn Then
							imageElement.SetBorderStyle(UIElementBorderStyle.InsetSoft)
						ElseIf Me.MenuItem.DrawAsActive AndAlso Not Me.MenuItem.MenuAgent.ShowAddRemoveCheckColumn Then
							imageElement.SetBorderStyle(UIElementBorderStyle.RaisedSoft)
						Else
							imageElement.SetBorderStyle(UIElementBorderStyle.None)
						End If

						' The manager decides scaling by comparing the real image size with the
						' agent's ImageBaseSize.
						imageElement.Scaled = Me.ToolbarsManager.ShouldScaleImage(menuImage.Size, Me.MenuItem.MenuAgent.ImageBaseSize)

						If Me.MenuItem.Tool IsNot Nothing Then
							' A color remap table is applied only when the item has a Tool.
							imageElement.ColorMaps = Me.MenuItem.Tool.GetColorRemapTable(appData.Image, False)
						End If

						imageRect = Me.RectInsideBorders
						Dim imageSize As Size = Me.MenuItem.MenuAgent.ImageSize
						imageRect.Height = imageSize.Height
						imageRect.Width = imageSize.Width
						imageRect.X = imageRect.X + (Me.RectInsideBorders.Width - imageRect.Width) \ 2
						imageRect.Y = imageRect.Y + (Me.RectInsideBorders.Height - imageRect.Height) \ 2

						If (Me.MenuItem.DrawAsActive AndAlso Not Me.MenuItem.MenuAgent.ShowAddRemoveCheckColumn) OrElse (Me.MenuItem.DrawAsPressed AndAlso Not Me.MenuItem.MenuAgent.ShowAddRemoveCheckColumn) Then
							imageRect.Inflate(1, 1)
						End If

						imageElement.CenterImage = True
						imageElement.Rect = imageRect
						Me.ChildElements.Add(imageElement)
					End If
				End If
			End If
		End Sub

#End Region

	End Class

#End Region

#Region "PopupMenuScrollItemUIElement"
	''' <summary>
	''' Scroll arrow item placed at the top or bottom of the item area; hovering over it drives the
	''' agent's scrolling.
	''' </summary>
	Public Class PopupMenuScrollItemUIElement
		Inherits PopupMenuSpecialItemUIElement

#Region "Private Variables"
		''' <summary>
		''' Direction this element scrolls, set by the constructor or by InitializeElement when the
		''' element is reused.
		''' </summary>
		Private currentScrollDirection As ScrollDirection = ScrollDirection.ScrollNone

#End Region

#Region "Constructors"

		Friend Sub New(ByVal parent As UIElement, ByVal direction As ScrollDirection)
			MyBase.New(parent)

			Me.currentScrollDirection = direction
		End Sub

#End Region

#Region "Methods.Overrides InitAppearance"
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			MyBase.InitAppearance(appearance, requestedProps)
		End Sub

#End Region

#Region "Methods.Overrides OnMouseEnter"
		Protected Overrides Sub OnMouseEnter()
			MyBase.OnMouseEnter()

			' An idle agent is started. An agent that is already scrolling just switches
			' direction, so moving between the two scroll items does not restart scrolling.
			If Me.MenuAgent.ScrollDirection = ScrollDirection.ScrollNone Then
				Me.MenuAgent.StartScroll(Me.currentScrollDirection)
			Else
				Me.MenuAgent.ScrollDirection = Me.currentScrollDirection
			End If
		End Sub

#End Region

#Region "Methods.Overrides OnMouseLeave"
		Protected Overrides Sub OnMouseLeave()
			MyBase.OnMouseLeave()

			' Leaving pauses scrolling by clearing the direction. Stopping outright happens in the
			' item area's layout.
			Me.MenuAgent.ScrollDirection = ScrollDirection.ScrollNone
		End Sub

#End Region

#Region "Methods.Protected Overrides GetImageElement"
		''' <summary>
		''' Centers the arrow horizontally. An up arrow is centered in the top
		''' MinimumScrollItemHeight band; a down arrow sits in the bottom band, with its rect
		''' extending to the bottom. Example: parent 0..40, band 16, arrow 8 gives up Y 4 height 8,
		''' and down Y 40-8-4 = 28 height 12.
		''' </summary>
		Protected Friend Overrides Function GetImageElement(ByVal oldElements As UIElementsCollection, ByVal rectParent As Rectangle) As ImageUIElementBase
			Dim appData As New AppearanceData()
			Dim flags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor
			Me.InitAppearance(appData, flags)

			Dim orientation As ArrowUIElement.ArrowOrientation
			' Any direction other than ScrollUp, including ScrollNone, produces a down arrow.
			If Me.currentScrollDirection = ScrollDirection.ScrollUp Then
				orientation = ArrowUIElement.ArrowOrientation.Up
			Else
				orientation = ArrowUIElement.ArrowOrientation.Down
			End If

			Dim arrowElement As ArrowUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ArrowUIElement), True), ArrowUIElement)
			If arrowElement Is Nothing Then
				arrowElement = New ArrowUIElement(Me, Me.ToolbarsManager, orientation, ArrowUIElement.ArrowSize.Medium)
			Else
				arrowElement.Initialize(orientation, ArrowUIElement.ArrowSize.Medium)
			End If

			Dim arrowImage As Image = arrowElement.Image
			Dim arrowRect As Rectangle = rectParent

			arrowRect.X = arrowRect.X + (arrowRect.Width - arrowImage.Size.Width) \ 2
			arrowRect.Width = arrowImage.Size.Width

			If Me.currentScrollDirection = ScrollDirection.ScrollUp Then
				arrowRect.Y = arrowRect.Y + (Me.ToolbarsManager.Metrics.MinimumScrollItemHeight - arrowImage.Size.Height) \ 2
				arrowRect.Height = arrowImage.Size.Height
			Else
				arrowRect.Y = rectParent.Bottom - arrowImage.Size.Height - (Me.ToolbarsManager.Metrics.MinimumScrollItemHeight - arrowImage.Size.Height) \ 2
				arrowRect.Height = rectParent.Bottom - arrowRect.Y
			End If

			arrowElement.Rect = arrowRect

			Return arrowElement
		End Function

#End Region

#Region "Methods.Friend InitializeElement"

		Friend Sub InitializeElement(ByVal direction As ScrollDirection)
			Me.currentScrollDirection = direction
		End Sub	 ' InitializeElement

#End Region

#Region "Properties.Protected Overrides DrawAsActive"
		''' <summary>
		''' Returning False keeps a scroll item from being painted in the active state.
		''' </summary>
		Protected Friend Overrides ReadOnly Property DrawAsActive() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region

#Region "Methods.Overrides PositionChildElements"
		Protected Overrides Sub PositionChildElements()
			MyBase.PositionChildElements()
		End Sub

#End Region

	End Class

#End Region

#Region "PopupMenuSeparatorItemUIElement"
	''' <summary>
	''' Divider drawn between groups of a popup menu. In XP, 2003 and VS2005 styles, it also paints
	''' its own slice of the icon column, so the column continues across the separator.
	''' </summary>
	Public Class PopupMenuSeparatorItemUIElement
		Inherits UIElement

		' An 'empty' element with no text or graphic, only a divider, used for separating
		' groups of items.
#Region "Constructors"
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#End Region

#Region "Methods.Overrides DrawBackColor"
		''' <summary>
		''' The gradient rect is the parent's inside rect, narrowed to the icon column width plus
		''' PaddingAroundMenuitem, and the fill is this separator's icon column. The blend follows
		''' the same rule as the item area.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			MyBase.DrawBackColor(drawParams)

			If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
				If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then
					Dim imageAreaRect As Rectangle = Me.GetImageAreaRectForOfficeXP()

					Dim appData As New AppearanceData()
					Dim flags As AppearancePropFlags = AppearancePropFlags.AllRender
					Me.MenuAgent.ResolveIconAreaAppearance(appData, flags, False)

					Dim backRect As Rectangle = Me.Parent.RectInsideBorders
					backRect.Width = imageAreaRect.Width + Me.MenuAgent.Metrics.PaddingAroundMenuitem

					If Me.MenuAgent.ShowAddRemoveCheckColumn AndAlso Me.MenuAgent.ShowImages Then
						drawParams.DrawBackColor(appData, backRect, imageAreaRect, True, Me.ToolbarsManager.CheckColumnGradientBlend)
					Else
						drawParams.DrawBackColor(appData, backRect, imageAreaRect, True, Me.ToolbarsManager.GradientBlend)
					End If
				End If
			End If
		End Sub

#End Region

#Region "Methods.Overrides DrawForeground"
		''' <summary>
		''' XP-family styles draw one line one pixel below the top, ending at Right - 1. The line
		''' starts right of the icon column when one is shown, and otherwise at X + 1. Other styles
		''' draw an etched pair instead: a dark line four pixels down with a light line just below
		''' it, both inset by MenuitemSeparatorPaddingLeftRight2000.
		''' </summary>
		Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
			Dim workRect As Rectangle = Me.RectInsideBorders

			If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
				Dim textAreaRect As Rectangle = Me.RectInsideBorders
				Dim startPoint As Point = Point.Empty
				Dim endPoint As Point = Point.Empty

				If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then
					Dim imageRect As Rectangle = Me.MenuAgent.GetImageRect(Me, False)
					' The line starts after the agent's image rect plus the text left padding,
					' plus twice the image padding when images are shown.
					textAreaRect.Width = imageRect.Right - textAreaRect.Left + Me.MenuAgent.Metrics.MenuitemTextPaddingLeft

					If Me.MenuAgent.ShowImages Then
						textAreaRect.Width += 2 * Me.MenuAgent.Metrics.MenuitemImagePaddingLeftRight
					End If

					startPoint.X = textAreaRect.Right
					endPoint.X = workRect.Right - 1
				Else
					startPoint.X = workRect.X + 1
					endPoint.X = workRect.Right - 1
				End If

				startPoint.Y = workRect.Y + 1
				endPoint.Y = startPoint.Y

				Dim separatorPen As Pen
				' OfficeXP darkens the system control color by 35; the other XP-family styles use
				' the MS color table's SeparatorDark.
				If Me.ToolbarsManager.Style = ToolbarStyle.OfficeXP Then
					separatorPen = drawParams.GetPen(DrawCache.PenType.Solid, UltraToolbarsManager.DarkenColor(SystemColors.Control, 35))
				Else
					separatorPen = drawParams.GetPen(DrawCache.PenType.Solid, Me.ToolbarsManager.MSColors.SeparatorDark)
				End If

				drawParams.Graphics.DrawLine(separatorPen, startPoint, endPoint)
				Return
			End If

			Dim lineX As Integer = workRect.X + Me.MenuAgent.Metrics.MenuitemSeparatorPaddingLeftRight2000
			Dim lineY As Integer = Me.RectInsideBorders.Y + 4

			drawParams.Graphics.DrawLine(drawParams.GetPen(DrawCache.PenType.ControlDark, SystemColors.ControlDark), New Point(lineX, lineY), New Point(workRect.Right - Me.MenuAgent.Metrics.MenuitemSeparatorPaddingLeftRight2000, lineY))
			drawParams.Graphics.DrawLine(drawParams.GetPen(DrawCache.PenType.ControlLightLight, SystemColors.ControlLightLight), New Point(lineX, lineY + 1), New Point(workRect.Right - Me.MenuAgent.Metrics.MenuitemSeparatorPaddingLeftRight2000, lineY + 1))
		End Sub

#End Region

#Region "Methods.Overrides DrawImageBackground"
		''' <summary>
		''' Same icon-column background image as the item area, but only when images or the check
		''' column are shown, and clipped to this separator's slice of the column.
		''' </summary>
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
			MyBase.DrawImageBackground(drawParams)

			If Me.ToolbarsManager.IsXpOr2003OrVS2005Style Then
				If Me.MenuAgent.ShowImages OrElse Me.MenuAgent.ShowAddRemoveCheckColumn Then
					Dim appData As New AppearanceData()
					Dim flags As AppearancePropFlags = AppearancePropFlags.ImageBackgroundOrigin Or AppearancePropFlags.ImageBackgroundStyle Or AppearancePropFlags.ImageBackground Or AppearancePropFlags.ImageBackgroundAlpha
					Me.MenuAgent.ResolveIconAreaAppearance(appData, flags, False)

					If appData.ImageBackground IsNot Nothing Then
						Dim imageAreaRect As Rectangle = Me.GetImageAreaRectForOfficeXP()
						Dim backRect As Rectangle = Me.Parent.RectInsideBorders
						backRect.Width = imageAreaRect.Width + Me.MenuAgent.Metrics.PaddingAroundMenuitem

						DrawUtility.DrawImageBackground(drawParams.Graphics, appData, Me.ToolbarsManager.AlphaBlendMode, imageAreaRect, Me.PopupControlBase, backRect, Nothing)
					End If
				End If
			End If
		End Sub

#End Region

#Region "Methods.Overrides InitAppearance"
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.MenuAgent.ResolveMenuAppearance(appearance, requestedProps)
		End Sub

#End Region

#Region "Properties.Friend MenuAgent"
		Friend ReadOnly Property MenuAgent() As MenuAgentBase
			Get
				Return Me.PopupControlBase.MenuAgent
			End Get
		End Property

#End Region

#Region "Properties.Friend PopupControlBase"
		Friend ReadOnly Property PopupControlBase() As PopupControlBase
			Get
				' CType throws InvalidCastException when the control is not a PopupControlBase,
				' unlike the TryCast in the item area.
				Return CType(Me.Control, PopupControlBase)
			End Get
		End Property

#End Region

#Region "Properties.Friend ToolbarsManager"
		Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return Me.PopupControlBase.ToolbarsManager
			End Get
		End Property

#End Region

#Region "Methods.Private GetImageAreaRectForOfficeXP"
		''' <summary>
		''' Measures from this element's left edge, using Rect rather than RectInsideBorders, to the
		''' right edge of the agent's image rect. Twice the image padding is added when images are
		''' shown.
		''' </summary>
		Private Function GetImageAreaRectForOfficeXP() As Rectangle
			Dim imageAreaRect As Rectangle = Me.Rect

			imageAreaRect.Width = Me.MenuAgent.GetImageRect(Me, False).Right - imageAreaRect.Left

			If Me.MenuAgent.ShowImages Then
				imageAreaRect.Width += 2 * Me.MenuAgent.Metrics.MenuitemImagePaddingLeftRight
			End If

			Return imageAreaRect
		End Function

#End Region

#Region "Methods.Overrides PositionChildElements"
		''' <summary>
		''' A separator has no children; the empty override keeps it that way.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
		End Sub

#End Region

	End Class

#End Region

#Region "PopupMenuSideStripUIElement"
	''' <summary>
	''' Vertical strip along the side of a popup menu, showing rotated text and an optional image
	''' aligned by the resolved appearance.
	''' </summary>
	Public Class PopupMenuSideStripUIElement
		Inherits UIElement

#Region "Constructors"
		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

#End Region

#Region "Methods.Overrides DrawBorders"
		''' <summary>
		''' Empty override, so the strip draws no borders.
		''' </summary>
		Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
		End Sub

#End Region

#Region "Methods.Overrides InitAppearance"
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Me.MenuAgent.ResolveSideStripAppearance(appearance, requestedProps)
		End Sub

#End Region

#Region "Properties.Friend MenuAgent"
		Friend ReadOnly Property MenuAgent() As MenuAgentBase
			Get
				Return Me.PopupControl.MenuAgent
			End Get
		End Property

#End Region

#Region "Properties.Friend PopupControl"
		Friend ReadOnly Property PopupControl() As PopupControlBase
			Get
				Return CType(Me.Control, PopupControlBase)
			End Get
		End Property

#End Region

#Region "Properties.Friend ToolbarsManager"
		Friend ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				Return Me.PopupControl.ToolbarsManager
			End Get
		End Property

#End Region

#Region "Methods.Overrides PositionChildElements"
		''' <summary>
		''' The text starts with the full inside rect. The image is clamped to the inside size,
		''' placed by ImageVAlign and ImageHAlign with SideStripImagePadding, and the text is
		''' shortened when both share the top or the bottom.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim textRect As Rectangle = New Rectangle(0, 0, 0, 0)
			Dim imageRect As Rectangle = New Rectangle(0, 0, 0, 0)
			Dim imagePadding As Integer = Me.MenuAgent.SideStripImagePadding
			Dim oldElements As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			Dim textElement As TextUIElement = Nothing
			Dim imageElement As ImageUIElement = Nothing

			Dim appData As New AppearanceData()
			Dim flags As AppearancePropFlags = AppearancePropFlags.FontName Or AppearancePropFlags.TextHAlign Or AppearancePropFlags.TextVAlign Or AppearancePropFlags.ImageHAlign Or AppearancePropFlags.ImageVAlign Or AppearancePropFlags.Image Or AppearancePropFlags.FontBold Or AppearancePropFlags.FontItalic Or AppearancePropFlags.FontUnderline Or AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontSize
			Me.InitAppearance(appData, flags)

			textElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
			If textElement Is Nothing Then
				textElement = New TextUIElement(Me, Me.MenuAgent.SideStripText)
			Else
				textElement.Text = Me.MenuAgent.SideStripText
			End If

			' Both flags are set on every layout, so a reused text element is also drawn vertical
			' and rotated.
			textElement.Vertical = True
			textElement.Rotated = True

			Dim sideStripImage As Image = Nothing
			If appData.Image IsNot Nothing Then
				sideStripImage = appData.GetImage(Me.MenuAgent.ImageList)

				If sideStripImage IsNot Nothing Then
					imageElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ImageUIElement), True), ImageUIElement)
					If imageElement Is Nothing Then
						imageElement = New ImageUIElement(Me, sideStripImage)
					Else
						imageElement.Image = sideStripImage
					End If

					' Transparency is applied through the manager's color map table for the
					' resolved image.
					imageElement.ColorMaps = Me.ToolbarsManager.GetTransparentColorMapTable(appData.Image, False)
				End If
			End If

			textRect = Me.RectInsideBorders

			If sideStripImage IsNot Nothing Then
				imageRect = Me.RectInsideBorders
				' The image is clamped so it never exceeds the inside rect in either dimension.
				imageRect.Width = Math.Min(sideStripImage.Width, Me.RectInsideBorders.Width)
				imageRect.Height = Math.Min(sideStripImage.Height, Me.RectInsideBorders.Height)

				Dim offset As Integer = 0

				Select Case appData.ImageVAlign
					Case VAlign.Top
						' Top: the image moves down by the padding, and top-aligned text starts
						' one padding below the image. Example: top 0, image 32, padding 4 gives
						' image 4..36, offset 40, so the text starts at 40 and loses 40 px of
						' height.
						imageRect.Offset(0, imagePadding)
						If appData.TextVAlign = VAlign.Top Then
							offset = imageRect.Bottom + imagePadding - textRect.Top
							textRect.Y += offset
							textRect.Height -= offset
						End If
					Case VAlign.Middle
						' Middle centers only a shorter image, using its unclamped height; a
						' taller one stays at the top.
						If sideStripImage.Height < Me.RectInsideBorders.Height Then
							imageRect.Y = imageRect.Y + (Me.RectInsideBorders.Height - sideStripImage.Height) \ 2
						End If
					Case VAlign.Default, VAlign.Bottom
						' Default and Bottom place the image one padding above the bottom.
						' Bottom-aligned text loses height down to one padding above it. Example:
						' inside 0..200, image 32, padding 4 gives image Y 164, offset 40, so the
						' text ends at 160.
						imageRect.Y = Me.RectInsideBorders.Bottom - imageRect.Height - imagePadding
						If appData.TextVAlign = VAlign.Bottom Then
							offset = textRect.Bottom - imageRect.Top + imagePadding
							textRect.Height -= offset
						End If
				End Select

				Select Case appData.ImageHAlign
					Case HAlign.Left
						' Left: offset by the padding from the inside left edge.
						imageRect.Offset(imagePadding, 0)
					Case HAlign.Default, HAlign.Center
						' Default and Center center only an image narrower than the strip; a wider
						' one stays left.
						If sideStripImage.Width < Me.RectInsideBorders.Width Then
							imageRect.X = imageRect.X + (Me.RectInsideBorders.Width - sideStripImage.Width) \ 2
						End If
					Case HAlign.Right
						' Right: the image's right edge sits one padding inside the strip's right
						' edge.
						imageRect.X = Me.RectInsideBorders.Right - (imageRect.Width + imagePadding)
				End Select
			End If

			textElement.Rect = textRect

			If imageElement IsNot Nothing Then
				imageElement.Rect = imageRect
			End If

			' The text element is always added, even when SideStripText is empty. The image
			' follows it only when one was created.
			Me.ChildElements.Add(textElement)

			If imageElement IsNot Nothing Then
				Me.ChildElements.Add(imageElement)
			End If
		End Sub

#End Region

	End Class
#End Region
End Namespace
