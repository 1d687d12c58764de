' Describes an inclusive span of whole days on an UltraCalendarInfo. Reset strips the times from
' both ends and puts them in order. It also clears the cached first day, last day and day list,
' which the properties rebuild lazily from the calendar on their next access. The Days list holds
' only the dates the calendar reports as selectable.
Imports System
Imports System.Text
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    Public Class DateRange
        Inherits SubObjectBase

#Region "Private Members"

        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        Private _firstDay As Day = Nothing
        Private _lastDay As Day = Nothing
        Private _startDate As Date = Date.MinValue
        Private _endDate As Date = Date.MaxValue

        Private _days As DaysCollection = Nothing

#End Region ' Private Members

#Region "Constructor"

        ''' <summary>
        ''' A calendar is required; a missing one throws ArgumentNullException before any state is
        ''' set.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal startDate As Date, ByVal endDate As Date)
            If owningCalendarInfo Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_7"))
            End If

            Me.owningCalendarInfo = owningCalendarInfo
            Me.Reset(startDate, endDate)
        End Sub

#End Region ' Constructor

#Region "Public Properties"

        Public ReadOnly Property FirstDay() As Day
            Get
                ' Fetched from the calendar once and cached until Reset clears it.
                If Nothing Is Me._firstDay Then
                    Me._firstDay = Me.owningCalendarInfo.GetDay(Me._startDate, True)
                End If

                Return Me._firstDay
            End Get
        End Property

        Public ReadOnly Property LastDay() As Day
            Get
                If Nothing Is Me._lastDay Then
                    Me._lastDay = Me.owningCalendarInfo.GetDay(Me._endDate, True)
                End If

                Return Me._lastDay
            End Get
        End Property

        Public ReadOnly Property EndDate() As Date
            Get
                Return Me._endDate
            End Get
        End Property

        Public ReadOnly Property StartDate() As Date
            Get
                Return Me._startDate
            End Get
        End Property

#End Region ' Public Properties

#Region "Public Methods"

        ''' <summary>
        ''' Either branch leaves StartDate no later than EndDate; for example, a later start with an
        ''' earlier end is swapped, and equal dates take the Else branch with the same result. Times
        ''' are dropped, so both ends sit at midnight.
        ''' </summary>
        Friend Sub Reset(ByVal startDate As Date, ByVal endDate As Date)
            If startDate < endDate Then
                Me._startDate = UltraCalendarInfo.RemoveTime(startDate)
                Me._endDate = UltraCalendarInfo.RemoveTime(endDate)
            Else
                Me._endDate = UltraCalendarInfo.RemoveTime(startDate)
                Me._startDate = UltraCalendarInfo.RemoveTime(endDate)
            End If

            ' Cached days belong to the old range, so they are dropped and rebuilt on demand.
            Me._firstDay = Nothing
            Me._lastDay = Nothing
            Me._days = Nothing
        End Sub

        Public ReadOnly Property Days() As DaysCollection
            Get
                ' Walks each date from start to end inclusive, one day at a time. For example, a
                ' three-day range checks three dates and keeps only the selectable ones, so the
                ' collection may hold fewer days than the span, or none. The SelectedDays
                ' notification fires only when the list is built, not on cached reads.
                If Nothing Is Me._days Then
                    Me._days = New DaysCollection(Me.CalendarInfo)

                    Dim currentDate As Date = Me._startDate
                    Do While currentDate <= Me._endDate
                        If Me.CalendarInfo.IsDateSelectable(currentDate) Then
                            Me._days.Add(CalendarInfo.GetDay(currentDate, True))
                        End If
                        currentDate = currentDate.AddDays(1)
                    Loop

                    Me.NotifyPropChange(PropertyIds.SelectedDays)
                End If

                Return Me._days
            End Get
        End Property

        Friend Function IsDateInRange(ByVal [date] As Date) As Boolean
            ' The time is stripped first, so any time on the last day, even just before midnight,
            ' counts as inside the range.
            Dim d As Date = UltraCalendarInfo.RemoveTime([date])

            Return d >= Me._startDate AndAlso d <= Me._endDate
        End Function

#End Region ' Public Methods

#Region "Properties"

        <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return Me.owningCalendarInfo
            End Get
        End Property

#End Region ' Properties

#Region "Friend Methods"

        ''' <summary>
        ''' Drops only the day list and keeps the first and last day; the next Days read rebuilds
        ''' the list using the calendar's current selectability.
        ''' </summary>
        Friend Sub ClearDaysCollection()
            Me._days = Nothing
        End Sub

#End Region ' Friend Methods

    End Class
End Namespace
