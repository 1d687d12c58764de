#Region "Imports"

Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports System.Windows.Forms

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

#Region "ToolMenuItem"
	''' <summary>
	''' Menu item standing for one ToolBase instance; enabled state, image, text, editor, appearance
	''' and click counting are read from the tool on each call rather than stored here.
	''' </summary>
	Friend Class ToolMenuItem
		Inherits Infragistics.Win.UltraWinToolbars.MenuItemBase

#Region "Tool"

		Private _tool As ToolBase = Nothing

#End Region	' Tool

#Region "Constructor"

		Public Sub New(ByVal tool As ToolBase)
			Me._tool = tool
		End Sub

		' Since the menu items are also control-like, the AccessibleRole,
		' AccessibleState and AccessibleValue properties get their value from the
		' tool.
		'
		Friend Overrides ReadOnly Property AccessibleRole() As System.Windows.Forms.AccessibleRole
			Get
				' AddRemoveToolMenuItem and ListToolMenuItem keep the base menu-item accessibility
				' values instead of the tool's.
				If TypeOf Me Is AddRemoveToolMenuItem OrElse TypeOf Me Is ListToolMenuItem Then
					Return MyBase.AccessibleRole
				End If

				Return _tool.AccessibleRoleResolved
			End Get
		End Property

		Friend Overrides ReadOnly Property AccessibleState() As System.Windows.Forms.AccessibleStates
			Get
				If TypeOf Me Is AddRemoveToolMenuItem OrElse TypeOf Me Is ListToolMenuItem Then
					Return MyBase.AccessibleState
				End If

				Return _tool.AccessibleState
			End Get
		End Property

		Protected Overrides Property AccessibleValue() As String
			Get
				If TypeOf Me Is AddRemoveToolMenuItem OrElse TypeOf Me Is ListToolMenuItem Then
					Return MyBase.AccessibleValue
				End If

				Return _tool.AccessibleValue
			End Get
			Set(ByVal value As String)
				' The setter always writes to the tool, even for the two subtypes whose getter
				' returns the base value.
				_tool.AccessibleValue = value
			End Set
		End Property

#End Region	' Constructor

#Region "Activate"

		' We don't have to worry about the activeElement because the parent's activeElement
		' will automatically be set to this one.
		Protected Friend Overrides Sub Activate()
			' Base activation runs first; the tool becomes the manager's active tool only when a
			' manager exists and the item is enabled, can activate and ActivatesTool is True.
			MyBase.Activate()

			' If this element is enabled and actually activates the tool,
			' set the tool active
			If (Not Me.ToolbarsManager Is Nothing) AndAlso _
				Me.Enabled AndAlso Me.CanActivate AndAlso Me.ActivatesTool Then

				' Deactivate makes the matching call with False for the same tool.
				Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, True, False)
			End If
		End Sub

#End Region	' Activate

#Region "CanActivate"

		Protected Friend Overrides ReadOnly Property CanActivate() As Boolean
			Get
				Return _tool.CanActivate
			End Get
		End Property

#End Region	' CanActivate

#Region "CreateAccessibilityInstance"

		Protected Friend Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
			' An item with no tool, or one of the two excluded subtypes, gets the base accessible
			' object.
			If Nothing Is _tool OrElse TypeOf Me Is AddRemoveToolMenuItem OrElse TypeOf Me Is ListToolMenuItem Then
				Return MyBase.CreateAccessibilityInstance()
			End If

			' Return the tool's own accessibility object so that both the
			' tool and the menu item share the same object.
			Return _tool.AccessibilityObject
		End Function 'CreateAccessibilityInstance

#End Region	' CreateAccessibilityInstance

#Region "Deactivate"

		''' <summary>
		''' While disabled, without a manager, or while its tool is the one being edited, nothing is
		''' deactivated, including the base state.
		''' </summary>
		Protected Friend Overrides Sub Deactivate()
			' If the tool is being edited, then do not deactivate it.
			'
			If Me.Enabled AndAlso Not Me.ToolbarsManager Is Nothing AndAlso Me.Tool IsNot Me.ToolbarsManager.ToolBeingEdited Then
				' Call the base class implementation
				MyBase.Deactivate()

				' Keeps the manager's active tool in step with Activate, which set it under the
				' same ActivatesTool condition.
				If Me.ActivatesTool Then
					Me.ToolbarsManager.InternalSetActiveTool(Me.Tool, False, False)
				End If
			End If
		End Sub

#End Region	' Deactivate

#Region "DefaultAction"

		Friend Overrides ReadOnly Property DefaultAction() As String
			Get
				Return _tool.DefaultActionInternal
			End Get
		End Property

#End Region     ' DefaultAction

#Region "DisplayCustomizeContextMenu"

		Protected Friend Overrides Sub DisplayCustomizeContextMenu(ByVal location As System.Drawing.Point)
			' Without an open customize dialog the request is ignored.
			If Not Me.ToolbarsManager.CustomizeDialog Is Nothing Then
				Me.ToolbarsManager.CustomizeDialog.DisplayToolContextMenu(Me.Tool, location)
			End If
		End Sub

#End Region	' DisplayCustomizeContextMenu

#Region "DisplayImage"
		Protected Friend Overrides ReadOnly Property DisplayImage() As Boolean
			Get
				Return Me.Tool.InstanceDisplaysImage
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DisplayText() As Boolean
			Get
				Return Me.Tool.InstanceDisplaysText
			End Get
		End Property
#End Region	' DisplayImage

#Region "DoDefaultAction"

		Friend Overrides Sub DoDefaultAction()
			' If not enabled, don't fire default action
			If Not Me.Enabled Then
				Return
			End If

			Me._tool.DoDefaultActionInternal()
		End Sub

#End Region	' DoDefaultAction

#Region "DrawAsActive"
		Protected Friend Overrides ReadOnly Property DrawAsActive() As Boolean
			Get
				Return Me.Tool.DrawAsActive
			End Get
		End Property
#End Region	' DrawAsActive

#Region "DrawAsPressed/DrawStateUsingCheckmark"

		Protected Friend Overrides ReadOnly Property DrawAsPressed() As Boolean
			Get
				' For a state button, pressed equals Checked.
				If Not Me.Tool Is Nothing AndAlso TypeOf Me.Tool.UnderlyingTool Is StateButtonTool Then
					Return CType(Me.Tool.UnderlyingTool, StateButtonTool).Checked
				End If

				' Other tools look pressed only when they are popup tools drawn as a segmented
				' state button and checked.
				Return Not Me.Tool Is Nothing AndAlso TypeOf Me.Tool.UnderlyingTool Is PopupToolBase AndAlso _
					CType(Me.Tool.UnderlyingTool, PopupToolBase).DropDownArrowStyleResolved = DropDownArrowStyle.SegmentedStateButton AndAlso _
					CType(Me.Tool.UnderlyingTool, PopupToolBase).Checked
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DrawStateUsingCheckmark() As Boolean
			Get
				' A checkmark is used only for state buttons whose menu display style asks for
				' one; everything else shows state by pressed drawing.
				Return Not Me.Tool Is Nothing AndAlso TypeOf Me.Tool.UnderlyingTool Is StateButtonTool AndAlso _
					CType(Me.Tool.UnderlyingTool, StateButtonTool).MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark
			End Get
		End Property

#End Region		' DrawAsPressed/DrawStateUsingCheckmark

#Region "DropDown"

		Protected Friend Overrides Sub DropDown(ByVal owningControl As System.Windows.Forms.Control, ByVal point As System.Drawing.Point, ByVal exclusionRect As System.Drawing.Rectangle, ByVal dropDownPosition As DropDownPosition, ByVal delay As Boolean, ByVal closeIfAlreadyOpen As Boolean, ByVal alignRight As Boolean, ByVal autocloseDropdown As Boolean)
			Dim popupTool As PopupToolBase = Nothing
			' Only popup tools drop down; for any other tool, or no tool, the call does nothing.
			If Not Me.Tool Is Nothing Then
				popupTool = Me.Tool.PopupTool
			End If

			If Not popupTool Is Nothing Then
				popupTool.DropDown(owningControl, point, exclusionRect, dropDownPosition, delay, closeIfAlreadyOpen, alignRight, autocloseDropdown, Nothing)
			End If
		End Sub

#End Region		' DropDown

#Region "Editor"

		Protected Friend Overrides ReadOnly Property Editor() As Infragistics.Win.EmbeddableEditorBase
			Get
				Return Me.Tool.Editor
			End Get
		End Property

#End Region		' Editor

#Region "Enabled"

		Protected Friend Overrides ReadOnly Property Enabled() As Boolean
			Get
				Return Me.Tool.EnabledResolved
			End Get
		End Property

#End Region		' Enabled

#Region "KeyboardShortcut"

		Friend Overrides ReadOnly Property KeyboardShortcut() As String
			Get
				Return _tool.KeyboardShortcut

			End Get
		End Property
#End Region	' KeyboardShortcut

#Region "OnClick"
		' Forward the click to the tool itself.
		'
		Protected Friend Overrides Sub OnClick()
			Me.Tool.OnToolClick()
		End Sub
#End Region	' OnClick

#Region "GetMenuUIElement"
		Protected Overrides Function GetMenuUIElement(ByVal parentElement As Infragistics.Win.UIElement, ByVal previousElement As Infragistics.Win.UIElement) As Infragistics.Win.UIElement
			' A reused element is cast to PopupMenuItemUIElement, so previousElement must be of
			' the type GetMenuUIElementType returns; InitializeElement rebinds it to this item.
			If previousElement Is Nothing Then
				Return New Infragistics.Win.UltraWinToolbars.PopupMenuItemUIElement(parentElement, Me)
			Else

				' Make sure to assign the menu item
				CType(previousElement, PopupMenuItemUIElement).InitializeElement(CType(Me, MenuItemBase))

				Return previousElement
			End If
		End Function
		Protected Friend Overrides Function GetMenuUIElementType() As System.Type
			Return GetType(PopupMenuItemUIElement)
		End Function
#End Region	' GetMenuUIElement

#Region "GetTextSize"
		Protected Friend Overrides Function GetTextSize() As System.Drawing.Size
			Dim appData As New AppearanceData()
			' Only font data is resolved, since that is all text measurement needs.
			Dim flags As AppearancePropFlags = AppearancePropFlags.FontData

			ResolveAppearance(appData, flags, Me.DrawAsActive)

			Return GetTextSize(appData)
		End Function

		Protected Friend Overrides Function GetTextSize(ByVal appearance As AppearanceData) As System.Drawing.Size
			' Use Resolved version of the caption that will resolve the caption based
			' on the Tool.DefaultToolKey.
			'
			Return ToolbarsManager.MeasureString(appearance, Nothing, Tool.CaptionResolved)
		End Function
#End Region	' GetTextSize

#Region "ImageList"

		Protected Friend Overrides ReadOnly Property ImageList() As System.Windows.Forms.ImageList
			Get
				Return Me.Tool.ImageList
			End Get
		End Property
#End Region	' ImageList

#Region "IncrementClickCount"
		Protected Friend Overrides Function IncrementClickCount() As Integer
			Return Me.Tool.IncrementClickCount()
		End Function 'IncrementClickCount
#End Region	' IncrementClickCount

#Region "IsBeingCustomized"

		Protected Friend Overrides Property IsBeingCustomized() As Boolean
			Get
				' With no manager the item never counts as being customized.
				If Me.ToolbarsManager Is Nothing Then
					Return False
				End If

				Return Me.ToolbarsManager.CustomizingTool(Me.Tool)
			End Get
			Set(ByVal value As Boolean)
				' The assigned value is not read: any assignment, True or False, makes this tool
				' the one being customized.
				If Nothing IsNot Me.ToolbarsManager Then
					Me.ToolbarsManager.ToolBeingCustomized = Me.Tool
				End If
			End Set
		End Property
#End Region	' IsBeingCustomized

#Region "IsFirstInGroup"
		Protected Friend Overrides ReadOnly Property IsFirstInGroup() As Boolean
			Get
				' Items in the Add/Remove Buttons menu never start a group, whatever the tool's
				' setting.
				If TypeOf Me.MenuAgent Is AddRemoveButtonsAgent Then
					Return False
				End If
				Return Me.Tool.IsFirstInGroupResolved
			End Get
		End Property
#End Region	' IsFirstInGroup

#Region "IsOpen/IsPopup"
		Protected Friend Overrides ReadOnly Property IsOpen() As Boolean
			Get
				' An item that is not a popup is never open, without asking the tool.
				If Not Me.IsPopup Then
					Return False
				End If

				' Call the underlying popup tool's IsOpen method.
				'
				Dim popupTool As PopupToolBase = Nothing
				If Not Me.Tool Is Nothing Then
					popupTool = Me.Tool.PopupTool
				End If
				Return Not popupTool Is Nothing AndAlso popupTool.IsOpen
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property IsPopup() As Boolean
			Get
				Return Not (Me.Tool Is Nothing) AndAlso Not (Me.Tool.PopupTool Is Nothing)
			End Get
		End Property
#End Region	' IsOpen/IsPopup

#Region "IsSameMenuItem"
		Friend Overrides Function IsSameMenuItem(ByVal menuItem As Infragistics.Win.UltraWinToolbars.MenuItemBase) As Boolean
			Dim otherToolMenuItem As ToolMenuItem = TryCast(menuItem, ToolMenuItem)

			' Items match when their tools are the same logical tool.
			If Not otherToolMenuItem Is Nothing AndAlso Not Me._tool Is Nothing AndAlso Not otherToolMenuItem.Tool Is Nothing AndAlso otherToolMenuItem.Tool.IsSameLogicalTool(Me._tool) Then
				Return True
			End If

			' Reference equality also makes two items that both have no tool compare as the same
			' item.
			Return Not (otherToolMenuItem Is Nothing) AndAlso Me._tool Is otherToolMenuItem.Tool
		End Function
#End Region	' IsSameMenuItem

#Region "ProcessEnterKey"
		Protected Friend Overrides Function ProcessEnterKey() As Boolean
			' Pass it on to the tool so the tool can active its editor.
			'
			If Not Me._tool Is Nothing AndAlso Not Me._tool.Editor Is Nothing Then
				If Not Me._tool.Editor.IsInEditMode Then
					Dim toolElement As UIElement = Me._tool.UIElement
					If Not toolElement Is Nothing Then
						Dim embUIElement As EmbeddableUIElementBase = TryCast(toolElement.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
						If Not embUIElement Is Nothing Then
							Me._tool.Editor.EnterEditMode(embUIElement)
							Return True
						End If
					End If
				Else
					' Once editing, Enter goes to the base handling.
					Return MyBase.ProcessEnterKey()
				End If

				' Not handled and not passed to the base when the tool has no UI element or no
				' embeddable element beneath it.
				Return False
			End If

			Return MyBase.ProcessEnterKey()
		End Function

#End Region	' ProcessEnterKey

#Region "RecentlyUsed"
		Protected Friend Overrides ReadOnly Property RecentlyUsed() As Boolean
			Get
				Return Me.Tool.RecentlyUsedResolved
			End Get
		End Property
#End Region	' RecentlyUsed

#Region "Resolve Appearance Data"
		Protected Friend Overrides Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean)
			Me.Tool.ResolveAppearance(appearance, requestedProps, drawAsActive, Me.DrawAsPressed)
		End Sub
#End Region	' Resolve Appearance Data

#Region "ShortcutText/Text"
		Protected Friend Overrides ReadOnly Property ShortcutText() As String
			Get
				Return Tool.SharedProps.ShortcutString
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property Text() As String
			Get
				If Not (Me._tool.UnderlyingTool Is Nothing) AndAlso TypeOf Me._tool.UnderlyingTool Is ListTool Then
					' List tools show their caption in parentheses, so a caption of "Windows"
					' displays as "(Windows)".
					Return "(" + _tool.CaptionResolved + ")"
				End If

				' Use Resolved version of the caption that will resolve the caption based
				' on the Tool.DefaultToolKey.
				'
				Return _tool.CaptionResolved
			End Get
		End Property
#End Region	' ShortcutText/Text

#Region "SharedProps"
		Protected Friend Overrides ReadOnly Property TextAreaSize() As Size
			Get
				' For tools whose width can be set, the logical tool size is used, with its width
				' replaced by WidthResolved when instance props exist; AddRemoveToolMenuItem
				' always takes the base size.
				If Not (TypeOf Me Is AddRemoveToolMenuItem) AndAlso _tool.CanSetToolWidth Then
					Dim retVal As Size = _tool.CalculateLogicalSizeOfToolInstance()
					If Not _tool.InstanceProps Is Nothing Then
						retVal.Width = _tool.WidthResolved
					End If
					Return retVal
				End If

				Return MyBase.TextAreaSize
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property Tool() As ToolBase
			Get
				Return _tool
			End Get
		End Property

#End Region	' SharedProps

		''' <summary>
		''' AddRemoveToolMenuItem returns False so highlighting it never changes the manager's
		''' active tool.
		''' </summary>
		Protected Overridable ReadOnly Property ActivatesTool() As Boolean
			Get
				Return True
			End Get
		End Property

	End Class
#End Region

#Region "AddRemoveToolMenuItem"
	' Add/Remove buttons menu uses ToolMenuItems to represent status tools 
	' (AddRemove tools) in that menu. Those menu items should be always in
	' activated state. We will over-ride Activate() method of the 
	' ToolMenuItem class to stay active.
	Friend Class AddRemoveToolMenuItem
		Inherits ToolMenuItem

		Friend Sub New(ByVal tool As ToolBase)
			MyBase.New(tool)
		End Sub

		' Activate/Deactivate the menu item as the user navigates thru the
		' context menu.
		'
		Private activated As Boolean = False

		Protected Friend Overrides Sub Activate()
			MyBase.Activate()

			' Activate the item only if the item is actually enabled.
			'
			If Me.Enabled AndAlso Me.CanActivate Then
				Me.activated = True
			End If
		End Sub

		' Added override so AddRemoveToolMenuItem won't activate the tool.
		'
		Protected Overrides ReadOnly Property ActivatesTool() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property CanActivate() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Friend Overrides Sub Deactivate()
			MyBase.Deactivate()

			' Cleared even when the base skips its work because the tool is being edited.
			Me.activated = False
		End Sub

		Friend Overrides ReadOnly Property DefaultAction() As String
			Get
				If Not Me.Enabled Then
					Return Nothing
				End If

				' Fixed default action text for every item in this menu, not the tool's own.
				Return SR.GetString("DefaultAction_Item_On_Menu")
			End Get
		End Property

		Friend Overrides Sub DoDefaultAction()
			' If not enabled, don't fire click
			If Not Me.Enabled Then
				Return
			End If

			' The default action toggles visibility through OnClick instead of running the tool's
			' default action.
			Me.OnClick()
		End Sub

		Protected Friend Overrides ReadOnly Property DrawAsActive() As Boolean
			Get
				Return Me.activated
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DrawAsPressed() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property DrawStateUsingCheckmark() As Boolean
			Get
				Return False
			End Get
		End Property

		Protected Friend Overrides ReadOnly Property Editor() As Infragistics.Win.EmbeddableEditorBase
			Get
				Return Nothing
			End Get
		End Property

#Region "Enabled"

		' Overrode to override the tool's enabledness.
		'
		Protected Friend Overrides ReadOnly Property Enabled() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region     ' Enabled

		Protected Friend Overrides Sub OnClick()
			' Toggles the instance property instead of modifying the shared props.

			If (Me.ToolbarsManager.IsDesignMode) Then
				If (Me.Tool.VisibleWhenFloating) Then
					' if that is visible then toggle visibility
					' of the tool, which is what we want this to do.
					If Me.Tool.SharedProps.Visible Then
						Me.Tool.InstanceProps.Visible = DefaultableBoolean.False
					Else
						Me.Tool.InstanceProps.Visible = DefaultableBoolean.Default
					End If
				Else

					' same behavior as toggle above except invert the default resolution 
					'(since if visiblewhenfloat isn't set, it will always come up as visible)
					If Me.Tool.SharedProps.Visible Then
						Me.Tool.InstanceProps.Visible = DefaultableBoolean.Default
					Else
						Me.Tool.InstanceProps.Visible = DefaultableBoolean.True
					End If
				End If
			Else

				' Sets CustomizedVisible to the opposite of VisibleWhenFloating, the value
				' IsCheckedAsVisible shows as the check.
				If Me.Tool.VisibleWhenFloating Then
					Me.Tool.CustomizedVisible = DefaultableBoolean.False
				Else
					Me.Tool.CustomizedVisible = DefaultableBoolean.True
				End If
			End If
		End Sub

		Protected Friend Overrides Function IncrementClickCount() As Integer
			' We should not count these click counts since these buttons just
			' toggle the tool's visibility and update the Add/Remove Buttons
			' menu. 
			'
			Return 0
		End Function ' IncrementClickCount

		Protected Friend Overrides ReadOnly Property IsCheckedAsVisible() As Boolean
			Get
				' The check mark reflects VisibleWhenFloating, not the shared Visible setting.
				Return Me.Tool.VisibleWhenFloating
			End Get
		End Property

		' Overrode IsOpen property to always return false.
		'
		Protected Friend Overrides ReadOnly Property IsOpen() As Boolean
			Get
				Return False
			End Get
		End Property

		' Overrode IsPopup property.
		'
		Protected Friend Overrides ReadOnly Property IsPopup() As Boolean
			Get
				Return False
			End Get
		End Property

		' Overrode RecentlyUsed property to always return true.
		'
		Protected Friend Overrides ReadOnly Property RecentlyUsed() As Boolean
			Get
				Return True
			End Get
		End Property

		' Since this is a redesigned virtual menu item UI element, we will override 
		' ResolveAppearance also.
		'
		Protected Friend Overrides Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal drawAsActive As Boolean)
			' Set the default alignment to be left center. Table style elements
			' normally don't set their alignment explicitely resulting in default
			' center cell alignment. Since this is a redesigned virtual menu item
			' ui element, make it default to left center by setting the alingments.
			'
			If 0 <> (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
				appearance.TextHAlign = Infragistics.Win.HAlign.Left
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If
			If 0 <> (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
				appearance.TextVAlign = Infragistics.Win.VAlign.Middle
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			Dim popupItemAppearanceRequestedProps As AppearancePropFlags = _
				  AppearancePropFlags.BackColor Or _
				  AppearancePropFlags.ForeColor Or _
				  AppearancePropFlags.BackColorAlpha Or _
				  AppearancePropFlags.BackColor2 Or _
				  AppearancePropFlags.BackGradientStyle Or _
				  AppearancePropFlags.BackHatchStyle

			' Colors, gradient and hatch come from the manager's popup item appearance, not the
			' tool's, and are removed from requestedProps so the tool cannot override them.
			If 0 <> (requestedProps And popupItemAppearanceRequestedProps) Then
				ToolbarsManager.ResolvePopupItemAppearance(Nothing, appearance, popupItemAppearanceRequestedProps, drawAsActive)
				requestedProps = requestedProps And Not popupItemAppearanceRequestedProps
			End If

			' The tool resolves only what is still requested.
			Me.Tool.ResolveAppearanceHelper(False, False, appearance, requestedProps, drawAsActive, Me.DrawAsPressed, False)

			' If the Add/Remove tool menu item is activated, then clear out any appearance elements
			' that may have been resolved based on the tool's state.
			'
			If drawAsActive AndAlso Nothing IsNot Me.ToolbarsManager.MSColors Then
				appearance.BackColor = Color.Empty
				appearance.BorderColor = Color.Empty
				requestedProps = requestedProps Or (AppearancePropFlags.BackColor Or AppearancePropFlags.BorderColor)
				Me.Tool.ResolveAppearanceHelper(True, False, appearance, requestedProps, drawAsActive, Me.DrawAsPressed, False)

				appearance.BackGradientStyle = Infragistics.Win.GradientStyle.None
				appearance.BackHatchStyle = Infragistics.Win.BackHatchStyle.None
				appearance.ImageBackground = Nothing
			End If
		End Sub

	End Class
#End Region

End Namespace
