' Stand-in for the other vendor's date editor parts that Infragistics' DateEdit.vb (RepositoryItemDateEdit, DateEdit)
' uses (DevExpress.XtraEditors.Popup.PopupDateEditForm, the popup month calendar, here a system month calendar
' with Today and Clear buttons; Controls.DateOnError; Calendar.CustomDrawDayNumberCellEventArgs; the popup's
' CancelPopupInputOnButtonClose; the text editor's ResetSelectionOnTextChange). Written from the callers in
' Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>What a date editor does with text that is no date: keep the old value, take today, or no date.</summary>
    Public Enum DateOnError
        Undo = 0
        Today = 1
        NullDate = 2
    End Enum

End Namespace

Namespace DevExpress.XtraEditors.Calendar

    ''' <summary>A day cell about to be drawn; a handler that draws it sets Handled.</summary>
    Public Class CustomDrawDayNumberCellEventArgs
        Inherits EventArgs
        Private _graphics As Graphics
        Private _bounds As Rectangle
        Private _style As ViewStyle
        Private _date As DateTime
        Private _inCurrentMonth As Boolean
        Private _selected As Boolean
        Private _handled As Boolean

        Public Sub New(ByVal graphics As Graphics, ByVal bounds As Rectangle, ByVal style As ViewStyle, ByVal [date] As DateTime, ByVal inCurrentMonth As Boolean, ByVal selected As Boolean)
            _graphics = graphics
            _bounds = bounds
            _style = style
            _date = [date]
            _inCurrentMonth = inCurrentMonth
            _selected = selected
        End Sub

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return _graphics
            End Get
        End Property

        Public ReadOnly Property Bounds() As Rectangle
            Get
                Return _bounds
            End Get
        End Property

        Public ReadOnly Property Style() As ViewStyle
            Get
                Return _style
            End Get
        End Property

        Public ReadOnly Property [Date]() As DateTime
            Get
                Return _date
            End Get
        End Property

        Public ReadOnly Property IsOtherMonth() As Boolean
            Get
                Return Not _inCurrentMonth
            End Get
        End Property

        Public ReadOnly Property Selected() As Boolean
            Get
                Return _selected
            End Get
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub CustomDrawDayNumberCellEventHandler(ByVal sender As Object, ByVal e As CustomDrawDayNumberCellEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Partial Public Class RepositoryItemPopupBase

        ''' <summary>Whether a click on the editor's button while the popup is open cancels the popup's choice.</summary>
        Protected Friend Overridable ReadOnly Property CancelPopupInputOnButtonClose() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    Partial Public Class TextEdit

        ''' <summary>Whether the selection is reset when the text changes.</summary>
        Protected Overridable ReadOnly Property ResetSelectionOnTextChange() As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Popup

    ''' <summary>The date editor's popup: a month calendar on the editor's date, with Today and Clear
    ''' buttons; choosing a day closes it with that date.</summary>
    Public Class PopupDateEditForm
        Inherits PopupBaseForm
        Private _calendar As New MonthCalendar()
        Private _today As New Button()
        Private _clear As New Button()
        Private _result As Object

        Public Sub New(ByVal ownerEdit As DateEdit)
            MyBase.New(ownerEdit)
            _calendar.MaxSelectionCount = 1
            _calendar.Location = New Point(2, 2)
            AddHandler _calendar.DateSelected, Sub(s, e) SelectDate(e.Start)
            _today.Text = Localizer.Active.GetLocalizedString(StringId.DateEditToday)
            _clear.Text = Localizer.Active.GetLocalizedString(StringId.DateEditClear)
            AddHandler _today.Click, Sub(s, e) SelectDate(DateTime.Today)
            AddHandler _clear.Click, Sub(s, e) SelectDate(Properties.NullDate)
            Controls.Add(_calendar)
            Controls.Add(_today)
            Controls.Add(_clear)
        End Sub

        Public Shadows ReadOnly Property OwnerEdit() As DateEdit
            Get
                Return TryCast(MyBase.OwnerEdit, DateEdit)
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemDateEdit
            Get
                Return OwnerEdit.Properties
            End Get
        End Property

        Public ReadOnly Property Calendar() As MonthCalendar
            Get
                Return _calendar
            End Get
        End Property

        Public Overrides ReadOnly Property ResultValue() As Object
            Get
                Return _result
            End Get
        End Property

        ''' <summary>Takes the date (Nothing for Clear) and closes the popup with it.</summary>
        Public Sub SelectDate(ByVal value As Object)
            _result = value
            If OwnerEdit.IsPopupOpen Then OwnerEdit.ClosePopup()
        End Sub

        Public Overrides Function CalcFormSize() As Size
            Dim calendarSize As Size = _calendar.Size
            Return CalcFormSize(New Size(calendarSize.Width + 4, calendarSize.Height + 32))
        End Function

        Public Overrides Sub ShowPopupForm()
            _result = OwnerEdit.EditValue
            Dim current As DateTime = Properties.ConvertToDateTime(OwnerEdit.EditValue, DateTime.Today)
            If current < _calendar.MinDate OrElse current > _calendar.MaxDate Then current = DateTime.Today
            _calendar.SetDate(current)
            _today.Visible = Properties.ShowToday
            _clear.Visible = Properties.ShowClear
            _calendar.ShowWeekNumbers = Properties.ShowWeekNumbers
            MyBase.ShowPopupForm()
        End Sub

        ''' <summary>Arrows move the calendar's date; Enter takes it.</summary>
        Public Overrides Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            Dim current As DateTime = _calendar.SelectionStart
            Select Case e.KeyCode
                Case Keys.Left : current = current.AddDays(-1)
                Case Keys.Right : current = current.AddDays(1)
                Case Keys.Up : current = current.AddDays(-7)
                Case Keys.Down : current = current.AddDays(7)
                Case Keys.PageUp : current = current.AddMonths(-1)
                Case Keys.PageDown : current = current.AddMonths(1)
                Case Keys.Enter
                    SelectDate(current)
                    e.Handled = True
                    Return
                Case Else
                    Return
            End Select
            _calendar.SetDate(current)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _today Is Nothing Then Return
            Dim y As Integer = _calendar.Bottom + 4
            _today.Bounds = New Rectangle(4, y, 70, 24)
            _clear.Bounds = New Rectangle(80, y, 70, 24)
        End Sub
    End Class

End Namespace
