#Region "Imports"
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinSchedule
Imports System.Drawing


#End Region ' Imports

#Region "Disabled Member Warnings"

#End Region ' Disabled Member Warnings

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

#Region "VisibleMonth Class"

    ''' <summary>
    ''' Represents a month displayed in the month view control.
    ''' </summary>
    Public Class VisibleMonth

        Inherits SubObjectBase

#Region "Private Variables"

        Private _month As Month = Nothing
        ''' <summary>
        ''' -1 only until the constructor or Reset assigns a real index.
        ''' </summary>
        Private _index As Integer = -1
        Private owningControl As UltraMonthViewMultiBase = Nothing
        Private _weeks As Week() = Nothing
        Private _isAlternateMonth As Boolean = False

#End Region ' Private variables

#Region "Constructor"

        Friend Sub New(ByVal month As Month, ByVal index As Integer, ByVal owningControl As UltraMonthViewMultiBase)

            If month Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Me._month = month
            Me._index = index
            Me.owningControl = owningControl
            ' The alternate flag depends on today's month, so it is fixed when set and refreshed
            ' only by Reset.
            Me._isAlternateMonth = Me.CheckIfIsAlternateMonth()
        End Sub

#End Region ' Constructor

#Region "Methods"

        Friend Sub Reset(ByVal month As Month, ByVal index As Integer)

            If month Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Me._index = index
            ' Cached weeks are dropped because they depend on both the month and the index.
            Me._weeks = Nothing
            Me._month = month
            Me._isAlternateMonth = Me.CheckIfIsAlternateMonth
        End Sub

#Region "OnDispose"

        Protected Overloads Overrides Sub OnDispose()

            Me._month = Nothing

            MyBase.OnDispose()

            ' Finalization is suppressed once disposal has run.
            GC.SuppressFinalize(Me)

        End Sub

#End Region ' OnDispose

#Region "IsMonthAlternate"

        ''' <summary>
        ''' Alternate means the month's parity differs from today's month. For example, with today
        ''' in March, month 4 is alternate and month 5 is not. The result changes when the current
        ''' month changes.
        ''' </summary>
        Public Shared Function IsMonthAlternate(ByVal month As Integer) As Boolean
            Dim today As DateTime = DateTime.Today
            Dim [isTodaysMonthEven] As Integer = today.Month Mod 2
            Dim [isMonthEven] As Integer = month Mod 2

            Return [isTodaysMonthEven] <> [isMonthEven]
        End Function

        Private Function CheckIfIsAlternateMonth() As Boolean
            Return IsMonthAlternate(_month.MonthNumber)
        End Function

#End Region ' IsMonthAlternate

#Region "GetWeeks"

        Private Function GetWeeks() As Week()

            Dim monthNum As Integer = Me.Month.MonthNumber
            Dim yearNum As Integer = Me.Month.Year.YearNumber

            Dim calendarInfo As UltraCalendarInfo = Me.owningControl.CalendarInfo

            Dim firstWeekNum As Integer = calendarInfo.GetWeekNumberForFirstDayOfMonth(monthNum, yearNum)
            Dim lastWeekNum As Integer = calendarInfo.GetWeekNumberForLastDayOfMonth(monthNum, yearNum)
            ' For January the previous year's last week number is used, because its first week may
            ' belong to that year. Other months use the current year's value.
            Dim lastYearsLastWeekNumber As Integer = (If(monthNum = 1, calendarInfo.LastWeekNumberInYear(yearNum - 1), calendarInfo.LastWeekNumberInYear(yearNum)))

            ' Figure out how many weeks we have.
            Dim weekCount As Integer = _
                (If(lastWeekNum > firstWeekNum, lastWeekNum - firstWeekNum, lastWeekNum + (lastYearsLastWeekNumber - firstWeekNum)))

            weekCount += 1 ' 0 Based List


            ' If the first day of the month is the first day of the week, 
            ' then this month has a leading day row
            Dim addLeadingRow As Boolean = _
                (Me.ShowsLeadingDays AndAlso _
                Me._index = 0 AndAlso _
                calendarInfo.IsDateFirstDayOfWeek(New DateTime(yearNum, monthNum, 1)))

            If addLeadingRow Then
                ' Stepping back from week 1 lands on the previous year's last week.
                If firstWeekNum = 1 Then
                    ' The week number could be less than the number of weeks in the
                    ' year, so use the LastWeekNumberInYear for the previous month's year.
                    firstWeekNum = calendarInfo.LastWeekNumberInYear(yearNum - 1)
                Else
                    firstWeekNum -= 1
                End If
                weekCount += 1
            End If

            ' Rather than resetting the weeks based on the conditions below, 
            ' simply reset the values. 
            If Me.ShowsTrailingDays AndAlso Me._index = Me.owningControl.VisibleMonths.Count - 1 Then
                ' The last visible month with trailing days always gets 6 rows. The lastWeekNum
                ' values set below only feed the year check that follows; the loop length comes
                ' from weekCount.
                weekCount = 6
                ' The last month could actually take up more than 6 weeks
                ' if the location of the Trailing Row would actually require 
                ' 2 rows (overlapping 2 different weeks). We can't change the 
                ' weekCount, though, because the UI Layout could have different 
                ' numbers of Trailing days rows in each visible month. 
                ' Since we have a trailing days row, we have to set the last week number
                If monthNum = 12 Then
                    If lastYearsLastWeekNumber - firstWeekNum < 5 Then
                        lastWeekNum = 5 - (lastYearsLastWeekNumber - firstWeekNum)
                    End If
                ElseIf monthNum = 1 Then
                    If lastWeekNum < firstWeekNum Then
                        lastWeekNum = 5 - (calendarInfo.LastWeekNumberInYear(yearNum - 1) - firstWeekNum)
                    Else
                        lastWeekNum = firstWeekNum + 5
                    End If
                Else
                    lastWeekNum = firstWeekNum + 5
                End If
            End If

            ' A January whose first week is numbered in the previous year starts building weeks in
            ' that year.
            If firstWeekNum > lastWeekNum AndAlso monthNum = 1 Then
                yearNum -= 1
            End If

            Dim currentWeekNum As Integer = firstWeekNum
            Dim arrayList As New ArrayList(5)
            For i As Integer = 0 To weekCount - 1
                arrayList.Add(calendarInfo.GetWeek(currentWeekNum, yearNum))

                currentWeekNum += 1
                ' Past the last week of the year, numbering restarts at 1 in the next year. The
                ' limit is the value chosen above, which for January is the previous year's.
                If currentWeekNum > lastYearsLastWeekNumber Then
                    currentWeekNum = 1
                    yearNum += 1
                End If
            Next i

            Return DirectCast(arrayList.ToArray(GetType(Week)), Week())

        End Function

#End Region ' GetWeeks

#End Region ' Methods

#Region "Properties"

#Region "Month"

        Public ReadOnly Property Month() As Month
            Get
                Return _month
            End Get
        End Property

#End Region ' Month


#Region "Row"

        Public ReadOnly Property Row() As Integer

            Get
                Dim monthDimensions As Size = Me.owningControl.MonthDimensionsResolved

                If Me.owningControl.MonthOrientation = MonthOrientation.Vertical Then
                    ' Vertical orientation fills rows first; otherwise columns fill first. For
                    ' example, in a 3 x 2 grid index 4 is row 1, col 1 when vertical, and row 0,
                    ' col 2 otherwise.
                    Return Me._index \ monthDimensions.Width
                Else
                    Return Me._index Mod monthDimensions.Height
                End If
            End Get
        End Property

#End Region ' Row

#Region "Col"

        Public ReadOnly Property Col() As Integer
            Get
                Dim monthDimensions As Size = Me.owningControl.MonthDimensionsResolved

                If Me.owningControl.MonthOrientation = MonthOrientation.Vertical Then
                    Return Me._index Mod monthDimensions.Width
                Else
                    Return Me._index \ monthDimensions.Height
                End If
            End Get
        End Property

#End Region ' Col

#Region "UIElement"

        Public ReadOnly Property UIElement() As MonthUIElement
            Get

                Return DirectCast(Me.owningControl.CalendarControlUIElement().GetDescendant(GetType(MonthUIElement), Me), MonthUIElement)

            End Get
        End Property

#End Region ' UIElement

#Region "Index"

        ''' <summary>
        ''' Specifies the index of the month (0 based).
        ''' </summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return _index
            End Get
        End Property

#End Region ' Index

#Region "Weeks"

        ''' <summary>
        ''' Specifies the weeks displayed in the month.
        ''' </summary>
        Public ReadOnly Property Weeks() As Week()
            Get
                If (_weeks Is Nothing) Then
                    ' Computed on first access and cached until Reset.
                    _weeks = GetWeeks()
                End If
                Return _weeks
            End Get
        End Property

#End Region ' Weeks

#Region "ShowsTrailingDays"

        ''' <summary>
        ''' Indicates whether the trailing days of the month are visible.
        ''' </summary>
        Public ReadOnly Property ShowsTrailingDays() As Boolean
            Get
                ' just returning true when it is the last visible month
                Return (Me.owningControl.TrailingDaysVisible AndAlso _
                    Me.owningControl.VisibleMonths.Count - 1 = Me._index)
            End Get
        End Property

#End Region ' ShowsTrailingDays

#Region "ShowsLeadingDays"

        ''' <summary>
        ''' Indicates whether the leading dates of the month are visible.
        ''' </summary>
        Public ReadOnly Property ShowsLeadingDays() As Boolean
            Get
                ' Leading days follow the same TrailingDaysVisible setting, on the first visible
                ' month only.
                Return Me.owningControl.TrailingDaysVisible AndAlso _
                    Me._index = 0
            End Get
        End Property

#End Region ' ShowsLeadingDays

#Region "HasDayOfWeekHeader"

        Public ReadOnly Property HasDayOfWeekHeader() As Boolean
            Get
                Select Case Me.owningControl.DayOfWeekDisplayStyle
                    Case DayOfWeekDisplayStyle.None
                        Return False
                    Case DayOfWeekDisplayStyle.AllMonths
                        Return True
                    ' FirstRow shows the header only on months in the top grid row.
                    Case Else
                        ' DayOfWeekDisplayStyle.FirstRow
                        Return Me.Row = 0
                End Select
            End Get
        End Property

#End Region ' HasDayOfWeekHeader

#Region "IsAlternateMonth"

        Public ReadOnly Property IsAlternateMonth() As Boolean
            Get
                Return Me._isAlternateMonth
            End Get
        End Property

#End Region ' IsAlternateMonth

#Region "AccessibilityObject"
        Friend ReadOnly Property AccessibilityObject() As System.Windows.Forms.AccessibleObject
            Get
                Return Me.UIElement.AccessibilityInstance
            End Get
        End Property
#End Region

#End Region ' Properties

#Region "Internal Methods"

#Region "Contains"
        Friend Function Contains(ByVal [date] As DateTime) As Boolean
            If Me._month Is Nothing Then
                Return False
            End If

            ' Time of day is ignored.
            [date] = [date].Date

            ' A single month count that stays continuous across years. For example, December of
            ' year Y is 12Y + 12 and January of Y + 1 is 12Y + 13, so adjacent months always
            ' differ by 1.
            Dim datesMonthAndYear As Integer = [date].Month + [date].Year * 12
            Dim displayedMonthAndYear As Integer = _month.MonthNumber + (_month.Year.YearNumber * 12)

            If datesMonthAndYear = displayedMonthAndYear Then
                Return True
            ElseIf Math.Abs(datesMonthAndYear - displayedMonthAndYear) <> 1 Then
                Return False
            End If

            ' See if this date is a leading date
            If datesMonthAndYear = displayedMonthAndYear - 1 Then
                If Not Me.ShowsLeadingDays Then
                    Return False
                End If

                ' Leading dates count only back to the first date of the first displayed week.
                Return [date] >= Me.GetWeeks()(0).FirstDate
            ElseIf datesMonthAndYear = displayedMonthAndYear + 1 Then
                If Not Me.ShowsTrailingDays Then
                    Return False
                End If

                Dim weeks As Week() = Me.GetWeeks()
                ' Trailing dates count only up to the last date of the last displayed week.
                Return [date] <= weeks(weeks.Length - 1).LastDate
            Else
                Return False
            End If
        End Function
#End Region

#End Region ' Internal Methods

    End Class

#End Region ' VisibleMonth Class

#Region "VisibleMonths Class"

    ''' <summary>
    ''' represents the collection of visible months. Inherits from <see cref="Infragistics.Shared.DisposableObjectCollectionBase"/>
    ''' </summary>
    Public Class VisibleMonths

        Inherits SubObjectsCollectionBase

#Region "Constants"

        Private Const _initialCapacity As Integer = 4

#End Region ' Constants

#Region "Private Variables"

        Private owningControl As UltraMonthViewMultiBase = Nothing
#End Region ' Private variables

#Region "Constructor"

        Friend Sub New(ByVal owningControl As UltraMonthViewMultiBase)

            If owningControl Is Nothing Then
                Throw New ArgumentNullException()
            End If

            Me.owningControl = owningControl
        End Sub

#End Region ' Constructor

#Region "Methods"

#Region "Reset"

        Friend Sub Reset()

            ' Retrieve the month dimensions that will tell us how many visible months to display
            Dim monthDimensions As Size = Me.owningControl.MonthDimensionsResolved
            ' A zero dimension empties the collection but still raises the change notification.
            If monthDimensions.Width = 0 OrElse monthDimensions.Height = 0 Then
                Me.InternalClear()
                Me.owningControl.FireOnVisibleMonthsChanged()

                Return
            End If

            ' For example, 3 x 2 dimensions give 6 months.
            Dim monthTotal As Integer = monthDimensions.Width * monthDimensions.Height

            ' Get the first month to show using the ViewStyleBase's first month property.
            Dim firstDate As New DateTime(Me.owningControl.FirstMonth.Year.YearNumber, Me.owningControl.FirstMonth.MonthNumber, 1)

            ' Make sure all the months fit before the maximum date.
            Try
                ' The result is discarded; the call only detects overflow past DateTime.MaxValue.
                ' ArgumentOutOfRangeException derives from ArgumentException, and on overflow the
                ' start is moved back so that all months fit.
                firstDate.AddMonths(monthTotal)
            Catch ex As ArgumentException
                firstDate = DateTime.MaxValue.AddMonths(-monthTotal)
            End Try

            ' Loop through the entire months that will be displayed
            For i As Integer = 0 To monthTotal - 1
                Dim month As Month = Me.owningControl.CalendarInfo.GetMonth(firstDate.Month, firstDate.Year)

                ' Existing VisibleMonth objects are reset in place, and only missing ones are
                ' created.
                If i < Me.Count Then
                    Me.Item(i).Reset(month, i)
                Else
                    Me.InternalInsert(i, New VisibleMonth(month, i, Me.owningControl))
                End If

                If i < monthTotal Then
                    firstDate = firstDate.AddMonths(1)
                End If
            Next i

            ' Remove any leftover visible month objects, this will happen if we are
            ' only showing one month, and resize from 2D to 1D.  
            For i As Integer = Me.Count - 1 To monthTotal Step -1
                ' Leftovers are removed from the end backward so the remaining indexes stay valid,
                ' and each is disposed before removal.
                Me.Item(i).Dispose()
                Me.InternalRemove(i)
            Next i

            ' Indicate visible months was changed. 
            Me.owningControl.FireOnVisibleMonthsChanged()
        End Sub

#End Region ' Reset

#Region "CopyTo"

        Public Overloads Sub CopyTo(ByVal array As VisibleMonth(), ByVal index As Integer)

            MyBase.CopyTo(array, index)

        End Sub

#End Region ' CopyTo

#End Region ' Methods

#Region "Properties"

#Region "IsReadOnly"

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region ' IsReadOnly

#Region "InitialCapacity"

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return _initialCapacity
            End Get
        End Property

#End Region ' InitialCapacity

#Region "All"

        <Browsable(False)> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property All() As Object()
            Get
                Return MyBase.All
            End Get
            Set(ByVal value As Object())
                ' The contents are rebuilt only through Reset.
                Throw New NotSupportedException()
            End Set
        End Property

#End Region ' All

#Region "Indexor(s)"

        Public Default ReadOnly Property Item(ByVal index As Integer) As VisibleMonth
            Get
                If index < 0 OrElse index >= Me.Count Then
                    Throw New ArgumentOutOfRangeException()
                End If
                Return DirectCast(MyBase.GetItem(index), VisibleMonth)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As VisibleMonth
            Get
                If row * col >= Me.Count OrElse row * col < 0 Then
                    Throw New ArgumentOutOfRangeException()
                End If

                Dim monthDimensions As Size = Me.owningControl.MonthDimensionsResolved

                ' Same mapping as VisibleMonth.Row and Col: row-major when vertical, column-major
                ' otherwise.
                If Me.owningControl.MonthOrientation = MonthOrientation.Vertical Then
                    Return Me(row * monthDimensions.Width + col)
                Else
                    Return Me(col * monthDimensions.Height + row)
                End If
            End Get
        End Property

#End Region ' Indexor(s)

#End Region ' Properties

    End Class

#End Region ' VisibleMonths Class

End Namespace
