Imports System.Windows.Forms
Imports System.Drawing
Imports System.Diagnostics


Namespace Infragistics.Win.UltraWinExplorerBar
	''' <summary>
	''' The main GroupArea drawing area, associated with the <see cref="GroupAreaElement"/>. Contains GroupElements.
	''' </summary>
    Public Class GroupAreaUIElement
    	Inherits Infragistics.Win.UIElement


		Private preserveChildElementsCollection As Boolean = False


		Public Sub New(ByVal parent As UIElement)
			MyBase.New(parent)
		End Sub

		Protected Overrides ReadOnly Property ClipChildren() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides ReadOnly Property ClipSelf() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

			' Appearance is left unresolved when the element is not hosted by an UltraExplorerBar.
			If Me.ExplorerBar Is Nothing Then
				Return
			End If

			Me.ExplorerBar.ResolveAppearance(appearance, requestedProps)
		End Sub

		''' <summary>
		''' For control-container groups, a group with no UI element has its container hidden. A
		''' container flagged for refresh, individually or by the bar-wide flag, is invalidated.
		''' </summary>
		Protected Overrides Sub OnAfterDraw(ByRef defaultDrawParams As UIElementDrawParams)
			For Each group As UltraExplorerBarGroup In Me.ExplorerBar.Groups
				If group.IsControlContainer Then

					Dim ui As UIElement = UltraExplorerBarUtility.GetGroupUIElement(group)

					If ui Is Nothing Then
						group.SetContainerControlVisibleStatus(False)
					End If

					If Me.ExplorerBar.AllContainerControlsNeedRefresh OrElse group.ContainerControlNeedsRefresh Then
						' Container must be a Control here; DirectCast throws otherwise.
						DirectCast(group.Container, System.Windows.Forms.Control).Invalidate()
						group.ContainerControlNeedsRefresh = False
					End If
				End If

			Next group

			' Cleared only after the loop, so the bar-wide flag reaches every container group in
			' this pass.
			Me.ExplorerBar.AllContainerControlsNeedRefresh = False
		End Sub


		'Mouse Drop down menu will pop up on Mouse Up as other context menu
		Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
			' Bitwise test, so a right click is recognised even when other buttons are held.
			' Returning True keeps the base handler from running. Design mode is excluded.
			If (e.Button And MouseButtons.Right) = MouseButtons.Right AndAlso Not Me.ExplorerBar.IsDesignMode Then
				Me.ExplorerBar.ShowOtherContextMenu()
				Return True
			End If

			Return MyBase.OnMouseUp(e)
		End Function

		Public ReadOnly Property ExplorerBar() As UltraExplorerBar
			Get
				' Nothing when the owning control is not an UltraExplorerBar.
				Return TryCast(Me.Control, UltraExplorerBar)
			End Get
		End Property


		Protected Overrides Sub PositionChildElements()
			' While an animation runs, the current child elements and their rects are left
			' untouched.
			If Me.ExplorerBar.IsAnimationActive Then
				Return
			End If

			' Captured before the clear so existing elements can be reused through
			' ExtractExistingElement instead of being reallocated.
			Dim oldElements As UIElementsCollection = Me.ChildElements
			' Recomputed on every layout; GetGroupUIElement and PositionChildElementsExplorerBar
			' both read it.
			Me.preserveChildElementsCollection = Me.ExplorerBar.IsAnimationPending AndAlso Me.ExplorerBar.IsExplorerBarStyle

			' Clear our collection.
			'
			' When scrolling, we preserve the collection so that the back buffer can be
			' maintained by our infrastructure.
			If Not Me.preserveChildElementsCollection Then
				Me.childElementsCollection = Nothing
			End If

			' With no groups, this returns after the clear, so the area ends up with no children
			' unless the collection was preserved.
			If Me.ExplorerBar.Groups.Count = 0 Then
				Return
			End If

            ' 2/6/07 BR19715
            ' Added VisibleGroupsManager property on the control.
            ' 
            ' ----------------------------------------------------------------------------------
            Dim totalWidth As Integer
            Dim usableWidth As Integer
            ' If there is horizontal room but a visible group still has no width, the cached
            ' positions are stale. One such group marks them dirty. Example: width 200 with
            ' margins 5 and 5 leaves 190, so a group of width 0 triggers it.
            For Each group As UltraExplorerBarGroup In Me.ExplorerBar.VisibleGroupsManager.VisibleGroups
                totalWidth = Me.ExplorerBar.Width
                usableWidth = totalWidth - (Me.ExplorerBar.MarginsResolved.Right + Me.ExplorerBar.MarginsResolved.Left)

                If usableWidth > 0 AndAlso group.VirtualRect.Width <= 0 Then
                    Me.ExplorerBar.VisibleGroupsManager.GroupPositionsDirty = True
                    Exit For
                End If
            Next group ' End 2/6/07 BR19715
            ' ----------------------------------------------------------------------------------


			' 3/9/06
			' Need to handle the outlook nav pane style differently.
			'
			If Me.ExplorerBar.IsExplorerBarStyle OrElse Me.ExplorerBar.IsVisualStudio2005ToolboxStyle Then
				Me.PositionChildElementsExplorerBar(oldElements)
			ElseIf Me.ExplorerBar.IsOutlookNavigationPaneStyle Then
				Me.PositionChildElementsOutlookNavigationPane(oldElements)
			Else
				Me.PositionChildElementsListbar(oldElements)
			End If

			' 5/5/05 - BR03520
			' Add a UIElement for a dropTarget in the case of two-column listbar.
			'
			If Me.ExplorerBar.isInDragOperation Then
				For j As Integer = 0 To Me.ChildElements.Count - 1
					Dim groupElement As GroupUIElement = TryCast(Me.ChildElements(j), GroupUIElement)

					If Not groupElement Is Nothing Then
						If groupElement.Group.IsDropHighlightGroup Then
							Dim hiUIElement As GroupDropHighlightUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(GroupDropHighlightUIElement), True), GroupDropHighlightUIElement)
							If hiUIElement Is Nothing Then
								hiUIElement = New GroupDropHighlightUIElement(Me, groupElement)

							Else
								hiUIElement.Initialize(groupElement)

							End If
							Me.ChildElements.Add(hiUIElement)

						End If

					End If

				Next j


			End If
		End Sub

		Private Sub PositionChildElementsExplorerBar(ByVal oldElements As UIElementsCollection)
			Dim groupInnerRect As Rectangle = Me.RectInsideBorders
			Dim bar As UltraExplorerBar = Me.ExplorerBar

			For Each group As UltraExplorerBarGroup In bar.VisibleGroupsManager.VisibleGroups
				' We will adjust this so the Y coordinate is relative to the client area of
				' the explorer bar, regardless of scroll position
				Dim groupRect As Rectangle = group.VirtualRect

				' VirtualRect is independent of scrolling. Example: Top 300, ScrollPosition 120,
				' inner top 2, top margin 4 gives Y 186.
				groupRect.Y = groupRect.Top - Me.ExplorerBar.ScrollPosition _
					 + groupInnerRect.Top + Me.ExplorerBar.MarginsResolved.Top

				' Keep groups that overlap the inner rect vertically. While the collection is
				' preserved, groups below the bottom edge are kept too, so they stay available
				' while scrolling. Groups above the top edge are always dropped.
				If (Me.preserveChildElementsCollection AndAlso groupRect.Top > groupInnerRect.Bottom) _
					OrElse (groupRect.Top <= groupInnerRect.Bottom AndAlso groupRect.Bottom >= groupInnerRect.Top) Then

					Dim groupElement As GroupUIElement = Me.GetGroupUIElement(oldElements, group)
					groupElement.Rect = groupRect

					' When the collection is preserved, oldElements is the same collection as
					' ChildElements and the element was not taken out of it, so adding it again
					' would duplicate it.
					If Not Me.ChildElements.Contains(groupElement) Then
						Me.ChildElements.Add(groupElement)
					End If
				End If
			Next group
		End Sub

		''' <summary>
		''' Two passes. The first runs top-down through the selected group; the second runs
		''' bottom-up and stops before it. Groups after the selected one are therefore placed only
		''' by the bottom-up pass. An empty VirtualRect ends either pass early.
		''' </summary>
		Private Sub PositionChildElementsListbar(ByVal oldElements As UIElementsCollection)
			Dim groupInnerRect As Rectangle = Me.RectInsideBorders
			Dim bar As UltraExplorerBar = Me.ExplorerBar

			Dim topOffset As Integer = 0
			' Office 2000 toolbox shifts every group down by one pixel.
			If Me.ExplorerBar.IsViewStyleOffice2000 AndAlso Me.ExplorerBar.Style = UltraExplorerBarStyle.Toolbox Then
				topOffset = 1
			End If

            ' 2/6/07 BR19715
            ' Added VisibleGroupsManager property on the control.
            ' 
			For Each group As UltraExplorerBarGroup In bar.VisibleGroupsManager.VisibleGroups
				Dim groupRect As Rectangle = group.VirtualRect
				' If we find a group that has no rectangle, stop the process. 
				' (The group's VirtualRect will always be assigned lazilly.)
				If groupRect = Rectangle.Empty Then
					Exit For
				End If
				' Any GroupUIElement is taken, whichever group it last showed, and re-initialized
				' for this group.
				Dim groupElement As GroupUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(GroupUIElement), True), GroupUIElement)
				If groupElement Is Nothing Then
					groupElement = New GroupUIElement(Me, group)
				Else
					groupElement.InitializeElement(group)
				End If

				groupRect.Offset(groupInnerRect.Left + Me.ExplorerBar.MarginsResolved.Left, groupInnerRect.Top + topOffset + Me.ExplorerBar.MarginsResolved.Top)
				groupElement.Rect = groupRect
				Me.ChildElements.Add(groupElement)
				If group.Selected Then
					' If we find the selected group we have to stop the positioning, because the 
					' rest will be covered.
					Exit For

				End If

			Next group


			'Draw from the bottom
			For i As Integer = bar.VisibleGroupsManager.VisibleGroups.Count - 1 To 0 Step -1
				Dim group As UltraExplorerBarGroup = TryCast(bar.VisibleGroupsManager.VisibleGroups(i), UltraExplorerBarGroup)
				Dim groupRect As Rectangle = group.VirtualRect
				' If we find a group that has no rectangle, stop the process. 
				' (The group's VirtualRect will always be assigned lazilly.)
				If groupRect = Rectangle.Empty Then
					Exit For
				End If
				' If the selected group is calculated, then stop the process. Everything that comes after will be covered.
				If group.Selected Then
					Exit For
				End If
				' Otherwise get, or create, the group element and add it to the child elements.
				Dim groupElement As GroupUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(GroupUIElement), True), GroupUIElement)
				If groupElement Is Nothing Then
					groupElement = New GroupUIElement(Me, group)
				Else
					groupElement.InitializeElement(group)
				End If

				groupRect.Offset(groupInnerRect.Left + Me.ExplorerBar.MarginsResolved.Left, groupInnerRect.Top + topOffset + Me.ExplorerBar.MarginsResolved.Top)
				groupElement.Rect = groupRect
				Me.ChildElements.Add(groupElement)
				If group.Selected Then
					' If we find the selected group we have to stop the positioning, because the 
					' rest will be covered.
					Exit For
				End If

			Next i
		End Sub

		''' <summary>
		''' Stacks vertically: the selected group area, then the splitter, then the navigation area.
		''' Example: inner top 1, top margin 2, group area height 300, splitter 6 places the
		''' splitter at Y 303 and the navigation area at Y 309.
		''' </summary>
		Private Sub PositionChildElementsOutlookNavigationPane(ByVal oldElements As UIElementsCollection)
			Dim groupInnerRect As Rectangle = Me.RectInsideBorders
			Dim bar As UltraExplorerBar = Me.ExplorerBar
			' Reused as scratch for each of the three rects.
			Dim groupRect As Rectangle = Rectangle.Empty

			' 5/18/07 NA 2007 Vol 2 - Minimize Button
			' Treat the check for selected differently since visible can now impact it.
			'
			If bar.SelectedGroup IsNot Nothing AndAlso bar.SelectedGroup.VisibleResolved Then
				Dim groupElement As GroupUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(GroupUIElement), True), GroupUIElement)
				If groupElement Is Nothing Then
					groupElement = New GroupUIElement(Me, bar.SelectedGroup)
				Else
					groupElement.InitializeElement(bar.SelectedGroup)
				End If

				groupRect = bar.SelectedGroup.VirtualRect
				groupRect.Offset(groupInnerRect.Left + bar.MarginsResolved.Left, groupInnerRect.Top + bar.MarginsResolved.Top)
				groupElement.Rect = groupRect
				Me.ChildElements.Add(groupElement)
			End If

			' First add the splitter element.
			Dim splitterElement As NavigationSplitterBarUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NavigationSplitterBarUIElement), True), NavigationSplitterBarUIElement)
			If splitterElement Is Nothing Then
				splitterElement = New NavigationSplitterBarUIElement(Me)
			End If

			' Position it's rect based on the current group element height
			groupRect = groupInnerRect
			groupRect.X += bar.MarginsResolved.Left
			groupRect.Y += bar.Metrics.NavigationPane.CurrentGroupAreaHeight + bar.MarginsResolved.Top
			groupRect.Height = bar.Metrics.NavigationPane.SplitterHeight
			groupRect.Width -= bar.MarginsResolved.Left + bar.MarginsResolved.Right

			splitterElement.Rect = groupRect
			Me.ChildElements.Add(splitterElement)

			Dim navElement As NavigationAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(NavigationAreaUIElement), True), NavigationAreaUIElement)
			If navElement Is Nothing Then
				navElement = New NavigationAreaUIElement(Me)
			End If

			groupRect = groupInnerRect
            groupRect.X += bar.MarginsResolved.Left
            groupRect.Y += bar.MarginsResolved.Top + bar.Metrics.NavigationPane.CurrentGroupAreaHeight + bar.Metrics.NavigationPane.SplitterHeight
            ' Height covers the group header area plus the overflow button area.
            groupRect.Height = bar.Metrics.NavigationPane.NavigationGroupHeaderAreaHeight + bar.Metrics.NavigationPane.NavigationOverflowButtonAreaHeight
            groupRect.Width -= bar.MarginsResolved.Left + bar.MarginsResolved.Right

			navElement.Rect = groupRect
			Me.ChildElements.Add(navElement)
		End Sub

		''' <summary>
		''' Reuses any existing scroll button and only changes its direction; the enabled state is
		''' re-verified on every call.
		''' </summary>
		Private Function GetScrollButtonUIElement(ByVal oldElements As UIElementsCollection, ByVal up As Boolean, ByVal group As UltraExplorerBarGroup) As ListbarScrollButtonUIElement
			Dim buttonElement As ListbarScrollButtonUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(ListbarScrollButtonUIElement), True), ListbarScrollButtonUIElement)
			Dim type As ScrollButton = If(up, ScrollButton.Up, ScrollButton.Down)
			If buttonElement Is Nothing Then
				buttonElement = New ListbarScrollButtonUIElement(Me, type)
			Else
				buttonElement.ScrollButtonType = type
			End If

			buttonElement.VerifyEnabledState()

			Return buttonElement
		End Function

		' The group element is retrieved from the internally stored UIElements, or else a new
		' element is allocated.
		'
		' The coordinates are set in PositionChildElementsExplorerBar, as the coordinates need to be 
		' relative to the GroupAreaUIElement's client area, including scrolling.
		'
		Friend Function GetGroupUIElement(ByVal oldElements As UIElementsCollection, ByVal group As UltraExplorerBarGroup) As GroupUIElement
			' 7/20/05 - BR04740 - Do not remove the matching UIElement when the child
			' element collection is preserved.
			Dim takeElement As Boolean = True
			' When preserving, the matching element must stay in oldElements, which is then the
			' live child collection; taking it would remove a group that is still shown.
			If Me.preserveChildElementsCollection Then
				takeElement = False
			End If

			' Matched by group context, so an element returns to the same group it showed before.
			Dim groupElement As GroupUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(GroupUIElement), takeElement, group), GroupUIElement)

			If groupElement Is Nothing Then
				groupElement = New GroupUIElement(Me, group)
			Else
				groupElement.InitializeElement(group)
			End If

			' Refreshed on every layout so a reused element follows the group's current enabled
			' state.
			groupElement.Enabled = group.EnabledResolved

			Return groupElement
		End Function
        Friend Function GetGroupUIElementAtPoint(ByVal point As Point) As GroupUIElement
            ' Points outside the control element never match. Otherwise the first GroupUIElement
            ' child containing the point wins; splitter and highlight children are skipped.
            If Not Me.ControlElement.Rect.Contains(point) Then
                Return Nothing
            End If

            Dim groupElement As GroupUIElement = Nothing
            For j As Integer = 0 To Me.ChildElements.Count - 1
                groupElement = TryCast(Me.ChildElements(j), GroupUIElement)
                If groupElement IsNot Nothing AndAlso groupElement.Rect.Contains(point) Then
                    Return groupElement
                End If
            Next
            Return Nothing
        End Function


		Friend Shared ReadOnly HORIZONTAL_COLUMN_SPACING As Integer = 8
	End Class

	' 4/22/05 BR03520
	' Reenabled this class since we need to render a special
	' uielement to show where the group will be dropped in
	' the two column layout.
	'


    Public Class GroupDropHighlightUIElement
		Inherits UIElement

		Private GroupPosition As ItemPosition = ItemPosition.Next

        'GroupAreaUIElement parent, GroupUIElement button
        Public Sub New(ByVal parent As GroupAreaUIElement, ByVal groupElement As GroupUIElement)
            MyBase.New(parent)
            Me.Initialize(groupElement)

        End Sub

		''' <summary>
		''' Sets Rect from the drop position. With no element or no DropGroup it returns early and
		''' keeps the previous Rect.
		''' </summary>
		Friend Sub Initialize(ByVal groupElement As GroupUIElement)
			' set the drop position
			'
			If groupElement Is Nothing Then
				Return
			End If

			' 12/12/06 BR18616
			' Group may also be the last selected group that's being dragged elsewhere.
			' ----------------------------------------------------------------------------------------------------
			If Nothing Is groupElement.Group.ExplorerBar.GroupDragDropInfo.DropGroup Then
				Return
			End If
			' ----------------------------------------------------------------------------------------------------

			Me.GroupPosition = groupElement.Group.ExplorerBar.GroupDragDropInfo.DropPosition
			Select Case Me.GroupPosition
				Case ItemPosition.First
					' First: a strip inside the group's top edge.
					Me.Rect = New Rectangle(groupElement.Rect.Left, groupElement.Rect.Top, groupElement.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)

					Exit Select
				Case ItemPosition.Last
					' Last: a strip inside the bottom edge. Rect.Bottom is exclusive, hence the
					' extra 1.
					Me.Rect = New Rectangle(groupElement.Rect.Left, groupElement.Rect.Bottom - 1 - ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT, groupElement.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)

					Exit Select
				Case ItemPosition.Previous
					' Previous: a strip centred on the top edge; integer division rounds the half
					' down.
					Me.Rect = New Rectangle(groupElement.Rect.Left, groupElement.Rect.Top - ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT \ 2, groupElement.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)

                    ' 9/8/06 BR15086
                    ' If the group spacing is specified, adjust accordingly.
                    '
                    If groupElement.ExplorerBar.IsExplorerBarStyle AndAlso groupElement.ExplorerBar.GroupSpacingResolved > 0 Then
                        Me.Rect = New Rectangle(Me.Rect.Left, Me.Rect.Top - groupElement.ExplorerBar.GroupSpacingResolved \ 2, Me.Rect.Width, Me.Rect.Height)
                    End If
                    ' End of 9/8/06 BR15086

					Exit Select
				Case ItemPosition.Next
                    Me.Rect = New Rectangle(groupElement.Rect.Left, groupElement.Rect.Bottom - 1 - ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT \ 2, groupElement.Rect.Width, ItemAreaInnerUIElement.DROP_HIGHLIGHT_HEIGHT)

                    ' 9/8/06 BR15086
                    ' If the group spacing is specified, adjust accordingly.
                    '
                    If groupElement.ExplorerBar.IsExplorerBarStyle AndAlso groupElement.ExplorerBar.GroupSpacingResolved > 0 Then
                        Me.Rect = New Rectangle(Me.Rect.Left, Me.Rect.Top + groupElement.ExplorerBar.GroupSpacingResolved \ 2, Me.Rect.Width, Me.Rect.Height)
                    End If
                    ' End of 9/8/06 BR15086

                    Exit Select
				Case Else
					' Any other position leaves Rect unchanged.
					Return
			End Select
		End Sub

		' Stub out drawing
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
		End Sub
	End Class
End Namespace
