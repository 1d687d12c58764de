' Displays weeks of days for one calendar owner through a tree of UI elements rooted at
' mainElement, and answers hit tests, appearance requests, week scrolling and accessibility
' queries by walking that tree. Keys pass through KeyActionMappings, checked against the bit mask
' CurrentState builds, and then PerformAction raises BeforePerformAction, runs
' PerformKeyActionHelper and raises AfterPerformAction. The first shown date is cached in
' firstVisibleDayValue and is rebuilt from the active day's month only while recalcFirstVisibleDay
' is set. Scrolling maps the scroll thumb, parked at its midpoint, to FirstScrollDate plus seven
' days per step, and deferred accessibility events fire from OnPaint.
#Region ".NET Imports"
Imports System.Drawing
Imports System.IO
Imports System.Resources
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Text
Imports System.Windows.Forms
Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Globalization
Imports Infragistics.Shared
#End Region

Namespace Infragistics.Win.UltraWinSchedule
#Region "UltraMonthViewSingle Class"

    ''' <summary>
    ''' The UltraMonthViewSingle control provides an easy-to-use mechanism to display activities on a monthly calendar that only displays appointments for a single calendar owner.
    ''' </summary>
    ''' <remarks>
    ''' <para class="body">The UltraMonthViewSingle control displays the days of the month, optionally adjusting the number of displayed days to show only working days of the week. Holiday and Note entries for the month and visible year are displayed on their respective days. A row of day of the week headers can be displayed, and the calendar owner allows appointments to be created, edited and displayed for any of the visible dates.
    ''' </para>
    ''' </remarks>
    <ToolboxBitmap(GetType(UltraMonthViewSingle)), Designer(GetType(UltraMonthViewSingleDesigner)), DefaultEvent("Click"), DefaultProperty("Name")>
    Public Class UltraMonthViewSingle
        Inherits UltraMonthViewSingleBase
        Implements IUltraLicensedComponent

#Region "Private Consts"

        ' Defaults
        Private Const defaultBorderStyleDayOfWeekHeader As UIElementBorderStyle = UIElementBorderStyle.Default
        ''' <summary>
        ''' Each default below is the value that the matching ShouldSerialize function compares
        ''' against, so the designer writes a property only when it differs. The matching Reset
        ''' method restores it. The backing fields further down start at the same values.
        ''' </summary>
        Private Const defaultBorderStyleWeekNumber As UIElementBorderStyle = UIElementBorderStyle.Default
        Private Const defaultDayOfWeekHeaderDisplayStyle As DayDisplayStyleEnum = DayDisplayStyleEnum.Auto
        Private Const defaultDayOfWeekHeadersVisible As Boolean = True
        ''' <summary>
        ''' Page Up and Page Down move five weeks at a time until ScrollChangeLarge is changed. With
        ''' seven days in a row, that moves the view 35 days.
        ''' </summary>
        Private Const defaultScrollChangeLarge As Integer = 5
        ''' <summary>
        ''' Five rows of weeks are shown by default. The VisibleWeeks setter rejects anything below
        ''' one.
        ''' </summary>
        Private Const defaultVisibleWeeks As Integer = 5
        Private Const defaultWeekendDisplayStyle As WeekendDisplayStyleEnum = WeekendDisplayStyleEnum.Compressed
        Private Const defaultWeekNumbersVisible As Boolean = False
        Private Const defaultYearDisplayStyle As YearDisplayStyleEnum = YearDisplayStyleEnum.FirstDayOfYear

#End Region ' Private Consts

#Region "Private Variables"

        ' Variables for this class
        Private mainElement As UltraMonthViewSingleUIElement = Nothing
        Private borderStyleDayOfWeekHeaderValue As UIElementBorderStyle = UIElementBorderStyle.Default
        Private borderStyleWeekNumberValue As UIElementBorderStyle = UIElementBorderStyle.Default
        Private dayOfWeekHeaderDisplayStyleValue As DayDisplayStyleEnum = DayDisplayStyleEnum.Auto
        Private dayOfWeekHeadersVisibleValue As Boolean = True
        Private weekNumbersVisibleValue As Boolean = False
        ''' <summary>
        ''' Created on the first read of KeyActionMappings and reused after that, so every key test
        ''' and action check in this class uses the same mapping collection.
        ''' </summary>
        Private keyActionMappingsValue As MonthViewSingle.KeyActionMappings = Nothing
        ''' <summary>
        ''' True means firstVisibleDayValue is stale. The next GetFirstVisibleDayAsDateTime call
        ''' rebuilds it from the active day's month, and InternalSetFirstVisibleDay then clears the
        ''' flag. WeekendDisplayStyle and the DaysOfWeek and FirstDayOfWeek change notifications set
        ''' it again.
        ''' </summary>
        Private recalcFirstVisibleDay As Boolean = True
        Private weekendDisplayStyleValue As WeekendDisplayStyleEnum = WeekendDisplayStyleEnum.Compressed
        ''' <summary>
        ''' Number of week rows laid out. The VisibleWeeks setter keeps it at one or more, and
        ''' ScrollDayIntoView uses it to place a date in the bottom row.
        ''' </summary>
        Private visibleWeeksValue As Integer = 5
        ''' <summary>
        ''' Cached first displayed date. ScrollControl adds or subtracts whole weeks directly from
        ''' this field, and ScrollDayIntoView refreshes it just before it scrolls.
        ''' </summary>
        Private firstVisibleDayValue As DateTime
        ''' <summary>
        ''' Starts as the default DateTime, January 1 of year 1. InitializeScrollbar treats that
        ''' exact date as not yet set and then seeds it, together with FirstScrollDate, from the
        ''' first visible day.
        ''' </summary>
        Private scrollDate As DateTime = Nothing
        Private scrollChangeLargeValue As Integer = 5
        ''' <summary>
        ''' Set by the ActiveDay change notification and consumed once in OnPaint. OnPaint then
        ''' sends a Focus accessibility event and clears the flag, so clients are told only after
        ''' the new active day has been drawn.
        ''' </summary>
        Private sendAccessibilityFocusEventOnPaint As Boolean = False
        ''' <summary>
        ''' Built once by ActivitiesAccessibleObject through CreateAccessibilityInstance(Me) and
        ''' then reused, so the activities node keeps one identity across queries.
        ''' </summary>
        Private activitiesAccessibleObjectValue As AccessibleObject = Nothing
        ''' <summary>
        ''' Has no initializer, so it holds the enum's zero value until the YearDisplayStyle setter
        ''' or ResetYearDisplayStyle assigns it.
        ''' </summary>
        Private yearDisplayStyleValue As YearDisplayStyleEnum

#End Region ' Private Variables

#Region "Constructor"

        ' Constructor
        ''' <summary>
        ''' Creates an instance of the UltraMonthViewSingle control
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so inherited state is in place before the license
            ' check and before the main UI element is created for this control.
            MyBase.New()

            ' Licensing
            Try
                ' LicenseManager.Validate either returns a license or throws. A
                ' FileNotFoundException is caught, so construction still completes with license
                ' left unset. Any other exception escapes the constructor.
                Me.license = TryCast(System.ComponentModel.LicenseManager.Validate(GetType(UltraMonthViewSingle), Me), UltraLicense)
            Catch ex As FileNotFoundException
            End Try

            ' mainElement is the root of every layout and hit-test walk in this class.
            ' ControlUIElement returns it, and the many DirtyChildElements calls re-lay out its
            ' subtree.
            mainElement = New UltraMonthViewSingleUIElement(Me)

            ' Gives a new control a 300 by 225 pixel size at the origin. BoundsSpecified.All
            ' applies both the location and the size.
            Me.SetBoundsCore(0, 0, 300, 225, BoundsSpecified.All)
        End Sub

        ''' <summary>
        ''' Always returns Nothing. The property exists for the designer: the Editor attribute opens
        ''' an about dialog from the property grid, and the other attributes keep it design-only and
        ''' out of serialized code.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never), LocalizedCategory("LC_Design"), LocalizedDescription("LD_UltraMonthViewSingle_P_About"), DesignOnly(True)>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <ParenthesizePropertyName(True)>
        <Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))>
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Implements IUltraLicensedComponent.License privately, so the license is reachable
        ''' through the interface but is not a public member of the control.
        ''' </summary>
        Private ReadOnly Property LicenseInfo() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.license
            End Get
        End Property

#End Region ' Constructor

#Region "Functions"

#Region "Non-Browsable"

#Region "Protected"

        ''' <summary>
        ''' Handles KeyBoardMaps and returns True if a keystroke maps to an action.
        ''' </summary>
        ''' <param name="keyData">Keystroke</param>
        ''' <returns>True if keystroke is an action</returns>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' Without focus no key is claimed, so the form keeps its normal handling of arrows,
            ' Tab and similar keys for other controls.
            If Not MyBase.ContainsFocus Then
                Return False
            End If

            ' A key counts as input when KeyActionMappings has a mapping for it that fits the
            ' current state mask. Returning True stops Windows Forms from treating the key as a
            ' dialog navigation key, so it reaches this control's key handling instead.
            If Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState)) Then
                Return True
            End If

            ' Keys with no mapping fall back to the standard Control rule.
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' Releases the unmanaged resources used by the <see cref="UltraMonthViewSingleBase"/> and optionally releases the managed resources.
        ''' </summary>
        ''' <param name="disposing">True to release both managed and unmanaged resources; False to release only unmanaged resources.</param>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            ' The license is released only on an explicit Dispose, not during finalization. The
            ' field is cleared so that a second Dispose skips it.
            If disposing AndAlso license IsNot Nothing Then
                Me.license.Dispose()
                Me.license = Nothing
            End If

            ' Base disposal runs last, so the base class can still reach members of this control
            ' while it tears down.
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Ties the base class's layout, painting and hit testing to the root element created in
        ''' the constructor.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                Return Me.mainElement
            End Get
        End Property

#End Region ' Protected

#End Region ' Non-Browsable

#Region "Public"

#Region "Browsable"

        ''' <summary>
        ''' Get the State of the MonthViewSingle control.
        ''' </summary>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <Browsable(False)>
        Public ReadOnly Property CurrentState() As MonthViewSingle.UltraMonthViewSingleState
            Get
                'initialize state
                Dim state As Long = 0

                '*** ActiveDay ***
                If Me.CalendarInfo.ActiveDay IsNot Nothing Then
                    ' The mask is built by OR-ing one flag for each condition that holds.
                    ' KeyActionMappings receives it as an Integer and tests it against each
                    ' mapping's state requirements, so adding a condition here can enable or
                    ' disable existing key mappings.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActiveDayExists)
                End If

                '*** Day ***
                If Me.EditorInfoProvider.IsInEditMode Then
                    ' Edit mode is read from EditorInfoProvider, the same object whose
                    ' ExitEditMode is called throughout this class.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.IsInEditMode)
                End If

                'is the pivot item an activity?
                If Not (TypeOf pivotItem Is Day) AndAlso Not (TypeOf pivotItem Is Week) AndAlso pivotItem IsNot Nothing Then
                    ' A pivot that is neither a Day nor a Week, such as an appointment, holiday or
                    ' note, counts as an activity. A missing pivot sets neither this flag nor
                    ' IsDayObject.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.PivotItemIsActivity)
                End If

                'is the current pivotItem a day?
                If TypeOf pivotItem Is Day Then
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.IsDayObject)
                End If

                'is the first visible day the active day?
                If RemoveTime(Me.GetFirstVisibleDayAsDateTime) = RemoveTime(Me.CalendarInfo.ActiveDay.Date) Then
                    ' The time is stripped from both sides so only calendar dates are compared. An
                    ' active day carrying a time part still matches the first visible day.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActiveDayIsFirstVisibleDay)
                End If

                'is the active day the first visible day in its week?
                If Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.ActiveDay.Date).Date = Me.CalendarInfo.ActiveDay.Date.Date Then
                    ' GetFirstVisibleDateInWeekFromDate walks the active date back to the start of
                    ' its displayed row; if that is the active date itself, the day is first in
                    ' its row. With rows starting Monday, a Monday active day sets this flag and a
                    ' Wednesday one does not.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActiveDayIsFirstVisibleDayInWeek)
                End If

                'is the last visible day the active day?
                If RemoveTime(Me.GetLastVisibleDayAsDateTime) = RemoveTime(Me.CalendarInfo.ActiveDay.Date) Then
                    ' The last visible day is the bottom-right day element that
                    ' GetLastVisibleDayAsDateTime finds, so this flag depends on the current
                    ' layout.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActiveDayIsLastVisibleDay)
                End If

                'is active day a saturday?
                If TypeOf pivotItem Is Day Then
                    Dim currDay As Day = TryCast(Me.pivotItem, Day)
                    ' The weekend flags are set only in Compressed style, where
                    ' GetNumberOfVisibleHeaders counts Saturday and Sunday as one column. Under
                    ' Full style a Saturday pivot sets no flag here.
                    If currDay.DayOfWeek.DayOfTheWeek = DayOfWeekEnum.Saturday AndAlso Me.WeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed Then
                        state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.DayIsSaturday)
                    End If
                End If
                'is active day a sunday
                If TypeOf pivotItem Is Day Then
                    Dim currDay As Day = TryCast(Me.pivotItem, Day)
                    ' Same test for Sunday. Both checks read the pivot day, not
                    ' CalendarInfo.ActiveDay, so they reflect the day that keyboard moves are
                    ' anchored on.
                    If currDay.DayOfWeek.DayOfTheWeek = DayOfWeekEnum.Sunday _
                        AndAlso Me.WeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed Then
                        state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.DayIsSunday)
                    End If
                End If

                '*** Activity ***
                'at least one appointment is selected
                If Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                    ' Only appointments count here. A selected holiday or note on its own does not
                    ' set ActivityIsSelected.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActivityIsSelected)
                End If

                'no activity is selected
                If Me.CalendarInfo.SelectedAppointments.Count = 0 _
                    AndAlso Me.CalendarInfo.SelectedHolidays.Count = 0 _
                    AndAlso Me.CalendarInfo.SelectedNotes.Count = 0 Then
                    ' DayIsSelected means that no appointment, holiday or note is selected. It
                    ' does not check the selected days, so it is set even when no day is selected.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.DayIsSelected)
                End If

                If Me.AutoAppointmentDialog = True Then
                    ' Reflects AutoAppointmentDialog, so mappings for the appointment dialog
                    ' action can depend on it.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.AllowAppointmentDialog)
                End If

                'Is active activity locked?
                If TypeOf pivotItem Is Appointment AndAlso CType(pivotItem, Appointment).LockedResolved = True Then
                    ' Lock status comes from LockedResolved. Appointments and notes both set the
                    ' same ActivityIsLocked bit, and holidays never set it.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActivityIsLocked)
                End If
                'Is active activity locked?
                If TypeOf pivotItem Is Note AndAlso CType(pivotItem, Note).LockedResolved = True Then
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.ActivityIsLocked)
                End If

                If Me.CalendarInfo.NextDayIsInMinMaxRange Then
                    ' The range flags come straight from CalendarInfo, so keyboard moves past
                    ' MinDate or MaxDate can be excluded by their state requirements.
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.NextDayInMinMaxRange)
                End If

                If Me.CalendarInfo.PreviousDayIsInMinMaxRange Then
                    state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.PreviousDayInMinMaxRange)
                End If

                ' Distinguishes what kind of item is being edited. When editModeActivity is
                ' Nothing or of another type, neither bit is set, even in edit mode.
                If Me.EditorInfoProvider.IsInEditMode AndAlso Not Me.editModeActivity Is Nothing Then
                    If TypeOf Me.editModeActivity Is Appointment Then
                        state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.EditModeActivityIsAppointment)
                    ElseIf TypeOf Me.editModeActivity Is Note Then
                        state = state Or CInt(MonthViewSingle.UltraMonthViewSingleState.EditModeActivityIsNote)
                    End If
                End If

                ' The Long accumulator is narrowed to Integer and then cast back to the state
                ' enum.
                Return CType(CInt(state), MonthViewSingle.UltraMonthViewSingleState)
            End Get
        End Property

        ' PerformKey method for bubbling up the action to the site
        Protected Friend Overridable Function PerformKeyAction(ByVal actionCode As System.Enum, ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
            ' AndAlso short-circuits, so PerformAction runs only when the action is allowed in the
            ' current state. PerformAction repeats the check itself because it is also public.
            Return (Me.KeyActionMappings.IsActionAllowed(CType(CType(actionCode, MonthViewSingle.UltraMonthViewSingleAction), [Enum]), CInt(Me.CurrentState)) _
                AndAlso Me.PerformAction(CType(actionCode, MonthViewSingle.UltraMonthViewSingleAction), shiftKeyDown, ctlKeyDown))
        End Function

        ''' <summary>
        ''' Executes the specified action on the control.
        ''' </summary>
        ''' <param name="actionCode">The action to be performed.</param>
        ''' <param name="shift">true to specify that the SHIFT key was down when the action was performed.</param>
        ''' <param name="control">true to specify that the CTRL key was down when the action was performed.</param>
        ''' <returns>Boolean value indicating result of action processing.</returns>
        Public Overridable Function PerformAction(ByVal actionCode As MonthViewSingle.UltraMonthViewSingleAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean

            ' Callers can pass any action. One that is not allowed in the current state is
            ' rejected before any event is raised.
            If Not Me.KeyActionMappings.IsActionAllowed(CType(actionCode, [Enum]), CInt(Me.CurrentState)) Then
                Return False
            End If

            Dim args As New BeforeMonthViewSinglePerformActionEventArgs(actionCode)

            ' BeforePerformAction handlers see the action code and can set Cancel to stop it. A
            ' cancelled action raises no AfterPerformAction event.
            Me.OnBeforePerformAction(args)

            If args.Cancel Then
                Return False
            End If

            ' The caller receives the helper's result, but AfterPerformAction is raised whether
            ' the helper succeeded or not.
            Dim result As Boolean = Me.PerformKeyActionHelper(actionCode, shift, control)

            Dim args2 As New AfterMonthViewSinglePerformActionEventArgs(actionCode)

            Me.OnAfterPerformAction(args2)

            Return result
        End Function

        ''' <summary>
        ''' Dispatches one action. Scrolling, tabbing between activities, edit mode, removal, the
        ''' appointment dialog and new appointments are handled directly and return True. Every
        ''' other action is a navigation move, resolved by GetSelectableItem and applied through the
        ''' item's selection strategy.
        ''' </summary>
        Private Function PerformKeyActionHelper(ByVal actionCode As MonthViewSingle.UltraMonthViewSingleAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean

            Dim item As ISelectableItem = Nothing
            Dim selectionStrategy As ISelectionStrategy
            Dim performAction As Boolean
            Dim success As Boolean

            Select Case actionCode

                Case MonthViewSingle.UltraMonthViewSingleAction.ScrollDownByLargeChange
                    ' ScrollChangeLarge counts weeks, so with the default of 5 the view moves 35
                    ' days. Events fire because the last argument is True.
                    Me.ScrollControl(Me.ScrollChangeLarge, False, ScrollEventType.LargeIncrement, True)
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.ScrollUpByLargeChange
                    Me.ScrollControl(Me.ScrollChangeLarge, True, ScrollEventType.LargeDecrement, True)
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.NextActivityByTab
                    ' Looks for the activity after the current pivot. A pivoted activity is
                    ' unselected first, so only the newly found item stays selected.
                    item = Me.GetNextVisibleActivity(False)
                    If TypeOf pivotItem Is Appointment OrElse TypeOf pivotItem Is Note OrElse TypeOf pivotItem Is Holiday Then
                        If pivotItem.IsSelected Then
                            Me.GetSelectionManager.UnselectItem(pivotItem, False)
                        End If
                    End If
                    If item Is Nothing Then
                        ' When nothing follows the pivot, the search wraps to the first activity
                        ' at or after the first visible day, so Tab cycles through the visible
                        ' activities.
                        item = Me.GetNextVisibleActivity(Me.GetFirstVisibleDayAsDateTime, False)
                    End If
                    If item IsNot Nothing Then
                        ' Selecting and then pivoting anchors later keyboard moves on the found
                        ' item.
                        Me.GetSelectionManager.SelectItem(item, True)
                        Me.GetSelectionManager.SetPivotItem(item, False)
                        If TypeOf item IsNot Holiday Then
                            Dim currNote As Note = TryCast(item, Note)
                            ' Locked notes and appointments are only selected, never put into edit
                            ' mode; the method returns before reaching EditActivity.
                            If currNote IsNot Nothing AndAlso currNote.LockedResolved = True Then
                                currNote.Selected = True
                                Return True
                            End If
                            Dim currAppt As Appointment = TryCast(item, Appointment)
                            If currAppt IsNot Nothing AndAlso currAppt.LockedResolved = True Then
                                currAppt.Selected = True
                                Return True
                            End If
                            'Edit the found item.
                            Me.EditActivity(item)
                        Else
                            ' Holidays are not edited. Leaving edit mode with True saves any open
                            ' edit on the previous activity.
                            Me.EditorInfoProvider.ExitEditMode(True)
                        End If
                    Else
                        ' With no activity anywhere in view, any open edit is saved and closed.
                        Me.EditorInfoProvider.ExitEditMode(True)
                    End If
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.PreviousActivityByTab
                    ' Mirror of the Tab case: it searches backward from the pivot and wraps to the
                    ' last visible day when nothing comes before it.
                    item = Me.GetNextVisibleActivity(True)
                    If TypeOf Me.pivotItem Is Appointment OrElse TypeOf Me.pivotItem Is Note OrElse TypeOf Me.pivotItem Is Holiday Then
                        If Me.pivotItem.IsSelected Then
                            Me.GetSelectionManager.UnselectItem(Me.pivotItem, False)
                        End If
                    End If
                    If item Is Nothing Then
                        item = Me.GetNextVisibleActivity(Me.GetLastVisibleDayAsDateTime, True)
                    End If
                    If item IsNot Nothing Then
                        Me.GetSelectionManager.SelectItem(item, True)
                        Me.GetSelectionManager.SetPivotItem(item, False)
                        If TypeOf item IsNot Holiday Then
                            Dim currNote As Note = TryCast(item, Note)
                            If currNote IsNot Nothing AndAlso currNote.LockedResolved = True Then
                                currNote.Selected = True
                                Return True
                            End If
                            Dim currAppt As Appointment = TryCast(item, Appointment)
                            If currAppt IsNot Nothing AndAlso currAppt.LockedResolved = True Then
                                currAppt.Selected = True
                                Return True
                            End If
                            'Edit the found item.
                            Me.EditActivity(item)
                        Else
                            Me.EditorInfoProvider.ExitEditMode(True)
                        End If
                    Else
                        Me.EditorInfoProvider.ExitEditMode(True)
                    End If
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.EnterEditMode
                    ' Only a pivoted appointment, note or day is edited. Holidays and an empty
                    ' pivot are ignored, and the action still reports True.
                    If Me.pivotItem IsNot Nothing AndAlso TypeOf Me.pivotItem IsNot Holiday Then
                        Me.EditActivity(Me.pivotItem)
                    End If
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.ExitEditModeAndSaveChanges
                    ' True commits the editor's text and False discards it. Both cases return True
                    ' whether or not an editor was open.
                    Me.EditorInfoProvider.ExitEditMode(True)
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.ExitEditModeAndCancelChanges
                    Me.EditorInfoProvider.ExitEditMode(False)
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.RemoveSelectedActivities
                    Me.RemoveSelectedActivities()
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.DisplayAppointmentDialog
                    Me.DisplayAppointmentDialog()
                    Return True

                Case MonthViewSingle.UltraMonthViewSingleAction.AddNewAppointment
                    Me.AddNewAppointmentForSelectedDays()
                    Return True

                Case Else
                    ' For navigation actions, GetSelectableItem turns the action into the Day to
                    ' move to, measured from the active day.
                    item = Me.GetSelectableItem(actionCode, shift, control)
                    If item IsNot Nothing Then
                        selectionStrategy = Me.GetSelectionManager.GetSelectionStrategy(item)
                        If selectionStrategy IsNot Nothing Then
                            performAction = False
                            ' The two tests reduce to: performAction is True only when the action
                            ' is ToggleDaySelection and Ctrl is held. Plain navigation passes
                            ' False, so the strategy moves without toggling.
                            If actionCode = MonthViewSingle.UltraMonthViewSingleAction.ToggleDaySelection Then
                                performAction = True
                            End If
                            If Not control Then
                                performAction = False
                            End If
                            ' The strategy decides how shift and control extend or change the
                            ' selection for the target item.
                            success = selectionStrategy.ProcessKeyBoardItem(item, shift, control, performAction)
                            If success Then
                                ' Update repaints invalidated areas at once, so the new selection
                                ' is drawn before the next key is processed.
                                Me.Update()
                            End If
                            Return success
                        End If
                    End If
            End Select

            ' Reached when the action yields no item or the item has no selection strategy, which
            ' tells callers that nothing was done.
            Return False
        End Function

#Region "BorderStyleDayOfWeekHeader"
        <LocalizedDescription("LD_UltraMonthViewSingle_P_BorderStyleDayOfWeekHeader")>
        <LocalizedCategory("LC_Appearance")>
        Public Property BorderStyleDayOfWeekHeader() As UIElementBorderStyle
            Get
                Return Me.borderStyleDayOfWeekHeaderValue
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' Enum.IsDefined rejects integers cast to the enum that are not named members, so
                ' only real border styles are stored.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_91"))
                End If

                ' The tree is re-laid out only on an actual change; assigning the current value
                ' does nothing.
                If Me.borderStyleDayOfWeekHeaderValue <> Value Then
                    Me.borderStyleDayOfWeekHeaderValue = Value
                    Me.mainElement.DirtyChildElements(True)
                End If
            End Set
        End Property

#End Region ' BorderStyleDayOfWeekHeader

#Region "BorderStyleWeekNumber"

        ''' <summary>
        ''' Indicates the <see cref="Infragistics.Win.UIElementBorderStyle"/> for the WeekNumber.
        ''' </summary>
        ''' <remarks><seealso cref="WeekNumbersVisible"/></remarks>
        <LocalizedDescription("LD_UltraMonthViewSingle_P_BorderStyleWeekNumber")>
        <LocalizedCategory("LC_Appearance")>
        Public Property BorderStyleWeekNumber() As UIElementBorderStyle
            Get
                Return Me.borderStyleWeekNumberValue
            End Get
            Set(ByVal Value As UIElementBorderStyle)
                ' Unlike the header setter, this one dirties the element tree even when the value
                ' is unchanged.
                If Not System.Enum.IsDefined(GetType(UIElementBorderStyle), Value) Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_92"))
                End If

                Me.borderStyleWeekNumberValue = Value
                Me.mainElement.DirtyChildElements(True)
            End Set
        End Property

        <LocalizedDescription("LD_UltraMonthViewSingle_P_YearDisplayStyle")>
        <LocalizedCategory("LC_Appearance")>
        Public Property YearDisplayStyle() As YearDisplayStyleEnum
            Get
                Return Me.yearDisplayStyleValue
            End Get
            Set(ByVal value As YearDisplayStyleEnum)

                ' The validity check sits inside the change test, so assigning the stored value
                ' returns quietly without validating.
                If value <> Me.yearDisplayStyleValue Then
                    If Not System.Enum.IsDefined(GetType(YearDisplayStyleEnum), value) Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_93"))
                    Else
                        Me.yearDisplayStyleValue = value
                        ' Dirtying the root with True also invalidates the control, so the year
                        ' text is redrawn in the new style.
                        ControlUIElement.DirtyChildElements(True)
                    End If
                End If

            End Set
        End Property

        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraMonthViewSingle_P_DayOfWeekHeaderDisplayStyle")>
        Public Property DayOfWeekHeaderDisplayStyle() As DayDisplayStyleEnum
            Get
                Return Me.dayOfWeekHeaderDisplayStyleValue
            End Get
            Set(ByVal value As DayDisplayStyleEnum)

                ' Same pattern as YearDisplayStyle: unchanged values are ignored, undefined ones
                ' throw, and valid changes dirty the whole element tree.
                If value <> Me.dayOfWeekHeaderDisplayStyleValue Then
                    If Not System.Enum.IsDefined(GetType(DayDisplayStyleEnum), value) Then
                        Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_94"))
                    Else
                        Me.dayOfWeekHeaderDisplayStyleValue = value
                        Me.ControlUIElement.DirtyChildElements(True)
                    End If
                End If
            End Set
        End Property
#End Region ' BorderStyleWeekNumber

#Region "DayOfWeekHeadersVisible"

        ''' <summary>
        ''' When True, the calendar will display a row of day of the week headers across the top of the control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Holiday and note entries are not displayed in the row of day of week headers.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraMonthViewSingle_P_DayOfWeekHeadersVisible")>
        <LocalizedCategory("LC_Appearance")>
        Public Property DayOfWeekHeadersVisible() As Boolean
            Get
                Return Me.dayOfWeekHeadersVisibleValue
            End Get
            Set(ByVal Value As Boolean)
                ' Only a real change triggers work. Here that work is costly because the tree is
                ' rebuilt at once.
                If Me.dayOfWeekHeadersVisibleValue <> Value Then
                    Me.dayOfWeekHeadersVisibleValue = Value

                    ' The tree is dirtied and then verified immediately, so code that reads
                    ' element rectangles, such as DisplayRectangle, sees the new layout before the
                    ' next paint.
                    Me.ControlUIElement.DirtyChildElements()

                    ' Recalculate everything.
                    Me.ControlUIElement.VerifyChildElements()
                End If

            End Set
        End Property

#End Region ' DayOfWeekHeadersVisible

#Region "WeekNumbersVisible"

        ''' <summary>
        ''' Set to True to make WeekNumbers visible.
        ''' </summary>
        <LocalizedCategory("LC_Appearance")>
        <LocalizedDescription("LD_UltraMonthViewSingle_P_WeekNumbersVisible")>
        Public Property WeekNumbersVisible() As Boolean
            Get
                Return Me.weekNumbersVisibleValue
            End Get
            Set(ByVal Value As Boolean)

                ' Showing or hiding week numbers changes the width that GetPreWeekAreaWidth
                ' reports, so the whole tree is dirtied.
                If Me.weekNumbersVisibleValue <> Value Then
                    Me.weekNumbersVisibleValue = Value
                    Me.ControlUIElement.DirtyChildElements(True)
                End If

            End Set
        End Property

#End Region ' WeekNumberVisible

#Region "WeekendsVisible"

        ''' <summary>
        ''' Gets or Sets how the weekend days are displayed.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewSingle_P_WeekendDisplayStyle")>
        <LocalizedCategory("LC_Appearance")>
        Public Property WeekendDisplayStyle() As Infragistics.Win.UltraWinSchedule.WeekendDisplayStyleEnum
            Get
                Return Me.weekendDisplayStyleValue
            End Get
            Set(ByVal Value As Infragistics.Win.UltraWinSchedule.WeekendDisplayStyleEnum)

                ' Returning early on an unchanged value also skips validation and the
                ' accessibility reorder notice.
                If Me.weekendDisplayStyleValue = Value Then
                    Return
                End If

                If Not System.Enum.IsDefined(GetType(Infragistics.Win.UltraWinSchedule.WeekendDisplayStyleEnum), Value) Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_95"))
                End If

                ' The first visible day depends on this style: when rows would start on Saturday
                ' or Sunday, Compressed moves the start to the visible day after Sunday. The
                ' cached date is therefore flagged for recomputation.
                Me.weekendDisplayStyleValue = Value
                Me.recalcFirstVisibleDay = True
                Me.ControlUIElement.DirtyChildElements(True)

                ' Deferred until OnPaint, which sends one Reorder accessibility event after the
                ' new layout has been drawn.
                Me.sendAccessibilityReorderEventOnPaint = True
            End Set
        End Property

#End Region ' WeekendsVisible

#Region "VisibleWeeks"

        ''' <summary>
        ''' Get or set the number of weeks displayed in the view.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraMonthViewSingle_P_VisibleWeeks")>
        Public Property VisibleWeeks() As Integer
            Get
                Return Me.visibleWeeksValue
            End Get
            Set(ByVal Value As Integer)

                ' Compares through the property, so an unchanged assignment exits before
                ' validation.
                If Me.VisibleWeeks = Value Then
                    Return
                End If

                ' Zero or negative row counts throw. There is no upper bound here.
                If Value < 1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_96"))
                End If

                Me.visibleWeeksValue = Value
                Me.ControlUIElement.DirtyChildElements(True)

                ' The row count changes the set of day children, so accessibility clients are told
                ' to reorder on the next paint.
                Me.sendAccessibilityReorderEventOnPaint = True
            End Set
        End Property

#End Region ' VisibleWeeks

#Region "FirstVisibleDay"

        ''' <summary>
        ''' Returns the Day object for the first displayed day.
        ''' </summary>
        ''' <value>An Infragistics.Win.UltraWinSchedule.Day object.</value>
        <Browsable(False)>
        Public Overrides ReadOnly Property FirstVisibleDay() As Day
            Get
                ' Returns the Day object that CalendarInfo gives for the first displayed date.
                ' Without CalendarInfo the property yields Nothing, even though a date was
                ' computed.
                Dim dt As DateTime = Me.GetFirstVisibleDayAsDateTime
                ' Can have null reference
                If Not Me.CalendarInfo Is Nothing Then
                    Return Me.CalendarInfo.GetDay(dt, True)
                End If
                Return Nothing
            End Get
        End Property

#End Region ' FirstVisibleDay

#Region "KeyActionMappings"

        ''' <summary>
        ''' A collection which maintains the mapping between actions and keypresses.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">KeyActionMappings determine which actions a keyboard can perform.</p>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property KeyActionMappings() As MonthViewSingle.KeyActionMappings
            Get
                ' Lazy creation means the property never returns Nothing.
                If Me.keyActionMappingsValue Is Nothing Then
                    Me.keyActionMappingsValue = New MonthViewSingle.KeyActionMappings
                End If

                Return Me.keyActionMappingsValue
            End Get
        End Property

#End Region ' KeyActionMappings

#Region "UIElement"

        ''' <summary>
        ''' Returns the control's <see cref="UltraMonthViewSingleUIElement"/>. Used to obtain information about the control at a specific location.
        ''' </summary>
        ''' <value>An <see cref="UltraMonthViewSingleUIElement"/> object.</value>
        ''' <remarks>Can be useful in determining where the user clicked on the control.</remarks>
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        <LocalizedDescription("LD_UltraMonthViewSingle_P_UIElement"), LocalizedCategory("LC_Data"), Browsable(False)>
        Public ReadOnly Property UIElement() As UltraMonthViewSingleUIElement
            Get
                ' In this class ControlUIElement returns mainElement, which is an
                ' UltraMonthViewSingleUIElement, so the cast matches.
                Return CType(Me.ControlUIElement, UltraMonthViewSingleUIElement)
            End Get
        End Property

#End Region ' UIElement

#End Region ' Browsable

#Region "ScrollChangeLarge"

        ''' <summary>
        ''' The number of weeks to scroll through when the user presses the "Page Up" or "Page Down" key.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), LocalizedDescription("LD_UltraMonthViewSingle_P_ScrollChangeLarge")>
        Public Overrides Property ScrollChangeLarge() As Integer
            Get
                Return Me.scrollChangeLargeValue
            End Get
            Set(ByVal Value As Integer)
                ' At least one week per page is required; zero or a negative value throws before
                ' anything is stored.
                If Value < 1 Then
                    Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_109"))
                End If

                Me.scrollChangeLargeValue = Value
                ' The scroll bar's LargeChange is kept equal, so paging with the bar moves the
                ' same number of weeks as the keyboard action.
                Me.vScrollBar.LargeChange = Me.scrollChangeLargeValue
            End Set
        End Property

#End Region ' ScrollChangeLarge

#Region "DisplayRectangle"

        ''' <summary>
        ''' Gets a value indicating the bounding rectangle for all the display items.
        ''' The returned rectangle is in the control's coordinates.
        ''' </summary>
        <LocalizedCategory("LC_Data"), LocalizedDescription("LD_UltraMonthViewSingle_P_DisplayRectangle")>
        Public Overrides ReadOnly Property DisplayRectangle() As Rectangle
            Get
                ' With owner grouping, the display area is the owner area inside its borders.
                ' Otherwise it is assembled from the month area plus the day-of-week header row
                ' and the week number column.
                Dim ownerAreaUIElem As MonthViewSingle.OwnerAreaUIElement
                If Me.IsAppointmentGroupingInEffect Then
                    ownerAreaUIElem = TryCast(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement)), MonthViewSingle.OwnerAreaUIElement)
                    If ownerAreaUIElem IsNot Nothing Then
                        Dim result As Rectangle = ownerAreaUIElem.RectInsideBorders

                        ' The horizontal scroll bar sits inside the owner area, so its system
                        ' height is taken off the bottom. An owner area 300 pixels tall with a 17
                        ' pixel bar gives 283.
                        If Me.ShouldDisplayHorizontalScrollBar Then
                            result.Height -= SystemInformation.HorizontalScrollBarHeight
                        End If

                        Return result
                    End If
                End If

                ' Get monthAreaUIElem
                Dim monthAreaUIElem As MonthViewSingle.MonthAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

                ' If no monthAreaUIElement is found than return an empty rectangle
                If monthAreaUIElem Is Nothing Then
                    ' Before the element tree is built there is no month area, so an empty
                    ' rectangle is returned instead of throwing.
                    Return New Rectangle(0, 0, 0, 0)
                End If

                ' Use the dimensions of the month area
                Dim left As Integer = monthAreaUIElem.Rect.Left
                ' The calculation starts from the month area, which holds only the week rows.
                Dim top As Integer = monthAreaUIElem.Rect.Top
                Dim width As Integer = monthAreaUIElem.Rect.Width
                Dim height As Integer = monthAreaUIElem.Rect.Height

                ' Check to see if DayOfWeekHeadersVisible
                If Me.DayOfWeekHeadersVisible Then

                    ' Get the dayOfWeekHeaderAreaUIElem
                    Dim dayOfWeekHeaderAreaUIElem As Rectangle = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.DayOfWeekHeaderAreaUIElement)).Rect

                    ' Adjust for the DayOfWeekHeaderAreaUIElem
                    top = dayOfWeekHeaderAreaUIElem.Top
                    ' The header row sits above the month area, so the top moves up to the header
                    ' and the header height is added. A month area at top 20 with height 180 and a
                    ' 20 pixel header at top 0 gives top 0 and height 200.
                    height += dayOfWeekHeaderAreaUIElem.Height

                End If

                ' If Week Numbers are visible, adjust for the pre week area.
                Dim preWeekAreaUIElem As MonthViewSingle.PreWeekAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.PreWeekAreaUIElement)), MonthViewSingle.PreWeekAreaUIElement)
                ' Week numbers are included only when the element exists and WeekNumbersVisible is
                ' True.
                If preWeekAreaUIElem IsNot Nothing AndAlso Me.WeekNumbersVisible Then

                    'Adjust for preWeekAreaUIElem
                    Dim preWeekAreaUIElemRect As Rectangle = preWeekAreaUIElem.Rect
                    left = preWeekAreaUIElemRect.Left
                    ' The week number column is on the left, so left moves to its edge and its
                    ' width is added, mirroring the header adjustment.
                    width += preWeekAreaUIElemRect.Width
                End If
                Return New Rectangle(left, top, width, height)
            End Get

        End Property

#End Region ' DisplayRectangle

#Region "GetDayFromPoint"

        ''' <summary>
        ''' Point overload; it unpacks X and Y into the coordinate overload, as the other point
        ''' overloads below do.
        ''' </summary>
        Overloads Function GetDayFromPoint(ByVal point As Point) As Day
            Return Me.GetDayFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' Returns the Day for the day cell under the point, or Nothing over headers, week numbers
        ''' or empty space.
        ''' </summary>
        Overrides Function GetDayFromPoint(ByVal x As Integer, ByVal y As Integer) As Day
            Dim dayUIElement As MonthViewSingle.DayUIElement = Me.GetDayUIElementFromPoint(x, y)
            If dayUIElement IsNot Nothing Then
                Return dayUIElement.Day
            End If

            Return Nothing
        End Function

#End Region 'GetDayFromPoint

#Region "GetWeekFromPoint"

        Overloads Function GetWeekFromPoint(ByVal point As Point) As Week
            Return Me.GetWeekFromPoint(point.X, point.Y)
        End Function

        ''' <summary>
        ''' A point in a day cell gives that date's Week. Otherwise a point on a week number gives
        ''' the week of that row's first visible day, so the week column can be hit tested too.
        ''' </summary>
        Overrides Function GetWeekFromPoint(ByVal x As Integer, ByVal y As Integer) As Week

            Dim dayUIElement As MonthViewSingle.DayUIElement = Me.GetDayUIElementFromPoint(x, y)
            If dayUIElement IsNot Nothing Then
                Return Me.CalendarInfo.GetWeek(dayUIElement.Date)
            Else
                'Is Point in weekNumberElement
                Dim wNumEle As MonthViewSingle.WeekNumberUIElement = Me.GetWeekNumberUIElementFromPoint(x, y)

                If wNumEle IsNot Nothing Then
                    'Returns the week for the weekNumberElement's first visible day.
                    Return Me.CalendarInfo.GetWeek(wNumEle.FirstVisibleDayInWeek)
                End If
            End If

            Return Nothing
        End Function

#End Region 'GetWeekFromPoint

#Region "GetAppointmentFromPoint"

        Overloads Function GetAppointmentFromPoint(ByVal point As Point) As Appointment
            Return Me.GetAppointmentFromPoint(point.X, point.Y)
        End Function

        Overrides Function GetAppointmentFromPoint(ByVal x As Integer, ByVal y As Integer) As Appointment

            ' The hit element or its nearest appointment ancestor is found first. Single-day and
            ' multi-day elements both expose Appointment.
            Dim ui As UIElement = Me.GetAppointmentUIElementFromPoint(x, y)

            If ui IsNot Nothing Then

                If TypeOf ui Is MonthViewSingle.SingleDayAppointmentUIElement Then
                    Dim singleDayUI As MonthViewSingle.SingleDayAppointmentUIElement = CType(ui, MonthViewSingle.SingleDayAppointmentUIElement)
                    Return singleDayUI.Appointment()
                ElseIf TypeOf ui Is MonthViewSingle.MultiDayAppointmentUIElement Then
                    Dim multiDayUI As MonthViewSingle.MultiDayAppointmentUIElement = CType(ui, MonthViewSingle.MultiDayAppointmentUIElement)
                    Return multiDayUI.Appointment()
                End If
            End If
            Return Nothing
        End Function

#End Region 'GetAppoinmentFromPoint

        '''<Summary>
        '''Gets a reference to the Holiday object at the specified point.
        '''</Summary>
        Public Overloads Function GetHolidayFromPoint(ByVal point As Point) As Holiday

            Return Me.GetHolidayFromPoint(point.X, point.Y)
        End Function

        Public Overrides Function GetHolidayFromPoint(ByVal x As Integer, ByVal y As Integer) As Holiday

            ' Same shape as GetAppointmentFromPoint, but for holiday elements; anything else at
            ' the point gives Nothing.
            Dim ElementAtPoint As UIElement = Me.GetHolidayUIElementFromPoint(x, y)

            If ElementAtPoint IsNot Nothing Then

                If TypeOf ElementAtPoint Is MonthViewSingle.SingleDayHolidayUIElement Then
                    Dim sdHolUI As MonthViewSingle.SingleDayHolidayUIElement = CType(ElementAtPoint, MonthViewSingle.SingleDayHolidayUIElement)
                    Return sdHolUI.Holiday()
                ElseIf TypeOf ElementAtPoint Is MonthViewSingle.MultiDayHolidayUIElement Then
                    Dim multiDayUI As MonthViewSingle.MultiDayHolidayUIElement = CType(ElementAtPoint, MonthViewSingle.MultiDayHolidayUIElement)
                    Return multiDayUI.Holiday()
                End If
            End If
            Return Nothing
        End Function

        ' Overload
        Public Overloads Function GetNoteFromPoint(ByVal point As Point) As Note

            Return Me.GetNoteFromPoint(point.X, point.Y)

        End Function
        '''<Summary>
        '''Gets a reference to the Note object at the specified point.
        '''</Summary>
        Public Overrides Function GetNoteFromPoint(ByVal x As Integer, ByVal y As Integer) As Note

            Dim ElementAtPoint As UIElement = Me.GetNoteUIElementFromPoint(x, y)

            ' Only note elements are recognised. GetNoteUIElementFromPoint has already climbed
            ' from the hit element to any enclosing note.
            If ElementAtPoint IsNot Nothing AndAlso TypeOf ElementAtPoint Is MonthViewSingle.NoteUIElement Then
                Dim noteUi As MonthViewSingle.NoteUIElement = CType(ElementAtPoint, MonthViewSingle.NoteUIElement)
                'Return the note property of noteUI
                Return noteUi.Note()
            End If
            Return Nothing
        End Function

#Region "ScrollDayIntoView"

        ''' <summary>
        ''' Scrolls control so that the day specified by date is visible.
        ''' </summary>
        ''' <param name="date">The date to scroll into view</param>
        Sub ScrollDayIntoView(ByVal [date] As DateTime)
            ' Default scrolling moves the view only as far as needed to bring the date into view.
            Me.ScrollDayIntoView([date], False)
        End Sub

        ''' <summary>
        ''' Scrolls control so that the day specified by date is visible.
        ''' </summary>
        ''' <param name="date">The date to scroll into view</param>
        ''' <param name="firstVisibleWeek">Boolean value which controls whether the resulting scroll should happen so that the day is in the first visible week, or whether default scrolling is sufficient for the day to show</param>
        Sub ScrollDayIntoView(ByVal [date] As DateTime, ByVal firstVisibleWeek As Boolean)
            'Need to check for lazy initialization
            If Not MyBase.Created Then
                ' Before the control is created the scroll bar has not been set up, so it is
                ' initialised here; that seeds FirstScrollDate and the thumb before any scrolling.
                Me.InitializeScrollbar()
            End If

            Dim dayUIE As MonthViewSingle.DayUIElement = Me.FindDayUIElement([date])

            ' A date already on screen needs no scroll, unless the caller asked for it to be in
            ' the top row.
            If dayUIE IsNot Nothing AndAlso Not firstVisibleWeek Then
                ' Day is in view
                Return
            End If

            ' Check the min and max dates
            If [date] < Me.CalendarInfo.MinDate OrElse [date] > Me.CalendarInfo.MaxDate Then
                ' Dates outside MinDate and MaxDate are ignored, with no scroll and no error.
                Return
            End If

            ' Rows start on the first visible weekday. Under compressed weekends a Saturday or
            ' Sunday start is replaced by the next visible day after Sunday, matching
            ' GetFirstVisibleDateInWeekFromDate.
            Dim firstVisibleDayOfWeek As DayOfWeek = Me.GetFirstVisibleDay
            If firstVisibleDayOfWeek.DayOfTheWeek = DayOfWeekEnum.Saturday OrElse firstVisibleDayOfWeek.DayOfTheWeek = DayOfWeekEnum.Sunday Then
                If Me.InternalGetWeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed Then
                    firstVisibleDayOfWeek = Me.GetNextVisibleDay(DayOfWeekEnum.Sunday)
                End If
            End If

            'Get date of the first displayed day in the week of the date
            Dim actualFirstVisibleDay As DateTime = [date]
            Dim subDays As New TimeSpan(1, 0, 0, 0, 0)

            Dim j As Integer
            ' Walks back at most six days to the start of the date's row. A Wednesday, with rows
            ' starting Monday, steps back two days.
            For j = 0 To 7 - 1
                If CInt(actualFirstVisibleDay.DayOfWeek) = CInt(firstVisibleDayOfWeek.DayOfTheWeek) Then
                    Exit For
                End If
                actualFirstVisibleDay = actualFirstVisibleDay.Subtract(subDays)
            Next

            ' Refreshes the cached first visible day, recomputing it if it is flagged, because
            ' ScrollControl scrolls from this field.
            firstVisibleDayValue = Me.GetFirstVisibleDayAsDateTime()

            If actualFirstVisibleDay > firstVisibleDayValue Then
                Dim deltaDate As TimeSpan = actualFirstVisibleDay.Subtract(firstVisibleDayValue)
                ' Whole weeks between the current top row and the target row. Both dates are row
                ' starts, so the difference is a multiple of seven days.
                Dim numberOfWeeks As Integer = deltaDate.Days \ 7

                ' Scroll ahead one less week if not the first visible week
                If Not firstVisibleWeek Then
                    ' Without firstVisibleWeek the target ends up in the bottom row. With the
                    ' target row 10 weeks ahead and 5 visible weeks, 10 - (5 - 1) = 6 weeks are
                    ' scrolled, which leaves the target as the fifth row.
                    numberOfWeeks = numberOfWeeks - (Me.VisibleWeeks - 1)
                End If
                ' ThumbPosition is passed as the event type and events are fired, so BeforeScroll
                ' handlers can cancel the move.
                Me.ScrollControl(numberOfWeeks, False, ScrollEventType.ThumbPosition, True)

            ElseIf actualFirstVisibleDay < firstVisibleDayValue Then
                Dim deltaDate As TimeSpan = firstVisibleDayValue.Subtract(actualFirstVisibleDay)

                ' Scrolling back always makes the target row the top row, since it becomes the
                ' first visible row.
                Me.ScrollControl(deltaDate.Days \ 7, True, ScrollEventType.ThumbPosition, True)
            End If

            ' After scrolling, the container of the day rows is dirtied with invalidation: the
            ' owner area when grouping is in effect, otherwise the month area.
            If Me.IsAppointmentGroupingInEffect Then
                Dim ownerAreaUIElem As MonthViewSingle.OwnerAreaUIElement = CType(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement)), MonthViewSingle.OwnerAreaUIElement)
                If ownerAreaUIElem IsNot Nothing Then
                    ownerAreaUIElem.DirtyChildElements(True)
                End If
            Else
                ' Dirty the calendarAreaUIElem
                Dim calendarAreaUIElem As MonthViewSingle.MonthAreaUIElement = CType(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)
                If calendarAreaUIElem IsNot Nothing Then
                    calendarAreaUIElem.DirtyChildElements(True)
                End If
            End If
        End Sub

#End Region 'ScrollDayIntoView

#Region "DayOfWeek"

        ''' <summary>
        ''' Returns the day of week object from a pixel coordinate if it is in the DayOfWeekHeader row.
        ''' </summary>
        ''' <param name="point">The point to test</param>
        ''' <returns>An Infragistics.Win.UltraWinSchedule.DayOfWeek object for the day of the week corresponding to the coordinate.</returns>
        ''' <remarks>If the coordinate is in a day UIElement, then the displayed weekday for the date displayed in that day is returned.</remarks>
        Overloads Function GetDayOfWeekFromPoint(ByVal point As Point) As DayOfWeek
            Return Me.GetDayOfWeekFromPoint(point.X, point.Y)
        End Function
        ''' <summary>
        ''' Returns the day of week object from a pixel coordinate if it is in the DayOfWeekHeader row.
        ''' </summary>
        ''' <param name="x">X coordinate</param>
        ''' <param name="y">Y coordinate</param>
        ''' <returns>An Infragistics.Win.UltraWinSchedule.DayOfWeek object for the day of the week corresponding to the coordinate, or Nothing.</returns>
        ''' <remarks>If the coordinate is in a day UIElement, then the displayed weekday for the date displayed in that day is returned.</remarks>
        Overrides Function GetDayOfWeekFromPoint(ByVal x As Integer, ByVal y As Integer) As DayOfWeek
            'test if point is in day UIElement
            Dim dayUIE As MonthViewSingle.DayUIElement = Me.GetDayUIElementFromPoint(x, y)
            ' Inside a day cell, the cell date's System.DayOfWeek is cast to DayOfWeekEnum to
            ' index DaysOfWeek; the same cast appears elsewhere in this class.
            If dayUIE IsNot Nothing Then

                Dim dow As DayOfWeekEnum = CType(dayUIE.Date.DayOfWeek, DayOfWeekEnum)
                Return Me.CalendarInfo.DaysOfWeek(dow)

            Else
                'test if point is in DayOfWeekHeader
                Dim dowUIE As MonthViewSingle.DayOfWeekHeaderUIElement = Me.GetDayOfWeekHeaderUIElementFromPoint(x, y)
                ' Otherwise a hit on a header cell returns that header's DayOfWeek. Any other
                ' point gives Nothing.
                If dowUIE IsNot Nothing Then
                    Return dowUIE.DayOfWeek
                End If

            End If
            Return Nothing
        End Function

#End Region 'DayOfWeek

#End Region 'Public

#End Region 'Functions

#Region "Events"

        ''' <summary>
        ''' Occurs when the user clicks on a row of day of week headers.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewSingle_E_DayOfWeekHeaderClicked")>
        Public Event DayOfWeekHeaderClicked As DayOfWeekHeaderClickedEventHandler

        ''' <summary>
        ''' Occurs after an action is performed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Actions are described in the UltraMonthViewSingleAction enumeration.</p>
        ''' <seealso cref="KeyActionMappings">KeyActionMappings</seealso>
        ''' </remarks>
        <LocalizedDescription("LD_UltraMonthViewSingle_E_AfterPerformAction")>
        Public Event AfterPerformAction As AfterMonthViewSinglePerformActionEventHandler

        ''' <summary>
        ''' Occurs before an action is performed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Actions are described in the UltraMonthViewSingleAction enumeration.</p>
        ''' <seealso cref="KeyActionMappings">KeyActionMappings</seealso>
        ''' </remarks>
        <LocalizedDescription("LD_UltraMonthViewSingle_E_BeforePerformAction")>
        Public Event BeforePerformAction As BeforeMonthViewSinglePerformActionEventHandler

#Region "OnXXX methods for Events with Arguments"

        ''' <summary>
        ''' Called when DayOfWeekHeaderClicked event is fired.
        ''' </summary>
        ''' <param name="e">Arguments for DayOfWeekHeaderClicked event</param>
        ''' <remarks>
        ''' <p class="body">This method is called whenever the <see cref="E:DayOfWeekHeaderClicked"/> event occurs. The default implementation for this method invokes the delegate associated with the <see cref="E:DayOfWeekHeaderClicked"/> event.</p>
        ''' </remarks>
        Protected Friend Overridable Sub OnDayOfWeekHeaderClicked(ByVal e As DayOfWeekHeaderClickedEventArgs)
            ' Nothing happens when no handler is attached. EventManager can refuse the raise, and
            ' the in-progress count is raised before the call and lowered in Finally, so it stays
            ' balanced even when a handler throws.
            If Nothing IsNot Me.DayOfWeekHeaderClickedEvent Then
                If Not Me.EventManager.CanFireEvent(UltraMonthViewSingleEventIds.DayOfWeekHeaderClicked) Then
                    Return
                End If

                Me.EventManager.IncrementInProgress(UltraMonthViewSingleEventIds.DayOfWeekHeaderClicked)
                Try
                    RaiseEvent DayOfWeekHeaderClicked(Me, e)
                Finally
                    Me.EventManager.DecrementInProgress(UltraMonthViewSingleEventIds.DayOfWeekHeaderClicked)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Called when AfterPerformAction event is fired.
        ''' </summary>
        ''' <param name="e">An AfterMonthViewSinglePerformActionEventArgs that contains the event data</param>
        ''' <remarks>
        ''' <p class="body">This method is called whenever the <see cref="E:AfterPerformAction"/> event occurs. The default implementation for this method invokes the delegate associated with the <see cref="E:AfterPerformAction"/> event.</p>
        ''' <p class="body">The AfterPerformAction event is raised after the control performs an action.</p>
        ''' </remarks>
        Protected Overridable Sub OnAfterPerformAction(ByVal e As AfterMonthViewSinglePerformActionEventArgs)
            ' A Nothing argument is a caller error and throws before any handler runs.
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            End If

            If Nothing IsNot Me.AfterPerformActionEvent Then
                If Not Me.EventManager.CanFireEvent(UltraMonthViewSingleEventIds.AfterPerformAction) Then
                    Return
                End If

                ' Same guarded raise as OnDayOfWeekHeaderClicked: skipped when there are no
                ' handlers or when EventManager refuses, with the counter balanced by Finally.
                Me.EventManager.IncrementInProgress(UltraMonthViewSingleEventIds.AfterPerformAction)
                Try
                    RaiseEvent AfterPerformAction(Me, e)
                Finally
                    Me.EventManager.DecrementInProgress(UltraMonthViewSingleEventIds.AfterPerformAction)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Called when BeforePerformAction event is fired.
        ''' </summary>
        ''' <param name="e">An BeforeMonthViewSinglePerformActionEventArgs that contains the event data</param>
        ''' <remarks>
        ''' <p class="body">This method is called whenever the <see cref="E:BeforePerformAction"/> event occurs. The default implementation for this method invokes the delegate associated with the <see cref="E:BeforePerformAction"/> event.</p>
        ''' <p class="body">The BeforePerformAction event is raised before the control performs an action.</p>
        ''' </remarks>
        Protected Overridable Sub OnBeforePerformAction(ByVal e As BeforeMonthViewSinglePerformActionEventArgs)
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            End If

            ' Handlers run synchronously, so a Cancel set here is visible to PerformAction as soon
            ' as this method returns.
            If Nothing IsNot Me.BeforePerformActionEvent Then
                If Not Me.EventManager.CanFireEvent(UltraMonthViewSingleEventIds.BeforePerformAction) Then
                    Return
                End If

                Me.EventManager.IncrementInProgress(UltraMonthViewSingleEventIds.BeforePerformAction)
                Try
                    RaiseEvent BeforePerformAction(Me, e)
                Finally
                    Me.EventManager.DecrementInProgress(UltraMonthViewSingleEventIds.BeforePerformAction)
                End Try

            End If
        End Sub

#End Region ' OnXXX methods for Events with Arguments

#End Region ' Events

#Region "Non Browsable Methods"

        Private Function GetAppointmentUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement

            'Call UIElement search method
            Dim point As New Point(x, y)

            ' ElementFromPoint gives the deepest element at the point, which may be text or an
            ' image inside an appointment. The ancestors are therefore searched for the
            ' appointment element.
            Dim ElementAtPoint As UIElement = Me.ControlUIElement.ElementFromPoint(point)

            If ElementAtPoint Is Nothing Then
                Return Nothing
            End If

            If TypeOf (ElementAtPoint) Is MonthViewSingle.SingleDayAppointmentUIElement OrElse
               TypeOf (ElementAtPoint) Is MonthViewSingle.MultiDayAppointmentUIElement Then
                Return ElementAtPoint
            Else
                Dim parent As UIElement = ElementAtPoint.Parent

                ' Climbs toward the root. The first single-day or multi-day appointment ancestor
                ' is returned, and reaching the top gives Nothing.
                Do While parent IsNot Nothing
                    If TypeOf (parent) Is MonthViewSingle.SingleDayAppointmentUIElement OrElse
                           TypeOf (parent) Is MonthViewSingle.MultiDayAppointmentUIElement Then
                        Return parent
                    End If
                    parent = parent.Parent
                Loop
            End If
            Return Nothing
        End Function

        ' Input: Point
        Private Function GetHolidayUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement
            'Call UIElement search method
            Dim point As New Point(x, y)

            Dim elementAtPoint As UIElement = Me.ControlUIElement.ElementFromPoint(point)

            If elementAtPoint Is Nothing Then
                Return Nothing
            End If

            ' Holiday version of the same climb: the hit element itself or its nearest holiday
            ' ancestor.
            If TypeOf (elementAtPoint) Is MonthViewSingle.SingleDayHolidayUIElement OrElse TypeOf (elementAtPoint) Is MonthViewSingle.MultiDayHolidayUIElement Then
                Return elementAtPoint
            Else
                Dim parent As UIElement = elementAtPoint.Parent

                Do While parent IsNot Nothing
                    If TypeOf (parent) Is MonthViewSingle.SingleDayHolidayUIElement OrElse TypeOf (parent) Is MonthViewSingle.MultiDayHolidayUIElement Then
                        Return parent
                    End If
                    parent = parent.Parent
                Loop
            End If
            Return Nothing
        End Function

        ' Input: Point
        Private Function GetNoteUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement

            'Call UIElement search method
            Dim point As New Point(x, y)

            Dim ElementAtPoint As UIElement = Me.ControlUIElement.ElementFromPoint(point)

            If ElementAtPoint Is Nothing Then
                Return Nothing
            End If

            ' Note version of the climb; only NoteUIElement counts.
            If TypeOf (ElementAtPoint) Is MonthViewSingle.NoteUIElement Then
                Return ElementAtPoint
            Else
                Dim parent As UIElement = ElementAtPoint.Parent

                Do While parent IsNot Nothing
                    If TypeOf (parent) Is MonthViewSingle.NoteUIElement Then
                        Return parent
                    End If
                    parent = parent.Parent
                Loop
            End If
            Return Nothing
        End Function

        Protected Overrides Sub InitializeScrollbar()

            ' Small and large change come from the current scroll settings, so arrow and page
            ' clicks move by those week counts.
            Me.vScrollBar.SmallChange = ScrollChangeSmall
            Me.vScrollBar.LargeChange = ScrollChangeLarge

            ' The bar spans 0 to 109, and the thumb starts at (109 - 0) \ 2 = 54. Positions are
            ' relative: each step away from 54 is one week away from FirstScrollDate, so the thumb
            ' can move 54 weeks back and 55 weeks forward.
            vScrollBar.Maximum = 109
            vScrollBar.Minimum = 0

            'Set the thumb to the halfway point so that we can scroll backwards and forwards from here.
            vScrollBar.Value = (vScrollBar.Maximum - vScrollBar.Minimum) \ 2

            ' Keep track of the scroll value so that the event can be cancelled.
            Me.lastScrollValue = Me.vScrollBar.Value

            ' Only on the first initialisation, while scrollDate still holds the default date, are
            ' FirstScrollDate and scrollDate seeded from the first visible day. Later calls keep
            ' the existing anchor.
            If Me.scrollDate.Year = 1 AndAlso Me.scrollDate.Month = 1 AndAlso Me.scrollDate.Day = 1 Then
                Me.FirstScrollDate = Me.GetFirstVisibleDayAsDateTime()
                Me.scrollDate = Me.FirstScrollDate
            End If
        End Sub

        Private Function GetLastVisibleDayAsDateTime() As DateTime

            ' Without an element tree or a month area, the first visible day stands in for the
            ' last.
            If Me.ControlUIElement Is Nothing Then
                Return Me.GetFirstVisibleDayAsDateTime
            End If

            Dim monthAreaUIElem As MonthViewSingle.MonthAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

            If monthAreaUIElem Is Nothing Then
                Return Me.GetFirstVisibleDayAsDateTime
            End If

            ' Scans weeks bottom to top and days right to left, so the first DayUIElement found is
            ' the bottom-right visible day. Other children of a week, such as multi-day activity
            ' elements, are skipped.
            For i As Integer = monthAreaUIElem.ChildElements.Count - 1 To 0 Step -1
                Dim weekUIElem As MonthViewSingle.WeekUIElement = TryCast(monthAreaUIElem.ChildElements(i), MonthViewSingle.WeekUIElement)
                If weekUIElem IsNot Nothing Then

                    For j As Integer = weekUIElem.ChildElements.Count - 1 To 0 Step -1
                        Dim dayUIElem As MonthViewSingle.DayUIElement = TryCast(weekUIElem.ChildElements(j), MonthViewSingle.DayUIElement)
                        If dayUIElem IsNot Nothing Then
                            Return dayUIElem.Date
                        End If
                    Next
                End If
            Next

            ' Reached when the month area has no week rows that hold day elements yet.
            Return Me.GetFirstVisibleDayAsDateTime
        End Function

        ''' <summary>
        ''' Finds the element that draws an appointment. Multi-day elements are direct children of
        ''' week rows and single-day ones sit inside day cells, so both levels are searched, and the
        ''' first element whose Appointment is the same object is returned. Nothing means the
        ''' appointment is not on screen.
        ''' </summary>
        Protected Overrides Function GetUIElementFromAppointment(ByVal appointment As Appointment) As UIElement

            'vars
            Dim multiUI As MonthViewSingle.MultiDayAppointmentUIElement
            Dim singleUI As MonthViewSingle.SingleDayAppointmentUIElement
            Dim dayUI As MonthViewSingle.DayUIElement

            'Find the month area element
            Dim monthUI As MonthViewSingle.MonthAreaUIElement = TryCast(Me.GetCalendarContainerElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

            'Should always find this.
            If monthUI Is Nothing Then
                ' No month area means nothing has been laid out yet.
                Return Nothing
            End If

            Dim weekUI As MonthViewSingle.WeekUIElement

            'for each child in monthUI
            For Each child As UIElement In monthUI.ChildElements

                'check to make sure the child is a weekElement
                If TypeOf child Is MonthViewSingle.WeekUIElement Then
                    weekUI = CType(child, MonthViewSingle.WeekUIElement)
                    For Each ui As UIElement In weekUI.ChildElements

                        'Is the child a multi day appointment element
                        If TypeOf ui Is MonthViewSingle.MultiDayAppointmentUIElement Then
                            multiUI = CType(ui, MonthViewSingle.MultiDayAppointmentUIElement)

                            'if it is the target appointment.
                            If multiUI.Appointment Is appointment Then
                                Return ui
                            End If
                            'Is the child a dayUIElement.
                        ElseIf TypeOf ui Is MonthViewSingle.DayUIElement Then

                            dayUI = CType(ui, MonthViewSingle.DayUIElement)
                            'for children which are appointment elements
                            For Each dui As UIElement In dayUI.ChildElements
                                If TypeOf dui Is MonthViewSingle.SingleDayAppointmentUIElement Then

                                    'if it is the target appointment
                                    singleUI = CType(dui, MonthViewSingle.SingleDayAppointmentUIElement)
                                    If singleUI.Appointment Is appointment Then
                                        Return dui
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Holiday counterpart of GetUIElementFromAppointment, matching by object identity at both
        ''' the week and the day level.
        ''' </summary>
        Protected Overloads Overrides Function GetUIElementFromHoliday(ByVal holiday As Holiday) As UIElement

            Dim multiUI As MonthViewSingle.MultiDayHolidayUIElement
            Dim monthAreaUI As MonthViewSingle.MonthAreaUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)
            Dim weekUI As MonthViewSingle.WeekUIElement
            Dim dayUI As MonthViewSingle.DayUIElement
            Dim singleUI As MonthViewSingle.SingleDayHolidayUIElement

            If monthAreaUI Is Nothing Then
                Return Nothing
            End If

            'foreach weekElement.
            For Each child As UIElement In monthAreaUI.ChildElements

                'make sure the child is a week.
                If TypeOf child Is MonthViewSingle.WeekUIElement Then
                    weekUI = CType(child, MonthViewSingle.WeekUIElement)

                    'for each child in weekUI
                    For Each ui As UIElement In weekUI.ChildElements

                        'is the child a multi day holiday element
                        If TypeOf ui Is MonthViewSingle.MultiDayHolidayUIElement Then
                            multiUI = CType(ui, MonthViewSingle.MultiDayHolidayUIElement)

                            'if it is the target holiday.
                            If multiUI.Holiday Is holiday Then
                                Return ui
                            End If

                            'is the child a dayUIElement.
                        ElseIf TypeOf ui Is MonthViewSingle.DayUIElement Then
                            dayUI = CType(ui, MonthViewSingle.DayUIElement)

                            'for children which are holiday elements
                            For Each dui As UIElement In dayUI.ChildElements
                                If TypeOf dui Is MonthViewSingle.SingleDayHolidayUIElement Then
                                    singleUI = CType(dui, MonthViewSingle.SingleDayHolidayUIElement)

                                    'if it is the target holiday
                                    If singleUI.Holiday Is holiday Then
                                        Return dui
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Notes live only inside day cells, so unlike appointments and holidays only that
        ''' innermost level is searched.
        ''' </summary>
        Protected Overrides Function GetUIElementFromNote(ByVal note As Note) As UIElement

            Dim monthAreaUI As MonthViewSingle.MonthAreaUIElement = TryCast(Me.GetCalendarContainerElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

            If monthAreaUI Is Nothing Then
                Return Nothing
            End If

            For Each weekChild As UIElement In monthAreaUI.ChildElements

                'Determine whether the child is of the type WeekUIElement
                If TypeOf weekChild Is MonthViewSingle.WeekUIElement Then
                    Dim weekUI As MonthViewSingle.WeekUIElement = CType(weekChild, MonthViewSingle.WeekUIElement)

                    For Each dayChild As UIElement In weekUI.ChildElements

                        'Determine whether the child is of the type DayUIElement
                        If TypeOf dayChild Is MonthViewSingle.DayUIElement Then
                            Dim dayUI As MonthViewSingle.DayUIElement = CType(dayChild, MonthViewSingle.DayUIElement)

                            'Check the child objects for the NoteUIElement instance
                            For Each noteChild As UIElement In dayUI.ChildElements

                                'Determine whether the child is of the type NoteUIElement
                                If TypeOf noteChild Is MonthViewSingle.NoteUIElement Then
                                    Dim noteUI As MonthViewSingle.NoteUIElement = CType(noteChild, MonthViewSingle.NoteUIElement)

                                    'Check whether the underlying Note object matches the Note object that is being searched for.
                                    If noteUI.Note Is note Then
                                        Return noteChild
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            Return Nothing
        End Function

        'Used by ScrollControl to make sure we can still scroll.
        Protected Overrides Function IsScrollDateWithinRange(ByVal [date] As DateTime, ByVal backward As Boolean) As Boolean
            'one check for backward and one check for forward.
            Dim visibleDate As DateTime
            ' Both the candidate date and the range bound are reduced to the start of their
            ' display rows, so a row that lies only partly after MinDate is still reachable. With
            ' MinDate on a Thursday and rows starting Monday, scrolling to the row that starts on
            ' that Monday is allowed.
            If backward Then
                visibleDate = Me.GetFirstVisibleDateInWeekFromDate([date])
                If visibleDate < Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MinDate) Then
                    Return False
                Else
                    Return True
                End If

            Else
                ' The forward check uses the start of MaxDate's row, which lets the row containing
                ' MaxDate become the top row.
                visibleDate = Me.GetFirstVisibleDateInWeekFromDate([date])
                If visibleDate > Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MaxDate) Then
                    Return False
                Else
                    Return True
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns the first displayed day of the row containing the given date by stepping back
        ''' one day until the weekday matches the row's first weekday. Under Compressed weekends a
        ''' Saturday or Sunday start is replaced by the visible day after Sunday. With rows starting
        ''' Monday, a Thursday walks back three days. [date] is ByVal, so the caller's value is
        ''' unchanged.
        ''' </summary>
        Protected Friend Overrides Function GetFirstVisibleDateInWeekFromDate(ByVal [date] As DateTime) As DateTime
            'Get date of first displayed day
            Dim subDays As New TimeSpan(1, 0, 0, 0, 0)
            Dim firstVisibleDayOfWeek As DayOfWeek

            firstVisibleDayOfWeek = Me.GetFirstVisibleDay()

            If firstVisibleDayOfWeek.DayOfTheWeek = DayOfWeekEnum.Saturday OrElse firstVisibleDayOfWeek.DayOfTheWeek = DayOfWeekEnum.Sunday Then
                If Me.InternalGetWeekendDisplayStyle() = WeekendDisplayStyleEnum.Compressed Then
                    firstVisibleDayOfWeek = Me.GetNextVisibleDay(DayOfWeekEnum.Sunday)
                End If
            End If

            Dim j As Integer
            For j = 0 To 7 - 1
                If CInt([date].DayOfWeek) = CInt(firstVisibleDayOfWeek.DayOfTheWeek) Then
                    Exit For
                End If
                [date] = [date].Subtract(subDays)
            Next

            Return [date]

        End Function

#End Region

#Region "Hidden, Obsolete and EditorBrowsable items"

        ' Returns the appointment time ui element at the specified point.
        ' This is used so that getting the appointment tooltip in MonthView works like in DayView.
        Protected Overrides Function GetAppointmentTimeFromPoint(ByVal x As Integer, ByVal y As Integer) As UIElement

            'Call UIElement search method
            Dim point As New Point(x, y)

            ' Only the ancestors of the hit element are searched, not the element itself, for a
            ' time-range element of a single-day or multi-day appointment.
            Dim ElementAtPoint As UIElement = Me.ControlUIElement.ElementFromPoint(point)

            If ElementAtPoint IsNot Nothing Then
                Dim parent As UIElement = ElementAtPoint.Parent

                Do While parent IsNot Nothing
                    'Test each parent element to see if it is part of an 
                    'appointment time element
                    If TypeOf parent Is MonthViewSingle.SingleDayAppointmentTimeRangeUIElement OrElse TypeOf parent Is MonthViewSingle.MultiDayAppointmentTimeUIElement Then
                        Return parent
                    End If
                    parent = parent.Parent
                Loop
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Scroll all (visibleWeeks) weeks forward or back.
        ''' </summary>
        ''' <param name="numberOfWeeks">Number of weeks to scroll</param>
        ''' <param name="backward">the direction to scroll, can be forward or backward.</param>
        ''' <param name="scrollEventType">The type of scroll to do.</param>
        ''' <returns>True or false if the scroll was successful or not.</returns>
        Protected Friend Overrides Function ScrollControl(ByVal numberOfWeeks As Integer, ByVal backward As Boolean, ByVal scrollEventType As ScrollEventType, ByVal fireEvents As Boolean) As Boolean

            ' Any open editor is committed first, because the element tree is dirtied further
            ' down.
            If Me.EditorInfoProvider.IsInEditMode Then
                Me.EditorInfoProvider.ExitEditMode(True)
            End If

            ' Remembered so that OnScrollValueChanged can restore the thumb through
            ' lastScrollValue if the scroll is rejected.
            Dim oldScrollValue As Integer = Me.vScrollBar.Value

            ' Weeks become days: a three-week scroll moves the first visible day by 21 days.
            Dim datesToScroll As Integer = numberOfWeeks * 7

            'new visibleDay value.
            Dim firstScrollDay As DateTime
            If Not backward Then
                ' The new top date is the cached first visible day moved by that many days,
                ' forward or backward.
                firstScrollDay = Me.firstVisibleDayValue.AddDays(datesToScroll)
            Else
                firstScrollDay = Me.firstVisibleDayValue.Subtract(System.TimeSpan.FromDays(datesToScroll))
            End If

            'Check to see that the date will not be outside the range
            If Not Me.IsScrollDateWithinRange(firstScrollDay, backward) Then
                ' Out of range: the flag tells OnScrollValueChanged to put the thumb back at
                ' lastScrollValue, and False reports that nothing scrolled.
                scrollActionCanceled = True
                Return False
            End If

            ' With fireEvents, BeforeScroll can cancel the move before the thumb changes.
            ' OnInternalScroll passes False because it has already raised BeforeScroll itself.
            If fireEvents Then
                If Not backward Then
                    Dim sea As New BeforeScrollEventArgs(Me, scrollEventType)
                    Me.OnBeforeScroll(sea)
                    If sea.Cancel Then
                        Return False
                    End If

                    ' The thumb moves by the week count and is clamped to the bar range: from 54,
                    ' five weeks forward gives 59, and sixty weeks forward would clamp at 109. A
                    ' target at or before GetEarliestThumbDate sends the thumb to the minimum.
                    If firstScrollDay <= Me.GetEarliestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Minimum
                    ElseIf Me.vScrollBar.Value + numberOfWeeks <= Me.vScrollBar.Maximum Then
                        Me.vScrollBar.Value = Me.vScrollBar.Value + numberOfWeeks
                    Else
                        Me.vScrollBar.Value = Me.vScrollBar.Maximum
                    End If
                Else
                    Dim sea As New BeforeScrollEventArgs(Me, scrollEventType)
                    Me.OnBeforeScroll(sea)
                    If sea.Cancel Then
                        Return False
                    End If

                    'Reset thumb.
                    If firstScrollDay >= Me.GetLatestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Maximum
                    ElseIf Me.vScrollBar.Value - numberOfWeeks >= Me.vScrollBar.Minimum Then
                        Me.vScrollBar.Value = Me.vScrollBar.Value - numberOfWeeks
                    Else
                        Me.vScrollBar.Value = Me.vScrollBar.Minimum
                    End If
                End If
            Else
                'Reset thumb
                If Not backward Then
                    ' Without events, the thumb is adjusted by the same rules, and there is no
                    ' chance to cancel.
                    If firstScrollDay <= Me.GetEarliestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Minimum
                    ElseIf Me.vScrollBar.Value + numberOfWeeks <= Me.vScrollBar.Maximum Then
                        Me.vScrollBar.Value = Me.vScrollBar.Value + numberOfWeeks
                    Else
                        Me.vScrollBar.Value = Me.vScrollBar.Maximum
                    End If
                Else
                    'Reset thumb.
                    If firstScrollDay >= Me.GetLatestThumbDate() Then
                        Me.vScrollBar.Value = Me.vScrollBar.Maximum
                    ElseIf Me.vScrollBar.Value - numberOfWeeks >= Me.vScrollBar.Minimum Then
                        Me.vScrollBar.Value = Me.vScrollBar.Value - numberOfWeeks
                    Else
                        Me.vScrollBar.Value = Me.vScrollBar.Minimum
                    End If
                End If
            End If
            'Set the lastScrollValue after scroll has been validated.
            Me.lastScrollValue = oldScrollValue

            'Set the new firstVisibleDay
            Me.InternalSetFirstVisibleDay(firstScrollDay)
            ' Once the new top date is stored, the whole tree is dirtied and invalidated so the
            ' rows are rebuilt from it.
            Me.ControlUIElement.DirtyChildElements(True)

            If fireEvents Then
                Dim sea As New AfterScrollEventArgs(Me, scrollEventType)
                ' AfterScroll is raised only when events were requested, matching the BeforeScroll
                ' above.
                Me.OnAfterScroll(sea)
            End If
            Return True

        End Function

        ''' <summary>
        ''' Puts the thumb at the midpoint plus one step per whole week between the date and
        ''' FirstScrollDate, clamped to the bar. A date 21 days after FirstScrollDate gives 54 + 3 =
        ''' 57. A date 10 days before gives 54 - 1 = 53, because integer division truncates toward
        ''' zero. A zero difference leaves the thumb where it is.
        ''' </summary>
        Private Sub SetThumbPositionFromDate(ByVal firstVisibleDate As DateTime)
            'Reset thumb position.
            Dim d As TimeSpan
            'set d = to the delta in days of current visibleFirstDay and scroll firstDay.
            d = firstVisibleDate.Subtract(Me.FirstScrollDate)

            Dim middleThumbPosition As Integer = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
            Dim thumbAdjust As Integer = d.Days \ 7

            If d.Days > 0 Then
                Me.vScrollBar.Value = Math.Min(middleThumbPosition + thumbAdjust, Me.vScrollBar.Maximum)
            ElseIf d.Days < 0 Then
                Me.vScrollBar.Value = Math.Max(middleThumbPosition + thumbAdjust, Me.vScrollBar.Minimum)
            End If
        End Sub

        ''' <summary>
        ''' Windows Forms designers look for ShouldSerialize methods named after a property. Each
        ''' one here returns True only when the backing field differs from its default constant, so
        ''' default values are not written to designer code.
        ''' </summary>
        Protected Function ShouldSerializeBorderStyleDayOfWeekHeader() As Boolean
            Return Me.borderStyleDayOfWeekHeaderValue <> defaultBorderStyleDayOfWeekHeader
        End Function

        Protected Function ShouldSerializeBorderStyleWeekNumber() As Boolean
            Return Me.borderStyleWeekNumberValue <> defaultBorderStyleWeekNumber
        End Function

        Protected Function ShouldSerializeYearDisplayStyle() As Boolean
            Return Me.yearDisplayStyleValue <> defaultYearDisplayStyle
        End Function

        Protected Function ShouldSerializeDayOfWeekHeaderDisplayStyle() As Boolean
            Return Me.dayOfWeekHeaderDisplayStyleValue <> defaultDayOfWeekHeaderDisplayStyle
        End Function

        Protected Function ShouldSerializeDayOfWeekHeadersVisible() As Boolean
            Return Me.dayOfWeekHeadersVisibleValue <> defaultDayOfWeekHeadersVisible
        End Function

        Protected Function ShouldSerializeScrollChangeLarge() As Boolean
            Return Me.scrollChangeLargeValue <> defaultScrollChangeLarge
        End Function

        Protected Function ShouldSerializeWeekendDisplayStyle() As Boolean
            Return Me.weekendDisplayStyleValue <> defaultWeekendDisplayStyle
        End Function

        Protected Function ShouldSerializeVisibleWeeks() As Boolean
            Return Me.visibleWeeksValue <> defaultVisibleWeeks
        End Function

#End Region 'Hidden, Obsolete and EditorBrowsable items

        ''' <summary>
        ''' Resolves header colours in two stages. CalendarLook fills what it can first; then each
        ''' still-requested property that is unset gets a fixed default and its bit is cleared from
        ''' requestedProps, so later resolvers leave it alone. ResolveRemainingFontSettings finishes
        ''' the font bits.
        ''' </summary>
        Protected Friend Overrides Sub ResolveDayOfWeekHeaderAppearance(ByRef dayOfWeek As DayOfWeek, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' isOffice2007 is True for ViewStyle.VisualStudio2005 and selects the gradient
            ' defaults below.
            Dim isOffice2007 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

            'Supply look values
            If CalendarLook IsNot Nothing AndAlso dayOfWeek IsNot Nothing AndAlso dayOfWeek.DayOfTheWeek < 7 Then
                ' Only weekday indexes 0 to 6 are passed on. The last argument is the inverse of
                ' isOffice2007.
                Me.CalendarLook.ResolveDayOfWeekHeaderAppearance(dayOfWeek.DayOfTheWeek, appData, requestedProps, Not isOffice2007)
            End If

            'Assign default values here
            '
            ' BackColor
            If AppearancePropFlags.BackColor = (requestedProps And AppearancePropFlags.BackColor) Then
                ' A bit is handled only when it is requested and not already set, so a colour set
                ' by CalendarLook or by the user is kept.
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    If isOffice2007 Then
                        appData.BackColor = VisualStudio2005ColorTable.Colors.ToolbarGradientLight
                    Else
                        appData.BackColor = SystemColors.ControlLight
                    End If
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If
            End If

            ' Gradient defaults apply only under the VisualStudio2005 style: a second colour and a
            ' vertical gradient.
            If isOffice2007 Then
                ' BackColor2
                If AppearancePropFlags.BackColor2 = (requestedProps And AppearancePropFlags.BackColor2) Then
                    If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                        appData.BackColor2 = VisualStudio2005ColorTable.Colors.ToolbarGradientDark
                        requestedProps = requestedProps And Not AppearancePropFlags.BackColor2
                    End If
                End If

                ' BackGradientStyle
                If AppearancePropFlags.BackGradientStyle = (requestedProps And AppearancePropFlags.BackGradientStyle) Then
                    If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                        appData.BackGradientStyle = GradientStyle.Vertical
                        requestedProps = requestedProps And Not AppearancePropFlags.BackGradientStyle
                    End If
                End If
            End If

            ' ForeColor
            If AppearancePropFlags.ForeColor = (requestedProps And AppearancePropFlags.ForeColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                    appData.ForeColor = SystemColors.ControlText
                    requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                End If
            End If

            ' TextHAlign
            If (AppearancePropFlags.TextHAlign = (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign)) _
                OrElse appData.TextHAlign = HAlign.Default Then
                ' Unlike the other steps, this one also replaces a TextHAlign left at Default even
                ' when it was not requested, so headers end up centred unless an explicit
                ' alignment was resolved.
                appData.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
            End If

            ' TextVAlign
            If (AppearancePropFlags.TextVAlign = (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign)) _
                OrElse appData.TextVAlign = VAlign.Default Then
                ' Same rule for vertical alignment: Default becomes Middle.
                appData.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
            End If

            ' BorderColor
            If AppearancePropFlags.BorderColor = (requestedProps And AppearancePropFlags.BorderColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                    appData.BorderColor = Color.Black
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If
            End If

            ' BorderAlpha
            If AppearancePropFlags.BorderAlpha = (requestedProps And AppearancePropFlags.BorderAlpha) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                    appData.BorderAlpha = Alpha.Opaque
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderAlpha
                End If
            End If

            ' Font properties still requested are filled last by the shared font resolution.
            ResolveRemainingFontSettings(appData, requestedProps)
        End Sub

        '
        'Used by CalendarUIElement
        '
        Protected Friend Overrides Sub ResolveDayAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal owner As Owner)
            ' Days in a month whose parity differs from today's month get the alternate
            ' background, so neighbouring months alternate shades.
            Dim useAlternateBackColor As Boolean = Me.IsDayInAlternateMonth([date])

            ' isOffice2003 and isOffice2007 test for ViewStyle.Office2003 and
            ' ViewStyle.VisualStudio2005, and they pick the default back colours for those styles.
            Dim isOffice2003 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.Office2003
            Dim isOffice2007 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

            If CalendarLook IsNot Nothing Then

                ' defaultAppData carries fallback values handed to CalendarLook. Borders default
                ' to opaque ControlText, and text defaults to right-aligned and vertically
                ' centred.
                Dim defaultAppData As New AppearanceData

                ' Setup default requestedProps
                defaultAppData.BorderColor = SystemColors.ControlText
                defaultAppData.BorderAlpha = Alpha.Opaque

                defaultAppData.TextHAlign = HAlign.Right
                defaultAppData.TextVAlign = VAlign.Middle

                ' Resolve the appearance
                If (isOffice2003 OrElse isOffice2007) Then

                    ' The alternate-month flag chooses between the two colours of the view style's
                    ' pair for the day background.
                    If isOffice2003 Then
                        defaultAppData.BackColor = If(useAlternateBackColor, Outlook2003Colors.NonWorkingHourTimeSlotBackColor, Outlook2003Colors.WorkingHourTimeSlotBackColor)
                    Else
                        defaultAppData.BackColor = If(useAlternateBackColor, VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientDark, VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight)
                    End If
                End If

                ' The first flag after requestedProps is False here and True in
                ' ResolveSelectedDayAppearance. It is followed by IsDayActive, another False, the
                ' alternate-month flag, CalendarInfo, the defaults and the owner.
                CalendarLook.ResolveDayAppearance([date], appData, requestedProps,
                 False,
                 IsDayActive([date]),
                 False,
                 useAlternateBackColor,
                 CalendarInfo,
                 defaultAppData, owner)
            End If

            ' Assign default values here
            '
            ' BackColor
            If AppearancePropFlags.BackColor = (requestedProps And AppearancePropFlags.BackColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    ' Without a look, or when the look leaves BackColor unset, ordinary months use
                    ' the window colour and alternate months use the lighter control colour.
                    If Not useAlternateBackColor Then
                        appData.BackColor = SystemColors.Window
                    Else
                        ' The SystemColor.Control color is a little too dark
                        appData.BackColor = SystemColors.ControlLight
                    End If
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If
            End If

            ' ForeColor
            If AppearancePropFlags.ForeColor = (requestedProps And AppearancePropFlags.ForeColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                    appData.ForeColor = SystemColors.ControlText
                    requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                End If
            End If

            ' BorderColor
            If AppearancePropFlags.BorderColor = (requestedProps And AppearancePropFlags.BorderColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                    appData.BorderColor = SystemColors.WindowText
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If
            End If

            ' BorderAlpha
            If AppearancePropFlags.BorderAlpha = (requestedProps And AppearancePropFlags.BorderAlpha) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                    appData.BorderAlpha = Alpha.Opaque
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderAlpha
                End If
            End If

            ' TextHAlign
            If AppearancePropFlags.TextHAlign = (requestedProps And AppearancePropFlags.TextHAlign) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                    appData.TextHAlign = HAlign.Right
                    requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
                End If
            End If

            ' TextVAlign
            If AppearancePropFlags.TextVAlign = (requestedProps And AppearancePropFlags.TextVAlign) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                    appData.TextVAlign = VAlign.Middle
                    requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
                End If
            End If

            Me.ResolveRemainingFontSettings(appData, requestedProps)

            ' After all defaults are applied, the bits of this fixed mask are also cleared from
            ' requestedProps, so the caller sees them as resolved.
            requestedProps = requestedProps And Not CType(65011720L, AppearancePropFlags)
        End Sub

        ''' <summary>
        ''' Resolves the date header strip of a day cell. Under ViewStyle.Office2003 and
        ''' VisualStudio2005, today's header gets the view's day colour with a vertical gradient,
        ''' and every other header is transparent.
        ''' </summary>
        Protected Friend Overrides Sub ResolveDayHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Dim useAlternateBackColor As Boolean = Me.IsDayInAlternateMonth([date])

            Dim isOffice2003 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.Office2003
            Dim isOffice2007 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

            If CalendarLook IsNot Nothing Then

                Dim defaultAppData As New AppearanceData

                ' Setup default requestedProps
                ' BorderColor
                defaultAppData.BorderColor = SystemColors.ControlText

                ' BorderAlpha
                defaultAppData.BorderAlpha = Alpha.Opaque

                ' TextHAlign
                defaultAppData.TextHAlign = HAlign.Right

                ' TextVAlign
                defaultAppData.TextVAlign = VAlign.Middle

                ' ImageHAlign
                defaultAppData.ImageHAlign = HAlign.Left

                ' ImageVAlign
                defaultAppData.ImageVAlign = VAlign.Middle

                defaultAppData.BackColor = Color.Transparent

                If (isOffice2003 OrElse isOffice2007) Then

                    ' Only today's header is coloured; the comparison drops the time part of the
                    ' date.
                    If [date].Date = DateTime.Today Then

                        ' BackColor
                        If isOffice2003 Then
                            defaultAppData.BackColor = If(useAlternateBackColor, Outlook2003Colors.NonWorkingHourTimeSlotBackColor, Outlook2003Colors.WorkingHourTimeSlotBackColor)
                        Else
                            defaultAppData.BackColor = If(useAlternateBackColor, VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientDark, VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight)
                        End If
                        ' With visual themes active, the gradient's second colour comes from the
                        ' view style. Without themes it falls back to the system control colour.
                        If ThemesActive Then

                            ' BackColor2
                            If isOffice2003 Then
                                defaultAppData.BackColor2 = Outlook2003Colors.GetTodayHeaderBackColor2(defaultAppData.BackColor)
                            Else
                                defaultAppData.BackColor2 = VisualStudio2005ColorTable.Colors.HighlightNotPressedGradientLight
                            End If
                        Else
                            defaultAppData.BackColor2 = SystemColors.Control
                        End If

                        ' BackGradientStyle
                        defaultAppData.BackGradientStyle = GradientStyle.Vertical

                    Else
                        ' BackColor
                        defaultAppData.BackColor = Color.Transparent

                    End If

                End If

                ' The header look gets the same flags as a day cell, with the selected flag False,
                ' plus the defaults prepared above.
                Me.CalendarLook.ResolveDayHeaderAppearance([date], appData, requestedProps, False, IsDayActive([date]),
                 useAlternateBackColor, CalendarInfo, defaultAppData)

            End If

            ' BackColor
            If (AppearancePropFlags.BackColor = (requestedProps And AppearancePropFlags.BackColor)) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    ' Anything still unset after the look is made transparent, so headers without
                    ' styling show the day background.
                    appData.BackColor = Color.Transparent
                    requestedProps = requestedProps And Not AppearancePropFlags.BackColor
                End If
            End If

            ' ForeColor
            If AppearancePropFlags.ForeColor = (requestedProps And AppearancePropFlags.ForeColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                    appData.ForeColor = SystemColors.ControlText
                    requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
                End If
            End If

            ' BorderColor
            If AppearancePropFlags.BorderColor = (requestedProps And AppearancePropFlags.BorderColor) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                    appData.BorderColor = SystemColors.WindowText
                    requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
                End If
            End If

            ' BorderAlpha
            If AppearancePropFlags.BorderAlpha = (requestedProps And AppearancePropFlags.BorderAlpha) AndAlso Not appData.HasPropertyBeenSet(AppearancePropFlags.BorderAlpha) Then
                appData.BorderAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not AppearancePropFlags.BorderAlpha
            End If

            ' TextHAlign
            If AppearancePropFlags.TextHAlign = (requestedProps And AppearancePropFlags.TextHAlign) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                    appData.TextHAlign = HAlign.Right
                    requestedProps = requestedProps And Not AppearancePropFlags.TextHAlign
                End If
            End If

            ' TextVAlign
            If AppearancePropFlags.TextVAlign = (requestedProps And AppearancePropFlags.TextVAlign) Then
                If Not appData.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                    appData.TextVAlign = VAlign.Middle
                    requestedProps = requestedProps And Not AppearancePropFlags.TextVAlign
                End If
            End If

            Me.ResolveRemainingFontSettings(appData, requestedProps)
        End Sub

        ''' <summary>
        ''' Selected header colours. With HideSelection the header is transparent and passed as not
        ''' selected. Otherwise Office2003 and Automatic use the system highlight pair, and
        ''' VisualStudio2005 uses DefaultSelectedDateBackColor with window text.
        ''' </summary>
        Protected Friend Overrides Sub ResolveSelectedDayHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            Dim appDataDefaultTemp As New AppearanceData

            appDataDefaultTemp.ImageHAlign = HAlign.Left
            appDataDefaultTemp.ImageVAlign = VAlign.Middle

            If CalendarLook IsNot Nothing Then

                Dim selected As Boolean = Not Me.HideSelection

                If Me.HideSelection Then
                    appDataDefaultTemp.BackColor = Color.Transparent
                    appDataDefaultTemp.ForeColor = SystemColors.HighlightText
                Else
                    If CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse CalendarLook.ViewStyle = ViewStyle.Automatic Then
                        appDataDefaultTemp.BackColor = SystemColors.Highlight
                        appDataDefaultTemp.ForeColor = SystemColors.HighlightText

                    ElseIf CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                        appDataDefaultTemp.BackColor = Me.DefaultSelectedDateBackColor
                        appDataDefaultTemp.ForeColor = SystemColors.WindowText
                    End If

                End If

                ' Only CalendarLook resolves here. No fixed fallbacks are applied afterwards, and
                ' nothing is resolved when there is no look.
                CalendarLook.ResolveDayHeaderAppearance([date], appData, requestedProps, selected, IsDayActive([date]),
                 IsDayInAlternateMonth([date]), CalendarInfo, appDataDefaultTemp)
            End If

        End Sub

        ''' <param name="date">The date whose week header appearance is resolved</param>
        ''' <param name="appData"></param>
        ''' <param name="requestedProps"></param>
        Friend Sub ResolveWeekHeaderAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            ' Week number cells: VisualStudio2005 gets a horizontal gradient, and other styles get
            ' a plain control colour with an opaque border.
            Dim isOffice2007 As Boolean = Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005

            If CalendarLook IsNot Nothing Then

                Dim defaultAppData As New AppearanceData

                If isOffice2007 Then

                    defaultAppData.BackColor = VisualStudio2005ColorTable.Colors.ToolbarGradientLight
                    defaultAppData.BackColor2 = VisualStudio2005ColorTable.Colors.ToolbarGradientDark
                    defaultAppData.BackGradientStyle = GradientStyle.Horizontal
                Else

                    defaultAppData.BackColor = SystemColors.Control
                    defaultAppData.BorderAlpha = Alpha.Opaque
                End If

                ' The look is keyed by the week number and the calendar year of the given date.
                Dim week As Week = CalendarInfo.GetWeek([date])
                CalendarLook.ResolveWeekHeaderAppearance(week.WeekNumber, [date].Year, appData, requestedProps, defaultAppData)
            End If

            Me.ResolveRemainingFontSettings(appData, requestedProps)
        End Sub

        ''' <summary>
        ''' Selected day cells are resolved only through CalendarLook, with True as the first flag;
        ''' without a look nothing is filled.
        ''' </summary>
        Protected Friend Overrides Sub ResolveSelectedDayAppearance(ByVal [date] As DateTime, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)

            If CalendarLook IsNot Nothing Then
                CalendarLook.ResolveDayAppearance([date], appData, requestedProps, True, IsDayActive([date]),
                     False, IsDayInAlternateMonth([date]), CalendarInfo)
            End If

        End Sub

        'Gets the number of visible headers
        'Dependent upon type of view.
        Friend Function GetNumberOfVisibleHeaders() As Integer
            ' Counts header columns. No calendar info, no weekday list or no first visible day
            ' means no headers.
            If CalendarInfo Is Nothing OrElse CalendarInfo.DaysOfWeek Is Nothing OrElse Me.GetFirstVisibleDay Is Nothing Then
                Return 0
            End If
            Dim count As Integer = 0
            For i As Integer = 0 To 7 - 1
                ' Each visible weekday adds one column.
                If Me.IsDayOfWeekVisible(CType(i, DayOfWeekEnum)) Then
                    count += 1
                End If
            Next

            'decrement for weekend display style
            If WeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed AndAlso Me.IsDayOfWeekVisible(DayOfWeekEnum.Saturday) AndAlso Me.IsDayOfWeekVisible(DayOfWeekEnum.Sunday) Then
                ' Compressed weekends share one column when both days are visible. Seven visible
                ' days give 6 headers, and five weekdays alone give 5.
                count -= 1
            End If
            Return count
        End Function

        'day of week of the first visible day, does not alter firstVisibleDay.
        Friend Function GetActualFirstVisibleDayOfWeek() As System.DayOfWeek
            ' Weekday of the cached first visible date. It does not trigger the recalculation done
            ' by GetFirstVisibleDayAsDateTime.
            Return Me.firstVisibleDayValue.DayOfWeek
        End Function

        'gets the DateTime of the first visible day of the calendar based on the 
        'first visible day of week and returns that date.
        Friend Function GetFirstVisibleDayAsDateTime() As DateTime

            ' The start is recomputed only when flagged. Otherwise the cached date, which
            ' scrolling also sets, is returned as it is.
            If recalcFirstVisibleDay Then

                Dim dt As New DateTime

                ' With no CalendarInfo there is no active day, so today is stored and returned.
                If CalendarInfo IsNot Nothing Then
                    'Gets the active day
                    dt = CalendarInfo.ActiveDay.Date
                Else
                    'Set the firstvisibleDay to today and return today's date.
                    Me.InternalSetFirstVisibleDay(DateTime.Today)
                    Return DateTime.Today
                End If

                ' The view starts from the row that contains the first of the active day's month.
                ' For an active day of 18 March, the start is the row holding 1 March.
                Dim actualFirstVisibleDay As DateTime = New DateTime(dt.Year, dt.Month, 1)
                Dim firstVisibleDayOfWeek As DayOfWeek = Me.GetFirstVisibleDay()

                ' Without a first visible weekday, the active date itself is returned and nothing
                ' is cached, so the next call tries again.
                If firstVisibleDayOfWeek Is Nothing Then
                    Return CalendarInfo.ActiveDay.Date
                End If

                Dim firstDayOfWeek As System.DayOfWeek = CType(firstVisibleDayOfWeek.DayOfTheWeek, System.DayOfWeek)

                ' In Compressed weekend style a row does not start on Saturday or Sunday; the
                ' start becomes the next visible day after Sunday. If there is no such day, the
                ' active date is cached and returned.
                If Me.InternalGetWeekendDisplayStyle = WeekendDisplayStyleEnum.Compressed Then
                    If firstDayOfWeek = System.DayOfWeek.Saturday OrElse firstDayOfWeek = System.DayOfWeek.Sunday Then
                        'Start from Sunday
                        firstVisibleDayOfWeek = CalendarInfo.DaysOfWeek(DayOfWeekEnum.Sunday)
                        'get the next visible day after sunday
                        firstVisibleDayOfWeek = Me.GetNextVisibleDay(firstVisibleDayOfWeek.DayOfTheWeek)
                        If firstVisibleDayOfWeek Is Nothing Then
                            Me.InternalSetFirstVisibleDay(dt)
                            Return dt
                        Else
                            firstDayOfWeek = CType(firstVisibleDayOfWeek.DayOfTheWeek, System.DayOfWeek)
                        End If
                    End If
                End If

                Dim i As Integer
                ' Steps back from the first of the month to the row's starting weekday. If the 1st
                ' is a Wednesday and rows start on Sunday, three steps reach the preceding Sunday,
                ' in the previous month.
                For i = 1 To 7
                    If actualFirstVisibleDay.DayOfWeek = firstDayOfWeek Then
                        Exit For
                    End If
                    'decrement day for each iteration.
                    actualFirstVisibleDay = actualFirstVisibleDay.Subtract(System.TimeSpan.FromDays(1))
                Next i

                ' Caching through InternalSetFirstVisibleDay also clears the recalculation flag
                ' and requests an accessibility reorder.
                Me.InternalSetFirstVisibleDay(actualFirstVisibleDay)
                Return actualFirstVisibleDay
            Else
                Return Me.firstVisibleDayValue
            End If
        End Function

        ' Modifies the value of the private variable that holds the first visible day
        Friend Sub InternalSetFirstVisibleDay(ByVal date1 As DateTime)
            ' Every change of the first visible day goes through here: the value is stored, later
            ' reads skip recomputation, and the next OnPaint sends a Reorder event.
            Me.firstVisibleDayValue = date1
            Me.recalcFirstVisibleDay = False
            Me.sendAccessibilityReorderEventOnPaint = True
        End Sub

        'return true if the input date and today are in
        'alternate months
        Friend Function IsDayInAlternateMonth(ByVal date1 As DateTime) As Boolean

            ' Only month parity is compared, with today as the reference. If today is in March
            ' (odd), an April date is alternate and a May date is not. December and January also
            ' differ in parity, so the shading still alternates across a year boundary.
            Dim todayMonth As Integer = DateTime.Today.Month Mod 2
            Dim date1Month As Integer = date1.Month Mod 2

            If todayMonth = date1Month Then
                Return False
            Else
                Return True
            End If

        End Function

        Friend Function FindDayUIElement(ByVal [date] As DateTime) As MonthViewSingle.DayUIElement

            ' No element tree means no day element.
            If Me.ControlUIElement Is Nothing Then
                Return Nothing
            End If

            'Search for the day UIElement of the date.
            Dim day As Day = Me.CalendarInfo.GetDay([date], True)
            ' The search passes the Day object as context to GetDescendant. Nothing comes back
            ' when the date lies outside the displayed rows.
            Dim dayUIE As MonthViewSingle.DayUIElement = TryCast(Me.GetCalendarContainerElement().GetDescendant(GetType(MonthViewSingle.DayUIElement), day), MonthViewSingle.DayUIElement)
            Return dayUIE
        End Function

        '
        'used by Selection strategies
        '
        Friend Function GetSelectableItem(ByVal action As MonthViewSingle.UltraMonthViewSingleAction, ByVal controlKeyDown As Boolean, ByVal ShiftKeyDown As Boolean) As ISelectableItem

            ' Maps a navigation action to the Day it moves to, always measured from the active
            ' day. A Nothing result makes PerformKeyActionHelper report failure.
            Dim day As Day = Nothing
            Dim date1 As DateTime = Me.CalendarInfo.ActiveDay.Date

            Select Case action

                Case MonthViewSingle.UltraMonthViewSingleAction.NextDay

                    ' GetNextVisibleDay is used instead of adding one day; the activity search
                    ' below uses the same helper to step between displayed days.
                    date1 = Me.GetNextVisibleDay(date1)
                    day = Me.CalendarInfo.GetDay(date1, True)
                    If day IsNot Nothing Then Return day
                    Exit Select

                Case MonthViewSingle.UltraMonthViewSingleAction.PreviousDay

                    date1 = Me.GetPreviousVisibleDay(date1)
                    day = Me.CalendarInfo.GetDay(date1, True)
                    If day IsNot Nothing Then Return day

                    Exit Select

                Case MonthViewSingle.UltraMonthViewSingleAction.SameDayOfWeekInNextWeek

                    ' Same weekday one week later; the weekday does not change, so no visibility
                    ' step is applied.
                    date1 = date1.AddDays(7)
                    day = Me.CalendarInfo.GetDay(date1, True)
                    If day IsNot Nothing Then Return day

                    Exit Select

                Case MonthViewSingle.UltraMonthViewSingleAction.SameDayOfWeekInPreviousWeek

                    Dim daysInWeek As New System.TimeSpan(7, 0, 0, 0, 0)

                    date1 = date1.Subtract(daysInWeek)
                    day = Me.CalendarInfo.GetDay(date1, True)
                    If day IsNot Nothing Then Return day

                    Exit Select

                Case MonthViewSingle.UltraMonthViewSingleAction.FirstDayInWeek

                    ' Set active day to the first visible day which comes before the active day
                    Dim firstVisibleDayOfWeek As System.DayOfWeek = Me.GetActualFirstVisibleDayOfWeek
                    Dim daysInWeek As New System.TimeSpan(1, 0, 0, 0, 0)

                    Dim i As Integer
                    For i = 0 To 7 - 1
                        date1 = date1.Subtract(daysInWeek)
                        If date1.DayOfWeek = firstVisibleDayOfWeek Then
                            Exit For
                        End If
                    Next

                    day = Me.CalendarInfo.GetDay(date1, True)
                    If day IsNot Nothing Then Return day

                    Exit Select

                Case MonthViewSingle.UltraMonthViewSingleAction.LastDayInWeek

                    ' The row's last weekday is read from the bottom-right visible day. As above,
                    ' the date is advanced before the comparison, so from the last weekday of a
                    ' row the move goes to the same weekday one week later.
                    Dim lastVisibleDayOfWeek As System.DayOfWeek = Me.GetLastVisibleDayAsDateTime.DayOfWeek
                    Dim i As Integer
                    For i = 0 To 7 - 1
                        date1 = date1.AddDays(1)
                        If date1.DayOfWeek = lastVisibleDayOfWeek Then
                            Exit For
                        End If
                    Next
                    day = Me.CalendarInfo.GetDay(date1, True)
                    If day IsNot Nothing Then Return day

                    Exit Select

                Case MonthViewSingle.UltraMonthViewSingleAction.ToggleDaySelection
                    ' ToggleDaySelection acts on the active day itself.
                    Return Me.CalendarInfo.ActiveDay
            End Select

            Return Nothing
        End Function

        ''' <summary>
        ''' Finds the activity after or before the pivot item, for Tab and Shift+Tab. A pivoted day
        ''' starts the search at that day's cell. A pivoted appointment, holiday or note starts one
        ''' pixel below or above its own element, in the day the item starts on. Returns Nothing
        ''' when there is no pivot or its element is not displayed.
        ''' </summary>
        Friend Function GetNextVisibleActivity(ByVal previous As Boolean) As ISelectableItem

            Dim firstDay As DateTime = Me.RemoveTime(Me.GetFirstVisibleDayAsDateTime)
            Dim lastDay As DateTime = Me.RemoveTime(Me.GetLastVisibleDayAsDateTime)
            Dim day1 As Day
            Dim activityUI As UIElement = Nothing

            If TypeOf Me.pivotItem Is Day Then

                'returns Day object associated with the pivotitem.
                day1 = TryCast(Me.pivotItem, Day)

                Dim dayUI As MonthViewSingle.DayUIElement = Me.FindDayUIElement(day1.Date)
                Return Me.GetNextVisibleActivity(day1.Date, previous)

            Else
                'Try to find active activity object.
                If TypeOf Me.pivotItem Is Appointment Then
                    Dim appt As Appointment = TryCast(Me.pivotItem, Appointment)

                    'Try to find uiElement of active activity object.
                    'is this a multiDayAppointment?
                    activityUI = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.MultiDayAppointmentUIElement), appt)

                    'if it isn't a multi day appointment element then find a single day one.
                    If activityUI Is Nothing Then
                        ' Single-day appointment elements are searched only when no multi-day
                        ' element draws the appointment.
                        activityUI = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.SingleDayAppointmentUIElement), appt)
                    End If

                    If activityUI IsNot Nothing Then

                        'Define point to search above activity
                        If previous Then
                            Dim p1 As New Point(activityUI.Rect.Left, activityUI.Rect.Top - 1)
                            ' One pixel above the element's top, so the element itself is not hit
                            ' again. The search continues upward in the start day and then moves
                            ' to earlier days.
                            Return Me.GetPreviousVisibleActivity(appt.StartDateTime, p1)
                        End If

                        'Define point to search below activity
                        Dim p As New Point(activityUI.Rect.Left, activityUI.Rect.Bottom + 1)
                        ' One pixel below the element's bottom. The probe continues down the cell
                        ' from there, keyed on the appointment's start date.
                        Return Me.GetNextVisibleActivity(appt.StartDateTime, p)

                    End If
                    'is the pivotItem a Holiday
                ElseIf TypeOf Me.pivotItem Is Holiday Then
                    Dim holi As Holiday = TryCast(Me.pivotItem, Holiday)

                    'Find either the multi day or the single day holiday element.
                    activityUI = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.MultiDayHolidayUIElement), holi)
                    If activityUI Is Nothing Then
                        activityUI = Me.ControlUIElement.GetDescendant(GetType(Infragistics.Win.UltraWinSchedule.MonthViewSingle.SingleDayHolidayUIElement), holi)
                    End If
                    'Does uiElement exist for holiday?
                    If activityUI IsNot Nothing Then

                        'Define point to search above activity.
                        If previous Then
                            Dim p1 As New Point(activityUI.Rect.Left, activityUI.Rect.Top - 1)
                            ' Holidays are keyed on StartDate, so a multi-day holiday resumes the
                            ' search in the cell of its first day.
                            Return Me.GetPreviousVisibleActivity(holi.StartDate, p1)
                        End If

                        'Define point to search below activity.
                        Dim p As New Point(activityUI.Rect.Left, activityUI.Rect.Bottom + 1)
                        Return Me.GetNextVisibleActivity(holi.StartDate, p)

                    End If
                    'Is the pivot item a Note
                ElseIf TypeOf Me.pivotItem Is Note Then

                    Dim note As Note = TryCast(Me.pivotItem, Note)
                    activityUI = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.NoteUIElement), note)

                    If activityUI IsNot Nothing Then

                        'Define point to search above activity.
                        If previous Then
                            Dim p1 As New Point(activityUI.Rect.Left, activityUI.Rect.Top - 1)
                            ' A note belongs to a single date, which anchors the search.
                            Return Me.GetPreviousVisibleActivity(note.Date, p1)
                        End If

                        Dim p As New Point(activityUI.Rect.Left, activityUI.Rect.Bottom + 1)
                        Return Me.GetNextVisibleActivity(note.Date, p)

                    End If
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Starts a search at the top-left corner of the given day's cell in either direction. A
        ''' date with no displayed cell gives Nothing.
        ''' </summary>
        Friend Function GetNextVisibleActivity(ByVal startDate As DateTime, ByVal previous As Boolean) As ISelectableItem

            Dim dayUI As MonthViewSingle.DayUIElement

            dayUI = Me.FindDayUIElement(startDate)
            If dayUI Is Nothing Then
                Return Nothing
            End If

            If previous Then
                Dim p1 As New Point(dayUI.Rect.Left, dayUI.Rect.Top)
                Return Me.GetPreviousVisibleActivity(startDate, p1)
            End If

            Dim p As New Point(dayUI.Rect.Left, dayUI.Rect.Top)
            Return Me.GetNextVisibleActivity(startDate, p)
        End Function

        ''' <summary>
        ''' find the first visible activity, skipping duplicates, on or after startDate and on or after the first visible day.
        ''' </summary>
        ''' <param name="startDate">date to start searching for activities on.</param>
        ''' <param name="startPoint">Point to start searching below for activities in dayElement where activities exist.</param>
        ''' <returns>The first visible activity object or nothing for startDate.</returns>
        Friend Function GetNextVisibleActivity(ByVal startDate As DateTime, ByVal startPoint As Point) As ISelectableItem

            Dim dayUI As MonthViewSingle.DayUIElement
            ' Time parts are dropped, so the loop walks whole dates up to and including the last
            ' visible date.
            Dim nextDate As DateTime = Me.RemoveTime(startDate)
            Dim lastDate As DateTime = Me.RemoveTime(Me.GetLastVisibleDayAsDateTime)
            Dim nextActivity As ISelectableItem

            Dim x As Integer
            Dim y As Integer

            While nextDate <= lastDate

                'Do activities exist for nextDate?
                If Me.CalendarInfo.DoesDateRangeHaveVisibleActivity(nextDate) Then

                    ' A cell is probed only for dates that CalendarInfo reports as having a
                    ' visible activity, which avoids pixel scans of empty days.
                    dayUI = Me.FindDayUIElement(nextDate)

                    'check for UIElement
                    If dayUI IsNot Nothing Then

                        'Set x coordinate to middle of dayElement and y to its top.
                        x = dayUI.Rect.Left + (dayUI.Rect.Width \ 2)
                        ' Probing runs down the middle column of the cell: from its top on later
                        ' days, or from startPoint on the starting day.
                        y = dayUI.Rect.Top

                        'If the search starts on this day, start at startPoint.
                        If Me.RemoveTime(startDate) = Me.RemoveTime(nextDate) Then
                            y = startPoint.Y
                        End If

                        While y < dayUI.Rect.Bottom

                            ' At each pixel row an appointment is tried first, then a holiday,
                            ' then a note. A hit counts only if it is not the pivot and it starts
                            ' on this day, so a multi-day activity is found once, in the cell
                            ' where it begins, instead of in every cell it crosses.
                            nextActivity = Me.GetAppointmentFromPoint(x, y)
                            'Test for an appointment which is not the pivot item and starts on the current day.
                            If nextActivity IsNot Nothing AndAlso Not nextActivity Is Me.pivotItem AndAlso Me.RemoveTime(CType(nextActivity, Appointment).StartDateTime) = Me.RemoveTime(dayUI.Date) Then
                                Return nextActivity
                            End If
                            nextActivity = Me.GetHolidayFromPoint(x, y)
                            If nextActivity IsNot Nothing AndAlso Not nextActivity Is Me.pivotItem AndAlso Me.RemoveTime(CType(nextActivity, Holiday).StartDate) = Me.RemoveTime(dayUI.Date) Then
                                Return nextActivity
                            End If
                            nextActivity = Me.GetNoteFromPoint(x, y)
                            If nextActivity IsNot Nothing AndAlso Not nextActivity Is Me.pivotItem AndAlso Me.RemoveTime(CType(nextActivity, Note).Date) = Me.RemoveTime(dayUI.Date) Then
                                Return nextActivity
                            End If
                            ' Steps are one pixel, so the number of hit tests grows with cell
                            ' height, at three per pixel row.
                            y += 1
                        End While
                    End If
                End If

                'move to next date.
                nextDate = Me.GetNextVisibleDay(nextDate)

                ' GetNextVisibleDay can jump past the last visible date, which ends the walk.
                If nextDate > lastDate Then
                    Exit While
                End If
            End While

            ' Nothing means no further activity is displayed after the start point.
            Return Nothing
        End Function

        ''' <summary>
        ''' Backward twin of the forward search. It walks from startDate back to the first visible
        ''' date, probing each cell from the bottom upward, or from startPoint on the starting day,
        ''' with the same type order and the same start-day rule.
        ''' </summary>
        Friend Function GetPreviousVisibleActivity(ByVal startDate As DateTime, ByVal startPoint As Point) As ISelectableItem

            Dim dayUI As MonthViewSingle.DayUIElement
            Dim nextDate As DateTime = Me.RemoveTime(startDate)
            Dim firstDate As DateTime = Me.RemoveTime(Me.GetFirstVisibleDayAsDateTime)
            Dim nextActivity As ISelectableItem

            Dim x As Integer
            Dim y As Integer

            While nextDate >= firstDate

                'Do activities exist for nextDate?
                If Me.CalendarInfo.DoesDateRangeHaveVisibleActivity(nextDate) Then

                    dayUI = Me.FindDayUIElement(nextDate)

                    'check for UIElement
                    If dayUI IsNot Nothing Then
                        x = dayUI.Rect.Left + (dayUI.Rect.Width \ 2)
                        ' y starts at the bottom edge, and the loop stops before it reaches the
                        ' top edge.
                        y = dayUI.Rect.Bottom
                        If Me.RemoveTime(startDate) = Me.RemoveTime(nextDate) Then
                            y = startPoint.Y
                        End If
                        While y > dayUI.Rect.Top
                            nextActivity = Me.GetAppointmentFromPoint(x, y)
                            'Test for an appointment which is not the pivot item and starts on the current day.
                            If nextActivity IsNot Nothing AndAlso Not nextActivity Is Me.pivotItem AndAlso Me.RemoveTime(CType(nextActivity, Appointment).StartDateTime) = Me.RemoveTime(dayUI.Date) Then
                                Return nextActivity
                            End If
                            nextActivity = Me.GetHolidayFromPoint(x, y)
                            If nextActivity IsNot Nothing AndAlso Not nextActivity Is Me.pivotItem AndAlso Me.RemoveTime(CType(nextActivity, Holiday).StartDate) = Me.RemoveTime(dayUI.Date) Then
                                Return nextActivity
                            End If
                            nextActivity = Me.GetNoteFromPoint(x, y)
                            If nextActivity IsNot Nothing AndAlso Not nextActivity Is Me.pivotItem AndAlso Me.RemoveTime(CType(nextActivity, Note).Date) = Me.RemoveTime(dayUI.Date) Then
                                Return nextActivity
                            End If

                            y -= 1
                        End While
                    End If
                End If
                nextDate = Me.GetPreviousVisibleDay(nextDate)
                If nextDate < firstDate Then
                    Exit While
                End If
            End While
            Return Nothing
        End Function

        ''' <summary>
        ''' True for Saturday and Sunday by System.DayOfWeek, regardless of which days are visible.
        ''' </summary>
        Friend Function IsWeekendDay(ByVal date1 As DateTime) As Boolean

            Select Case date1.DayOfWeek
                Case System.DayOfWeek.Sunday, System.DayOfWeek.Saturday
                    Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Finds the day cell containing a point by scanning every week row and its day cells in
        ''' the month area of the container at that point. PointInElement is called with False as
        ''' its second argument.
        ''' </summary>
        Friend Function GetDayUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As MonthViewSingle.DayUIElement
            'Call UIElement search method
            Dim point As New Point(x, y)
            Dim dayUIE As MonthViewSingle.DayUIElement
            'find the month area containing the point.
            Dim month As MonthViewSingle.MonthAreaUIElement = TryCast(Me.GetCalendarContainerElement(x, y).GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

            If month Is Nothing Then
                Return Nothing
            End If
            Dim week As MonthViewSingle.WeekUIElement
            Dim day As MonthViewSingle.DayUIElement
            'Iterate through weeks and days looking for a point inside an element
            For Each weekChild As UIElement In month.ChildElements
                If TypeOf weekChild Is MonthViewSingle.WeekUIElement Then
                    week = CType(weekChild, MonthViewSingle.WeekUIElement)
                    For Each dayChild As UIElement In week.ChildElements
                        If TypeOf dayChild Is MonthViewSingle.DayUIElement Then
                            day = CType(dayChild, MonthViewSingle.DayUIElement)
                            If day.PointInElement(point, False) = True Then
                                dayUIE = day
                                Return dayUIE
                            End If
                        End If
                    Next
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Week number elements are children of the pre week area. The first one containing the
        ''' point is returned, and Nothing when week numbers are not laid out.
        ''' </summary>
        Friend Function GetWeekNumberUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As MonthViewSingle.WeekNumberUIElement
            'Call UIElement search method
            Dim point As New Point(x, y)
            Dim weekNumberUI As MonthViewSingle.WeekNumberUIElement
            'find the pre week area.
            Dim preWeekNumber As MonthViewSingle.PreWeekAreaUIElement = CType(mainElement.GetDescendant(GetType(MonthViewSingle.PreWeekAreaUIElement)), MonthViewSingle.PreWeekAreaUIElement)

            If preWeekNumber Is Nothing Then
                Return Nothing
            End If

            For Each week As UIElement In preWeekNumber.ChildElements
                If TypeOf week Is MonthViewSingle.WeekNumberUIElement Then
                    weekNumberUI = CType(week, MonthViewSingle.WeekNumberUIElement)
                    If weekNumberUI.PointInElement(point) Then
                        Return weekNumberUI
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Header cells are searched in the day-of-week header area; when that area does not exist,
        ''' the result is Nothing.
        ''' </summary>
        Friend Function GetDayOfWeekHeaderUIElementFromPoint(ByVal x As Integer, ByVal y As Integer) As MonthViewSingle.DayOfWeekHeaderUIElement
            'Call UIElement search method
            Dim point As New Point(x, y)
            Dim dayOfWeekHeaderUI As MonthViewSingle.DayOfWeekHeaderUIElement
            'find the day of week header area.
            Dim dayOfWeekHeader As MonthViewSingle.DayOfWeekHeaderAreaUIElement = CType(mainElement.GetDescendant(GetType(MonthViewSingle.DayOfWeekHeaderAreaUIElement)), MonthViewSingle.DayOfWeekHeaderAreaUIElement)

            If dayOfWeekHeader Is Nothing Then
                Return Nothing
            End If

            For Each day As UIElement In dayOfWeekHeader.ChildElements
                If TypeOf day Is MonthViewSingle.DayOfWeekHeaderUIElement Then
                    dayOfWeekHeaderUI = CType(day, MonthViewSingle.DayOfWeekHeaderUIElement)
                    If dayOfWeekHeaderUI.PointInElement(point) Then Return dayOfWeekHeaderUI
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' The control border resolves Default to Inset.
        ''' </summary>
        Friend Function GetResolvedBorderStyle() As UIElementBorderStyle
            If Me.borderStyleValue = UIElementBorderStyle.Default Then
                Return UIElementBorderStyle.Inset
            End If
            Return Me.borderStyleValue
        End Function

        ''' <summary>
        ''' Day cell borders resolve Default to Solid.
        ''' </summary>
        Friend Function GetResolvedBorderStyleDay() As UIElementBorderStyle
            If Me.borderStyleDayValue = UIElementBorderStyle.Default Then
                Return UIElementBorderStyle.Solid
            End If
            Return Me.borderStyleDayValue
        End Function

        Friend ReadOnly Property BorderStyleDayOfWeekHeaderResolved() As UIElementBorderStyle
            Get
                ' Header borders default to Solid under VisualStudio2005 and to RaisedSoft
                ' otherwise.
                If Me.borderStyleDayOfWeekHeaderValue = UIElementBorderStyle.Default Then
                    Return If(Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005, UIElementBorderStyle.Solid, UIElementBorderStyle.RaisedSoft)
                Else
                    Return Me.borderStyleDayOfWeekHeaderValue
                End If
            End Get
        End Property

        Friend ReadOnly Property BorderStyleWeekNumberResolved() As UIElementBorderStyle
            Get
                ' Week number borders default to None under VisualStudio2005 and to RaisedSoft
                ' otherwise.
                If Me.borderStyleWeekNumberValue = UIElementBorderStyle.Default Then
                    Return If(Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005, UIElementBorderStyle.None, UIElementBorderStyle.RaisedSoft)
                Else
                    Return Me.borderStyleWeekNumberValue
                End If
            End Get
        End Property

#Region "Underline WeekEnd Days"

        ''' <summary>
        ''' If either Saturday or Sunday are not visible, this function returns WeekendDisplayStyleEnum.Full; otherwise the WeekendDisplayStyle.
        ''' </summary>
        ''' <returns>WeekendDisplayStyleEnum</returns>
        Friend Function InternalGetWeekendDisplayStyle() As WeekendDisplayStyleEnum

            ' Compression applies only when both weekend days are visible. Hiding either one makes
            ' every caller of this function treat the style as Full.
            If Me.IsDayOfWeekVisible(DayOfWeekEnum.Saturday) = False OrElse Me.IsDayOfWeekVisible(DayOfWeekEnum.Sunday) = False Then
                Return WeekendDisplayStyleEnum.Full
            End If

            Return Me.WeekendDisplayStyle
        End Function

#End Region ' Underline WeekEnd Days

        ''' <summary>
        ''' The base class dirties the layout through this hook, which forwards to the root element.
        ''' </summary>
        Protected Overrides Sub DirtyControlChildElements(ByVal invalidate As Boolean)
            Me.mainElement.DirtyChildElements(invalidate)
        End Sub

        ''' <summary>
        ''' Returns the day number plus any quoted literal that the culture's long date pattern
        ''' places directly next to the day. MonthDayPattern is used only to test whether a quote
        ''' exists at all. The search itself runs on LongDatePattern, with the ddd and dddd
        ''' specifiers removed and dd reduced to d.
        ''' </summary>
        Friend Function GetDayPortionOfDisplayString(ByVal dayNumber As Integer) As String

            ' Note: Cannot return replacement value for format specifier if the format specifier is 
            ' inside a literal string delimited by "'".
            Dim charsUsedToSpecifyLiteralString() As Char = "'".ToCharArray

            Dim formatPattern As String = CultureInfo.CurrentCulture.DateTimeFormat.MonthDayPattern

            Dim searchForChar As Char = charsUsedToSpecifyLiteralString(0)

            ' With no quote in the month-day pattern, the bare number is returned, for example
            ' "7".
            If formatPattern.IndexOf(searchForChar) = -1 Then

                ' No literal strings
                ' So just return dayNumber as a string
                Return dayNumber.ToString
            End If

            ' If a literal string is directly next to the day format specifier then that 
            ' literal string is returned together with the day number.
            Try

                Dim literalStringSpecifier As Char = "'"c

                ' From here the long date pattern is examined. dayString is the fallback returned
                ' whenever no adjacent literal is found.
                Dim dayFormatString As String = CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
                Dim dayString As String = dayNumber.ToString

                ' If the pattern does not contain the literal string specifier 
                ' then there can not be any literal strings in the formatString.
                If UltraScheduleControlBase.ContainsChar(dayFormatString, literalStringSpecifier) Then

                    ' Remove the day of week format specifiers
                    UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dddd", String.Empty, dayFormatString)
                    UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("ddd", String.Empty, dayFormatString)

                    ' Continues only when a day-of-month specifier remains after the weekday
                    ' specifiers are removed.
                    If UltraScheduleControlBase.ContainsChar(dayFormatString, "d"c) Then

                        ' Replace the day of month format with the day specifier
                        UltraScheduleControlBase.ReplaceIfNotInsideLiteralString("dd", "d", dayFormatString)

                        Dim dayFormatStartPos As Integer = -1

                        ' Get the position where "d" character occurs
                        Dim i As Integer = 0
                        ' The first d that is not inside quotes marks the day.
                        ' IsPartOfLiteralString skips d characters that belong to quoted text.
                        For i = 0 To dayFormatString.Length - 1
                            If dayFormatString.Chars(i) = "d"c AndAlso Not Me.IsPartOfLiteralString(dayFormatString, "d"c, i) Then
                                dayFormatStartPos = i
                                Exit For
                            End If
                        Next i

                        Dim afterLiteralStringStartPos As Integer = -1
                        Dim afterLiteralStringEndPos As Integer = -1
                        Dim beforeLiteralStartPos As Integer = -1
                        Dim beforeLiteralEndPos As Integer = -1

                        ' A literal after the day is possible only if the d is not the last
                        ' character.
                        If dayFormatStartPos < dayFormatString.Length - 1 Then

                            ' Look for a literal string after the day
                            For i = dayFormatStartPos + 1 To dayFormatString.Length - 1
                                ' The first quote after the day opens the literal and the next
                                ' quote closes it; both must be found.
                                If dayFormatString.Chars(i) = literalStringSpecifier AndAlso afterLiteralStringStartPos < 0 Then
                                    afterLiteralStringStartPos = i
                                End If
                                If dayFormatString.Chars(i) = literalStringSpecifier AndAlso i > afterLiteralStringStartPos Then
                                    afterLiteralStringEndPos = i
                                    Exit For
                                End If
                            Next i

                            If afterLiteralStringStartPos > -1 AndAlso
                                  afterLiteralStringEndPos > -1 Then

                                ' The literal string must be next to the day
                                If dayFormatStartPos <> afterLiteralStringStartPos - 1 AndAlso
                                        dayFormatStartPos <> afterLiteralStringEndPos + 1 Then
                                    ' The literal must open right after the d. A literal further
                                    ' along the pattern is not attached, and the bare number is
                                    ' returned.
                                    Return dayString
                                End If

                                ' Takes the text between the quotes. In ", d'th' MMMM" the d is at
                                ' 2 and the quotes are at 3 and 6, so Substring(4, 2) is "th" and
                                ' day 5 gives "5th".
                                Dim afterLiteralString As String = dayFormatString.Substring(afterLiteralStringStartPos + 1, afterLiteralStringEndPos - afterLiteralStringStartPos - 1)
                                Dim dayOfMonthPortion As String = dayString + afterLiteralString
                                Return dayOfMonthPortion
                            End If

                            ' A preceding literal is considered only when no literal follows the
                            ' day. A d at index 0 or 1 leaves no room for a quoted string before
                            ' it.
                            If afterLiteralStringStartPos < 0 AndAlso
                                afterLiteralStringEndPos < 0 Then

                                If dayFormatStartPos < 2 Then
                                    Return dayString
                                End If

                                ' Look for a literal string before the day
                                For i = dayFormatStartPos - 1 To 0 Step -1
                                    ' Scanning backward, the first quote met is the closing one
                                    ' and the next quote is the opening one.
                                    If dayFormatString.Chars(i) = literalStringSpecifier AndAlso beforeLiteralEndPos < 0 Then
                                        beforeLiteralEndPos = i
                                    End If
                                    If dayFormatString.Chars(i) = literalStringSpecifier AndAlso i < beforeLiteralEndPos Then
                                        beforeLiteralStartPos = i
                                        Exit For
                                    End If
                                Next i

                                If beforeLiteralStartPos > -1 AndAlso
                                    beforeLiteralEndPos > -1 Then

                                    ' The literal string must be next to the day
                                    If dayFormatStartPos <> beforeLiteralStartPos - 1 AndAlso
                                        dayFormatStartPos <> beforeLiteralEndPos + 1 Then
                                        ' The closing quote must sit right before the d; otherwise
                                        ' the bare number is returned.
                                        Return dayString
                                    End If

                                    ' In "'Le 'd MMMM" the quotes are at 0 and 4 and the d is at
                                    ' 5, so Substring(1, 3) is "Le " and day 5 gives "Le 5".
                                    Dim beforeLiteralString As String = dayFormatString.Substring(beforeLiteralStartPos + 1, beforeLiteralEndPos - beforeLiteralStartPos - 1)
                                    Dim dayPortion As String = beforeLiteralString + dayString
                                    Return dayPortion
                                End If
                            End If
                        End If
                    End If
                End If

                Return dayString
            Catch
                ' Any exception while reading the pattern yields the bare number, so formatting a
                ' day never throws from here.
                Return dayNumber.ToString
            End Try

        End Function

        ''' <summary>
        ''' Pairs quotes from left to right and reports whether pos lies strictly inside a pair. For
        ''' "'d' d", pos 1 lies inside the pair at 0 and 2 and gives True, while pos 4 gives False.
        ''' </summary>
        Friend Function IsPartOfLiteralString(ByVal text As String, ByVal character As Char, ByVal pos As Integer) As Boolean
            ' Literal strings are delimited by "'"
            Dim searchForChar As Char = "'"c
            Dim i As Integer
            Dim literalStartPos As Integer = -1
            Dim literalEndPos As Integer = -1

            For i = 0 To text.Length - 1
                If text.Chars(i) = searchForChar AndAlso literalStartPos < 0 Then
                    literalStartPos = i
                End If
                If text.Chars(i) = searchForChar AndAlso i > literalStartPos Then
                    literalEndPos = i
                End If
                If literalStartPos > -1 AndAlso
                  literalEndPos > -1 Then
                    ' A pair that does not enclose pos is discarded, and scanning continues with
                    ' the next pair.
                    If literalStartPos < pos AndAlso literalEndPos > pos Then
                        Return True
                    Else
                        literalStartPos = -1
                        literalEndPos = -1
                    End If
                End If
            Next i

            Return False
        End Function

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetBorderStyleDayOfWeekHeader()
            ' The designer calls Reset methods named after a property for its Reset command. Each
            ' one here restores the default constant and dirties the element tree.
            Me.borderStyleDayOfWeekHeaderValue = defaultBorderStyleDayOfWeekHeader
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetBorderStyleWeekNumber()
            Me.borderStyleWeekNumberValue = defaultBorderStyleWeekNumber
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetYearDisplayStyle()
            Me.yearDisplayStyleValue = defaultYearDisplayStyle
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetDayOfWeekHeaderDisplayStyle()
            Me.dayOfWeekHeaderDisplayStyleValue = defaultDayOfWeekHeaderDisplayStyle
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetDayOfWeekHeadersVisible()
            Me.dayOfWeekHeadersVisibleValue = defaultDayOfWeekHeadersVisible
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetScrollChangeLarge()
            Me.scrollChangeLargeValue = defaultScrollChangeLarge
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetVisibleWeeks()
            Me.visibleWeeksValue = defaultVisibleWeeks
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetWeekendDisplayStyle()
            Me.weekendDisplayStyleValue = defaultWeekendDisplayStyle
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Resets any customizations of the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetWeekNumbersVisible()
            Me.weekNumbersVisibleValue = defaultWeekNumbersVisible
            Me.mainElement.DirtyChildElements()
        End Sub

        ''' <summary>
        ''' Receives Look Change Notifications.
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="args"></param>
        Protected Overrides Sub OnCalendarLookChanged(ByVal sender As Object, ByVal args As CalendarLookChangedEventArgs)
            ' Base handling runs first. A ScrollBarLook change with no trigger is then copied onto
            ' the vertical scroll bar, and every look change dirties and invalidates the whole
            ' tree.
            MyBase.OnCalendarLookChanged(sender, args)

            If TypeOf args.PropChangeInfo.PropId Is PropertyIds Then
                Dim id As PropertyIds = CType(args.PropChangeInfo.PropId, PropertyIds)

                If id = PropertyIds.ScrollBarLook AndAlso args.PropChangeInfo.Trigger Is Nothing AndAlso Me.vScrollBar IsNot Nothing Then
                    Me.vScrollBar.ScrollBarLook = Me.CalendarLook.ScrollBarLook
                End If
            End If

            Me.ControlUIElement.DirtyChildElements(True)
        End Sub

        Protected Overrides Sub OnCalendarInfoChanged(ByVal sender As Object, ByVal args As CalendarInfoChangedEventArgs)

            MyBase.OnCalendarInfoChanged(sender, args)

            ' Notifications can arrive before the element tree exists; nothing is done then.
            If Me.ControlUIElement Is Nothing Then
                Return
            End If

            ' An empty tree is built first, so the owner or month area can be found below.
            If Me.ControlUIElement.ChildElements.Count = 0 Then
                Me.ControlUIElement.VerifyChildElements()
            End If

            'Find the owner or month area
            Dim onwerArea As UIElement = Nothing
            ' Which area holds the day rows depends on owner grouping. If that area cannot be
            ' found, no partial update is attempted.
            If Me.IsAppointmentGroupingInEffect Then
                onwerArea = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement))
            Else
                onwerArea = Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement))
            End If

            If onwerArea Is Nothing Then
                Return
            End If

            Dim dayOfWHUI As MonthViewSingle.DayOfWeekHeaderAreaUIElement = CType(Me.ControlUIElement.GetDescendant(GetType(MonthViewSingle.DayOfWeekHeaderAreaUIElement)), MonthViewSingle.DayOfWeekHeaderAreaUIElement)

            ' Each kind of calendar change dirties as little as it can: a single day cell, the day
            ' area, or the whole tree.
            Select Case CType(args.PropChangeInfo.PropId, PropertyIds)
                Case PropertyIds.Appointments, PropertyIds.Holidays, PropertyIds.Notes
                    Me.ControlUIElement.DirtyChildElements()

                Case PropertyIds.Day
                    ' No action required

                Case PropertyIds.DaysOfWeek

                    ' The visible days of the week may have changed, so recalculate.
                    Me.recalcFirstVisibleDay = True

                    ' Weekday visibility changes where rows start. The flag is set before the
                    ' first visible day is read, and FirstScrollDate, the date tied to the thumb
                    ' midpoint, follows the new start.
                    Me.FirstScrollDate = Me.GetFirstVisibleDayAsDateTime

                    ControlUIElement.DirtyChildElements(True)

                ' A changed first day of the week is handled the same way.
                Case PropertyIds.FirstDayOfWeek
                    Me.recalcFirstVisibleDay = True

                    ' FirstDayOfWeek has an effect on scrolling
                    Me.FirstScrollDate = Me.GetFirstVisibleDayAsDateTime()

                    Me.ControlUIElement.DirtyChildElements(True)

                ' When the change names a Day, only that day's cell is refreshed, and nothing
                ' happens if that day is not displayed. Without a Day source, the whole day area
                ' is refreshed.
                Case PropertyIds.DaysOfMonth, PropertyIds.DaysOfYear, PropertyIds.YearsList

                    ' If the day UIElement is found then only dirty that element.
                    Dim dayUI As MonthViewSingle.DayUIElement = Nothing
                    Dim datesource As Day = Nothing
                    datesource = CType(args.PropChangeInfo.FindSource(GetType(Day)), Day)
                    'find the uiElement.
                    If datesource IsNot Nothing Then
                        dayUI = Me.FindDayUIElement(datesource.Date)

                        'Was day UIElement found.
                        If dayUI Is Nothing Then
                            Exit Select
                        End If

                        dayUI.DirtyChildElements(True)
                    Else
                        onwerArea.DirtyChildElements(True)
                    End If

                Case PropertyIds.SelectTypeActivity
                    ' Changing a select type replaces the selection strategy used for later
                    ' keyboard and mouse selection.
                    Me.ResetSelectionStrategyActivity()

                Case PropertyIds.SelectTypeDay
                    Me.ResetSelectionStrategyDay()

                Case PropertyIds.SelectedAppointments, PropertyIds.SelectedHolidays, PropertyIds.SelectedNotes
                    Me.ControlUIElement.DirtyChildElements(True)

                ' Day selection is drawn in the day cells, so the day area is refreshed.
                Case PropertyIds.SelectedDays, PropertyIds.AlternateSelectedDays
                    onwerArea.DirtyChildElements(True)

                Case PropertyIds.ActiveDay
                    ' Dirty the previously active day
                    Dim dayUIE1 As MonthViewSingle.DayUIElement
                    ' previousActiveDay holds the last active date, so its cell can be redrawn
                    ' without the active look. The new active day is then refreshed, or scrolled
                    ' into view if it is off screen.
                    dayUIE1 = FindDayUIElement(Me.previousActiveDay)
                    If dayUIE1 IsNot Nothing Then
                        dayUIE1.DirtyChildElements()
                    End If

                    ' Dirty the active day or scroll it into view
                    dayUIE1 = Me.FindDayUIElement(CalendarInfo.ActiveDay.Date)
                    If dayUIE1 IsNot Nothing Then
                        dayUIE1.DirtyChildElements()
                    Else
                        Me.ScrollDayIntoView(CalendarInfo.ActiveDay.Date)
                    End If
                    ' Stored for the next ActiveDay notification.
                    Me.previousActiveDay = CalendarInfo.ActiveDay.Date

                Case Else
                    Me.ControlUIElement.DirtyChildElements()
            End Select

            ' A second pass schedules accessibility notices: structural changes request a Reorder
            ' event and a new active day requests a Focus event, both sent from OnPaint.
            Select Case CType(args.PropChangeInfo.PropId, PropertyIds)
                Case PropertyIds.Appointments, PropertyIds.Holidays, PropertyIds.Notes,
                PropertyIds.DaysOfWeek, PropertyIds.FirstDayOfWeek
                    Me.sendAccessibilityReorderEventOnPaint = True
                Case PropertyIds.ActiveDay
                    Me.sendAccessibilityFocusEventOnPaint = True
            End Select
        End Sub

        ''' <summary>
        ''' Restores the scroll value if the scroll was canceled, otherwise updates the scroll tip text.
        ''' </summary>
        Protected Overrides Sub OnScrollValueChanged(ByVal sender As Object, ByVal args As System.EventArgs)
            ' A cancelled scroll puts the thumb back at lastScrollValue and clears the flag
            ' instead of updating the tooltip.
            If scrollActionCanceled Then
                vScrollBar.Value = lastScrollValue
                scrollActionCanceled = False
                Return
            End If

            ' The tooltip date is FirstScrollDate moved seven days for each thumb step from the
            ' midpoint: at value 57 it is three weeks later, and at 50 it is four weeks earlier.
            Dim backDate As DateTime = Me.FirstScrollDate
            Dim middleThumbPosition As Integer = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
            Dim thumbAdjust As Integer = Math.Abs(Me.vScrollBar.Value - middleThumbPosition)
            If Me.vScrollBar.Value > middleThumbPosition Then
                backDate = backDate.AddDays(thumbAdjust * 7)
            ElseIf Me.vScrollBar.Value < middleThumbPosition Then
                backDate = backDate.Subtract(System.TimeSpan.FromDays(thumbAdjust * 7))
            End If

            Try
                ' The short date format "d" is tried first; if formatting throws, the default
                ' DateTime text is used.
                Me.scrollTip.ToolTipText = backDate.ToString("d")
            Catch
                Me.scrollTip.ToolTipText = backDate.ToString
            End Try
        End Sub

        ''' <summary>
        ''' Handles the scroll events of the vertical scroll bar.
        ''' </summary>
        ''' <param name="sender">The object that raised the event.</param>
        ''' <param name="args">The scroll event arguments.</param>
        Protected Overrides Sub OnInternalScroll(ByVal sender As Object, ByVal args As ScrollEventArgs)
            'Fire the BeforeScroll event to determine whether the scroll is canceled.
            Select Case args.Type
                ' Every movement type raises BeforeScroll so handlers can cancel; EndScroll and
                ' any other type skip it. A cancel sets scrollActionCanceled and returns before
                ' anything moves.
                Case ScrollEventType.First, ScrollEventType.Last, ScrollEventType.LargeDecrement, ScrollEventType.LargeIncrement, ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement, ScrollEventType.ThumbPosition, ScrollEventType.ThumbTrack
                    Dim sea As New BeforeScrollEventArgs(Me, args.Type)
                    Me.OnBeforeScroll(sea)
                    If sea.Cancel Then
                        'This flag is used in the OnScrollValueChanged method.
                        scrollActionCanceled = True
                        Return
                    Else
                        scrollActionCanceled = False
                    End If
                Case Else
            End Select

            ' numberOfDays holds a week count, later passed as ScrollControl's numberOfWeeks.
            ' backwards3 gives the direction.
            Dim numberOfDays As Integer = 0
            Dim backwards3 As Boolean = False

            Select Case (args.Type)

                Case ScrollEventType.First

                    ' For First and Last, this value is replaced below by a count computed from
                    ' the earliest or latest thumb date.
                    numberOfDays = Me.vScrollBar.Value - Me.vScrollBar.Minimum
                    backwards3 = True

                Case ScrollEventType.Last

                    numberOfDays = Me.vScrollBar.Maximum - Me.vScrollBar.Value
                    backwards3 = False

                Case ScrollEventType.SmallIncrement
                    ' Arrow clicks move by ScrollChangeSmall weeks and page clicks by
                    ' ScrollChangeLarge weeks.
                    numberOfDays = ScrollChangeSmall
                    backwards3 = False

                Case ScrollEventType.SmallDecrement

                    numberOfDays = ScrollChangeSmall
                    backwards3 = True

                Case ScrollEventType.LargeDecrement

                    numberOfDays = ScrollChangeLarge
                    backwards3 = True

                Case ScrollEventType.LargeIncrement

                    numberOfDays = ScrollChangeLarge
                    backwards3 = False

                Case ScrollEventType.ThumbPosition

                    ' Releasing the thumb sets the top date directly from its position,
                    ' FirstScrollDate plus seven days per step from the midpoint, without going
                    ' through ScrollControl.
                    Dim backDate As DateTime = Me.FirstScrollDate
                    Dim middleThumbPosition As Integer = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
                    Dim thumbAdjust As Integer = Math.Abs(Me.vScrollBar.Value - middleThumbPosition)
                    If Me.vScrollBar.Value > middleThumbPosition Then
                        backDate = backDate.AddDays(thumbAdjust * 7)
                    ElseIf Me.vScrollBar.Value < middleThumbPosition Then
                        backDate = backDate.Subtract(System.TimeSpan.FromDays(thumbAdjust * 7))
                    End If

                    ' A date within range becomes the new first visible day as it is.
                    If (backDate >= Me.CalendarInfo.MinDate _
                        AndAlso backDate <= Me.CalendarInfo.MaxDate) Then

                        ' Adjust the date so the new "date" can be scrolled
                        Me.InternalSetFirstVisibleDay(backDate)

                        ' Prevent needless datetime calculation
                        Me.recalcFirstVisibleDay = False

                        ' Update the UI with the new date
                        Me.ControlUIElement.DirtyChildElements(True)
                    Else

                        'The date is beyond the MinDate or MaxDate
                        Dim firstMonth As DateTime = DateTime.Today

                        ' Out of range, the view is pinned to the row containing MaxDate or
                        ' MinDate, the thumb is moved to match that date, and args.NewValue is
                        ' updated so the scroll bar keeps that position. One of the two tests
                        ' always holds here, so the Today start value is always replaced.
                        If backDate > Me.CalendarInfo.MaxDate Then
                            firstMonth = Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MaxDate)
                        End If
                        If backDate < Me.CalendarInfo.MinDate Then
                            firstMonth = Me.GetFirstVisibleDateInWeekFromDate(Me.CalendarInfo.MinDate)
                        End If

                        ' Adjust the date so the new "date" can be scrolled
                        Me.InternalSetFirstVisibleDay(firstMonth)
                        Me.SetThumbPositionFromDate(firstMonth)
                        args.NewValue = Me.vScrollBar.Value
                        'Update the UI with the new date
                        mainElement.DirtyChildElements()
                    End If

                ' Dragging only updates the tooltip; the view does not move until ThumbPosition
                ' arrives. The tip shows the date a release would give and is greyed when that
                ' date lies outside MinDate and MaxDate.
                Case ScrollEventType.ThumbTrack
                    Dim backDate As DateTime = Me.FirstScrollDate
                    Dim middleThumbPosition As Integer = (Me.vScrollBar.Maximum - Me.vScrollBar.Minimum) \ 2
                    Dim thumbAdjust As Integer = Math.Abs(Me.vScrollBar.Value - middleThumbPosition)
                    If Me.vScrollBar.Value > middleThumbPosition Then
                        backDate = backDate.AddDays(thumbAdjust * 7)
                    ElseIf Me.vScrollBar.Value < middleThumbPosition Then
                        backDate = backDate.Subtract(System.TimeSpan.FromDays(thumbAdjust * 7))
                    End If

                    Me.scrollTip.ToolTipText = backDate.ToString("d")

                    ' The tooltip position is a screen coordinate.
                    Dim mainElementPos As Point = System.Windows.Forms.Cursor.Position
                    ' The tip appears at the cursor, shifted 100 pixels left when the cursor is
                    ' more than 100 pixels from the screen's left edge.
                    If mainElementPos.X > 100 Then
                        mainElementPos.X -= 100
                    End If

                    Me.scrollTip.BackColor = SystemColors.Info
                    If (backDate < Me.CalendarInfo.MinDate OrElse backDate > Me.CalendarInfo.MaxDate) Then
                        Me.scrollTip.ForeColor = SystemColors.GrayText
                    Else
                        Me.scrollTip.ForeColor = SystemColors.InfoText
                    End If

                    ' The tip is shown on the first drag event only. isDraggingScrollThumb stays
                    ' set until EndScroll hides the tip.
                    If Not Me.isDraggingScrollThumb Then
                        Me.scrollTip.Show(mainElementPos)
                    End If

                    Me.isDraggingScrollThumb = True

                Case ScrollEventType.EndScroll
                    If Me.isDraggingScrollThumb Then
                        Me.scrollTip.Hide()
                        Me.isDraggingScrollThumb = False
                    End If
            End Select

            Select Case args.Type
                Case ScrollEventType.First, ScrollEventType.Last
                    ' For First and Last, the week count is computed from a target row. For First
                    ' it is the earliest thumb date, clamped to MinDate; for Last it is the latest
                    ' thumb date, clamped to MaxDate; each is moved to the start of its row. A
                    ' current top of 29 January and a target row starting 1 January give 28 days,
                    ' so 4 weeks backward.
                    Dim day As DateTime = Me.GetFirstVisibleDayAsDateTime
                    Dim firstVisibleDayInView As DateTime = New DateTime
                    Dim timeSpan2 As New TimeSpan
                    If args.Type = ScrollEventType.First Then
                        'from the lowest visible date, find out
                        'how many days away from the current first visible day.
                        firstVisibleDayInView = Me.GetEarliestThumbDate
                        If firstVisibleDayInView < Me.CalendarInfo.MinDate Then firstVisibleDayInView = Me.CalendarInfo.MinDate
                        'adjust firstvisibleDayInView to the beginning of the week row.
                        firstVisibleDayInView = Me.GetFirstVisibleDateInWeekFromDate(firstVisibleDayInView)
                        'Get the difference between the current first day and the desired first day in view
                        timeSpan2 = day.Subtract(firstVisibleDayInView)
                    End If

                    If args.Type = ScrollEventType.Last Then
                        'from the highest visible date, find out
                        'how many days away from the current first visible day.
                        firstVisibleDayInView = Me.GetLatestThumbDate
                        If firstVisibleDayInView > Me.CalendarInfo.MaxDate Then firstVisibleDayInView = Me.CalendarInfo.MaxDate
                        'adjust firstVisibleDayInView to the beginning of the week row.
                        firstVisibleDayInView = Me.GetFirstVisibleDateInWeekFromDate(firstVisibleDayInView)
                        'Get the difference between the current first day and the desired first day in view
                        timeSpan2 = firstVisibleDayInView.Subtract(day)

                    End If

                    numberOfDays = timeSpan2.Days \ 7
                    ' Events are off here because BeforeScroll was already raised above and
                    ' AfterScroll is raised at the end.
                    Me.ScrollControl(numberOfDays, backwards3, args.Type, False)

                Case ScrollEventType.LargeDecrement, ScrollEventType.LargeIncrement, ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement

                    ' Arrow and page scrolls go through ScrollControl, which also checks the range
                    ' and moves the thumb.
                    Me.ScrollControl(numberOfDays, backwards3, args.Type, False)

            End Select

            ' AfterScroll fires for completed movements. After a cancel, or on EndScroll, the flag
            ' is cleared and args.NewValue is set to the bar's current value, so the scroll bar
            ' does not apply the requested position.
            If Not Me.scrollActionCanceled AndAlso args.Type <> ScrollEventType.EndScroll Then

                Dim sea As New AfterScrollEventArgs(Me, args.Type)
                Me.OnAfterScroll(sea)
            Else
                Me.scrollActionCanceled = False
                'Update this property so that outside scrolls reset the thumb position
                ' to original value.
                args.NewValue = Me.vScrollBar.Value
            End If

        End Sub

        Protected Friend Overrides Function GetGenericDayOfWeekHeaderRect() As Rectangle

            ' A header-sized rectangle at the origin, as wide as the control.
            Return New Rectangle(0, 0, Me.Width, Me.GetRequiredDayOfWeekHeaderHeight)

        End Function

        ''' <summary>
        ''' Computes the header row height from the header appearances of all seven weekdays. It
        ''' requests only the font and image properties and keeps the larger of the measured text
        ''' height and the tallest image.
        ''' </summary>
        Protected Friend Overrides Function GetRequiredDayOfWeekHeaderHeight() As Integer
            Dim maxImageHeight As Integer = 0
            Dim headerHeightFromFont As Integer = 0

            Dim tempDayOfWeekHeaderAppearance As AppearanceData = New AppearanceData()
            Dim tempDayOfWeekHeaderRequestedProps As AppearancePropFlags = CType(0, AppearancePropFlags)

            ' Only request values which affect the height of the header.
            tempDayOfWeekHeaderRequestedProps = AppearancePropFlags.FontName Or AppearancePropFlags.Image Or
                AppearancePropFlags.FontBold Or AppearancePropFlags.FontItalic Or
                AppearancePropFlags.FontUnderline Or AppearancePropFlags.FontStrikeout Or AppearancePropFlags.FontSize

            Dim i As Integer
            For i = 0 To 7 - 1
                Dim dayOfWeek As DayOfWeek = Me.CalendarInfo.DaysOfWeek(CType(i, DayOfWeekEnum))
                ' Get the DayOfWeekHeaderAppearances for every DayOfWeek
                Me.ResolveDayOfWeekHeaderAppearance(dayOfWeek, tempDayOfWeekHeaderAppearance, tempDayOfWeekHeaderRequestedProps)
                ' Text is measured with the weekday's long description in that weekday's own
                ' appearance, and the measured pixel height is kept.
                If tempDayOfWeekHeaderAppearance.FontData.SizeInPoints > headerHeightFromFont Then
                    Dim size As Size = Me.MeasureString(dayOfWeek.LongDescriptionResolved, dayOfWeek)
                    headerHeightFromFont = size.Height
                End If

                ' An image raises the height only when one is set and it is taller than any image
                ' seen so far.
                If tempDayOfWeekHeaderAppearance.HasPropertyBeenSet(AppearancePropFlags.Image) Then
                    Dim image As Image = CType(tempDayOfWeekHeaderAppearance.Image, Image)
                    If Not image Is Nothing Then
                        If image.Height > maxImageHeight Then
                            maxImageHeight = image.Height
                        End If
                    End If
                End If
            Next i

            Dim maxHeight As Integer = Math.Max(headerHeightFromFont, maxImageHeight)

            ' Return max height if it is greater than zero (returned from the Header appearances)
            If maxHeight > 0 Then
                ' Short heights get headerPadding added; a height of 20 pixels or more is used as
                ' it is. A 15 pixel text height becomes 15 plus the padding, and a 24 pixel one
                ' stays 24.
                If maxHeight < 20 Then
                    maxHeight += UltraMonthViewSingleBase.headerPadding
                End If
                Return maxHeight
            End If

            ' When the appearances give nothing, the control's font is measured with "Wj", whose
            ' capital and descender span the font's full height, and the same padding rule
            ' applies.
            maxHeight = Me.MeasureString("Wj", Me).Height

            ' Add the header padding unless the height is 20 or more.
            If maxHeight < 20 Then
                maxHeight += UltraMonthViewSingleBase.headerPadding
            End If

            Return maxHeight
        End Function

        ''' <summary>
        ''' Width of the week number column: zero when hidden, otherwise the width of "WW" in the
        ''' control font, which leaves room for two characters.
        ''' </summary>
        Protected Friend Overrides Function GetPreWeekAreaWidth() As Integer
            If Not Me.WeekNumbersVisible Then
                ' If not set to be visible then return 0
                Return 0
            End If

            ' Measure the width
            Dim g As Graphics = Me.GetCachedGraphics
            Dim size As Integer = DrawUtility.MeasureString(g, "WW", Me.Font).ToSize.Width
            ' The cached Graphics object is released right after measuring.
            Me.ReleaseCachedGraphics(g)

            Return size
        End Function

        ''' <summary>
        ''' The same mapping test as IsInputKey, but without the focus check.
        ''' </summary>
        Protected Friend Overrides Function IsKeyMapped(ByVal keyData As Keys) As Boolean
            Return Me.KeyActionMappings.IsKeyMapped(keyData, CInt(Me.CurrentState))
        End Function

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' A Focus accessibility event is sent only when focus is within the control.
            If Me.ContainsFocus Then
                Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Focus, 0)
            End If

            MyBase.OnGotFocus(e)
        End Sub

        Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
            ' Painting happens first, so accessibility clients that query after these events see
            ' the new layout. Each flag is cleared after its event, so each notice is sent once.
            MyBase.OnPaint(pe)

            If sendAccessibilityFocusEventOnPaint Then
                Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Focus, 0)

                sendAccessibilityFocusEventOnPaint = False
            End If

            If sendAccessibilityReorderEventOnPaint Then
                Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)

                sendAccessibilityReorderEventOnPaint = False
            End If
        End Sub

#Region "Accessibility Support"

        Friend Function GetFirstVisibleOwner() As Owner
            ' The first entry of GetOwnersInView is the first owner shown.
            Dim ownerList() As Owner = Me.GetOwnersInView

            Dim firstVisibleOwner As Owner = ownerList(0)
            If firstVisibleOwner Is Nothing Then
                Return Nothing
            End If

            Return firstVisibleOwner
        End Function

        Friend Function GetLastVisibleOwner() As Owner
            Dim ownerList() As Owner = Me.GetOwnersInView

            ' The last shown owner is at index VisibleOwnerCountResolved - 1 of the same array.
            Dim lastVisibleOwner As Owner = ownerList(Me.VisibleOwnerCountResolved - 1)
            If lastVisibleOwner Is Nothing Then
                Return Nothing
            End If

            Return lastVisibleOwner
        End Function

        Friend Function GetOwnerAccessibleObject(ByVal owner As Owner) As AccessibleObject
            ' The owner's element is found by context; Nothing when that owner is not laid out.
            Dim ownerElement As UIElement = Me.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), owner)
            If ownerElement Is Nothing Then
                Return Nothing
            End If

            Return ownerElement.AccessibilityInstance
        End Function

        Friend Function GetFirstVisibleOwnerAccessibleObject() As AccessibleObject
            Dim owner As Owner = Me.GetFirstVisibleOwner
            If owner Is Nothing Then
                Return Nothing
            End If

            Return Me.GetOwnerAccessibleObject(owner)
        End Function

        Friend Function GetLastVisibleOwnerAccessibleObject() As AccessibleObject
            Dim owner As Owner = Me.GetLastVisibleOwner
            If owner Is Nothing Then
                Return Nothing
            End If

            Return Me.GetOwnerAccessibleObject(owner)
        End Function

        ''' <summary>
        ''' The previous button is looked up under the first visible owner, and the next button
        ''' under the last visible owner.
        ''' </summary>
        Friend Function GetOwnerHeaderScrollButtonAccessibleObject(ByVal previous As Boolean) As AccessibleObject
            Dim owner As Owner = Nothing
            If previous Then
                owner = Me.GetFirstVisibleOwner
            Else
                owner = Me.GetLastVisibleOwner
            End If

            If owner Is Nothing Then
                Return Nothing
            End If

            Dim ownerUIElement As UIElement = Me.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), owner)
            If ownerUIElement Is Nothing Then
                Return Nothing
            End If

            Dim scrollButtonUIElement As UIElement = ownerUIElement.GetDescendant(GetType(MonthViewSingle.OwnerHeaderScrollButtonUIElement))
            If scrollButtonUIElement Is Nothing Then
                Return Nothing
            End If

            Return scrollButtonUIElement.AccessibilityInstance
        End Function

        ''' <summary>
        ''' Counts the DaysOfWeek entries with Visible set, without the compressed-weekend
        ''' adjustment that GetNumberOfVisibleHeaders makes.
        ''' </summary>
        Friend Function GetVisibleDayOfWeekCount() As Integer
            Dim count As Integer = 0
            Dim daysOfWeek As Infragistics.Win.UltraWinSchedule.DaysOfWeekCollection = Me.CalendarInfo.DaysOfWeek
            Dim dayOfWeek As Infragistics.Win.UltraWinSchedule.DayOfWeek
            For Each dayOfWeek In daysOfWeek
                'Only count visible days of the week
                If dayOfWeek.Visible Then
                    count = count + 1
                End If
            Next

            Return count
        End Function

        ''' <summary>
        ''' Moves dayOffset days from start. If that weekday is hidden, it moves on to the nearest
        ''' visible day in the same direction and then returns that day cell's accessible object.
        ''' Returns Nothing when the cell is not inside the given month area.
        ''' </summary>
        Friend Function GetRelativeDayAccessibleObject(ByVal monthAreaUIElement As MonthViewSingle.MonthAreaUIElement, ByVal start As DateTime, ByVal dayOffset As Integer) As AccessibleObject
            ' Get the day offset from the start
            Dim d As DateTime = start.AddDays(dayOffset)

            ' Make sure that this is a visible Day Of Week
            If Not Me.CalendarInfo.DaysOfWeek(d.DayOfWeek).Visible Then
                ' Get the nearest visible day in the direction of the offset
                If dayOffset < 0 Then

                    d = Me.GetPreviousVisibleDay(d)

                Else

                    d = Me.GetNextVisibleDay(d)

                End If
            End If

            ' Locate the UIElement for it inside the month area. If the search
            ' fails to find a UIElement then Nothing will be returned.
            Dim dayUIElement As MonthViewSingle.DayUIElement = TryCast(monthAreaUIElement.GetDescendant(GetType(MonthViewSingle.DayUIElement), d), MonthViewSingle.DayUIElement)
            If dayUIElement Is Nothing Then
                Return Nothing
            End If

            ' Return the AccessibilityInstance
            Return dayUIElement.AccessibilityInstance
        End Function

        ''' <summary>
        ''' Single-selection strategies get the three-argument ProcessKeyBoardItem. Other strategies
        ''' also receive control as the extra flag.
        ''' </summary>
        Friend Function SelectItem(ByVal item As ISelectableItem, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            If item Is Nothing Then
                Return False
            End If

            Dim selectionStrategy As ISelectionStrategy = CType(Me, ISelectionManager).GetSelectionStrategy(item)
            If selectionStrategy Is Nothing Then
                Return False
            End If

            If selectionStrategy.GetType Is GetType(SelectionStrategySingle) OrElse selectionStrategy.GetType Is GetType(SelectionStrategySingleAutoDrag) Then

                ' Single Select
                Return selectionStrategy.ProcessKeyBoardItem(item, shift, control)
            End If

            ' Multi Select
            Return selectionStrategy.ProcessKeyBoardItem(item, shift, control, control)
        End Function

        Protected Overrides Function CreateAccessibilityInstance() As AccessibleObject

            ' The control's own accessible object is the root of the tree built below.
            Return New MonthViewSingleAccessibleObject(Me)

        End Function

        Friend Overloads Function CreateAccessibilityInstance(ByVal relatedObject As Object) As AccessibleObject
            Dim relatedObjects() As Object = {relatedObject}
            Return Me.CreateAccessibilityInstance(relatedObjects)
        End Function

        ''' <summary>
        ''' Creates accessible objects according to the number of related objects. One element gives
        ''' that element's object; two give the part of a multi-day appointment or holiday inside
        ''' one day cell; four (activity, control, parent, index) give an activity object. Other
        ''' lengths or unmatched types give Nothing.
        ''' </summary>
        Protected Friend Overridable Overloads Function CreateAccessibilityInstance(ByVal relatedObjects() As Object) As AccessibleObject

            Dim ao As AccessibleObject = Nothing

            Select Case relatedObjects.Length
                Case 1
                    Dim value As Object = relatedObjects(0)

                    If TypeOf value Is MonthViewSingle.DayUIElement Then

                        ao = New MonthViewSingle.DayUIElement.DayAccessibleObject(TryCast(value, MonthViewSingle.DayUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.SingleDayAppointmentUIElement Then

                        ao = New MonthViewSingle.SingleDayAppointmentUIElement.SingleDayAppointmentAccessibleObject(TryCast(value, MonthViewSingle.SingleDayAppointmentUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.OwnerUIElement Then

                        ao = New MonthViewSingle.OwnerUIElement.OwnerAccessibleObject(TryCast(value, MonthViewSingle.OwnerUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.OwnerHeaderScrollButtonUIElement Then

                        ao = New MonthViewSingle.OwnerHeaderScrollButtonUIElement.OwnerHeaderScrollButtonAccessibleObject(TryCast(value, MonthViewSingle.OwnerHeaderScrollButtonUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.OwnerHeaderDropDownButtonUIElement Then

                        ao = New MonthViewSingle.OwnerHeaderDropDownButtonUIElement.OwnerHeaderDropDownButtonAccessibleObject(TryCast(value, MonthViewSingle.OwnerHeaderDropDownButtonUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.MonthAreaUIElement Then

                        ao = New MonthViewSingle.MonthAreaUIElement.MonthAreaAccessibleObject(TryCast(value, MonthViewSingle.MonthAreaUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.WeekUIElement Then

                        ao = New MonthViewSingle.WeekUIElement.WeekAccessibleObject(TryCast(value, MonthViewSingle.WeekUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.SingleDayHolidayUIElement Then

                        ao = New MonthViewSingle.SingleDayHolidayUIElement.SingleDayHolidayAccessibleObject(TryCast(value, MonthViewSingle.SingleDayHolidayUIElement)).AccessibleObject

                    ElseIf TypeOf value Is MonthViewSingle.NoteUIElement Then

                        ao = New MonthViewSingle.NoteUIElement.NoteAccessibleObject(TryCast(value, MonthViewSingle.NoteUIElement)).AccessibleObject

                    ElseIf TypeOf value Is UltraMonthViewSingle Then

                        ' Passing the control itself yields the activities list object that
                        ' ActivitiesAccessibleObject caches.
                        ao = New UltraMonthViewSingle.MonthViewSingleActivitiesAccessibleObject(TryCast(value, UltraMonthViewSingle)).AccessibleObject

                    ElseIf value Is Nothing Then
                        Return Nothing
                    End If
                Case 2
                    ' Partial accessible objects for multi day activities within a day
                    If TypeOf relatedObjects(0) Is MonthViewSingle.MultiDayAppointmentUIElement AndAlso TypeOf relatedObjects(1) Is MonthViewSingle.DayUIElement Then

                        ao = New MonthViewSingle.MultiDayAppointmentUIElement.PartialMultiDayAppointmentAccessibleObject(TryCast(relatedObjects(0), MonthViewSingle.MultiDayAppointmentUIElement), TryCast(relatedObjects(1), MonthViewSingle.DayUIElement)).AccessibleObject

                    ElseIf TypeOf relatedObjects(0) Is MonthViewSingle.MultiDayHolidayUIElement AndAlso TypeOf relatedObjects(1) Is MonthViewSingle.DayUIElement Then

                        ao = New MonthViewSingle.MultiDayHolidayUIElement.PartialMultiDayHolidayAccessibleObject(TryCast(relatedObjects(0), MonthViewSingle.MultiDayHolidayUIElement), TryCast(relatedObjects(1), MonthViewSingle.DayUIElement)).AccessibleObject

                    End If

                ' The four objects come from MonthViewSingleActivitiesAccessibleObject.GetChild:
                ' the activity, the control, the list's accessible object as parent, and the list
                ' index.
                Case 4
                    ' Activity, control, parent accessible object and index
                    If TypeOf relatedObjects(1) Is Control AndAlso TypeOf relatedObjects(2) Is AccessibleObject AndAlso TypeOf relatedObjects(3) Is Int32 Then

                        If TypeOf relatedObjects(0) Is Appointment Then
                            Return New Appointment.AppointmentAccessibleObject(TryCast(relatedObjects(0), Appointment), TryCast(relatedObjects(1), Control), TryCast(relatedObjects(2), AccessibleObject), CInt(relatedObjects(3))).AccessibleObject
                        ElseIf TypeOf relatedObjects(0) Is Holiday Then
                            Return New Holiday.HolidayAccessibleObject(TryCast(relatedObjects(0), Holiday), TryCast(relatedObjects(1), Control), TryCast(relatedObjects(2), AccessibleObject), CInt(relatedObjects(3))).AccessibleObject
                        ElseIf TypeOf relatedObjects(0) Is Note Then
                            Return New Note.NoteAccessibleObject(TryCast(relatedObjects(0), Note), TryCast(relatedObjects(1), Control), TryCast(relatedObjects(2), AccessibleObject), CInt(relatedObjects(3))).AccessibleObject
                        End If
                    End If

            End Select

            Return ao
        End Function

        Friend ReadOnly Property ActivitiesAccessibleObject() As AccessibleObject
            Get
                ' Created on first use and cached.
                If Me.activitiesAccessibleObjectValue Is Nothing Then
                    Me.activitiesAccessibleObjectValue = Me.CreateAccessibilityInstance(Me)
                End If

                Return Me.activitiesAccessibleObjectValue
            End Get
        End Property

        ''' <summary>
        ''' Accessible root of the control. Its children are, in order: the active day, the owner
        ''' scroll buttons when shown, then either the month area or the visible owners plus the
        ''' owner scroll bar, then the activities list and the vertical scroll bar.
        ''' </summary>
        Protected Class MonthViewSingleAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            Private monthViewSingleControl As UltraMonthViewSingle

            Public Sub New(ByVal monthViewSingle As UltraMonthViewSingle)

                MyBase.New(monthViewSingle)

                Me.monthViewSingleControl = monthViewSingle
            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject

                ' Index 0 is always the active day, which is Nothing when the control does not
                ' contain focus.
                If 0 = index Then

                    Return Me.GetActiveDayAccessibleInstance()
                End If

                ' Each section subtracts its size from index, so later sections count from zero.
                index -= 1

                If Me.monthViewSingleControl.UIElement Is Nothing Then
                    Return Nothing
                End If

                ' When scroll buttons are shown, indexes 0 and 1 are the previous and next
                ' buttons.
                If Me.AreOwnerScrollButtonsVisible Then

                    If 0 = index Then
                        Return Me.monthViewSingleControl.GetOwnerHeaderScrollButtonAccessibleObject(True)
                    End If
                    If 1 = index Then
                        Return Me.monthViewSingleControl.GetOwnerHeaderScrollButtonAccessibleObject(False)
                    End If

                    index -= 2
                End If

                ' Unseparated owners share one month area, which takes one slot.
                If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Unseparated Then

                    If index = 0 Then

                        ' get the month area element
                        Dim uiElem As UIElement = Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement))

                        If Not uiElem Is Nothing Then
                            Return uiElem.AccessibilityInstance
                        End If

                    End If

                    index -= 1

                Else

                    ' Separated owners take one slot each, in GetOwnersInView order. With 3
                    ' owners, indexes 0 to 2 map to owner elements.
                    Dim ownerCount As Integer = Me.MonthViewSingle.VisibleOwnerCountResolved

                    If index < ownerCount Then

                        Dim ownersArray() As Owner = Me.MonthViewSingle.GetOwnersInView()
                        Dim ownerUIElem As UIElement = Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), ownersArray(index))

                        If Not ownerUIElem Is Nothing Then
                            Return ownerUIElem.AccessibilityInstance
                        End If

                    End If

                    index -= ownerCount

                    ' The owner scroll bar, when shown, takes the next slot.
                    If Me.IsOwnerScrollBarVisible Then

                        If 0 = index Then

                            Return Me.GetOwnerScrollBarAccessibilityInstance()

                        End If

                        index -= 1

                    End If

                End If

                ' current activities

                If 0 = index Then

                    ' Next come the activities list and then the vertical scroll bar; higher
                    ' indexes give Nothing.
                    Return Me.monthViewSingleControl.ActivitiesAccessibleObject

                End If

                index -= 1

                ' the vertical scrollbar

                If 0 = index Then

                    Return Me.GetVerticalScrollBarAccessibilityInstance()

                End If

                Return Nothing

            End Function

            Public Overrides Function GetChildCount() As Integer
                ' Unseparated, the count is 4. Separated, it is the owners plus 2 or 1 for the
                ' scroll bar term, plus 2 for scroll buttons, plus 1 and 1. Three owners with a
                ' scroll bar and no buttons give 3 + 2 + 0 + 1 + 1 = 7.
                If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Unseparated Then
                    ' Unseparated:
                    '   active day
                    '   calendar area
                    '   current activities element
                    '   vertical scroll bar
                    Return 4
                Else
                    ' Separated:
                    '   active day
                    '   visible owners
                    '   owner scroll bar (if visible)
                    '   owner scroll buttons (if visible)
                    '   current activities element
                    '   vertical scroll bar

                    ' Visible owners
                    Dim ownerCount As Integer = Me.MonthViewSingle.VisibleOwnerCountResolved

                    ' Owner scroll bar
                    Dim ownerScrollBarCount As Integer = If(Me.IsOwnerScrollBarVisible, 2, 1)

                    ' Owner scroll buttons
                    Dim ownerScrollButtonCount As Integer = If(Me.AreOwnerScrollButtonsVisible, 2, 0)

                    Return (ownerCount + ownerScrollBarCount + ownerScrollButtonCount + 1 + 1)
                End If
            End Function

            Public Overrides Function GetFocused() As AccessibleObject
                Dim child As AccessibleObject = Nothing
                ' While the control is focused, focus is reported from the active owner's element
                ' when owners are separated, otherwise from the month area, falling back to this
                ' object. When unfocused, the focused child control is asked.
                If Me.monthViewSingleControl.Focused Then
                    Dim calendarAreaUIElem As MonthViewSingle.MonthAreaUIElement = Nothing

                    'If OwnerDisplayStyle = Separate get the calendar within the active owner else find the
                    'month area within the control.
                    If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Separate Then
                        Dim ownerUIElement As MonthViewSingle.OwnerUIElement = TryCast(Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), Me.monthViewSingleControl.ActiveOwner), MonthViewSingle.OwnerUIElement)

                        If Not ownerUIElement.AccessibilityInstance Is Nothing AndAlso Not ownerUIElement.AccessibilityInstance Is Nothing Then
                            child = ownerUIElement.AccessibilityInstance.GetFocused

                            If Not child Is Nothing Then
                                Return child
                            End If
                        End If
                    Else
                        calendarAreaUIElem = TryCast(Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)
                    End If

                    If Not calendarAreaUIElem Is Nothing AndAlso Not calendarAreaUIElem.AccessibilityInstance Is Nothing Then
                        child = calendarAreaUIElem.AccessibilityInstance.GetFocused()

                        If Not child Is Nothing Then
                            Return child
                        End If
                    End If

                    Return Me

                Else
                    Return Me.GetFocusedChildControl()

                End If

            End Function

            Public Overrides Function GetSelected() As AccessibleObject
                Dim child As AccessibleObject = Nothing
                ' Selection is resolved the same way as focus.
                If Me.monthViewSingleControl.Focused Then

                    Dim calendarAreaUIElem As MonthViewSingle.MonthAreaUIElement = Nothing

                    ' If OwnerDisplayStyle = Separate get the calendar within the active owner else find the
                    ' month area within the control.
                    If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Separate Then
                        Dim ownerUIElement As MonthViewSingle.OwnerUIElement = TryCast(Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), Me.monthViewSingleControl.ActiveOwner), MonthViewSingle.OwnerUIElement)
                        If Not ownerUIElement.AccessibilityInstance Is Nothing AndAlso Not ownerUIElement.AccessibilityInstance Is Nothing Then
                            child = ownerUIElement.AccessibilityInstance.GetSelected
                            If Not child Is Nothing Then
                                Return child
                            End If
                        End If
                    Else

                        calendarAreaUIElem = TryCast(Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

                    End If

                    If Not calendarAreaUIElem Is Nothing AndAlso Not calendarAreaUIElem.AccessibilityInstance Is Nothing Then
                        child = calendarAreaUIElem.AccessibilityInstance.GetSelected()
                        If Not child Is Nothing Then
                            Return child
                        End If
                    End If

                    Return Me
                Else
                    Return Me.GetFocusedChildControl()
                End If

            End Function

            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject

                ' Hosted child controls are hit tested first.
                Dim ao As AccessibleObject = Me.GetChildControlAccessibleObject(x, y)

                If Not ao Is Nothing Then
                    Return ao
                End If

                Dim ownerControl As UltraMonthViewSingle = TryCast(Me.Owner, UltraMonthViewSingle)

                If Not ownerControl Is Nothing AndAlso ownerControl.UIElement IsNot Nothing Then
                    ' HitTest receives screen coordinates; they are converted to client
                    ' coordinates for the element search.
                    Dim p As Point = ownerControl.PointToClient(New Point(x, y))
                    Dim elem As UIElement = ownerControl.UIElement.ElementFromPoint(p)

                    ' A multi-day appointment spans several cells, so the point is narrowed to the
                    ' day under it, and the partial object for that day is returned.
                    Dim multiDayApptElem As MonthViewSingle.MultiDayAppointmentUIElement = TryCast(elem.GetAncestor(GetType(MonthViewSingle.MultiDayAppointmentUIElement)), MonthViewSingle.MultiDayAppointmentUIElement)
                    If multiDayApptElem IsNot Nothing Then
                        ' If point is in a MultiDayAppointmentUIElement then return the appropriate child
                        Dim day As Day = ownerControl.GetDayFromPoint(p)
                        If day IsNot Nothing Then
                            Dim dayElement As MonthViewSingle.DayUIElement = TryCast(multiDayApptElem.Parent.GetDescendant(GetType(MonthViewSingle.DayUIElement), day), MonthViewSingle.DayUIElement)
                            If dayElement IsNot Nothing Then
                                Return multiDayApptElem.GetPartialMultiDayAppointmentAccessibleObject(dayElement)
                            End If
                        End If

                    Else
                        ' Multi-day holidays are split per day in the same way.
                        Dim multiDayHolidayElem As MonthViewSingle.MultiDayHolidayUIElement = TryCast(elem.GetAncestor(GetType(MonthViewSingle.MultiDayHolidayUIElement)), MonthViewSingle.MultiDayHolidayUIElement)
                        If multiDayHolidayElem IsNot Nothing Then
                            ' If point is in a MultiDayHolidayUIElement then return the appropriate child
                            Dim day As Day = ownerControl.GetDayFromPoint(p)
                            If day IsNot Nothing Then
                                Dim dayElement As MonthViewSingle.DayUIElement = TryCast(multiDayHolidayElem.Parent.GetDescendant(GetType(MonthViewSingle.DayUIElement), day), MonthViewSingle.DayUIElement)
                                If dayElement IsNot Nothing Then
                                    Return multiDayHolidayElem.GetPartialMultiDayHolidayAccessibleObject(dayElement)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Next comes the base hit test; if it found anything other than this object, that
                ' result is returned.
                Dim baseHitTest As AccessibleObject = MyBase.HitTest(x, y)

                If Not baseHitTest Is Me Then

                    Return baseHitTest

                End If

                Dim parentElement As UIElement = ownerControl.UIElement

                If parentElement Is Nothing Then

                    Return Nothing

                End If

                ' Finally, the root element hit tests the point.
                Return parentElement.HitTest(x, y)

            End Function

            Public Overrides Property Name() As String
                Get

                    ' Returns Nothing for an empty name.
                    Dim baseName As String = MyBase.Name

                    If Not baseName Is Nothing AndAlso Not baseName.Length = 0 Then

                        Return baseName

                    End If

                    Return Nothing

                End Get
                Set(ByVal Value As String)

                    MyBase.Name = Value

                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As System.Windows.Forms.AccessibleNavigation) As System.Windows.Forms.AccessibleObject

                Select Case navdir
                    ' FirstChild skips index 0, the active day object, which GetChild provides
                    ' only while the control contains focus.
                    Case AccessibleNavigation.FirstChild
                        ' Return the second child
                        Return Me.GetChild(1)

                    Case AccessibleNavigation.LastChild

                        ' LastChild is the activities list object.
                        Return Me.monthViewSingleControl.ActivitiesAccessibleObject

                End Select

                Return MyBase.Navigate(navdir)

            End Function

            Public Overrides ReadOnly Property Role() As System.Windows.Forms.AccessibleRole
                Get

                    ' AccessibleRole.Default has the value -1. Any other role set on the control
                    ' is reported through the base; otherwise the role is Table.
                    If CType(Me.monthViewSingleControl.AccessibleRole, System.Int32) <> -1 Then

                        Return MyBase.Role

                    End If

                    Return AccessibleRole.Table

                End Get
            End Property

            Public Overrides ReadOnly Property State() As System.Windows.Forms.AccessibleStates
                Get

                    Dim result As AccessibleStates = 0

                    ' A disabled control reports Unavailable. Enabled and visible reports
                    ' Focusable, plus Focused when it has focus. Enabled but hidden reports
                    ' Invisible. Empty bounds add Offscreen.
                    If Not Me.monthViewSingleControl.Enabled Then
                        result = result Or AccessibleStates.Unavailable

                    ElseIf Me.monthViewSingleControl.Visible Then
                        result = result Or AccessibleStates.Focusable

                        If Me.monthViewSingleControl.Focused Then
                            result = result Or AccessibleStates.Focused
                        End If
                    Else
                        result = result Or AccessibleStates.Invisible
                    End If

                    If MyBase.Bounds.IsEmpty Then

                        result = result Or AccessibleStates.Offscreen

                    End If

                    Return result

                End Get
            End Property

            Public ReadOnly Property MonthViewSingle() As UltraMonthViewSingle
                Get

                    Return Me.monthViewSingleControl

                End Get
            End Property

            Private ReadOnly Property IsOwnerScrollBarVisible() As Boolean
                Get
                    If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Unseparated Then
                        Return False
                    End If

                    ' The owner scroll bar shows for Scrollbar and DropDownAndScrollbar navigation
                    ' and the scroll buttons only for ScrollButtons; neither shows when owners are
                    ' unseparated.
                    Return Me.monthViewSingleControl.OwnerNavigationStyle = Infragistics.Win.UltraWinSchedule.OwnerNavigationStyle.DropDownAndScrollbar OrElse Me.monthViewSingleControl.OwnerNavigationStyle = Infragistics.Win.UltraWinSchedule.OwnerNavigationStyle.Scrollbar
                End Get
            End Property

            Private ReadOnly Property AreOwnerScrollButtonsVisible() As Boolean
                Get
                    If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Unseparated Then
                        Return False
                    End If

                    Return Me.monthViewSingleControl.OwnerNavigationStyle = Infragistics.Win.UltraWinSchedule.OwnerNavigationStyle.ScrollButtons
                End Get
            End Property

            Private Function GetVerticalScrollBarAccessibilityInstance() As AccessibleObject

                ' The first ScrollBarUIElement directly under the root is returned; the owner
                ' scroll bar lives deeper, inside the owner area.
                For Each uiElem As UIElement In Me.monthViewSingleControl.UIElement.ChildElements
                    If TypeOf uiElem Is Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement Then

                        Return uiElem.AccessibilityInstance
                    End If

                Next

                Return Nothing

            End Function

            Private Function GetOwnerScrollBarAccessibilityInstance() As AccessibleObject

                If Not Me.IsOwnerScrollBarVisible Then
                    Return Nothing
                End If

                If Me.monthViewSingleControl.UIElement Is Nothing Then
                    Return Nothing
                End If

                ' The owner scroll bar is searched for only under the owner area.
                Dim ownerAreaUIElement As UIElement = Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerAreaUIElement))

                If ownerAreaUIElement Is Nothing Then
                    Return Nothing
                End If

                Dim scrollBarUIElement As UIElement = ownerAreaUIElement.GetDescendant(GetType(Infragistics.Win.UltraWinScrollBar.ScrollBarUIElement))

                If scrollBarUIElement Is Nothing Then
                    Return Nothing
                End If

                Return scrollBarUIElement.AccessibilityInstance

            End Function

            ''' <summary>
            ''' Requires focus. It then finds the active day's cell in the month area of the whole
            ''' control, or of the active owner when owners are separated. Without an active day it
            ''' returns this object, or the owner's object.
            ''' </summary>
            Private Function GetActiveDayAccessibleInstance() As AccessibleObject
                'Return the active day's accessible object
                If Not Me.monthViewSingleControl.ContainsFocus Then
                    Return Nothing
                End If

                Dim orphanOwnerUIElem As UIElement = Nothing

                If Me.monthViewSingleControl.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Unseparated Then

                    If Me.monthViewSingleControl.CalendarInfo.ActiveDay Is Nothing Then
                        Return Me
                    Else
                        orphanOwnerUIElem = Me.monthViewSingleControl.UIElement
                    End If
                Else

                    orphanOwnerUIElem = Me.monthViewSingleControl.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), Me.monthViewSingleControl.ActiveOwner)

                    If Me.monthViewSingleControl.CalendarInfo.ActiveDay Is Nothing Then
                        If Not orphanOwnerUIElem Is Nothing Then
                            Return orphanOwnerUIElem.AccessibilityInstance
                        End If

                        Return Nothing
                    End If

                End If

                If orphanOwnerUIElem Is Nothing Then
                    Return Nothing
                End If

                Dim calendarAreaUIElement As MonthViewSingle.MonthAreaUIElement = TryCast(orphanOwnerUIElem.GetDescendant(GetType(MonthViewSingle.MonthAreaUIElement)), MonthViewSingle.MonthAreaUIElement)

                If calendarAreaUIElement Is Nothing Then
                    Return Nothing
                End If

                'then find the active day within the month area
                Dim dayUIElem As MonthViewSingle.DayUIElement = TryCast(calendarAreaUIElement.GetDescendant(GetType(MonthViewSingle.DayUIElement), Me.monthViewSingleControl.CalendarInfo.ActiveDay), MonthViewSingle.DayUIElement)

                If dayUIElem Is Nothing Then
                    Return Nothing

                End If

                Return dayUIElem.AccessibilityInstance

            End Function

        End Class

        ''' <summary>
        ''' Accessible list of activities in the visible date range. The list is rebuilt on every
        ''' child query, so it always matches the current view.
        ''' </summary>
        Public Class MonthViewSingleActivitiesAccessibleObject
            Inherits AccessibleObjectWrapper

#Region "vb private member variables"

            ' The corresponding UltraMonthViewSingle
            Private monthViewSingle As UltraMonthViewSingle = Nothing

#End Region ' vb private member variables

#Region "Constructor(s)/Methods"

            Public Sub New(ByVal monthViewSingle As UltraMonthViewSingle)
                ' A control is required; Nothing throws.
                If monthViewSingle Is Nothing Then
                    Throw New ArgumentNullException("monthViewSingle")
                End If
                Me.monthViewSingle = monthViewSingle

            End Sub

            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                Dim list As MonthViewSingle.ActivitiesArrayList = Me.GetActivitiesArrayList
                ' The item at index is wrapped with the four-object form of
                ' CreateAccessibilityInstance, which returns an appointment, holiday or note
                ' object.
                Dim item As Object = list.Item(index)
                Return monthViewSingle.CreateAccessibilityInstance(New Object() {item, monthViewSingle, Me.AccessibleObject, index})
            End Function

            Public Overrides Function GetChildCount() As Integer
                Dim list As MonthViewSingle.ActivitiesArrayList = Me.GetActivitiesArrayList
                Return list.Count
            End Function

            Protected Overrides Function GetMarshallingControl() As Control
                Return monthViewSingle
            End Function

#End Region ' Constructor(s)/Methods

#Region "Public Properties"

            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name

                    If Not baseName Is Nothing AndAlso baseName.Length > 0 Then
                        Return baseName
                    End If

                    ' "Activities" is the fallback name when none is set.
                    Return "Activities"
                End Get
                Set(ByVal Value As String)
                    MyBase.Name = Value
                End Set
            End Property

            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject

                Select Case navdir

                    Case AccessibleNavigation.Previous
                        ' Previous leads to the month area slot when owners are unseparated, and
                        ' to the last visible owner's element otherwise. Next and all other
                        ' directions give Nothing.
                        If Me.monthViewSingle.OwnerDisplayStyle = Infragistics.Win.UltraWinSchedule.OwnerDisplayStyle.Unseparated Then
                            Return Me.Parent.GetChild(1)
                        Else
                            'find the last owner element.
                            Dim lastDayOwner As Owner = Me.monthViewSingle.GetLastVisibleOwner

                            Dim ownerElement As UIElement = Me.monthViewSingle.UIElement.GetDescendant(GetType(MonthViewSingle.OwnerUIElement), lastDayOwner)
                            If ownerElement IsNot Nothing Then
                                Return ownerElement.AccessibilityInstance
                            Else
                                Return Nothing
                            End If
                        End If

                    Case AccessibleNavigation.FirstChild
                        Return Me.GetChild(0)

                    Case AccessibleNavigation.LastChild
                        Return Me.GetChild(Me.GetChildCount - 1)

                End Select

                Return Nothing

            End Function

            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    Return AccessibleRole.Grouping
                End Get
            End Property

            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    Dim result As System.Windows.Forms.AccessibleStates = 0
                    result = result Or System.Windows.Forms.AccessibleStates.Offscreen
                    Return result
                End Get
            End Property

            Public Overrides ReadOnly Property Parent() As System.Windows.Forms.AccessibleObject
                Get
                    ' The parent is the control's accessible object.
                    Return monthViewSingle.AccessibilityObject
                End Get
            End Property

#End Region ' Public Properties

#Region "Private methods for private variables"

            Private Function GetActivitiesArrayList() As MonthViewSingle.ActivitiesArrayList

                ' Get the visible date range.
                Dim minDate As DateTime = Me.monthViewSingle.GetFirstVisibleDayAsDateTime
                Dim maxDate As DateTime = Me.monthViewSingle.GetLastVisibleDayAsDateTime()

                ' Get the logical range (takes into account overlapping DST)
                Dim minVisDate As DateTime = minDate
                Dim maxVisDate As DateTime = maxDate

                Dim calendarInfo As UltraCalendarInfo = Me.monthViewSingle.CalendarInfo

                ' Define the various subset collections
                Dim appointments As AppointmentsSubsetCollection = Nothing
                Dim holidays As HolidaysSubsetCollection = Nothing
                Dim notes As NotesSubsetCollection = Nothing

                Dim unusedDate As DateTime = Nothing
                ' Appointments are queried over logical days: minVisDate is passed in the start
                ' slot for the first day's extent, and maxVisDate in the end slot for the last
                ' day's. Holidays and notes use the raw visible dates.
                calendarInfo.GetLogicalDayExtent(minVisDate, minVisDate, unusedDate)
                unusedDate = Nothing
                calendarInfo.GetLogicalDayExtent(maxVisDate, unusedDate, maxVisDate)

                ' Get the appointments within the logical range
                appointments = calendarInfo.GetAppointmentsInRange(minVisDate, maxVisDate)

                'Get the subset collection of holidays for the calendar
                holidays = calendarInfo.GetHolidaysInRange(minDate, maxDate)

                'Get the subset collection of notes for the calendar
                notes = calendarInfo.GetNotesInRange(minDate, maxDate)

                ' The capacity is the sum of the three subsets; the list also receives the
                ' calendar and the raw visible range.
                Dim upcomingActivitiesList As New MonthViewSingle.ActivitiesArrayList(appointments.Count + holidays.Count + notes.Count, calendarInfo, minDate, maxDate)
                upcomingActivitiesList.AddAppointments(appointments)

                upcomingActivitiesList.AddHolidays(holidays)

                upcomingActivitiesList.AddNotes(notes)

                If upcomingActivitiesList.Count <> 0 Then
                    ' The list is its own comparer for sorting.
                    upcomingActivitiesList.Sort(upcomingActivitiesList)

                End If

                Return upcomingActivitiesList
            End Function

#End Region ' Private methods for private variables

        End Class

#End Region 'Accessibility Support

    End Class 'End Of UltraMonthViewSingle Class

#End Region 'End of UltraMonthViewSingle Class

End Namespace
