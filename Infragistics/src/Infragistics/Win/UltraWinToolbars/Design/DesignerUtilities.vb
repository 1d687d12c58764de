' Builds and runs the context menus used to customize toolbar tools at design time and at run
' time. It also supplies the category lists, tool lists, owner-draw routines and dialog hosting
' that the customization dialogs share. The menus are ordinary PopupMenuTool objects registered in
' an internal toolbars manager under fixed keys. The Create methods build a menu once, the
' Initialize methods match its checked, enabled and visible states to the tool being edited before
' it drops down, and the Process methods apply a click or close-up back to that tool.
' CategoryWrapper and ToolWrapper items fill ListBox or ComboBox controls that ProcessDrawItem and
' ProcessMeasureItem paint, while GetPlacementInfo keeps a shared per-ToolID cache.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Design
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.Drawing.Imaging

Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinToolbars.Design.DesignerUtilities

#End Region

Namespace Infragistics.Win.UltraWinToolbars.Design

	''' <summary>
	''' Stateless class with a number of helper methods that are shared
	''' between the toolbars manager designer, and various customization
	''' dialogs that are part of the toolbars manager.
	''' </summary>
	Friend Class DesignerUtilities

		#Region "Constants"

        ''' <summary>
        ''' Key of the tool-editing context menu in the internal manager's Tools collection.
        ''' InitializeEditToolPopupMenu and ProcessEditToolPopupMenuCloseUp look the menu up by this
        ''' key, so it must be unique among that manager's tools.
        ''' </summary>
        Friend Const EditToolPopupMenuKey As String = "context_menu"
        ''' <summary>
        ''' Key of the submenu offering the insert-new and insert-existing commands.
        ''' CreateEditToolPopupMenu and InitializeNewToolPopupMenu reuse an existing tool with this
        ''' key instead of building a second one.
        ''' </summary>
        Friend Const NewToolPopupMenuKey As String = "new_tool_menu"
        ''' <summary>
        ''' Key of the submenu hosting the control picker list. InitializeEditToolPopupMenu shows
        ''' that submenu only for tools that are control containers.
        ''' </summary>
        Friend Const ControlsListPopupMenuKey As String = "control_list_menu"

		#End Region  ' Constants

		#Region "Private Instance Members"

		' ********************************************************************************
		' Note: This collection stores the placement info for the different tools.
		' ********************************************************************************
		Private Shared toolPlacementTable As Hashtable

		#End Region  ' Private Instance Members
        
		#Region "Constructors"

		''' <summary>
		''' Private constructor. Every member is Shared, so the class is never instantiated, and the
		''' placement cache is its only state.
		''' </summary>
		Private Sub New()

		End Sub

		#End Region  ' Constructors

		#Region "Properties"

		#End Region  ' Properties

		#Region "Methods"

		#Region "Editing Tool Popup Menu"

		''' <summary>
		''' Builds the tool-editing context menu inside manager and returns it. Each item follows
		''' one pattern: add the tool to manager.Tools, then add it by the same key to the menu's
		''' Tools. Design mode adds the control-list submenu, the new-tool submenu and
		''' convert_tool_type. Run time instead adds the four image commands when
		''' managerBeingDesigned allows image editing. The display_style option set is created
		''' before the four state buttons that join it.
		''' </summary>
		Friend Shared Function CreateEditToolPopupMenu(ByVal manager As UltraToolbarsManager, ByVal isDesignMode As Boolean, ByVal managerBeingDesigned As UltraToolbarsManager) As PopupMenuTool

			' create new popup menu tool
			Dim popupMenuTool As PopupMenuTool = New PopupMenuTool(DesignerUtilities.EditToolPopupMenuKey)
			' The menu is registered in the manager before its items, so later lookups by
			' EditToolPopupMenuKey in InitializeEditToolPopupMenu and
			' ProcessEditToolPopupMenuCloseUp find it.
			manager.Tools.Add(popupMenuTool)

			' add reset button tool
			Dim buttonTool As ButtonTool = New ButtonTool("reset")
			manager.Tools.Add(buttonTool)
			' The caption is set on the menu entry after AddTool. The key "reset" is what
			' ProcessEditToolPopupMenuClick matches to call ResetState on the edited tool.
			popupMenuTool.Tools.AddTool("reset")
			popupMenuTool.Tools("reset").SharedProps.Caption = SR.GetString("CustomizeDlgReset")

			' add delete button tool
			buttonTool = New ButtonTool("delete")
			' ProcessEditToolPopupMenuClick matches this key and removes the edited tool from its
			' parent collection.
			manager.Tools.Add(buttonTool)
			popupMenuTool.Tools.AddTool("delete")
			popupMenuTool.Tools("delete").SharedProps.Caption = SR.GetString("CustomizeDlgDelete")

			' add name textbox tool
			Dim nameTextboxTool As TextBoxTool = New TextBoxTool("name")
			' The name text box carries the caption both ways. InitializeEditToolPopupMenu loads
			' CaptionResolved into it, and ProcessEditToolPopupMenuCloseUp writes its EditValue
			' back when the menu closes, so renaming needs no click.
			manager.Tools.Add(nameTextboxTool)
			popupMenuTool.Tools.AddTool("name")
			popupMenuTool.Tools("name").SharedProps.Caption = SR.GetString("CustomizeDlgName")
			' Starts a new group, which separates the name box from the reset and delete commands
			' above it.
			popupMenuTool.Tools("name").InstanceProps.IsFirstInGroup = True

			' The control-list submenu exists only in design mode. It is created in this manager
			' only when no tool with that key exists yet, so building the edit menu again in the
			' same manager reuses it.
			If isDesignMode Then
				Dim idx As Integer = manager.Tools.IndexOf(ControlsListPopupMenuKey)
				If idx < 0 Then
					DesignerUtilities.CreateControlListPopupMenu(manager)
				End If

				' AddTool returns the entry inside this menu. Marking it first in group puts a
				' separator before the submenu without changing the root submenu tool.
				Dim toolBase As ToolBase = popupMenuTool.Tools.AddTool(ControlsListPopupMenuKey)
				toolBase.InstanceProps.IsFirstInGroup = True
			End If

			' At run time managerBeingDesigned is dereferenced directly, so it must not be
			' Nothing. The image commands are added only when AllowImageEditing is on, and
			' InitializeEditToolPopupMenu checks for edit_image before touching any of them.
			If Not isDesignMode Then
                Dim designedManager As UltraToolbarsManager = managerBeingDesigned

                If designedManager.IsCustomizeOptionEnabled(RuntimeCustomizationOptions.AllowImageEditing) Then

                    ' add buttons for image editing
                    buttonTool = New ButtonTool("copy_image")
                    manager.Tools.Add(buttonTool)
                    popupMenuTool.Tools.AddTool("copy_image")
                    ' copy_image opens a new group. paste_image, reset_image and edit_image follow
                    ' it without separators.
                    popupMenuTool.Tools("copy_image").InstanceProps.IsFirstInGroup = True
                    buttonTool.SharedProps.Caption = SR.GetString("CustomizeDlgCopyButtonImage")

                    buttonTool = New ButtonTool("paste_image")
                    manager.Tools.Add(buttonTool)
                    popupMenuTool.Tools.AddTool("paste_image")
                    buttonTool.SharedProps.Caption = SR.GetString("CustomizeDlgPasteButtonImage")

                    buttonTool = New ButtonTool("reset_image")
                    manager.Tools.Add(buttonTool)
                    popupMenuTool.Tools.AddTool("reset_image")
                    buttonTool.SharedProps.Caption = SR.GetString("CustomizeDlgResetButtonImage")

                    buttonTool = New ButtonTool("edit_image")
                    manager.Tools.Add(buttonTool)
                    popupMenuTool.Tools.AddTool("edit_image")
                    buttonTool.SharedProps.Caption = SR.GetString("CustomizeDlgEditButtonImage")

                End If
			End If

			' add radio set for display style
			manager.OptionSets.Add(True, "display_style")

			' The four display-style state buttons below all join the display_style option set
			' created just above, so they act as one radio group. begin_a_group and recently_used
			' get no OptionSetKey and toggle independently.
			Dim stateButtonTool As StateButtonTool

			' add option in radio set for setting display style to default
			stateButtonTool = New StateButtonTool("default_style")
			manager.Tools.Add(stateButtonTool)
			popupMenuTool.Tools.AddTool("default_style")
			popupMenuTool.Tools("default_style").SharedProps.Caption = SR.GetString("CustomizeDlgDefStyle")
			' default_style opens the display-style group with a separator.
			popupMenuTool.Tools("default_style").InstanceProps.IsFirstInGroup = True
			stateButtonTool.OptionSetKey = "display_style"
			stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark

			' add option in radio set for setting display style to text only always
			stateButtonTool = New StateButtonTool("text_only_always")
			manager.Tools.Add(stateButtonTool)
			popupMenuTool.Tools.AddTool("text_only_always")
			popupMenuTool.Tools("text_only_always").SharedProps.Caption = SR.GetString("CustomizeDlgTextOnAlways")
			stateButtonTool.OptionSetKey = "display_style"
			stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark

			' add option in radio set for setting display style to text only in menus
			stateButtonTool = New StateButtonTool("text_only_in_menus")
			manager.Tools.Add(stateButtonTool)
			popupMenuTool.Tools.AddTool("text_only_in_menus")
			popupMenuTool.Tools("text_only_in_menus").SharedProps.Caption = SR.GetString("CustomizeDlgTextOnlyInMenus")
			stateButtonTool.OptionSetKey = "display_style"
			stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark

			' add option in radio set for setting display style to image and text
			stateButtonTool = New StateButtonTool("image_and_text")
			manager.Tools.Add(stateButtonTool)
			popupMenuTool.Tools.AddTool("image_and_text")
			popupMenuTool.Tools("image_and_text").SharedProps.Caption = SR.GetString("CustomizeDlgImageAndText")
			stateButtonTool.OptionSetKey = "display_style"
			stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark

			' add button for inserting beginning of group
			stateButtonTool = New StateButtonTool("begin_a_group")
			' begin_a_group mirrors IsFirstInGroupResolved of the edited tool. Because it has no
			' OptionSetKey, checking it never affects the style options.
			manager.Tools.Add(stateButtonTool)
			popupMenuTool.Tools.AddTool("begin_a_group")
			popupMenuTool.Tools("begin_a_group").SharedProps.Caption = SR.GetString("CustomizeDlgBeginGrp")
			popupMenuTool.Tools("begin_a_group").InstanceProps.IsFirstInGroup = True
			stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark

			' add button for recently used
			stateButtonTool = New StateButtonTool("recently_used")
			' recently_used mirrors RecentlyUsedResolved and, like begin_a_group, is a standalone
			' toggle starting its own group.
			manager.Tools.Add(stateButtonTool)
			popupMenuTool.Tools.AddTool("recently_used")
			popupMenuTool.Tools("recently_used").SharedProps.Caption = SR.GetString("CustomizeDlgRecentlyUsed")
			popupMenuTool.Tools("recently_used").InstanceProps.IsFirstInGroup = True
			stateButtonTool.MenuDisplayStyle = StateButtonMenuDisplayStyle.DisplayCheckmark

			' This tail exists only in design mode: the new-tool submenu, created on demand with
			' the same reuse rule as the control list, and the convert_tool_type command. Run-time
			' menus lack both keys, which is why InitializeEditToolPopupMenu checks Exists before
			' touching convert_tool_type.
			If isDesignMode Then
				' add new tool popup menu
				Dim index As Integer = manager.Tools.IndexOf(NewToolPopupMenuKey)
				If index < 0 Then
					' create new popup menu tool
					DesignerUtilities.CreateNewToolPopupMenu(manager)
				End If
				' Marking the submenu entry first in group separates the design-time commands from
				' the toggles above.
				Dim newToolMenuTool As ToolBase = popupMenuTool.Tools.AddTool(NewToolPopupMenuKey)
				newToolMenuTool.InstanceProps.IsFirstInGroup = True

				' add button for converting tools
				buttonTool = New ButtonTool("convert_tool_type")
				manager.Tools.Add(buttonTool)
                popupMenuTool.Tools.AddTool("convert_tool_type")
				popupMenuTool.Tools("convert_tool_type").SharedProps.Caption = SR.GetString("CustomizeDlgConvertToolType")
				popupMenuTool.Tools("convert_tool_type").InstanceProps.IsFirstInGroup = True
			End If

            ' The returned menu is already registered in manager.Tools, so callers can also find
            ' it later by EditToolPopupMenuKey.
            Return popupMenuTool
		End Function

        ''' <summary>
        ''' Matches the edit menu to toolBeingEdited before it drops down. With createIfMenuIsNull
        ''' the menu is found by key or built if missing; otherwise it must already exist, because
        ''' the lines below dereference it without a null check. ToolClick stays disabled for the
        ''' whole update so that the state changes made here are not handled as ToolClick events.
        ''' The Finally restores the earlier setting even if an exception occurs.
        ''' </summary>
        Friend Shared Sub InitializeEditToolPopupMenu(ByVal internalToolbarsManager As UltraToolbarsManager, _
                                                      ByVal toolBeingEdited As ToolBase, _
                                                      ByVal createIfMenuIsNull As Boolean, _
                                                      ByVal isDesignMode As Boolean)

            ' The earlier state is captured instead of assuming it was enabled. A caller that had
            ' already disabled ToolClick therefore still has it disabled afterwards.
            Dim oldEnabled As Boolean = internalToolbarsManager.EventManager.IsEnabled(ToolbarEventIds.ToolClick)

            Try

                ' disable the ToolClick event before processing the popup
                internalToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, False)

                Dim popupMenuTool As PopupMenuTool = Nothing
                If createIfMenuIsNull Then
                    ' IndexOf returns a negative value when no tool has the key, which selects the
                    ' build path. The menu is then built with
                    ' toolBeingEdited.ToolbarsManagerInControl as the manager whose customize
                    ' options decide whether the image commands appear.
                    Dim index As Integer = internalToolbarsManager.Tools.IndexOf(EditToolPopupMenuKey)
                    If index >= 0 Then
                        popupMenuTool = TryCast(internalToolbarsManager.Tools(index), PopupMenuTool)
                    Else
                        popupMenuTool = DesignerUtilities.CreateEditToolPopupMenu(internalToolbarsManager, isDesignMode, toolBeingEdited.ToolbarsManagerInControl)
                    End If
                Else
                    ' Without createIfMenuIsNull the keyed lookup is used directly. TryCast yields
                    ' Nothing if the key belongs to a tool that is not a PopupMenuTool.
                    popupMenuTool = TryCast(internalToolbarsManager.Tools(DesignerUtilities.EditToolPopupMenuKey), PopupMenuTool)
                End If

                ' All four style options are enabled or disabled together, based on whether the
                ' edited tool's display style can be set.
                popupMenuTool.Tools("default_style").SharedProps.Enabled = toolBeingEdited.CanSetDisplayStyle
                popupMenuTool.Tools("text_only_always").SharedProps.Enabled = toolBeingEdited.CanSetDisplayStyle
                popupMenuTool.Tools("text_only_in_menus").SharedProps.Enabled = toolBeingEdited.CanSetDisplayStyle
                popupMenuTool.Tools("image_and_text").SharedProps.Enabled = toolBeingEdited.CanSetDisplayStyle

                ' Every style option is cleared first. This leaves at most one checked afterwards,
                ' and none stays checked from a previous tool when the style cannot be set or
                ' resolves to a value outside the four cases below.
                DirectCast(popupMenuTool.Tools("default_style"), StateButtonTool).Checked = False
                DirectCast(popupMenuTool.Tools("text_only_always"), StateButtonTool).Checked = False
                DirectCast(popupMenuTool.Tools("text_only_in_menus"), StateButtonTool).Checked = False
                DirectCast(popupMenuTool.Tools("image_and_text"), StateButtonTool).Checked = False

                If toolBeingEdited.CanSetDisplayStyle Then

                    ' The resolved style checks the matching item; for example TextOnlyInMenus
                    ' checks text_only_in_menus. Any other resolved value leaves all four
                    ' unchecked.
                    Select Case toolBeingEdited.DisplayStyleResolved

                        Case ToolDisplayStyle.DefaultForToolType
                            DirectCast(popupMenuTool.Tools("default_style"), StateButtonTool).Checked = True

                        Case ToolDisplayStyle.ImageAndText
                            DirectCast(popupMenuTool.Tools("image_and_text"), StateButtonTool).Checked = True

                        Case ToolDisplayStyle.TextOnlyAlways
                            DirectCast(popupMenuTool.Tools("text_only_always"), StateButtonTool).Checked = True

                        Case ToolDisplayStyle.TextOnlyInMenus
                            DirectCast(popupMenuTool.Tools("text_only_in_menus"), StateButtonTool).Checked = True

                    End Select

                End If

                ' The name box, group toggle and recently-used toggle are refreshed for every
                ' tool, regardless of CanSetDisplayStyle.
                DirectCast(popupMenuTool.Tools("name"), TextBoxTool).EditValue = toolBeingEdited.CaptionResolved
                DirectCast(popupMenuTool.Tools("begin_a_group"), StateButtonTool).Checked = toolBeingEdited.IsFirstInGroupResolved
                DirectCast(popupMenuTool.Tools("recently_used"), StateButtonTool).Checked = toolBeingEdited.RecentlyUsedResolved

                ' Update convert tool menu
                If popupMenuTool.Tools.Exists("convert_tool_type") Then

                    ' TaskPaneTool instances never offer conversion. Other tools offer it only
                    ' when they belong to a toolbars manager, the same condition
                    ' ProcessEditToolPopupMenuClick checks before opening the convert dialog.
                    If TypeOf toolBeingEdited Is TaskPaneTool Then
                        popupMenuTool.Tools("convert_tool_type").SharedProps.Visible = False
                    Else
                        popupMenuTool.Tools("convert_tool_type").SharedProps.Visible = Not toolBeingEdited.ToolbarsManager Is Nothing
                    End If
                End If

                ' The control-list entry exists only when the menu was built in design mode.
                If popupMenuTool.Tools.Exists(ControlsListPopupMenuKey) Then

                    Dim toolOwnerIsControlContainer As Boolean = toolBeingEdited.IsControlContainer

                    popupMenuTool.Tools(ControlsListPopupMenuKey).SharedProps.Visible = toolOwnerIsControlContainer

                    ' The list tool is found in the internal manager by its fixed key.
                    ' CreateControlListPopupMenu registers it together with the submenu, so it
                    ' exists whenever the submenu does.
                    Dim listTool As ListTool = TryCast(internalToolbarsManager.Tools("list_controls_tool"), ListTool)

                    ' The list is cleared for every tool. A non-container tool therefore shows no
                    ' entries left from the previous tool, and reopening the menu does not append
                    ' duplicates.
                    listTool.ListToolItems.Clear()

                    If toolOwnerIsControlContainer Then

                        ' The context reports toolBeingEdited as its Instance and forwards service
                        ' requests to the tool's manager's Site. The converter receives it when
                        ' asked for the candidate controls.
                        Dim container As ITypeDescriptorContext = New ToolbarsManagerTypeDescriptorContext(toolBeingEdited.ToolbarsManager, toolBeingEdited)

                        Dim converter As New ContainerToolControlConverter(GetType(Control))

                        ' Get a list of all the Controls on the form.
                        Dim values As ICollection = converter.GetStandardValues(container)

                        Dim controlAsControl As Control
                        Dim itemText As String

                        ' Add the values into the appropriate combo, checking
                        ' to see if the assigned control (if any) matches each
                        ' value.
                        For Each value As Object In values

                            ' Any value that is not a Control is shown with the none caption and
                            ' gets Nothing in Tag. Picking it then clears the tool's control in
                            ' ProcessControlListPopupMenuClick.
                            controlAsControl = TryCast(value, Control)

                            If controlAsControl Is Nothing Then
                                itemText = SR.GetString("NoneLiteral")
                            Else
                                ' The caption is the component's Name property read through
                                ' TypeDescriptor. If that value is not a String, TryCast leaves
                                ' the caption Nothing.
                                itemText = TryCast(TypeDescriptor.GetProperties(value)("Name").GetValue(value), String)
                            End If

                            ' The last argument is true only for the entry whose control is the
                            ' tool's current one. When the tool has no control, the entry holding
                            ' Nothing matches, because Nothing Is Nothing is true.
                            Dim listToolItem As ListToolItem = listTool.ListToolItems.Add(Nothing, _
                                                                                          itemText, _
                                                                                          controlAsControl Is toolBeingEdited.Control)
                            ' Tag carries the actual control object back to
                            ' ProcessControlListPopupMenuClick.
                            listToolItem.Tag = controlAsControl

                            ' Setting SelectedItemIndex keeps the list's selection on the tool's
                            ' current control. The inequality check skips setting a selection that
                            ' is already in place.
                            If controlAsControl Is toolBeingEdited.Control AndAlso listTool.SelectedItem IsNot listToolItem Then
                                listTool.SelectedItemIndex = listToolItem.Index
                            End If

                        Next value

                    End If ' toolOwnerIsControlContainer
                End If

                ' The image commands exist only on run-time menus built with AllowImageEditing.
                ' editImage needs the tool instance to display an image and the designed manager
                ' to still allow image editing. Copy also needs an image actually set on the tool,
                ' and paste needs a bitmap on the clipboard. For example, a tool that displays
                ' images but has none set gets edit enabled and copy disabled.
                If popupMenuTool.Tools.Exists("edit_image") Then
                    Dim editImage As Boolean = toolBeingEdited.InstanceDisplaysImage AndAlso toolBeingEdited.ToolbarsManagerInControl.IsCustomizeOptionEnabled(RuntimeCustomizationOptions.AllowImageEditing)
                    Dim copy As Boolean = editImage
                    Dim pasteImage As Boolean = False

                    If editImage Then
                        ' see if the user set an image
                        Dim data As AppearanceData = New AppearanceData
                        Dim flg As AppearancePropFlags = AppearancePropFlags.Image
                        ' Resolution is limited to the Image flag. HasPropertyBeenSet on the
                        ' result then decides whether copy is enabled.
                        toolBeingEdited.ResolveAppearance(False, data, flg, False, False)

                        copy = data.HasPropertyBeenSet(AppearancePropFlags.Image)

                        If editImage Then
                            ' get the data for the clipboard
                            Try
                                ' Clipboard access can throw, for example when another process
                                ' holds the clipboard open. Any failure just leaves paste
                                ' disabled.
                                Dim dataObj As IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
                                If Not dataObj Is Nothing AndAlso dataObj.GetDataPresent(System.Windows.Forms.DataFormats.Bitmap) Then
                                    pasteImage = True
                                End If
                            Catch
                            End Try
                        End If
                    End If

                    popupMenuTool.Tools("copy_image").SharedProps.Enabled = copy
                    popupMenuTool.Tools("paste_image").SharedProps.Enabled = pasteImage
                    ' reset_image is enabled only while the tool carries a customized image, which
                    ' is the value the reset_image click sets to Nothing.
                    popupMenuTool.Tools("reset_image").SharedProps.Enabled = editImage AndAlso toolBeingEdited.CustomizedImage IsNot Nothing
                    popupMenuTool.Tools("edit_image").SharedProps.Enabled = editImage
                End If

            Finally

                ' after we've processed the popup, reset the enabled state to the original setting
                internalToolbarsManager.EventManager.SetEnabled(ToolbarEventIds.ToolClick, oldEnabled)
            End Try

        End Sub

        ''' <summary>
        ''' Applies a click on an edit-menu item to toolBeingEdited. Returns True when the key
        ''' belongs to this menu and False otherwise, so the caller can try other handlers. In
        ''' design mode the change is written to SharedProps or InstanceProps; at run time it goes
        ''' to the Customized properties. Every handled key, delete included, ends by dirtying the
        ''' parent of the tool's UI element.
        ''' </summary>
        Friend Shared Function ProcessEditToolPopupMenuClick(ByVal toolBeingEdited As ToolBase, _
                                                             ByVal designMode As Boolean, _
                                                             ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) As Boolean

            If e.Tool.Key = "reset" Then
                ' Reset is delegated entirely to the tool's ResetState.
                toolBeingEdited.ResetState()
            ElseIf e.Tool.Key = "delete" Then
                ' The manager is captured before the tool leaves its ParentCollection. It is then
                ' used to clear ToolBeingCustomized, so the manager no longer refers to the
                ' removed tool.
                Dim internalToolbarsManager As UltraToolbarsManager = toolBeingEdited.ToolbarsManager

                toolBeingEdited.ParentCollection.Remove(toolBeingEdited)

                internalToolbarsManager.ToolBeingCustomized = Nothing
            ElseIf e.Tool.Key = "default_style" OrElse e.Tool.Key = "text_only_always" OrElse _
                   e.Tool.Key = "text_only_in_menus" OrElse e.Tool.Key = "image_and_text" Then

                ' Default means no explicit style. Each branch below picks its style only when the
                ' clicked button is checked after the click. For example, if text_only_always ends
                ' up unchecked, Default is written.
                Dim newDisplayStyle As ToolDisplayStyle = ToolDisplayStyle.Default

                If e.Tool.Key = "default_style" Then
                    newDisplayStyle = CType(IIf(CType(e.Tool, StateButtonTool).Checked, ToolDisplayStyle.DefaultForToolType, newDisplayStyle), ToolDisplayStyle)
                ElseIf e.Tool.Key = "text_only_always" Then
                    newDisplayStyle = CType(IIf(CType(e.Tool, StateButtonTool).Checked, ToolDisplayStyle.TextOnlyAlways, newDisplayStyle), ToolDisplayStyle)
                ElseIf e.Tool.Key = "text_only_in_menus" Then
                    newDisplayStyle = CType(IIf(CType(e.Tool, StateButtonTool).Checked, ToolDisplayStyle.TextOnlyInMenus, newDisplayStyle), ToolDisplayStyle)
                ElseIf e.Tool.Key = "image_and_text" Then
                    newDisplayStyle = CType(IIf(CType(e.Tool, StateButtonTool).Checked, ToolDisplayStyle.ImageAndText, newDisplayStyle), ToolDisplayStyle)
                End If

                ' Design-time target rule: if SharedProps and InstanceProps both hold Default, the
                ' shared value is set. If only the instance has a style, the instance value is
                ' replaced. If the shared value is already set, it is overwritten. Example:
                ' Shared=Default and Instance=TextOnlyAlways, then clicking image_and_text sets
                ' InstanceProps to ImageAndText and leaves SharedProps at Default.
                If designMode Then
                    If ToolDisplayStyle.Default = toolBeingEdited.SharedProps.DisplayStyle Then
                        If ToolDisplayStyle.Default = toolBeingEdited.InstanceProps.DisplayStyle Then
                            toolBeingEdited.SharedProps.DisplayStyle = newDisplayStyle
                        Else
                            toolBeingEdited.InstanceProps.DisplayStyle = newDisplayStyle
                        End If
                    Else
                        toolBeingEdited.SharedProps.DisplayStyle = newDisplayStyle
                    End If
                Else
                    ' At run time the choice is stored in CustomizedDisplayStyle, whichever of the
                    ' shared or instance values is set.
                    toolBeingEdited.CustomizedDisplayStyle = newDisplayStyle
                End If

                ' Only tools owned by a toolbar get their dock area rebuilt here; tools on menus
                ' rely on the element dirtying at the end of the method.
                If toolBeingEdited.OwnerIsToolbarInternal Then
                    If Not toolBeingEdited.OwningToolbarInternal Is Nothing Then
                        toolBeingEdited.OwningToolbarInternal.RefreshDockAreaContents()
                    End If
                End If

            ElseIf e.Tool.Key = "begin_a_group" Then

                ' Design mode stores the plain Boolean in InstanceProps. Run time maps Checked
                ' onto DefaultableBoolean.True or False, never Default.
                If designMode Then
                    toolBeingEdited.InstanceProps.IsFirstInGroup = CType(e.Tool, StateButtonTool).Checked
                Else
                    toolBeingEdited.CustomizedIsFirstInGroup = CType(IIf(CType(e.Tool, StateButtonTool).Checked, _
                                                                        DefaultableBoolean.True, DefaultableBoolean.False), DefaultableBoolean)
                End If

                ' Menu ownership is tested first, so at most one of the two refreshes runs. A tool
                ' with neither owner set gets only the final element dirtying.
                If toolBeingEdited.OwnerIsMenuInternal AndAlso Not toolBeingEdited.OwningMenuInternal Is Nothing Then
                    toolBeingEdited.OwningMenuInternal.RefreshDropDownContents()
                ElseIf toolBeingEdited.OwnerIsToolbarInternal AndAlso Not toolBeingEdited.OwningToolbarInternal Is Nothing Then
                    toolBeingEdited.OwningToolbarInternal.RefreshDockAreaContents()
                End If

            ElseIf e.Tool.Key = "recently_used" Then

                ' Same design-time and run-time split as begin_a_group, with no refresh beyond the
                ' final element dirtying.
                If designMode Then
                    toolBeingEdited.InstanceProps.RecentlyUsed = CType(e.Tool, StateButtonTool).Checked
                Else
                    toolBeingEdited.CustomizedRecentlyUsed = CType(IIf(CType(e.Tool, StateButtonTool).Checked, _
                                                                       DefaultableBoolean.True, DefaultableBoolean.False), DefaultableBoolean)
                End If

            ElseIf e.Tool.Key = "convert_tool_type" Then
                ' show the convert tool dialog
                If Not toolBeingEdited.ToolbarsManager Is Nothing Then

                    ' The dialog is shown through ShowDialog with useCustomizer True, so an open
                    ' customize dialog hosts it, and it is disposed after it closes.
                    Dim dlg As CustomizeDialogConvertTool = New CustomizeDialogConvertTool(toolBeingEdited)

                    ShowDialog(toolBeingEdited.ToolbarsManager, dlg, True)

                    dlg.Dispose()
                End If

            Else

                If e.Tool.Key = "edit_image" Then

                    ' GetToolImage returns the image produced by DrawUtility.CopyImage, or
                    ' Nothing. This method owns the result. Using accepts Nothing, in which case
                    ' nothing is disposed.
                    Dim image As Image = GetToolImage(toolBeingEdited)

                    Using image

                        Dim dlg As CustomizeDialogImageEditor
                        ' With no image the editor starts blank at the size the manager uses for
                        ' this tool's image. Otherwise it edits the image GetToolImage returned.
                        If image Is Nothing Then

                            dlg = New CustomizeDialogImageEditor(toolBeingEdited.ToolbarsManager.GetToolImageSize(toolBeingEdited))

                        Else

                            dlg = New CustomizeDialogImageEditor(image)

                        End If

                        ' The editor is capped at the manager's large image size and drawn in the
                        ' manager's toolbar style.
                        dlg.MaximumImageSize = toolBeingEdited.ToolbarsManagerInControl.ImageSizeLarge
                        dlg.ToolbarStyle = toolBeingEdited.ToolbarsManagerInControl.Style

                        ' The save prompt is owned by the customize dialog's DialogOwner when a
                        ' customize dialog exists. Otherwise it is owned by the container the
                        ' toolbars dock in.
                        Dim owner As IWin32Window = If(toolBeingEdited.ToolbarsManagerInControl.CustomizeDialog IsNot Nothing, toolBeingEdited.ToolbarsManagerInControl.CustomizeDialog.DialogOwner, toolBeingEdited.ToolbarsManagerInControl.DockWithinContainer)

                        ' Disable the AutoCloseup temporarily
                        DropDownManager.SuspendAutoCloseUp()

                        Try
                            ' Auto close-up is suspended only while the modal editor runs. The
                            ' Finally pairs the resume with the suspend even if showing the dialog
                            ' throws.
                            ShowDialog(toolBeingEdited.ToolbarsManagerInControl, dlg, True)

                        Finally
                            DropDownManager.ResumeAutoCloseUp()
                        End Try


                        ' Changes are applied only when the editor reports a modification and the
                        ' user answers Yes. Answering No discards the edit.
                        If dlg.IsModified Then

                            If DialogResult.Yes = MessageBox.Show(owner, _
                                                                 SR.GetString("CustomizeImg_SaveChanges"), _
                                                                 SR.GetString("CustomizeImg_Title"), _
                                                                 MessageBoxButtons.YesNo, _
                                                                 MessageBoxIcon.Question) Then

                                ' The edited image becomes CustomizedImage, the same property the
                                ' reset_image click clears.
                                toolBeingEdited.CustomizedImage = dlg.Image
                            End If
                        End If

                        dlg.Dispose()

                    End Using

                ElseIf e.Tool.Key = "copy_image" Then

                    ' Copy works on the image from GetToolImage. Fully transparent black (ARGB
                    ' 0,0,0,0) is remapped to white before the copy goes to the clipboard. Any
                    ' exception from imaging or clipboard access is swallowed and the command does
                    ' nothing further.
                    Try

                        Dim image As Image = GetToolImage(toolBeingEdited)
                        Dim copyImage As Image = Nothing
                        Dim attributes As ImageAttributes = Nothing

                        Try
                            If image IsNot Nothing Then

                                attributes = New ImageAttributes()
                                Dim colorMap As New ColorMap()
                                ' The remap matches that exact color only. Other colors, including
                                ' other transparent ones, pass through unchanged.
                                colorMap.OldColor = Color.FromArgb(0, 0, 0, 0)
                                colorMap.NewColor = Color.White
                                attributes.SetRemapTable(New ColorMap() {colorMap})

                                ' copy the image using the image attributes for transparency support
                                copyImage = DrawUtility.CopyImage(image, attributes)

                                ' if we succeeded in copying it, put it on the clipboard
                                If Not copyImage Is Nothing Then
                                    ' Passing True keeps the data on the clipboard after this
                                    ' application exits. The Finally below then disposes the local
                                    ' image copy.
                                    System.Windows.Forms.Clipboard.SetDataObject(copyImage, True)
                                End If
                            End If
                        Finally

                            ' dispose of the attributes
                            If attributes IsNot Nothing Then
                                ' The Finally disposes the attributes, the copied image and the
                                ' image from GetToolImage, whether or not the copy succeeded.
                                attributes.Dispose()
                            End If

                            ' dispose of the image copy
                            If copyImage IsNot Nothing Then
                                copyImage.Dispose()
                            End If

                            ' dispose of the original image
                            If image IsNot Nothing Then
                                image.Dispose()
                            End If
                        End Try

                    Catch
                        ' some exception occurred with clipboard or something so just ignore
                    End Try


                ElseIf e.Tool.Key = "paste_image" Then

                    Try

                        ' InitializeEditToolPopupMenu enables paste only when a Bitmap format is
                        ' present. If the data is not an Image, TryCast yields Nothing and that is
                        ' what gets assigned.
                        Dim dataObj As IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
                        Dim image As Image = TryCast(dataObj.GetData(System.Windows.Forms.DataFormats.Bitmap), Image)

                        toolBeingEdited.CustomizedImage = image
                    Catch
                        ' some exception occurred so ignore
                    End Try

                ElseIf e.Tool.Key = "reset_image" Then
                    ' Setting CustomizedImage to Nothing removes the image set earlier by the edit
                    ' or paste commands.
                    toolBeingEdited.CustomizedImage = Nothing
                Else
                    ' Unknown keys are not handled here and skip the element dirtying below.
                    Return False
                End If
            End If

            ' dirty the tool's element
            If Not toolBeingEdited.UIElement Is Nothing Then
                ' Runs for every handled key. The null check covers tools that currently have no
                ' UI element, such as a tool that was just deleted.
                toolBeingEdited.UIElement.Parent.DirtyChildElements(True)
            End If

            Return True
        End Function

		''' <summary>
		''' When the edit menu closes, copies the caption typed in its name box back to the tool.
		''' Returns False for any other drop-down, and True once the key matches, even if the menu
		''' can no longer be found. Design mode keeps the caption where it is already stored:
		''' SharedProps if that serializes a caption, else InstanceProps if that does, else
		''' SharedProps. EditValue must not be Nothing, because ToString is called on it.
		''' </summary>
		Friend Shared Function ProcessEditToolPopupMenuCloseUp(ByVal toolBeingEdited As ToolBase, ByVal designMode As Boolean, ByVal e As Infragistics.Win.UltraWinToolbars.ToolDropdownEventArgs) As Boolean
            ' Only the edit menu's close-up is handled here; other drop-downs return False for
            ' other handlers.
            If e.Tool.Key <> DesignerUtilities.EditToolPopupMenuKey Then
                Return False
            End If

            ' The menu is looked up in the manager that owns the closing tool, which is the
            ' internal manager holding the menu.
            Dim ultraToolbarsManager As UltraToolbarsManager = e.Tool.ToolbarsManager
            Dim popupMenuTool As PopupMenuTool = TryCast(ultraToolbarsManager.Tools(DesignerUtilities.EditToolPopupMenuKey), PopupMenuTool)

            If popupMenuTool Is Nothing Then
                ' With the menu gone there is nothing to copy back, but True is still returned
                ' because the key matched.
                Return True
            End If

            If designMode Then

                ' Example: a caption set only on the instance, where InstanceProps serializes it
                ' and SharedProps does not, is updated on the instance and the shared caption
                ' stays unchanged.
                If toolBeingEdited.SharedProps.ShouldSerializeCaption() Then
                    toolBeingEdited.SharedProps.Caption = DirectCast(popupMenuTool.Tools("name"), TextBoxTool).EditValue.ToString()
                ElseIf toolBeingEdited.InstanceProps.ShouldSerializeCaption() Then
                    toolBeingEdited.InstanceProps.Caption = DirectCast(popupMenuTool.Tools("name"), TextBoxTool).EditValue.ToString()
                Else
                    toolBeingEdited.SharedProps.Caption = DirectCast(popupMenuTool.Tools("name"), TextBoxTool).EditValue.ToString()
                End If

            Else
                ' At run time the typed text is written to CustomizedCaption even when it equals
                ' the current caption.
                toolBeingEdited.CustomizedCaption = DirectCast(popupMenuTool.Tools("name"), TextBoxTool).EditValue.ToString()

                ' if the tool's caption has changed then we must redraw the manager's UIElements
                If toolBeingEdited.ToolbarsManager IsNot Nothing Then
                    toolBeingEdited.ToolbarsManager.DirtyAllElements()
                End If
            End If
            
            ' dirty the tool's element
            If toolBeingEdited.UIElement IsNot Nothing Then
                toolBeingEdited.UIElement.Parent.DirtyChildElements(True)
            End If

            Return True
        End Function

		#End Region  ' Editing Tool Popup Menu

		#Region "New Tool Popup Menu"

		''' <summary>
		''' Builds the insert submenu: registers the submenu and both buttons in manager.Tools and
		''' links the buttons into it by key. Callers in this file first check
		''' IndexOf(NewToolPopupMenuKey) and reuse an existing submenu.
		''' </summary>
		Friend Shared Function CreateNewToolPopupMenu(ByVal manager As UltraToolbarsManager) As PopupMenuTool

			Dim popupMenuTool As PopupMenuTool = New PopupMenuTool(DesignerUtilities.NewToolPopupMenuKey)
            ' This caption is what the edit menu's entry for the submenu shows.
            popupMenuTool.SharedProps.Caption = SR.GetString("CustomizeDlgInsertNewToolsMenu")
			manager.Tools.Add(popupMenuTool)

            ' add insert new tool button
            Dim buttonTool As ButtonTool = New ButtonTool("insert_new_tool")
            manager.Tools.Add(buttonTool)
            popupMenuTool.Tools.AddTool("insert_new_tool")
            buttonTool.SharedProps.Caption = SR.GetString("CustomizeDlgInsertNewItem")

            ' add insert existing tool button
            buttonTool = New ButtonTool("insert_existing_tool")
            manager.Tools.Add(buttonTool)
            popupMenuTool.Tools.AddTool("insert_existing_tool")
            buttonTool.SharedProps.Caption = SR.GetString("CustomizeDlgInsertExistingItem")

            Return popupMenuTool
		End Function

        ''' <summary>
        ''' Prepares the insert submenu before it drops down. The menu is found by key or, with
        ''' createIfMenuIsNull, built on demand. If it is still Nothing the method returns without
        ''' changes. insert_existing_tool is enabled only when managerBeingDesigned has at least one
        ''' tool, so a manager with zero tools disables it.
        ''' </summary>
        Friend Shared Sub InitializeNewToolPopupMenu(ByVal internalToolbarsManager As UltraToolbarsManager, _
                                                     ByVal managerBeingDesigned As UltraToolbarsManager, _
                                                     ByVal createIfMenuIsNull As Boolean)
            Dim popupMenuTool As PopupMenuTool = Nothing

            If createIfMenuIsNull Then
                Dim index As Integer = internalToolbarsManager.Tools.IndexOf(NewToolPopupMenuKey)
                If index >= 0 Then
                    popupMenuTool = TryCast(internalToolbarsManager.Tools(index), PopupMenuTool)
                Else
                    popupMenuTool = DesignerUtilities.CreateNewToolPopupMenu(internalToolbarsManager)
                End If
            Else
                popupMenuTool = TryCast(internalToolbarsManager.Tools(NewToolPopupMenuKey), PopupMenuTool)
            End If

            If popupMenuTool Is Nothing Then
                Return
            End If

            ' Only managerBeingDesigned's own Tools collection is counted, not its merged tools.
            ' The button is changed through its root tool in the internal manager.
            internalToolbarsManager.Tools("insert_existing_tool").SharedProps.Enabled = managerBeingDesigned.Tools.Count > 0
        End Sub

        ''' <summary>
        ''' Opens the new-tool or existing-tool dialog for the clicked item and returns True, or
        ''' returns False for keys this menu does not own. Both dialogs receive the customizer and
        ''' sourceTool, which is the tool the menu was opened on.
        ''' </summary>
        Friend Shared Function ProcessNewToolPopupMenuClick(ByVal managerBeingDesigned As UltraToolbarsManager, _
                                                            ByVal customizer As IToolbarCustomizer, _
                                                            ByVal sourceTool As ToolBase, _
                                                            ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) As Boolean
            If e.Tool.Key = "insert_new_tool" Then
                ' The new-tool dialog is told whether sourceTool sits on a menu or a toolbar and
                ' whether it is vertical. Inside a TaskPaneToolbarMenuTool only task pane tools
                ' are offered; anywhere else task pane tools are excluded.
                Dim dlg As CustomizeDialogNewTool = _
                    New CustomizeDialogNewTool(managerBeingDesigned, customizer, String.Empty, sourceTool.OwnerIsMenuInternal, sourceTool.OwnerIsToolbarInternal, sourceTool.IsVertical, If(TypeOf sourceTool.OwnerInternal Is TaskPaneToolbarMenuTool, TaskPaneFilterMode.OnlyIncludeTaskPaneTools, TaskPaneFilterMode.OnlyIncludeNonTaskPaneTools))

                ' Auto close-up is suspended around each modal dialog. The Finally resumes it even
                ' if the dialog throws.
                DropDownManager.SuspendAutoCloseUp()

                Try
                    ShowDialog(managerBeingDesigned, dlg, True)
                Finally
                    DropDownManager.ResumeAutoCloseUp()
                End Try

                dlg.Dispose()

            ElseIf e.Tool.Key = "insert_existing_tool" Then
                Dim dlg As CustomizeDialogExistingTool = New CustomizeDialogExistingTool(customizer, sourceTool)

                DropDownManager.SuspendAutoCloseUp()

                Try
                    ShowDialog(managerBeingDesigned, dlg, True)
                Finally
                    DropDownManager.ResumeAutoCloseUp()
                End Try

                dlg.Dispose()
            Else
                Return False
            End If

            Return True
        End Function

		#End Region  ' New Tool Popup Menu

		#Region "ControlsList Popup Menu"

		''' <summary>
		''' Builds the control-picker submenu holding one ListTool keyed list_controls_tool.
		''' InitializeEditToolPopupMenu fills that list with candidate controls, and
		''' ProcessControlListPopupMenuClick reads the picked item.
		''' </summary>
		Friend Shared Function CreateControlListPopupMenu(ByVal manager As UltraToolbarsManager) As PopupMenuTool

			Dim popupMenuTool As PopupMenuTool = New PopupMenuTool(DesignerUtilities.ControlsListPopupMenuKey)
			popupMenuTool.SharedProps.Caption = SR.GetString("CustomizeDlgSelectControlMenu")
			manager.Tools.Add(popupMenuTool)

			' add control list tool in  popup menu
			Dim listTool As ListTool = New ListTool("list_controls_tool")
			manager.Tools.Add(listTool)
			popupMenuTool.Tools.AddTool("list_controls_tool")

			Return popupMenuTool
		End Function

        ''' <summary>
        ''' Assigns the control stored in the clicked item's Tag to the tool; a Tag of Nothing from
        ''' the none entry clears it. Returns False in every case, including after handling
        ''' list_controls_tool.
        ''' </summary>
        Friend Shared Function ProcessControlListPopupMenuClick(ByVal toolBeingEdited As ToolBase, ByVal designMode As Boolean, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) As Boolean

            If e.Tool.Key = "list_controls_tool" Then

                Dim listToolItem As ListToolItem = e.ListToolItem
                toolBeingEdited.Control = TryCast(listToolItem.Tag, Control)
            End If

            Return False
        End Function

		#End Region  ' ControlsList Popup Menu

		#Region "Other"

		''' <summary>
		''' ListBox overload without separator entries; it forwards to the overload below.
		''' </summary>
		Friend Shared Sub AddCollectionToolsToList(ByVal toolsCollection As ToolsCollectionBase, _
			ByVal listBox As ListBox, _
			ByVal selectedCategory As CategoryWrapper, _
			ByVal isDesignMode As Boolean)

			AddCollectionToolsToList(toolsCollection, listBox, selectedCategory, isDesignMode, False)
		End Sub

		''' <summary>
		''' Maps the dialog's mode onto filter flags. Outside design mode both the
		''' ShowInCustomizer/Visible filter and MDI-merge skipping are on. In design mode neither
		''' applies. No type limit, visibility requirement or task pane filtering is used.
		''' </summary>
		Friend Shared Sub AddCollectionToolsToList(ByVal toolsCollection As ToolsCollectionBase, _
			ByVal listBox As ListBox, _
			ByVal selectedCategory As CategoryWrapper, _
			ByVal isDesignMode As Boolean, _
			ByVal addSeparatorEntries As Boolean)

			DesignerUtilities.AddCollectionToolsToList(toolsCollection, _
				listBox.Items, _
				selectedCategory, _
				addSeparatorEntries, _
				Not isDesignMode, _
				Not isDesignMode, _
				Nothing, _
				False, _
				False, _
				False, _
                False, _
                TaskPaneFilterMode.IgnoreTaskPaneInfo)
		End Sub

		''' <summary>
		''' Overload that keeps inherited tools by passing False for ensureNotInherited.
		''' </summary>
		Friend Shared Sub AddCollectionToolsToList(ByVal toolsCollection As ToolsCollectionBase, _
			ByVal list As IList, _
			ByVal selectedCategory As CategoryWrapper, _
			ByVal addSeparatorEntries As Boolean, _
			ByVal honorShowInCustomizer As Boolean, _
			ByVal skipMdiMergeTools As Boolean, _
			ByVal limitToType As Type, _
			ByVal ensureVisibleOnMenus As Boolean, _
			ByVal ensureVisibleOnToolbars As Boolean, _
            ByVal ensureVisibleOnVerticalToolbars As Boolean, _
            ByVal taskPaneFilterMode As TaskPaneFilterMode)

            AddCollectionToolsToList(toolsCollection, _
                                     list, _
                                     selectedCategory, _
                                     addSeparatorEntries, _
                                     honorShowInCustomizer, _
                                     skipMdiMergeTools, _
                                     limitToType, _
                                     ensureVisibleOnMenus, _
                                     ensureVisibleOnToolbars, _
                                     ensureVisibleOnVerticalToolbars, _
                                     False, _
                                     taskPaneFilterMode)

		End Sub

		''' <summary>
		''' Appends a ToolWrapper for each tool in toolsCollection that passes every filter, in this
		''' order: type limit, visibility on menus, toolbars and vertical toolbars, task pane mode,
		''' MDI merge state, customizer visibility, inheritance and category. A separator entry
		''' precedes a first-in-group tool only when it is not the first tool added by this call.
		''' The list is appended to, never cleared, so callers can add several collections in turn.
		''' </summary>
		Friend Shared Sub AddCollectionToolsToList(ByVal toolsCollection As ToolsCollectionBase, _
			ByVal list As IList, _
			ByVal selectedCategory As CategoryWrapper, _
			ByVal addSeparatorEntries As Boolean, _
			ByVal honorShowInCustomizer As Boolean, _
			ByVal skipMdiMergeTools As Boolean, _
			ByVal limitToType As Type, _
			ByVal ensureVisibleOnMenus As Boolean, _
			ByVal ensureVisibleOnToolbars As Boolean, _
            ByVal ensureVisibleOnVerticalToolbars As Boolean, _
			ByVal ensureNotInherited As Boolean, _
            ByVal taskPaneFilterMode As TaskPaneFilterMode)

			Dim toolWrapper As ToolWrapper = Nothing

			' added toolIndex variable
			Dim toolIndex As Integer = 0

			' toolIndex counts tools added by this call, not loop positions, so skipped tools do
			' not count toward the separator rule.
			For Each tool As ToolBase In toolsCollection

                ' The type test is exact (GetType Is), so subclasses of limitToType are excluded.
                ' An MDI merge tool is judged by its underlying tool, and one without an
                ' underlying tool is skipped.
                If Not limitToType Is Nothing Then

                    ' if the tool wraps a tool then retrieve the underlying tool
                    ' since that's the one we care about.
                    '
                    Dim theTool As ToolBase = If(tool.IsMdiMergeTool, tool.UnderlyingTool, tool)

                    ' don't add tools when there is no underlying tool.
                    '
                    If theTool Is Nothing OrElse theTool.[GetType]() IsNot limitToType Then
                        Continue For
                    End If
                End If

				' Filter out any tools which we should not see
				' in the context menu.
				'
                ' IsVisibleOnMenus, IsVisibleOnToolbars, IsVisibleOnVerticalToolbars
                ' should be honored for all tools when calling AddCollectionToolsToList.
                '
                If ensureVisibleOnMenus AndAlso Not tool.IsVisibleOnMenus Then
                    Continue For
                End If

                If ensureVisibleOnToolbars AndAlso Not tool.IsVisibleOnToolbars Then
                    Continue For
                End If

                If ensureVisibleOnVerticalToolbars AndAlso Not tool.IsVisibleOnVerticalToolbars Then
                    Continue For
                End If

                ' OnlyIncludeNonTaskPaneTools drops TaskPaneTool instances,
                ' OnlyIncludeTaskPaneTools keeps only them, and IgnoreTaskPaneInfo keeps both.
                ' Unlike the type limit, this test uses the listed tool itself and also matches
                ' subclasses.
                Select Case taskPaneFilterMode
                    Case TaskPaneFilterMode.OnlyIncludeNonTaskPaneTools
                        If TypeOf tool Is TaskPaneTool Then
                            Continue For
                        End If
                    Case TaskPaneFilterMode.OnlyIncludeTaskPaneTools
                        If Not TypeOf tool Is TaskPaneTool Then
                            Continue For
                        End If
                    Case TaskPaneFilterMode.IgnoreTaskPaneInfo
                        ' Do not filter here.
                End Select

				' Drops tools hidden by an MDI merge and merge tools whose underlying tool is
				' gone.
				If skipMdiMergeTools AndAlso (tool.IsHiddenByMdiMerge OrElse (tool.IsMdiMergeTool AndAlso tool.UnderlyingTool Is Nothing)) Then
					Continue For
				End If

				' For merge tools, customizer visibility is judged on the underlying tool. A
				' missing underlying tool, ShowInCustomizer False or Visible False drops the tool.
				If honorShowInCustomizer Then
					Dim controlUnderlyingTool As ToolBase = Nothing
					If tool.IsMdiMergeTool Then
						controlUnderlyingTool = tool.UnderlyingTool
					Else
						controlUnderlyingTool = tool
					End If

					' don't add the item if it can't be seen in the customizer
					'
					If controlUnderlyingTool Is Nothing OrElse _
						controlUnderlyingTool.SharedProps.ShowInCustomizer = False OrElse _
						controlUnderlyingTool.SharedProps.Visible = False Then

						Continue For
					End If
				End If

				' Inherited tools are dropped only when requested; the shorter overloads pass
				' False.
				If ensureNotInherited AndAlso tool.InheritedResolved Then
					Continue For
				End If

				' Category rule: no category or All Commands accepts every tool. Unassigned
				' accepts tools whose category is Nothing or empty. A user-defined category
				' matches the tool's category text case-insensitively under the current culture,
				' so category "Edit" accepts a tool in "EDIT".
				If selectedCategory Is Nothing OrElse _
					selectedCategory.Type = CategoryType.AllCommands OrElse _
					(selectedCategory.Type = CategoryType.UnassignedCommands AndAlso _
					(((tool.CategoryResolved Is Nothing OrElse tool.CategoryResolved.Length = 0)))) OrElse _
					(selectedCategory.Type = CategoryType.UserDefined AndAlso _
					tool.CategoryResolved.ToUpper(System.Globalization.CultureInfo.CurrentCulture) = selectedCategory.ToString().ToUpper(System.Globalization.CultureInfo.CurrentCulture)) Then

					' Example with separators on: accepted tools A, B (first in group), C give A,
					' separator, B, C. If A were first in group it would get no separator, because
					' toolIndex is still 0.
					If toolIndex > 0 Then
                        If addSeparatorEntries AndAlso tool.IsFirstInGroupResolved Then

                            ' The wrapper built with True is the separator entry, placed
                            ' immediately before the tool's own entry.
                            toolWrapper = New ToolWrapper(tool, True)
                            list.Add(toolWrapper)
                        End If
					End If

					' add wrapper object for tool to list
					toolWrapper = New ToolWrapper(tool)
                    list.Add(toolWrapper)

					toolIndex += 1

				End If
			Next tool

		End Sub
 
		''' <summary>
		''' Returns the index of the first item in a ComboBox or ListBox that matches, or -1. Items
		''' that are not CategoryWrapper are skipped. All Commands and Unassigned entries match by
		''' type. Any wrapper also matches when its text equals category case-insensitively under
		''' the current culture. A control that is not exactly a ComboBox is cast to ListBox, so the
		''' control must be one of those two.
		''' </summary>
		Friend Shared Function FindCategoryInListControl(ByVal categoryType As CategoryType, _
			ByVal category As String, _
			ByVal control As Control) As Integer

			' search list control for the specified category
			Dim cat As Integer = 0
			While cat < If(control.[GetType]() Is GetType(ComboBox), (DirectCast(control, ComboBox).Items.Count), (DirectCast(control, ListBox).Items.Count))

				Dim catWrapper As CategoryWrapper = Nothing
				If control.[GetType]() Is GetType(ComboBox) Then
					catWrapper = TryCast(DirectCast(control, ComboBox).Items(cat), CategoryWrapper)
				Else
					catWrapper = TryCast(DirectCast(control, ListBox).Items(cat), CategoryWrapper)
				End If

				' Example: items [All Commands, Unassigned, File] searched with UserDefined and
				' "file" return 2; searched with AllCommands they return 0.
				If Not catWrapper Is Nothing Then
					' see if the category types match
					If categoryType = CategoryType.AllCommands AndAlso catWrapper.Type = CategoryType.AllCommands Then
						Return cat
					End If
					If categoryType = CategoryType.UnassignedCommands AndAlso catWrapper.Type = CategoryType.UnassignedCommands Then
						Return cat
					End If
					' if they don't match then check user defined category text
					If catWrapper.Text.ToUpper(System.Globalization.CultureInfo.CurrentCulture).Equals(category.ToUpper(System.Globalization.CultureInfo.CurrentCulture)) Then
						' found match
						Return cat
					End If
				End If

				cat += 1
			End While

			' all categories were checked so no match was found
			Return -1
		End Function

		''' <summary>
		''' Fills a ComboBox or ListBox with one CategoryWrapper per distinct category, taken from
		''' the manager's Tools and then its MergedTools. Duplicates are found through
		''' FindCategoryInListControl, so existing items count as already present. The Unassigned
		''' and All Commands entries are inserted at index 0 afterwards, which leaves All Commands
		''' first and Unassigned second when both are requested. Example: tools in File, Edit, file
		''' give File, Edit.
		''' </summary>
		Friend Shared Sub LoadCategoriesIntoControl(ByVal toolbarsManager As UltraToolbarsManager, _
			ByVal control As Control, _
			ByVal addUnassignedEntry As Boolean, _
			ByVal addAllCommandsEntry As Boolean)
			Dim categoryWrapper As CategoryWrapper = Nothing

			' iterate tools and get categories
			'
			Dim toolsCollection As ToolsCollectionBase = toolbarsManager.Tools

			' we have to load in the categories from the toolbars manager
			' and also from the merged tools.
			'
			' initialized index
			Dim index As Integer = -1
			' At most two passes, first Tools and then MergedTools. The loop also ends after one
			' pass when MergedTools is Nothing or is the same object as Tools.
			While Not toolsCollection Is Nothing
				For Each tool As ToolBase In toolsCollection

					' if the tool wraps a tool then retrieve the underlying tool
					' since that's the one we care about.
					'
					Dim underlyingTool As ToolBase = Nothing
					' Outside design mode a category counts only from tools whose underlying tool
					' exists, is shown in the customizer and is visible, and that are not hidden
					' by an MDI merge. In design mode every tool contributes. The category text is
					' read from the listed tool, not from its underlying tool.
					If tool.IsMdiMergeTool Then
						underlyingTool = tool.UnderlyingTool
					Else
						underlyingTool = tool
					End If

					' Don't add merged tools with this check
					If toolbarsManager.IsDesignMode OrElse _
						(Not underlyingTool Is Nothing AndAlso _
						underlyingTool.SharedProps.ShowInCustomizer AndAlso _
						underlyingTool.SharedProps.Visible AndAlso _
						Not tool.IsHiddenByMdiMerge AndAlso _
						(Not tool.IsMdiMergeTool OrElse Not tool.UnderlyingTool Is Nothing)) Then

						' only add categories from tools that have a category
						If Not tool.CategoryResolved Is Nothing AndAlso tool.CategoryResolved <> String.Empty Then

							' look in the control for the specified category
							index = DesignerUtilities.FindCategoryInListControl(CategoryType.UserDefined, tool.CategoryResolved, control)

							' if we didn't find a match then add a new one for this tool's category
							If index < 0 Then

								' New entries are appended in encounter order, so categories
								' appear in the order their first tool appears.
								categoryWrapper = New CategoryWrapper(tool.CategoryResolved, CategoryType.UserDefined)

								If control.[GetType]() Is GetType(ComboBox) Then
									DirectCast(control, ComboBox).Items.Add(categoryWrapper)
								Else
									DirectCast(control, ListBox).Items.Add(categoryWrapper)
								End If
							End If
						End If
					End If
				Next tool

				If Not toolsCollection Is toolbarsManager.MergedTools Then

					' we must also load the categories from the merged tools collection
					'
					toolsCollection = toolbarsManager.MergedTools
				Else
					' we only need to inspect the toolbar and the merged tools
					' so set the toolsCollection to Nothing to halt processing
					'
					toolsCollection = Nothing
				End If
			End While

			' add the unassigned category
			If addUnassignedEntry Then
				' Inserted at the top. All Commands is inserted at 0 afterwards, so Unassigned
				' moves to index 1 when both are added.
				categoryWrapper = New CategoryWrapper(SR.GetString("CustomizeCategoryUnassigned"), CategoryType.UnassignedCommands)
				If control.[GetType]() Is GetType(ComboBox) Then
					DirectCast(control, ComboBox).Items.Insert(0, categoryWrapper)
				Else
					DirectCast(control, ListBox).Items.Insert(0, categoryWrapper)
				End If
			End If

			' add the all commands category
			If addAllCommandsEntry Then
				' Inserted last at index 0, so All Commands always heads the list when requested.
				categoryWrapper = New CategoryWrapper(SR.GetString("CustomizeCategoryAllCommands"), CategoryType.AllCommands)
				If control.[GetType]() Is GetType(ComboBox) Then
					DirectCast(control, ComboBox).Items.Insert(0, categoryWrapper)
				Else
					DirectCast(control, ListBox).Items.Insert(0, categoryWrapper)
				End If
			End If
		End Sub

        ''' <summary>
        ''' Lists the manager's own tools followed by its merged tools. Each call restarts the
        ''' separator counter, so the first merged tool gets no separator even if it starts a group.
        ''' MergedTools must not be Nothing, since For Each over Nothing throws.
        ''' </summary>
        Friend Shared Sub LoadToolsList(ByVal toolbarsManager As UltraToolbarsManager, _
                                        ByVal listBox As ListBox, _
                                        ByVal selectedCategory As CategoryWrapper, _
                                        ByVal isDesignMode As Boolean)
            DesignerUtilities.AddCollectionToolsToList(toolbarsManager.Tools, listBox, selectedCategory, isDesignMode)
            DesignerUtilities.AddCollectionToolsToList(toolbarsManager.MergedTools, listBox, selectedCategory, isDesignMode)
        End Sub

		''' <summary>
		''' Overload that uses the form's font as the base font for row metrics.
		''' </summary>
		Friend Shared Overloads Sub ProcessDrawItem(ByVal toolbarsManager As UltraToolbarsManager, ByVal form As Form, ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
			DesignerUtilities.ProcessDrawItem(toolbarsManager, form.Font, sender, e)
		End Sub

		''' <summary>
		''' Owner-draws one ToolWrapper row of a ComboBox or ListBox in the manager's menu style.
		''' The row is split into an image column (rect1) and the text area to its right. The
		''' background and selection highlight come first, then either a separator line, which ends
		''' the method, or the caption, an embedded editor, the tool image and a submenu arrow for
		''' popup tools. Rows whose tool has no manager or no owner are left unpainted.
		''' </summary>
		Friend Overloads Shared Sub ProcessDrawItem(ByVal toolbarsManager As UltraToolbarsManager, ByVal baseFont As Font, ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)
            ' DrawItem can report Index -1 when there is no item to draw, for example in an empty
            ' combo box.
            If e.Index = -1 Then
                Return
            End If

            ' this will be a toolwrapper
            Dim wrapper As ToolWrapper = Nothing

            ' Only ComboBox and ListBox senders are drawn; other senders, and items that are not
            ' ToolWrapper, return without painting.
            If TypeOf sender Is ComboBox Then
                wrapper = TryCast(DirectCast(sender, ComboBox).Items(e.Index), ToolWrapper)
            Else

                If TypeOf sender Is ListBox Then
                    wrapper = TryCast(DirectCast(sender, ListBox).Items(e.Index), ToolWrapper)
                Else
                    Return
                End If
            End If

            If wrapper Is Nothing Then
                Return
            End If

            Dim tool As ToolBase = wrapper.Tool
            If tool Is Nothing OrElse _
                tool.ToolbarsManager Is Nothing OrElse _
                    tool.OwnerIsNull Then
                Return
            End If

            ' get bounds
            Dim rect1 As Rectangle = e.Bounds

            ' determine width of selected tool's image
            If toolbarsManager.Style = ToolbarStyle.Office2000 Then
                ' Image column width. Office2000 uses 4 plus the small image width, so 16-pixel
                ' images give a 20-pixel column. Other styles add menu item padding, border
                ' thickness and image padding on both sides, all from the manager's Metrics.
                rect1.Width = 4 + toolbarsManager.ImageSizeSmall.Width
            Else
                rect1.Width = toolbarsManager.Metrics.PaddingAroundMenuitem + toolbarsManager.Metrics.MenuBorderThickness + toolbarsManager.ImageSizeSmall.Width + 2 * toolbarsManager.Metrics.MenuitemImagePaddingLeftRight
            End If

            Dim brush As SolidBrush = Nothing
            Dim pen As Pen = Nothing

            ' get rectangles used for highlighting drop down items
            Dim rect2 As Rectangle = e.Bounds
            ' rect2 is the full row. rect3 and rect5 are one pixel shorter so that the frames
            ' drawn with DrawRectangle, which cover width+1 by height+1 pixels, stay inside the
            ' row. rect4 is the text area to the right of the image column, also one pixel
            ' shorter.
            Dim rect3 As Rectangle = rect2
            Dim rect4 As Rectangle = rect2
            Dim rect5 As Rectangle = rect2

            rect3.Height -= 1
            rect5.Height -= 1
            rect4.X = rect4.X + rect1.Width
            rect4.Width = rect4.Width - rect1.Width
            rect4.Height -= 1

            ' Office2000 fills with the system control color and highlights only the text area
            ' (rect4), with a focus rectangle inset by 2 pixels.
            If toolbarsManager.Style = ToolbarStyle.Office2000 Then

                ' draw the background
                e.Graphics.FillRectangle(SystemBrushes.Control, rect2)

                ' if the tool is selected
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

                    ' draw highlight for selected tool and set focus rectangle
                    brush = Utilities.CreateSolidBrush(SystemColors.Highlight)
                    e.Graphics.FillRectangle(brush, rect4)
                    brush.Dispose()

                    Dim rect6 As Rectangle = rect4
                    rect6.Inflate(-2, -2)
                    Dim rect7 As Rectangle = rect6
                    rect7.Inflate(-1, -1)

                    ControlPaint.DrawFocusRectangle(e.Graphics, rect6, SystemColors.HighlightText, SystemColors.Highlight)
                End If
            Else
                ' IDE2005 and the remaining styles share one layout: a menu background, a tinted
                ' image column and, when selected, a bordered highlight inset horizontally by the
                ' item padding and vertically by 1 pixel. IDE2005 uses fixed colors, while the
                ' other styles use the manager's MSColors and a horizontal gradient in the image
                ' column.
                If toolbarsManager.Style = ToolbarStyle.IDE2005 Then

                    ' draw the background
                    brush = Utilities.CreateSolidBrush(Infragistics.Shared.XPItemColor.MenuDroppedBackColor)
                    e.Graphics.FillRectangle(brush, rect2)
                    brush.Dispose()

                    ' highlight the image area
                    brush = Utilities.CreateSolidBrush(Infragistics.Shared.XPItemColor.MenuIconArea)
                    e.Graphics.FillRectangle(brush, rect1)
                    brush.Dispose()

                    ' if the tool is selected
                    If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

                        ' draw highlight for selected tool
                        rect3.X = rect3.X + toolbarsManager.Metrics.PaddingAroundMenuitem
                        ' Example: bounds X=0 and width 200 with padding 2 give a highlight from
                        ' X=2 that is 196 wide, and Inflate(0,-1) removes one pixel at the top and
                        ' bottom.
                        rect3.Width -= 2 * toolbarsManager.Metrics.PaddingAroundMenuitem
                        rect3.Inflate(0, -1)

                        brush = Utilities.CreateSolidBrush(Infragistics.Shared.XPItemColor.HighlightMouseOver)
                        e.Graphics.FillRectangle(brush, rect3)
                        brush.Dispose()

                        pen = Utilities.CreatePen(Infragistics.Shared.XPItemColor.HighlightBorder)
                        e.Graphics.DrawRectangle(pen, rect3)
                        pen.Dispose()
                    End If
                Else

                    ' draw the background
                    brush = Utilities.CreateSolidBrush(toolbarsManager.MSColors.MenuDroppedBackColor)
                    e.Graphics.FillRectangle(brush, rect2)
                    brush.Dispose()

                    ' highlight the image area
                    Dim backBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(rect1, toolbarsManager.MSColors.MenuIconAreaGradientLight, toolbarsManager.MSColors.MenuIconAreaGradientDark, Drawing2D.LinearGradientMode.Horizontal)
                    ' The gradient runs left to right across the image column, from the light
                    ' icon-area color to the dark one.
                    e.Graphics.FillRectangle(backBrush, rect1)
                    backBrush.Dispose()

                    ' if the tool is selected
                    If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then

                        ' draw highlight for selected tool
                        rect5.X = rect5.X + toolbarsManager.Metrics.PaddingAroundMenuitem
                        rect5.Width -= 2 * toolbarsManager.Metrics.PaddingAroundMenuitem
                        rect5.Inflate(0, -1)

                        brush = Utilities.CreateSolidBrush(toolbarsManager.MSColors.HighlightPopupMenuItem)
                        e.Graphics.FillRectangle(brush, rect5)
                        brush.Dispose()

                        pen = Utilities.CreatePen(toolbarsManager.MSColors.ToolBorder)
                        e.Graphics.DrawRectangle(pen, rect5)
                        pen.Dispose()
                    End If
                End If
            End If

            ' if the wrapper represents a separator line
            Dim shadowPt As Point
            Dim startPt As Point
            Dim endPt As Point
            ' Separator rows draw only a line and return, so they get no text, image or arrow. The
            ' line sits at Y + (Height - 2) \ 2; for example Y=40 and Height=10 give 44.
            If wrapper.IsSeparator Then
                If toolbarsManager.Style = ToolbarStyle.Office2000 Then

                    ' determine start and end points for separator lines
                    startPt = New Point(e.Bounds.X + 16, e.Bounds.Y + (e.Bounds.Height - 2) \ 2)
                    endPt = New Point(e.Bounds.Right - 16, e.Bounds.Y + (e.Bounds.Height - 2) \ 2)

                    ' draw the first separator line
                    e.Graphics.DrawLine(SystemPens.ControlDark, startPt, endPt)

                    ' determine start and end points for shadow line
                    shadowPt = New Point(startPt.X, startPt.Y + 1)
                    Dim shadowEndPt As Point = New Point(endPt.X, endPt.Y + 1)

                    ' draw the shadow line
                    e.Graphics.DrawLine(SystemPens.ControlLight, shadowPt, shadowEndPt)
                Else
                    If toolbarsManager.Style = ToolbarStyle.IDE2005 Then

                        ' determine start and end points for separator lines
                        startPt = New Point(rect1.Right + toolbarsManager.Metrics.MenuitemTextPaddingLeft, e.Bounds.Y + (e.Bounds.Height - 2) \ 2)
                        ' The other styles start the line after the image column plus text padding
                        ' and run it to the row's right edge.
                        endPt = New Point(e.Bounds.Right, e.Bounds.Y + (e.Bounds.Height - 2) \ 2)

                        ' draw the separator line
                        pen = Utilities.CreatePen(Infragistics.Shared.XPItemColor.ToolSeparator)
                        e.Graphics.DrawLine(pen, startPt, endPt)
                        pen.Dispose()
                    Else

                        ' determine start and end points for separator lines
                        startPt = New Point(rect1.Right + toolbarsManager.Metrics.MenuitemTextPaddingLeft, e.Bounds.Y + (e.Bounds.Height - 2) \ 2)
                        endPt = New Point(e.Bounds.Right, e.Bounds.Y + (e.Bounds.Height - 2) \ 2)

                        ' draw the separator line
                        pen = Utilities.CreatePen(toolbarsManager.MSColors.SeparatorDark)
                        e.Graphics.DrawLine(pen, startPt, endPt)
                        pen.Dispose()
                    End If
                End If

                Return
            End If

            Dim data As AppearanceData = New AppearanceData
            ' The height of "Wg", which has both a tall letter and a descender, measured in
            ' baseFont with an empty appearance, is used to centre the caption vertically.
            Dim size As Size = toolbarsManager.MeasureString(data, baseFont, "Wg")

            ' determine width of submenu arrow
            Dim iArrowWidth As Integer = toolbarsManager.Metrics.MenuitemArrowAreaWidth \ 2

            ' get initial position and dimensions of tool's text string
            Dim xPos As Single = rect1.Right + toolbarsManager.Metrics.MenuitemTextPaddingLeft
            ' Text starts after the image column plus the text padding. The vertical offset
            ' centres one text line, so row height 22 and text height 14 give Y + 4.
            Dim yPos As Single = e.Bounds.Y + (e.Bounds.Height - size.Height) \ 2

            ' Popup tools give up half the arrow area width on the right. Another 35 pixels are
            ' then removed, with the result clamped to at least 1.
            Dim textWidth As Single = (If(TypeOf tool.UnderlyingTool Is PopupToolBase, (rect2.Width - iArrowWidth), rect2.Width))

            Dim textHeight As Single = rect2.Height
            textWidth = Math.Max(textWidth - 35, 1)

            ' set string format options
            Dim layoutRect As RectangleF = New RectangleF(xPos, yPos, textWidth, textHeight)
            ' NoWrap with EllipsisWord keeps the caption on one line and trims it at a word with
            ' an ellipsis. The hotkey prefix character is hidden instead of underlined.
            Dim format As StringFormat = New StringFormat(StringFormatFlags.FitBlackBox Or StringFormatFlags.NoWrap)
            format.Trimming = StringTrimming.EllipsisWord
            format.HotkeyPrefix = Drawing.Text.HotkeyPrefix.Hide

            ' if the tool is selected
            If (e.State And DrawItemState.Selected) = DrawItemState.Selected AndAlso toolbarsManager.Style = ToolbarStyle.Office2000 Then
                ' Only Office2000 switches to the highlight text color on selection, matching its
                ' solid highlight fill. The other styles keep ControlText.
                Using tb As New SolidBrush(SystemColors.HighlightText)
                    DrawUtility.DrawString(e.Graphics, wrapper.ToString(), e.Font, tb, layoutRect, _
                                              format)
                End Using
            Else
                Using tb As New SolidBrush(SystemColors.ControlText)
                    DrawUtility.DrawString(e.Graphics, wrapper.ToString(), e.Font, tb, layoutRect, _
                                              format)
                End Using
            End If

            ' measure string extent
            size = DrawUtility.MeasureString(e.Graphics, wrapper.ToString(), e.Font, 10000, format).ToSize()
            ' The caption width, measured with a 10000-pixel limit and the same format, decides
            ' where an embedded editor can start.
            format.Dispose()

            ' draw combo box associated with the tool
            '
            ' Only draw the editor if the rect has a valid size
            If tool.Editor IsNot Nothing AndAlso rect2.Right - (Convert.ToInt32(xPos) + size.Width) > 15 Then

                ' The editor is drawn only when more than 15 pixels remain right of the caption.
                ' Its element is obtained through the manager's dock area control element and
                ' spans from 4 pixels after the caption to the row's right edge, one pixel shorter
                ' than the row.
                Dim ctrlElem As ControlUIElementBase = toolbarsManager.GetDockAreaControlElement()
                If Not ctrlElem Is Nothing Then

                    Dim tlElem As UIElement = tool.Editor.GetEmbeddableElement(ctrlElem, toolbarsManager.EmbeddableEditorOwner, tool, Nothing)
                    Dim rect8 As Rectangle = rect2
                    rect8.X = Convert.ToInt32(layoutRect.X) + size.Width + 4
                    rect8.Width = rect2.Right - rect8.X
                    rect8.Height -= 1
                    
                    If Not tlElem Is Nothing Then
                        tlElem.Rect = rect8
                        tlElem.Draw(e.Graphics, rect8, False, AlphaBlendMode.Disabled)
                    End If

                    ' If the item is selected, draw a selection rectangle around the ComboBox
                    If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                        ' With an editor present, the selection border is drawn again on top of
                        ' it, using the same rectangle as that style's highlight. When MSColors is
                        ' Nothing a focus rectangle is drawn instead.
                        If toolbarsManager.Style = ToolbarStyle.IDE2005 Then

                            pen = Utilities.CreatePen(Infragistics.Shared.XPItemColor.HighlightBorder)
                            e.Graphics.DrawRectangle(pen, rect3)
                            pen.Dispose()
                        Else
                            If toolbarsManager.MSColors IsNot Nothing Then
                                pen = Utilities.CreatePen(toolbarsManager.MSColors.ToolBorder)
                                e.Graphics.DrawRectangle(pen, rect5)
                                pen.Dispose()
                            Else

                                Dim rect9 As Rectangle = rect4
                                rect9.Inflate(-2, -2)

                                Dim rect10 As Rectangle = rect9
                                rect10.Inflate(-1, -1)

                                ControlPaint.DrawFocusRectangle(e.Graphics, rect9, SystemColors.HighlightText, SystemColors.Highlight)
                            End If
                        End If
                    End If
                End If
            End If

            ' draw the image for the tool
            Dim flg As AppearancePropFlags = AppearancePropFlags.Image
            ' Only the Image appearance property is resolved, into the AppearanceData used earlier
            ' for measuring text.
            tool.ResolveAppearanceHelper(False, False, data, flg, False, False, False)
            If Not data.Image Is Nothing Then
                ' The image is taken through the small image list and drawn with the manager's
                ' transparent color remap, centred in the image column at the small image size.
                Dim image As Image = data.GetImage(toolbarsManager.ImageListSmall)
                If Not image Is Nothing Then
                    Dim attributes As New ImageAttributes()
                    attributes.ClearColorKey()

                    Dim colorMap As System.Drawing.Imaging.ColorMap() = toolbarsManager.GetTransparentColorMapTable(data.Image, False, DefaultableBoolean.True)
                    If Not colorMap Is Nothing AndAlso colorMap.Length > 0 Then
                        attributes.SetRemapTable(colorMap)
                    End If

                    ' Centring example: a 26-pixel column with 16-pixel images gives X = column X
                    ' + 5.
                    Dim rect11 As Rectangle = New Rectangle(rect1.X + (rect1.Width - toolbarsManager.ImageSizeSmall.Width) \ 2, rect1.Y + (rect1.Height - toolbarsManager.ImageSizeSmall.Height) \ 2, toolbarsManager.ImageSizeSmall.Width, toolbarsManager.ImageSizeSmall.Height)

                    ' if the tool is selected and we're in Office 2000 mode then draw a raised border
                    If (e.State And DrawItemState.Selected) = DrawItemState.Selected AndAlso toolbarsManager.Style = ToolbarStyle.Office2000 Then
                        ' The raised border is drawn one pixel outside the image rectangle, and
                        ' the rectangle is restored before the image is drawn.
                        rect11.Inflate(1, 1)
                        ControlPaint.DrawBorder3D(e.Graphics, rect11, Border3DStyle.RaisedOuter, Border3DSide.All)
                        rect11.Inflate(-1, -1)
                    End If

                    Try
                        ' The first attempt scales the whole source image into rect11. If it
                        ' throws, the retry copies only a rect11-sized region from the source's
                        ' top-left corner, with any color key cleared.
                        e.Graphics.DrawImage(image, rect11, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes)
                    Catch
                        attributes.ClearColorKey()
                        e.Graphics.DrawImage(image, rect11, 0, 0, rect11.Width, rect11.Height, GraphicsUnit.Pixel, attributes)
                    End Try
                    attributes.Dispose()
                End If
            End If

            ' if the Tool is a PopupMenuTool then draw an arrow representing the popup
            If TypeOf tool.UnderlyingTool Is PopupToolBase Then

                ' set up an array of default values in case we need to draw the arrow ourselves
                Dim theArrowBitmap As Image = toolbarsManager.GetArrowBitmap(ArrowUIElement.ArrowOrientation.Right, ArrowUIElement.ArrowSize.Medium)
                Dim attributes As ImageAttributes = New ImageAttributes()
                Dim arrowColor As Color = Color.Empty

                ' set color of arrow
                If (e.State And DrawItemState.Selected) = DrawItemState.Selected AndAlso toolbarsManager.Style = ToolbarStyle.Office2000 Then
                    arrowColor = SystemColors.HighlightText
                Else
                    arrowColor = SystemColors.ControlText
                End If

                ' No remap table is set when the target color is magenta itself.
                If arrowColor <> Color.Magenta Then
                    Dim map(0) As ColorMap
                    map(0) = New ColorMap()
                    map(0).NewColor = arrowColor
                    map(0).OldColor = Color.Magenta
                    attributes.SetRemapTable(map)
                End If

                ' determine rectangle in which to draw arrow
                Dim rect12 As Rectangle = rect2
                ' The arrow fills the last iArrowWidth pixels of the row and is centred vertically
                ' at the bitmap's own height. The source region read from the bitmap starts at 0,0
                ' and has rect12's size.
                rect12.X = rect2.Right - iArrowWidth
                rect12.Width = iArrowWidth
                rect12.Y += (rect12.Height - theArrowBitmap.Size.Height) \ 2
                rect12.Height = theArrowBitmap.Size.Height

                ' if the bitmap was valid then draw it
                e.Graphics.DrawImage(theArrowBitmap, rect12, 0, 0, rect12.Width, rect12.Height, GraphicsUnit.Pixel, attributes)
                attributes.Dispose()

                ' A segmented drop-down also gets a divider 8 pixels left of the arrow area. When
                ' IsXpOr2003OrVS2005Style is true this is one line whose color depends on
                ' selection; otherwise it is a two-tone 3D line at offsets 9 and 8.
                Dim popupTool As PopupToolBase = tool.PopupTool

                If popupTool IsNot Nothing AndAlso popupTool.IsSegmentedDropDownArrowStyle Then

                    If toolbarsManager.IsXpOr2003OrVS2005Style Then

                        ' -----------------------------------------------------------------------------
                        ' Draw segmented arrow line
                        ' -----------------------------------------------------------------------------
                        ' borderColor to draw the line with.
                        Dim borderColor As Color = Color.Empty

                        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                            If toolbarsManager.Style = ToolbarStyle.IDE2005 Then
                                borderColor = Infragistics.Shared.XPItemColor.HighlightBorder
                            Else
                                borderColor = toolbarsManager.MSColors.ToolBorder
                            End If
                        Else
                            borderColor = SystemColors.ControlDark
                        End If

                        pen = Utilities.CreatePen(borderColor)
                        e.Graphics.DrawLine(pen, New Point(rect12.Left - 8, rect2.Top + 1), New Point(rect12.Left - 8, rect2.Bottom - 2))
                        pen.Dispose()
                    Else
                        ' -----------------------------------------------------------------------------
                        ' Draw segmented arrow line
                        ' -----------------------------------------------------------------------------
                        ' borderColor1 or borderColor2 to draw the line with.
                        Dim borderColor1 As Color = Color.Empty
                        Dim borderColor2 As Color = Color.Empty

                        borderColor1 = SystemColors.ControlLightLight
                        borderColor2 = SystemColors.ControlDark

                        ' After drawing the arrow we add the effect of the 3D separator line between
                        ' the text and the arrow.
                        pen = Utilities.CreatePen(borderColor2)
                        e.Graphics.DrawLine(pen, New Point(rect12.Left - 9, rect2.Top), New Point(rect12.Left - 9, rect2.Bottom - 2))

                        ' The same pen is recolored and reused for the light half of the 3D line,
                        ' one pixel to the right of the dark half.
                        pen.Color = Utilities.GetNonSystemColor(borderColor1)

                        e.Graphics.DrawLine(pen, New Point(rect12.Left - 8, rect2.Top), New Point(rect12.Left - 8, rect2.Bottom - 2))

                        pen.Dispose()
                    End If
                End If
            End If
        End Sub

		''' <summary>
		''' Overload that measures with the form's font.
		''' </summary>
		Friend Overloads Shared Sub ProcessMeasureItem(ByVal toolbarsManager As UltraToolbarsManager, ByVal form As Form, ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
			DesignerUtilities.ProcessMeasureItem(toolbarsManager, form.Font, sender, e)
		End Sub

		''' <summary>
		''' Row height is the larger of the small image height and the "Wg" text height, plus top
		''' and bottom padding, plus top and bottom border, plus one pixel. Example: 16-pixel
		''' images, 13-pixel text, padding 2 and border 1 give 16 + 4 + 2 + 1 = 23.
		''' </summary>
		Friend Overloads Shared Sub ProcessMeasureItem(ByVal toolbarsManager As UltraToolbarsManager, ByVal baseFont As Font, ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs)
			Dim size As Size = toolbarsManager.MeasureString(New AppearanceData, baseFont, "Wg")
			e.ItemHeight = System.Math.Max(toolbarsManager.ImageSizeSmall.Height, size.Height) + 2 * toolbarsManager.Metrics.MenuitemPaddingTopBottom + 2 * toolbarsManager.Metrics.MenuItemBorderThickness
			e.ItemHeight += 1
		End Sub

        ''' <summary>
        ''' Shows dialog modally through the first host that applies. First, the manager's customize
        ''' dialog when useCustomizer is set and one exists. Next, the dock container as owner when
        ''' the manager is not sited. Next, the site's IUIService when available. Last, a plain
        ''' ShowDialog. Returns the chosen host's result.
        ''' </summary>
        Friend Shared Function ShowDialog(ByVal manager As UltraToolbarsManager, _
                                          ByVal dialog As Form, _
                                          ByVal useCustomizer As Boolean) As DialogResult

            ' Check to see if the manager has a customizer.
            ' -------------------------------------------------------------------------
            If useCustomizer AndAlso Not manager.CustomizeDialog Is Nothing Then

                ' Delegates entirely to the customize dialog's ShowDialog.
                Return manager.CustomizeDialog.ShowDialog(dialog)

                ' -------------------------------------------------------------------------
            ElseIf manager.Site Is Nothing AndAlso Not manager.DockWithinContainer Is Nothing Then

                Return dialog.ShowDialog(manager.DockWithinContainer)

            Else

                ' A sited manager asks its site for IUIService. An unsited manager without a dock
                ' container gets Nothing here and falls through to the plain call.
                Dim uiSvc As IUIService = If(manager.Site Is Nothing, Nothing, TryCast(manager.Site.GetService(GetType(IUIService)), IUIService))

                If Not uiSvc Is Nothing Then

                    Return uiSvc.ShowDialog(dialog)

                Else

                    Return dialog.ShowDialog()

                End If
            End If
        End Function


        ''' <summary>
        ''' Converts the screen point to client coordinates and tests it against DisplayRectangle.
        ''' Controls that are Nothing or have no handle yet return False without calling
        ''' PointToClient.
        ''' </summary>
        Friend Shared Function IsPointOverControl(ByVal control As Control, ByVal screenPt As Point) As Boolean
            If control IsNot Nothing AndAlso control.IsHandleCreated Then
                Return control.DisplayRectangle.Contains(control.PointToClient(screenPt))
            End If

            Return False
        End Function

        ''' <summary>
        ''' Decides whether a tool definition may be offered under the given filters, using its
        ''' cached placement info. With no visibility requirement it is accepted outright, even when
        ''' Nothing, and the task pane mode is not checked. Otherwise a missing definition or
        ''' placement info rejects it, and each requested visibility must hold. Example: with only
        ''' ensureVisibleOnMenus set, placement info not visible on menus returns False.
        ''' </summary>
        Friend Shared Function IsToolDefinitionValid(ByVal toolDefinition As ToolDefinition, ByVal ensureVisibleOnMenus As Boolean, ByVal ensureVisibleOnToolbars As Boolean, ByVal ensureVisibleOnVerticalToolbars As Boolean, ByVal taskPaneFilterMode As TaskPaneFilterMode) As Boolean
            If ensureVisibleOnMenus = False AndAlso ensureVisibleOnToolbars = False AndAlso ensureVisibleOnVerticalToolbars = False Then
                Return True
            End If

            If toolDefinition Is Nothing Then
                Return False
            End If

            Dim placementInfo As ToolPlacementInfo = DesignerUtilities.GetPlacementInfo(toolDefinition)

            If placementInfo Is Nothing Then
                Return False
            End If

            ' If we are supposed to only show tools that are visible on menus then check that.
            If ensureVisibleOnMenus AndAlso placementInfo.IsVisibleOnMenus = False Then
                Return False
            End If

            ' If we are supposed to only show tools that are visible on toolbars then check that.
            If ensureVisibleOnToolbars AndAlso placementInfo.IsVisibleOnToolbars = False Then
                Return False
            End If

            ' If we are supposed to only show tools that are visible on vertical toolbars then check that.
            If ensureVisibleOnVerticalToolbars AndAlso placementInfo.IsVisibleOnVerticalToolbars = False Then
                Return False
            End If

            ' If we are supposed to filter out the TaskPaneTool then don't return it.
            Select Case taskPaneFilterMode
                Case TaskPaneFilterMode.OnlyIncludeNonTaskPaneTools
                    ' IsAssignableFrom counts subclasses of TaskPaneTool as task pane tools,
                    ' unlike the exact type tests in IsSameToolType.
                    Return Not GetType(TaskPaneTool).IsAssignableFrom(placementInfo.ToolType)

                Case TaskPaneFilterMode.OnlyIncludeTaskPaneTools
                    Return GetType(TaskPaneTool).IsAssignableFrom(placementInfo.ToolType)
            End Select

            Return True
        End Function

        ''' <summary>
        ''' Tells whether tool is exactly of the type a definition creates. Built-in tool IDs map
        ''' directly to their classes without touching the placement cache; any other ID falls back
        ''' to the placement info's ToolType. Every comparison is exact type identity, so a subclass
        ''' of ButtonTool does not match the button definition.
        ''' </summary>
        Friend Shared Function IsSameToolType(ByVal tool As ToolBase, ByVal toolDefinition As ToolDefinition) As Boolean
            If tool Is Nothing OrElse toolDefinition Is Nothing Then
                Return False
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.BUTTON_TOOLID Then
                Return tool.GetType() Is GetType(ButtonTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.COMBOBOX_TOOLID Then
                Return tool.GetType() Is GetType(ComboBoxTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.CONTROLCONTAINER_TOOLID Then
                Return tool.GetType() Is GetType(ControlContainerTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.FONTLIST_TOOLID Then
                Return tool.GetType() Is GetType(FontListTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.LABEL_TOOLID Then
                Return tool.GetType() Is GetType(LabelTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.LIST_TOOLID Then
                Return tool.GetType() Is GetType(ListTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.MDIWINDOWLIST_TOOLID Then
                Return tool.GetType() Is GetType(MdiWindowListTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.POPUPCOLORLIST_TOOLID Then
                Return tool.GetType() Is GetType(PopupColorPickerTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.POPUPCONTROLCONTAINER_TOOLID Then
                Return tool.GetType() Is GetType(PopupControlContainerTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.POPUPMENU_TOOLID Then
                Return tool.GetType() Is GetType(PopupMenuTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.STATEBUTTON_TOOLID Then
                Return tool.GetType() Is GetType(StateButtonTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.TEXTBOX_TOOLID Then
                Return tool.GetType() Is GetType(TextBoxTool)
            End If

            If toolDefinition.ToolID = UltraToolbarsManager.TASKPANE_TOOLID Then
                Return tool.GetType() Is GetType(TaskPaneTool)
            End If

            ' Only IDs not listed above reach this point. A definition without placement info
            ' never matches.
            Dim placementInfo As ToolPlacementInfo = DesignerUtilities.GetPlacementInfo(toolDefinition)

            If placementInfo Is Nothing Then
                Return False
            End If

            Return tool.GetType() Is placementInfo.ToolType
        End Function

        ''' <summary>
        ''' Returns the placement info for a definition, built once per ToolID and kept in the
        ''' shared table for all later calls. The table is created on first use and never cleared,
        ''' so the first definition seen for an ID decides its info. A missing key makes the
        ''' Hashtable indexer return Nothing, which triggers creation.
        ''' </summary>
        Friend Shared Function GetPlacementInfo(ByVal toolDefinition As ToolDefinition) As ToolPlacementInfo
            If toolDefinition Is Nothing Then
                Return Nothing
            End If

            If toolPlacementTable Is Nothing Then
                toolPlacementTable = New Hashtable()
            End If

            Dim toolPlacementInfo As ToolPlacementInfo = TryCast(toolPlacementTable(toolDefinition.ToolID), ToolPlacementInfo)

            If toolPlacementInfo Is Nothing Then
                ' Later definitions with the same ToolID receive this cached object.
                toolPlacementInfo = ToolPlacementInfo.CreatePlacementInfo(toolDefinition)
                toolPlacementTable.Add(toolDefinition.ToolID, toolPlacementInfo)
            End If

            Return toolPlacementInfo
        End Function

		''' <summary>
		''' Returns the image explicitly set on the tool, passed through DrawUtility.CopyImage with
		''' the tool's color remap applied. Returns Nothing when the tool is Nothing, no image was
		''' set, or the image list lookup yields nothing. The caller disposes the result, as the
		''' edit and copy commands do.
		''' </summary>
		Private Shared Function GetToolImage(ByVal tool As ToolBase) As Image
			If tool Is Nothing Then
				Return Nothing
			End If

			Dim image As Image = Nothing

			' see if the user set an image
			Dim data As AppearanceData = New AppearanceData()
            Dim flg As AppearancePropFlags = AppearancePropFlags.Image
			tool.ResolveAppearance(False, data, flg, False, False)

			If data.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                image = data.GetImage(tool.ImageList)
                If Not image Is Nothing Then
                    Using attributes As ImageAttributes = New ImageAttributes()
                        ' The remap table is requested for the tool's current placement, on a
                        ' toolbar or not.
                        Dim colorMap As System.Drawing.Imaging.ColorMap() = tool.GetColorRemapTable(data.Image, tool.OwnerIsToolbarInternal)
                        If colorMap IsNot Nothing AndAlso colorMap.Length > 0 Then
                            attributes.SetRemapTable(colorMap)
                        End If

                        image = DrawUtility.CopyImage(image, attributes)
                    End Using
                End If
			End If

			Return image
		End Function

		#Region "ToolbarsManagerTypeDescriptorContext Class"

		''' <summary>
		''' Minimal ITypeDescriptorContext passed to the control converter. Instance is the tool,
		''' there is no container or property descriptor, change notifications do nothing, and
		''' OnComponentChanging returns False. Services are resolved through the manager's Site, so
		''' the manager must be sited whenever a service is requested.
		''' </summary>
		Private Class ToolbarsManagerTypeDescriptorContext
			Implements ITypeDescriptorContext, IServiceProvider

			#Region "Private Members"

			''' <summary>
			''' manager supplies the Site used for service lookups; tool is reported as the
			''' context's Instance.
			''' </summary>
			Private manager As UltraToolbarsManager
			Private tool As ToolBase

			#End Region  ' Private Members

			#Region "Constructor"

			Public Sub New(ByVal manager As UltraToolbarsManager, ByVal tool As ToolBase)
				Me.manager = manager
				Me.tool = tool
			End Sub

			#End Region  ' Constructor

			#Region "Methods"

			Private ReadOnly Property ITypeDescriptorContext_Container() As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
				Get
					Return Nothing
				End Get
			End Property

			Private ReadOnly Property ITypeDescriptorContext_Instance() As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
				Get
					Return Me.tool
				End Get
			End Property

			Private Sub ITypeDescriptorContext_OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
			End Sub

			''' <summary>
			''' Returning False signals that the component cannot be changed through this context.
			''' </summary>
			Private Function ITypeDescriptorContext_OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
				Return False
			End Function

			Private ReadOnly Property ITypeDescriptorContext_PropertyDescriptor() As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
				Get
					Return Nothing
				End Get
			End Property

			Private Function IServiceProvider_GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
				' Forwards every request to the manager's Site, with no fallback for an unsited
				' manager.
				Return Me.manager.Site.GetService(serviceType)
			End Function

			#End Region  ' Methods

		End Class

		#End Region  ' ToolbarsManagerTypeDescriptorContext Class

		#End Region  ' Other

		#End Region  ' Methods

	End Class

End Namespace
