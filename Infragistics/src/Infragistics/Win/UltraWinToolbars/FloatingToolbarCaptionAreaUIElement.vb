' Draws the caption strip of a floating toolbar window and turns mouse input on it into toolbar
' drags, double-click docking and closing. PositionChildElements lays out an optional close
' button, an optional quick-customize element and a text element holding the toolbar text in
' whatever width remains. A left mouse down captures the mouse and starts a drag through the
' toolbars manager. Mouse moves continue the drag while this element holds capture, and mouse up,
' lost capture or a move without capture end it. The last button pressed or released is remembered
' so that a double-click re-docks the toolbar only for the left button, and clicking the close
' button hides the toolbar, closes and disposes the window, and notifies a tearaway owner.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win.Utilities

Namespace Infragistics.Win.UltraWinToolbars
    ''' <summary>
    ''' FloatingToolbarCaptionAreaUIElement class
    ''' </summary>
    Public Class FloatingToolbarCaptionAreaUIElement
		Inherits UIElement

#Region " Private Vars "

		''' <summary>
		''' Window that owns this caption; its Toolbar supplies the manager, text and settings read
		''' throughout, so it must be set before any other member runs.
		''' </summary>
		Private floatingToolbarWindow As FloatingToolbarWindowBase = Nothing
		''' <summary>
		''' Created lazily by CloseBtn, which also wires its click to OnClose; OnDispose unhooks
		''' that handler.
		''' </summary>
		Private _closeBtn As FloatingToolbarCloseButtonUIElement = Nothing
		''' <summary>
		''' Created lazily by QuickCustomizeElement from the toolbar's quick-customize tool and
		''' reused on later layouts.
		''' </summary>
		Private _quickCustomizeElement As QuickCustomizeToolUIElement = Nothing
		''' <summary>
		''' Buttons from the most recent mouse down or up, reduced by SaveMouseButton to the Left
		''' and Right bits; starts as no button.
		''' </summary>
		Private lastMouseUpOrDownButton As MouseButtons = CType(0, MouseButtons)

#End Region ' Private Vars

#Region " Constructors "

		Friend Sub New(ByVal parent As UIElement, ByVal floatingToolbarWindow As FloatingToolbarWindowBase)
			MyBase.New(parent)

			Me.floatingToolbarWindow = floatingToolbarWindow
		End Sub

#End Region ' Constructors

#Region " Base Class Overrides "

#Region " ChildElementArrayCapacity "
		Protected Overrides ReadOnly Property ChildElementArrayCapacity As Integer
			Get
				' Room for the close button, quick-customize element and text element that
				' PositionChildElements may add.
				Return 3
			End Get
		End Property
#End Region ' ChildElementArrayCapacity

#Region " Cursor "
		Public Overrides ReadOnly Property Cursor As Cursor
			Get
				' While a drag holds the mouse capture on this caption, the move cursor is shown.
				If ControlElement.ElementWithMouseCapture Is Me Then
					Return Cursors.SizeAll
				End If

				Return MyBase.Cursor
			End Get
		End Property
#End Region ' Cursor

#Region " InitAppearance "
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
			' Themes count only when not printing, the control allows them and the system has
			' themed controls turned on.
			Dim supportThemes As Boolean = _
				(Not ControlElement.IsPrint AndAlso _
				ControlElement.UltraControl.SupportThemes AndAlso _
				XPThemes.ThemesSupported AndAlso _
				XPThemes.AppControlsThemeThemed)

			' Each block fills a property only if it was requested and not already set, then
			' clears its request bit so later resolution does not override it.
			If CBool(requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
				' Office2000 uses the system caption color; other styles use the manager's color
				' table when there is one, else ControlDark.
				If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
					appearance.BackColor = SystemColors.ActiveCaption
				ElseIf Not (ToolbarsManager.MSColors Is Nothing) Then
					appearance.BackColor = ToolbarsManager.MSColors.FloatingToolbarCaption
				ElseIf supportThemes Then
					appearance.BackColor = SystemColors.ControlDark
				Else
					appearance.BackColor = SystemColors.ControlDark
				End If

				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If CBool(requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
				If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
					appearance.ForeColor = SystemColors.ActiveCaptionText
				ElseIf Not (ToolbarsManager.MSColors Is Nothing) Then
					appearance.ForeColor = ToolbarsManager.MSColors.FloatingToolbarCaptionText
				ElseIf ToolbarsManager.Style = ToolbarStyle.OfficeXP Then
					appearance.ForeColor = SystemColors.ControlLightLight
				ElseIf supportThemes Then
					appearance.ForeColor = ControlPaint.Light(SystemColors.ControlText)
				Else
					appearance.ForeColor = ControlPaint.Light(SystemColors.ControlText)
				End If

				requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
			End If

			If CBool(requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
				appearance.TextVAlign = VAlign.Bottom
				requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
			End If

			If CBool(requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
				appearance.TextHAlign = HAlign.Left
				requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
			End If

			' Font settings are applied whether or not they were requested.
			appearance.FontData.Bold = DefaultableBoolean.True
			appearance.FontData.Name = "Tahoma"
			appearance.FontData.SizeInPoints = 8.25F
		End Sub
#End Region ' InitAppearance

#Region " OnCaptureAborted "
		Protected Overrides Sub OnCaptureAborted()
			' If capture is lost mid-drag, the drag is ended so the manager is not left dragging
			' this toolbar.
			If ToolbarsManager.IsToolbarBeingDragged(Me.floatingToolbarWindow.Toolbar) Then
				ToolbarsManager.OnDragToolbarEnd()
			End If

			MyBase.OnCaptureAborted()
		End Sub
#End Region ' OnCaptureAborted

#Region " OnDispose "
		Protected Overrides Sub OnDispose()
			' Checks the field rather than CloseBtn, since the property would create a button just
			' to unhook it.
			If Not (Me._closeBtn Is Nothing) Then
				RemoveHandler Me._closeBtn.ElementClick, AddressOf OnClose
			End If

			MyBase.OnDispose()
		End Sub

#End Region ' OnDispose

#Region " OnDoubleClick "
		Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
			' Use a bitwise compare instead of the Flags attribute
			If (Me.lastMouseUpOrDownButton And MouseButtons.Left) = MouseButtons.Left Then
				Me.ProcessDoubleClick()
			End If
		End Sub
#End Region ' OnDoubleClick

#Region " OnMouseDown "
		Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
			' Recorded first so OnDoubleClick can check which button started this click.
			Me.SaveMouseButton(e.Button)

			' Use a bitwise compare instead of the Flags attribute
			If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
				' Capturing the mouse routes later moves and the release to this element for the
				' rest of the drag.
				captureMouseForElement = Me

				' MousePosition is in screen coordinates; the drag start point is passed to the
				' manager in the dock area's client coordinates.
				Dim screenMousePoint As Point = System.Windows.Forms.Control.MousePosition

				' Translate this into the coords of the dock area...
				screenMousePoint = Me.floatingToolbarWindow.DockArea.PointToClient(screenMousePoint)

				ToolbarsManager.OnDragToolbarBegin(Me.floatingToolbarWindow.Toolbar, screenMousePoint)

				' Returning True marks the left press as handled, so base handling is skipped.
				Return True
			End If

			Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
		End Function
#End Region ' OnMouseDown

#Region " OnMouseMove "
		Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
			If ToolbarsManager.IsToolbarBeingDragged(Me.floatingToolbarWindow.Toolbar) Then
				' A drag continues only while this element holds capture; otherwise it is ended
				' here.
				If Me Is ControlElement.ElementWithMouseCapture Then
					ToolbarsManager.OnDragToolbarMove()
				Else
					ToolbarsManager.OnDragToolbarEnd()
				End If
			End If
		End Sub
#End Region ' OnMouseMove

#Region " OnMouseUp "
		Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
			Me.SaveMouseButton(e.Button)

			' Ends any drag on release; base handling still runs afterwards.
			If ToolbarsManager.IsToolbarBeingDragged(Me.floatingToolbarWindow.Toolbar) Then
				ToolbarsManager.OnDragToolbarEnd()
			End If

			Return MyBase.OnMouseUp(e)
		End Function
#End Region ' OnMouseUp

#Region " PositionChildElements "
		Protected Overrides Sub PositionChildElements()
			' Children are rebuilt on every layout: the old collection is kept so its text element
			' can be reused, and the field is cleared so the elements added below replace the
			' previous set.
			Dim captionRect As Rectangle = Me.Rect
			Dim oldElements As UIElementsCollection = Me.ChildElements

			Me.childElementsCollection = Nothing

			' Add X button...(if not Main menu bar...)
			Dim screenRect As Rectangle

			' No close button for the main menu bar or when hiding is not allowed.
			If Not Me.floatingToolbarWindow.Toolbar.IsMainMenuBar AndAlso Me.floatingToolbarWindow.Toolbar.SettingsResolved.AllowHidingResolved Then

				' Make it square...
				'
				screenRect = captionRect

				' The button is square, one pixel shorter than the caption (two in Office2000) and
				' right-aligned; for a 16-pixel Office2000 caption it is 14x14 at Right-15 and
				' moved down by 1.
				screenRect.Height = captionRect.Height - 1

				If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
					screenRect.Height -= 1
				End If

				screenRect.Width = screenRect.Height

				screenRect.X = captionRect.Right - screenRect.Width

				If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
					screenRect.X -= 1
				End If

				' If it is less than the height of the caption area then
				' vertically center it
				If screenRect.Height < captionRect.Height Then
					' Integer division rounds down, so a one-pixel difference leaves the button at
					' the top.
					screenRect.Y += (captionRect.Height - screenRect.Height) \ 2
				End If

				Me.CloseBtn.Rect = screenRect

				' The button needs the manager before it can resolve its style, colors and image.
				Me.CloseBtn.Initialize(ToolbarsManager)

				Me.ChildElements.Add(Me.CloseBtn)

				' Shrink the rect...
				'
				captionRect.Width = screenRect.Left - captionRect.Left
			End If

			' Same square size as the close button, placed within what remains of the caption
			' after it.
			If Me.floatingToolbarWindow.Toolbar.ShowQuickCustomizeTool Then
				' Make it square...
				'
				screenRect = captionRect

				screenRect.Height = captionRect.Height - 1

				If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
					screenRect.Height -= 1
				End If

				screenRect.Width = screenRect.Height

				If screenRect.Height < captionRect.Height Then
					screenRect.Y += (captionRect.Height - screenRect.Height) \ 2
				End If

				' Office2000 puts it at the left edge and moves the text area right by its width
				' plus two; other styles put it at the right, just left of any close button.
				If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
					screenRect.X = captionRect.Left + 1

					' Chop off from the left...
					captionRect.X += screenRect.Width + 2
					captionRect.Width -= screenRect.Width + 2
				Else
					screenRect.X = captionRect.Right - screenRect.Width

					If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
						screenRect.X -= 1
					End If

					' Shrink the rect...
					'
					captionRect.Width = screenRect.Left - captionRect.Left
				End If

				Me.QuickCustomizeElement.Rect = screenRect

				Me.ChildElements.Add(Me.QuickCustomizeElement)
			End If

			' Add a text element...
			'
			Dim textElem As TextUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)

			' Reuses the text element from the previous layout when there is one, updating its
			' text, instead of creating a new one.
			If textElem Is Nothing Then
				textElem = New TextUIElement(Me, Me.floatingToolbarWindow.Toolbar.Text)
			Else
				textElem.Text = Me.floatingToolbarWindow.Toolbar.Text
			End If

			' Ampersand markers in the toolbar text are hidden rather than drawn as underlines.
			textElem.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide
			' Text is nudged down one pixel in Office2000 and up one pixel in other styles.
			If ToolbarsManager.Style = ToolbarStyle.Office2000 Then
				captionRect.Offset(0, 1)
			Else
				captionRect.Offset(0, -1)
			End If
			textElem.Rect = captionRect

			Me.ChildElements.Add(textElem)
		End Sub
#End Region ' PositionChildElements

#End Region ' Base Class Overrides

#Region " Properties "

#Region " ToolbarsManager "
		Public ReadOnly Property ToolbarsManager() As UltraToolbarsManager
			Get
				' Looked up through the window's toolbar on each access, not cached.
				Return Me.floatingToolbarWindow.Toolbar.ToolbarsManager
			End Get
		End Property
#End Region ' ToolbarsManager

#Region " CloseBtn "
		Private ReadOnly Property CloseBtn() As FloatingToolbarCloseButtonUIElement
			Get
				If Me._closeBtn Is Nothing Then
					' The click handler is attached only on creation, since later calls return the
					' existing button.
					Me._closeBtn = New FloatingToolbarCloseButtonUIElement(Me)

					AddHandler Me._closeBtn.ElementClick, AddressOf OnClose
				End If

				Return Me._closeBtn
			End Get
		End Property
#End Region ' CloseBtn

#Region " QuickCustomizeElement "
		Private ReadOnly Property QuickCustomizeElement() As QuickCustomizeToolUIElement
			Get
				If Me._quickCustomizeElement Is Nothing Then
					' Built from the toolbar's quick-customize tool and drawn active when the tool
					' says so; TryCast gives Nothing if the tool returns another element type.
					Dim tool As ToolBase = Me.floatingToolbarWindow.Toolbar.QuickCustomizeTool

					Me._quickCustomizeElement = TryCast(tool.GetToolbarUIElement(Me, Nothing, tool.DrawAsActive, False), QuickCustomizeToolUIElement)
				End If

				Return Me._quickCustomizeElement
			End Get
		End Property
#End Region ' QuickCustomizeElement

#End Region ' Properties 

#Region " Methods "

#Region " OnClose "
		Private Sub OnClose(ByVal sender As Object, ByVal e As UIElementEventArgs)
			' The toolbar is hidden before its window is closed and disposed, and is still read
			' through the window afterwards to check for a tearaway owner.
			Me.floatingToolbarWindow.Toolbar.Visible = False
			Me.floatingToolbarWindow.Close()

			Me.floatingToolbarWindow.Dispose()

			' For tearaway toolbars, the owning tearaway tool is told its toolbar was closed.
			If Me.floatingToolbarWindow.Toolbar.ToolbarType = ToolbarType.Tearaway Then
				Dim tearawayTool As TearawayToolBase = TryCast(Me.floatingToolbarWindow.Toolbar.TearawayToolOwner.UnderlyingTool, TearawayToolBase)

				If Not (tearawayTool Is Nothing) Then
					tearawayTool.OnTearawayToolbarClosed()
				End If
			End If
		End Sub
#End Region ' OnClose

#Region " SaveMouseButton "
		Private Sub SaveMouseButton(ByVal buttons As System.Windows.Forms.MouseButtons)
			' Keeps only the Left and Right bits; a press of Left with Middle records Left, and
			' Middle alone records no button.
			Me.lastMouseUpOrDownButton = CType(0, MouseButtons)

			' Use a bitwise compare instead of the Flags attribute
			If (buttons And MouseButtons.Left) = MouseButtons.Left Then
				Me.lastMouseUpOrDownButton = Me.lastMouseUpOrDownButton Or MouseButtons.Left
			End If

			' Use a bitwise compare instead of the Flags attribute
			If (buttons And MouseButtons.Right) = MouseButtons.Right Then
				Me.lastMouseUpOrDownButton = Me.lastMouseUpOrDownButton Or MouseButtons.Right
			End If
		End Sub
#End Region ' SaveMouseButton

#Region " ProcessDoubleClick "
		Friend Sub ProcessDoubleClick()
			Dim toolbar As UltraToolbar = Me.floatingToolbarWindow.Toolbar

			If Not (toolbar Is Nothing) Then
				' Outside design mode, a disabled manager or locked toolbars block double-click
				' docking, as does a docked toolbar that may not float.
				If Not ToolbarsManager.IsDesignMode Then
					If Not ToolbarsManager.Enabled OrElse ToolbarsManager.LockToolbars Then
						Return
					End If

					If toolbar.DockedPosition <> DockedPosition.Floating AndAlso Not toolbar.SettingsResolved.AllowFloatingResolved Then
						Return
					End If
				End If

				' Tries the last docked position first and a new one only if that fails;
				' ToolbarModified fires only when one of them reports a change.
				If toolbar.RestoreLastDockedPosition OrElse toolbar.SetNewDockedPosition Then
					' Notification that this toolbar's dock position has changed. 
					'
					Dim args As New ToolbarModifiedEventArgs(toolbar, ToolbarChangeType.Docked)
					ToolbarsManager.FireEvent(ToolbarEventIds.ToolbarModified, args)
				End If
			End If
		End Sub
#End Region ' ProcessDoubleClick

#End Region ' Methods

	End Class
End Namespace
