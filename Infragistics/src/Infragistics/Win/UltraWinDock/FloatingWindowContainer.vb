#Region "Imports"

Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports Infragistics.Win
Imports Infragistics.Shared

Imports Infragistics.Win.UltraWinDock.Events

#End Region ' Imports

Namespace Infragistics.Win.UltraWinDock

	''' <summary>
	''' Represents the UltraFloatingWindowControlContainer which contains a <see cref="DockControlBase"/>
	''' which has been made into a floating window.
	''' </summary>
	<ToolboxItem(False)> _
	Partial Public Class FloatingWindowContainer
		Implements IUltraControlElement, IReceiveMouseMessage

#Region "Member Variables"

		Private dockArea As DockAreaPane = Nothing
		Private _manager As UltraDockManager = Nothing
		Private controlElement As FloatingWindowContainerUIElement = Nothing
		Private _subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing
		''' <summary>
		''' Re-entrancy guard shared by SynchronizeBounds, OnLocationChanged, OnSizeChanged and
		''' CreateHandle, so that bounds pushed from the pane are not written back to the pane.
		''' </summary>
		Private synchronizing As Boolean = False

		Private hooksInstalled As Boolean = False
		''' <summary>
		''' True only inside CreateHandle, so that OnSizeChanged ignores the sizes the window passes
		''' through while its handle is created.
		''' </summary>
		Private creatingHandle As Boolean = False

#End Region ' Member Variables

#Region "Constructor"

		Friend Sub New()
			' set to false to avoid the initial scaleing
			Me.AutoScale = False

			'Call the InitializeComponent method required by the 
			'Windows Form designer.
			Me.InitializeComponent()

			' All painting is done by the UI element in OnPaint with no background erase. The
			' window never takes focus as a selectable control.
			Me.SetStyle(ControlStyles.UserPaint, True)
			Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
			Me.SetStyle(ControlStyles.Opaque, True)
			Me.SetStyle(ControlStyles.UserMouse, True)
			Me.SetStyle(ControlStyles.Selectable, False)
			Me.SetStyle(ControlStyles.SupportsTransparentBackColor, False)
			Me.UpdateStyles()
		End Sub

#End Region ' Constructor 

#Region "Overridden Methods\Properties"

		''' <summary>
		''' Overridden. Gets or sets the currently displayed cursor. When dragging a docked window, the
		''' drag window will be the parent of the 'mouse cursor' which follows the mouse in the splitterUI
		''' so we always use the manager's cursor since we dont want to use the Form's Cursor which is always
		''' the client or 'standard' cursor.
		''' </summary>
		<EditorBrowsable(EditorBrowsableState.Never), Browsable(False)> _
		Public Overrides Property Cursor() As System.Windows.Forms.Cursor
			Get
				' The element's current cursor wins, then the manager's, then the form's own.
				If Not Nothing Is Me.ControlUIElement Then
					Dim preferredCursor As System.Windows.Forms.Cursor = Me.ControlUIElement.CurrentCursor

					If Not Nothing Is preferredCursor Then
						Return preferredCursor
					End If
				End If

				If Not Nothing Is Me._manager Then
					Return Me._manager.Cursor
				End If

				Return MyBase.Cursor
			End Get
			Set(ByVal value As System.Windows.Forms.Cursor)
				MyBase.Cursor = value
			End Set
		End Property

		''' <summary>
		''' Overridden. Deflates the display rectangle to account for the FrameSize.
		''' </summary>
		Public Overrides ReadOnly Property DisplayRectangle() As System.Drawing.Rectangle
			Get
				Dim r As System.Drawing.Rectangle = MyBase.DisplayRectangle
				Dim s As System.Drawing.Size = Me.FrameSize

				' The negative inflate shrinks every side by the frame. For example, a 200x100
				' base with a 4x4 frame gives 192x92, offset by 4,4.
				r.Inflate(-s.Width, -s.Height)
				Return r
			End Get
		End Property

#End Region ' Overridden Methods\Properties

#Region "Properties"

		''' <summary>
		''' Returns the <see cref="Infragistics.Win.UltraWinDock.UltraDockManager"/> that 
		''' owns the window.
		''' </summary>
		Public ReadOnly Property Manager() As UltraDockManager
			Get
				Return Me._manager
			End Get
		End Property

		''' <summary>
		''' Returns the <see cref="Infragistics.Win.UltraWinDock.DockAreaPane"/> that is 
		''' hosted by the window.
		''' </summary>
		Public ReadOnly Property DockAreaPane() As DockAreaPane
			Get
				Return Me.dockArea
			End Get
		End Property

		Friend ReadOnly Property DockingArea() As WindowDockingArea
			Get
				Dim area As DockAreaPane = Me.DockAreaPane

				If area Is Nothing Then
					Return Nothing
				End If

				Return area.Container
			End Get
		End Property

		Protected Overridable ReadOnly Property ControlUIElement() As ControlUIElementBase
			Get
				' Created lazily and only once a manager is known, so it stays Nothing before
				' Initialize.
				If Me.controlElement Is Nothing AndAlso Me.Manager IsNot Nothing Then
					Me.controlElement = New FloatingWindowContainerUIElement(Me, Me.Manager)
				End If

				Return Me.controlElement
			End Get
		End Property

		Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
			Get
				If Me._subObjectPropChangeHandler Is Nothing Then
					Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
				End If

				Return Me._subObjectPropChangeHandler
			End Get
		End Property

		Private Sub OnKeyHookMessage(ByVal sender As Object, ByVal e As KeyHookEventArgs)
			If e.EventType = KeyEventType.KeyDown Then
				If Me.ControlUIElement IsNot Nothing Then
					Me.ControlUIElement.ProcessKeyDown(Me, e)
				End If
			End If
		End Sub

		' Install hook if in design time.
		' 
		Private Sub InstallHooks()
			If Me.hooksInstalled Then
				Return
			End If

			' Keyboard hooks are installed only in design mode. The hooksInstalled flag prevents a
			' second handler from being added.
			If Me.Manager Is Nothing OrElse Not Me.Manager.IsDesignMode Then
				Return
			End If

			Me.hooksInstalled = True
			Me.AddHook()
		End Sub

		Private Sub AddHook()
			AddHandler KeyboardHookManager.KeyHook, AddressOf Me.OnKeyHookMessage
		End Sub

		Private Sub RemoveHook()
			RemoveHandler KeyboardHookManager.KeyHook, AddressOf Me.OnKeyHookMessage
		End Sub

		Private Sub UninstallHooks()
			If Not Me.hooksInstalled Then
				Return
			End If

			Me.hooksInstalled = False
			Me.RemoveHook()
		End Sub

#End Region ' Properties

#Region "Private\Internal Properties"

		Private ReadOnly Property FrameSize() As System.Drawing.Size
			Get
				Dim pane As DockAreaPane = Me.DockAreaPane
				' Without a pane the frame is zero, so DisplayRectangle and AddFrameSize leave
				' sizes unchanged.
				If pane Is Nothing Then Return System.Drawing.Size.Empty

				' Check the actual resolved AllowResize value so that a pane
				' that cannot be resized uses the fixed frame border size.

				If pane.SettingsResolved.AllowResize = DefaultableBoolean.True Then
					Return System.Windows.Forms.SystemInformation.FrameBorderSize
				Else
					Return System.Windows.Forms.SystemInformation.FixedFrameBorderSize
				End If
			End Get
		End Property

		Friend Sub Initialize(ByVal dockArea As DockAreaPane)
			' Removed before the pane changes, so a new manager outside design mode leaves no hook
			' behind.
			Me.UninstallHooks()

			Me.dockArea = dockArea
			' dockArea must not be Nothing, because it is dereferenced here.
			Me._manager = dockArea.Manager

			'sync the container's Visible\Enabled\Bounds properties with the dockarea
			Me.SynchronizeDockAreaProperties()

			' Subscribe to property changes of the dockarea
			' This allows us to update the Enabled\Visible\Bounds properties of
			' the host as these properties change on the dockarea.
			AddHandler Me.dockArea.SubObjectPropChanged, Me.SubObjectPropChangeHandler

			Me.InstallHooks()
		End Sub

		''' <summary>
		''' Syncs the Visible\Enabled\Bounds properties with the dockarea
		''' </summary>
		Friend Sub SynchronizeDockAreaProperties()
			'this can be called on the ctor, so make sure the dockarea
			'has been set.
			If Me.dockArea Is Nothing Then
				Return
			End If

			'The floating window may already have been closed when the
			'docking area was removed, in which case it shouldn't be sync'd.
			'
			If Me.IsDisposed Then Return

			' Sync the bounds here too.
			'
			Me.SynchronizeBounds(True)

			'sync the visible property with the FloatingWindowVisible
			Dim visible As Boolean = Me.Manager.IsFloatingWindowVisible(Me)

			Dim wasVisible As Boolean = Me.Visible
			' Hiding the window while it contains the active pane would leave focus in a hidden
			' window, so the owner is activated first.
			Dim needsActivation As Boolean = wasVisible AndAlso _
				Not visible AndAlso _
				Not Nothing Is Me.Manager.ActivePane AndAlso _
				Not Nothing Is Me.DockAreaPane AndAlso _
				Me.DockAreaPane.Contains(Me.Manager.ActivePane, True)

			If needsActivation Then
				Try
					' We need to permission assert that we can become active in this circumstance. We will find that the control
					' that we are attaching the docking to is active and we will want to switch to that control.
					'
					Dim assertPerm As System.Security.CodeAccessPermission = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
					assertPerm.Assert()

					If Not Nothing Is Me.Owner AndAlso Me.Owner.CanSelect Then
						Me.Owner.Activate()
					End If
				Catch ex As System.Security.SecurityException
				End Try
			End If

			Me.Visible = visible

			' BringToFront is called only on a hidden-to-visible transition.
			If visible AndAlso Not wasVisible Then
				Me.BringToFront()
			End If

			'sync the enabled property with the dockmanager
			Me.Enabled = Me.Manager.Enabled
		End Sub

#End Region ' Private\Internal Properties

#Region "Methods (Internal)"

		Protected Overrides Sub OnPaint(ByVal pe As System.Windows.Forms.PaintEventArgs)
			' Drawing is skipped while the manager is updating, but the base OnPaint still runs.
			If Me.ControlUIElement IsNot Nothing AndAlso Me._manager IsNot Nothing AndAlso Not Me._manager.IsUpdating Then
				Me.SuspendLayout()
				Me.ControlUIElement.Draw(pe.Graphics, pe.ClipRectangle, Not Me.GetStyle(ControlStyles.DoubleBuffer), Me._manager.AlphaBlendMode)
				Me.ResumeLayout(True)
			End If

			MyBase.OnPaint(pe)
		End Sub

		Friend Sub EnsureCaptionIsVisible()
			Dim captionEL As PaneCaptionUIElement = Me.GetMainCaptionElement()

			If captionEL Is Nothing OrElse captionEL.Control Is Nothing Then
				Return
			End If

			' A closed floating window is moved off the screen; leave it there
			' so that its floating location can still be reset.
			'
			If captionEL.Control.Left = -10000 Then
				Return
			End If

			Dim captionRect As System.Drawing.Rectangle = captionEL.Control.RectangleToScreen(captionEL.Rect)

			If captionRect.IsEmpty Then
				Return
			End If

			Dim screenRect As System.Drawing.Rectangle = UIElement.GetDeskTopWorkArea(captionRect)

			' The window is moved only when the caption lies entirely outside the work area. Only
			' the first matching edge, in the order top, bottom, left, right, is corrected per
			' call.
			If screenRect.IntersectsWith(captionRect) Then
				Return
			End If

			' Use the width and height so that we can use left and top only.
			'					
			Dim floatRect As Rectangle = Me.Bounds

			If captionRect.Top < screenRect.Top Then
				Me.Top = screenRect.Top
			ElseIf captionRect.Top >= screenRect.Bottom Then
				' This aligns the window's bottom with the work area's bottom. For example, a work
				' area bottom of 1040 and a window height of 300 give Top = 740.
				Me.Top = screenRect.Bottom - floatRect.Height
			ElseIf captionRect.Left < screenRect.Left Then
				Me.Left = screenRect.Left
			ElseIf captionRect.Left >= screenRect.Right Then
				Me.Left = screenRect.Right - floatRect.Width
			End If
		End Sub

		Private Function GetMainCaptionElement() As PaneCaptionUIElement
			Dim doc As DockAreaPane = Me.DockAreaPane

			If doc Is Nothing Then
				Return Nothing
			End If

			Dim areaControl As DockControlBase = doc.ContainingControl

			' If this pane has a PaneCaptionUIElement as a direct child element then just reposition the
			' floating window.
			'
			Dim mainCaptionEle As PaneCaptionUIElement = Me.GetCaptionElement(areaControl)

			If mainCaptionEle IsNot Nothing Then
				Return mainCaptionEle
			End If

			Dim pane As Infragistics.Win.UltraWinDock.DockAreaPane = Me.DockAreaPane

			' Every branch returns, so only the first child pane is examined, and an empty Panes
			' collection yields Nothing. For a tab group the selected tab decides, whichever pane
			' comes first.
			For Each dockPane As DockablePaneBase In pane.Panes
				' The type of control we look for depends on how the child panes are organized.
				'
				Select Case pane.ChildPaneStyle
					Case ChildPaneStyle.TabGroup
						' we want the caption from the selected tab
						Dim selectedPane As Infragistics.Win.UltraWinDock.DockablePaneBase = pane.SelectedTabPane

						' If none of the children are visible then there wont be
						' a caption.
						'
						If selectedPane Is Nothing Then
							Return Nothing
						End If

						Return Me.GetCaptionElement(selectedPane.ContainingControl)

					Case ChildPaneStyle.SlidingGroup
						Return Nothing

					Case Else
						If TypeOf dockPane Is DockableControlPane Then
							' A caption is taken only when the pane's control is nested inside the
							' area's control.
							If Not areaControl.Contains(dockPane.ContainingControl) Then
								Return Nothing
							Else
								Return Me.GetCaptionElement(dockPane.ContainingControl)
							End If
						Else
							Return Nothing
						End If
				End Select
			Next

			Return Nothing
		End Function

		Private Function GetCaptionElement(ByVal control As DockControlBase) As PaneCaptionUIElement
			' Obtains the caption element given a dock area control.
			'
			If Nothing Is control Then Return Nothing
			Dim paneElement As UIElement = DirectCast(control, IUltraControlElement).MainUIElement

			If Nothing Is paneElement Then Return Nothing

			' Child elements are rebuilt only when layout is not suspended. An empty rect is first
			' replaced by the client rectangle so that verification has a size to lay out in.
			If Not _manager.IsLayoutSuspended AndAlso paneElement.ChildElementsDirty Then

				If paneElement.Rect.IsEmpty Then
					paneElement.Rect = control.ClientRectangle
				End If

				paneElement.VerifyChildElements(True)
			End If

			Return TryCast(paneElement.GetDescendant(GetType(PaneCaptionUIElement)), PaneCaptionUIElement)
		End Function

		''' <summary>
		''' Overridden. Forces a sync of the preferredlocation.
		''' </summary>
		''' <param name="e">empty event arg</param>
		Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
			If Not Me.DockAreaPane Is Nothing Then
				' A move made outside synchronization is written back to FloatingLocation. A move
				' made during SynchronizeBounds or CreateHandle only fills in a FloatingLocation
				' that is still the default, so a location chosen by Windows is kept.
				If Me.synchronizing = False Then
					Me.synchronizing = True

					' Make sure the caption is visible before updating the FloatingLocation
					' so we don't end up with invalid FloatingLocation.
					'
					Me.EnsureCaptionIsVisible()

					' EnsureCaptionIsVisible may move the window, which re-enters this method with
					' synchronizing set; that nested call takes the Else branch, and this line
					' then stores the corrected location.
					Me.DockAreaPane.FloatingLocation = Me.Location
					Me.synchronizing = False
				Else
					' Only update the floatinglocation if its uninitialized.
					'
					If Me.DockAreaPane.FloatingLocation = Global.Infragistics.Win.UltraWinDock.DockAreaPane.FloatingLocationDefault Then
						Me.DockAreaPane.FloatingLocation = Me.Location
					End If
				End If
			End If

			MyBase.OnLocationChanged(e)
		End Sub

		''' <summary>
		''' For example, a 4x4 frame and a 200x150 pane give 208x158.
		''' </summary>
		Private Function AddFrameSize(ByVal size As System.Drawing.Size) As System.Drawing.Size
			Dim sysSize As System.Drawing.Size = Me.FrameSize

			' Add the frame on both sides of each dimension.
			size.Width += sysSize.Width * 2
			size.Height += sysSize.Height * 2

			Return size
		End Function

		Private Function RemoveFrameSize(ByVal size As System.Drawing.Size) As System.Drawing.Size
			Dim screenSize As System.Drawing.Size = Me.FrameSize

			'Remove the frame from the Size.
			size.Width -= screenSize.Width * 2
			size.Height -= screenSize.Height * 2

			Return size
		End Function

		Private Function CalculateBounds() As Rectangle
			If Me.DockAreaPane Is Nothing Then
				Return Me.Bounds
			End If

			' calculate the size
			Dim screenSize As System.Drawing.Size = Me.DockAreaPane.Size

			screenSize = Me.AddFrameSize(screenSize)

			Dim location As Point = Me.Location
			Return New Rectangle(location, screenSize)
		End Function

		''' <summary>
		''' Synchronizes the floatingSize and floatingLocation properties from the container, and the
		''' Location\Size properties from the parent's PreferredDockingLocation property
		''' </summary>
		Private Sub SynchronizeBounds(ByVal initialize As Boolean)
			If Me.synchronizing = True Then
				Return
			End If

			Me.synchronizing = True

			' The location and size are set separately unless both have changed.
			'
			Dim newLocation As Point = Me.DockAreaPane.FloatingLocation

			If initialize Then
				'set the start position to the default screen location unless this
				'pane has been floated
				If newLocation = Global.Infragistics.Win.UltraWinDock.DockAreaPane.FloatingLocationDefault Then
					MyBase.StartPosition = FormStartPosition.WindowsDefaultLocation
				Else
					MyBase.StartPosition = FormStartPosition.Manual
				End If
			End If

			'set the size
			Dim newSize As System.Drawing.Size = Me.DockAreaPane.Size

			newSize = Me.AddFrameSize(newSize)

			' Compare the position and size and only change the one that has changed
			' unless both have changed.
			'
			Dim locChange As Boolean = newLocation <> Me.Location

			Dim sizeChange As Boolean = Me.Size <> newSize

			If locChange AndAlso sizeChange Then
				' Use a rectangle so we can specify both at once.
				'
				Dim rect As New Rectangle(newLocation, newSize)
				' Widens rect by the difference between window size and client size, so the
				' pane-derived size applies to the client area.
				If Me.Bounds <> Me.ClientRectangle Then
					rect.Width += Me.Width - Me.ClientSize.Width
					rect.Height += Me.Height - Me.ClientSize.Height
				End If

				Me.Bounds = rect
			Else
				If locChange Then
					Me.Location = newLocation
				ElseIf sizeChange Then
					' A size-only change sets ClientSize rather than Size.
					Me.ClientSize = newSize
				End If
			End If

			' If the location changed then the caption may
			' be off the screen.
			'
			If locChange Then
				Me.EnsureCaptionIsVisible()
			End If

			Me.synchronizing = False
		End Sub

		''' <summary>
		''' Syncs the Visible\Enabled\Bounds properties with the dockarea
		''' </summary>
		Protected Overridable Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
			Me.SynchronizeDockAreaProperties()
		End Sub

		''' <summary>
		''' Overridden. Updates the DockArea's size from the size of the control less the frame
		''' </summary>
		''' <param name="e">empty event args</param>
		Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
			MyBase.OnSizeChanged(e)

			' don't respond if synchronizing, or when being destroyed
			If Me.synchronizing OrElse Me.DockAreaPane Is Nothing Then Return

			' The bounds are synchronized once the handle has been created.
			'
			If Me.creatingHandle Then
				Return
			End If

			Dim screenSize As System.Drawing.Size = Me.FrameSize
			Dim ctlSize As System.Drawing.Size = Me.Size
			ctlSize.Width -= (screenSize.Width * 2)
			ctlSize.Height -= (screenSize.Height * 2)

			If ctlSize.Width < 0 Then
				ctlSize.Width = 0
			End If

			If ctlSize.Height < 0 Then
				ctlSize.Height = 0
			End If

			Me.DockAreaPane.Size = ctlSize
		End Sub

		Protected Overrides Sub CreateHandle()
			' Creating the handle would reset the bounds, so calculate them first
			' and restore them after the handle has been created.
			' 
			Dim bounds As Rectangle = Me.CalculateBounds()

			' The previous flag is saved and restored rather than cleared, so a CreateHandle
			' nested inside SynchronizeBounds leaves the outer guard in place.
			Dim wasSynchronizing As Boolean = Me.synchronizing
			Me.synchronizing = True
			Me.creatingHandle = True

			Try
				' Dont allow layout while being created.
				'
				Me.SuspendLayout()

				MyBase.CreateHandle()
				' Resumes without forcing an immediate layout.
				Me.ResumeLayout(False)
			Finally
				' This runs in Finally, so the calculated bounds are applied even when handle
				' creation throws.
				Me.Bounds = bounds
				Me.synchronizing = wasSynchronizing
				Me.creatingHandle = False
			End Try
		End Sub

		Protected Overrides Sub OnActivated(ByVal e As EventArgs)
			MyBase.OnActivated(e)

			Dim manager As UltraDockManager = Me.Manager

			If Not manager Is Nothing Then
				' Activation can change which pane is active.
				manager.NotifyPossibleActivePaneChange()
			End If

			' Ensure that one of the captions is visible.
			'
			Me.EnsureCaptionIsVisible()

			' Reposition captions.
			'
			Dim controlElm As ControlUIElementBase = Me.ControlUIElement

			If Not controlElm Is Nothing Then
				controlElm.Invalidate()
			End If
		End Sub

		Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
			MyBase.OnDeactivate(e)

			Dim manager As UltraDockManager = Me.Manager

			' The window may already be disposed, so check for nothing.
			'
			If Not manager Is Nothing Then
				manager.NotifyPossibleActivePaneChange()
			End If

			' Reposition captions.
			'
			Dim controlElm As ControlUIElementBase = Me.ControlUIElement

			If Not controlElm Is Nothing Then
				controlElm.Invalidate()
			End If
		End Sub

		Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

			' if the key is Alt+F4, then close the owner
			If keyData = (Keys.Alt Or Keys.F4) Then
				If Not Me.Owner Is Nothing Then
					NativeWindowMethods.CloseForm(Me.Owner)
				End If

				Return True
			End If

			' otherwise let the base class handle it
			Return MyBase.ProcessDialogKey(keyData)
		End Function

		''' <summary>
		''' Reading MainUIElement through the interface also triggers the lazy creation of the
		''' element.
		''' </summary>
		Private ReadOnly Property ControlUIElementBase() As ControlUIElementBase Implements IUltraControlElement.MainUIElement
			Get
				Return Me.ControlUIElement
			End Get
		End Property

		Private Sub ReceiveMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IReceiveMouseMessage.MouseDown
			Me.OnMouseDown(e)
		End Sub

		Private Sub ReceiveMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IReceiveMouseMessage.MouseMove
			Me.OnMouseMove(e)
		End Sub

		Private Sub ReceiveMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IReceiveMouseMessage.MouseUp
			Me.OnMouseUp(e)
		End Sub

		Private Sub ReceiveDoubleClick(ByVal e As System.Windows.Forms.MouseEventArgs) Implements IReceiveMouseMessage.DoubleClick
			' The mouse arguments are dropped, and only EventArgs.Empty is passed on.
			Me.OnDoubleClick(EventArgs.Empty)
		End Sub

		Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
			MyBase.OnHandleCreated(e)

			If Me.Manager IsNot Nothing Then
				Me.Manager.ResetTreeToolTips(Me)
			End If
		End Sub

#End Region ' Methods (Internal)

#Region "IsFullTrust"

		Protected Overridable ReadOnly Property IsFullTrust() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region ' IsFullTrust

	End Class

	''' <summary>
	''' Differs from its base only in reporting IsFullTrust as True.
	''' </summary>
	Friend Class FloatingWindowContainerEx
		Inherits FloatingWindowContainer

		Friend Sub New()
		End Sub

#Region "IsFullTrust"

		Protected Overrides ReadOnly Property IsFullTrust() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' IsFullTrust

	End Class

End Namespace
