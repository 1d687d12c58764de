' Implements the quick customize drop-down of a toolbar, through the popup's layout element and
' the tool that owns its menus. The tool's menu agent gets an add/remove entry when any toolbar
' allows customizing. On demand the tool opens two sub-menus: a toolbar picker listing
' customizable root toolbars, and an add/remove list of one toolbar's tools with reset and
' customize entries. Both sub-menu agents are created on first use and refilled on each open;
' closing the picker closes the add/remove list first, and both close paths cancel pending
' drop-down requests and invalidate the main popup. The tool also resolves its own colours and
' exposes accessibility children.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinToolbars

	' Added QuickCustomizePopupControlUIElement popup control. It displays the
	' "Add or Remove Buttons", which is very similar to the popup menu.
	' 
	Public Class QuickCustomizePopupControlUIElement
		Inherits PopupMenuControlUIElement

		''' <summary>
		''' The Toolbar property later casts PopupControl back to QuickCustomizePopupControl, so
		''' only that popup type is accepted here.
		''' </summary>
		Friend Sub New( popupControl As QuickCustomizePopupControl )
			MyBase.New( popupControl )
		End Sub

		''' <summary>
		''' Appearance comes entirely from the menu agent's menu appearance; both arguments are
		''' ByRef so the agent's changes reach the caller.
		''' </summary>
		Protected Overrides Sub InitAppearance( ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags )
			MenuAgent.ResolveMenuAppearance( appearance, requestedProps )
		End Sub

		' Added to keep the child elements array capacity in sync.
		' 
		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				' Changed it to 5 from 3. See comments in the PopupMenuControlUIElement's
				' ChildElementArrayCapacity property for more information.
				' 
				Return 5
			End Get
		End Property

		''' <summary>
		''' Lays out from top to bottom inside the borders: the first embedded child control, a
		''' separator just below it, then the item area filling the rest. Example: inside rect at
		''' Y=2 with height 200, embedded control height 40 and separator height 6 give a separator
		''' at Y=42 with height 6 and an item area at Y=48 with height 154.
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim rectInsideBorders As Rectangle = Me.RectInsideBorders
			Dim remainingRect As Rectangle = rectInsideBorders

			' The current children are captured before the backing field is cleared, so elements
			' of a matching type can be pulled out and reused further down.
			Dim existingChildElementsArray As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			' Only the control at index 0 of the popup's Controls is treated as the embedded area;
			' its height offsets everything below it.
			Dim topMostEmbedding As Control = Nothing
			If 0 < Me.Control.Controls.Count Then
				topMostEmbedding = Me.Control.Controls( 0 )
			End If

			Dim embeddingTopMostBounds As Rectangle = Rectangle.Empty
			If Not topMostEmbedding Is Nothing Then
				embeddingTopMostBounds = topMostEmbedding.Bounds
			End If

			' When no toolbar is customizable, neither the separator nor the item area is
			' positioned or added.
			If Not Me.Tool.AreAnyToolbarsCustomizable Then
				Return
			End If

			' With no embedded control the bounds stay Empty and the separator is skipped, so the
			' item area starts at the top of the inside rect.
			If Not embeddingTopMostBounds.IsEmpty Then
				remainingRect.Y += embeddingTopMostBounds.Height
				remainingRect.Height -= embeddingTopMostBounds.Height

				' A separator from the previous layout is reused if one is found; otherwise a new
				' one is created with this element as its parent.
				Dim separatorElement As PopupMenuSeparatorItemUIElement = _
					DirectCast( UIElement.ExtractExistingElement( existingChildElementsArray, GetType( PopupMenuSeparatorItemUIElement ), True ), PopupMenuSeparatorItemUIElement )

				If separatorElement Is Nothing Then
					separatorElement = New PopupMenuSeparatorItemUIElement( Me )
				End If

				Dim r As Rectangle = remainingRect
				' The separator spans the full remaining width at the metric height, and the same
				' height is subtracted next so the item area begins directly under it.
				r.Height = Me.MenuAgent.Metrics.MenuitemSeparatorHeight

				separatorElement.Rect = r

				Me.ChildElements.Add( separatorElement )

				remainingRect.Y += Me.MenuAgent.Metrics.MenuitemSeparatorHeight
				remainingRect.Height -= Me.MenuAgent.Metrics.MenuitemSeparatorHeight
			End If

			Dim itemsUIElement As PopupMenuItemAreaUIElement = _
				DirectCast( UIElement.ExtractExistingElement( existingChildElementsArray, GetType( PopupMenuItemAreaUIElement ), True ), PopupMenuItemAreaUIElement )

			' A reused item area gets InitializeElement with the current MenuAgent, matching what
			' the constructor receives for a new one.
			If itemsUIElement Is Nothing Then
				itemsUIElement = New PopupMenuItemAreaUIElement( Me, Me.MenuAgent )
			Else
				itemsUIElement.InitializeElement( Me.MenuAgent )
			End If

			itemsUIElement.Rect = remainingRect

			Me.ChildElements.Add( itemsUIElement )
		End Sub

        ''' <summary>
        ''' Reaches the toolbar through the popup control passed to the constructor.
        ''' </summary>
        Public ReadOnly Property Toolbar() As UltraToolbar
            Get
                Return DirectCast(Me.PopupControl, QuickCustomizePopupControl).Toolbar
            End Get
        End Property

        ' Added Tool property on some of the UIElements.
        '
        Friend ReadOnly Property Tool() As QuickCustomizeTool
            Get
                ' PositionChildElements relies on this tool for AreAnyToolbarsCustomizable.
                Return Me.Toolbar.QuickCustomizeTool
            End Get
        End Property
    End Class

	''' <summary>
	''' Popup tool bound to one toolbar, owning the quick customize menu and two lazily created
	''' sub-menu agents. Only one toolbar's add/remove list is shown at a time, and that toolbar is
	''' tracked in m_addRemoveButtonsToolbar.
	''' </summary>
	Friend NotInheritable Class QuickCustomizeTool
		Inherits PopupToolBase

		Friend Const MinimumToolHeight As Integer = 22

		' Private variables.
		Private m_toolbar As UltraToolbar = Nothing
		''' <summary>
		''' Created on the first DropDownAddRemoveButtonsMenu call and reused afterwards; its items
		''' are cleared and rebuilt on each drop-down.
		''' </summary>
		Private addRemoveButtonsAgent As AddRemoveButtonsAgent = Nothing
		''' <summary>
		''' Toolbar whose tools the add/remove menu currently lists. It is set when that menu drops
		''' down and reset to Nothing by CloseAddRemoveButtonsMenu.
		''' </summary>
		Private m_addRemoveButtonsToolbar As UltraToolbar = Nothing
		''' <summary>
		''' Created on the first DropDownToolbarPickerMenu call and reused, with its items rebuilt
		''' on each open.
		''' </summary>
		Private toolbarPickerAgent As ToolbarPickerMenuAgent = Nothing

		Friend Sub New( toolbar As UltraToolbar )
			MyBase.New( "" )

			Me.m_toolbar = toolbar

			' Hands the toolbar's Tools collection to the base at construction; Clone builds its
			' copy through this constructor, so copies do the same.
			MyBase.OnAddedToCollection( toolbar.Tools )

			' Call SetRootTool on the shared props so that the ToolbarsManagerInControl is set
			' on the root tool.
			Me.SharedProps.InternalSetRootTool( Me )
		End Sub

		Friend ReadOnly Property AddRemoveButtonsToolbar() As UltraToolbar
			Get
				Return Me.m_addRemoveButtonsToolbar
			End Get
		End Property

		''' <summary>
		''' False while the agent has never been created, so callers need no null check of their
		''' own.
		''' </summary>
		Friend ReadOnly Property IsAddRemoveButtonsMenuOpen() As Boolean
			Get
				Return ( Not Me.addRemoveButtonsAgent Is Nothing ) AndAlso Me.addRemoveButtonsAgent.IsOpen
			End Get
		End Property

		Friend ReadOnly Property IsToolbarPickerMenuOpen() As Boolean
			Get
				Return ( Not Me.toolbarPickerAgent Is Nothing ) AndAlso Me.toolbarPickerAgent.IsOpen
			End Get
		End Property

		Friend ReadOnly Property Toolbar() As UltraToolbar
			Get
				Return Me.m_toolbar
			End Get
		End Property

		''' <summary>
		''' True only when the manager in control shows the quick customize button and at least one
		''' candidate toolbar allows customizing. The candidates are the toolbar picker root
		''' toolbars; if there are none, the tool's own toolbar decides. Example: with roots A (not
		''' allowed) and B (allowed) the loop returns True at B; with no roots it returns the own
		''' toolbar's setting.
		''' </summary>
		Friend ReadOnly Property AreAnyToolbarsCustomizable() As Boolean
			Get
				If Not Me.ToolbarsManagerInControl Is Nothing AndAlso Me.ToolbarsManagerInControl.ShowQuickCustomizeButton Then
					Dim rootToolbars() As UltraToolbar = Me.Toolbar.GetToolbarPickerRootToolbars()

					If rootToolbars Is Nothing OrElse rootToolbars.Length < 1 Then
						Return Me.Toolbar.SettingsResolved.AllowCustomizeResolved
					Else
						Dim toolbar As UltraToolbar
						For Each toolbar In rootToolbars
							If toolbar.SettingsResolved.AllowCustomizeResolved Then
								Return True
							End If
						Next
					End If
				End If

				Return False
			End Get
		End Property

		''' <summary>
		''' Sizes the tool from the chevron bitmap: its extent across the toolbar plus one pixel and
		''' a border on each side gives the width, and twice that extent plus borders gives the
		''' height. Vertical toolbars use the bitmap Height, horizontal ones its Width. Example: a
		''' bitmap Width of 5 with a border width of 1 gives 8 by 12 on a horizontal toolbar.
		''' </summary>
		Protected Friend Overrides Function CalculateLogicalSizeOfToolInstance() As Size
			Dim toolbar As UltraToolbar = Me.OwningToolbarInternal

			Dim arrowBitmap As Image = ToolbarsManager.GetChevronBitmap( True, Me.IsVertical )

			Dim width As Integer, height As Integer
			If Me.IsVertical Then
				width = arrowBitmap.Height + 1 + 2 * ToolBase.DEFAULT_BORDER_WIDTH
				height = arrowBitmap.Height * 2 + 2 * ToolBase.DEFAULT_BORDER_WIDTH
			Else
				width = arrowBitmap.Width + 1 + 2 * ToolBase.DEFAULT_BORDER_WIDTH
				height = arrowBitmap.Width * 2 + 2 * ToolBase.DEFAULT_BORDER_WIDTH
			End If

			' Two extra pixels of width are added only when MSColors exists and the toolbar is
			' docked, not floating.
			If Not Me.ToolbarsManager.MSColors Is Nothing AndAlso Me.Toolbar.DockedPosition <> DockedPosition.Floating Then
				width += 2
			End If

			Return New Size( width, height )
		End Function

		''' <summary>
		''' Withdraws queued drop-down requests from DropdownCloseupManager for each sub-menu agent
		''' that exists and for the tool's own menu agent.
		''' </summary>
		Friend Sub CancelPendingDropDowns()
			If Not Me.toolbarPickerAgent Is Nothing Then
				Me.ToolbarsManager.DropdownCloseupManager.CancelPendingDropdownRequest( Me.toolbarPickerAgent )
			End If

			If Not Me.addRemoveButtonsAgent Is Nothing Then
				Me.ToolbarsManager.DropdownCloseupManager.CancelPendingDropdownRequest( Me.addRemoveButtonsAgent )
			End If

			Me.ToolbarsManager.DropdownCloseupManager.CancelPendingDropdownRequest( Me.MenuAgent )
		End Sub

		''' <summary>
		''' Closes the add/remove menu if it is open, cancels any pending request to open it,
		''' forgets the listed toolbar and invalidates the main popup so it repaints.
		''' </summary>
		Friend Sub CloseAddRemoveButtonsMenu()
			If Not Me.addRemoveButtonsAgent Is Nothing Then
				If Me.addRemoveButtonsAgent.IsOpen Then
					Me.addRemoveButtonsAgent.CloseDropDown( False )
				End If

				Me.ToolbarsManager.DropdownCloseupManager.CancelPendingDropdownRequest( Me.addRemoveButtonsAgent )
			End If

			Me.m_addRemoveButtonsToolbar = Nothing

			If Not Me.MenuAgent.PopupControl Is Nothing Then
				Me.MenuAgent.PopupControl.Invalidate()
			End If
		End Sub

		''' <summary>
		''' The add/remove menu is closed first, so closing the picker also leaves that menu closed
		''' and its pending request cancelled.
		''' </summary>
		Friend Sub CloseToolbarPickerMenu()
			Me.CloseAddRemoveButtonsMenu()

			If Not Me.toolbarPickerAgent Is Nothing Then
				If Me.toolbarPickerAgent.IsOpen Then
					Me.toolbarPickerAgent.CloseDropDown( False )
				End If

				Me.ToolbarsManager.DropdownCloseupManager.CancelPendingDropdownRequest( Me.toolbarPickerAgent )
			End If

			If Not Me.MenuAgent.PopupControl Is Nothing Then
				Me.MenuAgent.PopupControl.Invalidate()
			End If
		End Sub

		''' <summary>
		''' If the menu is already open for the same toolbar, nothing happens; if it is open for a
		''' different toolbar, it is closed first and then refilled. Items are one
		''' AddRemoveToolMenuItem per tool that is not hidden by MDI merge, has an underlying tool
		''' and is visible for the toolbar's orientation, followed by reset and customize entries
		''' when allowed.
		''' </summary>
		Friend Sub DropDownAddRemoveButtonsMenu( toolbar As UltraToolbar, owningControl As Control, point As Point, exclusionRect As Rectangle, dropDownPosition As DropDownPosition, delay As Boolean, closeIfAlreadyOpen As Boolean, alignRight As Boolean, autocloseDropdown As Boolean )
			If Not Me.addRemoveButtonsAgent Is Nothing AndAlso Me.addRemoveButtonsAgent.IsOpen Then
				If Me.m_addRemoveButtonsToolbar Is toolbar Then
					Return
				End If

				Me.CloseAddRemoveButtonsMenu()
			End If

			' Gives this tool's toolbar the capture and makes this tool the active tool before the
			' menu opens.
			Me.ToolbarsManager.ToolbarWithCapture = Me.Toolbar
			Me.ToolbarsManager.InternalSetActiveTool( Me, True, True )

			If Me.addRemoveButtonsAgent Is Nothing Then
				Me.addRemoveButtonsAgent = New AddRemoveButtonsAgent( Me )
			Else
				Me.addRemoveButtonsAgent.MenuItems.Clear()
			End If

			' Recorded before the items are built, so the same-toolbar check at the top works on
			' the next call.
			Me.m_addRemoveButtonsToolbar = toolbar

			Dim tool As ToolBase
			For Each tool In toolbar.Tools
				' Example: a visible tool whose IsVisibleOnToolbars is False is skipped on a
				' horizontal toolbar, but on a vertical toolbar it is listed if
				' IsVisibleOnVerticalToolbars is True.
				If Not tool.IsHiddenByMdiMerge AndAlso Not tool.UnderlyingTool Is Nothing AndAlso tool.SharedProps.Visible Then

					' Only add to the list if it is visible
					' based on the orientation of the toolbar.
					' 
					If toolbar.IsVertical Then
						If Not tool.IsVisibleOnVerticalToolbars Then
							Continue For
						End If
					Else
						If Not tool.IsVisibleOnToolbars Then
							Continue For
						End If
					End If

					Dim buttonItem As New AddRemoveToolMenuItem( tool )
					Me.addRemoveButtonsAgent.MenuItems.Add( buttonItem )

				End If
			Next

			' Reset and customize entries come after the tool items, and only when this toolbar
			' allows customizing and the button is shown. The customize entry also needs the style
			' checked next and the customize dialog option.
			If toolbar.SettingsResolved.AllowCustomizeResolved AndAlso Me.ToolbarsManagerInControl.ShowQuickCustomizeButton Then

				Me.addRemoveButtonsAgent.MenuItems.Add( New ResetToolbarMenuItem( toolbar, Me.addRemoveButtonsAgent ) )

				If Me.ToolbarsManager.Style = UltraWinToolbars.ToolbarStyle.Office2000 AndAlso _
					Me.ToolbarsManager.IsCustomizeOptionEnabled(RuntimeCustomizationOptions.AllowCustomizeDialog) Then

					Me.addRemoveButtonsAgent.MenuItems.Add( New CustomizeMenuItem( Me.addRemoveButtonsAgent ) )
				End If
			End If

			' Now call DropDown to make it show the popup control and thereby invoke OnDropDown
			' for the drop down tool.
			'
			Me.addRemoveButtonsAgent.DropDown( owningControl, point, exclusionRect, dropDownPosition, delay, closeIfAlreadyOpen, alignRight, autocloseDropdown )
		End Sub

		''' <summary>
		''' Opens the picker with each root toolbar of the QuickCustomizeAgent that allows
		''' customizing, followed by a customize entry. Unlike the add/remove menu, a picker that is
		''' already open is left as is and the call returns.
		''' </summary>
		Friend Sub DropDownToolbarPickerMenu( owningControl As Control, point As Point, exclusionRect As Rectangle, dropDownPosition As DropDownPosition, delay As Boolean, closeIfAlreadyOpen As Boolean, alignRight As Boolean, autocloseDropdown As Boolean )
			If Not Me.toolbarPickerAgent Is Nothing AndAlso Me.toolbarPickerAgent.IsOpen Then
				Return
			End If

			Me.ToolbarsManager.ToolbarWithCapture = Me.Toolbar
			Me.ToolbarsManager.InternalSetActiveTool( Me, True, True )

			' Items are cleared and rebuilt on every open, so they follow the current
			' AllowCustomize settings.
			If Me.toolbarPickerAgent Is Nothing Then
				Me.toolbarPickerAgent = New ToolbarPickerMenuAgent( Me )
			Else
				Me.toolbarPickerAgent.MenuItems.Clear()
			End If

			Dim quickCustomizeAgent As QuickCustomizeAgent = TryCast( Me.MenuAgent, QuickCustomizeAgent )

			If Me.ToolbarsManagerInControl.ShowQuickCustomizeButton Then
				' Tracks whether any toolbar made the list, so a customize entry is never added on
				' its own.
				Dim hasAddedRootToolBars As Boolean = False
				Dim toolbar As UltraToolbar
				For Each toolbar In quickCustomizeAgent.RootToolbars
					If toolbar.SettingsResolved.AllowCustomizeResolved Then
						Dim toolbarItem As New ToolbarPickerMenuItem( Me, toolbar )
						Me.toolbarPickerAgent.MenuItems.Add( toolbarItem )

						hasAddedRootToolBars = True
					End If
				Next

				If hasAddedRootToolBars AndAlso Me.ToolbarsManagerInControl.IsCustomizeOptionEnabled( RuntimeCustomizationOptions.AllowCustomizeDialog ) Then
					Me.toolbarPickerAgent.MenuItems.Add( New CustomizeMenuItem( Me.toolbarPickerAgent ) )
				End If
			End If


			' Now call DropDown to make it show the popup control and thereby invoke OnDropDown
			' for the drop down tool.
			'
			Me.toolbarPickerAgent.DropDown( owningControl, point, exclusionRect, dropDownPosition, delay, closeIfAlreadyOpen, alignRight, autocloseDropdown )
		End Sub

		''' <summary>
		''' Zero while closed. When open, it counts one for the add/remove accessible object plus
		''' each tool on the agent's bumped tools toolbar. Example: 3 bumped tools give 4 children,
		''' with indices 0 to 2 for the tools and 3 for the add/remove object.
		''' </summary>
		Protected Overrides ReadOnly Property AccessibleChildCount() As Integer
			Get
				If Not Me.IsOpen Then
					Return 0
				End If

				' +1 for the AddRemoveButtons object
				Dim childCount As Integer = 1

				Dim agent As QuickCustomizeAgent = TryCast( Me.MenuAgent, QuickCustomizeAgent )
				If Not agent Is Nothing Then
					If Not agent.BumpedToolsToolbar Is Nothing Then
						childCount += agent.BumpedToolsToolbar.Tools.Count
					End If
				End If

				Return childCount
			End Get
		End Property

		''' <summary>
		''' Floating toolbars get a medium arrow; docked toolbars get an extra large one with large
		''' images and a small one otherwise. A Nothing toolbar falls into the docked branch.
		''' </summary>
		Protected Friend Overrides ReadOnly Property ArrowSize() As ArrowUIElement.ArrowSize
			Get
				If Not Me.Toolbar Is Nothing AndAlso Me.Toolbar.DockedPosition = DockedPosition.Floating Then
					Return ArrowUIElement.ArrowSize.Medium
				Else
					If Me.UseLargeImagesOnToolbarResolved Then
						Return ArrowUIElement.ArrowSize.ExtraLarge
					Else
						Return ArrowUIElement.ArrowSize.Small
					End If
				End If
			End Get
		End Property

		''' <summary>
		''' Builds the copy through the constructor with the same toolbar, then copies settings with
		''' InitializeFrom.
		''' </summary>
		Protected Friend Overrides Function Clone( cloneNewInstance As Boolean ) As ToolBase
			Dim newTool As New QuickCustomizeTool( Me.m_toolbar )
			newTool.InitializeFrom( Me, cloneNewInstance )
			Return newTool
		End Function

		''' <summary>
		''' The main menu starts with the add/remove entry only if customizing is allowed when the
		''' agent is created; RefreshDropDownContents repeats this check after reinitializing.
		''' </summary>
		Friend Overrides Function CreateMenuAgent() As MenuAgentBase
			Dim quickCustomizeAgent As New QuickCustomizeAgent( Me )

			' If any of the toolbars are customizable which is the case immediately after 
			' toolbarsmanager has been loaded, add the "Add or Remove buttons" menu item.
			'
			If Me.AreAnyToolbarsCustomizable Then
				quickCustomizeAgent.MenuItems.Add( New AddRemoveButtonsMenuItem( Me ) )
			End If

			Return quickCustomizeAgent
		End Function

		Protected Overrides ReadOnly Property DefaultAccessibleRole() As System.Windows.Forms.AccessibleRole
			Get
				Return System.Windows.Forms.AccessibleRole.ButtonMenu
			End Get
		End Property

		Protected Overrides ReadOnly Property DefaultDropDownArrowStyle() As DropDownArrowStyle
			Get
				Return UltraWinToolbars.DropDownArrowStyle.Standard
			End Get
		End Property

		''' <summary>
		''' Indices below the bumped tool count map to those tools. Any other index, including a
		''' negative one, returns the add/remove object, which is created once and cached.
		''' </summary>
		Protected Overrides Function GetAccessibleChild( index As Integer ) As System.Windows.Forms.AccessibleObject
			If Not Me.IsOpen Then
				Return Nothing
			End If

			Dim agent As QuickCustomizeAgent = TryCast( Me.MenuAgent, QuickCustomizeAgent )
			If Not agent Is Nothing Then
				If Not agent.BumpedToolsToolbar Is Nothing AndAlso _
					index >= 0 AndAlso index < agent.BumpedToolsToolbar.Tools.Count Then

					Return agent.BumpedToolsToolbar.Tools( index ).AccessibilityObject
				End If
			End If

			If Me.m_addRemoveButtonAccessibleObject Is Nothing Then
				Me.m_addRemoveButtonAccessibleObject = New AddRemoveButtonAccessibleObject( Me )
			End If

			Return Me.m_addRemoveButtonAccessibleObject.AccessibleObject
		End Function

		''' <summary>
		''' previousElement is reused only when its type is exactly QuickCustomizeToolUIElement,
		''' because of the GetType comparison, and it already belongs to parentElement. Otherwise a
		''' new element is created for this tool's toolbar.
		''' </summary>
		Protected Overrides Function GetToolbarUIElement( tool As ToolBase, parentElement As UIElement, previousElement As UIElement, drawAsActive As Boolean, drawAsPressed As Boolean ) As UIElement
			Dim previousQCToolElement As QuickCustomizeToolUIElement = Nothing

			If Not previousElement Is Nothing AndAlso previousElement.GetType() Is GetType( QuickCustomizeToolUIElement ) Then
				previousQCToolElement = TryCast( previousElement, QuickCustomizeToolUIElement )
			End If

			Dim element As QuickCustomizeToolUIElement
			If previousQCToolElement Is Nothing OrElse previousQCToolElement.Parent IsNot parentElement Then
				element = New QuickCustomizeToolUIElement( parentElement, Me.m_toolbar )
			Else
				previousQCToolElement.InitializeElement( Me.m_toolbar )
				element = previousQCToolElement
			End If

			Return element
		End Function

		Protected Friend Overrides Function GetToolbarUIElementType() As System.Type
			Return GetType( QuickCustomizeToolUIElement )
		End Function

		''' <summary>
		''' Only dirties the owner elements when the tool is deactivated; no menu is closed here.
		''' </summary>
		Protected Friend Overrides Sub OnDeactivate()
			Me.DirtyOwnerElements()
		End Sub

		''' <summary>
		''' Does nothing without a menu agent. Otherwise it reinitializes the agent and re-adds the
		''' add/remove entry under the same rule as CreateMenuAgent.
		''' </summary>
		Protected Friend Overrides Sub RefreshDropDownContents()
			If Me.MenuAgent Is Nothing Then
				Return
			End If

			' Clear the menu and re-initialize it.
			Me.MenuAgent.ReInitialize()

			' refresh the Add or Remove buttons menu item. If any of the toolbars are 
			' customizable which is the case immediately after 
			' toolbarsmanager has been loaded, add the "Add or Remove buttons" menu item.
			'
			If Me.AreAnyToolbarsCustomizable Then
				Me.MenuAgent.MenuItems.Add( New AddRemoveButtonsMenuItem( Me ) )
			End If
		End Sub

		''' <summary>
		''' Fills colours specific to this tool before the base call. Each assignment runs only when
		''' its property is requested, and then removes that bit from requestedProps. Most
		''' assignments also require that the property has not been set already.
		''' </summary>
		Protected Overrides Sub ResolveAppearancePhase( phase As ToolBase.AppearanceResolutionPhase, manager As UltraToolbarsManager, menuSettings As MenuSettings, toolbarSettings As ToolbarSettings, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, editArea As Boolean, drawAsActive As Boolean, drawAsPressed As Boolean, largeImages As Boolean )
			' Hot-track colours apply only with MSColors and while the tool is closed; the open
			' state is handled in the ToolOwner phase below.
			If phase = AppearanceResolutionPhase.HotTrack AndAlso _
				Not manager.MSColors Is Nothing AndAlso _
				Not Me.IsOpen Then

				If Me.Toolbar.DockedPosition = DockedPosition.Floating Then

					' Clearing a flag keeps the others: for example, BackColor plus BorderColor
					' becomes BorderColor alone.
					If ( requestedProps And AppearancePropFlags.BackColor ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) Then
						appearance.BackColor = Me.ToolbarsManager.MSColors.HighlightQuickCustomizeFloating
						requestedProps = requestedProps And Not AppearancePropFlags.BackColor
					End If
				Else
					If ( requestedProps And AppearancePropFlags.BackColor ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) Then
						appearance.BackColor = Me.ToolbarsManager.MSColors.HighlightQuickCustomizeGradientLight
						requestedProps = requestedProps And Not AppearancePropFlags.BackColor
					End If

					If ( requestedProps And AppearancePropFlags.BackColor2 ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor2 ) Then
						appearance.BackColor2 = Me.ToolbarsManager.MSColors.HighlightQuickCustomizeGradientDark
						requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
					End If

					If ( requestedProps And AppearancePropFlags.BackGradientStyle ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackGradientStyle ) Then
						' The gradient runs across the toolbar: horizontal for a vertical toolbar
						' and vertical for a horizontal one.
						If Me.IsVertical Then
							appearance.BackGradientStyle = GradientStyle.Horizontal
						Else
							appearance.BackGradientStyle = GradientStyle.Vertical
						End If

						requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
					End If
				End If
			End If

			If phase = AppearanceResolutionPhase.ToolOwner Then
				' Needs BorderColor requested, a toolbar owner, an open tool and one of the styles
				' tested by IsXpOr2003OrVS2005Style. This branch does not check
				' HasPropertyBeenSet, so it overwrites a value that is already present.
				If ( requestedProps And AppearancePropFlags.BorderColor ) <> 0 AndAlso Me.OwnerIsToolbarInternal AndAlso Me.IsOpen AndAlso manager.IsXpOr2003OrVS2005Style Then
					If manager.Style = ToolbarStyle.Office2000 OrElse Me.ToolbarsManager.MSColors Is Nothing Then
						appearance.BorderColor = Infragistics.Shared.XPItemColor.MenuDroppedBorder
					Else
						appearance.BorderColor = Me.ToolbarsManager.MSColors.PopupMenuBorder
					End If

					requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
				End If

				' With the style compared here, an open tool on a toolbar gets the system Control
				' colour as its background, also without checking for an earlier value.
				If ( requestedProps And AppearancePropFlags.BackColor ) <> 0 AndAlso Me.OwnerIsToolbarInternal AndAlso Me.IsOpen AndAlso manager.Style = ToolbarStyle.Office2000 Then
					appearance.BackColor = SystemColors.Control
					requestedProps = requestedProps And Not AppearancePropFlags.BackColor
				End If

				' Handle quickcustomize tool's appearance when the toolbar containing it is
				' not open i.e. when the quick customize toolbar is being drawn in place of
				' some hidden toolbars.
				' 
				If Not manager.MSColors Is Nothing Then
					' When open, a floating toolbar gets a single BackColor and no BackColor2,
					' while a docked one gets a dark-to-light pair. When closed, only docked
					' toolbars get colours, in light-to-dark order.
					If Me.IsOpen Then
						If ( requestedProps And AppearancePropFlags.BackColor ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) Then
							If Me.Toolbar.DockedPosition = DockedPosition.Floating Then
								appearance.BackColor = Me.ToolbarsManager.MSColors.QuickCustomizeOpenFloating
							Else
								appearance.BackColor = Me.ToolbarsManager.MSColors.QuickCustomizeOpenGradientDark
							End If

							requestedProps = requestedProps And Not AppearancePropFlags.BackColor
						End If

						If ( requestedProps And AppearancePropFlags.BackColor2 ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor2 ) Then
							If Me.Toolbar.DockedPosition <> DockedPosition.Floating Then
								appearance.BackColor2 = Me.ToolbarsManager.MSColors.QuickCustomizeOpenGradientLight
								requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
							End If
						End If
					Else
						If ( requestedProps And AppearancePropFlags.BackColor ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) Then
							If Me.Toolbar.DockedPosition <> DockedPosition.Floating Then
								appearance.BackColor = Me.ToolbarsManager.MSColors.QuickCustomizeGradientLight
								requestedProps = requestedProps And Not AppearancePropFlags.BackColor
							End If
						End If

						If ( requestedProps And AppearancePropFlags.BackColor2 ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor2 ) Then
							If Me.Toolbar.DockedPosition <> DockedPosition.Floating Then
								appearance.BackColor2 = Me.ToolbarsManager.MSColors.QuickCustomizeGradientDark
								requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
							End If
						End If
					End If

					' The gradient style is set only for docked toolbars, with the same
					' cross-toolbar direction as in the hot-track branch.
					If ( requestedProps And AppearancePropFlags.BackGradientStyle ) <> 0 AndAlso Not appearance.HasPropertyBeenSet( AppearancePropFlags.BackGradientStyle ) Then
						If Me.Toolbar.DockedPosition <> DockedPosition.Floating Then
							If Me.IsVertical Then
								appearance.BackGradientStyle = GradientStyle.Horizontal
							Else
								appearance.BackGradientStyle = GradientStyle.Vertical
							End If

							requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
						End If
					End If
				End If
			End If

			' The base resolution runs last, so it only sees the flags left after the overrides
			' above.
			MyBase.ResolveAppearancePhase( phase, manager, menuSettings, toolbarSettings, appearance, requestedProps, editArea, drawAsActive, drawAsPressed, largeImages )
		End Sub

		''' <summary>
		''' Created lazily by GetAccessibleChild and reused on later calls.
		''' </summary>
		Private m_addRemoveButtonAccessibleObject As AddRemoveButtonAccessibleObject

		''' <summary>
		''' Accessible object for the add/remove entry: a leaf menu item with no children, focus,
		''' selection or navigation. Its name and shortcut are derived from the manager's
		''' AddRemoveButtonsLiteral.
		''' </summary>
		Private Class AddRemoveButtonAccessibleObject
			Inherits AccessibleObjectWrapper

			Private tool As QuickCustomizeTool

			Public Sub New( tool As QuickCustomizeTool )
				Me.tool = tool
			End Sub

			Public Overrides ReadOnly Property Bounds() As Rectangle
				Get
					' Converts the tool's element rect to screen coordinates. If there is no
					' element, or the conversion throws, an empty rectangle is returned.
					Dim uiElement As UIElement = Me.tool.UIElement

					If uiElement Is Nothing Then
						Return Rectangle.Empty
					Else
						Try
							Return uiElement.Control.RectangleToScreen( uiElement.Rect )
						Catch
							Return Rectangle.Empty
						End Try
					End If
				End Get
			End Property

			Public Overrides ReadOnly Property Description() As String
				Get
					Return Nothing
				End Get
			End Property

			Public Overrides Function GetChild( index As Integer ) As System.Windows.Forms.AccessibleObject
				Return Nothing
			End Function

			Public Overrides Function GetChildCount() As Integer
				Return 0
			End Function

			Public Overrides Function GetFocused() As System.Windows.Forms.AccessibleObject
				Return Nothing
			End Function

			''' <summary>
			''' Marshalling goes through the manager's DockWithinContainer control.
			''' </summary>
			Protected Overrides Function GetMarshallingControl() As Control
				Return Me.tool.ToolbarsManagerInControl.DockWithinContainer
			End Function

			Public Overrides Function GetSelected() As System.Windows.Forms.AccessibleObject
				Return Nothing
			End Function

			Public Overrides Function HitTest( x As Integer, y As Integer ) As System.Windows.Forms.AccessibleObject
				Return MyBase.HitTest( x, y )
			End Function

			Public Overrides ReadOnly Property KeyboardShortcut() As String
				Get
					' Uses the first mnemonic character of the literal; a null character means
					' there is no mnemonic and is reported as Nothing.
					Dim c As Char = Utilities.GetFirstMnemonicChar( Me.tool.ToolbarsManager.AddRemoveButtonsLiteral )

					If [Object].Equals( c, ControlChars.NullChar ) Then
						Return Nothing
					Else
						Return New [String]( c, 1 )
					End If
				End Get
			End Property

			Public Overrides Property Name() As String
				Get
					' An explicitly set non-empty name takes precedence; otherwise the literal is
					' returned with its mnemonic markers stripped.
					Dim str As String = MyBase.Name

					If str IsNot Nothing AndAlso str.Length > 0 Then
						Return str
					End If

					Return Utilities.StripMnemonics( Me.tool.ToolbarsManager.AddRemoveButtonsLiteral )
				End Get
				Set( value As String )
					MyBase.Name = value
				End Set
			End Property

			Public Overrides Function Navigate( navdir As System.Windows.Forms.AccessibleNavigation ) As System.Windows.Forms.AccessibleObject
				Return Nothing
			End Function

			Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
				Get
					' The owning tool's accessibility object, matching GetAccessibleChild, which
					' returns this object as one of the tool's children.
					Return Me.tool.AccessibilityObject
				End Get
			End Property

			Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
				Get
					Return System.Windows.Forms.AccessibleRole.MenuItem
				End Get
			End Property

			Public Overrides Sub [Select]( flags As System.Windows.Forms.AccessibleSelection )
				' Nop
			End Sub

			''' <summary>
			''' Reported only as Selectable; no focused or selected flags are added, even while the
			''' menu is open.
			''' </summary>
			Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
				Get
					Dim states As System.Windows.Forms.AccessibleStates = System.Windows.Forms.AccessibleStates.Selectable

					Return states
				End Get
			End Property

		End Class

	End Class

End Namespace
