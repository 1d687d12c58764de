' Lays out the drop-down calendar: a month area at the top sized from the combo's size info,
' previous and next scroll buttons inside the month header, and a date button area below the
' month. The scroll buttons are added only when the combo shows them and both month dimensions are
' positive, and the date area only when it is visible and non-empty. Appearance and border style
' come from the combo, reached through the owning control, while the drop-down control supplies
' the bounds. On each layout the previous child collection is kept aside so existing scroll
' buttons and the date area are reused rather than recreated.
Imports System.Drawing

Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    ''' <summary>
    ''' Calendar combo UI element that aggregates the DateButtonArea.
    ''' </summary>
    Public Class UltraCalendarDropDownUIElement
        Inherits ControlUIElementBase


        ''' <summary>
        ''' Created once and kept for the element's life; only its rectangle changes between
        ''' layouts.
        ''' </summary>
        Private monthArea As UltraWinSchedule.MonthViewMulti.MonthAreaUIElement = Nothing

#Region " Constructor "

        ''' <summary>
        ''' Initializes a new <see cref="UltraCalendarDropDownUIElement"/>
        ''' </summary>
        ''' <param name="containingControl">The owning <see cref="UltraCalendarDropDownControl"/></param>
        ''' <param name="owningControl">The owning <see cref="UltraCalendarCombo"/></param>
        Public Sub New(ByVal containingControl As UltraCalendarDropDownControl, ByVal owningControl As IUltraControl)
            MyBase.New(containingControl, owningControl)
        End Sub

#End Region

#Region " Properties "

        Private ReadOnly Property CalendarCombo() As UltraCalendarCombo
            Get
                Return CType(Me.UltraControl, UltraCalendarCombo)
            End Get
        End Property

        Private ReadOnly Property DropDownControl() As UltraCalendarDropDownControl
            Get
                Return CType(Me.Control, UltraCalendarDropDownControl)
            End Get
        End Property

#End Region ' Properties

#Region " Overrides "

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.CalendarCombo.BorderStyleDropDownResolved
            End Get
        End Property
        Protected Overrides Sub InitAppearance(ByRef Appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.CalendarCombo.ResolveCalendarAppearance(Appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            ' The old collection is held so ExtractScrollElement and ExtractExistingElement can
            ' reuse its elements after the collection is detached below.
            Dim oldElements As UIElementsCollection = Me.ChildElements

            ' Ensure that the elements collection will not be initialized and destroyed when we
            ' clear the child elements collection.
            Me.ChildElementsCollection = Nothing

            ' Create the month element.
            If Me.monthArea Is Nothing Then
                Me.monthArea = New Win.UltraWinSchedule.MonthViewMulti.MonthAreaUIElement(Me)
            End If

            Dim sizeInfo = Me.CalendarCombo.ComboMonthSizeInfo

            ' The element is forced to the drop-down control's current width and height, keeping
            ' its X and Y, before the inner bounds are read.
            If Me.Rect.Width <> Me.Control.Bounds.Width OrElse _
                Me.Rect.Height <> Me.Control.Bounds.Height Then
                Me.Rect = New Rectangle(Me.Rect.X, _
                    Me.Rect.Y, _
                    Me.Control.Bounds.Width, _
                    Me.Control.Bounds.Height)
            End If

            ' Calculate the available space for the element.
            Dim bounds As Rectangle = Me.RectInsideBorders

            ' Size the month element using the total calendar size.
            ' 
            Dim monthRect As New Rectangle
            ' The month area starts at the top-left of the inner bounds with the full calendar
            ' size; bounds then shrinks from the top by that height, leaving the space below for
            ' the date button area.
            monthRect = New Rectangle(bounds.Location, sizeInfo.TotalCalendarSize)

            '' Adjust the remaining space to account for the month element.
            bounds.Height -= monthRect.Height
            bounds.Y += monthRect.Height


            Me.monthArea.Rect = monthRect
            Me.ChildElements.Add(Me.monthArea)

            ' Position the buttons
            If Me.CalendarCombo.ScrollButtonsVisible AndAlso _
                Me.CalendarCombo.MonthDimensionsResolved.Width > 0 AndAlso _
                Me.CalendarCombo.MonthDimensionsResolved.Height > 0 Then

                Dim monthBounds As Rectangle = Me.monthArea.RectInsideBorders
                Dim margins As Size = sizeInfo.MonthHeaderPadding
                ' Half the header border width by integer division, so a 3-pixel border yields 1.
                Dim borderWidth As Integer = sizeInfo.BorderWidth(Me.CalendarCombo.BorderStyleMonthHeaderResolved, False).Width \ 2

                Dim buttonSize As Integer = sizeInfo.ScrollButtonSize.Width

                ' Both buttons share the same top and square size; prev is inset from the left
                ' edge and next from the right. Example: month bounds from X 0 to 200, margin
                ' width 4, half-border 1, button size 16: prev starts at X 5 and next at X 200 - 1
                ' - 4 - 16 = 179.
                Dim prevRect As New Rectangle(monthBounds.Left + margins.Width + borderWidth, _
                    monthBounds.Top + margins.Height + borderWidth, _
                    buttonSize, _
                    buttonSize)
                Dim nextRect As New Rectangle(monthBounds.Right - borderWidth - margins.Width - buttonSize, _
                    monthBounds.Top + borderWidth + margins.Height, _
                    buttonSize, _
                    buttonSize)
                Dim element As Win.UltraWinSchedule.MonthViewMulti.MonthScrollButtonUIElement

                element = UltraCalendarDropDownUIElement.ExtractScrollElement(ScrollButton.Left, oldElements)
                If element Is Nothing Then
                    element = New Win.UltraWinSchedule.MonthViewMulti.MonthScrollButtonUIElement(Me, ScrollButton.Left)
                End If

                ' Enabled is re-read from the combo on every layout, so a reused button picks up
                ' the combo's current answer.
                element.Enabled = Me.CalendarCombo.CanScroll(ScrollButton.Left)
                element.Rect = prevRect
                Me.ChildElements.Add(element)

                element = UltraCalendarDropDownUIElement.ExtractScrollElement(ScrollButton.Right, oldElements)
                If element Is Nothing Then
                    element = New Win.UltraWinSchedule.MonthViewMulti.MonthScrollButtonUIElement(Me, ScrollButton.Right)
                End If
                element.Enabled = Me.CalendarCombo.CanScroll(ScrollButton.Right)
                element.Rect = nextRect
                Me.ChildElements.Add(element)
            End If

            ' When the date area is hidden, the layout ends after the month and its buttons.
            If Not Me.CalendarCombo.DateButtonAreaVisible Then
                Return
            End If

            Dim dateSpacing As Size = sizeInfo.DateButtonAreaSpacing
            ' The date area is placed at the top-left of the remaining space, inset by the
            ' spacing, with its size taken from size info rather than from the remaining bounds.
            Dim dateLoc As New Point(bounds.Location.X + dateSpacing.Width, bounds.Location.Y + dateSpacing.Height)
            bounds = New Rectangle(dateLoc, sizeInfo.DateButtonAreaSize)

            ' A date area with zero width or height is not added.
            If (bounds.Height = 0 OrElse bounds.Width = 0) Then
                Return
            End If

            Dim dateArea As Win.UltraWinSchedule.CalendarCombo.DateButtonAreaUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(Win.UltraWinSchedule.CalendarCombo.DateButtonAreaUIElement), True), _
                Win.UltraWinSchedule.CalendarCombo.DateButtonAreaUIElement)

            If dateArea Is Nothing Then
                dateArea = New Win.UltraWinSchedule.CalendarCombo.DateButtonAreaUIElement(Me)

            End If

            dateArea.Rect = bounds
            Me.ChildElements.Add(dateArea)

        End Sub

        ''' <summary>
        ''' Returns the first old element whose ScrollButton context equals the direction, cast to a
        ''' month scroll button; Nothing when none matches, so the caller creates a new one. The
        ''' match relies on the context value, not on the element's type.
        ''' </summary>
        Private Shared Function ExtractScrollElement(ByVal buttonDirection As ScrollButton, ByVal oldElements As UIElementsCollection) As Win.UltraWinSchedule.MonthViewMulti.MonthScrollButtonUIElement
            For Each element As UIElement In oldElements
                If buttonDirection.Equals(element.GetContext(GetType(ScrollButton))) Then
                    Return CType(element, Win.UltraWinSchedule.MonthViewMulti.MonthScrollButtonUIElement)
                End If
            Next

            Return Nothing
        End Function

#End Region ' Overrides

    End Class
End Namespace
