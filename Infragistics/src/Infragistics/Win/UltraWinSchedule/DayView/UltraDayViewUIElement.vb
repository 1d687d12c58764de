Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule.DayView

	''' <summary>
    ''' UIElement for a schedule control.
    ''' </summary>
    Public Class UltraDayViewUIElement
        Inherits ControlUIElementBase

        ''' <summary>
		''' Constructor.
		''' </summary>
		''' <param name="dayView">UltraDayView instance</param>
		Public Sub New(ByVal dayView As UltraDayView)
			MyBase.New(dayView, dayView)
		End Sub

		
		''' <summary>
		''' Returns the BorderStyle.
		''' </summary>
		Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
			Get
				Dim retValue As UIElementBorderStyle = Me.UltraDayView.BorderStyle

				' Convert UIElementBorderStyle.Default to none border style.
				' 
				If UIElementBorderStyle.Default = retValue Then
					' With no border style chosen, the control draws no border.
					retValue = UIElementBorderStyle.None
				End If

				Return retValue
			End Get
		End Property

		''' <summary>
		''' Overridden. Returns the border sides. Default implementation returns 3D border sides
		''' which include left, top, right and bottom.
		''' </summary>
		Public Overrides ReadOnly Property BorderSides() As Border3DSide
			Get
				Return Border3DSide.All
			End Get
		End Property

		''' <summary>
		''' Overridden. Returns the initial value for the ChildElementsCollection capacity.
		''' </summary>
		Protected Overrides ReadOnly Property ChildElementArrayCapacity() As Integer
			Get
				' Capacity hint only; PositionChildElements adds at most two children.
				Return 6
			End Get
		End Property

		
		''' <summary>
		''' Resolves the back and fore colors.
		''' </summary>
		Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
			Dim dayView As UltraDayView = Me.DayView
			If dayView.HasAppearance Then
				dayView.Appearance.MergeData(appearance, requestedProps)
			End If

			' After the view's Appearance, the control's own BackColor and ForeColor fill whatever
			' is still unset.
			If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
				appearance.BackColor = Me.Control.BackColor
				requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
			End If

			If 0 <> (requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
				appearance.ForeColor = Me.Control.ForeColor
				requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
			End If
		End Sub

		''' <summary>
		''' Control current state
		''' </summary>
		''' <remarks>This property is only used by KeyAction system. Returns the CurrentState property value on the UltraDayView.</remarks>
		Protected Overrides ReadOnly Property CurrentState() As Long
			Get
				Return CType(Me.UltraDayView.CurrentState, Long)
			End Get
		End Property

		''' <summary>
		''' KeyActionMappings collection
		''' </summary>
		''' <remarks>This property is only used by KeyAction system. Returns the KeyActionMappings property value on the UltraDayView.</remarks>
		Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
			Get
				Return Me.DayView.KeyActionMappings
			End Get
		End Property

		''' <summary>
		''' Processes actionCode
		''' </summary>
		''' <remarks>This method is only used by KeyAction system. Invokes PerformAction method on the UltraDayView to process the action.</remarks>
		Protected Overrides Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
			Return Me.UltraDayView.PerformKeyAction(CType(actionCode, UltraDayViewAction), shift, control)
		End Function

		''' <summary>
		''' Returns true if this UIElement or any one of its parent UIElement
		''' is derived from PrintUIElementBase.
		''' </summary>
		Public Overrides ReadOnly Property IsPrint() As Boolean
			Get
				Return CType(Me.Control, UltraScheduleControlBase).IsPrint
			End Get
		End Property

		''' <summary>
		''' Returns the PrintColorMode.
		''' </summary>
		Public Overrides ReadOnly Property PrintColorMode() As ColorRenderMode
			Get
				Dim scb As UltraScheduleControlBase = CType(Me.Control, UltraScheduleControlBase)
				If Not scb.PrintDocument Is Nothing Then
					Return scb.PrintDocument.PrintColorStyle
				End If
				Return MyBase.PrintColorMode
			End Get
		End Property

		
		''' <summary>
		''' Overrides the base implementation such that it doesn't fill the rect with
		''' back color.
		''' </summary>
		Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
			' The back color is filled here only for Dashed and Dotted borders.
			Select Case Me.BorderStyle
				Case UIElementBorderStyle.Dashed, UIElementBorderStyle.Dotted
					MyBase.DrawBackColor(drawParams)
				Case Else
					' Do nothing so the elements can be rendered on top of the main back ground
					' element and ourself can draw the back color from there.
			End Select
		End Sub

		''' <summary>
		''' Overridden. No-op, so we don't draw this UIElement.
		''' </summary>
		Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
		End Sub

		' We need to make sure we give focus to the UltraDayView when we get a mouse down
		' on the day view area.
		' 
		''' <summary>
		''' Gives focus to the UltraDayView control if it doesn't already have the focus.
		''' </summary>
		Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
			Dim dayView As UltraDayView = Me.DayView
			If dayView.Enabled AndAlso Not dayView.ContainsFocus Then
				' Any exception from the permission assert or from Focus is swallowed, so a failed
				' focus never interrupts the mouse down. False is returned either way.
				Try
                    Dim perm As System.Security.Permissions.UIPermission = Nothing
                    ' The UI permission is asserted only when the control's type passes the
                    ' HasSamePublicKey check.
                    If Infragistics.Shared.DisposableObject.HasSamePublicKey(dayView.GetType()) Then
                        perm = New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)
                        perm.Assert()
                    End If
                    dayView.Focus()
                Catch
                End Try
			End If

			Return False
		End Function

		''' <summary>
		''' Positions the child elements
		''' </summary>
		Protected Overrides Sub PositionChildElements()
			Dim dayView As UltraDayView = Me.DayView

			Dim earlierChildElements As UIElementsCollection = Me.ChildElements
			Me.childElementsCollection = Nothing

			' create the main element 
			'
			Dim calendarRect As Rectangle = Me.RectInsideBorders

			' The main element always leaves ScrollBarWidth free on the right, whether or not the
			' scroll bar is shown.
			calendarRect.Width -= dayView.ScrollBarWidth

			Dim mainUIElement As MainUIElement = CType(UIElement.ExtractExistingElement(earlierChildElements, GetType(MainUIElement), True), MainUIElement)
			If mainUIElement Is Nothing Then
				mainUIElement = New MainUIElement(Me)
			End If

			mainUIElement.Rect = calendarRect
			Me.ChildElements.Add(mainUIElement)

			' create a scrollBarUIElements if necessary
			' 
			dayView.ConfigureTimeSlotScrollBar()

			' Checked only after ConfigureTimeSlotScrollBar has run for this layout.
			If Me.UltraDayView.NeedTimeSlotScrollBar Then
				Dim verticalScrollBarUIElement As ScrollBarUIElement = CType(UIElement.ExtractExistingElement(earlierChildElements, GetType(ScrollBarUIElement), True), ScrollBarUIElement)

				If verticalScrollBarUIElement Is Nothing Then
					verticalScrollBarUIElement = New ScrollBarUIElement(Me, Me.UltraDayView.TimeSlotScrollBar)
				End If

				calendarRect = Me.RectInsideBorders

				' The scroll bar takes the rightmost ScrollBarWidth pixels and stops
				' ColumnGroupScrollBarHeight above the bottom. For a 500 × 300 inner area with
				' both values at 17, it sits at X 483 and measures 17 × 283.
				calendarRect.X = calendarRect.Right - dayView.ScrollBarWidth
				calendarRect.Width = dayView.ScrollBarWidth
				calendarRect.Height -= dayView.ColumnGroupScrollBarHeight

				verticalScrollBarUIElement.Rect = calendarRect
				Me.ChildElements.Add(verticalScrollBarUIElement)
			End If

		End Sub
        ''' <summary>
        ''' UltraDayView property
        ''' </summary>
        Public ReadOnly Property UltraDayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

        ''' <summary>
        ''' Returns the same control as UltraDayView.
        ''' </summary>
        Friend ReadOnly Property DayView() As UltraDayView
            Get
                Return CType(Me.Control, UltraDayView)
            End Get
        End Property

    End Class
End Namespace
