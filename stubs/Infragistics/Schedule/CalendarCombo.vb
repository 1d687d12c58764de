' Stand-in for the control vendor's UltraCalendarCombo (the date combo: a date editor whose drop down is a month
' calendar with date buttons) and its drop down control, which are not in the code base. Written from the calendar
' combo files (CalendarComboEditor, DateButton, the combo and drop down elements); only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class UltraCalendarCombo

#Region "Combo metrics"

        ''' <summary>The month calendar's measures in the drop down, with the date button area below the months.</summary>
        Public Class ComboMetricsClass
            Inherits MetricInfo

            Friend Sub New(ByVal owner As UltraCalendarCombo)
                MyBase.New(owner)
            End Sub

            Private ReadOnly Property Combo() As UltraCalendarCombo
                Get
                    Return CType(Me.Owner, UltraCalendarCombo)
                End Get
            End Property

            Friend ReadOnly Property DateButtonAreaPadding() As Size
                Get
                    Return New Size(4, 3)
                End Get
            End Property

            Friend ReadOnly Property InterButtonSpacing() As Integer
                Get
                    Return 4
                End Get
            End Property

            Friend ReadOnly Property DateButtonSizeActual() As Size
                Get
                    Dim widest As Integer = 0
                    For Each db As CalendarCombo.DateButton In Me.Combo.DateButtons
                        widest = Math.Max(widest, TextRenderer.MeasureText(db.Caption, Me.Combo.Font).Width)
                    Next
                    Return New Size(widest + 12, Me.Combo.Font.Height + 6)
                End Get
            End Property

            Friend ReadOnly Property DateButtonAreaSize() As Size
                Get
                    If Not Me.Combo.DateButtonAreaVisible Then Return Size.Empty
                    Dim count As Integer = Me.Combo.DateButtons.Count
                    Dim button As Size = Me.DateButtonSizeActual
                    Return New Size(count * button.Width + Math.Max(0, count - 1) * Me.InterButtonSpacing + 2 * Me.DateButtonAreaPadding.Width,
                                    button.Height + 2 * Me.DateButtonAreaPadding.Height)
                End Get
            End Property

            Friend ReadOnly Property DateButtonAreaSpacing() As Size
                Get
                    Return New Size(0, 2)
                End Get
            End Property

            ''' <summary>The buttons need more room than the months' width gives them.</summary>
            Friend ReadOnly Property IsDateButtonAreaTooSmall() As Boolean
                Get
                    Return Me.DateButtonAreaSize.Width > MyBase.SizeToShowAllMonths.Width
                End Get
            End Property

            ''' <summary>The width left over in the button area, given to the spacing or the buttons.</summary>
            Friend ReadOnly Property InterButtonSpacingExtra() As Integer
                Get
                    Dim count As Integer = Math.Max(1, Me.Combo.DateButtons.Count)
                    Return Math.Max(0, (MyBase.SizeToShowAllMonths.Width - Me.DateButtonAreaSize.Width) \ count)
                End Get
            End Property

            Friend Overrides ReadOnly Property SizeToShowAllMonths() As Size
                Get
                    Dim months As Size = MyBase.SizeToShowAllMonths
                    If Not Me.Combo.DateButtonAreaVisible Then Return months
                    Dim area As Size = Me.DateButtonAreaSize
                    Return New Size(Math.Max(months.Width, area.Width), months.Height + area.Height + Me.DateButtonAreaSpacing.Height)
                End Get
            End Property

        End Class

        Protected Overrides Function CreateMetricInfo() As MetricInfo
            Return New ComboMetricsClass(Me)
        End Function

        Friend ReadOnly Property ComboMonthSizeInfo() As ComboMetricsClass
            Get
                Return CType(Me.MonthSizeInfo, ComboMetricsClass)
            End Get
        End Property

#End Region

#Region "Editor and value"

        Private _editor As CalendarCombo.CalendarComboEditor
        Private _owner As ComboEditorOwner
        Private _value As Object = DateTime.Today
        Private _dropDownControl As CalendarCombo.UltraCalendarDropDownControl
        Private _dropDownElement As CalendarCombo.UltraCalendarDropDownUIElement
        Private _keyActionMappings As CalendarCombo.KeyActionMappings
        Private _dateButtons As CalendarCombo.DateButtonsCollection
        Private _autoSelect As Boolean = True
        Private _dropDownAlignRight As Boolean
        Private _spinButtonsVisible As Boolean
        Private _buttonToolTip As ToolTip
        Friend InternalPreDropDownValue As Object
        Friend InternalPreDropDownSelection As SelectedDateRanges

        Public Event ValueChanged As EventHandler
        Public Event BeforeDropDown As CancelEventHandler
        Public Event AfterDropDown As EventHandler
        Public Event AfterCloseUp As EventHandler

        ''' <summary>The owner the combo's editor edits the combo's value through.</summary>
        Private Class ComboEditorOwner
            Inherits EmbeddableEditorOwnerBase

            Private ReadOnly _combo As UltraCalendarCombo

            Friend Sub New(ByVal combo As UltraCalendarCombo)
                Me._combo = combo
            End Sub

            Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
                Return Me._combo.Value
            End Function

            Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
                Return Me._combo
            End Function

            ''' <summary>The text box left while editing (Tab, a click elsewhere): the typed date is taken as Enter takes it.</summary>
            Public Overrides Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
                If editor.IsInEditMode Then Me._combo.PerformAction(CalendarCombo.CalendarComboAction.UpdateValue, False, False)
            End Sub

        End Class

        Friend ReadOnly Property Editor() As CalendarCombo.CalendarComboEditor
            Get
                If Me._editor Is Nothing Then Me._editor = New CalendarCombo.CalendarComboEditor(Me, True, Me.EmbeddableOwner)
                Return Me._editor
            End Get
        End Property

        Friend ReadOnly Property EmbeddableOwner() As EmbeddableEditorOwnerBase
            Get
                If Me._owner Is Nothing Then Me._owner = New ComboEditorOwner(Me)
                Return Me._owner
            End Get
        End Property

        ''' <summary>The date shown (or DBNull for none).</summary>
        Public Property Value() As Object
            Get
                Return Me._value
            End Get
            Set(ByVal value As Object)
                If value Is Nothing Then value = DBNull.Value
                If Object.Equals(value, Me._value) Then Return
                Me._value = value
                If TypeOf value Is DateTime AndAlso Me.CalendarInfo IsNot Nothing Then
                    Me.CalendarInfo.ActiveDay = Me.CalendarInfo.GetDay(CDate(value), True)
                End If
                Me.Text = If(TypeOf value Is DateTime, CDate(value).ToShortDateString(), String.Empty)
                ' While the value is edited, its text box shows the new value.
                If Me._editor IsNot Nothing AndAlso Me._editor.IsInEditMode Then Me._editor.SetText(Me._editor.DataValueToText(value, Me.EmbeddableOwner, Nothing))
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
                Me.Invalidate()
            End Set
        End Property

        ''' <summary>Moves the value a day on (Up) or back (Down), within the calendar's dates.</summary>
        Friend Sub Spin(ByVal direction As ScrollButton)
            If Not Me.CanSpin(direction) Then Return
            Me.Value = Me.SpinBaseDate().AddDays(If(direction = ScrollButton.Up, 1, -1))
        End Sub

        ''' <summary>Whether Spin can move the value that way (not past the calendar's first or last date).</summary>
        Friend Function CanSpin(ByVal direction As ScrollButton) As Boolean
            If direction <> ScrollButton.Up AndAlso direction <> ScrollButton.Down Then Return False
            Dim d As DateTime = Me.SpinBaseDate()
            Dim info As UltraCalendarInfo = Me.CalendarInfo
            If direction = ScrollButton.Up Then Return d.Date < If(info Is Nothing, DateTime.MaxValue.Date, info.MaxDate.Date)
            Return d.Date > If(info Is Nothing, DateTime.MinValue.Date, info.MinDate.Date)
        End Function

        Private Function SpinBaseDate() As DateTime
            If TypeOf Me._value Is DateTime Then Return CDate(Me._value)
            If Me.CalendarInfo IsNot Nothing Then Return Me.CalendarInfo.ActiveDay.Date
            Return DateTime.Today
        End Function

        Friend Sub RaiseTextChangedEvent()
            Me.OnTextChanged(EventArgs.Empty)
        End Sub

        ''' <summary>The focus the combo gets goes on to its editor's text box while editing, which keeps the keyboard.</summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If Me._editor IsNot Nothing AndAlso Me._editor.IsInEditMode Then Me._editor.TextBox.Focus()
        End Sub

        Friend Sub ResolveAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.WindowText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Public Property AutoSelect() As Boolean
            Get
                Return Me._autoSelect
            End Get
            Set(ByVal value As Boolean)
                Me._autoSelect = value
            End Set
        End Property

        Public Property DropDownAlignRight() As Boolean
            Get
                Return Me._dropDownAlignRight
            End Get
            Set(ByVal value As Boolean)
                Me._dropDownAlignRight = value
            End Set
        End Property

        Public Property SpinButtonsVisible() As Boolean
            Get
                Return Me._spinButtonsVisible
            End Get
            Set(ByVal value As Boolean)
                Me._spinButtonsVisible = value
                Me.Invalidate()
            End Set
        End Property

        Friend ReadOnly Property BorderStyleDropDownResolved() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

#End Region

#Region "Drop down"

        Friend ReadOnly Property InternalCalendarDropDownControl() As CalendarCombo.UltraCalendarDropDownControl
            Get
                If Me._dropDownControl Is Nothing Then Me._dropDownControl = New CalendarCombo.UltraCalendarDropDownControl(Me)
                Return Me._dropDownControl
            End Get
        End Property

        Friend ReadOnly Property CalendarDropDownUIElement() As CalendarCombo.UltraCalendarDropDownUIElement
            Get
                If Me._dropDownElement Is Nothing Then Me._dropDownElement = New CalendarCombo.UltraCalendarDropDownUIElement(Me.InternalCalendarDropDownControl, Me)
                Return Me._dropDownElement
            End Get
        End Property

        ''' <summary>The month calendar of the combo is the one in its drop down.</summary>
        Protected Friend Overrides Function CalendarControlUIElement() As ControlUIElementBase
            Return Me.CalendarDropDownUIElement
        End Function

        Friend Sub InternalMetricsChanged()
            Me.MetricsChanged()
        End Sub

        Friend Sub InternalInternalEnsureVisible(ByVal month As Month)
            Me.InternalEnsureVisible(month)
        End Sub

        ''' <summary>The drop down closed: the active day becomes the value unless the close was a cancel.</summary>
        Friend Sub InternalOnCalendarCloseUp(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent AfterCloseUp(Me, EventArgs.Empty)
        End Sub

        Friend Sub FireEvent(ByVal id As CalendarComboEventIds, ByVal e As EventArgs)
            Select Case id
                Case CalendarComboEventIds.BeforeDropDown
                    RaiseEvent BeforeDropDown(Me, CType(e, CancelEventArgs))
                Case CalendarComboEventIds.AfterDropDown
                    RaiseEvent AfterDropDown(Me, e)
            End Select
        End Sub

        ''' <summary>The day made active in the drop down (pressed or moved to by a key) becomes the value.</summary>
        Private Sub OnActiveDayChanged(ByVal sender As Object, ByVal e As AfterActiveDayChangedEventArgs)
            If Me._editor Is Nothing OrElse Not Me._editor.IsDroppedDown OrElse Me.CalendarInfo.ActiveDay Is Nothing Then Return
            Me.Value = Me.CalendarInfo.ActiveDay.Date
        End Sub

        Protected Overrides Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)
            MyBase.OnCalendarInfoAttach(newInfo, oldInfo)
            If oldInfo IsNot Nothing Then RemoveHandler oldInfo.AfterActiveDayChanged, AddressOf Me.OnActiveDayChanged
            If newInfo IsNot Nothing Then AddHandler newInfo.AfterActiveDayChanged, AddressOf Me.OnActiveDayChanged
        End Sub

#End Region

#Region "State and actions"

        Public ReadOnly Property KeyActionMappings() As CalendarCombo.KeyActionMappings
            Get
                If Me._keyActionMappings Is Nothing Then Me._keyActionMappings = New CalendarCombo.KeyActionMappings()
                Return Me._keyActionMappings
            End Get
        End Property

        Public ReadOnly Property CurrentState() As CalendarCombo.CalendarComboState
            Get
                Dim state As CalendarCombo.CalendarComboState = CalendarCombo.CalendarComboState.None
                If Me._editor IsNot Nothing AndAlso Me._editor.IsDroppedDown Then state = state Or CalendarCombo.CalendarComboState.DroppedDown Or CalendarCombo.CalendarComboState.VisibleMonths
                If Me.CalendarInfo IsNot Nothing AndAlso Me.CalendarInfo.ActiveDay IsNot Nothing Then state = state Or CalendarCombo.CalendarComboState.ActiveDay
                If Me._autoSelect Then state = state Or CalendarCombo.CalendarComboState.AutoCloseUp
                Return state
            End Get
        End Property

        ''' <summary>Carries out a key action: drop down and close, spin the date, or move in the month calendar.</summary>
        Public Overloads Function PerformAction(ByVal action As CalendarCombo.CalendarComboAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            Select Case action
                Case CalendarCombo.CalendarComboAction.DropDown
                    Return Me.Editor.DropDown()
                Case CalendarCombo.CalendarComboAction.CloseUp, CalendarCombo.CalendarComboAction.CancelCloseUp
                    If action = CalendarCombo.CalendarComboAction.CancelCloseUp AndAlso Me.InternalPreDropDownValue IsNot Nothing Then Me.Value = Me.InternalPreDropDownValue
                    Me.Editor.CloseUp()
                    Return True
                Case CalendarCombo.CalendarComboAction.ToggleDropDown
                    If Me.Editor.IsDroppedDown Then Me.Editor.CloseUp() Else Me.Editor.DropDown()
                    Return True
                Case CalendarCombo.CalendarComboAction.SpinUp, CalendarCombo.CalendarComboAction.SpinDown
                    If TypeOf Me._value Is DateTime Then Me.Value = CDate(Me._value).AddDays(If(action = CalendarCombo.CalendarComboAction.SpinUp, 1, -1))
                    Return True
                Case CalendarCombo.CalendarComboAction.ToggleDaySelection
                    ' With AutoCloseUp the day toggled in the drop down is picked.
                    Me.PerformCalendarAction(MonthCalendarAction.ToggleDaySelection, shift, control)
                    If (Me.CurrentState And CalendarCombo.CalendarComboState.AutoCloseUp) <> 0 Then Me.PerformAction(CalendarCombo.CalendarComboAction.UpdateValue, shift, control)
                    Return True
                Case CalendarCombo.CalendarComboAction.UpdateValue
                    ' The date typed while editing, else the calendar's active day (picked from the drop down, which closes).
                    If Me.Editor.IsInEditMode AndAlso Not Me.Editor.IsDroppedDown Then
                        Me.Value = Me.Editor.GetDateFromTextBoxText()
                    ElseIf Me.CalendarInfo IsNot Nothing AndAlso Me.CalendarInfo.ActiveDay IsNot Nothing Then
                        Me.Value = Me.CalendarInfo.ActiveDay.Date
                        Me.Editor.CloseUp()
                    End If
                    Return True
            End Select
            Dim calendarAction As MonthCalendarAction
            If Not System.Enum.TryParse(action.ToString(), calendarAction) Then Return False
            Return Me.PerformCalendarAction(calendarAction, shift, control)
        End Function

#End Region

#Region "Date buttons"

        Public ReadOnly Property DateButtons() As CalendarCombo.DateButtonsCollection
            Get
                If Me._dateButtons Is Nothing Then Me._dateButtons = New CalendarCombo.DateButtonsCollection(Me)
                Return Me._dateButtons
            End Get
        End Property

        Friend ReadOnly Property DateButtonAreaVisible() As Boolean
            Get
                Return Me._dateButtons IsNot Nothing AndAlso Me._dateButtons.Count > 0
            End Get
        End Property

        ''' <summary>The date a button stands for: today, the active day, the calendar's first or last date, or
        ''' its own date.</summary>
        Private Function GetButtonDate(ByVal button As CalendarCombo.DateButton) As DateTime
            Select Case button.Type
                Case DateButtonType.Today
                    Return DateTime.Today
                Case DateButtonType.ActiveDay
                    If Me.CalendarInfo.ActiveDay IsNot Nothing Then Return Me.CalendarInfo.ActiveDay.Date
                    Return DateTime.Today
                Case DateButtonType.MinDate
                    Return Me.CalendarInfo.MinDate
                Case DateButtonType.MaxDate
                    Return Me.CalendarInfo.MaxDate
                Case Else
                    Return button.Date
            End Select
        End Function

        ''' <summary>A button is enabled when its date can be picked.</summary>
        Friend Function IsDateButtonEnabled(ByVal button As CalendarCombo.DateButton) As Boolean
            If Me.CalendarInfo Is Nothing Then Return False
            Dim d As DateTime = Me.GetButtonDate(button)
            Return d >= Me.CalendarInfo.MinDate AndAlso d <= Me.CalendarInfo.MaxDate
        End Function

        ''' <summary>A pressed button picks its date (as the value, or as the active day to go on choosing).</summary>
        Friend Sub HandleDateButtonAction(ByVal button As CalendarCombo.DateButton)
            If Not Me.IsDateButtonEnabled(button) Then Return
            Dim d As DateTime = Me.GetButtonDate(button)
            If button.Action = DateButtonAction.SelectDay Then
                Me.CalendarInfo.ActiveDay = Me.CalendarInfo.GetDay(d, True)
                Me.InternalEnsureVisible(Me.CalendarInfo.ActiveDay.Month)
            Else
                Me.Value = d
                Me.Editor.CloseUp()
            End If
        End Sub

        Friend Sub DisplayButtonToolTip(ByVal button As CalendarCombo.DateButton)
            If button Is Nothing OrElse String.IsNullOrEmpty(button.ToolTip) Then Return
            If Me._buttonToolTip Is Nothing Then Me._buttonToolTip = New ToolTip(Me.InternalCalendarDropDownControl)
            Me._buttonToolTip.ToolTipText = button.ToolTip
            Me._buttonToolTip.Show(Cursor.Position)
        End Sub

        Friend Sub HideButtonToolTip()
            If Me._buttonToolTip IsNot Nothing Then Me._buttonToolTip.Hide()
        End Sub

        Friend Sub ResolveDateButtonAppearace(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Friend Sub ResolveDateButtonAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

#End Region

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.CalendarCombo

    Partial Public Class UltraCalendarDropDownControl

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim element As UltraCalendarDropDownUIElement = Me.CalendarCombo.CalendarDropDownUIElement
            element.Rect = Me.ClientRectangle
            element.Draw(e.Graphics, e.ClipRectangle, False, AlphaBlendMode.Optimized)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Me.CalendarCombo.CalendarDropDownUIElement.Rect = Me.ClientRectangle
            Me.Invalidate()
        End Sub

        ''' <summary>A day clicked is picked: the press made it the active day, the release makes it the value.</summary>
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim element As UIElement = Me.CalendarCombo.CalendarDropDownUIElement.ElementFromPoint(e.Location)
            If e.Button = MouseButtons.Left AndAlso element IsNot Nothing AndAlso element.GetAncestor(GetType(MonthViewMulti.DayUIElement)) IsNot Nothing Then
                Me.CalendarCombo.PerformAction(CalendarComboAction.UpdateValue, False, False)
            End If
        End Sub

    End Class

End Namespace
