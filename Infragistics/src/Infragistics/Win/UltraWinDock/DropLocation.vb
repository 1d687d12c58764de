Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinTabs

Namespace Infragistics.Win.UltraWinDock

	''' <summary>
	''' Computes and applies a pane drop. HitTest fills the drop info and outline rectangle from the
	''' current mouse state, and ProcessDrop applies the last result.
	''' </summary>
	Friend Class DropLocation

		''' <summary>
		''' The offsets are fractions of the pane size that GetFloatRect uses to keep the grab point
		''' under the cursor.
		''' </summary>
		Friend Sub New(ByVal dragPane As DockablePaneBase, ByVal offsetX As Decimal, ByVal offsetY As Decimal)
			Me._dragPane = dragPane
			Me._dockManager = dragPane.Manager
			Me.offsetX = offsetX
			Me.offsetY = offsetY
		End Sub

		Friend ReadOnly Property IsValidDropLocation() As Boolean
			Get
				Return _dropInfo.IsValidLocation
			End Get
		End Property

		Private ReadOnly Property IsControlKeyDown() As Boolean
			Get
				Return (Control.ModifierKeys And Keys.Control) <> 0
			End Get
		End Property

		Private ReadOnly Property DockManager() As UltraDockManager
			Get
				Return _dockManager
			End Get
		End Property

		Private ReadOnly Property CurrentDockAreaIndex() As Integer
			Get
				If Not (DockManager Is Nothing) AndAlso Not (Me.DragPane Is Nothing) Then
					Return Me.DockManager.DockAreas.IndexOf(Me.DragPane.DockAreaPane)
				End If
				Return 0
			End Get
		End Property

		Private ReadOnly Property IsFloating() As Boolean
			Get
				Return Me.DragPane.DockedState = DockedState.Floating
			End Get
		End Property

		Friend ReadOnly Property DragPane() As DockablePaneBase
			Get
				Return _dragPane
			End Get
		End Property

		Friend ReadOnly Property DisplayRect() As Rectangle
			Get
				Return Me.dropRect
			End Get
		End Property

		Friend ReadOnly Property TabLocation() As Location
			Get
				Return Me._tabLocation
			End Get
		End Property

		Private Sub InitializeNewDockAreaDropInfo(ByVal newLocation As DockedLocation, ByVal newIndex As Integer)
			Me._dropInfo.DockLocation = newLocation
			Me._dropInfo.PaneIndex = newIndex
			' Only a floating dock area dropped as floating is a plain window move. Everything
			' else builds a new dock area.
			If Me.IsFloating AndAlso newLocation = DockedLocation.Floating AndAlso TypeOf Me.DragPane Is DockAreaPane Then
				Me._dropInfo.DockType = DockChangeType.FloatingWindowReposition
			Else
				Me._dropInfo.DockType = DockChangeType.NewDockArea
			End If
		End Sub

		Private Function InitializDropInfoFromElement(ByVal element As UIElement) As Boolean

			If element Is Nothing Then
				Return False
			End If

			Dim draggedPane As DockablePaneBase = Me.DragPane

			If TypeOf element Is WindowDockingAreaSplitterUIElement Then

				Dim paneByLocation As DockAreaPane = TryCast(element.GetContext(GetType(DockAreaPane), True), DockAreaPane)

				' dock after this dock area
				Dim dockLocation As DockedLocation = paneByLocation.DockedLocation
				' Adding 1 inserts the new dock area after the one owning the splitter.
				Dim newIndex As Integer = Me.DockManager.DockAreas.IndexOf(paneByLocation) + 1
				Me.InitializeNewDockAreaDropInfo(dockLocation, newIndex)

			ElseIf TypeOf element Is PaneCaptionUIElement Then

				' If they pointed at another tab then want to add as a sibling
				' to the tab group that contains that pane
				Dim pane As DockablePaneBase = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)

				' Ensure that we consider the pane style of the drop window
				If TypeOf pane Is DockableGroupPane Then
					Dim group As DockableGroupPane = TryCast(pane, DockableGroupPane)
					' AllowDockAsTab is only checked when the pane comes from a different group.
					' Reordering inside its own group is always allowed.
					If Me._dragPane.Parent IsNot group Then
						If Me._dragPane.SettingsResolved.AllowDockAsTab = DefaultableBoolean.False Then
							Return False
						End If
					End If

					Select Case group.ChildPaneStyle
						Case ChildPaneStyle.VerticalSplit, ChildPaneStyle.HorizontalSplit, ChildPaneStyle.SlidingGroup
							' If a pane is dropped onto the caption of a split or sliding group,
							' it goes into a new tab group with that group
							Me.InitializeNewGroupPane(group.Parent, ChildPaneStyle.TabGroup, group, False)
						Case ChildPaneStyle.TabGroup
							Me.InitializeNewChildPane(group, group.Panes.Count)
					End Select
					Return True
				Else
					If Me._dragPane.SettingsResolved.AllowDockAsTab = DefaultableBoolean.False Then
						Return False
					End If

					' dock as tab to the dropped on pane
					Me.InitializeNewGroupPane(pane.Parent, ChildPaneStyle.TabGroup, pane, False)
				End If

			ElseIf TypeOf element Is PaneSlidingGroupUIElement Then

				Dim pane As DockablePaneBase = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
				Dim parent As DockableGroupPane = pane.Parent
				Dim newIndex As Integer = parent.Panes.IndexOf(pane)
				' If the drag pane is a sliding pane contained in the same group
				' as the droppane, account for the fact that removing
				' the drop pane will result in all panes after it moving up an index
				If parent Is draggedPane.Parent Then
					' An equal index means the target is the drag pane's own slot, so the drop
					' goes after it.
					Dim dragIndex As Integer = parent.Panes.IndexOf(draggedPane)
					If newIndex = dragIndex Then
						newIndex += 1
					End If
				End If
				Me.InitializeNewChildPane(parent, newIndex)
			ElseIf TypeOf element Is PaneSplitterUIElement Then

				' If they are over the splitter, dock at the position of the pane after the splitter
				With CType(element, PaneSplitterUIElement)
					Dim group As DockableGroupPane = .GroupPane

					' Using the pane after the splitter puts the drop between the two panes.
					Me.InitializeNewChildPane(group, group.Panes.IndexOf(.PaneAfter))

				End With

			ElseIf TypeOf element Is TabItemUIElement OrElse TypeOf element Is TabItemButtonUIElement Then

				'  If they pointed at another tab then want to add as sibling to that tab's
				' group 
				Dim pane As DockablePaneBase = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)
				Dim parent As DockableGroupPane = pane.Parent
				Me._dropInfo.PaneStyle = ChildPaneStyle.TabGroup

				Dim newIndex As Integer = parent.Panes.IndexOf(pane)

				' If the drag pane is a tabpane contained in the same group
				' as the droppane, account for the fact that removing
				' the drop pane will result in all panes after it moving up an index
				If parent Is draggedPane.Parent Then
					Dim dragIndex As Integer = parent.Panes.IndexOf(draggedPane)

					If newIndex = dragIndex AndAlso pane IsNot _dragPane Then
						newIndex += 1
					End If
				Else
					' We have to ensure that the dragged pane is allowed to be docked in this
					' dock area
					If draggedPane.SettingsResolved.AllowDockAsTab = DefaultableBoolean.False Then
						Return False
					End If
				End If

				Me.InitializeNewChildPane(parent, newIndex)

			ElseIf TypeOf element Is TabRowUIElement OrElse TypeOf element Is TabGroupUIElement Then

				'  If they pointed at another tab then want to add as sibling to that tab's
				' group 
				Dim parent As DockableGroupPane = TryCast(element.GetContext(GetType(DockableGroupPane), True), DockableGroupPane)
				Dim newIndex As Integer = parent.Panes.Count
				Me._dropInfo.PaneStyle = ChildPaneStyle.TabGroup

				' If the drag pane is a tabpane contained in the same group
				' as the droppane, account for the fact that removing
				' the drop pane will result in all panes after it moving up an index
				If draggedPane.Parent Is parent Then
					' The drag pane is already one of Count panes, so the last index is Count - 1.
					newIndex -= 1
				Else
					' We have to ensure that the dragged pane is allowed to be docked in this
					' dock area
					If draggedPane.SettingsResolved.AllowDockAsTab = DefaultableBoolean.False Then
						Return False
					End If
				End If

				Me.InitializeNewChildPane(parent, newIndex)
			Else
				Return False
			End If
			Return True
		End Function

		Private Sub InitializeNewGroupPane(ByVal parent As DockableGroupPane, ByVal paneStyleParent As ChildPaneStyle, ByVal siblingPane As DockablePaneBase, ByVal beforeSibling As Boolean)

			' When the sibling already has the requested style, the drag pane joins the sibling's
			' parent directly instead of nesting a new group.
			If parent IsNot Nothing AndAlso paneStyleParent = siblingPane.PaneStyle Then
				' If the perspective is already what we want then add a new child

				Dim newIndex As Integer = parent.Panes.IndexOf(siblingPane)

				' If it is after the sibling then increment the index
				If Not beforeSibling Then
					newIndex += 1
				End If

				Me.InitializeNewChildPane(parent, newIndex)
			Else
				' Whether the new pane is before or after the sibling is determined
				' by beforeSibling
				'
				' Index is always 0 or 1 in new parent since we assume its a new parent
				' which only contains the sibling pane
				Me._dropInfo.DockLocation = siblingPane.DockAreaPane.DockedLocation
				Me._dropInfo.DockType = DockChangeType.NewGroup
				Me._dropInfo.NewSibling = siblingPane
				Me._dropInfo.PaneStyle = paneStyleParent
				Me._dropInfo.NewParent = parent

				If beforeSibling Then
					' The new group starts with only the sibling, so the drag pane index is 0
					' before it or 1 after it.
					Me._dropInfo.PaneIndex = 0
				Else
					Me._dropInfo.PaneIndex = 1
				End If
			End If


		End Sub

		Private Sub InitializeNewChildPane(ByVal parent As DockableGroupPane, ByVal newIndex As Integer)
			Me._dropInfo.DockLocation = parent.DockAreaPane.DockedLocation
			Me._dropInfo.NewParent = parent
			Me._dropInfo.PaneIndex = newIndex
			Me._dropInfo.PaneStyle = parent.ChildPaneStyle

			' Moves within the same parent count as repositioning, which skips the Allow* location
			' checks in HitTest.
			If _dragPane.Parent Is parent Then
				Me._dropInfo.DockType = DockChangeType.SiblingPaneReposition
			Else
				Me._dropInfo.DockType = DockChangeType.NewSiblingPane
			End If
		End Sub

		Friend Function HitTest() As Boolean
			Dim mousePoint As Point = Control.MousePosition
			Dim controlDown As Boolean = Me.IsControlKeyDown
			Me.wasControlKeyDown = controlDown

			' The drop info is cleared and assumed valid. The branches below can only narrow it to
			' invalid.
			Me._dropInfo.Reset()
			Me._dropInfo.Location = mousePoint
			Me._tabLocation = Location.Default
			Me._dropInfo.PaneStyle = Me.DragPane.PaneStyle
			Me._dropInfo.IsValidLocation = True

			If controlDown Then

				' as long as the control key is down we are creating a new, top-level
				' dock area ( which will be a floating dock area )
				Me.InitializeNewDockAreaDropInfo(DockedLocation.Floating, Me.CurrentDockAreaIndex)

			Else
				Dim dropElement As UIElement = Me.ElementFromPoint(mousePoint, False)
				' With no element, or an element on an inherited design component, the drop falls
				' back to docking at an edge by position.
				If dropElement Is Nothing OrElse Me.DockManager.IsInheritedDesignComponent(dropElement.Control) Then

					Dim dockAreaIndex As Integer
					Dim newLocation As DockedLocation = Me.LocationFromPoint(mousePoint, dockAreaIndex)
					Me.InitializeNewDockAreaDropInfo(newLocation, dockAreaIndex)

				Else
					' Get the first element we find which can initialize drop information
					Dim knownDropElement As UIElement = Me.GetKnownDropElement(dropElement, Me._dragPane)

					If knownDropElement Is Nothing Then

						' A second lookup at the same point that ignores control panes. If it
						' still finds nothing, the drop becomes floating below.
						Dim knownDropElement2 As UIElement = Me.ElementFromPoint(mousePoint, True)
						dropElement = knownDropElement2
						knownDropElement = Me.GetKnownDropElement(knownDropElement2, Me._dragPane)
					End If

					If Not (knownDropElement Is Nothing) Then

						If TypeOf knownDropElement Is PaneUIElement Then

							HitTestPaneUIElement(knownDropElement, mousePoint)

						Else

							' Initialize from the drop element
							If Not Me.InitializDropInfoFromElement(knownDropElement) Then
								' The element itself refused the drop, so the ancestors are
								' searched for a pane to split by edge. If none is found, the
								' location is invalid.
								Dim dropElement2 As UIElement = Me.GetKnownDropElement(knownDropElement.Parent, Me._dragPane)
								Dim gotPaneUIElement As Boolean = False
								Do While Not (dropElement2 Is Nothing)
									gotPaneUIElement = Me.HitTestPaneUIElement(dropElement2, mousePoint)
									If gotPaneUIElement Then
										Exit Do
									Else

										dropElement2 = Me.GetKnownDropElement(dropElement2.Parent, Me._dragPane)
									End If
								Loop

								If Not gotPaneUIElement Then
									Me._dropInfo.IsValidLocation = False
								End If
							End If
						End If

					Else

						' No usable element was found, so the pane floats as a new dock area at
						' the end.
						InitializeNewDockAreaDropInfo(DockedLocation.Floating, Me.DockManager.DockAreas.Count)
					End If
				End If
			End If

			' Get the corresponding rectangles
			Me.dropRect = Me.GetRect(_dropInfo, mousePoint)

			If Me._dropInfo.IsValidLocation Then

				Select Case Me._dropInfo.DockType
					' Repositioning keeps the current docked location, so the Allow* settings are
					' not consulted.
					Case DockChangeType.SiblingPaneReposition, DockChangeType.FloatingWindowReposition

					Case Else

						' when the dock location changes, the drag pane's settings
						' must allow the new location
						Dim currentLocation As DockedLocation = Me._dragPane.DockAreaPane.DockedLocation
						' Settings are checked only when the location changes, and only an
						' explicit True allows the drop.
						If currentLocation <> _dropInfo.DockLocation Then
							Select Case _dropInfo.DockLocation
								Case DockedLocation.DockedTop
									Me._dropInfo.IsValidLocation = Me._dragPane.SettingsResolved.AllowDockTop = DefaultableBoolean.True
								Case DockedLocation.DockedBottom
									Me._dropInfo.IsValidLocation = Me._dragPane.SettingsResolved.AllowDockBottom = DefaultableBoolean.True
								Case DockedLocation.DockedLeft
									Me._dropInfo.IsValidLocation = Me._dragPane.SettingsResolved.AllowDockLeft = DefaultableBoolean.True
								Case DockedLocation.DockedRight
									Me._dropInfo.IsValidLocation = Me._dragPane.SettingsResolved.AllowDockRight = DefaultableBoolean.True
								Case DockedLocation.Floating
									Me._dropInfo.IsValidLocation = Me._dragPane.SettingsResolved.AllowFloating = DefaultableBoolean.True
							End Select
						End If
				End Select
			End If


			If Me._dropInfo.IsValidLocation Then

				' This is raised every time HitTest finds a valid location, not only when the drop
				' happens. A handler that sets Cancel marks the location invalid.
				Dim e As New BeforeDockChangeEventArgs(Me._dropInfo.DockLocation, Me._dropInfo.DockType, Me._dropInfo.NewParent, Me._dropInfo.PaneIndex, _dragPane)

				Me.DockManager.FireEvent(DockManagerEventIds.BeforeDockChange, e)

				If e.Cancel Then
					Me._dropInfo.IsValidLocation = False
				End If
			End If

			' Always True. Callers read IsValidDropLocation to learn whether the drop is allowed.
			Return True
		End Function

		Private Function HitTestPaneUIElement(ByVal element As UIElement, ByVal pt As Point) As Boolean
			If TypeOf element Is PaneUIElement Then

				Dim pane As DockablePaneBase = TryCast(element.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)

				' make sure the pane is not a tab or sliding pane
				Do While Not (pane Is Nothing) AndAlso (pane.PaneStyle = ChildPaneStyle.SlidingGroup OrElse pane.PaneStyle = ChildPaneStyle.TabGroup)
					pane = pane.Parent
					If Not (pane Is Nothing) Then
						element = pane.Element
					End If
				Loop

				If pane Is Nothing OrElse element Is Nothing Then
					Return False
				End If

				' Converted to screen coordinates to match Control.MousePosition.
				Dim hitRc As Rectangle = element.Control.RectangleToScreen(element.Rect)

				' A point within 28 px inside an edge of the pane splits it on that side. Anywhere
				' else in the pane becomes a new floating dock area at the end of DockAreas.
				Select Case DockedLocationFromPoint(hitRc, pt, -28, 0)

					Case DockedLocation.Floating
						InitializeNewDockAreaDropInfo(DockedLocation.Floating, Me.DockManager.DockAreas.Count)

					Case DockedLocation.DockedLeft
						Me.InitializeNewGroupPane(pane.Parent, ChildPaneStyle.VerticalSplit, pane, True)

					Case DockedLocation.DockedRight
						Me.InitializeNewGroupPane(pane.Parent, ChildPaneStyle.VerticalSplit, pane, False)

					Case DockedLocation.DockedBottom
						Me.InitializeNewGroupPane(pane.Parent, ChildPaneStyle.HorizontalSplit, pane, False)

					Case DockedLocation.DockedTop
						Me.InitializeNewGroupPane(pane.Parent, ChildPaneStyle.HorizontalSplit, pane, True)

				End Select

				Return True

			End If

			Return False

		End Function

		Friend Sub ProcessDrop()

			If Not Me.IsValidDropLocation Then
				Return
			End If

			' prevent each repositioning from causing excessive recalculation
			' of position of other elements.
			Me.DockManager.SuspendLayout()

			Select Case _dropInfo.DockType
				Case DockChangeType.FloatingWindowReposition
					' A single floating window is always repositioned by the floating window
					Me._dragPane.DockAreaPane.FloatingLocation = Me.dropRect.Location

				Case DockChangeType.NewDockArea

					Select Case _dropInfo.DockLocation
						Case DockedLocation.DockedBottom
							DockManager.DockPane(_dragPane, DockedSide.Bottom, Me._dropInfo.PaneIndex, dropRect.Size)
						Case DockedLocation.DockedLeft
							DockManager.DockPane(_dragPane, DockedSide.Left, Me._dropInfo.PaneIndex, dropRect.Size)
						Case DockedLocation.DockedRight
							DockManager.DockPane(_dragPane, DockedSide.Right, Me._dropInfo.PaneIndex, dropRect.Size)
						Case DockedLocation.DockedTop
							DockManager.DockPane(_dragPane, DockedSide.Top, Me._dropInfo.PaneIndex, dropRect.Size)
						Case DockedLocation.Floating
							Me.DockManager.FloatPane(_dragPane, False, dropRect)
					End Select

				Case DockChangeType.NewGroup
					' Either a new group inside an existing group or a new top-level dock area
					' If the new group is the only group in the parent's dock area group panes will be
					' null
					Dim parent As DockableGroupPane = Nothing

					' Top-Level or new group inside an existing group?
					If Not (Me._dropInfo.NewParent Is Nothing) Then
						' The new group is inserted at the sibling's index, so it takes the
						' sibling's place in the layout.
						parent = New DockableGroupPane
						parent.ChildPaneStyle = Me._dropInfo.PaneStyle

						' Change the size of the new group so it fit's the view 
						' better when there is an odd number of children in it.
						If Me._dropInfo.NewSibling.Parent Is Me._dragPane.Parent AndAlso _dropInfo.NewParent.Panes.Count = 2 Then
							parent.Size = _dropInfo.NewParent.DisplaySize
						Else
							parent.Size = _dropInfo.NewSibling.DisplaySize
						End If

						' Add the new parent to the dock areas pane collection
						Dim index As Integer = Me._dropInfo.NewParent.Panes.IndexOf(Me._dropInfo.NewSibling)
						_dropInfo.NewParent.Panes.Insert(parent, index)


					Else
						' NewParent is Nothing only when the sibling is a top-level dock area, so
						' a new dock area is created to hold both panes.
						Dim group As DockAreaPane = New DockAreaPane(Me._dropInfo.DockLocation)
						group.ChildPaneStyle = Me._dropInfo.PaneStyle
						group.Size = Me._dropInfo.NewSibling.DisplaySize

						' We need to supply the previous location for reinitialization
						Dim newIndex As Integer
						If TypeOf Me._dropInfo.NewSibling Is DockAreaPane Then

							' position the new dock area before new sibling
							newIndex = DockManager.DockAreas.IndexOf(Me._dropInfo.NewSibling)

							' Initialize the new pane from the floating location of the
							' dock area we are docking this before.
							group.FloatingLocation = CType(Me._dropInfo.NewSibling, DockAreaPane).FloatingLocation

						Else

							' The only reason a new sibling pane wouldn't exist is if we
							' are docking inside another window that is not a dock area...
							'
							' add the new dock area at the end
							newIndex = DockManager.DockAreas.Count
							group.FloatingLocation = dropRect.Location

						End If

						DockManager.DockAreas.Insert(group, newIndex)
						parent = group
					End If


					' The sibling is placed at index 0 first, so PaneIndex 0 or 1 puts the drag
					' pane before or after it.
					Me.DockManager.RepositionPane(Me._dropInfo.NewSibling, parent, 0, False, False)

					Dim b As Boolean = Me._dropInfo.PaneStyle = ChildPaneStyle.TabGroup OrElse _
						Me._dropInfo.PaneStyle = ChildPaneStyle.SlidingGroup
					' Reposition the drag pane in the parent
					Me.DockManager.RepositionPane(Me.DragPane, parent, Me._dropInfo.PaneIndex, b, True)

				Case DockChangeType.NewSiblingPane
					' reposition the drag pane in the parent
					Dim b As Boolean = _dropInfo.PaneStyle = ChildPaneStyle.TabGroup OrElse _
					_dropInfo.PaneStyle = ChildPaneStyle.SlidingGroup
					Me.DockManager.RepositionPane(Me.DragPane, Me._dropInfo.NewParent, Me._dropInfo.PaneIndex, b, True)

				Case DockChangeType.SiblingPaneReposition

					Me.DockManager.RepositionPane(Me.DragPane, Me._dropInfo.NewParent, Me._dropInfo.PaneIndex, False, True)

			End Select

			Dim e As New PaneEventArgs(Me._dragPane)
			Me.DockManager.FireEvent(DockManagerEventIds.AfterDockChange, e)

			Me.DockManager.ResumeLayout()

		End Sub

		''' <summary>
		''' Same computation as the NewDockArea branch of GetRect. Both must change together.
		''' </summary>
		Private Function NewDockAreaRect(ByVal info As DropInfo, ByVal pt As Point) As Rectangle

			If info.DockState = DockedState.Floating Then
				Return Me.GetFloatRect(pt)
			Else
				Dim mgrRect As Rectangle = Me.DockManager.InnerDockedControlsBounds
				Dim containingRect As Rectangle = Me.DockManager.ContainingRect(DockingAreaManager.PRIORITY_LEVEL_DOCKED_WINDOW - (info.PaneIndex - 1))
				containingRect = Me.DockManager.RectangleToScreen(containingRect)

				Dim dragPaneSize As Size
				' Tab and sliding children show at their group's size, so the group size is used.
				' Top-level and split panes use their own size.
				If Me._dragPane.Parent Is Nothing Then
					dragPaneSize = Me._dragPane.DisplaySize
				Else
					Select Case Me._dragPane.PaneStyle
						Case ChildPaneStyle.VerticalSplit, ChildPaneStyle.HorizontalSplit
							dragPaneSize = Me._dragPane.DisplaySize
						Case Else
							dragPaneSize = _dragPane.Parent.DisplaySize
					End Select
				End If

				Dim rect As Rectangle = New Rectangle(Point.Empty, dragPaneSize)

				Dim horzAlign As HAlign
				Dim vertAlign As VAlign

				Select Case info.DockLocation
					Case DockedLocation.DockedBottom, DockedLocation.DockedTop
						' The outline is capped at half the manager's inner size. Example: inner
						' height 600 and a pane of 400 gives 300.
						rect.Height = Math.Min(mgrRect.Height \ 2, rect.Height)
						rect.Width = containingRect.Width
						horzAlign = HAlign.Left

						If info.DockLocation = DockedLocation.DockedBottom Then
							vertAlign = VAlign.Bottom
						Else
							vertAlign = VAlign.Top
						End If

					Case Else
						rect.Width = Math.Min(mgrRect.Width \ 2, rect.Width)
						rect.Height = containingRect.Height

						If info.DockLocation = DockedLocation.DockedRight Then
							horzAlign = HAlign.Right
						Else
							horzAlign = HAlign.Left
						End If

						vertAlign = VAlign.Top

				End Select

				' need to make it aligned with the appropriate corner of the screen
				DrawUtility.AdjustHAlign(horzAlign, rect, containingRect)
				DrawUtility.AdjustVAlign(vertAlign, rect, containingRect)

				Return rect
			End If


		End Function

		Private Function FloatingWindowRepositionRect(ByVal info As DropInfo, ByVal pt As Point) As Rectangle

			Return GetFloatRect(pt)

		End Function

		Private Function GetRect(ByVal info As DropInfo, ByVal pt As Point) As Rectangle

			Select Case info.DockType

				Case DockChangeType.FloatingWindowReposition

					' Floating window can only be repositioned by the floating window
					Return GetFloatRect(pt)

					' Show outline of owning dock area for first window
				Case DockChangeType.NewDockArea

					If info.DockState = DockedState.Floating Then
						Return Me.GetFloatRect(pt)
					Else
						Dim mgrRect As Rectangle = Me.DockManager.InnerDockedControlsBounds
						Dim containingRect As Rectangle = Me.DockManager.ContainingRect(DockingAreaManager.PRIORITY_LEVEL_DOCKED_WINDOW - (info.PaneIndex - 1))
						containingRect = Me.DockManager.RectangleToScreen(containingRect)

						Dim dragPaneSize As Size
						If Me._dragPane.Parent Is Nothing Then
							dragPaneSize = Me._dragPane.DisplaySize
						Else
							Select Case Me._dragPane.PaneStyle
								Case ChildPaneStyle.VerticalSplit, ChildPaneStyle.HorizontalSplit
									dragPaneSize = Me._dragPane.DisplaySize
								Case Else
									dragPaneSize = _dragPane.Parent.DisplaySize
							End Select
						End If

						Dim rect As Rectangle = New Rectangle(Point.Empty, dragPaneSize)

						Dim horzAlign As HAlign
						Dim vertAlign As VAlign

						Select Case info.DockLocation
							Case DockedLocation.DockedBottom, DockedLocation.DockedTop
								' The outline is capped at half the manager's inner height.
								' Example: 600 inner and a 400 pane gives 300.
								rect.Height = Math.Min(mgrRect.Height \ 2, rect.Height)
								rect.Width = containingRect.Width
								horzAlign = HAlign.Left

								If info.DockLocation = DockedLocation.DockedBottom Then
									vertAlign = VAlign.Bottom
								Else
									vertAlign = VAlign.Top
								End If

							Case Else
								rect.Width = Math.Min(mgrRect.Width \ 2, rect.Width)
								rect.Height = containingRect.Height

								If info.DockLocation = DockedLocation.DockedRight Then
									horzAlign = HAlign.Right
								Else
									horzAlign = HAlign.Left
								End If

								vertAlign = VAlign.Top

						End Select

						' need to make it aligned with the appropriate corner of the screen
						DrawUtility.AdjustHAlign(horzAlign, rect, containingRect)
						DrawUtility.AdjustVAlign(vertAlign, rect, containingRect)

						Return rect
					End If

					' Show outline of sibling pane before/after/in where new group will go 
				Case DockChangeType.NewGroup
					Dim sibling As DockablePaneBase = info.NewSibling
					Dim element As UIElement = sibling.Element

					If element Is Nothing Then
						Return Rectangle.Empty
					End If

					Dim rect As Rectangle = element.Rect

					rect = element.Control.RectangleToScreen(rect)

					Select Case info.PaneStyle
						Case ChildPaneStyle.VerticalSplit
							Dim newChildRect As Rectangle = rect
							' The outline takes the drag pane's share of the sibling's width.
							' Example: drag 100, sibling 300, sibling rect 400 px gives 100 px.
							' Decimal math avoids integer division.
							newChildRect.Width = CInt(Fix(CDec(_dragPane.Size.Width) / CDec(_dragPane.Size.Width + sibling.Size.Width) * CDec(newChildRect.Width)))
							If info.PaneIndex = 0 Then
								DrawUtility.AdjustHAlign(HAlign.Left, newChildRect, rect)
							Else
								DrawUtility.AdjustHAlign(HAlign.Right, newChildRect, rect)
							End If
							rect = newChildRect
						Case ChildPaneStyle.HorizontalSplit
							Dim newChildRect As Rectangle = rect
							newChildRect.Height = CInt(Fix(CDec(_dragPane.Size.Height) / CDec(_dragPane.Size.Height + sibling.Size.Height) * CDec(newChildRect.Height)))
							If info.PaneIndex = 0 Then
								DrawUtility.AdjustVAlign(VAlign.Top, newChildRect, rect)
							Else
								DrawUtility.AdjustVAlign(VAlign.Bottom, newChildRect, rect)
							End If
							rect = newChildRect
						Case ChildPaneStyle.TabGroup
							If TypeOf sibling Is DockableGroupPane Then
								' Tab placement comes from the sibling group's settings, or from
								' the new parent when the sibling is its only pane. Otherwise
								' Bottom is used.
								Me._tabLocation = CType(sibling, DockableGroupPane).GroupSettingsResolved.TabLocation
							ElseIf info.NewParent IsNot Nothing AndAlso info.NewParent.Panes.Count = 1 Then
								Me._tabLocation = info.NewParent.GroupSettingsResolved.TabLocation
							Else
								Me._tabLocation = Location.Bottom
							End If

						Case ChildPaneStyle.SlidingGroup


					End Select

					Return rect

					' Get rectangle of location where new sibling is to appear
				Case DockChangeType.NewSiblingPane

					' For vertical/horizontal split and sliding groups the
					' group control area is used, so the rectangle changes
					' with the index of the new pane.
					'
					Dim parent As DockableGroupPane = info.NewParent
					Dim element As UIElement = parent.Element

					If element Is Nothing Then
						' This means someone changed the drop info after
						' doing the hit test. For example, they may be in
						' the afterdockchange event
						info.IsValidLocation = False
					Else

						' A tab group shows the new pane over the whole group, so the full group
						' rectangle is returned.
						If Me._dropInfo.PaneStyle = ChildPaneStyle.TabGroup Then
							' If the new child pane will be the only tab then use the 
							' properties of the group as opposed to the last pane in the
							' group
							If parent.Panes.Count = 1 Then
								Me._tabLocation = parent.GroupSettingsResolved.TabLocation
							End If
							Return element.Control.RectangleToScreen(element.Rect)
						End If

						element = element.GetDescendant(GetType(PaneControlAreaUIElement))
						Dim controlRect As Rectangle = element.Control.RectangleToScreen(element.Rect)

						' small ( new pane ) rectangle based on indexes of panes
						Dim newIndex As Integer = Math.Max(0, Math.Min(parent.Panes.Count, Me._dropInfo.PaneIndex))

						Dim rect As Rectangle = controlRect

						Select Case Me._dropInfo.PaneStyle
							Case ChildPaneStyle.VerticalSplit, ChildPaneStyle.HorizontalSplit

								' be sure to include the desired size of the pane being repositioned
								' as well
								Dim totalSize As Size = Size.Empty
								' True for VerticalSplit, where panes sit side by side and share
								' the width.
								Dim heightOfChild As Boolean = Me._dropInfo.PaneStyle = ChildPaneStyle.VerticalSplit
								Dim newChildSize As Size = controlRect.Size
								Dim splitterWidth As Integer = Me.DockManager.SplitterBarWidth
								For Each pane As DockablePaneBase In parent.Panes
									If pane.IsVisible Then

										If heightOfChild Then
											totalSize.Width += pane.Size.Width
											' One splitter width is taken off per visible pane,
											' which also leaves room for the new pane's splitter.
											' Example: 500 px area, 2 visible panes, 4 px
											' splitters gives 492.
											newChildSize.Width -= splitterWidth
										Else
											totalSize.Height += pane.Size.Height
											newChildSize.Height -= splitterWidth
										End If
									End If
								Next pane

								' add the size of the dragpane since position of other child before/after 
								If heightOfChild Then
									totalSize.Width += Me._dragPane.Size.Width
								Else
									totalSize.Height += Me._dragPane.Size.Height
								End If

								Dim i As Integer
								For i = 0 To newIndex - 1
									Dim pane As DockablePaneBase = parent.Panes(i)
									If pane.IsVisible Then
										If heightOfChild Then
											' Math.Max(...,1) keeps a zero total from dividing by
											' zero.
											Dim widthOfChild As Integer = CInt(Fix(CDec(pane.Size.Width) / CDec(Math.Max(totalSize.Width, 1)) * CDec(newChildSize.Width)))
											rect.Offset(widthOfChild + splitterWidth, 0)
										Else
											Dim heightOfChild2 As Integer = CInt(Fix(CDec(pane.Size.Height) / CDec(Math.Max(totalSize.Height, 1)) * CDec(newChildSize.Height)))
											rect.Offset(0, heightOfChild2 + splitterWidth)
										End If
									End If
								Next i

								rect.Size = newChildSize
								If heightOfChild Then
									' Shares are taken as if the drag pane were already a member.
									' Example: two visible panes of width 200, drag pane 100,
									' total 500, 492 px left after splitters: the outline is
									' 100/500*492 = 98 px wide. Fix truncates toward zero.
									rect.Width = CInt(Fix(CDec(_dragPane.Size.Width) / CDec(Math.Max(totalSize.Width, 1)) * CDec(newChildSize.Width)))
								Else
									rect.Height = CInt(Fix(CDec(_dragPane.Size.Height) / CDec(Math.Max(totalSize.Height, 1)) * CDec(newChildSize.Height)))
								End If

								rect.Intersect(controlRect)

								Return rect


							Case ChildPaneStyle.SlidingGroup

								' This is similar to horizontal/vertical
								'
								Dim heightOfChild As Boolean = parent.GroupSettingsResolved.SlidingGroupOrientation = DefaultableOrientation.Vertical
								Dim newChildSize As Size = controlRect.Size

								For i As Integer = 0 To parent.Panes.Count - 1
									Dim pane As DockablePaneBase = parent.Panes(i)
									If pane.IsVisible Then
										If heightOfChild Then
											' Sliding panes keep their button size, so what is
											' left after every visible button is the size of the
											' open pane's area.
											Dim widthOfChild As Integer = pane.Metrics.SlidingGroupSize.Width
											newChildSize.Width -= widthOfChild
										Else
											Dim heightOfChild2 As Integer = pane.Metrics.SlidingGroupSize.Height
											newChildSize.Height -= heightOfChild2
										End If
									End If
								Next i

								rect.Size = newChildSize

								For i As Integer = 0 To newIndex - 1
									Dim pane As DockablePaneBase = parent.Panes(i)
									If pane.IsVisible Then
										If heightOfChild Then
											Dim widthOfChild As Integer = pane.Metrics.SlidingGroupSize.Width
											rect.Offset(widthOfChild, 0)
										Else
											Dim heightOfChild2 As Integer = pane.Metrics.SlidingGroupSize.Height

											rect.Offset(0, heightOfChild2)
										End If
									End If
								Next i

								rect.Intersect(controlRect)

								Return rect
						End Select
					End If

					' Show outline of where repositioning group will appear
				Case DockChangeType.SiblingPaneReposition


					' Use the control area ( if verts./horz. group ) it gives much better feedback
					' Get rectangle of repositioning pane scaled to ControlArea based on
					' pane's current desired size and group's layout
					Dim parent As DockableGroupPane = Me._dropInfo.NewParent
					Dim element As UIElement = parent.Element
					Dim rect As Rectangle

					' For a tab group the rectangle of the whole group is used
					'
					If Me._dropInfo.PaneStyle = ChildPaneStyle.TabGroup Then
						Return element.Control.RectangleToScreen(element.Rect)
					End If

					element = element.GetDescendant(GetType(PaneControlAreaUIElement))
					Dim controlRect As Rectangle = element.Control.RectangleToScreen(element.Rect)

					' Get rect of dragpane
					element = Me._dragPane.Element
					rect = element.Control.RectangleToScreen(element.Rect)

					' The outline keeps the drag pane's current size and starts at the control
					' area origin. It is then shifted past the panes before it.
					rect.Location = controlRect.Location

					Select Case Me._dropInfo.PaneStyle
						Case ChildPaneStyle.HorizontalSplit
							Dim splitterWidth As Integer = Me.DockManager.SplitterBarWidth
							Dim visibleCount As Integer = 0
							For i As Integer = 0 To parent.Panes.Count - 1
								' Only panes other than the drag pane count toward PaneIndex, so
								' the drag pane's current slot is not added to the offset.
								If visibleCount >= Me._dropInfo.PaneIndex Then
									Exit For
								End If
								Dim pane As DockablePaneBase = parent.Panes(i)

								If pane IsNot Me._dragPane Then
									visibleCount += 1
									rect.Offset(0, pane.DisplaySize.Height + splitterWidth)
								End If
							Next i

							' intersect with the outer bounds of the child area
							rect.Intersect(controlRect)

							Return rect

						Case ChildPaneStyle.VerticalSplit
							Dim splitterWidth As Integer = Me.DockManager.SplitterBarWidth
							Dim visibleCount As Integer = 0
							For i As Integer = 0 To parent.Panes.Count - 1
								If visibleCount >= Me._dropInfo.PaneIndex Then
									Exit For
								End If
								Dim pane As DockablePaneBase = parent.Panes(i)

								If pane IsNot Me._dragPane Then
									visibleCount += 1
									rect.Offset(pane.DisplaySize.Width + splitterWidth, 0)
								End If
							Next i

							' intersect with the outer bounds of the child area
							rect.Intersect(controlRect)

							Return rect

						Case ChildPaneStyle.SlidingGroup
							' This flag decides whether sliding buttons are stepped along X or
							' along Y.
							Dim horz As Boolean = Me._dragPane.HasVerticalSlidingGroupButton

							Dim visibleCount As Integer = 0
							For i As Integer = 0 To parent.Panes.Count - 1
								If visibleCount >= Me._dropInfo.PaneIndex Then
									Exit For
								End If
								Dim pane As DockablePaneBase = parent.Panes(i)

								If pane IsNot Me._dragPane Then
									visibleCount += 1
									If horz Then
										rect.Offset(pane.DisplaySize.Width, 0)
									Else
										rect.Offset(0, pane.DisplaySize.Height)
									End If
								End If
							Next i

							Return rect

					End Select

			End Select

			Return Rectangle.Empty
		End Function

		''' <summary>
		''' Walks up from the element to the first one a drop can use. Tab items are returned even
		''' for the drag pane's own tab, so tabs can be reordered. Other types are skipped when they
		''' belong to the drag pane or to a pane inside the dragged group.
		''' </summary>
		Private Function GetKnownDropElement(ByVal element As UIElement, ByVal paneToIgnore As DockablePaneBase) As UIElement
			Dim elem As UIElement = element
			Dim group As DockableGroupPane = TryCast(paneToIgnore, DockableGroupPane)

			Do While Not (elem Is Nothing)

				' Tab items are always known drop elements
				If TypeOf elem Is TabItemUIElement OrElse _
					TypeOf elem Is TabItemButtonUIElement Then
					Return elem
				End If


				If TypeOf elem Is WindowDockingAreaSplitterUIElement OrElse _
				TypeOf elem Is PaneCaptionUIElement OrElse _
				TypeOf elem Is PaneSlidingGroupUIElement OrElse _
				TypeOf elem Is PaneSplitterUIElement OrElse _
				TypeOf elem Is TabRowUIElement OrElse _
				TypeOf elem Is TabGroupUIElement OrElse _
						TypeOf elem Is PaneUIElement Then

					Dim pane As DockablePaneBase = TryCast(elem.GetContext(GetType(DockablePaneBase), True), DockablePaneBase)

					' See if the pane was initialized successfully
					If Not (pane Is Nothing) AndAlso Not (paneToIgnore Is pane) Then

						' can't dock on top of its child either
						If Not (group Is Nothing) AndAlso group.Contains(pane, True) Then
							' skip this element
						Else
							Return elem
						End If
					End If
				End If
				elem = elem.Parent
			Loop

			Return Nothing
		End Function

		''' <summary>
		''' Classifies a screen point against a rectangle's edges. Each delta is the signed distance
		''' of the point outside that edge, so it is negative inside. An edge matches when its delta
		''' lies in [minDelta, maxDelta]. With -28 and 0, a point 20 px inside the left edge (left
		''' 100, pt.X 120, delta -20) matches the left edge. With 0 and 24, only points up to 24 px
		''' outside an edge match.
		''' </summary>
		Private Shared Function DockedLocationFromPoint(ByVal rect As Rectangle, ByVal pt As Point, ByVal minDelta As Integer, ByVal maxDelta As Integer) As DockedLocation
			Dim left As Integer = rect.Left - pt.X
			Dim top As Integer = rect.Top - pt.Y
			Dim bottom As Integer = pt.Y - rect.Bottom
			Dim right As Integer = pt.X - rect.Right

			Dim x As Boolean = left <= maxDelta AndAlso left >= minDelta
			Dim y As Boolean = right <= maxDelta AndAlso right >= minDelta
			Dim t As Boolean = top <= maxDelta AndAlso top >= minDelta
			Dim b As Boolean = bottom <= maxDelta AndAlso bottom >= minDelta

			' Resolve ambiguities for corners by assuming that the 
			' smaller the delta the tighter the fit relationship
			'
			If x AndAlso y Then
				' When both left and right match, the side with the smaller signed delta is kept.
				' Ties keep the right side.
				If left < right Then
					y = False
				Else
					x = False
				End If
			End If

			If b AndAlso t Then
				' The same rule applies to top and bottom. Ties keep the bottom side.
				If top < bottom Then
					b = False
				Else
					t = False
				End If
			End If

			' If both vertical and horizontal dimensions are ambiguous
			' then we will have to pick just one based on the closest measurement
			If (b OrElse t) AndAlso (x OrElse y) Then

				Dim delta1 As Integer = If(t, top, bottom)
				Dim delta2 As Integer = If(x, left, right)

				' When one horizontal and one vertical side both match, absolute distances decide.
				' Equal distances keep the vertical side.
				Dim choseX As Boolean = Math.Abs(delta2) < Math.Abs(delta1)

				If choseX Then
					b = False
					t = False
				Else
					x = False
					y = False
				End If

				' Otherwise resolve where the right level of ambiguity is based on whether
				' the mouse location falls within the rectangle's area. If it does,
				' then turn off the ambiguous dimension since we shouldn't
				' use that dimension given that we are clearly dealing with area
			ElseIf (b OrElse t) Then
				' A top or bottom match is dropped when the point lies left or right of the
				' rectangle, so only the band over the rectangle's own width counts.
				If pt.X < rect.Left OrElse pt.X > rect.Right Then
					b = False
					t = False
				End If
			ElseIf (x OrElse y) Then
				If pt.Y < rect.Top OrElse pt.Y > rect.Bottom Then
					x = False
					y = False
				End If
			End If

			If x Then
				Return DockedLocation.DockedLeft
			End If

			If y Then
				Return DockedLocation.DockedRight
			End If

			If t Then
				Return DockedLocation.DockedTop
			End If

			If b Then
				Return DockedLocation.DockedBottom
			End If

			' No edge matched, so callers treat Floating as not near any edge.
			Return DockedLocation.Floating
		End Function

		Private Function LocationFromPoint(ByVal pt As Point, ByRef dockAreaIndex As Integer) As DockedLocation
			Dim UnpinnedTabAreaRect As Rectangle = Me._dockManager.InnerUnpinnedTabAreaBounds
			UnpinnedTabAreaRect = Me._dockManager.RectangleToScreen(UnpinnedTabAreaRect)

			If UnpinnedTabAreaRect.Contains(pt) Then
				dockAreaIndex = Me.DockManager.DockAreas.Count
				Dim rect As Rectangle = Me.DockManager.InnerDockAreaBounds
				rect = Me.DockManager.RectangleToScreen(rect)
				' Inside the unpinned tab area, only the outer 11 px band of the dock area bounds
				' docks to an edge, and the new area is appended. Outside it, points up to 24 px
				' beyond its edges dock at index 0.
				Return DockedLocationFromPoint(rect, pt, -11, 0)
			Else
				Dim dockLocation As DockedLocation = DockedLocationFromPoint(UnpinnedTabAreaRect, pt, 0, 24)
				dockAreaIndex = 0
				Return dockLocation
			End If
		End Function

		Private Function ElementFromPoint(ByVal pt As Point, ByVal ignoreControlPane As Boolean) As UIElement
			Dim parentWindow As WindowDockingArea = Nothing
			If TypeOf Me._dragPane Is DockAreaPane Then
				parentWindow = (CType(_dragPane, DockAreaPane)).Container
			End If

			Dim allowFloating As DefaultableBoolean = Me._dragPane.SettingsResolved.AllowFloating

			Dim pl As PaneLocator = New PaneLocator(Me.DockManager)
			pl.IncludeControlPanes = Not (ignoreControlPane)

			' The auto hide control and the unpinned tab areas are not
			' searched for drop elements
			pl.IncludeAutoHideControl = False


			pl.IncludeUnpinnedTabAreas = False

			pl.FindPaneElement(pt, parentWindow, Me._dragPane)

			Return pl.Element
		End Function

		Private Function GetFloatRect(ByVal pt As Point) As Rectangle
			Dim pane As DockablePaneBase = Me._dragPane
			Dim newSize As Size

			' A pane inside a floating window takes that window's size. A sliding child takes its
			' group's size.
			If pane.ParentFloating IsNot Nothing Then
				newSize = pane.ParentFloating.DisplaySize
			ElseIf pane.Parent IsNot Nothing AndAlso pane.PaneStyle = ChildPaneStyle.SlidingGroup Then
				newSize = pane.Parent.DisplaySize
			Else
				newSize = pane.DisplaySize
			End If

			Dim rect As Rectangle = New Rectangle(pt, newSize)

			' offsetX and offsetY are the grab point as fractions of the pane size. Example: 0.25
			' of a 200 px width shifts the rect 50 px left, so the cursor keeps its place on the
			' pane.
			Dim w As Integer = CInt(Fix(Me.offsetX * newSize.Width))
			Dim h As Integer = CInt(Fix(Me.offsetY * newSize.Height))
			rect.Offset(-w, -h)

			Return rect
		End Function

		Private _dragPane As DockablePaneBase = Nothing
		Private offsetX As Decimal = 0
		Private offsetY As Decimal = 0
		Private _dockManager As UltraDockManager = Nothing
		Private _dropInfo As DropInfo = New DropInfo
		Private dropRect As Rectangle = Rectangle.Empty
		Private _tabLocation As Location = Location.Default
		Private wasControlKeyDown As Boolean = False
		Private Shared OutputDebug As Boolean = False
	End Class
End Namespace
