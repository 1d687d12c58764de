Option Strict On
Option Explicit On

Imports Infragistics.Win.UltraWinTabbedMdi
Imports System
Imports System.Collections
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports System.Diagnostics

Namespace Infragistics.Win.UltraWinTabbedMdi

	''' <summary>
	''' UI element for the <see cref="SplitterBarControl"/>.
	''' </summary>
	Partial Public Class SplitterControlUIElement
		Inherits ControlUIElementBase
		Implements System.Windows.Forms.IMessageFilter

		''' <summary>
		''' Called by SplitterBarControl to create its ui element.
		''' </summary>
		Public Sub New( ByVal splitterBarControl As SplitterBarControl )
			Me.New( splitterBarControl, CType( splitterBarControl, IUltraControl ) )
		End Sub

		Public Sub New( ByVal splitterBarControl As SplitterBarControl, ByVal ultraControl As IUltraControl )
			MyBase.New( splitterBarControl, ultraControl )
		End Sub

		''' <summary>
		''' Styles that use two-tone shadow pens get segmented 3D drawing around crossings.
		''' Single-colour styles get segmented plain lines. Anything else draws whole borders with
		''' the crossings clipped out.
		''' </summary>
		Protected Overrides Sub DrawBorders( ByRef drawParams As UIElementDrawParams )
			If Me.SplitterControl.HasIntersections Then
				Select Case Me.BorderStyle
					Case Infragistics.Win.UIElementBorderStyle.Etched, _
						 Infragistics.Win.UIElementBorderStyle.Inset, _
						 Infragistics.Win.UIElementBorderStyle.InsetSoft, _
						 Infragistics.Win.UIElementBorderStyle.Raised, _
						 Infragistics.Win.UIElementBorderStyle.RaisedSoft

						Me.DrawComplexSplitterBorders( drawParams )

					Case Infragistics.Win.UIElementBorderStyle.Dashed, _
						 Infragistics.Win.UIElementBorderStyle.Dotted, _
						 Infragistics.Win.UIElementBorderStyle.Solid

						Me.DrawSimpleIntersectedSplitterBorders( drawParams )

					Case Else
						Me.DrawSimpleSplitterBorders( drawParams )

				End Select

			Else
				Me.DrawSimpleSplitterBorders( drawParams )

			End If

		End Sub 'DrawBorders


		''' <summary>
		''' While dragging, this shows the cursor supplied by the last SplitterMove handler.
		''' Returning Nothing otherwise leaves the cursor to the base class.
		''' </summary>
		Public Overrides Function GetAdjustableCursor( ByVal point As Point ) As Cursor
			If Me.dragging AndAlso Not Me.lastDragCursor Is Nothing Then
				Return Me.lastDragCursor
			End If

			Return Nothing
		End Function

		''' <summary>
		''' The getter reads the base value only when there is no SplitterBarControl. Otherwise the
		''' value the setter stores is not used.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				If Not Me.SplitterControl Is Nothing Then
					Return Me.SplitterControl.BorderStyle
				End If

				Return MyBase.BorderStyle
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				' With SuppressLeadingEdge, only the far edge is drawn: right for a vertical bar,
				' bottom for a horizontal one.
				If Me.SplitterControl.SuppressLeadingEdge Then
					If Me.IsVertical Then
						Return Border3DSide.Right
					End If

					Return Border3DSide.Bottom
				End If

				If Me.IsVertical Then
					Return Border3DSide.Left Or Border3DSide.Right
				End If

				Return Border3DSide.Top Or Border3DSide.Bottom
			End Get
		End Property


		Public Overrides ReadOnly Property Adjustable() As Boolean
			Get
				Return Me.Enabled
			End Get
		End Property

		Public Overrides Function PointInAdjustableArea( ByVal point As Point ) As Boolean
			' The whole element counts as the grab area, not just its edges.
			Return Me.Rect.Contains( point )
		End Function

		Protected Overrides Function OnMouseDown( ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement ) As Boolean
			' Capture is claimed only when InitiateDrag accepts a left-button press. Otherwise the
			' base class handles the press.
			If e.Button = System.Windows.Forms.MouseButtons.Left AndAlso _
				Me.InitiateDrag( New Point( e.X, e.Y ), False ) Then

				captureMouseForElement = Me
				Return True
			End If

			Return MyBase.OnMouseDown( e, adjustableArea, captureMouseForElement )
		End Function

		Protected Overrides Sub OnCaptureAborted()
			MyBase.OnCaptureAborted()
			' Losing capture ends any active drag as cancelled, so the outline is erased and
			' SplitterDragged reports a cancellation.
			Me.ProcessEndDrag( True )
		End Sub

		Protected Overrides Sub OnMouseMove( ByVal e As System.Windows.Forms.MouseEventArgs )
			' Moves are tracked only while this element holds the capture.
			If Me.HasCapture Then
				Me.ProcessDragPoint( New Point( e.X, e.Y ) )
			End If

			MyBase.OnMouseMove( e )
		End Sub

		Protected Overrides Function OnMouseUp( ByVal e As System.Windows.Forms.MouseEventArgs ) As Boolean
			If Me.dragging Then
				Me.ProcessEndDrag( False )
			End If

			Return MyBase.OnMouseUp( e )
		End Function

		Protected Overrides Sub InitAppearance( ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags )
			' The control resolves the appearance first. The cursor is then taken from
			' CurrentSplitterCursor and its flag cleared, so the base class does not overwrite it.
			Me.SplitterControl.ResolveAppearance( appearance, requestedProps )

			If Utilities.ShouldSetAppearanceProperty( appearance, requestedProps, Infragistics.Win.AppearancePropFlags.Cursor ) Then
				appearance.Cursor = SplitterControl.CurrentSplitterCursor
				requestedProps = requestedProps And Not Infragistics.Win.AppearancePropFlags.Cursor
			End If

			MyBase.InitAppearance( appearance, requestedProps )
		End Sub

#Region "Properties / Event Handlers"

		Public ReadOnly Property SplitterControl() As SplitterBarControl
			Get
				' Returns Nothing when the control is not a SplitterBarControl. Most members here
				' use it without checking.
				Return TryCast( Me.Control, SplitterBarControl )
			End Get
		End Property

		Friend ReadOnly Property IsDragging() As Boolean
			Get
				Return Me.dragging
			End Get
		End Property

#End Region

#Region "Private Implementation"

		Private lastDragCursor As Cursor = Nothing
		''' <summary>
		''' This is the screen rectangle currently drawn as the outline. Rectangle.Empty means
		''' nothing is drawn.
		''' </summary>
		Private lastDragRect As Rectangle = Rectangle.Empty
		Private dragging As Boolean = False
		Private offset As Point = Point.Empty
		''' <summary>
		''' Held in screen coordinates. It suppresses repeated moves and is reported as the end
		''' point.
		''' </summary>
		Private lastPoint As Point = Point.Empty
		Private startPoint As Point = Point.Empty

		''' <summary>
		''' This flag makes hooking and unhooking idempotent, so the filter is never added twice.
		''' </summary>
		Private messageFilterAdded As Boolean = False
		Private Sub HookMessageFilter()
			If Me.messageFilterAdded Then
				Return
			End If

			Try
				Dim sp As New SecurityPermission( SecurityPermissionFlag.UnmanagedCode )
				' If a SecurityException occurs, the flag stays False and the drag continues
				' without the keyboard filter, so Escape does not cancel it.
				sp.Assert()

				Utilities.AddMessageFilter( Me )
				Me.messageFilterAdded = True
			Catch e As System.Security.SecurityException
				Debug.Assert( False, e.Message + ChrW( 13 ) + ChrW( 10 ) + e.StackTrace )
			End Try
		End Sub

		Private Sub UnhookMessageFilter()
			If Not Me.messageFilterAdded Then
				Return
			End If

			Try
				Dim sp As New SecurityPermission( SecurityPermissionFlag.UnmanagedCode )
				sp.Assert()

				Utilities.RemoveMessageFilter( Me )
				' The flag is cleared only after removal succeeds, so a failed removal can be
				' retried.
				Me.messageFilterAdded = False
			Catch e As System.Security.SecurityException
				Debug.Assert( False, e.Message + ChrW( 13 ) + ChrW( 10 ) + e.StackTrace )
			End Try
		End Sub

		Private Sub ProcessDragPoint( ByVal clientPt As Point )
			Dim screenPt As Point = Me.Control.PointToScreen( clientPt )

			' A repeated move to the same screen point raises no event and redraws nothing.
			If screenPt = Me.lastPoint Then
				Return
			End If

			' Convert to main form rectangle.
			Dim dragRect As Rectangle = Me.Control.RectangleToScreen( Me.Rect )
			If Me.IsVertical Then
				' Only the axis across the bar moves. For example, a bar at screen X 300 with
				' offset X 2 and the mouse at client X 12 puts the outline at X 310.
				dragRect.X += clientPt.X - Me.offset.X
			Else
				dragRect.Y += clientPt.Y - Me.offset.Y
			End If

			' Handlers may replace SplitRectangle and DragCursor, so the outline drawn is the
			' handler's rectangle rather than dragRect.
			Dim args As New SplitterMoveEventArgs( dragRect, screenPt, Me.startPoint )
			Me.SplitterControl.InvokeEvent( SplitterBarEventIds.SplitterMove, args )

			Me.lastDragCursor = args.DragCursor

			' Invert the screen rectangle.
			Me.InvertScreenRect( args.SplitRectangle )
			' Updated after drawing, so the next move is compared against the point just
			' processed.
			Me.lastPoint = screenPt
		End Sub

		''' <summary>
		''' Runs at most once per drag. Escape, mouse-up and capture loss can all reach it.
		''' </summary>
		Private Sub ProcessEndDrag( ByVal cancelled As Boolean )
			If ( Not Me.dragging ) Then
				Return
			End If

			' Cleared first, so a second call, such as EndDrag followed by capture loss, returns
			' early and the event fires only once.
			Me.dragging = False

			' Unhooked before SplitterDragged is raised, so keys pressed inside handlers are no
			' longer swallowed.
			Me.UnhookMessageFilter()

			Me.lastDragCursor = Nothing

			' Undraw last ghosted rectangle.
			Me.InvertScreenRect( Rectangle.Empty )

			' Reports the last processed move point, not the position of the mouse-up.
			Dim args As New SplitterDraggedEventArgs( Me.lastPoint, Me.startPoint, cancelled )
			Me.SplitterControl.InvokeEvent( SplitterBarEventIds.SplitterDragged, args )
		End Sub

		Private Sub InvertScreenRect( ByVal screenRect As Rectangle )
			' An unchanged rectangle is left alone, because drawing it again would erase it.
			If screenRect = Me.lastDragRect Then
				Return
			End If

			If Not Me.lastDragRect.IsEmpty Then
				' Drawing the same reversible frame twice restores the screen, so the previous
				' outline is drawn again to remove it.
				NativeWindowMethods.FillReversibleFrame( Me.lastDragRect )
			End If

			' A zero width or height counts as nothing to draw, even at a non-zero location.
			If screenRect.Size.IsEmpty Then
				Me.lastDragRect = Rectangle.Empty
			Else
				NativeWindowMethods.FillReversibleFrame( screenRect )
				Me.lastDragRect = screenRect
			End If
		End Sub

		Private ReadOnly Property IsVertical() As Boolean
			Get
				Return Me.SplitterControl.Orientation = System.Windows.Forms.Orientation.Vertical
			End Get
		End Property

		''' <summary>
		''' Draws simple splitter borders which are ignorant of any intersections.
		''' </summary>
		''' <param name="drawParams"></param>
		Private Sub DrawSimpleSplitterBorders( ByRef drawParams As UIElementDrawParams )
			Dim clip As Region = Nothing
			Dim style As UIElementBorderStyle = Me.BorderStyle

			' Crossings are excluded from the clip so border lines do not run through them. The
			' original clip is restored and disposed in Finally.
			If Me.SplitterControl.HasIntersections Then
				' Remove the intersection rectangles from the drawing by
				' excluding them from the clipping region.
				clip = drawParams.Graphics.Clip

				For Each intersection As Rectangle In Me.SplitterControl.IntersectionList
					drawParams.Graphics.ExcludeClip( intersection )
				Next
			End If

			Try
				Dim borderArea As Rectangle = Me.Rect
				If Me.IsVertical Then
					' Extended 2 pixels past both ends along the bar. For example, a vertical bar
					' at Y 0 with height 100 becomes Y -2 with height 104, so the side lines reach
					' through both ends.
					borderArea.Inflate( 0, 2 )
				Else
					borderArea.Inflate( 2, 0 )
				End If

				drawParams.DrawBorders( style, Me.BorderSides, borderArea )
			Finally
				If Not clip Is Nothing Then
					drawParams.Graphics.Clip = clip
					clip.Dispose()
				End If
			End Try
		End Sub

		''' <summary>
		''' Renders the appropriate splitter border for simple borders (<see cref="UIElementBorderStyle.Dashed"/>, <see cref="UIElementBorderStyle.Dotted"/>, and <see cref="UIElementBorderStyle.Solid"/>) when intersections exist.
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note:</b> Because the "simple" border styles (<see cref="UIElementBorderStyle.Dashed"/>, <see cref="UIElementBorderStyle.Dotted"/>, and <see cref="UIElementBorderStyle.Solid"/>) can only specify a single color, we cannot draw drop shadows on the intersected areas.</p>
		''' </remarks>
		''' <param name="drawParams">Parameters that describe everything necessary to know how to draw the control.</param>
		Private Sub DrawSimpleIntersectedSplitterBorders( ByRef drawParams As UIElementDrawParams )
			Dim intersections As Rectangle() = Nothing
			If Me.SplitterControl.HasIntersections Then
				' Only reached from DrawBorders when HasIntersections is True, so the array is set
				' before the sort below.
				intersections = CType( Me.SplitterControl.IntersectionList.ToArray( GetType( Rectangle ) ), Rectangle() )
			End If

			' Sort the rectangles by co-ordinates to aid in drawing below.
			Array.Sort( intersections, New RectangleComparer )

			' Get the border color.  If it's empty, use the foreground color instead.
			Dim borderColor As Color = drawParams.AppearanceData.BorderColor
			If borderColor.IsEmpty Then
				borderColor = drawParams.AppearanceData.ForeColor
			End If

			Dim g As Graphics = drawParams.Graphics
			Dim borderLine As Pen
			Dim borderArea As Rectangle

			borderArea = Me.Rect
			Dim vertical As Boolean = Me.SplitterControl.Orientation = System.Windows.Forms.Orientation.Vertical

			Select Case Me.BorderStyle
				Case Infragistics.Win.UIElementBorderStyle.Dotted
					borderLine = drawParams.GetPen( DrawCache.PenType.Dotted, borderColor )

				Case Infragistics.Win.UIElementBorderStyle.Dashed
					borderLine = drawParams.GetPen( DrawCache.PenType.Dashed, borderColor )

				Case Infragistics.Win.UIElementBorderStyle.Solid
					borderLine = drawParams.GetPen( DrawCache.PenType.Solid, borderColor )

				Case Else
					' If we got here lets just return
					Return

			End Select

			' We have to compare each intersection against the rects
			' on the left and top, and then the right and bottom.
			For i As Integer = 0 To 1
				' Pass 0 draws the near edge (left or top) and pass 1 the far edge. Each pass
				' starts again from the whole bar.
				Dim remainingArea As Rectangle = borderArea
				' This is the coordinate of the edge across the bar. Only crossings flush with
				' this edge cut it.
				Dim splitterStart As Integer = If( vertical, If( i = 0, remainingArea.Left, remainingArea.Right ), If( i = 0, remainingArea.Top, remainingArea.Bottom ) )

				' Relies on the X-then-Y sort, so crossings are met in order along the bar and
				' each segment ends at the next crossing.
				For Each intersection As Rectangle In intersections
					Dim intersectionStart As Integer = If( vertical, If( i = 0, intersection.Left, intersection.Right ), If( i = 0, intersection.Top, intersection.Bottom ) )
					If intersectionStart = splitterStart Then
						' Now we need to draw part of the border.
						Dim partOfBorder As Rectangle = remainingArea

						' We want the part of the border between the current remaining
						' rect and the intersection.
						If vertical Then
							' For a bar spanning Y 0 to 100 with a crossing at Y 40 of height 4,
							' the segment height is 40 and the remainder starts at Y 44 with
							' height 56.
							partOfBorder.Height = intersection.Top - remainingArea.Top

							' Adjust the remaining rectangle.
							remainingArea.Height -= partOfBorder.Height + intersection.Height
							remainingArea.Y = intersection.Bottom

						Else
							partOfBorder.Width = intersection.Left - remainingArea.Left

							' Adjust the remaining rectangle.
							remainingArea.Width -= partOfBorder.Width + intersection.Width
							remainingArea.X = intersection.Right

						End If

						DrawBorderLineHelper( g, partOfBorder, borderLine, Nothing, i = 0, vertical )
					End If
				Next

				' This is the tail after the last crossing. When no crossing touches this edge, it
				' is the full bar length.
				DrawBorderLineHelper( g, remainingArea, borderLine, Nothing, i = 0, vertical )
			Next

		End Sub

		''' <summary>
		''' Renders the appropriate splitter border for complex border styles (<see cref="UIElementBorderStyle.Etched"/>, <see cref="UIElementBorderStyle.Inset"/>, <see cref="UIElementBorderStyle.InsetSoft"/>, <see cref="UIElementBorderStyle.Raised"/>, and <see cref="UIElementBorderStyle.RaisedSoft"/>) when intersections exist.
		''' </summary>
		''' <remarks>
		''' <p class="note"><b>Note:</b> Complex border styles have drop shadows and specifically allow for the edges at the intersections to be removed, if necessary.</p>
		''' </remarks>
		''' <param name="drawParams">Parameters that describe everything necessary to know how to draw the control.</param>
		Private Sub DrawComplexSplitterBorders( ByRef drawParams As UIElementDrawParams )
			Dim intersections As Rectangle() = Nothing

			If Me.SplitterControl.HasIntersections Then
				intersections = CType( Me.SplitterControl.IntersectionList.ToArray( GetType( Rectangle ) ), Rectangle() )
			End If

			' Sort the rectangles by top-left(x, y) co-ordinates to aid in
			' drawing below.
			Array.Sort( intersections, New RectangleComparer )

			' Get the 3D border base color.  If it's empty, use the background color instead.
			Dim borderColorBase As Color = drawParams.AppearanceData.BorderColor3DBase
			If borderColorBase.IsEmpty Then
				borderColorBase = drawParams.AppearanceData.BackColor
			End If

			Dim g As Graphics = drawParams.Graphics
			Dim darkPen As Pen
			Dim lightLightPen As Pen
			Dim darkDarkPen As Pen
			Dim lightPen As Pen

			Dim outerLeftTopPen As Pen = Nothing
			Dim outerRightBottomPen As Pen = Nothing
			Dim innerLeftTopPen As Pen = Nothing
			Dim innerRightBottomPen As Pen = Nothing

			' The system control colour uses the system pen types. Any other base colour derives
			' its shades from itself, with darkDark equal to dark and light equal to lightLight.
			If borderColorBase = SystemColors.Control Then
				darkPen = drawParams.GetPen( DrawCache.PenType.ControlDark, borderColorBase )
				lightLightPen = drawParams.GetPen( DrawCache.PenType.ControlLightLight, borderColorBase )
				darkDarkPen = drawParams.GetPen( DrawCache.PenType.ControlDarkDark, borderColorBase )
				lightPen = drawParams.GetPen( DrawCache.PenType.ControlLight, borderColorBase )
			Else
				darkPen = drawParams.GetPen( DrawCache.PenType.Dark, borderColorBase )
				lightLightPen = drawParams.GetPen( DrawCache.PenType.LightLight, borderColorBase )
				darkDarkPen = drawParams.GetPen( DrawCache.PenType.Dark, borderColorBase )
				lightPen = drawParams.GetPen( DrawCache.PenType.LightLight, borderColorBase )
			End If

			' We have to compare each intersection against the rects
			' on the left and top, and then the right and bottom.
			Dim borderArea As Rectangle = Me.Rect
			Dim vertical As Boolean = Me.SplitterControl.Orientation = System.Windows.Forms.Orientation.Vertical

			' The soft styles leave both inner pens Nothing, so one line per edge is drawn. The
			' other styles set both inner pens.
			Select Case Me.BorderStyle
				Case Infragistics.Win.UIElementBorderStyle.Etched
					outerLeftTopPen = darkPen
					outerRightBottomPen = lightLightPen
					innerLeftTopPen = lightLightPen
					innerRightBottomPen = darkPen

				Case Infragistics.Win.UIElementBorderStyle.Inset
					outerLeftTopPen = darkPen
					outerRightBottomPen = lightLightPen
					innerLeftTopPen = darkDarkPen
					innerRightBottomPen = lightPen

				Case Infragistics.Win.UIElementBorderStyle.InsetSoft
					outerLeftTopPen = darkPen
					outerRightBottomPen = lightLightPen

				Case Infragistics.Win.UIElementBorderStyle.Raised
					outerLeftTopPen = lightPen
					outerRightBottomPen = darkDarkPen
					innerLeftTopPen = lightLightPen
					innerRightBottomPen = darkPen

				Case Infragistics.Win.UIElementBorderStyle.RaisedSoft
					outerLeftTopPen = lightLightPen
					outerRightBottomPen = darkPen

				Case Else
					' If we got here lets just return
					Return
			End Select

			For i As Integer = 0 To 1
				Dim remainingArea As Rectangle = borderArea
				Dim splitterStart As Integer = If( vertical, If( i = 0, remainingArea.Left, remainingArea.Right ), If( i = 0, remainingArea.Top, remainingArea.Bottom ) )

				For Each intersection As Rectangle In intersections
					Dim intersectionStart As Integer = If( vertical, If( i = 0, intersection.Left, intersection.Right ), If( i = 0, intersection.Top, intersection.Bottom ) )
					If intersectionStart = splitterStart Then
						' Now we need to draw part of the border.
						Dim partOfBorder As Rectangle = remainingArea

						' We want the part of the border between the current remaining
						' rect and the intersection.
						If vertical Then
							partOfBorder.Height = intersection.Top - remainingArea.Top

							' Adjust the remaining rectangle.
							remainingArea.Height -= partOfBorder.Height + intersection.Height
							remainingArea.Y = intersection.Bottom
						Else
							partOfBorder.Width = intersection.Left - remainingArea.Left

							' Adjust the remaining rectangle.
							remainingArea.Width -= partOfBorder.Width + intersection.Width
							remainingArea.X = intersection.Right
						End If

						DrawBorderLineHelper( g, partOfBorder, If( i = 0, outerLeftTopPen, outerRightBottomPen ), If( i = 0, innerLeftTopPen, innerRightBottomPen ), i = 0, vertical )
					End If
				Next

				DrawBorderLineHelper( g, remainingArea, If( i = 0, outerLeftTopPen, outerRightBottomPen ), If( i = 0, innerLeftTopPen, innerRightBottomPen ), i = 0, vertical )
			Next

			' Now draw the corners of the splitter
			For Each intersection As Rectangle In intersections
				' A single crossing can need up to four corners, tested separately against the
				' bar's near and far edges.
				If ( vertical AndAlso intersection.Left = borderArea.Left ) OrElse ( Not vertical AndAlso intersection.Top = borderArea.Top ) Then
					DrawCornerHelper( g, Corners.TopLeft, intersection, outerLeftTopPen, innerLeftTopPen, outerRightBottomPen, innerRightBottomPen )
				End If

				If ( vertical AndAlso intersection.Right = borderArea.Right ) OrElse ( Not vertical AndAlso intersection.Bottom = borderArea.Bottom ) Then
					DrawCornerHelper( g, Corners.BottomRight, intersection, outerLeftTopPen, innerLeftTopPen, outerRightBottomPen, innerRightBottomPen )
				End If

				If ( vertical AndAlso intersection.Left = borderArea.Left ) OrElse ( Not vertical AndAlso intersection.Bottom = borderArea.Bottom ) Then
					DrawCornerHelper( g, Corners.BottomLeft, intersection, outerLeftTopPen, innerLeftTopPen, outerRightBottomPen, innerRightBottomPen )
				End If

				If ( vertical AndAlso intersection.Right = borderArea.Right ) OrElse ( Not vertical AndAlso intersection.Top = borderArea.Top ) Then
					DrawCornerHelper( g, Corners.TopRight, intersection, outerLeftTopPen, innerLeftTopPen, outerRightBottomPen, innerRightBottomPen )
				End If
			Next
		End Sub

		''' <summary>
		''' Helper method for drawing a corner of the splitter bar when intersections exist.
		''' </summary>
		''' <param name="g">The <see cref="System.Drawing.Graphics"/> object to draw on.</param>
		''' <param name="corner">The particular corner to draw.</param>
		''' <param name="intersection">The intersection rectangle which will be used to calculate where edges should reside.</param>
		''' <param name="outerLeftTopPen">The outer edge pen to use for the left and top borders.</param>
		''' <param name="innerLeftTopPen">The optional inner edge (shadow) pen to use for the left and top borders.  Can be null or <b>Nothing</b>.</param>
		''' <param name="outerRightBottomPen">The outer edge pen to use for the right and bottom borders.</param>
		''' <param name="innerRightBottomPen">The optional inner edge (shadow) pen to use for the right and bottom borders.  Can be null or <b>Nothing</b>.</param>
		''' <remarks>
		''' <p class="note">
		''' <b>Note:</b> This method is very specific to drawing a corner of a splitter.  If you know nothing about splitters or splitter intersections, you probably shouldn't be calling this method.
		''' </p>
		''' </remarks>
		Private Sub DrawCornerHelper( ByVal g As Graphics, ByVal corner As Corners, _
			ByVal intersection As Rectangle, _
			ByVal outerLeftTopPen As Pen, _
			ByVal innerLeftTopPen As Pen, _
			ByVal outerRightBottomPen As Pen, _
			ByVal innerRightBottomPen As Pen )

			' Each block tests its own flag, so a combined Corners value draws several corners.
			If ( corner And Corners.TopLeft ) = Corners.TopLeft Then
				g.DrawLine( outerLeftTopPen, _
					intersection.X - 1, intersection.Top, _
					intersection.X, intersection.Top )
				If Not innerLeftTopPen Is Nothing Then
					g.DrawLine( innerLeftTopPen, _
						intersection.X + 1, intersection.Top - 1, _
						intersection.X + 1, intersection.Top )
					g.DrawLine( innerLeftTopPen, _
						intersection.X, intersection.Top + 1, _
						intersection.X + 1, intersection.Top + 1 )
				End If
			End If

			If ( corner And Corners.BottomRight ) = Corners.BottomRight Then
				g.DrawLine( outerRightBottomPen, _
					intersection.Right - 1, intersection.Bottom - 1, _
					intersection.Right, intersection.Bottom - 1 )
				If Not innerRightBottomPen Is Nothing Then
					g.DrawLine( innerRightBottomPen, _
						 intersection.Right - 2, intersection.Bottom - 1, _
						 intersection.Right - 2, intersection.Bottom )
					g.DrawLine( innerRightBottomPen, _
						 intersection.Right - 2, intersection.Bottom - 2, _
						 intersection.Right - 1, intersection.Bottom - 2 )
				End If
			End If

			If ( corner And Corners.BottomLeft ) = Corners.BottomLeft Then
				g.DrawLine( outerLeftTopPen, _
					  intersection.X, intersection.Bottom - 1, _
					  intersection.X, intersection.Bottom )
				If Not innerRightBottomPen Is Nothing Then
					g.DrawLine( innerRightBottomPen, _
						intersection.X - 1, intersection.Bottom - 2, _
						intersection.X, intersection.Bottom - 2 )
					g.DrawLine( innerLeftTopPen, _
						intersection.X + 1, intersection.Bottom - 2, _
						intersection.X + 1, intersection.Bottom - 1 )
				End If

			End If

			If ( corner And Corners.TopRight ) = Corners.TopRight Then
				g.DrawLine( outerLeftTopPen, _
					intersection.Right - 1, intersection.Top, _
					intersection.Right, intersection.Top )
				If Not innerRightBottomPen Is Nothing Then
					g.DrawLine( innerLeftTopPen, _
						intersection.Right - 2, intersection.Top + 1, _
						intersection.Right, intersection.Top + 1 )
					g.DrawLine( innerRightBottomPen, _
						intersection.Right - 2, intersection.Top - 1, _
						intersection.Right - 2, intersection.Top )
				End If
			End If
		End Sub

		''' <summary>
		''' Helper method for drawing pieces of the border lines when intersections exist.
		''' </summary>
		''' <param name="g">The <see cref="System.Drawing.Graphics"/> object to draw on.</param>
		''' <param name="lineRect">The rectangle describing the area of a border which is not intersected.</param>
		''' <param name="outerPen">The outer edge pen to use.</param>
		''' <param name="innerPen">The optional inner edge (shadow) pen to use.  Can be null or <b>Nothing</b>.</param>
		''' <param name="near">Whether this rectangle is for a near (left or top) edge, or far (right or bottom) edge.</param>
		''' <param name="vertical">The orientation of the splitter bar, vertical or horizontal.  Since orientation is relative to the bar, and a vertical bar will appear to the user as to be dividing areas side-by-side.</param>
		''' <remarks>
		''' <p class="note">
		''' <b>Note:</b> This method is very specific to drawing borders for a splitter.  If you know nothing about splitters or splitter intersections, you probably shouldn't be calling this method.
		''' </p>
		''' </remarks>
		Private Shared Sub DrawBorderLineHelper( ByVal g As Graphics, _
			ByVal lineRect As Rectangle, _
			ByVal outerPen As Pen, _
			ByVal innerPen As Pen, _
			ByVal near As Boolean, _
			ByVal vertical As Boolean )

			Dim pt1 As Point = lineRect.Location
			' Right and Bottom lie one pixel past the rectangle, so pt2 is its last pixel inside.
			Dim pt2 As New Point( lineRect.Right - 1, lineRect.Bottom - 1 )

			' If we're adjusting the horizontal lines and 
			' we're at the near end, accommodate the vertical 
			' line at the near end of the control. Otherwise, 
			' if we are at the far end, we will also need to
			' accommodate the near vertical lines because the
			' line lengths are now reduced.
			If vertical AndAlso near Then
				' The line collapses onto one edge: the near column or row for near edges, the far
				' one otherwise.
				pt2.X = pt1.X

			ElseIf vertical AndAlso Not near Then
				pt1.X = pt2.X

			ElseIf Not vertical AndAlso near Then
				pt2.Y = pt1.Y

			Else
				pt1.Y = pt2.Y

			End If

			g.DrawLine( outerPen, pt1, pt2 )

			If Not innerPen Is Nothing Then
				If vertical Then
					' The inner line sits one pixel inward from the outer line. For example, the
					' far edge of a bar at X 10 with width 4 has its outer line at X 13 and its
					' inner line at X 12.
					pt2.X = pt1.X + If( near, 1, -1 )
					pt1.X = pt2.X
				Else
					pt2.Y = pt1.Y + If( near, 1, -1 )
					pt1.Y = pt2.Y
				End If

				g.DrawLine( innerPen, pt1, pt2 )
			End If
		End Sub

#End Region

#Region "Helper Class"

		''' <summary>
		''' Orders rectangles by X, then Y. Identical positions compare equal.
		''' </summary>
		Private Class RectangleComparer
			Implements IComparer

			Private Function Compare( ByVal x As Object, ByVal y As Object ) As Integer Implements IComparer.Compare
				Dim r1 As Rectangle = CType( x, Rectangle )
				Dim r2 As Rectangle = CType( y, Rectangle )

				If r1.X < r2.X Then
					Return -1
				End If

				If r1.X > r2.X Then
					Return 1
				End If

				If r1.Y < r2.Y Then
					Return -1
				End If

				If r1.Y > r2.Y Then
					Return 1
				End If

				Return 0
			End Function
		End Class

#End Region

#Region "Implement IMessageFilter"

		''' <summary>
		''' Filters out keyboard messages entered while the splitter bar is being dragged
		''' </summary>
		''' <param name="m">The window message to preprocess.</param>
		''' <returns>True if the message has been handled (consumed), false otherwise.</returns>
		Private Function PreFilterMessage( ByRef m As System.Windows.Forms.Message ) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage
			' Outside a drag, every message passes through unfiltered.
			If Not Me.dragging Then
				Return False
			End If

			Select Case m.Msg
				Case NativeWindowMethods.WmKeyDown
					' The only keyboard message we look for is pressing the escape key, all
					' other keyboard messages we eat.
					If m.WParam.ToInt32() = NativeWindowMethods.VkEscape Then
						' EndDrag cancels the drag and also releases the capture.
						Me.EndDrag( True )
					End If

					Return True

				' Key-up, character and system-key messages are swallowed too, so no keystroke
				' reaches a control during the drag.
				Case &H101 To NativeWindowMethods.WmKeyLast
					Return True
			End Select

			Return False
		End Function

#End Region

		Friend Sub StartDrag( ByVal pt As Point )
			' The incoming point is in screen coordinates. InitiateDrag takes client coordinates.
			Dim clientPt As Point = Me.Control.PointToClient( pt )

			If Me.InitiateDrag( clientPt, True ) Then
				Me.CaptureMouseForElement( Me )
			End If
		End Sub

		Friend Sub EndDrag( ByVal cancel As Boolean )
			' shut down any drawn ghosting
			Me.ProcessEndDrag( cancel )

			' ProcessEndDrag does nothing when no drag is active, but capture is still released
			' here.
			If Me.HasCapture Then
				Me.ControlElement.TerminateCapture()
			End If
		End Sub

	End Class
End Namespace
