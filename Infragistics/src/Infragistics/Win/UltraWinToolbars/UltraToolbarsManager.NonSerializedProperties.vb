' Adds the toolbars manager's designer-visible settings and its internal runtime helpers. Each
' public setter compares, stores and then raises NotifyPropChange. ShouldSerialize/Reset pairs
' tell the designer when a value differs from its default and how to restore it. The Toolbars,
' Tools and ToolbarSettings sub-objects are created on first access and wired to the shared
' SubObjectPropChangeHandler. Internal getters lazily build and cache bitmaps, cursors, timers,
' editors and managers, and resolve MDI, style and layout state. DesignModeBeginInitCalled marks
' existing items as inherited, which ResetToolbars and ResetTools consult later.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinToolbars

	Partial Public Class UltraToolbarsManager
		Inherits UltraComponentControlManagerBase

#Region "Sub Object Serialization Methods"

#Region "ShowQuickCustomizeButton"

		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_ShowQuickCustomizeButton")> _
		Public Property ShowQuickCustomizeButton() As Boolean
			Get
				Return Me._showQuickCustomizeButton
			End Get

			Set(ByVal value As Boolean)
				' The setter only stores and notifies on an actual change, so assigning the
				' current value raises no property-change notification.
				If value <> Me._showQuickCustomizeButton Then
					Me._showQuickCustomizeButton = value
					Me.NotifyPropChange(PropertyIds.ShowQuickCustomizeButton)
				End If
			End Set
		End Property

		''' <summary>
		''' The designer persists the value only when it differs from the default of True, which is
		''' the same value ResetShowQuickCustomizeButton restores.
		''' </summary>
		Protected Function ShouldSerializeShowQuickCustomizeButton() As Boolean
			Return Me._showQuickCustomizeButton <> True
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowQuickCustomizeButton()
			' Assigning through the property rather than the field means the change notification
			' still fires when the reset changes the value.
			Me.ShowQuickCustomizeButton = True
		End Sub

#End Region

#Region "ShowShortcutsInToolTips"

		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_ShowShortcutsInToolTips")> _
		Public Property ShowShortcutsInToolTips() As Boolean
			Get
				Return Me._showShortcutsInToolTips
			End Get

			Set(ByVal value As Boolean)
				If value <> Me._showShortcutsInToolTips Then
					Me._showShortcutsInToolTips = value
					Me.NotifyPropChange(PropertyIds.ShowShortcutsInToolTips)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowShortcutsInToolTips()
			' False is the value the reset restores; going through the setter keeps listeners
			' informed.
			Me.ShowShortcutsInToolTips = False
		End Sub

#End Region

#Region "ShowToolTips"

		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_ShowToolTips")> _
		Public Property ShowToolTips() As Boolean
			Get
				Return Me._showToolTips
			End Get

			Set(ByVal value As Boolean)
				If value <> Me._showToolTips Then
					Me._showToolTips = value
					Me.NotifyPropChange(PropertyIds.ShowToolTips)
				End If
			End Set
		End Property

		Protected Function ShouldSerializeShowToolTips() As Boolean
			' The default is True, so only a False value is written by the designer.
			Return Me._showToolTips <> True
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetShowToolTips()
			Me.ShowToolTips = True
		End Sub

#End Region

#Region "Style"

		<LocalizedCategory("LC_Appearance")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_Style")> _
		Public Property Style() As ToolbarStyle
			Get
				Return Me._style
			End Get

			Set(ByVal value As ToolbarStyle)
				If value <> Me._style Then

					' The check runs after the equality test but before the field is written, so a
					' numeric value that is not a declared ToolbarStyle member throws and _style
					' keeps its previous, valid value.
					If Not [Enum].IsDefined(GetType(ToolbarStyle), value) Then

						Throw New InvalidEnumArgumentException(SR.GetString("LE_V2_Exception_101"))
					End If

					Me._style = value

					Me.NotifyPropChange(PropertyIds.Style)
				End If
			End Set
		End Property

		''' <summary>
		''' OfficeXP is the default style, matching ResetStyle; Protected Friend lets other code in
		''' the assembly ask whether the style will be persisted.
		''' </summary>
		Protected Friend Function ShouldSerializeStyle() As Boolean
			Return Me._style <> ToolbarStyle.OfficeXP
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetStyle()
			Me.Style = ToolbarStyle.OfficeXP
		End Sub

#End Region

#Region "Toolbars"

		<LocalizedDescription("LD_UltraToolbarsManager_P_Toolbars")> _
		<LocalizedCategory("LC_Data")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public ReadOnly Property Toolbars() As ToolbarsCollection
			Get

				' The collection is created only once, and the handler is attached at that moment,
				' so every change inside it reaches SubObjectPropChangeHandler exactly once; code
				' should use this property rather than the field.
				If (Me._toolbars Is Nothing) Then
					Me._toolbars = New ToolbarsCollection(Me)

					AddHandler Me._toolbars.SubObjectPropChanged, SubObjectPropChangeHandler
				End If

				Return Me._toolbars
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeToolbars() As Boolean
			' Reads the field directly so that asking the question never forces an empty
			' collection into existence; an existing but empty collection is not serialized
			' either.
			Return (Not Me._toolbars Is Nothing) AndAlso (Me._toolbars.Count > 0)
		End Function

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overridable Sub ResetToolbars()
			If Not Me._toolbars Is Nothing Then
				' When designing a form that inherits toolbars, only the toolbars not flagged
				' Inherited are removed, so base-class toolbars survive a reset. The i -= 1 after
				' RemoveAt cancels the following i += 1 so the item shifted into slot i is
				' examined. For [A own, B inherited]: i=0 removes A, B moves to slot 0, i returns
				' to 0, B is kept, i becomes 1 and the loop ends.
				If (Me.DesignMode AndAlso Me.hasInheritedToolbars) Then

					Dim i As Integer = 0
					While i < Me._toolbars.Count
						If Not Me._toolbars(i).Inherited Then
							Me._toolbars.RemoveAt(i)
							i -= 1
						End If
						i += 1
					End While

				Else
					' Outside that inherited design case every toolbar is removed.
					Me._toolbars.Clear()
				End If
			End If
		End Sub

#End Region

#Region "ToolbarSettings"

		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		<LocalizedCategory("LC_Data")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_ToolbarSettings")> _
		Public ReadOnly Property ToolbarSettings() As ToolbarSettings
			Get
				' Created on first access with the shared change handler attached once, like
				' Toolbars.
				If (Me._toolbarSettings Is Nothing) Then
					Me._toolbarSettings = New ToolbarSettings(Me)

					AddHandler Me._toolbarSettings.SubObjectPropChanged, SubObjectPropChangeHandler
				End If

				Return Me._toolbarSettings
			End Get
		End Property

		Protected Function ShouldSerializeToolbarSettings() As Boolean
			' Going through the property creates the settings object if needed, which guarantees
			' _toolbarSettings is not Nothing for the second operand; ForceSerialization persists
			' the settings even when nothing differs from defaults.
			Return Me.ToolbarSettings.ShouldSerialize() OrElse Me._toolbarSettings.ForceSerialization
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetToolbarSettings()
			' A settings object that was never created has nothing to reset, so the reset does not
			' force creation.
			If Not Me._toolbarSettings Is Nothing Then
				Me._toolbarSettings.Reset()
			End If
		End Sub

#End Region

#Region "Tools"

		<LocalizedCategory("LC_Data")> _
		<DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_Tools")> _
		Public ReadOnly Property Tools() As RootToolsCollection
			Get
				' Lazily created and hooked to the shared change handler once, exactly as
				' Toolbars.
				If (Me._tools Is Nothing) Then
					Me._tools = New RootToolsCollection(Me)

					AddHandler Me._tools.SubObjectPropChanged, SubObjectPropChangeHandler
				End If

				Return Me._tools
			End Get
		End Property

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Protected Function ShouldSerializeTools() As Boolean
			' Like ShouldSerializeToolbars, this avoids creating the collection and skips an empty
			' one.
			Return (Not Me._tools Is Nothing) AndAlso (Me._tools.Count > 0)
		End Function

		<EditorBrowsable(EditorBrowsableState.Never)> _
		Public Overridable Sub ResetTools()
			If Not Me._tools Is Nothing Then
				' Same backward-step removal as ResetToolbars: in an inherited design only tools
				' not flagged Inherited are removed, otherwise every tool goes.
				If (Me.DesignMode AndAlso Me.hasInheritedTools) Then

					Dim i As Integer = 0
					While i < Me._tools.Count
						If Not Me._tools(i).Inherited Then
							Me._tools.RemoveAt(i)
							i -= 1
						End If
						i += 1
					End While

				Else

					Me._tools.Clear()
				End If
			End If
		End Sub

#End Region

#Region "UseLargeImagesOnMenu"

		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_UseLargeImagesOnMenu")> _
		Public Property UseLargeImagesOnMenu() As Boolean
			Get
				Return Me._useLargeImagesOnMenu
			End Get

			Set(ByVal value As Boolean)
				' Same compare, store and notify sequence as the other settings, with the bitmap
				' cache cleared in between.
				If value <> Me._useLargeImagesOnMenu Then
					Me._useLargeImagesOnMenu = value
					' Clear cached bitmaps since those may be needing resize.
					Me.ClearBitmapCache(False)
					Me.NotifyPropChange(PropertyIds.UseLargeImagesOnMenu)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetUseLargeImagesOnMenu()
			Me.UseLargeImagesOnMenu = False
		End Sub

#End Region

#Region "UseLargeImagesOnToolbar"

		<LocalizedCategory("LC_Behavior")> _
		<LocalizedDescription("LD_UltraToolbarsManager_P_UseLargeImagesOnToolbar")> _
		Public Property UseLargeImagesOnToolbar() As Boolean
			Get
				Return Me._useLargeImagesOnToolbar
			End Get

			Set(ByVal value As Boolean)
				' Mirrors UseLargeImagesOnMenu: clears the bitmap cache before notifying.
				If value <> Me._useLargeImagesOnToolbar Then
					Me._useLargeImagesOnToolbar = value
					' Clear cached bitmaps since those may be needing resize.
					Me.ClearBitmapCache(False)
					Me.NotifyPropChange(PropertyIds.UseLargeImagesOnToolbar)
				End If
			End Set
		End Property

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetUseLargeImagesOnToolbar()
			Me.UseLargeImagesOnToolbar = False
		End Sub

#End Region

#End Region

#Region "Non-Serialized Properties"

#Region "ShowBuiltInToolTypesInCustomizer"

		''' <summary>
		''' Returns True here; being Overridable, a derived manager can answer differently for the
		''' customizer.
		''' </summary>
		Protected Friend Overridable ReadOnly Property ShowBuiltInToolTypesInCustomizer() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region

#Region "ActiveMdiChildForm"

		Friend ReadOnly Property ActiveMdiChildForm() As Form
			Get
				' Only a Form can have an active MDI child, so any other kind of dock container
				' yields Nothing.
				Dim dockWithinContainerAsForm As Form = TryCast(Me.DockWithinContainer, Form)

				If dockWithinContainerAsForm Is Nothing Then Return Nothing

				Return dockWithinContainerAsForm.ActiveMdiChild
			End Get
		End Property

#End Region

#Region "AllowToolbarCaptureRelease"

		Friend Property AllowToolbarCaptureRelease() As Boolean
			Get
				Return Me._allowToolbarCaptureRelease
			End Get

			Set(ByVal Value As Boolean)
				Me._allowToolbarCaptureRelease = Value
			End Set
		End Property

#End Region

#Region "CheckMarkBitmap"

		Friend ReadOnly Property CheckMarkBitmap() As System.Drawing.Image
			Get
				' The image comes from the shared bitmap cache keyed by CachedBitmapIndex, so
				' repeated reads reuse one instance.
				Return Me.GetCachedBitmap(CachedBitmapIndex.CheckMark)
			End Get
		End Property

#End Region

#Region "CheckMarkElementSize"

		Friend ReadOnly Property CheckMarkElementSize() As Size
			Get
				' A fixed 21 by 20 size, independent of style or font.
				Return New Size(21, 20)
			End Get
		End Property

#End Region

#Region "CloseWindowBitmap"

		Friend ReadOnly Property CloseWindowBitmap() As System.Drawing.Image
			Get
				Return Me.GetCachedBitmap(CachedBitmapIndex.CloseWindow)
			End Get
		End Property

#End Region

#Region "CloseWindowTooltip"

		Friend ReadOnly Property CloseWindowTooltip() As String
			Get
				' The tooltip is shared through SystemActionTool, so once any manager has obtained
				' it, no system menu work is repeated.
				Dim cachedCloseWindowTooltip As String = SystemActionTool.CachedCloseWindowTooltip
				If Nothing IsNot cachedCloseWindowTooltip Then
					Return cachedCloseWindowTooltip
				End If

				' Asserts unmanaged-code permission, reads the form's system menu without
				' resetting it, and populates a SystemMenuTool over the first toolbar; the shared
				' value is then read again, relying on that population to have set it. Any
				' failure, such as no form or an empty Toolbars collection, is swallowed and the
				' result may be Nothing.
				Try
					Dim unmanagedCodePermission As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
					unmanagedCodePermission.Assert()
					Dim sysMenu As IntPtr = NativeWindowMethods.GetSystemMenuApi(FindForm().Handle, False)
					If sysMenu <> IntPtr.Zero Then
						Dim menu As SystemMenuTool = New SystemMenuTool(Me.Toolbars(0), sysMenu)
						menu.PopuplateMenu(False)
					End If
				Catch
				End Try

				Return SystemActionTool.CachedCloseWindowTooltip
			End Get
		End Property

#End Region

#Region "ComboEditor"

		Friend ReadOnly Property ComboEditor() As EditorWithCombo
			Get
				' Created once and hooked to the manager's editor events at creation, so event
				' handlers are never attached twice.
				If Me.editorWithCombo Is Nothing Then
					Me.editorWithCombo = New EditorWithCombo
					Me.HookEditorEvents(Me.editorWithCombo)
				End If
				Return Me.editorWithCombo
			End Get
		End Property

		Friend ReadOnly Property CurrentPopupControl() As PopupControlBase
			Get
				' Open popups are kept as a stack in _popupControls; the current one is the last
				' added. Nothing is returned when the list is absent, empty, or its last entry is
				' not a PopupControlBase.
				If Me._popupControls Is Nothing OrElse Me._popupControls.Count < 1 Then Return Nothing
				Return TryCast(Me._popupControls(Me._popupControls.Count - 1), PopupControlBase)
			End Get
		End Property

#End Region

#Region "Customize Dialog"

		Friend ReadOnly Property CustomizeDialog() As Infragistics.Win.UltraWinToolbars.Design.IToolbarCustomizer
			Get
				Return Me._customizeDialog
			End Get
		End Property

#End Region

#Region "CustomizeDialogHasCapture"

		Friend ReadOnly Property CustomizeDialogHasCapture() As Boolean
			Get
				Return Me._customizeDialogHasCapture
			End Get
		End Property

#End Region

#Region "ToolDragPointInfo"

		Friend ReadOnly Property ToolDragPointInfo() As Infragistics.Win.UltraWinToolbars.ToolDragPointInfo
			Get
				' Created on first use and reused for the whole life of the manager.
				If Me._toolDragPointInfo Is Nothing Then
					Me._toolDragPointInfo = New ToolDragPointInfo
				End If

				Return Me._toolDragPointInfo
			End Get
		End Property

#End Region

#Region "CustomizeToolCopyCursor"

		Friend ReadOnly Property CustomizeToolCopyCursor() As Cursor
			Get
				' Cursors are loaded once from embedded manifest resources and the stream is
				' closed after the Cursor is built. If the resource is not found the field stays
				' Nothing, so the property returns Nothing and tries again on the next read.
				If Me._customizeToolCopyCursor Is Nothing Then
					Dim resType As Type

					resType = GetType(UltraToolbarsManager)

					Dim stream As Stream = resType.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CustomizeToolCopy.cur")

					If Not stream Is Nothing Then
						Me._customizeToolCopyCursor = New Cursor(stream)
						stream.Close()
					End If

				End If

				Return Me._customizeToolCopyCursor
			End Get

		End Property

#End Region

#Region "CustomizeToolMoveCursor"

		Friend ReadOnly Property CustomizeToolMoveCursor() As Cursor
			Get
				' Same lazy resource loading as CustomizeToolCopyCursor, using the move cursor
				' resource.
				If Me._customizeToolMoveCursor Is Nothing Then
					Dim resType As Type

					resType = GetType(UltraToolbarsManager)

					Dim stream As Stream = resType.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CustomizeToolMove.cur")

					If Not stream Is Nothing Then
						Me._customizeToolMoveCursor = New Cursor(stream)
						stream.Close()
					End If

				End If

				Return Me._customizeToolMoveCursor
			End Get

		End Property

#End Region

#Region "CustomizeToolNoDropCursor"

		Friend ReadOnly Property CustomizeToolNoDropCursor() As Cursor
			Get
				' Same lazy resource loading as CustomizeToolCopyCursor, using the no-drop cursor
				' resource.
				If Me._customizeToolNoDropCursor Is Nothing Then
					Dim resType As Type

					resType = GetType(UltraToolbarsManager)

					Dim stream As Stream = resType.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CustomizeToolNoDrop.cur")

					If Not stream Is Nothing Then
						Me._customizeToolNoDropCursor = New Cursor(stream)
						stream.Close()
					End If

				End If

				Return Me._customizeToolNoDropCursor
			End Get

		End Property

#End Region

#Region "CustomizeToolResizeCursorEW"

		Friend ReadOnly Property CustomizeToolResizeCursorEW() As Cursor
			Get
				' Same lazy resource loading as CustomizeToolCopyCursor, using the east-west
				' resize cursor resource.
				If Me._customizeToolResizeCursorEW Is Nothing Then
					Dim resType As Type

					resType = GetType(UltraToolbarsManager)

					Dim stream As Stream = resType.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CustomizeToolResizeEW.cur")

					If Not stream Is Nothing Then
						Me._customizeToolResizeCursorEW = New Cursor(stream)
						stream.Close()
					End If

				End If

				Return Me._customizeToolResizeCursorEW
			End Get

		End Property

#End Region

#Region "CustomizeToolResizeCursorNS"

		Friend ReadOnly Property CustomizeToolResizeCursorNS() As Cursor
			Get
				' Same lazy resource loading as CustomizeToolCopyCursor, using the north-south
				' resize cursor resource.
				If Me._customizeToolResizeCursorNS Is Nothing Then
					Dim resType As Type

					resType = GetType(UltraToolbarsManager)

					Dim stream As Stream = resType.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "CustomizeToolResizeNS.cur")

					If Not stream Is Nothing Then
						Me._customizeToolResizeCursorNS = New Cursor(stream)
						stream.Close()
					End If

				End If

				Return Me._customizeToolResizeCursorNS
			End Get
		End Property

#End Region

#Region "Customizing"

		Friend Property Customizing() As Boolean
			Get
				Return Me._customizing
			End Get
			Set(ByVal Value As Boolean)
				Me._customizing = Value
			End Set
		End Property

#End Region

#Region "DefaultBackColor"

		Friend ReadOnly Property DefaultBackColor() As Color
			Get
				' Inherits the dock container's colour when there is one, otherwise falls back to
				' the system control colour.
				If Me._dockWithinContainer IsNot Nothing Then
					Return Me._dockWithinContainer.BackColor
				End If

				Return SystemColors.Control
			End Get
		End Property

#End Region

#Region "DefaultForeColor"

		Friend ReadOnly Property DefaultForeColor() As Color
			Get
				' Same fallback rule as DefaultBackColor, using the control text system colour.
				If Me._dockWithinContainer IsNot Nothing Then
					Return Me._dockWithinContainer.ForeColor
				End If

				Return SystemColors.ControlText
			End Get
		End Property

#End Region

#Region "DefaultToolBarPadding"

		Friend ReadOnly Property DefaultToolBarPadding() As Integer
			Get
				' Office2000, Office2003 and VisualStudio2005 get 1 pixel of padding; OfficeXP and
				' any other style get 0.
				Select Case Me.Style
					Case ToolbarStyle.Office2000
						Return 1
					Case ToolbarStyle.OfficeXP
						Return 0
					Case ToolbarStyle.Office2003, ToolbarStyle.VisualStudio2005
						Return 1
					Case Else
						Return 0
				End Select
			End Get
		End Property

#End Region

#Region "DesignerHost"

		Friend ReadOnly Property DesignerHost() As System.ComponentModel.Design.IDesignerHost
			Get
				' TryCast yields Nothing when no site supplies the service, which is the normal
				' case at run time.
				Return TryCast(GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
			End Get
		End Property

#End Region

#Region "DesignModeBeginInitCalled"

		Friend Property DesignModeBeginInitCalled() As Boolean
			Get
				Return Me._designModeBeginInitCalled
			End Get

			Set(ByVal value As Boolean)
				' The flag is one-shot. Any assignment, whatever its value, sets it to True, and
				' every later assignment exits here without effect.
				If Me._designModeBeginInitCalled = True Then
					Exit Property
				End If

				Me._designModeBeginInitCalled = True

				' Everything present when design-time initialization begins is treated as coming
				' from a base form. Setting hasInheritedToolbars and the Inherited flags is what
				' makes ResetToolbars keep these toolbars.
				If Me._toolbars IsNot Nothing Then
					If Me._toolbars.Count > 0 Then
						hasInheritedToolbars = True

						For Each toolbar As UltraToolbar In Me._toolbars
							toolbar.Inherited = True

							' If toolbar was floating, we need to remove floating information
							' since it is not reset when undoing.
							If toolbar.DockedPosition = DockedPosition.Floating Then
								' Floating toolbars lose their floating dock-area information here
								' because, as noted above, undo does not reset it.
								RemoveToolbarFromDockArea(toolbar)
							End If
						Next
					End If
				End If

				If Me._tools IsNot Nothing Then
					If Me._tools.Count > 0 Then
						' Sets the flag ResetTools checks and marks every existing tool as
						' inherited.
						Me.hasInheritedTools = True

						For Each menuTool As ToolBase In Me._tools

							menuTool.Inherited = True
						Next
					End If
				End If

				If Me.optionSets IsNot Nothing Then
					If optionSets.Count > 0 Then
						' Option sets receive the same inherited treatment, recorded in
						' hasInheritedOptionSets.
						Me.hasInheritedOptionSets = True

						For Each optionSet As OptionSet In Me.optionSets

							optionSet.Inherited = True
						Next
					End If
				End If

				If Me._dockWithinContainer IsNot Nothing Then
					' Records that a dock container was already assigned when initialization
					' began.
					containerSetOnAncestorForm = True
				End If
			End Set
		End Property

#End Region

#Region "DesignerEventService"

		Friend ReadOnly Property DesignerEventService() As System.ComponentModel.Design.IDesignerEventService
			Get
				Return TryCast(GetService(GetType(System.ComponentModel.Design.IDesignerEventService)), System.ComponentModel.Design.IDesignerEventService)
			End Get
		End Property

#End Region

#Region "DrawInsertionPointAtFarEnd"

		Friend ReadOnly Property DrawInsertionPointAtFarEnd() As Boolean
			Get
				' Outside a tool drag the drag-point info may be stale, so it is consulted only
				' while a tool is being dragged.
				If IsToolBeingDragged() = False Then
					Return False
				End If

				Return Me.ToolDragPointInfo.DrawInsertionPointAtFarEnd
			End Get

		End Property

#End Region

#Region "DropdownCloseupManager"

		Friend ReadOnly Property DropdownCloseupManager() As DropdownCloseupManager
			Get
				If Me._dropdownCloseupManager Is Nothing Then
					Me._dropdownCloseupManager = New DropdownCloseupManager(Me)
				End If

				Return Me._dropdownCloseupManager
			End Get
		End Property

#End Region

#Region "EmbeddableEditorOwner"

		Friend ReadOnly Property EmbeddableEditorOwner() As EmbeddableEditorOwnerBase
			Get
				If Me.toolbarEditorOwner Is Nothing Then
					Me.toolbarEditorOwner = New EditorOwner(Me)
				End If

				Return Me.toolbarEditorOwner
			End Get
		End Property

#End Region

#Region "FloatingToolbarCaptionHeight"

		Friend ReadOnly Property FloatingToolbarCaptionHeight() As Integer

			Get
				' The text height is measured once with the sample "Wy", which has both an
				' ascender and a descender, and is then cached; any value below 1 means it has not
				' been measured. XP, 2003 and VS2005 styles add 4 pixels and the rest add 1, so a
				' 13-pixel text height gives 17 or 14.
				If Me.floatingCaptionFontTextHeight < 1 Then
					Dim stringSize As Size = Me.MeasureString(Nothing, Me.FloatingCaptionFont, "Wy")

					Me.floatingCaptionFontTextHeight = stringSize.Height
				End If

				Dim height As Integer = Me.floatingCaptionFontTextHeight

				If Me.IsXpOr2003OrVS2005Style Then
					height = height + 4
				Else
					height = height + 1
				End If

				Return height
			End Get
		End Property

#End Region

#Region "FloatingToolbarCloseButtonBitmap"

		Friend ReadOnly Property FloatingToolbarCloseButtonBitmap() As System.Drawing.Image
			Get
				' Shares the CloseWindow cache entry with CloseWindowBitmap, so both return the
				' same image.
				Return GetCachedBitmap(CachedBitmapIndex.CloseWindow)
			End Get
		End Property

#End Region

#Region "FloatingToolbarFadeTimer"

		Friend ReadOnly Property FloatingToolbarFadeTimer() As System.Windows.Forms.Timer
			Get
				' The timer is created disabled with its Tick handler attached once. The interval
				' is refreshed on every read from floatingToolbarFadeDelay and clamped to at least
				' 250 ms: a delay of 100 gives 250, and a delay of 400 gives 400.
				If Me._floatingToolbarFadeTimer Is Nothing Then
					Me._floatingToolbarFadeTimer = Infragistics.Win.Utilities.CreateTimer()
					AddHandler Me._floatingToolbarFadeTimer.Tick, AddressOf Me.OnFloatingToolbarFadeTimer
					Me._floatingToolbarFadeTimer.Enabled = False
				End If

				Me._floatingToolbarFadeTimer.Interval = Math.Max(250, Me.floatingToolbarFadeDelay)

				Return Me._floatingToolbarFadeTimer
			End Get
		End Property

#End Region

#Region "FloatingWindowBeingDragged"

		Friend ReadOnly Property FloatingWindowBeingDragged() As FloatingToolbarWindowBase
			Get
				Return Me._floatingWindowBeingDragged
			End Get
		End Property

#End Region

#Region "FloatingWindows"

		Friend ReadOnly Property FloatingWindows() As ArrayList
			Get
				If Me._floatingWindows Is Nothing Then
					' The capacity of 10 is only an initial size; the list grows as needed.
					Me._floatingWindows = New ArrayList(10)
				End If
				Return Me._floatingWindows
			End Get
		End Property

#End Region

#Region "FontEditor"

		Friend ReadOnly Property FontEditor() As FontNameEditor
			Get
				If Me._fontEditor Is Nothing Then
					Me._fontEditor = New FontNameEditor
					Me.HookEditorEvents(Me._fontEditor)
					' ShowFontNamesInFont is copied only when the editor is created, so this
					' getter does not carry later changes of the manager's value into the editor.
					Me._fontEditor.ShowFontNamesInFont = Me.ShowFontNamesInFont
				End If
				Return Me._fontEditor
			End Get
		End Property

#End Region

#Region "FormMainMenu"

		Friend ReadOnly Property FormMainMenu() As System.Windows.Forms.MainMenu
			Get
				Try
					Dim menu As System.Windows.Forms.MainMenu = Nothing

					Dim comp As IComponent
					' Returns the first MainMenu among the container's components. Any exception,
					' including a Nothing container, is swallowed and yields Nothing.
					For Each comp In MyBase.Container.Components
						menu = TryCast(comp, System.Windows.Forms.MainMenu)
						If menu IsNot Nothing Then
							Return menu
						End If
					Next
				Catch ' Ignore the exception.
					Return Nothing
				End Try

				Return Nothing
			End Get
		End Property

#End Region

#Region "FormToolbarControls"

		Friend ReadOnly Property FormToolbarControls() As System.Windows.Forms.ToolBar()
			Get
				Try
					Dim form As Form = Me.FindForm()

					If form Is Nothing Then
						Return Nothing
					End If

					Dim toolbars As New ArrayList(5)
					' Walks the form's controls through GetToolbarControls. Nothing, not an empty
					' array, is returned when no form exists, none are found, or an error occurs.
					Me.GetToolbarControls(toolbars, form.Controls)

					If toolbars.Count > 0 Then
						Return TryCast(toolbars.ToArray(GetType(System.Windows.Forms.ToolBar)), System.Windows.Forms.ToolBar())
					End If
				Catch ' Ignore the exception.
					Return Nothing
				End Try

				Return Nothing
			End Get
		End Property

#End Region

#Region "HideNonRecentlyUsedItems"

		Friend Property HideNonRecentlyUsedItems() As Boolean
			Get
				' Do not hide non-recently used items when customizing or when all the
				' toolbar menus with the popups are supposed to be shown in full.
				'
				If Me.AlwaysShowFullMenus OrElse Me.Customizing Then
					Return False
				End If

				' The stored value applies only while neither override above is active; the setter
				' still records it, so it takes effect again once customizing ends.
				Return Me._hideNonRecentlyUsedItems
			End Get
			Set(ByVal Value As Boolean)
				Me._hideNonRecentlyUsedItems = Value
			End Set
		End Property

#End Region

#Region "HideToolbarsResolved"

		Friend ReadOnly Property HideToolbarsResolved() As Boolean
			Get
				' At design time the HideToolbars setting is honoured. At run time that setting is
				' not used here: toolbars hide only when this manager's own form is the dock
				' container, is an MDI child with a parent manager, and is merged.
				If Me.DesignMode Then
					Return Me.HideToolbars
				Else
					Dim form As Form = Me.FindForm()

					If Not form Is Nothing AndAlso form Is Me.DockWithinContainer Then
						If Not form.MdiParent Is Nothing AndAlso Not Me.MdiParentManager Is Nothing AndAlso Me.IsMdiMerged Then
							Return True
						Else
							Return False
						End If
					Else
						Return False
					End If
				End If
			End Get
		End Property

#End Region

#Region "ImmediateToolTipDisplayMode"

		Friend Property ImmediateToolTipDisplayMode() As Boolean
			Get
				Return Me._immediateToolTipDisplayMode
			End Get
			Set(ByVal Value As Boolean)
				' Setting it to false simply starts a timer, which resets the mode
				' once the timer has elapsed.
				'
				If Not Value Then
					Me.ToolTipDisplayModeDelayTimer.Interval = 10
					Me.ToolTipDisplayModeDelayTimer.Enabled = True
				Else
					' Turning the mode on takes effect at once and redisplays the active tool's
					' tooltip so it shows without the usual delay.
					Me._immediateToolTipDisplayMode = Value

					If Not Me.ActiveTool Is Nothing Then
						Me.ActiveTool.DisplayToolTip()
					End If
				End If
			End Set
		End Property

#End Region

#Region "InnerDockedControlsBounds"

		''' <summary>
		''' Gets the rectange in client co-ordinates that represents the bounds of the area within which the docked controls are located on the container control to which the Manager is docked to.
		''' </summary>
		''' <remarks>
		''' <para class="body">This in some case will be the same as the DockWithinContainer control's DisplayRectangle, except the when the DockWithinContainer has other controls other than the toolbar docking area control that need to docked against the parent form's client area.</para>
		''' </remarks>
		Friend ReadOnly Property InnerDockedControlsBounds() As Rectangle
			Get
				Dim dwContainer As Control = Me.DockWithinContainer
				Dim dwClientRect As Rectangle
				' -1 marks an edge not yet constrained by any docked control.
				Dim m As Integer = -1
				Dim dockedTop As Integer = m
				Dim dockedBottom As Integer = m
				Dim dockedLeft As Integer = m
				Dim dockedRight As Integer = m

				If dwContainer Is Nothing Then Return Rectangle.Empty

				dwClientRect = dwContainer.DisplayRectangle

				' Adjust the client area to account for visible, docked controls
				For Each ctrl As Control In dwContainer.Controls
					If ctrl.Visible Then
						Select Case ctrl.Dock
							Case DockStyle.Left
								' Left-docked controls push the inner left edge to their largest
								' Right, and right-docked ones pull the right edge to their
								' smallest Left. Despite the names, dockedBottom collects the
								' largest Bottom of top-docked controls, which is the inner area's
								' top edge, and dockedTop collects the smallest Top of
								' bottom-docked controls, which is the inner area's bottom. Fill,
								' None and hidden controls are ignored.
								If dockedLeft = -1 OrElse ctrl.Right > dockedLeft Then
									dockedLeft = ctrl.Right
								End If
							Case DockStyle.Right
								If dockedRight = -1 OrElse ctrl.Left < dockedRight Then
									dockedRight = ctrl.Left
								End If
							Case DockStyle.Top
								If dockedBottom = -1 OrElse ctrl.Bottom > dockedBottom Then
									dockedBottom = ctrl.Bottom
								End If
							Case DockStyle.Bottom
								If dockedTop = -1 OrElse ctrl.Top < dockedTop Then
									dockedTop = ctrl.Top
								End If

						End Select
					End If
				Next

				' Apply any existing docked child controls to the client area

				If dockedLeft = -1 Then
					' An edge with no docked control falls back to the matching edge of the
					' container's DisplayRectangle.
					dockedLeft = dwClientRect.Left
				End If

				If dockedRight = -1 Then
					dockedRight = dwClientRect.Right
				End If

				If dockedBottom = -1 Then
					dockedBottom = dwClientRect.Top
				End If

				If dockedTop = -1 Then
					dockedTop = dwClientRect.Bottom
				End If

				' The arguments are left, top, right, bottom. For a 0,0,400,300 display area with
				' a top control ending at 24 and a left control ending at 30, the result is
				' FromLTRB(30, 24, 400, 300).
				Dim dockedBounds As Rectangle = Rectangle.FromLTRB(dockedLeft, dockedBottom, dockedRight, dockedTop)

				Return dockedBounds
			End Get
		End Property

#End Region

#Region "Initialized"

		Friend ReadOnly Property Initialized() As Boolean
			Get
				' This is simply the negation of _initializing, so Initialized and Initializing
				' are always opposite.
				Return Not Me._initializing
			End Get
		End Property

#End Region

#Region "Initializing"

		Friend ReadOnly Property Initializing() As Boolean
			Get
				Return Me._initializing
			End Get
		End Property

#End Region

#Region "IsCustomizerToolbarManager"

		Friend Property IsCustomizerToolbarManager() As Boolean
			Get
				Return Me._isCustomizerToolbarManager
			End Get
			Set(ByVal Value As Boolean)
				Me._isCustomizerToolbarManager = Value
			End Set
		End Property

#End Region

#Region "IsInEditMode"

		Friend ReadOnly Property IsInEditMode() As Boolean
			Get
				' Short-circuiting avoids touching Editor when there is no active tool, or
				' IsInEditMode when the tool has no editor.
				Return Me.ActiveTool IsNot Nothing AndAlso Me.ActiveTool.Editor IsNot Nothing AndAlso Me.ActiveTool.Editor.IsInEditMode
			End Get
		End Property

#End Region

#Region "IsInherited"

		Friend ReadOnly Property IsInherited() As Boolean
			Get
				' Without a designer inheritance service, as at run time, the answer is False.
				Dim inheritanceService As System.ComponentModel.Design.IInheritanceService = TryCast(GetService(GetType(System.ComponentModel.Design.IInheritanceService)), System.ComponentModel.Design.IInheritanceService)

				If inheritanceService IsNot Nothing Then
					Dim inheritanceAttr As InheritanceAttribute = inheritanceService.GetInheritanceAttribute(Me)

					' InheritanceAttribute equality compares the inheritance level, so only the
					' Inherited level counts; InheritedReadOnly or NotInherited give False.
					If inheritanceAttr IsNot Nothing AndAlso inheritanceAttr.Equals(InheritanceAttribute.Inherited) Then
						Return True
					End If
				End If

				Return False
			End Get
		End Property

#End Region

#Region "IsMdiMerged"

		Friend ReadOnly Property IsMdiMerged() As Boolean
			Get
				' A child manager with a parent is merged when both managers have equal
				' MdiMergeable values; otherwise this manager acts as the parent and is compared
				' with its active child's manager, giving False when there is none.
				If Me._mdiParentManager IsNot Nothing Then
					Return Me._mdiParentManager.MdiMergeable = Me._mdiMergeable
				End If

				Return Me.m_activeMdiChildManager IsNot Nothing AndAlso Me.m_activeMdiChildManager.MdiMergeable = Me._mdiMergeable
			End Get
		End Property

#End Region

#Region "IsMergingMdiChild"

		Friend ReadOnly Property IsMergingMdiChild() As Boolean
			Get
				Return Me._isMergingMdiChild
			End Get
		End Property

#End Region

#Region "IsTabbedMdi"

		Friend ReadOnly Property IsTabbedMdi() As Boolean
			Get
				' A child manager defers to its parent's answer. Otherwise its own form must be an
				' MDI container with an enabled tabbed MDI manager.
				If Me._mdiParentManager IsNot Nothing Then
					Return Me._mdiParentManager.IsTabbedMdi
				End If

				Dim form As Form = Me.FindForm()

				If form Is Nothing OrElse Not form.IsMdiContainer Then
					Return False
				End If

				Dim tabbedMdiManager As Infragistics.Win.UltraWinTabs.ITabbedMdiManager = Infragistics.Win.UltraWinTabs.MdiParentManager.GetTabbedMdiManager(form)

				Return tabbedMdiManager IsNot Nothing AndAlso tabbedMdiManager.Enabled
			End Get
		End Property

#End Region

#Region "IsXpOr2003OrVS2005Style"

		Friend ReadOnly Property IsXpOr2003OrVS2005Style() As Boolean
			Get
				' Groups the three styles that share the larger caption spacing and other XP-era
				' drawing rules; Office2000 is the main style it excludes.
				Return Me.Style = ToolbarStyle.OfficeXP OrElse Me.Style = ToolbarStyle.Office2003 OrElse Me.Style = ToolbarStyle.VisualStudio2005
			End Get
		End Property

#End Region

#Region "LeftButtonDownOnMenuItem"

		Friend Property LeftButtonDownOnMenuItem() As Boolean
			Get
				Return Me._leftButtonDownOnMenuItem
			End Get
			Set(ByVal Value As Boolean)
				Me._leftButtonDownOnMenuItem = Value
			End Set
		End Property

#End Region

#Region "Loading"

		Friend ReadOnly Property Loading() As Boolean
			Get
				Return Me._loading
			End Get
		End Property

#End Region

#Region "MainMenuBar"

		Friend ReadOnly Property MainMenuBar() As UltraToolbar
			Get
				' Returns the first toolbar flagged IsMainMenuBar. Reading Toolbars creates an
				' empty collection if none exists, and Nothing is returned when no toolbar
				' matches.
				For Each toolbar As UltraToolbar In Me.Toolbars
					If toolbar.IsMainMenuBar Then
						Return toolbar
					End If
				Next

				Return Nothing
			End Get
		End Property

#End Region

#Region "MaximizeWindowBitmap"

		Friend ReadOnly Property MaximizeWindowBitmap() As System.Drawing.Image
			Get
				Return Me.GetCachedBitmap(CachedBitmapIndex.MaximizeWindow)
			End Get
		End Property

#End Region

#Region "MenuAnimationEnabled"

		Friend Property MenuAnimationEnabled() As Boolean
			Get
				Return Me._menuAnimationEnabled
			End Get
			Set(ByVal Value As Boolean)
				Me._menuAnimationEnabled = Value
			End Set
		End Property

#End Region

#Region "MenuExpandButton2003"

		Friend ReadOnly Property MenuExpandButton2003() As System.Drawing.Image
			Get
				If Me._menuExpandButton2003 Is Nothing Then
					' The button image is drawn once and cached in _menuExpandButton2003. The
					' gradient path is an ellipse wider than the diagonal so the gradient covers
					' the corners. For a 13 by 13 button the diagonal is about 18.38, Fix gives
					' 18, plus 2 gives 20, and Inflate by (20 - 13) \ 2 = 3 per side yields a 19
					' by 19 ellipse around the square.
					Dim bmp As New Bitmap(Me.Metrics.MenuExpandButton2003Size.Width, Me.Metrics.MenuExpandButton2003Size.Height)
					Dim g As Graphics = Graphics.FromImage(bmp)
					Dim rect As New Rectangle(New Point(0, 0), Me.Metrics.MenuExpandButton2003Size)

					Dim diagonal As Double = Math.Sqrt(CDbl(rect.Width) * CDbl(rect.Width) + CDbl(rect.Height) * CDbl(rect.Height))
					Dim ellipseSize As Integer = CInt(Fix(diagonal)) + 2

					Dim ellipseRect As Rectangle = rect
					ellipseRect.Inflate((ellipseSize - rect.Width) \ 2, (ellipseSize - rect.Height) \ 2)

					Dim path As New GraphicsPath()
					path.AddEllipse(ellipseRect)

					Dim brush As New PathGradientBrush(path)
					brush.CenterColor = MSColors.MenuExpandButtonGradientLight
					brush.SurroundColors = New Color() {MSColors.MenuExpandButtonGradientDark}

					Dim center As New Point(rect.Left + rect.Width \ 2, rect.Top + rect.Height \ 2)
					' Moves the gradient centre up and left by a quarter of the size, so the light
					' colour sits in the upper-left area: for 13 by 13 the centre (6,6) becomes
					' (3,3).
					center.Offset(-(rect.Width \ 2 \ 2), -(rect.Height \ 2 \ 2))
					brush.CenterPoint = center

					' Anti-aliasing is enabled only for the round fill and restored before the
					' chevrons, which are therefore drawn without it.
					Dim oldSmoothingMode As SmoothingMode = g.SmoothingMode
					g.SmoothingMode = SmoothingMode.AntiAlias
					g.FillEllipse(brush, rect)
					g.SmoothingMode = oldSmoothingMode

					brush.Dispose()

					' Draws two downward chevrons from a fixed origin of (6,5), whatever the
					' Metrics size. Each chevron runs from the start point down to (+2,+2) and
					' back up to (+4,0), and is drawn twice one pixel apart to make it two pixels
					' thick; the second chevron begins 4 pixels lower.
					Dim start As New Point(6, 5)

					For i As Integer = 0 To 1
						Dim p1 As Point = start
						Dim p2 As Point = start
						p2.Offset(2, 2)
						Dim p3 As Point = start
						p3.Offset(4, 0)

						g.DrawLine(Pens.Black, p1, p2)
						g.DrawLine(Pens.Black, p2, p3)

						p1.Offset(0, 1)
						p2.Offset(0, 1)
						p3.Offset(0, 1)

						g.DrawLine(Pens.Black, p1, p2)
						g.DrawLine(Pens.Black, p2, p3)

						start.Offset(0, 4)
					Next

					g.Dispose()

					Me._menuExpandButton2003 = bmp
				End If

				Return Me._menuExpandButton2003
			End Get
		End Property

#End Region

#Region "MenuFont"

		Friend ReadOnly Property MenuFont() As Font
			Get
				If Me._menuFont Is Nothing Then
					' The system menu font is captured at first access and then kept in _menuFont.
					Me._menuFont = SystemInformation.MenuFont
				End If

				Return Me._menuFont
			End Get
		End Property

#End Region

#Region "Metrics"

		Friend ReadOnly Property Metrics() As PopupMenuMetrics
			Get
				If Me._metrics Is Nothing Then
					' Created once per manager with a back reference to it and then reused.
					Me._metrics = New PopupMenuMetrics(Me)
				End If

				Return Me._metrics
			End Get
		End Property

#End Region

#Region "MinimizeWindowBitmap"

		Friend ReadOnly Property MinimizeWindowBitmap() As System.Drawing.Image
			Get
				Return Me.GetCachedBitmap(CachedBitmapIndex.MinimizeWindow)
			End Get
		End Property

#End Region

#Region "NoneLiteral"

		Friend Shared ReadOnly Property NoneLiteral() As String
			Get
				Dim noneText As String = SR.GetString("NoneLiteral")

				' Falls back to the literal "(none)" when the resource string is missing or empty.
				If noneText IsNot Nothing AndAlso noneText.Length > 0 Then
					Return noneText
				End If

				Return "(none)"
			End Get
		End Property

#End Region

#Region "NewMdiChildInitializing"

		Friend ReadOnly Property NewMdiChildInitializing() As UltraToolbarsManager
			Get
				Return Me._newMdiChildInitializing
			End Get
		End Property

#End Region

#Region "PopupControls"

		Friend ReadOnly Property PopupControls() As ArrayList
			Get
				If Me._popupControls Is Nothing Then
					' The list starts empty with capacity 5 and is used as the popup stack read by
					' CurrentPopupControl.
					Me._popupControls = New ArrayList(5)
				End If

				Return Me._popupControls
			End Get
		End Property

#End Region

#Region "PopupManager"

		Friend ReadOnly Property PopupManager() As PopupManager
			Get
				' A merged MDI child shares its parent manager's popup manager, so it creates its
				' own only when it is not merged.
				If Me.MdiParentManager IsNot Nothing AndAlso Me.IsMdiMerged Then
					Return Me.MdiParentManager.PopupManager
				End If

				If Me._popupManager Is Nothing Then
					Me._popupManager = New PopupManager(Me)
				End If

				Return Me._popupManager
			End Get
		End Property

#End Region

#Region "ProcessingSysCommand"

		Friend Property ProcessingSysCommand() As Boolean
			Get
				Return Me._processingSysCommand
			End Get
			Set(ByVal Value As Boolean)
				Me._processingSysCommand = Value
			End Set
		End Property

#End Region

#Region "QuickCustomizeToolTipText"

		Friend ReadOnly Property QuickCustomizeToolTipText() As String
			Get
				' Only Office2000 has its own tooltip text; every other style uses the XP text.
				If Me.Style = ToolbarStyle.Office2000 Then
					Return SR.GetString("QuickCustomizeToolTip2000")
				End If

				Return SR.GetString("QuickCustomizeToolTipXP")
			End Get
		End Property

#End Region

#Region "RestoreWindowBitmap"

		Friend ReadOnly Property RestoreWindowBitmap() As System.Drawing.Image
			Get
				Return Me.GetCachedBitmap(CachedBitmapIndex.RestoreWindow)
			End Get
		End Property

#End Region

#Region "RightAlignedMenusResolved"

		Friend ReadOnly Property RightAlignedMenusResolved() As Boolean
			Get
				' An explicit True or False wins; any other DefaultableBoolean value, such as
				' Default, defers to the system's right-aligned-menus setting.
				Select Case Me.rightAlignedMenus
					Case DefaultableBoolean.True
						Return True
					Case DefaultableBoolean.False
						Return False
				End Select

				Return SystemInformation.RightAlignedMenus
			End Get
		End Property

#End Region

#End Region

	End Class

End Namespace
