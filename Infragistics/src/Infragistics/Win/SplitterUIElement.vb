' A draggable splitter bar element that moves along one axis, chosen by its orientation flag, and
' derives its border sides, cursor and drag limits from that axis. During a drag,
' GetAdjustmentRange bounds movement by the parent element's edges and sizes the feedback bar.
' ApplyAdjustment offsets the rectangle and assigns it through the Rect setter, which works out
' the move delta and reports it through OnElementAdjusted. The parent is then invalidated so it
' repaints.
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32

Namespace Infragistics.Win

	''' <summary>
	''' SplitterUIElement base class.
	''' </summary>
	Public Class SplitterUIElement
		Inherits AdjustableUIElement

		' Overrides the default UIElement constructor
		Public Sub New(ByVal parent As UIElement, ByVal vertical As Boolean )

            ' The two flags passed to the base are always opposites, so a splitter built here
            ' enables exactly one adjustment direction, never both.
            MyBase.New(parent, vertical, Not vertical)
		End Sub

        ''' <summary>
        ''' Returns whether an element can be adjusted up and down.
        ''' </summary>
        Public Overrides Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Drawing.Point) As Boolean
            ' Returns False for points outside the element even when up/down moves are enabled, so
            ' the range and cursor logic only react over the bar itself.
            Return Me.SupportsUpDownAdjustments AndAlso Me.PointInElement(point, False)
        End Function

        ''' <summary>
        ''' Returns whether a pointNom is adjustable horizontally
        ''' </summary>
        Public Overrides Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Drawing.Point) As Boolean
            Return Me.SupportsLeftRightAdjustments AndAlso Me.PointInElement(point, False)
        End Function

		#Region "BorderStyle and BorderSides"
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				' Splitters are always raised.
                Return UIElementBorderStyle.Raised
			End Get
		End Property

		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				' A bar that moves both ways draws all four sides plus Middle, a left/right-only
				' bar draws Left and Right, and any other case, including neither flag, draws Top
				' and Bottom.
				If Me.SupportsLeftRightAdjustments = True Then
					If Me.SupportsUpDownAdjustments = True Then
						Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom Or Border3DSide.Middle
					Else
                        Return Border3DSide.Right Or Border3DSide.Left
					End If
				Else
					Return Border3DSide.Top Or Border3DSide.Bottom
				End If
			End Get
		End Property
		#End Region ' BorderStyle and BorderSides

		' Overridden method to specify adjustment range.
		' 
        Public Overrides Sub GetAdjustmentRange(ByVal point As Drawing.Point, <System.Runtime.InteropServices.OutAttribute()> ByRef range As UIElementAdjustmentRangeParams)
			' A fresh range is built each call, so the fields for a direction the point does not
			' support keep their default values.
			range = New UIElementAdjustmentRangeParams()
			Dim rectThis As System.Drawing.Rectangle = Me.Rect
			Dim rectParent As System.Drawing.Rectangle = Me.Parent.Rect
			If Me.SupportsUpDownAdjustmentsFromPoint( point) Then
				' Limits are the distances from this bar's edges to the parent's. With parent top
				' 0 and bar top 100, maxDeltaUp is -100, so upward moves are negative. With parent
				' bottom 400 and bar bottom 107, maxDeltaDown is 293.
				range.maxDeltaUp = rectParent.Top - rectThis.Top
				range.maxDeltaDown = rectParent.Bottom - rectThis.Bottom

                range.upDownAdjustmentBar.Width = rectParent.Width
                ' The feedback bar spans the parent's width and is 3 pixels thinner than the
                ' splitter, so a 7-pixel splitter gives a 4-pixel bar placed one pixel below its
                ' top.
                range.upDownAdjustmentBar.Height = rectThis.Height - 3

                range.upDownAdjustmentBar.Offset(rectParent.Left, rectThis.Top + 1)
			End If

			If Me.SupportsLeftRightAdjustmentsFromPoint( point) Then
				' These mirror the up/down limits. With parent left 0 and bar left 150,
				' maxDeltaLeft is -150.
				range.maxDeltaLeft = rectParent.Left - rectThis.Left
				range.maxDeltaRight = rectParent.Right - rectThis.Right

                range.leftRightAdjustmentBar.Height = rectParent.Height
                range.leftRightAdjustmentBar.Width = rectThis.Width - 3

                ' The drag bar is offset 1 pixel right.
                range.leftRightAdjustmentBar.Offset(rectThis.Left + 1, rectParent.Top)
			End If
		End Sub

		#Region "Adjust"

		#Region "PointInAdjustableArea"

		' Overridden to implement the default case.
		' 
		Public Overrides Function PointInAdjustableArea(ByVal point As System.Drawing.Point ) As Boolean
            ' By default the whole element area is draggable.
            Return Me.PointInElement(point, False)
		End Function

		#End Region ' PointInAdjustableArea

		#Region "Rect"

		' Overridden to support notification that the element has adjusted.
		Public Overrides Property Rect() As System.Drawing.Rectangle
			Get
				Return Me.rectValue
			End Get
			Set(ByVal value As Rectangle )
				' The delta uses the old Left and Top, read before MyBase.Rect stores the new
				' value. Moving from (10,20) to (15,20) reports (5,0), and a size-only change
				' reports (0,0).
				Dim delta As System.Drawing.Point = New System.Drawing.Point(value.Left - Me.Rect.Left, value.Top - Me.Rect.Top)
                MyBase.Rect = value
				Me.OnElementAdjusted( delta)
			End Set
		End Property

		#End Region ' Rect

		#End Region ' Adjust

		#Region "GetAdjustableCursor"
		''' <summary>
		''' Left/right is tested first, so a splitter allowing both directions shows VSplit. Nothing
		''' is returned when neither direction applies at the point.
		''' </summary>
		Public Overrides Function GetAdjustableCursor( ByVal point As System.Drawing.Point  ) As Cursor
			If Me.SupportsLeftRightAdjustmentsFromPoint( point) Then
				Return System.Windows.Forms.Cursors.VSplit
			End If
			If Me.SupportsUpDownAdjustmentsFromPoint( point) Then
				Return System.Windows.Forms.Cursors.HSplit
			End If
			Return Nothing
		End Function
		#End Region ' GetAdjustableCursor

		#Region "ApplyAdjustment"
		Public Overrides Sub ApplyAdjustment(ByVal delta As System.Drawing.Point )
			Dim newRect As  System.Drawing.Rectangle = Me.Rect
			' Only the location moves; the size stays the same.
			newRect.Offset( delta)
			' Going through the Rect setter raises OnElementAdjusted with the delta.
			Me.Rect = newRect
			' Repaints the parent so the area the bar left behind is redrawn.
			Me.Parent.Invalidate( False)
		End Sub
		#End Region ' ApplyAdjustment

		#Region "InitAppearance"
		Protected Overrides Sub InitAppearance( ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags )

			' When the masked flags equal &H1, the back color is filled with the system control
			' color and its bit is cleared from requestedProps, marking it as supplied. Other
			' requested properties are left for later resolution.
			If &H1 = (requestedProps And AppearancePropFlags.BackColor) Then
				appearance.BackColor = SystemColors.Control
				requestedProps = requestedProps And Not AppearancePropFlags.BackColor
			End If

		End Sub
        #End Region ' InitAppearance

        ''' <summary>
        ''' Overridable so subclasses can report another value. With the 3-pixel reduction in
        ''' GetAdjustmentRange, this thickness gives a 4-pixel drag bar.
        ''' </summary>
        Public Overridable ReadOnly Property DefaultThickness() As Integer
            Get
                Return 7
            End Get
        End Property

    End Class ' SplitterUIElement

End Namespace
