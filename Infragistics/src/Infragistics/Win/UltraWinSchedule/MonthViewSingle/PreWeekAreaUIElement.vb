Option Strict On

Imports System.Drawing
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle


Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle
    ''' <summary>
    ''' Area that contains the week numbers and the week selectors.
    ''' </summary>
    Public Class PreWeekAreaUIElement
        Inherits Infragistics.Win.UIElement

#Region "Constructor"
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parent">The parent element</param>
        Public Sub New(parent As Infragistics.Win.UIElement)
            MyBase.New(parent)
        End Sub

#End Region 'Constructor


#Region "DrawBackColor"
        ''' <summary>
        ''' Left empty so no background color is painted for the week-number area.
        ''' </summary>
        Protected Overrides Sub DrawBackColor(ByRef drawParams As Infragistics.Win.UIElementDrawParams)
            ' do not draw border back color for now.
        End Sub

#End Region 'DrawBackColor

#Region "PositionChildElements"
        ''' <summary>
        ''' Positions child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()

            ' no need to re-use anything here.  
            If Not (Me.childElementsCollection Is Nothing) Then
                ' The week-number elements are always created new, so the old children are simply
                ' cleared.
                Me.childElementsCollection.Clear()
            End If

            AddWeekNumberUIElements()
        End Sub

#End Region 'PositionChildElements

#Region "AddWeekNumberUIElements"

        Private Sub AddWeekNumberUIElements()
            ' The host must be an UltraMonthViewSingle. CType throws otherwise.
            Dim monthView As UltraMonthViewSingle = CType(Control, UltraMonthViewSingle)
            Dim weekCount As Integer = monthView.VisibleWeeks

            Debug.Assert(weekCount >= 1)

            If weekCount < 1 Then
                Return
            End If

            Dim boundsRect As Rectangle = Me.RectInsideBorders
            Dim width As Integer = boundsRect.Width
            Dim week As Integer = 0
            ' Row height is the bounds height split evenly over the weeks, rounded down. For
            ' example, 100 px over 6 weeks gives 16 px per row.
            Dim height As Integer = (boundsRect.Height * 10) \ weekCount
            height = height \ 10

            Dim top As Integer = boundsRect.Top

            Dim startDate As Date = monthView.GetFirstVisibleDayAsDateTime()
            While week < weekCount
                ' if we are near the last week, use the last week to make sure
                ' that we fill the control
                If week = weekCount - 1 Then
                    ' The last row takes the remainder: 100 - 16 * 5 = 20 px in the example above.
                    height = boundsRect.Height - (height * (weekCount - 1))
                End If

                Dim rowHeight As Integer = height
                If (week = 0) AndAlso (Me.CanMergeAdjacentBorders()) Then
                    ' When the border style allows merging, the first row is one pixel taller, and
                    ' every later row starts one pixel lower.
                    rowHeight += 1
                End If

                ' The week number comes from CalendarInfo for the week's first visible date.
                Dim weekObj As Week = monthView.CalendarInfo.GetWeek(startDate)

                Dim weekNumberUIElement As WeekNumberUIElement = New WeekNumberUIElement(Me, weekObj.WeekNumber, startDate, week)
                Dim weekRect As Rectangle = New Rectangle(boundsRect.Left, top, width, rowHeight)
                weekNumberUIElement.Rect = weekRect
                Me.ChildElements.Add(weekNumberUIElement)

                ' increase the top position
                top += rowHeight

                ' increment the day count with 7 days for the next week
                startDate = startDate.AddDays(7)

                week += 1
            End While

        End Sub

#End Region

#Region "CanMergeAdjacentBorders"

        ''' <summary>
        ''' Returns true if border elements can be merged (only if the border style is solid)
        ''' </summary>
        ''' <returns>True if border elements can be merged</returns>
        Friend Function CanMergeAdjacentBorders() As Boolean
            Dim monthView As UltraMonthViewSingle = CType(Control, UltraMonthViewSingle)
            Dim borderStyle As UIElementBorderStyle = monthView.BorderStyleWeekNumberResolved

            ' Only Dashed, Dotted and Solid borders count as mergeable. Every other style returns
            ' False.
            Select Case borderStyle
                Case UIElementBorderStyle.Dashed,
                    UIElementBorderStyle.Dotted,
                    UIElementBorderStyle.Solid
                    Return True
            End Select

            Return False
        End Function


#End Region 'CanMergeAdjacentBorders

    End Class

End Namespace
