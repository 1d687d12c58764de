#Region "Imports"
Imports System
Imports System.Drawing
Imports System.Windows.Forms

#End Region ' Imports

#Region "Disabled Member Warnings"
#End Region ' Disabled Member Warnings


Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

#Region "WeekAreaUIElement Class"

    Public Class WeekAreaUIElement
        Inherits UIElement
#Region "Variables"
        Private monthViewMulti As UltraMonthViewMultiBase = Nothing
#End Region

#Region "Constructor"

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
            ' The owning control is taken from the control element and must be an
            ' UltraMonthViewMultiBase for the DirectCast to succeed.
            Me.monthViewMulti = DirectCast(Me.ControlElement.UltraControl, UltraMonthViewMultiBase)
        End Sub

#End Region ' Constructor

#Region "Properties"

#Region "VisibleMonth"

        Private ReadOnly Property VisibleMonth() As VisibleMonth
            Get
                Return TryCast(Me.GetContext(GetType(VisibleMonth), True), VisibleMonth)
            End Get
        End Property


#End Region ' VisibleMonth
#End Region ' Properties

#Region "Base Class Overrides"

#Region "PositionChildElements"
        Protected Overrides Sub PositionChildElements()

            ' The old children are kept so week elements can be reused through
            ' ExtractExistingElement.
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing

            Dim visibleMonth As VisibleMonth = Me.VisibleMonth
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim sizeInfo As UltraMonthViewMultiBase.MetricInfo = Me.monthViewMulti.MonthSizeInfo

            ' Don't set the weekSize.Height taking into account the partial day border
            ' mode because VS designer doesn't reposition UI elements when a new element
            ' is added. In MonthUIElement we don't have a special class for month title
            ' so we don't have to worry about it, but we use VS element for showing the
            ' days of week and when element.Rect is modified, it causes the design view
            ' not to repaint right away. It does repaint the first time when the
            ' MonthUIElement itself is added, but it's rect doesn't get modified during
            ' that process so it only gets repainted once. Therefore if the height of
            ' the weeks varied, then the last week doesn't get its own space in the design-time
            ' which results in appearance issues. Please note that this isn't a problem when 
            ' the month orientation is vertical and the days of week are drawn alongside the 
            ' weeks and therefore doesn't have that issue.
            '
            Dim weekSize As Size = sizeInfo.WeekAreaSize

            Dim showDayOfWeekHeader As Boolean = visibleMonth.HasDayOfWeekHeader
            ' Leading days or place holders mean every week row is used, which changes the
            ' one-pixel adjustments below.
            Dim forceUseAllWeekSpaces As Boolean = (visibleMonth.ShowsLeadingDays OrElse Me.monthViewMulti.PlaceHoldersVisible)
            Dim bIsPartialDayBorder As Boolean = sizeInfo.IsPartialDayBorder
            ' One element per week, stacked top to bottom in the order of Weeks.
            For week As Integer = 0 To visibleMonth.Weeks.GetUpperBound(0)
                Dim weekElement As WeekUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(WeekUIElement), True), WeekUIElement)

                If weekElement Is Nothing Then
                    weekElement = New WeekUIElement(Me, visibleMonth.Weeks(week), week)
                Else
                    weekElement.Reset(visibleMonth.Weeks(week), week)
                End If

                ' Position the element.
                Dim elemRect As New Rectangle(rect.Location, weekSize)

                ' Don't shorten the last week's height because that would not give out extra 
                ' height to the unusedRect and forces the bottom day border line to the top
                ' of the last week. Rather always restore the height. In partial day border
                ' mode always shorten the height of the last week if there are leading days.
                '
                ' ------------------------------------------------------------------------------
                If bIsPartialDayBorder Then
                    ' With a header and no forced rows, the first week loses 1 px and the second
                    ' gains it, so the total height is unchanged (20, 20 become 19, 21). Without a
                    ' header, one of the first two weeks gains 1 px, so the total grows by 1.
                    If showDayOfWeekHeader Then
                        If (Not forceUseAllWeekSpaces AndAlso week = 0) Then
                            elemRect.Height -= 1
                        ElseIf (Not forceUseAllWeekSpaces AndAlso week = 1) Then
                            elemRect.Height += 1
                        End If
                    Else
                        If forceUseAllWeekSpaces AndAlso week = 0 Then
                            elemRect.Height += 1
                        ElseIf Not forceUseAllWeekSpaces AndAlso week = 1 Then
                            elemRect.Height += 1
                        End If
                    End If
                End If
                ' ------------------------------------------------------------------------------

                weekElement.Rect = elemRect

                ' Increment the rect.
                rect.Y += elemRect.Height

                ' Add the element.
                Me.ChildElements.Add(weekElement)
            Next week

        End Sub
#End Region ' PositionChildElements

#Region "DrawBackColor"
        '
        ' Overrode DrawBackColor method so it doesn't draw the back color.
        ' 
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)

        End Sub
#End Region

#End Region ' Base Class Overrides
    End Class

#End Region ' WeekAreaUIElement Class

End Namespace
