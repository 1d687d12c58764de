' Implements a button element for one TaskPaneNavigationTool in a navigation button area. It turns
' mouse input into the toolbars manager's active-tool and tooltip state. The tool is bound by
' Initialize, and the manager is reached through that tool. Most handlers exit early when there is
' no manager or when the manager is customizing. Mouse enter and mouse down make the tool active,
' and mouse leave releases it. A click activates the tool, closes popups, fires the tool's click
' and resets the button state. ButtonStyle, ButtonState and InitAppearance combine the active
' tool, the hover flag and the manager style to choose visuals.
Imports System.ComponentModel.Design

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms
Imports System.Drawing
Imports Infragistics.Win.Printing
Imports Infragistics.Shared
Imports Infragistics.Win.Design
Imports System.ComponentModel
Imports System.Drawing.Design


Namespace Infragistics.Win.UltraWinToolbars
	Public Class NavigationButtonUIElement
		Inherits ImageAndTextButtonUIElement

#Region "Member Variables"

		''' <summary>
		''' ToolbarsManager returns Nothing when no tool is bound. Handlers that bail out on a
		''' missing manager can therefore use Me.Tool afterwards without a null check.
		''' </summary>
		Private toolValue As TaskPaneNavigationTool

#End Region 'Member Variables

#Region "Infrastructure"

#Region "Internal"
		''' <summary>
		''' The tool is bound at once, so PrimaryContext is set before the element is used.
		''' </summary>
		Friend Sub New(ByVal parent As NavigationButtonAreaUIElement, ByVal tool As TaskPaneNavigationTool)
			MyBase.New(parent)
			Me.Initialize(tool)
		End Sub

#End Region

		Friend ReadOnly Property Tool() As TaskPaneNavigationTool
			Get
				Return Me.toolValue
			End Get
		End Property

#Region "Private"
		''' <summary>
		''' Nothing when no tool is bound; callers use that as their signal to do nothing.
		''' </summary>
		Private ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				If Not Me.toolValue Is Nothing Then
					Return Me.Tool.ToolbarsManager
				Else
					Return Nothing
				End If
			End Get
		End Property
#End Region

#End Region 'Infrastructure

#Region "Method Overrides"

#Region "ButtonClick"
		Protected Overrides Function ButtonClick() As Boolean

			Dim t As ToolBase = Me.Tool
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			' While customizing, or without a tool or manager, the click falls straight through to
			' the base handler.
			If Not t Is Nothing AndAlso Not manager Is Nothing AndAlso Not manager.Customizing Then

				' A disabled tool gets only the base click behavior: no activation, no popup
				' closing, no tool click.
				If Not t.EnabledResolved Then
					Return MyBase.ButtonClick()
				End If

				If Not manager.ActiveTool Is t Then
					' The tool is made active before popups are closed and before its click fires.
					Me.ToolbarsManager.InternalSetActiveTool(t, True, True, True)
				End If


				manager.PopupManager.CloseAllPopups()

				Me.DirtyChildElements()

				If Not Me.toolValue Is Nothing Then
					' Raises the tool's own click after activation, popup closing and dirtying of
					' the children.
					Me.toolValue.OnToolClick()
				End If
				Me.ResetButtonState()
				' The click may have disabled the tool. In that case the hover and pressed bits
				' are cleared directly in the field and the parent is re-laid out, so the
				' now-disabled button does not stay drawn hot or pressed.
				If Not Me.toolValue Is Nothing AndAlso Not Me.toolValue.EnabledResolved Then
					' Please see the comments in ~.Resolve methods in UIElement classes
					' (ResolveUIElementAppearance method, ResolveScrollbarUIElementAppearance
					' methods and such for more info).
					Me.buttonStateValue = Me.buttonStateValue And Not (UIElementButtonState.MouseDown Or UIElementButtonState.MouseOver)
					If Not Me.parentElement Is Nothing Then
						Me.parentElement.DirtyChildElements(False)
					End If
				End If
			End If

			' The base click always runs last, on every path except the disabled-tool early
			' return, which calls it too.
			Return MyBase.ButtonClick()
		End Function

#End Region 'ButtonClick

#Region "ButtonStyle"
		Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
			Get
				Dim manager As UltraToolbarsManager = Me.ToolbarsManager
				If Not manager Is Nothing Then
					' Reads MyBase.ButtonState because this class's ButtonState getter queries
					' ButtonStyle, which would recurse. A tool that is hovered but not active
					' draws borderless; for example, under Office2003 the active tool gets
					' Office2003ToolbarButton and a hovered inactive one gets Borderless.
					If Not (Me.Tool Is manager.ActiveTool) AndAlso (CInt(MyBase.ButtonState) And CInt(UIElementButtonState.MouseOver)) <> CInt(UIElementButtonState.None) Then
						Return UIElementButtonStyle.Borderless
					End If

					Select Case manager.Style
						Case ToolbarStyle.OfficeXP
							Return UIElementButtonStyle.OfficeXPToolbarButton

						Case ToolbarStyle.Office2003
							Return UIElementButtonStyle.Office2003ToolbarButton

						Case ToolbarStyle.VisualStudio2005

							Return UIElementButtonStyle.VisualStudio2005Button

						Case Else
							' In other cases return soft borderless style. We used to return none
							' previously but it actually should return something idenpendent.
							' Before borderless style was made independent of floating, this code
							' used to call obselete ResolveButtonStyle because some code depends
							' on the floating state. In this element class we don't consider the
							' floating and we just return borderless for all other styles.
							'
							Return UIElementButtonStyle.PopupSoftBorderless

					End Select
				End If

				' Reached only when no manager is available.
				Return UIElementButtonStyle.Borderless
			End Get
		End Property

#End Region 'ButtonStyle

#Region "ButtonState"

		Public Overrides Property ButtonState() As UIElementButtonState
			Get
				If Me.ButtonStyle = UIElementButtonStyle.Button3DOldStyle Then
					Return MyBase.ButtonState
				End If

				Dim manager As UltraToolbarsManager = Me.ToolbarsManager

				If Not manager Is Nothing AndAlso Not manager.ToolBeingEdited Is Nothing Then
					' While any tool is being edited, hover highlighting is suppressed on every
					' navigation button.
					Return MyBase.ButtonState And Not UIElementButtonState.MouseOver
				End If

				If Me.Tool.DrawAsActive Then
					' An active tool looks hot even when the pointer is not over it.
					Return MyBase.ButtonState Or UIElementButtonState.MouseOver
				End If

				Return MyBase.ButtonState
			End Get
			Set(ByVal value As UIElementButtonState)
				MyBase.ButtonState = value
			End Set
		End Property

#End Region 'ButtonState

#Region "DrawTheme"
		''' <summary>
		''' Always returns False and draws nothing itself.
		''' </summary>
		Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
			Return False
		End Function
#End Region 'DrawTheme

#Region "Enabled"
		Public Overrides Property Enabled() As Boolean
			Get
				' Enabled only when a tool is bound and resolves as enabled; only then does the
				' base setting decide.
				If Me.Tool Is Nothing OrElse Not Me.Tool.EnabledResolved Then
					Return False
				End If

				Return MyBase.Enabled
			End Get
			Set(ByVal value As Boolean)
				MyBase.Enabled = value
			End Set
		End Property
#End Region 'Enabled

#Region "InitAppearance"

		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			If manager Is Nothing Then
				' Without a manager the appearance is left exactly as passed in.
				Return
			End If

			' Treated as pressed when the tool reports pressed or the mouse is held down over this
			' element.
			Me.Tool.ResolveAppearance(appearance, requestedProps, Me.Tool.DrawAsActive, Me.Tool.IsPressed OrElse Me.IsMouseDownAndOver)

			' Tools shown in the navigation area stop here whenever MSColors exist, keeping the
			' tool's resolved colors without the darkening below.
			If Me.Tool.OwningTaskPaneToolbar.IsToolDisplayedInNavigationArea(Me.Tool) Then
				If Not manager.MSColors Is Nothing Then
					Return
				End If
			End If

			' When tool is highlighted, darken the appearance backcolor if its highlight or pressed back color
			'
			If Me.Tool.DrawAsActive AndAlso manager.IsXpOr2003OrVS2005Style Then
				' Pressed look applies when the mouse is down over the element, or when it hovers
				' a pressed tool that has no popup.
				If Me.IsMouseDownAndOver OrElse (Me.IsMouseOver AndAlso Me.Tool.IsPressed AndAlso Me.Tool.PopupTool Is Nothing) Then
					' The two highlight colors map to the mouse-down highlight. Any other color is
					' darkened by 25, or by 30 under VisualStudio2005.
					If appearance.BackColor = XPItemColor.HighlightMouseOver OrElse appearance.BackColor = XPItemColor.HighlightStateToolPressed Then
						appearance.BackColor = XPItemColor.HighlightMouseDown
					ElseIf manager.Style <> ToolbarStyle.VisualStudio2005 Then
						appearance.BackColor = UltraToolbarsManager.DarkenColor(appearance.BackColor, 25)
					Else
						appearance.BackColor = UltraToolbarsManager.DarkenColor(appearance.BackColor, 30)
					End If
				End If
			End If

		End Sub

#End Region 'InitAppearance

#Region "OnButtonStateChange"
		Protected Overrides Sub OnButtonStateChange()
			MyBase.OnButtonStateChange()

			' The parent is re-laid out on each state change, except for state-button tools or
			' while a paint is in progress.
			If Not TypeOf Me.Tool.UnderlyingTool Is StateButtonTool AndAlso Not Me.IsDrawing Then
				Me.Parent.DirtyChildElements()
			End If
		End Sub

#End Region 'OnButtonStateChange

#Region "OnDoubleClick"
		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
			' A disabled tool swallows the double click; with no tool bound, the base handler
			' still runs.
			If Not Nothing Is Me.Tool AndAlso Not Me.Tool.EnabledResolved Then
				Return
			End If

			MyBase.OnDoubleClick(adjustableArea)
		End Sub
#End Region 'OnDoubleClick

#Region "OnMouseDown"
		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean

			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			' Returns True without calling the base handler while customizing or when disabled, so
			' the base pressed state is never entered.
			If manager Is Nothing OrElse manager.Customizing Then
				Return True
			End If

			If Not Me.Tool.EnabledResolved Then
				Return True
			End If

			If Not Me.ToolbarsManager.ActiveTool Is Me.Tool Then
				' Activation happens before the base handler processes the press.
				Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, True, True)
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function
#End Region 'OnMouseDown

#Region "OnMouseEnter"

		Protected Overrides Sub OnMouseEnter()
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager


			If manager Is Nothing OrElse manager.Customizing Then
				Return
			End If

			' The tooltip is shown even for a disabled tool.
			Me.Tool.DisplayToolTip()
			If Me.Tool.EnabledResolved Then
				Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, False)

				' If activation went to another tool, the hover handling stops here.
				If Me.ToolbarsManager.ActiveTool Is Nothing OrElse Not Me.ToolbarsManager.ActiveTool.Equals(Me.Tool) Then
					Return
				End If

				' Capture release is blocked while the quick-customize dropdown or open submenus
				' are closed. The Finally block restores it even if closing throws.
				Me.ToolbarsManager.AllowToolbarCaptureRelease = False
				Try
					If Not Me.Tool.OwningToolbarInternal.QuickCustomizeTool Is Nothing AndAlso Me.Tool.OwningToolbarInternal.QuickCustomizeTool.IsOpen Then
						Me.Tool.OwningToolbarInternal.QuickCustomizeTool.MenuAgent.CloseDropDown(True)
					Else
						Me.Tool.OwningToolbarInternal.CloseOpenSubmenuTools(Me.Tool, True)
					End If
				Finally
					Me.ToolbarsManager.AllowToolbarCaptureRelease = True
				End Try
			Else
				Return
			End If

			' Reached only for an enabled tool that actually became active.
			MyBase.OnMouseEnter()
		End Sub

#End Region 'OnMouseEnter

#Region "OnMouseHover"
		Protected Overrides Sub OnMouseHover()
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			If manager Is Nothing Then
				Return
			End If

			' If the mouse hovers over a tool, display its tooltip immediately
			' regardless of the appropriate delay. This means when hovering
			' over buttons, dropdowns or even state items, tooltips will be
			' displayed immediately instead of waiting for the delay.
			'
			manager.ImmediateToolTipDisplayMode = True

			If manager.ActiveTool Is Nothing Then
				' With an active tool present, the tooltip is left to the mouse-move path.
				Me.Tool.DisplayToolTip()
			End If
		End Sub
#End Region 'OnMouseHover

#Region "OnMouseLeave"
		Protected Overrides Sub OnMouseLeave()
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			If manager Is Nothing OrElse manager.Customizing Then
				Return
			End If

			' The tooltip and immediate mode are reset before the enabled check, so disabled tools
			' still clean up.
			Me.Tool.HideToolTip()

			' If the mouse hovers over a tool, display its tooltip immediately
			' regardless of the appropriate delay. This means when hovering
			' over buttons, dropdowns or even state items, tooltips will be
			' displayed immediately instead of waiting for the delay.
			'
			manager.ImmediateToolTipDisplayMode = False

			If Not Me.Tool.EnabledResolved Then
				Return
			End If

			MyBase.OnMouseLeave()

			If Me.Tool.EnabledResolved Then
				' Activation is released only if this tool, or its underlying tool, is the active
				' one. It is kept when the tool's owning toolbar currently holds capture.
				If Me.ToolbarsManager.ActiveTool Is Me.Tool OrElse Me.ToolbarsManager.ActiveTool Is Me.Tool.UnderlyingTool Then
					If Not Me.Tool.OwnerIsToolbarInternal OrElse Not Me.Tool.OwningToolbarInternal Is Me.ToolbarsManager.ToolbarWithCapture Then
						Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, False, False)
					End If
				End If
			End If
		End Sub
#End Region 'OnMouseLeave

#Region "OnMouseMove"
		Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim manager As UltraToolbarsManager = Me.ToolbarsManager

			If manager Is Nothing OrElse manager.Customizing Then
				Return
			End If


			' With nothing active, moves only refresh the tooltip and skip the base handler.
			If manager.ActiveTool Is Nothing Then
				Me.Tool.DisplayToolTip()
				Return
			End If

			' Moves are ignored while a different tool is active.
			If Not manager.ActiveTool.Equals(Me.Tool) Then
				Return
			End If

			Me.Tool.DisplayToolTip()

			MyBase.OnMouseMove(e)
		End Sub

#End Region 'OnMouseMove

#End Region

#Region "Properties"

#Region "Public"

#Region "WantsMouseHoverNotification"
		Protected Overrides ReadOnly Property WantsMouseHoverNotification() As Boolean
			Get
				Dim manager As UltraToolbarsManager = Me.ToolbarsManager

				' Hover notifications are requested only outside customize mode and only when a
				' tool is bound.
				If manager Is Nothing OrElse manager.Customizing Then
					Return False
				End If

				Return Not Me.Tool Is Nothing
			End Get
		End Property
#End Region 'WantsMouseHoverNotification

#End Region 'Public

#End Region 'Properties


#Region "Methods"

#Region "Private"

#Region "Initialize"

		Friend Sub Initialize(ByVal tool As TaskPaneNavigationTool)

			Me.toolValue = tool
			' The tool also becomes the element's PrimaryContext.
			Me.PrimaryContext = tool

		End Sub

#End Region 'Initialize

#End Region 'Private

#End Region 'Methods

	End Class
End Namespace
