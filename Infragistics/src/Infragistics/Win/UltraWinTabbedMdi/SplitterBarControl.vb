' A splitter bar control that draws itself through a lazily built splitter UI element and hands
' drag handling to that element, raising SplitterDragging, SplitterMove and SplitterDragged
' through the control's event list. An owning IUltraControl, if given, is passed to the element
' and decides painting: its updating state suppresses drawing and its alpha blend mode is used.
' Appearance is resolved in layers: an external callback, then the control's own Appearance, then
' system-colour defaults. The resize cursor is loaded from an embedded resource for the current
' orientation and released when the orientation changes or the control is disposed.
Imports System.Drawing.Design
Imports System.ComponentModel
Imports System.IO
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinTabbedMdi

	<ToolboxItem(False), DefaultEvent("SplitterMove"), DefaultProperty("Orientation")> _
	Public Class SplitterBarControl
		Inherits UltraControlBase
		Implements Infragistics.Win.Layout.ILayoutItem

		''' <summary>
		''' Double-click detection is off and UserMouse is on, so mouse input is left to the
		''' control's own processing; ResizeRedraw repaints the whole bar on resize, and Selectable
		''' off keeps it from taking focus.
		''' </summary>
		Public Sub New()
			MyBase.New()

			Me.SetStyle(ControlStyles.StandardDoubleClick, False)
			Me.SetStyle(ControlStyles.UserMouse, True)
			Me.SetStyle(ControlStyles.ResizeRedraw, True)
			Me.SetStyle(ControlStyles.Selectable, False)
		End Sub

		''' <summary>
		''' The owner is stored before the UI element exists, so the element created later by
		''' ControlUIElement receives it.
		''' </summary>
		Public Sub New(ByVal ultraControl As IUltraControl)
			Me.New()

			Me.ultraControl = ultraControl
		End Sub

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property IsDragging() As Boolean
			Get
				' Reads the field, not the ControlUIElement property, so asking whether a drag is
				' active never creates the element; before it exists the answer is False.
				If Nothing Is Me._controlUIElement Then
					Return False
				End If

				Return Me._controlUIElement.IsDragging
			End Get
		End Property

		<LocalizedCategory("LC_Behavior"), DefaultValue(System.Windows.Forms.Orientation.Vertical), LocalizedDescription("LD_SplitterBarControl_P_Orientation")> _
		Public Property Orientation() As Orientation
			Get
				Return Me._orientation
			End Get
			Set(ByVal value As Orientation)
				' Setting the current value returns before validation, so the cursor is not
				' released and no change notification is sent.
				If Me._orientation = value Then
					Return
				End If

				If Not [Enum].IsDefined(GetType(System.Windows.Forms.Orientation), value) Then
					Throw New InvalidEnumArgumentException( _
						SR.GetString(Nothing, "LE_V2_Exception_8"), _
						CType(value, Integer), _
						GetType(System.Windows.Forms.Orientation))
				End If

				Me._orientation = value

				' Releases the cached cursor so the next CurrentSplitterCursor read loads the one
				' for the new orientation.
				Me.DestroyCursor()

				Me.NotifyPropChange(SplitterBarPropertyIds.Orientation)
			End Set
		End Property

		<LocalizedCategory("LC_Appearance"), DefaultValue(UIElementBorderStyle.Default), LocalizedDescription("LD_SplitterBarControl_P_BorderStyle")> _
		Public Property BorderStyle() As UIElementBorderStyle
			Get
				Return Me._borderStyle
			End Get
			Set(ByVal value As UIElementBorderStyle)
				If Me._borderStyle = value Then
					Return
				End If

				If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
					Throw New InvalidEnumArgumentException( _
						SR.GetString(Nothing, "LE_V2_Exception_8"), _
						CType(value, Integer), _
						GetType(UIElementBorderStyle))
				End If

				Me._borderStyle = value

				' Child elements are marked dirty so they are rebuilt with the new border style.
				Me.DirtyChildElements()

				Me.NotifyPropChange(SplitterBarPropertyIds.BorderStyle)
			End Set
		End Property

		Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
			Get
				' Created on first use; the owner-aware constructor is chosen only when an owner
				' was supplied at construction.
				If Nothing Is Me._controlUIElement Then
					If Not Nothing Is Me.ultraControl Then
						Me._controlUIElement = New SplitterControlUIElement(Me, Me.ultraControl)
					Else
						Me._controlUIElement = New SplitterControlUIElement(Me)
					End If
				End If

				Return Me._controlUIElement
			End Get
		End Property

		<LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_SplitterBarControl_P_Appearance"), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
		Public Property Appearance() As AppearanceBase
			Get
				' The holder is created on first read and hooked to the cached change handler, so
				' edits to the returned appearance are reported through OnSubObjectPropChanged.
				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Return Me.appearanceHolder.Appearance
			End Get
			Set(ByVal value As AppearanceBase)
				' Assigning the appearance already held is ignored, which avoids a redundant
				' change notification.
				If Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance AndAlso value Is Me.appearanceHolder.Appearance Then Return

				If Me.appearanceHolder Is Nothing Then
					Me.appearanceHolder = New AppearanceHolder
					AddHandler Me.appearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
				End If

				Me.appearanceHolder.Appearance = value

				Me.NotifyPropChange(SplitterBarPropertyIds.Appearance)
			End Set
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public ReadOnly Property HasAppearance() As Boolean
			Get
				Return Not Me.appearanceHolder Is Nothing AndAlso Me.appearanceHolder.HasAppearance
			End Get
		End Property

		Protected Function ShouldSerializeAppearance() As Boolean
			' Serialized only when the holder has data worth saving and is not tied to a
			' collection.
			Return Me.HasAppearance AndAlso Me.appearanceHolder.ShouldSerialize() AndAlso Nothing Is Me.appearanceHolder.Collection
		End Function

		<EditorBrowsable(EditorBrowsableState.Advanced)> _
		Public Sub ResetAppearance()
			If Me.HasAppearance Then
				Me.appearanceHolder.Reset()
				Me.NotifyPropChange(SplitterBarPropertyIds.Appearance)
			End If
		End Sub

		Protected ReadOnly Property SubObjectPropChangeHandler() As Infragistics.Shared.SubObjectPropChangeEventHandler
			Get
				' Cached so the same delegate instance is used every time it is attached to the
				' holder.
				If Me._subObjectPropChangeHandler Is Nothing Then
					Me._subObjectPropChangeHandler = New Infragistics.Shared.SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
				End If

				Return Me._subObjectPropChangeHandler
			End Get
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Property ResolveAppearanceCallback() As ResolveAppearanceCallback
			Get
				Return Me._resolveAppearanceCallback
			End Get
			Set(ByVal Value As ResolveAppearanceCallback)
				Me._resolveAppearanceCallback = Value
			End Set
		End Property

		Friend ReadOnly Property CurrentSplitterCursor() As System.Windows.Forms.Cursor
			Get
				' Vertical bars get the east-west cursor and horizontal bars the north-south one;
				' the resource stream stays in a field and is closed with the cursor in
				' DestroyCursor.
				If Me.currentCursor Is Nothing Then
					Dim anchor As Type = GetType(UltraTabbedMdiManager)
					Dim resourceName As String

					If Me.Orientation = System.Windows.Forms.Orientation.Vertical Then
						resourceName = "CursorSplitEW.cur"
					Else
						resourceName = "CursorSplitNS.cur"
					End If

					Me.cursorStream = anchor.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, resourceName)
					Me.currentCursor = New System.Windows.Forms.Cursor(Me.cursorStream)
				End If

				Return Me.currentCursor
			End Get
		End Property

		Friend Property SuppressLeadingEdge() As Boolean
			Get
				Return Me._suppressLeadingEdge
			End Get
			Set(ByVal value As Boolean)
				Me._suppressLeadingEdge = value
			End Set
		End Property

		Friend ReadOnly Property IntersectionList() As ArrayList
			Get
				' Created with room for three rectangles on first use; HasIntersections reads the
				' field directly so checking does not allocate the list.
				If Me._intersectionList Is Nothing Then
					Me._intersectionList = New ArrayList(3)
				End If

				Return Me._intersectionList
			End Get
		End Property

		Friend ReadOnly Property HasIntersections() As Boolean
			Get
				Return Not Me._intersectionList Is Nothing AndAlso Me._intersectionList.Count > 0
			End Get
		End Property

		Private Sub DirtyChildElements()
			If Not Nothing Is Me._controlUIElement Then
				' Passes whether the window handle exists, so the element can tell if an on-screen
				' refresh is possible.
				Me._controlUIElement.DirtyChildElements(Me.IsHandleCreated)
			End If
		End Sub

		Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As Infragistics.Shared.PropChangeInfo)
			' Only changes coming from the holder's root appearance are handled; the repaint is
			' requested only when a handle exists, while the notification is forwarded either way.
			If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceHolder.RootAppearance Then
				If Me.IsHandleCreated Then
					Me.Invalidate()
				End If

				Me.NotifyPropChange(SplitterBarPropertyIds.Appearance, propChangeInfo)
			End If
		End Sub

		Public Sub StartDrag()
			' Uses the current screen mouse position as the drag start point.
			Me.StartDrag(Control.MousePosition)
		End Sub

		Public Sub StartDrag(ByVal point As Point)
			' Uses the field, so a drag cannot start before the UI element has been created,
			' typically by painting.
			If Nothing Is Me._controlUIElement Then
				Return
			End If

			Me._controlUIElement.StartDrag(point)
		End Sub

		Public Sub EndDrag(ByVal cancel As Boolean)
			If Nothing Is Me._controlUIElement Then
				Return
			End If

			Me._controlUIElement.EndDrag(cancel)
		End Sub

		Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			' The callback sees the request first; the early returns stop once requestedProps has
			' become zero.
			If Not Me.ResolveAppearanceCallback Is Nothing Then
				Me.ResolveAppearanceCallback.Invoke(appData, requestedProps)
			End If

			If requestedProps = CType(0, AppearancePropFlags) Then Return

			If Me.HasAppearance Then Me.Appearance.MergeData(appData, requestedProps)

			If requestedProps = CType(0, AppearancePropFlags) Then Return

			' Defaults are applied in order because the border colours derive from BackColor: with
			' BackColor and BorderColor still unresolved, BackColor becomes SystemColors.Control,
			' then BorderColor becomes DrawUtility.Dark of that colour, and both flags are
			' cleared.
			If Utilities.ShouldSetAppearanceProperty(appData, requestedProps, AppearancePropFlags.BackColor) Then
				appData.BackColor = System.Drawing.SystemColors.Control

				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

			If Utilities.ShouldSetAppearanceProperty(appData, requestedProps, AppearancePropFlags.BorderColor3DBase) Then
				appData.BorderColor3DBase = appData.BackColor

				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor3DBase
			End If

			If Utilities.ShouldSetAppearanceProperty(appData, requestedProps, AppearancePropFlags.BorderColor) Then
				appData.BorderColor = DrawUtility.Dark(appData.BackColor)

				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
			End If
		End Sub

		Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
			' Nothing is drawn while this control or, below, its owner is in an update batch.
			If Me.IsUpdating Then
				Return
			End If

			' Only an owner that is a component control manager or an UltraControlBase takes over
			' painting; any other owner falls through to the base paint.
			If Not Me.ultraControl Is Nothing Then
				Dim mgr As UltraComponentControlManagerBase = TryCast(Me.ultraControl, UltraComponentControlManagerBase)
				Dim uctrl As UltraControlBase = TryCast(Me.ultraControl, UltraControlBase)

				If Not mgr Is Nothing OrElse Not uctrl Is Nothing Then
					If (Not mgr Is Nothing AndAlso mgr.IsUpdating) OrElse (Not uctrl Is Nothing AndAlso uctrl.IsUpdating) Then
						Return
					End If

					' The owner's alpha blend mode is used in place of this control's own.
					Dim blendMode As AlphaBlendMode = If(Not mgr Is Nothing, mgr.AlphaBlendMode, uctrl.AlphaBlendMode)

					' The last argument tells the element whether the DoubleBuffer style is off.
					Me.ControlUIElement.Draw(pe.Graphics, pe.ClipRectangle, Not Me.GetStyle(ControlStyles.DoubleBuffer), blendMode)

					Return
				End If
			End If

			MyBase.OnPaint(pe)
		End Sub

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				' An active drag is cancelled before teardown so it does not outlive the control.
				If Me.IsDragging Then
					Me.EndDrag(True)
				End If

				Me.DestroyCursor()
			End If

			MyBase.Dispose(disposing)
		End Sub

		Private Sub DestroyCursor()
			' The cursor is disposed before its source stream is closed; both fields are cleared
			' so a later read reloads them.
			If Me.currentCursor IsNot Nothing Then
				Me.currentCursor.Dispose()

				Me.currentCursor = Nothing
			End If

			If Me.cursorStream IsNot Nothing Then
				Me.cursorStream.Close()

				Me.cursorStream = Nothing
			End If
		End Sub

		Friend Sub RemoveIntersections()
			' The whole control is invalidated, not just the stored areas, before the list is
			' emptied.
			If Me.HasIntersections Then
				Invalidate()

				Me.IntersectionList.Clear()
			End If
		End Sub

		Friend Sub AddIntersection(ByVal siblingSplitterRect As Rectangle)
			' Intersection happens in parent coordinates and is then shifted into client
			' coordinates: Bounds (100,0,4,300) and sibling (0,150,400,4) give (100,150,4,4),
			' which becomes (0,150,4,4).
			Dim rect As Rectangle = Rectangle.Intersect(siblingSplitterRect, Me.Bounds)
			rect.Offset(-Me.Left, -Me.Top)

			Me.IntersectionList.Add(rect)

			Me.Invalidate(rect)
		End Sub

		<LocalizedCategory("LC_Action"), LocalizedDescription("LD_SplitterBarControl_E_SplitterDragging")> _
		Public Custom Event SplitterDragging As CancelEventHandler
			AddHandler(ByVal value As CancelEventHandler)
				Me.Events.AddHandler(EventSplitterDragging, value)
			End AddHandler
			RemoveHandler(ByVal value As CancelEventHandler)
				Me.Events.RemoveHandler(EventSplitterDragging, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As CancelEventArgs)
				' The handler is looked up in the Events list by the shared key object, and the
				' caller's sender is passed through.
				Dim eventHandler As CancelEventHandler = DirectCast(Me.Events.Item(EventSplitterDragging), CancelEventHandler)

				If Not eventHandler Is Nothing Then eventHandler.Invoke(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Action"), LocalizedDescription("LD_SplitterBarControl_E_SplitterDragged")> _
		Public Custom Event SplitterDragged As SplitterDraggedEventHandler
			AddHandler(ByVal value As SplitterDraggedEventHandler)
				Me.Events.AddHandler(EventSplitterDragged, value)
			End AddHandler
			RemoveHandler(ByVal value As SplitterDraggedEventHandler)
				Me.Events.RemoveHandler(EventSplitterDragged, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As SplitterDraggedEventArgs)
				Dim eventHandler As SplitterDraggedEventHandler = DirectCast(Me.Events.Item(EventSplitterDragged), SplitterDraggedEventHandler)

				If Not eventHandler Is Nothing Then eventHandler.Invoke(sender, e)
			End RaiseEvent
		End Event

		<LocalizedCategory("LC_Action"), LocalizedDescription("LD_SplitterBarControl_E_SplitterMove")> _
		Public Custom Event SplitterMove As SplitterMoveEventHandler
			AddHandler(ByVal value As SplitterMoveEventHandler)
				Me.Events.AddHandler(EventSplitterMove, value)
			End AddHandler
			RemoveHandler(ByVal value As SplitterMoveEventHandler)
				Me.Events.RemoveHandler(EventSplitterMove, value)
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As SplitterMoveEventArgs)
				Dim eventHandler As SplitterMoveEventHandler = DirectCast(Me.Events.Item(EventSplitterMove), SplitterMoveEventHandler)

				If Not eventHandler Is Nothing Then eventHandler.Invoke(sender, e)
			End RaiseEvent
		End Event

		Protected Overridable Sub OnSplitterDragging(ByVal e As CancelEventArgs)
			' Passing Nothing is rejected; through InvokeEvent this also happens when the
			' arguments are of the wrong type, since TryCast yields Nothing.
			If e Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_31"))
			End If

			Dim eventHandler As CancelEventHandler = DirectCast(Me.Events.Item(EventSplitterDragging), CancelEventHandler)

			If Not eventHandler Is Nothing Then eventHandler.Invoke(Me, e)
		End Sub

		Protected Overridable Sub OnSplitterDragged(ByVal e As SplitterDraggedEventArgs)
			If e Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_32"))
			End If

			Dim eventHandler As SplitterDraggedEventHandler = DirectCast(Me.Events.Item(EventSplitterDragged), SplitterDraggedEventHandler)

			If Not eventHandler Is Nothing Then eventHandler.Invoke(Me, e)
		End Sub

		Protected Overridable Sub OnSplitterMove(ByVal e As SplitterMoveEventArgs)
			If e Is Nothing Then
				Throw New ArgumentNullException(SR.GetString(Nothing, "LE_V2_Exception_30"), SR.GetString(Nothing, "LE_V2_Exception_32"))
			End If

			Dim eventHandler As SplitterMoveEventHandler = DirectCast(Me.Events.Item(EventSplitterMove), SplitterMoveEventHandler)

			If Not eventHandler Is Nothing Then eventHandler.Invoke(Me, e)
		End Sub

		Friend Sub InvokeEvent(ByVal eventId As SplitterBarEventIds, ByVal e As EventArgs)
			' Event ids that match no case are ignored.
			Select Case eventId
				Case SplitterBarEventIds.SplitterDragged
					Me.OnSplitterDragged(TryCast(e, SplitterDraggedEventArgs))

				Case SplitterBarEventIds.SplitterMove
					Me.OnSplitterMove(TryCast(e, SplitterMoveEventArgs))

				Case SplitterBarEventIds.SplitterDragging
					Me.OnSplitterDragging(TryCast(e, CancelEventArgs))
			End Select
		End Sub

		Private ReadOnly Property ILayoutItem_IsVisible() As Boolean Implements Infragistics.Win.Layout.ILayoutItem.IsVisible
			Get
				' Reports the bar to the layout as not visible, with empty minimum and preferred
				' sizes.
				Return False
			End Get
		End Property

		Private ReadOnly Property ILayoutItem_MinimumSize() As System.Drawing.Size Implements Infragistics.Win.Layout.ILayoutItem.MinimumSize
			Get
				Return System.Drawing.Size.Empty
			End Get
		End Property

		Private ReadOnly Property ILayoutItem_PreferredSize() As System.Drawing.Size Implements Infragistics.Win.Layout.ILayoutItem.PreferredSize
			Get
				Return System.Drawing.Size.Empty
			End Get
		End Property

		Private Const OrientationDefault As System.Windows.Forms.Orientation = System.Windows.Forms.Orientation.Vertical

		''' <summary>
		''' Optional owner given at construction; it shapes the UI element and takes over painting
		''' decisions.
		''' </summary>
		Private ultraControl As IUltraControl = Nothing
		Private appearanceHolder As AppearanceHolder = Nothing
		Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
		Private _orientation As System.Windows.Forms.Orientation = OrientationDefault
		''' <summary>
		''' Built lazily by ControlUIElement; drag members do nothing until it exists.
		''' </summary>
		Private _controlUIElement As SplitterControlUIElement = Nothing
		Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing
		Private _resolveAppearanceCallback As ResolveAppearanceCallback = Nothing
		''' <summary>
		''' Source stream for currentCursor, kept open while the cursor exists and closed in
		''' DestroyCursor.
		''' </summary>
		Private cursorStream As Stream = Nothing
		Private currentCursor As System.Windows.Forms.Cursor = Nothing
		Private _suppressLeadingEdge As Boolean = False
		''' <summary>
		''' Rectangles in client coordinates added by AddIntersection and cleared by
		''' RemoveIntersections.
		''' </summary>
		Private _intersectionList As ArrayList = Nothing

		''' <summary>
		''' Shared identity keys for the Events list, one for each splitter event.
		''' </summary>
		Private Shared ReadOnly EventSplitterDragging As New Object()
		Private Shared ReadOnly EventSplitterDragged As New Object()
		Private Shared ReadOnly EventSplitterMove As New Object()
	End Class

End Namespace
