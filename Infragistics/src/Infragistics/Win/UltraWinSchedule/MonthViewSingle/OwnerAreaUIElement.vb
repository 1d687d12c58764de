Option Strict On
#Region "Imports"
Imports Infragistics.Win.UltraWinSchedule.MonthViewSingle
Imports Infragistics.Win.UltraWinSchedule.WeekView
Imports Infragistics.Win.UltraWinSchedule
Imports System.Drawing

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule.MonthViewSingle

    ''' <summary>
    ''' Area that contains owners of which appointments the current month is available.
    ''' </summary>
    Public Class OwnerAreaUIElement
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


#Region "HorizontalScrollPos"
        ''' <summary>
        ''' Index into VisibleOwners of the leftmost owner column shown.
        ''' </summary>
        Friend ReadOnly Property HorizontalScrollPos() As Integer
            Get
                Return Me.UltraMonthViewSingleBase.HorizontalScrollPos
            End Get
        End Property

#End Region 'HorizontalScrollPos

#Region "UltraMonthViewSingleBase"
        Private _ultraMonthViewSingleBase As UltraMonthViewSingleBase = Nothing

        ''' <summary>
        ''' Returns a reference to the UltraMonthViewSingleBase component.
        ''' </summary>
        Public ReadOnly Property UltraMonthViewSingleBase() As UltraMonthViewSingleBase
            Get
                If Me._ultraMonthViewSingleBase Is Nothing Then
                    Me._ultraMonthViewSingleBase = TryCast(Me.Control, UltraMonthViewSingleBase)
                End If

                Return Me._ultraMonthViewSingleBase
            End Get
        End Property

#End Region 'UltraMonthViewSingleBase

#Region "PositionChildElements"
        ''' <summary>
        ''' Positions child elements.
        ''' </summary>
        Protected Overrides Sub PositionChildElements()

            ' The current children are detached so owner columns and the scrollbar can be pulled
            ' out of oldElements and reused.
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing

            Dim rect As Rectangle = Me.RectInsideBorders

            Dim control As UltraMonthViewSingleBase = Me.UltraMonthViewSingleBase
            Dim calendarInfo As UltraCalendarInfo = control.CalendarInfo

            ' The field is filled by the UltraMonthViewSingleBase property access two lines above.
            Dim showScrollbar As Boolean = _ultraMonthViewSingleBase.ShouldDisplayHorizontalScrollBar

            Dim scrollbarHeight As Integer = If(showScrollbar, System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight, 0)
            Dim scrollPos As Integer = Me.HorizontalScrollPos
            Dim xDelta As Integer = 0
            ' Lays out at most VisibleOwnerCountResolved columns, starting at the scroll position.
            ' For example, with 6 visible owners, scrollPos 2 and a count of 3, owners 2, 3 and 4
            ' go to positions 0, 1 and 2.
            For i As Integer = scrollPos To control.CalendarInfo.VisibleOwners.Count - 1
                Dim visiblePosition As Integer = i - scrollPos
                If visiblePosition = control.VisibleOwnerCountResolved Then
                    Return
                End If

                Dim owner As Owner = calendarInfo.VisibleOwners(i)

                ' Any old OwnerUIElement can be reused whichever owner it showed before, because
                ' Initialize rebinds it below.
                Dim ownerUIElement As OwnerUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(OwnerUIElement), True), OwnerUIElement)
                If ownerUIElement Is Nothing Then
                    ownerUIElement = New OwnerUIElement(Me, owner, visiblePosition)
                Else
                    ownerUIElement.Initialize(owner, visiblePosition)
                End If

                ' position the OwnerUIElement
                Dim rect2 As Rectangle = rect

                ' calculate the width the owner area to postion the
                ' OwnerUIElement at. If the all the columns cannot be
                ' displayed the GetOwnerColumnWidth method calculates
                ' the width of the owner area to fit the maxiumum number
                ' of columns.
                rect2.Width = Me.UltraMonthViewSingleBase.GetOwnerColumnWidth(visiblePosition)

                ' xDelta is the running sum of the widths plus inter-owner spacing of the columns
                ' already placed.
                rect2.X = rect2.X + xDelta
                xDelta += rect2.Width

                If visiblePosition = Me.UltraMonthViewSingleBase.VisibleOwnerCountResolved - 1 Then
                    ' We don't want the area to be too big if the month area component
                    ' is larger than the size of the number of owners. So set the width 
                    ' so it doesn't go beyond the total width.
                    ' Eg.. In VS2003 full right winform dock on loosing and gaining focus 
                    ' the size of the month area shrinks so that all the owners are still
                    ' visible. However, If the number of owners fit in the original month
                    ' area width then there is a space that is left over at the right end.
                    rect2.Width = rect.Right - rect2.X
                Else
                    ' Here add the inter-owner spacing
                    xDelta += Infragistics.Win.UltraWinSchedule.UltraMonthViewSingleBase.INTER_OWNER_HORIZONTAL_SPACING
                End If

                ' Eventhough the clipping of the cell is done to parent rectangle, still the cell doesn't fit into the
                ' smaller rectangle because of the height. It gets clipped at the bottom, thus the height should be
                ' adjusted to fit in the smaller rectangle.
                rect2.Height -= scrollbarHeight

                ownerUIElement.Rect = rect2

                ' The element is added here so that the accessible object 
                ' index can be easily computed and match the visible position.
                Me.ChildElements.Add(ownerUIElement)

                If showScrollbar AndAlso visiblePosition = 0 Then
                    Dim sbRect As Rectangle = rect

                    ' The scrollbar sits just under the owner columns and spans the full width of
                    ' the area.
                    sbRect.Y = rect2.Bottom
                    sbRect.Height = scrollbarHeight

                    AddHorizontalScrollbarUIElement(oldElements, sbRect)
                End If

            Next

        End Sub

#End Region 'PositionChildElements

#Region "AddHorizontalScrollbarUIElement"

        ''' <summary>
        ''' Adds and positions the horizontal scrollbar element at the bottom of the owner area.
        ''' </summary>
        ''' <param name="oldElements">Old elements collection</param>
        ''' <param name="rect">Rectangle inside which the horizontal scroll bar elment is positioned.</param>
        Private Sub AddHorizontalScrollbarUIElement(oldElements As UIElementsCollection, rect As Rectangle)

            ' Reuses an existing scrollbar element if one is left in oldElements.
            Dim scrollbarElem As Win.UltraWinScrollBar.ScrollBarUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(Win.UltraWinScrollBar.ScrollBarUIElement), True), Win.UltraWinScrollBar.ScrollBarUIElement)

            If scrollbarElem Is Nothing Then
                ' A new element is bound to the control's HorizontalScrollbar.
                scrollbarElem = New Win.UltraWinScrollBar.ScrollBarUIElement(Me, Me.UltraMonthViewSingleBase.HorizontalScrollbar)
            End If

            scrollbarElem.Rect = rect
            Me.ChildElements.Add(scrollbarElem)
        End Sub

#End Region

    End Class

End Namespace
