' Lays out the root element of the multi-month calendar control: one month area child, sized and
' aligned according to the calendar border settings, and, when scroll buttons are visible, a left
' and a right scroll button. Appearance, border style, key mappings, state and key actions are all
' forwarded to the owning UltraMonthViewMulti, so this element keeps no settings of its own.
' PositionChildElements rebuilds the child list on every layout. It reuses the month area held in
' a field and any earlier scroll button elements found among the previous children. In
' UseMonthDimensions mode it first verifies the month area so it can anchor the buttons to the
' month header elements.
#Region "Imports"
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports Infragistics.Win.UltraWinSchedule
Imports Infragistics.Shared

#End Region ' Imports

#Region "Disabled Member Warnings"
#End Region ' Disabled Member Warnings

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

    Public Class UltraMonthViewMultiUIElement

        Inherits ControlUIElementBase

#Region "Member Variables"

        ' MonthArea UIElement.
        Private monthArea As MonthAreaUIElement = Nothing

#End Region ' Member Variables

#Region "Constructor"

        ''' <summary>
        ''' The same control is passed for both base arguments, and the UltraMonthViewMulti property
        ''' reads it back through UltraControl, so that cast matches what was given here.
        ''' </summary>
        Public Sub New(ByVal ultraMonthViewMulti As UltraMonthViewMulti)

            MyBase.New(ultraMonthViewMulti, ultraMonthViewMulti)

        End Sub

#End Region 'New

#Region "Properties"

#Region "UltraMonthViewMulti"

        Public ReadOnly Property UltraMonthViewMulti() As UltraMonthViewMulti
            Get
                Return CType(MyBase.UltraControl, UltraMonthViewMulti)
            End Get
        End Property

#End Region ' UltraMonthViewMulti

#Region "BorderStyle"

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.UltraMonthViewMulti.BorderStyleResolved
            End Get
        End Property

#End Region ' BorderStyle

#End Region ' Properties

#Region "Methods"

#Region "Overridden"

#Region "InitAppearance"

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags)

            ' Must be called first since it resets appearance
            Me.UltraMonthViewMulti.ResolveCalendarAppearance(appearance, requestedProps, False)

            MyBase.InitAppearance(appearance, requestedProps)

        End Sub

#End Region ' InitAppearance

#Region "PositionChildElements"

        Protected Overrides Sub PositionChildElements()

            ' The previous children are kept so ExtractScrollElement can reuse the scroll button
            ' elements. The collection is then cleared, so children are re-added in order: month
            ' area first, then the left and right buttons.
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing

            ' The month area is created once and held in a field instead of being taken from the
            ' old children, so the same element is reused on every layout.
            If monthArea Is Nothing Then
                monthArea = New MonthAreaUIElement(Me)
            End If

            Dim sizeInfo As UltraMonthViewMultiBase.MetricInfo = Me.UltraMonthViewMulti.MonthSizeInfo
            Dim rect As Rectangle = Me.RectInsideBorders

            ' Determine the month area's rect.
            If Me.UltraMonthViewMulti.UseCalendarBorderStyle Then
                ' The calendar border size is added to the month area size below, so the month
                ' area's rectangle includes its own border.
                Dim borderDimensions As Size = sizeInfo.BorderWidth(Me.UltraMonthViewMulti.BorderStyleCalendarResolved, False)

                ' Use the monthviewmultibase object's resize algorithm which shifts the month
                ' size by about 5 pixels vertically or horizontally.
                '
                Dim monthAreaSize As Size
                ' In UseMonthDimensions mode the size follows the configured month grid; otherwise
                ' the largest month area size from the metrics is used.
                If Me.UltraMonthViewMulti.ResizeMode = ResizeMode.UseMonthDimensions Then
                    Dim monthDims As Size = Me.UltraMonthViewMulti.MonthDimensions
                    monthAreaSize = sizeInfo.GetPotentialControlSize(monthDims.Width, monthDims.Height, Me.UltraMonthViewMulti.DayOfWeekDisplayStyle, ResizeMode.UseMonthDimensions, Me.UltraMonthViewMulti.BorderStyle, Me.UltraMonthViewMulti.BorderStyleCalendar)
                    monthAreaSize += borderDimensions
                Else
                    monthAreaSize = sizeInfo.MaxMonthAreaSize + borderDimensions
                End If

                ' The rectangle starts at the origin and is moved inside the interior by the two
                ' Adjust calls. For example, a centre CalendarAlign centres a 200x150 area within
                ' a 300x200 interior.
                Dim monthAreaRect As Rectangle = New Rectangle(New Point(0, 0), monthAreaSize)

                ' Align the element based on the CalendarAlign property.
                Dim hAlign As HAlign
                Dim vAlign As VAlign
                AppearanceData.HVAlignFromContentAlignment(Me.UltraMonthViewMulti.CalendarAlign, hAlign, vAlign)

                DrawUtility.AdjustHAlign(hAlign, monthAreaRect, rect)
                DrawUtility.AdjustVAlign(vAlign, monthAreaRect, rect)

                monthArea.Rect = monthAreaRect
            Else
                ' Without the calendar border style, the month area simply fills the whole
                ' interior.
                monthArea.Rect = rect
            End If
            Me.ChildElements.Add(monthArea)

            If Me.UltraMonthViewMulti.ScrollButtonsVisible Then

                ' With no resolved columns or rows there are no months to anchor to, so layout
                ' ends after the month area and no scroll buttons are added.
                If Me.UltraMonthViewMulti.MonthDimensionsResolved.Width <= 0 Then
                    Return
                End If

                If Me.UltraMonthViewMulti.MonthDimensionsResolved.Height <= 0 Then
                    Return
                End If

                ' When resize mode is UseMonthDimensions only then make sure the child elements are
                ' veified since otherwise the GetDescendant calls below will cause recursive calls
                '
                Dim verifiedMonthArea As Boolean = Me.UltraMonthViewMulti.ResizeMode = ResizeMode.UseMonthDimensions
                If verifiedMonthArea Then
                    ' Verification must happen before the GetDescendant calls further down;
                    ' otherwise those lookups would trigger nested layout of this element.
                    monthArea.VerifyChildElements(True)
                End If

                ' Get the new rect for the month area since it may have changed.
                rect = monthArea.RectInsideBorders

                ' Worked default placement: with interior left 2, header padding 3, header border
                ' width 2 (offset 1) and button size 12, the left button sits at X = 2 + 3 + 1 =
                ' 6.
                Dim monthHeaderPadding As Integer = sizeInfo.MonthHeaderPadding.Width
                Dim monthHeaderPaddingVert As Integer = sizeInfo.MonthHeaderPadding.Height
                Dim borderOffset As Integer = sizeInfo.BorderWidth(Me.UltraMonthViewMulti.BorderStyleMonthHeaderResolved, False).Width \ 2
                Dim scrollButtonSize As Integer = sizeInfo.ScrollButtonSize.Width

                Dim leftRect As Rectangle = New Rectangle(rect.Left + monthHeaderPadding + borderOffset, rect.Top + monthHeaderPaddingVert + borderOffset, scrollButtonSize, scrollButtonSize)

                ' The right edge comes from MaxMonthAreaSize. With interior left 2 and width 200,
                ' right is 202, and the right button X is 202 - (1 + 3 + 12) = 186.
                Dim right As Integer = rect.Left + sizeInfo.MaxMonthAreaSize.Width

                Dim rightRect As Rectangle = New Rectangle(right - (borderOffset + monthHeaderPadding + scrollButtonSize), rect.Top + borderOffset + monthHeaderPaddingVert, scrollButtonSize, scrollButtonSize)

                ' In this mode the default positions are replaced with positions inside the header
                ' areas of the first row's leftmost and rightmost months. The button size stays
                ' the same.
                If Me.UltraMonthViewMulti.ResizeMode = ResizeMode.UseMonthDimensions Then
                    Dim monthDims As Size = Me.UltraMonthViewMulti.MonthDimensionsResolved

                    Dim leftVisibleMonth As VisibleMonth = Me.UltraMonthViewMulti.VisibleMonths(0, 0)
                    ' Column monthDims.Width - 1 is the last column of row 0, so a 3x2 grid
                    ' anchors the right button to the month at (0, 2).
                    Dim rightVisibleMonth As VisibleMonth = Me.UltraMonthViewMulti.VisibleMonths(0, monthDims.Width - 1)
                    Dim leftMonthUIElement As MonthUIElement = TryCast(Me.GetDescendant(GetType(MonthUIElement), leftVisibleMonth), MonthUIElement)
                    Dim leftMonthHeaderAreaUIElement As MonthHeaderAreaUIElement = Nothing
                    If leftMonthUIElement IsNot Nothing Then
                        leftMonthHeaderAreaUIElement = TryCast(leftMonthUIElement.GetDescendant(GetType(MonthHeaderAreaUIElement)), MonthHeaderAreaUIElement)
                    End If
                    Dim rightMonth As MonthUIElement = TryCast(Me.GetDescendant(GetType(MonthUIElement), rightVisibleMonth), MonthUIElement)
                    Dim rightMonthHeaderAreaUIElement As MonthHeaderAreaUIElement = Nothing
                    If rightMonth IsNot Nothing Then
                        rightMonthHeaderAreaUIElement = TryCast(rightMonth.GetDescendant(GetType(MonthHeaderAreaUIElement)), MonthHeaderAreaUIElement)
                    End If

                    ' If no header area is found, the button gets an empty rectangle. It is still
                    ' added, but it takes up no space.
                    If leftMonthHeaderAreaUIElement Is Nothing Then
                        leftRect = Rectangle.Empty
                    Else
                        Dim leftMonthHeaderAreaRect As Rectangle = leftMonthHeaderAreaUIElement.RectInsideBorders
                        ' Here the border offset is not added, because RectInsideBorders of the
                        ' header already excludes that border.
                        leftRect.X = leftMonthHeaderAreaRect.X + monthHeaderPadding
                        leftRect.Y = leftMonthHeaderAreaRect.Y + monthHeaderPaddingVert
                    End If

                    If rightMonthHeaderAreaUIElement Is Nothing Then
                        rightRect = Rectangle.Empty
                    Else
                        Dim rightMonthHeaderAreaRect As Rectangle = rightMonthHeaderAreaUIElement.RectInsideBorders
                        ' The right button is aligned to the header's right side: for a header
                        ' right edge of 180, padding 3 and size 12, X is 165.
                        rightRect.X = rightMonthHeaderAreaRect.Right - (monthHeaderPadding + scrollButtonSize)
                        rightRect.Y = rightMonthHeaderAreaRect.Y + monthHeaderPaddingVert
                    End If
                End If

                ' The old button is reused when one exists for this direction; otherwise a new one
                ' is created. Position and enabled state are refreshed either way.
                Dim scrollButtonElement As MonthScrollButtonUIElement = ExtractScrollElement(ScrollButton.Left, oldElements)

                If scrollButtonElement Is Nothing Then
                    scrollButtonElement = New MonthScrollButtonUIElement(Me, ScrollButton.Left)
                End If

                ' Enabled follows CanScroll, so a button is disabled whenever the view cannot move
                ' further in that direction.
                scrollButtonElement.Enabled = Me.UltraMonthViewMulti.CanScroll(ScrollButton.Left)
                scrollButtonElement.Rect = leftRect
                Me.ChildElements.Add(scrollButtonElement)

                scrollButtonElement = ExtractScrollElement(ScrollButton.Right, oldElements)

                If scrollButtonElement Is Nothing Then
                    scrollButtonElement = New MonthScrollButtonUIElement(Me, ScrollButton.Right)
                End If

                scrollButtonElement.Enabled = Me.UltraMonthViewMulti.CanScroll(ScrollButton.Right)
                scrollButtonElement.Rect = rightRect
                Me.ChildElements.Add(scrollButtonElement)
            End If

        End Sub

        Private Shared Function ExtractScrollElement(ByVal scrollButton As ScrollButton, ByVal oldElements As UIElementsCollection) As MonthScrollButtonUIElement
            For Each element As UIElement In oldElements
                ' Buttons are matched by their ScrollButton context value, not by position, so
                ' left and right are never swapped when reused.
                If scrollButton.Equals(element.GetContext(GetType(ScrollButton))) Then
                    Return CType(element, MonthScrollButtonUIElement)
                End If
            Next element
            Return Nothing
        End Function

#End Region ' PositionChildElements

#Region "IsPrint"

        Public Overrides ReadOnly Property IsPrint() As Boolean
            Get
                ' IsPrint is taken from the owning control, cast to UltraScheduleControlBase.
                Return CType(Me.Control, UltraScheduleControlBase).IsPrint
            End Get
        End Property

#End Region ' IsPrint

#Region "PrintColorMode"

        Public Overrides ReadOnly Property PrintColorMode() As ColorRenderMode
            Get
                ' When the owning control has a print document, its PrintColorStyle decides the
                ' colour mode; otherwise the base behaviour applies.
                If CType(Me.Control, UltraScheduleControlBase).PrintDocument IsNot Nothing Then
                    Return CType(Me.Control, UltraScheduleControlBase).PrintDocument.PrintColorStyle
                End If
                Return MyBase.PrintColorMode
            End Get
        End Property

#End Region ' PrintColorMode

#Region "ClipChildren"

        Protected Overrides ReadOnly Property ClipChildren() As Boolean
            Get
                ' Only clip children if we are allowed to resize the control. Otherwise
                ' if the control is docked, the bottom month in row will be clipped.
                '
                Return Me.UltraMonthViewMulti.ResizeMode = ResizeMode.UseMonthDimensions
            End Get
        End Property

#End Region ' ClipChildren

#Region "KeyActionMappings"

        Protected Overrides ReadOnly Property KeyActionMappings() As KeyActionMappingsBase
            Get
                Return Me.UltraMonthViewMulti.KeyActionMappings
            End Get
        End Property

#End Region ' KeyActionMappings

#Region "CurrentState"

        Protected Overrides ReadOnly Property CurrentState() As Long

            Get
                ' The control's state value is widened to Long so the base class can test it
                ' against the key action mappings.
                Return CType(Me.UltraMonthViewMulti.CurrentState, Long)
            End Get
        End Property

#End Region ' CurrentState

#Region "PerformKeyAction"

        Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' The action code must be a MonthViewMultiAction value; this conversion fails for an
            ' enum of any other type.
            Return Me.UltraMonthViewMulti.PerformKeyAction(CType(actionCode, MonthViewMultiAction), shift, control)
        End Function

#End Region ' PerformKeyAction

#End Region ' Overridden

#End Region ' Methods

    End Class

End Namespace
