' Implements the event plumbing of a toolbars manager component: a process-wide mouse hook event,
' the component's state fields, and the path that routes toolbar events to user handlers and to
' the tools they concern. FireEvent is the single entry point. It pulls the tool out of the event
' arguments and drops events for tools that should not raise them. It forwards events owned by the
' active MDI child's manager to that manager, and guards against re-entry through the event
' manager before calling the matching protected On method. Each On method rejects a null argument,
' invokes the handler stored in the component's Events list under a private key, and for several
' events then lets the tool react. A designer transaction hook re-attaches orphaned dock areas
' after an undo or redo commits.
#Region "Imports"

Imports System.Data
Imports System.Diagnostics
Imports System.Drawing
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization

Imports System.Drawing.Design
Imports System.Collections.Generic
Imports System.Text

Imports Infragistics.Shared
Imports Infragistics.Shared.Serialization
Imports Infragistics.Win.UltraWinToolbars.Design

Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinToolbars

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

	#Region "UltraToolbarsManager Code"

	<System.ComponentModel.DefaultEvent("ToolClick")> _
	<ToolboxBitmapAttribute(GetType(UltraToolbarsManager))> _
	<System.ComponentModel.DefaultProperty("DockWithinContainer")> _
	<System.ComponentModel.Designer(GetType(Infragistics.Win.UltraWinToolbars.Design.UltraToolbarsManagerDesigner))> _
	<System.ComponentModel.PropertyTabAttribute(GetType(Infragistics.Win.UltraWinToolbars.Design.SelectedObjectPropertyTab), PropertyTabScope.Component)> _
	<System.ComponentModel.ToolboxItemFilter("System.Windows.Forms", System.ComponentModel.ToolboxItemFilterType.Allow)> _
	<System.ComponentModel.ProvidePropertyAttribute("ContextMenuUltra", GetType(System.ComponentModel.Component))> _
	Partial Public Class UltraToolbarsManager
		Inherits Infragistics.Win.UltraComponentControlManagerBase
		Implements ISupportInitialize, IToolsCollectionOwner, IExtenderProvider, IMessageFilter, IImageListProvider, IPopupItemProvider, IUltraLicensedComponent

#Region "PreFilterMessage and MouseHook"

#Region "MouseHook"

		''' <summary>
		''' Shared event, so every manager instance in the process adds to the same delegate chain
		''' and shares one hook; installing and removing the hook is tied to subscribing and
		''' unsubscribing rather than to any instance's lifetime.
		''' </summary>
		Friend Shared Shadows Custom Event MouseHook As MouseHookEventHandler
			AddHandler(ByVal value As MouseHookEventHandler)
				' Locks on the DropDownManager type object, so adding and removing is serialized
				' with any other code that locks on that same type.
				SyncLock GetType(DropDownManager)
                    ' The first subscriber becomes the chain directly; later subscribers are
                    ' appended with Delegate.Combine, so subscribing the same handler twice means
                    ' it runs twice per hook callback.
                    If mouseHookDelegate Is Nothing Then
                        mouseHookDelegate = value
                    Else
                        mouseHookDelegate = DirectCast([Delegate].Combine(mouseHookDelegate, value), MouseHookEventHandler)
                    End If

                    ' The hook manager is created lazily on the first subscription and kept
                    ' afterwards; removing handlers never clears it, so later subscriptions reuse
                    ' the same instance.
                    If hookManager Is Nothing Then
                        hookManager = New MouseHookManager
                    End If

                    ' SetHook runs on every subscription, not only the first, so the hook manager
                    ' is relied on to cope with being asked to hook when it may already be hooked.
                    hookManager.SetHook()
                End SyncLock
			End AddHandler

			RemoveHandler(ByVal value As MouseHookEventHandler)
				' Same lock object as AddHandler, so a removal cannot interleave with an add that
				' is deciding whether to create or set the hook.
				SyncLock GetType(DropDownManager)
                    If mouseHookDelegate IsNot Nothing Then
                        ' Delegate.Remove returns Nothing once the last handler is taken out,
                        ' which is what lets the next check release the hook.
                        mouseHookDelegate = DirectCast([Delegate].Remove(mouseHookDelegate, value), MouseHookEventHandler)
                    End If

                    ' The hook is released only when no subscribers remain; removing one of two
                    ' handlers leaves the hook installed for the other.
                    If mouseHookDelegate Is Nothing AndAlso hookManager IsNot Nothing Then
                        hookManager.ReleaseHook()
                    End If
                End SyncLock
			End RemoveHandler

			RaiseEvent(ByVal sender As Object, ByVal e As MouseHookEventArgs)
				' Raising takes no lock and simply invokes whatever chain is current; with no
				' subscribers nothing happens.
				If mouseHookDelegate IsNot Nothing Then
					mouseHookDelegate.Invoke(sender, e)
				End If
			End RaiseEvent
		End Event

		''' <summary>
		''' Combined chain of all MouseHook subscribers across every manager instance; Nothing means
		''' no subscribers and, after a removal, a released hook.
		''' </summary>
		Private Shared mouseHookDelegate As UltraToolbarsManager.MouseHookEventHandler
		''' <summary>
		''' Single shared hook manager created on first subscription and never discarded.
		''' </summary>
		Private Shared hookManager As UltraToolbarsManager.MouseHookManager

#End Region ' MouseHook

#End Region ' PreFilterMessage and MouseHook

#Region "Member Variables"

        ''' <summary>
        ''' Friend alias for the DoubleBuffer control style, so other code in the assembly can refer
        ''' to it through this class.
        ''' </summary>
        Friend Const DoubleBufferControlStyle As System.Windows.Forms.ControlStyles = System.Windows.Forms.ControlStyles.DoubleBuffer
        Friend Const DesignerFlagInPlaceDesigner As Integer = 1

        ' Scoping the FormWindowState protects us against Microsoft doing something unexpected
        ' to the form's WindowState property in some future version.
        Private cachedFormWindowState As System.Windows.Forms.FormWindowState
        Private cachedMdiChildWindowState As System.Windows.Forms.FormWindowState

		Private cachedParentMenu As IntPtr
        Friend Shared FloatingCaptionFont As Font
		Private floatingCaptionFontTextHeight As Integer
		Private license As UltraLicense
        Private fDirtyChildElements As Boolean
        ''' <summary>
        ''' VB array bounds are inclusive, so New Image(42) allocates 43 slots, indexes 0 through
        ''' 42.
        ''' </summary>
        Private cachedBitmaps As Image() = New Image(42) {}
        ''' <summary>
        ''' Same 43-slot size as cachedBitmaps, so a bitmap and its stream can share an index.
        ''' </summary>
        Private cachedBitmapStreams As Stream() = New Stream(42) {}
        Private _contextMenuUltras As Hashtable
        Private contextMenuShiftF10KeyPending As Boolean
        Private _initializing As Boolean

        Private hookedIntoComponentChangeService As Boolean

        Private _showQuickCustomizeButton As Boolean
        Private _showShortcutsInToolTips As Boolean
        Private _showToolTips As Boolean
        Private _useLargeImagesOnMenu As Boolean
        Private _useLargeImagesOnToolbar As Boolean
        Private _customizing As Boolean
        Private showingFloatingWindows As Boolean
        Private _hideNonRecentlyUsedItems As Boolean
        Private _allowToolbarCaptureRelease As Boolean
        Private _alwaysShowFullMenus As Boolean
        Private _immediateToolTipDisplayMode As Boolean
        Private messageFilterActive As Boolean
        Private altKeyPending As Boolean
        Private _menuAnimationEnabled As Boolean
        Private editorWantedLastKeyDown As Boolean
        Private inOnActivationChanged As Boolean
        Private _processingSysCommand As Boolean
        Private lastHideToolbarsSetting As Boolean
        Private hasBeenMergedAtLeastOnce As Boolean
        Private formEventsAlreadyHooked As Boolean
        Private _loading As Boolean
        Private dockAreaToolbarsInitialized As Boolean
        Private _leftButtonDownOnMenuItem As Boolean
        Private _floatingToolbarFadeTimer As System.Windows.Forms.Timer
        Private _settingsSequence As Integer
        Private ownerContainer As System.ComponentModel.IContainer
        Private appearanceHolder As AppearanceHolder
        Private dockAreaAppearanceHolder As AppearanceHolder
        Private dockAreaVerticalAppearanceHolder As AppearanceHolder
        Private toolbarEditorOwner As UltraToolbarsManager.EditorOwner
        Private toolbarsEventManager As ToolbarsEventManager
        Private _tools As RootToolsCollection
        Private _toolbars As ToolbarsCollection
        Private _toolBeingEdited As ToolBase
        Private _toolbarBeingDragged As UltraToolbar
        Private capturedToolbar As UltraToolbar
        Private toolbarCapturePoint As System.Drawing.Point
        Private originalCapturePoint As System.Drawing.Point
        Private toolbarDragOffset As System.Drawing.Point
        Private toolbarLastDragPoint As System.Drawing.Point
        Private toolbarDragTypeFourWay As Boolean
        Private toolbarDragTypePending As Boolean
        Private toolbarDragStartDragEventFired As Boolean
        Private _floatingWindowBeingDragged As FloatingToolbarWindowBase
        Private dockWithinContainerControl As System.Windows.Forms.Control
        Private _floatingWindows As ArrayList
        Private _popupControls As ArrayList
        ''' <summary>
        ''' Upper bound 3 gives four slots, indexes 0 through 3.
        ''' </summary>
        Private dockAreas As UltraToolbarsDockArea() = New UltraToolbarsDockArea(3) {}
        Private cachedDockAreas As ArrayList
        Private _toolbarSettings As ToolbarSettings
        Private _style As ToolbarStyle
        Private _activeTool As ToolBase
        Private _toolBeingCustomized As ToolBase
        Private menuItemBeingCustomized As MenuItemBase
        Private _toolbarListMenuAgent As ToolbarListMenuAgent
        Private _textEditor As EditorWithText
        Private editorWithCombo As EditorWithCombo
        Private _fontEditor As FontNameEditor
        Private _popupManager As PopupManager
        Private _metrics As PopupMenuMetrics
        Private activeMdiChildToolbarsManager As UltraToolbarsManager
        Private _newMdiChildInitializing As UltraToolbarsManager
        Private _mdiClientSubClasser As Object
        Private _mdiParentSubClasser As Object
        Private setRedrawPending As Boolean
        Private _toolTip As ToolTip
        Private _toolTipDisplayModeDelayTimer As System.Windows.Forms.Timer
        Private nonManagedActiveMdiChildForm As System.Windows.Forms.Form
        Private randomNumber As System.Random
        Private tearawayBeingDragged As TearawayToolBase
        Private _systemMenu As SystemMenuTool
        Private systemMenuImage As System.Drawing.Image
        Private systemMenuImageStream As System.IO.Stream
        Private tearawayCapturePoint As System.Drawing.Point
        Private tearawayDragOffset As System.Drawing.Point
        Private tearawayDragThreshholdRect As System.Drawing.Rectangle
        Private tearawayDragIsPending As Boolean
        Private holdToolbarWithCapture As UltraToolbar
        Private _dropdownCloseupManager As DropdownCloseupManager
        Private _customizeDialog As Infragistics.Win.UltraWinToolbars.Design.IToolbarCustomizer
        Private _customizeToolCopyCursor As System.Windows.Forms.Cursor
        Private _customizeToolMoveCursor As System.Windows.Forms.Cursor
        Private _customizeToolNoDropCursor As System.Windows.Forms.Cursor
        Private _customizeToolResizeCursorEW As System.Windows.Forms.Cursor
        Private _customizeToolResizeCursorNS As System.Windows.Forms.Cursor
        Private _toolBeingDragged As ToolBase
        Private toolCapturePoint As System.Drawing.Point
        Private toolDragIsPending As Boolean
        Private _toolDragPointInfo As ToolDragPointInfo
        Private _toolBeingResized As ToolBase
        Private toolResizeLastRect As System.Drawing.Rectangle
        Private toolResizeInitialRect As System.Drawing.Rectangle
        Private toolResizeInitialEdge As ToolResizeEdges
        Private _customizeDialogHasCapture As Boolean
        Private cachedTools As ArrayList
        Private cachedToolsVersion As Integer
        Private designerHostTransactionCloseHooked As Boolean
        Private _menuFont As System.Drawing.Font
        Private userPreferenceChangedHandler As Microsoft.Win32.UserPreferenceChangedEventHandler
        Private onParentChangedForm As System.Windows.Forms.Form
        Private holdToolbarTargetPositionInDockRow As Integer
        Private containerSetOnAncestorForm As Boolean
        Private _designModeBeginInitCalled As Boolean
        Private hasInheritedToolbars As Boolean
        Private hasInheritedTools As Boolean
        Private hasInheritedOptionSets As Boolean
        Private formLoadProcessingDone As Boolean
        Private _menuExpandButton2003 As System.Drawing.Image
        Private Shared _toolTypes As Hashtable
        Private Shared sharedToolProvider As UltraToolbarsManager.ToolProvider
        Private isUnhidingTearawayDropdown As Boolean
        Private hookedActiveMdiChild As System.Windows.Forms.Form
        Private activeOwnedForm As System.Windows.Forms.Form
        Private isInMdiChildActivate As Boolean
        Private _isCustomizerToolbarManager As Boolean
        Private _quickToolCustomizer As Infragistics.Win.UltraWinToolbars.Design.QuickToolCustomizer
        Private inOnDragToolBegin As Boolean
        Private _gradientBlend As System.Drawing.Drawing2D.Blend
        Private _checkColumnGradientBlend As System.Drawing.Drawing2D.Blend
        Private waitingToSendToolbarDragStart As Boolean
        Private toolbarPagerControlsList As Hashtable
        Private isInOnDragToolbarMove As Boolean
        Private _lastActiveTaskPane As UltraTaskPaneToolbar
        Private isInDirtyChildElements As Boolean
        Private _isMergingMdiChild As Boolean
        Private hookedContainerControl As System.Windows.Forms.ContainerControl
        Private hookedMdiParent As System.Windows.Forms.Form
        Private hookedUserControl As System.Windows.Forms.UserControl
        Private hookedEndInitForm As System.Windows.Forms.Form

        Friend Shared ReadOnly DOCK_AREA_NAME_SUFFIX As String
        Friend Shared ReadOnly REG_KEY As String
        Friend Shared ReadOnly BUTTON_TOOLID As Guid
        Friend Shared ReadOnly COMBOBOX_TOOLID As Guid
        Friend Shared ReadOnly CONTROLCONTAINER_TOOLID As Guid
        Friend Shared ReadOnly FONTLIST_TOOLID As Guid
        Friend Shared ReadOnly LABEL_TOOLID As Guid
        Friend Shared ReadOnly LIST_TOOLID As Guid
        Friend Shared ReadOnly MDIWINDOWLIST_TOOLID As Guid
        Friend Shared ReadOnly POPUPCOLORLIST_TOOLID As Guid
        Friend Shared ReadOnly POPUPCONTROLCONTAINER_TOOLID As Guid
        Friend Shared ReadOnly POPUPMENU_TOOLID As Guid
        Friend Shared ReadOnly STATEBUTTON_TOOLID As Guid
        Friend Shared ReadOnly TEXTBOX_TOOLID As Guid
        Friend Shared ReadOnly TASKPANE_TOOLID As Guid

        Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler
        Private _childToolbarPropChangeHandler As SubObjectPropChangeEventHandler

#End Region ' Member Variables

#Region "Events"

#Region "Private Constants"

        ''' <summary>
        ''' Each key is a distinct new Object, used only for its identity to store and look up
        ''' handlers in the component's Events list; the On methods below cast the stored delegate
        ''' to the event's handler type.
        ''' </summary>
        Private Shared ReadOnly EVENT_AFTERCOMPONENTRESET As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERCUSTOMIZEDIALOGCLOSED As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTOOLACTIVATE As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTOOLCLOSEUP As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTOOLDROPDOWN As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTOOLDEACTIVATE As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTOOLBARRESET As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORECOMPONENTRESET As Object = New Object()
        Private Shared ReadOnly EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG As Object = New Object()
        Private Shared ReadOnly EVENT_BEFOREDISPLAYMOREITEMSDIALOG As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORETOOLACTIVATE As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORETOOLBARLISTDROPDOWN As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORETOOLBARRESET As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORETOOLDROPDOWN As Object = New Object()
        Private Shared ReadOnly EVENT_TEARAWAYTOOLBARCREATED As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLBARMODIFIED As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLCLICK As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLDOUBLECLICK As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLKEYDOWN As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLKEYPRESS As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLKEYUP As Object = New Object()
        Private Shared ReadOnly EVENT_TOOLVALUECHANGED As Object = New Object()
        Private Shared ReadOnly EDITOR_EVENT_KEYDOWN As Object = New Object()
        Private Shared ReadOnly EDITOR_EVENT_KEYPRESS As Object = New Object()
        Private Shared ReadOnly EDITOR_EVENT_KEYUP As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORETASKPANETOOLSELECTED As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTASKPANETOOLSELECTED As Object = New Object()
        Private Shared ReadOnly EVENT_TASKPANETOOLRESIZE As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORETOOLDRAGBEGIN As Object = New Object()
        Private Shared ReadOnly EVENT_AFTERTOOLDRAGEND As Object = New Object()
        Private Shared ReadOnly EVENT_BEFORESHORTCUTKEYPROCESSED As Object = New Object()

#End Region ' Private Constants

        ''' <summary>
        ''' Runs when a designer transaction closes; a rolled-back transaction is ignored, and a
        ''' manager not yet sited in a container control has nothing to repair.
        ''' </summary>
        Private Sub OnDesignerHostTransactionClose(ByVal sender As Object, ByVal e As DesignerTransactionCloseEventArgs)

            ' Only bother if the designer host was not rolled back.
            If e.TransactionCommitted Then
                ' If the manager isn't parented, nothing else to do.
                If Me.dockWithinContainerControl IsNot Nothing Then
                    ' DirtyAllElements sits inside this loop, so it runs once for every child
                    ' control of the container, not once per transaction and not only when a dock
                    ' area is repaired.
                    For Each c As System.Windows.Forms.Control In dockWithinContainerControl.Controls
                        ' If a dockarea has no ToolbarsManager, parent it to this new (restored) instance.
                        Dim dockArea As UltraToolbarsDockArea = TryCast(c, UltraToolbarsDockArea)

                        ' Only dock areas that have lost their manager are claimed; a dock area
                        ' already bound to a manager, including another instance, is left alone.
                        If dockArea IsNot Nothing AndAlso _
                            dockArea.ToolbarsManager Is Nothing Then

                            ' Just setting the property is sufficient.
                            dockArea.ToolbarsManager = Me
                        End If

                        ' Important: Dirty all elements to force them to regenerate, 
                        ' else things like text won't revert back to their undone states.
                        Me.DirtyAllElements()
                    Next
                End If
            End If
        End Sub

#End Region ' Events

#Region "Infrastructure"

		''' <summary>
		''' Chains to the parameterless constructor first, so all default initialization is done
		''' before the container is recorded and the component is registered.
		''' </summary>
		Public Sub New(ByVal container As IContainer)
			Me.New()

			Me.ownerContainer = container

			' A null container is allowed: the component then simply isn't added to any container,
			' and ownerContainer stays Nothing.
			If Nothing IsNot Me.ownerContainer Then
				Me.ownerContainer.Add(Me)
			End If
		End Sub

		''' <summary>
		''' Central dispatcher for toolbar events; callers pass an id and matching arguments, and
		''' the method decides whether to fire here, forward to another manager, or drop the event
		''' silently.
		''' </summary>
		Friend Sub FireEvent(ByVal id As ToolbarEventIds, ByVal e As EventArgs)

			' Set only for a ToolClick that happens while the capturing toolbar's quick customize
			' menu is open; the outer Finally closes that menu after the click is handled, whether
			' the event fired, returned early or threw.
			Dim popupTool As PopupToolBase = Nothing

			Select Case id
				Case ToolbarEventIds.ToolClick
					' Checking ToolbarWithCapture first avoids touching QuickCustomizeTool when no
					' toolbar holds capture.
					If Me.ToolbarWithCapture IsNot Nothing AndAlso Me.ToolbarWithCapture.QuickCustomizeTool.IsOpen Then

						popupTool = Me.ToolbarWithCapture.QuickCustomizeTool
					End If

			End Select

			' The outer Try exists so the quick customize cleanup in its Finally runs on every
			' exit path, including the early Returns below.
			Try

				Dim tool As ToolBase = Nothing

				Dim valid As Boolean = True

				' Only these four argument types carry a tool; the checks go from the first type
				' to the last, and the first match supplies the tool.
				If TypeOf e Is Infragistics.Win.UltraWinToolbars.CancelableToolEventArgs Then

					tool = (CType(e, CancelableToolEventArgs)).Tool

				ElseIf TypeOf e Is Infragistics.Win.UltraWinToolbars.ToolEventArgs Then

					tool = (CType(e, ToolEventArgs)).Tool

				ElseIf TypeOf e Is Infragistics.Win.UltraWinToolbars.ToolKeyEventArgs Then

					tool = (CType(e, ToolKeyEventArgs)).Tool

				ElseIf TypeOf e Is Infragistics.Win.UltraWinToolbars.ToolKeyPressEventArgs Then

					tool = (CType(e, ToolKeyPressEventArgs)).Tool

				Else
					' Any other argument type, such as plain EventArgs for AfterComponentReset or
					' UIElementEventArgs for the mouse element events, skips all tool-based
					' filtering and goes straight to the re-entry check.
					valid = False
				End If

				' Events are dropped for a missing tool, a special tool, or a tool with no
				' manager; AfterToolDragEnd is the exception for the no-manager case, so a drag
				' that ends with the tool detached from any manager still reports. For example,
				' AfterToolDragEnd for a tool whose ToolbarsManager is Nothing passes here and
				' then passes the ownership test below too.
				If valid Then

					' In this case, we don't want to fire the event.
					If tool Is Nothing OrElse ((tool.ToolbarsManager Is Nothing AndAlso id <> ToolbarEventIds.AfterToolDragEnd) OrElse tool.IsSpecialTool) Then
						' Returning here still runs the outer Finally, so a pending quick
						' customize menu is closed even when the event is suppressed.
						Return
					End If

					' Return if this is an MDI Merge tool.
					If tool.IsMdiMergeTool Then
						' MDI merge tools never raise events through this path, whichever manager
						' owns them.
						Return
					End If

					' A tool owned by another manager is only handled when that manager is this
					' one's active MDI child; the child then fires the event through its own
					' FireEvent, where the tool is its own, so re-entry counting and handlers are
					' the child's.
					If tool.ToolbarsManager IsNot Me AndAlso id <> ToolbarEventIds.AfterToolDragEnd Then

						' If this isn't our tool, check to see if the ActiveMdiChildManager
						' is the owner, and if so, let that manager fire the event
						If Me.ActiveMdiChildManager IsNot tool.ToolbarsManager Then
							' Tools of any other foreign manager are dropped without firing
							' anywhere.
							Return
						Else
							' Forwarding passes the same arguments object, so anything the child's
							' handlers change, such as a cancel flag, is visible to this manager's
							' caller afterwards.
							tool.ToolbarsManager.FireEvent(id, e)
						End If

						' This manager doesn't own that tool and it should just let the
						' owner handle the firing of the event.
						'
						Return
					End If
				End If

				' make sure the event isn't already in process
				If Not Me.EventManager.CanFireEvent(id) Then
					' Per-id re-entry guard kept by the event manager: if this id is already being
					' dispatched and may not nest, the nested call is dropped rather than
					' recursing through user handlers.
					Return
				End If

				' make sure the specified id is defined for the enumeration
				If Not [Enum].IsDefined(GetType(ToolbarEventIds), id) Then
					' An id outside the enumeration is ignored instead of reaching the Select Case
					' and matching nothing.
					Return
				End If

				' The in-progress count for this id is raised before any handler runs, so a
				' handler that triggers the same event sees CanFireEvent report it as busy.
				Me.EventManager.IncrementInProgress(id)

				' The inner Finally pairs every increment with a decrement, so an exception thrown
				' by a user handler cannot leave the id marked as in progress and block later
				' events.
				Try
					Select Case id
						Case ToolbarEventIds.AfterComponentReset

							Me.OnAfterComponentReset(e)

						Case ToolbarEventIds.AfterCustomizeDialogClosed

							Me.OnAfterCustomizeDialogClosed(e)

						Case ToolbarEventIds.AfterToolActivate

							Me.OnAfterToolActivate(TryCast(e, ToolEventArgs))

						Case ToolbarEventIds.AfterToolDeactivate

							Me.OnAfterToolDeactivate(TryCast(e, ToolEventArgs))

						Case ToolbarEventIds.AfterToolbarReset

							Me.OnAfterToolbarReset(TryCast(e, ToolbarEventArgs))

						Case ToolbarEventIds.AfterToolCloseup

							Me.OnAfterToolCloseup(TryCast(e, ToolDropdownEventArgs))

						Case ToolbarEventIds.AfterToolDropdown

							Me.OnAfterToolDropdown(TryCast(e, ToolDropdownEventArgs))

						Case ToolbarEventIds.BeforeComponentReset

							Me.OnBeforeComponentReset(TryCast(e, System.ComponentModel.CancelEventArgs))

						Case ToolbarEventIds.BeforeDisplayCustomizeDialog

							Me.OnBeforeDisplayCustomizeDialog(TryCast(e, BeforeDisplayCustomizeDialogEventArgs))

						Case ToolbarEventIds.BeforeDisplayMoreItemsDialog

							Me.OnBeforeDisplayMoreItemsDialog(TryCast(e, CancelableToolEventArgs))

						Case ToolbarEventIds.BeforeToolActivate

							Me.OnBeforeToolActivate(TryCast(e, CancelableToolEventArgs))

						Case ToolbarEventIds.BeforeToolbarListDropdown

							Me.OnBeforeToolbarListDropdown(TryCast(e, BeforeToolbarListDropdownEventArgs))

						Case ToolbarEventIds.BeforeToolbarReset

							Me.OnBeforeToolbarReset(TryCast(e, CancelableToolbarEventArgs))

						Case ToolbarEventIds.BeforeToolDropdown

							Me.OnBeforeToolDropdown(TryCast(e, BeforeToolDropdownEventArgs))

						Case ToolbarEventIds.MouseEnterElement

							' The mouse enter and leave element events go to the base class
							' handlers rather than to On methods defined here.
							MyBase.OnMouseEnterElement(TryCast(e, UIElementEventArgs))

						Case ToolbarEventIds.MouseLeaveElement

							MyBase.OnMouseLeaveElement(TryCast(e, UIElementEventArgs))

						Case ToolbarEventIds.TearawayToolbarCreated

							Me.OnTearawayToolbarCreated(TryCast(e, TearawayToolbarCreatedEventArgs))

						Case ToolbarEventIds.ToolbarModified

							Me.OnToolbarModified(TryCast(e, ToolbarModifiedEventArgs))

						Case ToolbarEventIds.ToolClick

							Me.OnToolClick(TryCast(e, ToolClickEventArgs))

						Case ToolbarEventIds.ToolDoubleClick

							Me.OnToolDoubleClick(TryCast(e, ToolEventArgs))

						Case ToolbarEventIds.ToolKeyDown

							Me.OnToolKeyDown(TryCast(e, ToolKeyEventArgs))

						Case ToolbarEventIds.ToolKeyPress

							Me.OnToolKeyPress(TryCast(e, ToolKeyPressEventArgs))

						Case ToolbarEventIds.ToolKeyUp

							Me.OnToolKeyUp(TryCast(e, ToolKeyEventArgs))

						Case ToolbarEventIds.ToolValueChanged

							Me.OnToolValueChanged(TryCast(e, ToolEventArgs))

						Case ToolbarEventIds.BeforeTaskPaneToolSelected

							Me.OnBeforeTaskPaneToolSelected(TryCast(e, BeforeTaskPaneToolSelectedEventArgs))

						Case ToolbarEventIds.AfterTaskPaneToolSelected

							Me.OnAfterTaskPaneToolSelected(TryCast(e, TaskPaneToolbarEventArgs))

						Case ToolbarEventIds.TaskPaneToolResize

							Me.OnTaskPaneToolResize(TryCast(e, TaskPaneToolResizeEventArgs))

						Case ToolbarEventIds.AfterToolDragEnd

							' TryCast yields Nothing when the arguments are of the wrong type, and
							' every On method then throws ArgumentException, so each id must be
							' paired with its matching argument class.
							Me.OnAfterToolDragEnd(TryCast(e, AfterToolDragEventArgs))

						Case ToolbarEventIds.BeforeToolDragBegin

							Me.OnBeforeToolDragBegin(TryCast(e, CancelableToolEventArgs))

						Case ToolbarEventIds.BeforeShortcutKeyProcessed
							Me.OnBeforeShortcutKeyProcessed(TryCast(e, BeforeShortcutKeyProcessedEventArgs))

					End Select
				Finally
					' finally, decrement the inprogress count and make sure we got back a consistent count
					'
					Me.EventManager.DecrementInProgress(id)
				End Try

			Finally

				' The popup may have been disposed while the click was handled, for example by a
				' handler that reset the toolbars, so it is checked before its menu agent is used.
				If popupTool IsNot Nothing AndAlso Not popupTool.Disposed Then

					If popupTool.MenuAgent IsNot Nothing Then
						' Closes the quick customize menu once the click on one of its items has
						' been dispatched; the False argument is passed through to CloseDropDown
						' unchanged.
						popupTool.MenuAgent.CloseDropDown(False)
					End If
				End If
			End Try
		End Sub

        ''' <summary>
        ''' Each On method follows the same pattern: it throws ArgumentException for a null
        ''' argument, then looks up the delegate stored under its key and invokes it only when at
        ''' least one handler is attached. Overrides that skip the base call bypass all attached
        ''' handlers.
        ''' </summary>
        Protected Overridable Sub OnAfterComponentReset(ByVal e As EventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            ' DirectCast of a missing entry yields Nothing, which the following check treats as no
            ' subscribers.
            Dim handler As EventHandler = DirectCast(Events(EVENT_AFTERCOMPONENTRESET), EventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

        Protected Overridable Sub OnAfterCustomizeDialogClosed(ByVal e As EventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As EventHandler = DirectCast(Events(EVENT_AFTERCUSTOMIZEDIALOGCLOSED), EventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Raised from FireEvent with TaskPaneToolbarEventArgs; a mismatched argument type reaches
        ''' here as Nothing and throws.
        ''' </summary>
        Protected Overridable Sub OnAfterTaskPaneToolSelected(ByVal e As TaskPaneToolbarEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As TaskPaneToolbarEventHandler = DirectCast(Events(EVENT_AFTERTASKPANETOOLSELECTED), TaskPaneToolbarEventHandler)

            If handler IsNot Nothing Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' User handlers run first and the tool is notified afterwards, so the tool sees the
        ''' arguments as the handlers left them.
        ''' </summary>
        Protected Overridable Sub OnAfterToolActivate(ByVal e As ToolEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As ToolEventHandler = DirectCast(Events(EVENT_AFTERTOOLACTIVATE), ToolEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If

            ' Notifying the tool happens even when no handler is attached; it assumes e.Tool is
            ' set, which FireEvent has already checked before dispatching.
            e.Tool.OnAfterToolActivate(e)
        End Sub

        ''' <summary>
        ''' Same ordering as OnAfterToolActivate: application handlers first, then the tool's own
        ''' closeup processing.
        ''' </summary>
        Protected Overridable Sub OnAfterToolCloseup(ByVal e As ToolDropdownEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As ToolDropdownEventHandler = DirectCast(Events(EVENT_AFTERTOOLCLOSEUP), ToolDropdownEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If

            e.Tool.OnAfterToolCloseup(e)
        End Sub

        ''' <summary>
        ''' Handlers run before the tool's own deactivate processing, so by the time the tool reacts
        ''' the application has already seen the deactivation.
        ''' </summary>
        Protected Overridable Sub OnAfterToolDeactivate(ByVal e As ToolEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As ToolEventHandler = DirectCast(Events(EVENT_AFTERTOOLDEACTIVATE), ToolEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If

            e.Tool.OnAfterToolDeactivate(e)
        End Sub

        ''' <summary>
        ''' Unlike the activate and dropdown events, the tool is not notified here, which fits
        ''' FireEvent letting this event through for tools that no longer have a manager.
        ''' </summary>
        Protected Overridable Sub OnAfterToolDragEnd(ByVal e As AfterToolDragEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As AfterToolDragEventHandler = DirectCast(Events(EVENT_AFTERTOOLDRAGEND), AfterToolDragEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Handlers run first, then the tool's own dropdown processing with the same arguments.
        ''' </summary>
        Protected Overridable Sub OnAfterToolDropdown(ByVal e As ToolDropdownEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As ToolDropdownEventHandler = DirectCast(Events(EVENT_AFTERTOOLDROPDOWN), ToolDropdownEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If

            e.Tool.OnAfterToolDropdown(e)
        End Sub

        Protected Overridable Sub OnAfterToolbarReset(ByVal e As ToolbarEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As ToolbarEventHandler = DirectCast(Events(EVENT_AFTERTOOLBARRESET), ToolbarEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Cancelable: a handler can set Cancel on e, and the caller reads it after FireEvent
        ''' returns; nothing here acts on it.
        ''' </summary>
        Protected Overridable Sub OnBeforeComponentReset(ByVal e As System.ComponentModel.CancelEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As System.ComponentModel.CancelEventHandler = DirectCast(Events(EVENT_BEFORECOMPONENTRESET), System.ComponentModel.CancelEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Handlers may change the dialog-related settings carried by e; the caller reads them back
        ''' after dispatch.
        ''' </summary>
        Protected Overridable Sub OnBeforeDisplayCustomizeDialog(ByVal e As BeforeDisplayCustomizeDialogEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As BeforeDisplayCustomizeDialogEventHandler = DirectCast(Events(EVENT_BEFOREDISPLAYCUSTOMIZEDIALOG), BeforeDisplayCustomizeDialogEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

        Protected Overridable Sub OnBeforeDisplayMoreItemsDialog(ByVal e As CancelableToolEventArgs)
            If Nothing Is e Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
            End If

            Dim handler As CancelableToolEventHandler = DirectCast(Events(EVENT_BEFOREDISPLAYMOREITEMSDIALOG), CancelableToolEventHandler)

            If Nothing IsNot handler Then
                handler(Me, e)
            End If
        End Sub

		''' <summary>
		''' Uses CType and Not ... Is Nothing rather than DirectCast and IsNot, but the lookup and
		''' null check behave the same as in the other On methods.
		''' </summary>
		Protected Overridable Sub OnBeforeShortcutKeyProcessed(ByVal e As BeforeShortcutKeyProcessedEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As BeforeShortcutKeyProcessedEventHandler = CType(Me.Events(EVENT_BEFORESHORTCUTKEYPROCESSED), BeforeShortcutKeyProcessedEventHandler)

			If Not handler Is Nothing Then
				handler(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnBeforeTaskPaneToolSelected(ByVal e As BeforeTaskPaneToolSelectedEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As BeforeTaskPaneToolSelectedEventHandler = DirectCast(Events(EVENT_BEFORETASKPANETOOLSELECTED), BeforeTaskPaneToolSelectedEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		''' <summary>
		''' Because the tool is notified after the handlers, a handler that sets Cancel does so
		''' before the tool's OnBeforeToolActivate sees the arguments.
		''' </summary>
		Protected Overridable Sub OnBeforeToolActivate(ByVal e As CancelableToolEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As CancelableToolEventHandler = DirectCast(Events(EVENT_BEFORETOOLACTIVATE), CancelableToolEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If

			' The tool is notified whether or not a handler cancelled, so the tool's own method
			' must check the cancel state itself if it should respect it.
			e.Tool.OnBeforeToolActivate(e)
		End Sub

		''' <summary>
		''' Cancelable like BeforeToolActivate, but the tool itself is not notified; only attached
		''' handlers can veto the drag.
		''' </summary>
		Protected Overridable Sub OnBeforeToolDragBegin(ByVal e As CancelableToolEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As CancelableToolEventHandler = DirectCast(Events(EVENT_BEFORETOOLDRAGBEGIN), CancelableToolEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		''' <summary>
		''' Handlers run before the tool's own pre-dropdown processing, so any change they make to e
		''' is visible to the tool.
		''' </summary>
		Protected Overridable Sub OnBeforeToolDropdown(ByVal e As BeforeToolDropdownEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As BeforeToolDropdownEventHandler = DirectCast(Events(EVENT_BEFORETOOLDROPDOWN), BeforeToolDropdownEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If

			e.Tool.OnBeforeToolDropdown(e)
		End Sub

		Protected Overridable Sub OnBeforeToolbarListDropdown(ByVal e As BeforeToolbarListDropdownEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As BeforeToolbarListDropdownEventHandler = DirectCast(Events(EVENT_BEFORETOOLBARLISTDROPDOWN), BeforeToolbarListDropdownEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		''' <summary>
		''' A handler cancels the reset by setting Cancel on e; the reset code that raised the event
		''' reads it afterwards.
		''' </summary>
		Protected Overridable Sub OnBeforeToolbarReset(ByVal e As CancelableToolbarEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As CancelableToolbarEventHandler = DirectCast(Events(EVENT_BEFORETOOLBARRESET), CancelableToolbarEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnTaskPaneToolResize(ByVal e As TaskPaneToolResizeEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As TaskPaneToolResizeEventHandler = DirectCast(Events(EVENT_TASKPANETOOLRESIZE), TaskPaneToolResizeEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		''' <summary>
		''' Raised for a newly created tearaway toolbar; only attached handlers are invoked.
		''' </summary>
		Protected Overridable Sub OnTearawayToolbarCreated(ByVal e As TearawayToolbarCreatedEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As TearawayToolbarCreatedEventHandler = DirectCast(Events(EVENT_TEARAWAYTOOLBARCREATED), TearawayToolbarCreatedEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		Protected Overridable Sub OnToolbarModified(ByVal e As ToolbarModifiedEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As ToolbarModifiedEventHandler = DirectCast(Events(EVENT_TOOLBARMODIFIED), ToolbarModifiedEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If
		End Sub

		''' <summary>
		''' The tool's OnToolClick runs after every attached handler has returned, so application
		''' code observes the click before the tool's own click behaviour.
		''' </summary>
		Protected Overridable Sub OnToolClick(ByVal e As ToolClickEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As ToolClickEventHandler = DirectCast(Events(EVENT_TOOLCLICK), ToolClickEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If

			' In FireEvent the quick customize menu, if open, is closed only after this tool
			' notification completes, since that happens in FireEvent's outer Finally.
			e.Tool.OnToolClick(e)
		End Sub

		''' <summary>
		''' Same ordering as OnToolClick, but with ToolEventArgs rather than ToolClickEventArgs.
		''' </summary>
		Protected Overridable Sub OnToolDoubleClick(ByVal e As ToolEventArgs)
			If Nothing Is e Then
				Throw New ArgumentException(SR.GetString("LE_V2_Exception_95"))
			End If

			Dim handler As ToolEventHandler = DirectCast(Events(EVENT_TOOLDOUBLECLICK), ToolEventHandler)

			If Nothing IsNot handler Then
				handler(Me, e)
			End If

			' A handler that throws skips this notification, and the exception propagates through
			' FireEvent after its Finally blocks run.
			e.Tool.OnToolDoubleClick(e)
		End Sub

#End Region ' Infrastructure

    End Class

#End Region ' UltraToolbarsManager Code

End Namespace
