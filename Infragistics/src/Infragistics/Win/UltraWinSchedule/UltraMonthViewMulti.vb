' A Windows Forms month calendar control that shows a grid of months and keeps its layout in step
' with an attached calendar-info object and calendar-look object. It turns their change
' notifications into one of three refresh levels: repainting a single element, invalidating the
' whole control element, or marking metrics changed and laying out the children again. When
' ResizeMode is SizeToCalendar, AdjustSizeIfPossible and SetBoundsCore snap the control to whole
' months. Keyboard and code-driven actions go through PerformKeyAction, which checks the
' key-action mappings against CurrentState and wraps the base calendar action in cancelable Before
' and After events. Events are raised through EventManager's in-progress counters, and a nested
' accessible object exposes the active day, scroll buttons and visible months to accessibility
' clients.
Imports Infragistics.Shared
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinSchedule.MonthViewMulti

Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinSchedule

#Region "Class UltraMonthViewMulti"

    ''' <summary>
    ''' The forms designer and toolbox read the designer type, bitmap, default event and default
    ''' property declared here through the component model; the licensing interface is met by the
    ''' private License property further down.
    ''' </summary>
    <Designer(GetType(UltraMonthViewMultiDesigner), GetType(System.ComponentModel.Design.IDesigner)), _
    DefaultEvent("BeforeMonthScroll"), _
    ToolboxBitmap(GetType(UltraMonthViewMulti)), _
    DefaultProperty("MonthDimensions")> _
    Public Class UltraMonthViewMulti
        Inherits UltraMonthViewMultiBase
        Implements IUltraLicensedComponent

#Region "Private"

        ' ----------------------------------------------------------------------------------
        Private Const allowFocusDefault As Boolean = True

        ' ----------------------------------------------------------------------------------
        Private Const borderStyleDefault As UIElementBorderStyle = UIElementBorderStyle.Inset

        ' ----------------------------------------------------------------------------------
        Private Const calendarAlignDefault As ContentAlignment = ContentAlignment.MiddleCenter

        ' ----------------------------------------------------------------------------------
        Private Const autoAppointmentDialogDefault As Boolean = False

        ' ----------------------------------------------------------------------------------
        Private Const WM_CONTEXTMENU As Integer = &H7B

        ' ----------------------------------------------------------------------------------
        Private licenseValue As UltraLicense = Nothing

        ' ----------------------------------------------------------------------------------
        Private controlUIElementValue As UltraMonthViewMultiUIElement = Nothing

        ' ----------------------------------------------------------------------------------
        Private allowFocusValue As Boolean = allowFocusDefault
        ''' <summary>
        ''' Created lazily by the Appearance getter and setter; HasAppearance tests this field for
        ''' Nothing, so checking whether an appearance exists never forces the holder into
        ''' existence.
        ''' </summary>
        Private appearanceValue As AppearanceHolder = Nothing
        ''' <summary>
        ''' Holds Default until a caller sets a style; BorderStyleResolved maps Default to None or
        ''' to borderStyleDefault (Inset) depending on the look's view style, so this stored value
        ''' and the Inset constant are deliberately not the same thing.
        ''' </summary>
        Private borderStyleValue As UIElementBorderStyle = UIElementBorderStyle.Default
        ''' <summary>
        ''' Created on first use by the EventManager property; every event-raising method below asks
        ''' it whether the event may fire and tracks in-progress counts through it.
        ''' </summary>
        Private eventManagerValue As MonthViewMultiEventManager = Nothing
        ''' <summary>
        ''' Created on first read of KeyActionMappings and then reused; PerformKeyAction consults it
        ''' with CurrentState before any action runs.
        ''' </summary>
        Private keyActionMappingsValue As KeyActionMappings = Nothing
        ''' <summary>
        ''' The active day as last seen by CalendarInfoChanged, kept so that when ActiveDay moves,
        ''' the element of the previous day can still be located and repainted; it is seeded on
        ''' calendar-info attach and cleared on detach or when the calendar info is streamed in.
        ''' </summary>
        Private oldActiveDay As Day = Nothing

        ''' <summary>
        ''' Starts at MiddleCenter; AdjustCalendarPosition reads it to place the month area inside
        ''' the control's borders.
        ''' </summary>
        Private calendarAlignValue As ContentAlignment = calendarAlignDefault
        ''' <summary>
        ''' Matches the DefaultValue attribute on AutoAppointmentDialog, which is how the designer
        ''' decides whether to serialize that property.
        ''' </summary>
        Private autoAppointmentDialogValue As Boolean = autoAppointmentDialogDefault

        ' ----------------------------------------------------------------------------------
        Private selectedDaysInView As Boolean = True
        ''' <summary>
        ''' Works with selectedDaysInView just above: a selection change that invalidates the
        ''' control sets this flag, OnPaint clears it, and a second selection change arriving while
        ''' it is still set calls Update to paint synchronously instead of queuing another
        ''' invalidation.
        ''' </summary>
        Private paintPending As Boolean = False

#End Region ' Private

#Region "Constructor"

        ''' <summary>
        ''' Sets the default background and style, validates the license, and finally registers this
        ''' instance with the base class as its calendar control, so base code that works through
        ''' MonthCalendarControl operates on this control.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            ' ResolveCalendarAppearance falls back to the control's BackColor when no appearance
            ' sets one, so this Window system color is the effective default background.
            Me.BackColor = SystemColors.Window

            ' surround with try - failure is allowed if run from VS.NET
            Try
                ' TryCast leaves licenseValue as Nothing if the returned license is not an
                ' UltraLicense; only FileNotFoundException is caught, so any other exception from
                ' validation propagates out of the constructor.
                Me.licenseValue = TryCast(LicenseManager.Validate(GetType(UltraMonthViewMulti), Me), UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try

            ' StandardDoubleClick makes WinForms raise double-click events in addition to clicks;
            ' the assignment that follows hands this instance to the base class as its calendar
            ' control.
            Me.SetStyle(ControlStyles.StandardDoubleClick, True)

            ' Set this control as the calendar control.
            '
            Me.MonthCalendarControl = Me
        End Sub

#End Region ' Constructor

#Region "About"

        ''' <summary>
        ''' Carries no data; its getter always returns Nothing and the attached UITypeEditor is what
        ''' gives the property meaning in the property grid at design time. It is hidden from
        ''' serialization and code completion.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewMulti_P_About"), _
         LocalizedCategory("LC_Design"), _
         EditorBrowsable(EditorBrowsableState.Never), _
         Editor(GetType(AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
         ParenthesizePropertyName(True), _
         DesignOnly(True)> _
        Public ReadOnly Property About() As Object
            Get
                Return Nothing
            End Get
        End Property

#End Region

#Region "IUltraLicensedComponent Members"

        ''' <summary>
        ''' Explicit private implementation of the licensing interface; returns Nothing when
        ''' constructor validation threw FileNotFoundException or returned a license of another
        ''' type.
        ''' </summary>
        Private ReadOnly Property License() As UltraLicense Implements IUltraLicensedComponent.License
            Get
                Return Me.licenseValue
            End Get
        End Property

#End Region

#Region "UIElement Related"

        ''' <summary>
        ''' Creates the root UI element on first access and returns the same instance thereafter, so
        ''' every Invalidate and DirtyChildElements call in this class acts on one shared element
        ''' tree rooted here.
        ''' </summary>
        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me.controlUIElementValue Is Nothing Then
                    ' Create the ControlUIElement.
                    Me.controlUIElementValue = New UltraMonthViewMultiUIElement(Me)
                End If

                ' Return the ControlUIElement.
                Return Me.controlUIElementValue
            End Get
        End Property

#End Region ' UIElement Related

#Region "CalendarInfoChanged"

        ''' <summary>
        ''' Maps each calendar-info change to the narrowest refresh this class knows for it: Enabled
        ''' changes on date objects only repaint, shallow collection changes are handled in a first
        ''' Select, deeper or other changes in a second Select, and anything unmatched falls through
        ''' to MetricsChanged plus DirtyChildElements at the end. The base handler runs first,
        ''' before any of this.
        ''' </summary>
        Protected Overrides Sub CalendarInfoChanged(ByVal sender As Object, ByVal e As CalendarInfoChangedEventArgs)
            MyBase.CalendarInfoChanged(sender, e)

            ' if we're disposed, then don't dirty the metric stuff
            If Me.IsDisposed Then
                ' The base handler has already run at this point, so disposal suppresses only this
                ' class's own refresh work and never the base bookkeeping.
                Return
            End If

            Dim propChange As PropChangeInfo
            Dim ownerType As Type

            ' During an update batch the Enabled shortcut is skipped and the notification
            ' continues into the Select blocks below instead.
            If Not Me.IsUpdating Then
                ' The Enabled identifier is searched for within the notification rather than
                ' compared with its top-level PropId, so an Enabled change on a nested date object
                ' is still caught.
                propChange = e.PropChangeInfo.FindPropId(PropertyIds.Enabled)

                If Not propChange Is Nothing Then
                    ownerType = propChange.Source.GetType()

                    ' Only these date-object types qualify; an Enabled change from any other
                    ' source carries on to the Select blocks. For the listed types, a repaint
                    ' alone is done, with no remeasure or relayout.
                    If ownerType Is GetType(Day) OrElse _
                        ownerType Is GetType(Month) OrElse _
                        ownerType Is GetType(Week) OrElse _
                        ownerType Is GetType(Year) OrElse _
                        ownerType Is GetType(MonthOfYear) OrElse _
                        ownerType Is GetType(WeekOfYear) OrElse _
                        ownerType Is GetType(DayOfYear) OrElse _
                        ownerType Is GetType(DayOfMonth) OrElse _
                        ownerType Is GetType(DayOfWeek) Then

                        Me.ControlUIElement.Invalidate()

                        Return
                    End If
                End If
            End If

            Dim oldPropIdEnum As PropertyIds
            Dim propIdEnum As PropertyIds
            Dim dayElement As UIElement

            ' First pass: applies only when the notification has at most one level of trigger.
            ' Deeper changes, such as a description on a single item inside DaysOfWeek, skip this
            ' pass and reach the second Select below.
            If TypeOf e.PropChangeInfo.PropId Is PropertyIds Then
                If e.PropChangeInfo.Trigger Is Nothing OrElse _
                    e.PropChangeInfo.Trigger.Trigger Is Nothing Then
                    oldPropIdEnum = CType(e.PropChangeInfo.PropId, PropertyIds)

                    Select Case oldPropIdEnum
                        ' The base MetricsChanged is called directly here, bypassing this class's
                        ' override, so the month-dimension comparison in the override does not
                        ' run; VisibleMonths.Reset is therefore done unconditionally right after
                        ' resizing.
                        Case PropertyIds.YearsList
                            MyBase.MetricsChanged()
                            Me.AdjustSizeIfPossible()

                            Me.VisibleMonths.Reset()

                            Return

                        ' A shallow DaysOfWeek change always remeasures and resizes, without the
                        ' visibility and caption-style filtering that the second Select applies to
                        ' deeper DaysOfWeek changes.
                        Case PropertyIds.DaysOfWeek
                            Me.MetricsChanged()
                            Me.AdjustSizeIfPossible()

                            Return

                        ' Shallow changes to these collections are handled with a repaint only; no
                        ' remeasure or relayout is done for them.
                        Case PropertyIds.DaysOfMonth, PropertyIds.DaysOfYear, _
                            PropertyIds.MonthsOfYear, PropertyIds.WeeksOfYear

                            Me.ControlUIElement.Invalidate()

                            Return

                    End Select
                End If
            End If

            ' Second pass: any PropertyIds change that was not handled above, including deep
            ' changes that skipped the first pass and shallow changes whose identifier the first
            ' Select did not match.
            If TypeOf e.PropChangeInfo.PropId Is PropertyIds Then
                propIdEnum = CType(e.PropChangeInfo.PropId, PropertyIds)

                Select Case propIdEnum
                    ' The date bounds decide whether scrolling further is possible, so the scroll
                    ' buttons' Enabled states are recomputed through CanScroll before the repaint.
                    Case PropertyIds.MinDate, _
                        PropertyIds.MaxDate
                        Me.VerifyScrollButtonsEnabled()
                        Me.ControlUIElement.Invalidate()
                        Return

                    ' Deep DaysOfWeek changes remeasure only when they affect displayed text.
                    ' Example: changing a weekday's ShortDescription while DayOfWeekCaptionStyle
                    ' is not ShortDescription leaves propChanged False and nothing is done; the
                    ' same change under ShortDescription style remeasures and resizes. A Visible
                    ' change is checked first and always counts.
                    Case PropertyIds.DaysOfWeek
                        Dim propChanged As Boolean = False

                        ' No need to listen to changes on LongDescription or ShortDescription when
                        ' that description is not displayed
                        If e.PropChangeInfo.FindPropId(PropertyIds.Visible) IsNot Nothing Then
                            propChanged = True

                        ElseIf e.PropChangeInfo.FindPropId(PropertyIds.LongDescription) IsNot Nothing Then

                            If Me.DayOfWeekCaptionStyle <> DayOfWeekCaptionStyle.ShortDescription Then
                                propChanged = True
                            End If

                        ElseIf e.PropChangeInfo.FindPropId(PropertyIds.ShortDescription) IsNot Nothing Then

                            If Me.DayOfWeekCaptionStyle = DayOfWeekCaptionStyle.ShortDescription Then
                                propChanged = True
                            End If
                        End If

                        If propChanged Then
                            Me.MetricsChanged()

                            Me.AdjustSizeIfPossible()
                        End If

                        Return

                    ' These settings change how days are laid into weeks, so after remeasuring,
                    ' the visible months are rebuilt and the child elements dirtied for a fresh
                    ' layout.
                    Case PropertyIds.WeekRule, PropertyIds.FirstDayOfWeek
                        Me.MetricsChanged()

                        Me.VisibleMonths.Reset()
                        Me.ControlUIElement.DirtyChildElements()

                        Return

                    ' Only long or short description changes remeasure and resize; any other
                    ' MonthsOfYear change that reaches this pass returns with no refresh at all.
                    Case PropertyIds.MonthsOfYear
                        If e.PropChangeInfo.FindPropId(PropertyIds.LongDescription) IsNot Nothing OrElse _
                            e.PropChangeInfo.FindPropId(PropertyIds.ShortDescription) IsNot Nothing Then

                            Me.MetricsChanged()
                            Me.AdjustSizeIfPossible()
                        End If

                        Return

                    ' Appointment, holiday, note and appointment-binding changes are handled with
                    ' a repaint of the control element only.
                    Case PropertyIds.Appointments, PropertyIds.Holidays, PropertyIds.Notes, PropertyIds.DataBindingsForAppointments
                        Me.ControlUIElement.Invalidate()
                        Return

                    ' A description change from any other source remeasures and resizes.
                    Case PropertyIds.LongDescription, PropertyIds.ShortDescription
                        Me.MetricsChanged()
                        Me.AdjustSizeIfPossible()

                        Return

                    ' Only the selection list chosen by UseAlternateSelectedDateRanges matters. If
                    ' the selected days are in view now or were at the previous change, the
                    ' control is invalidated; the first such change sets paintPending and a second
                    ' one before any paint calls Update. Example: two in-view changes before the
                    ' message loop paints: the first invalidates and sets the flag, the second
                    ' invalidates and forces Update, whose OnPaint clears the flag.
                    Case PropertyIds.SelectedDays, PropertyIds.AlternateSelectedDays
                        ' If the property being set is for the property we are not using, ignore it 
                        ' as it does not affect us at all.
                        '
                        If propIdEnum = PropertyIds.SelectedDays AndAlso Me.UseAlternateSelectedDateRanges Then
                            Return
                        End If

                        If propIdEnum = PropertyIds.AlternateSelectedDays AndAlso Not Me.UseAlternateSelectedDateRanges Then
                            Return
                        End If

                        ' Sampled once per change; comparing it with the stored flag means a
                        ' selection that has just moved out of view still gets one invalidation so
                        ' its old highlight is repainted.
                        Dim selectedDaysBecameVisible As Boolean = Me.AreSelectedDaysInView

                        If selectedDaysBecameVisible OrElse Me.selectedDaysInView Then
                            ' The stored flag is refreshed only on this branch; when the selection
                            ' stays out of view it remains False.
                            Me.selectedDaysInView = selectedDaysBecameVisible
                            Me.ControlUIElement.Invalidate()

                            ' If we are initializing or updating, don't call Update
                            If Me.IsInitializing OrElse Me.IsUpdating Then
                                ' During initialization or an update batch the invalidation is
                                ' left queued and paintPending is not touched.
                                Return
                            End If

                            If Me.paintPending Then
                                Me.Update()
                            Else
                                Me.paintPending = True
                            End If
                        ElseIf Not Me.paintPending OrElse Me.IsInitializing OrElse Me.IsUpdating Then
                            ' If we are initializing or updating, don't call Update
                            Return
                        Else
                            ' The selection stayed out of view, but an earlier change left a paint
                            ' pending, so that pending paint is flushed now with Update.
                            Me.Update()
                        End If

                        Return

                    ' Repaints the day elements that lose and gain the active state, scrolls the
                    ' new active day into view when it has no element, remembers it in
                    ' oldActiveDay, and then tells accessibility clients that focus moved.
                    Case PropertyIds.ActiveDay
                        ' The previous active day may no longer be displayed; GetDescendant then
                        ' returns Nothing and nothing is repainted for it.
                        If Not oldActiveDay Is Nothing Then
                            dayElement = Me.ControlUIElement.GetDescendant( _
                                        GetType(DayUIElement), oldActiveDay)

                            If Not dayElement Is Nothing Then
                                dayElement.Invalidate()
                            End If
                        End If

                        If Not Me.CalendarInfo.ActiveDay Is Nothing Then
                            dayElement = Me.ControlUIElement.GetDescendant( _
                                        GetType(DayUIElement), Me.CalendarInfo.ActiveDay)

                            ' No element means the month of the new active day is not displayed;
                            ' EnsureVisible scrolls that month in rather than invalidating
                            ' anything.
                            If dayElement Is Nothing Then
                                ' Be sure to ensure that the active day is visible
                                ' so we can generate properly the MSAA major change events
                                Me.EnsureVisible(Me.CalendarInfo.ActiveDay.Month)
                            Else
                                dayElement.Invalidate()
                            End If
                        End If

                        ' Saved even when it is Nothing, so the next ActiveDay change compares
                        ' against the current state.
                        Me.oldActiveDay = Me.CalendarInfo.ActiveDay

                        ' notify accessibility clients
                        Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Focus, 0)

                        Return

                    ' A streamed-in calendar info replaces the data wholesale: the pivot item and
                    ' remembered active day are cleared so nothing from before the reload is
                    ' reused, then metrics, visible months, size and the full child element tree
                    ' are all refreshed.
                    Case PropertyIds.CalendarInfoStreamer
                        ' Dirty everything at once.
                        Me.PivotItem = Nothing
                        Me.oldActiveDay = Nothing
                        ' reset the metrics since different calendars on different computers
                        ' may have slightly different fonts.
                        Me.MetricsChanged()

                        Me.VisibleMonths.Reset()
                        Me.AdjustSizeIfPossible()

                        Me.ControlUIElement.DirtyChildElements(True)
                        Return

                    ' This case has no Return, so it leaves the Select and reaches the
                    ' MetricsChanged and DirtyChildElements at the end of the method.
                    Case PropertyIds.CalendarLookStreamer
                        ' Nothing special to do here because if the calendar look changes then
                        ' a separate PropChangeInfo will be fired.

                    Case PropertyIds.SelectTypeDay
                        ' Clearing SelectionStrategy is the only action taken for this change; the
                        ' method returns without a repaint.
                        Me.SelectionStrategy = Nothing
                        Return

                End Select
            End If

            ' Fallback for everything not handled above, including notifications whose PropId is
            ' not a PropertyIds value: remeasure and lay out the child elements again.
            Me.MetricsChanged()
            Me.ControlUIElement.DirtyChildElements()
        End Sub ' CalendarInfoChanged

#End Region ' CalendarInfoChanged

#Region "CalendarLookChanged"

        ''' <summary>
        ''' Unlike CalendarInfoChanged, this override does not call the base handler. It drops
        ''' non-PropertyIds notifications and changes made while nothing is shown, ignores some
        ''' appearances, repaints only the affected elements for today and trailing-day looks,
        ''' remeasures when a header change can alter layout, and otherwise invalidates the whole
        ''' control element.
        ''' </summary>
        Protected Overrides Sub CalendarLookChanged(ByVal sender As Object, ByVal e As CalendarLookChangedEventArgs)
            If Not TypeOf e.PropChangeInfo.PropId Is PropertyIds Then
                Return
            End If

            ' don't invalidate elements if there are no visible months or the control is hidden
            If Me.VisibleMonths.Count = 0 OrElse Not Me.Visible Then
                Return
            End If

            Dim lookEnum As PropertyIds = CType(e.PropChangeInfo.PropId, PropertyIds)

            Select Case lookEnum

                ' These appearance changes return here without any repaint from this handler.
                Case PropertyIds.AllDayEventAppearance, _
                     PropertyIds.AppointmentAppearance, _
                     PropertyIds.HolidayAppearance, _
                     PropertyIds.NoteAppearance, _
                     PropertyIds.SelectedAppointmentAppearance, _
                     PropertyIds.SelectedHolidayAppearance, _
                     PropertyIds.SelectedNoteAppearance
                    Return

                ' Only the element for today is repainted; if today is not displayed,
                ' GetDescendant returns Nothing and nothing is invalidated.
                Case PropertyIds.TodayAppearance
                    Dim todayDay As Day = Me.CalendarInfo.GetDay(DateTime.Today, True)
                    Dim todayElement As UIElement = Me.ControlUIElement.GetDescendant(GetType(DayUIElement), todayDay)

                    If Not todayElement Is Nothing Then todayElement.Invalidate()

                    Return

                ' Example: with four visible months, only the elements of months at index 0 and 3
                ' are invalidated; with a single visible month both lookups reach the same
                ' element. Nothing is done when trailing days are hidden.
                Case PropertyIds.TrailingDayAppearance
                    ' Trailing days are only displayed in the first and last visible months.
                    If Me.TrailingDaysVisible Then
                        Dim monthElement As UIElement

                        monthElement = Me.VisibleMonths(0).UIElement
                        If Not monthElement Is Nothing Then monthElement.Invalidate()

                        If Me.VisibleMonths.Count > 0 Then
                            monthElement = Me.VisibleMonths(Me.VisibleMonths.Count - 1).UIElement
                            If Not monthElement Is Nothing Then monthElement.Invalidate()
                        End If
                    End If

                    Return

                    ' Alternating months use different appearances.
                    '
                Case PropertyIds.AlternateMonthAppearance, _
                     PropertyIds.AlternateMonthDayAppearance, _
                     PropertyIds.AlternateMonthHeaderAppearance
                    ' With alternate month appearances off, these changes are ignored; with them
                    ' on, the change continues to the header check or the final invalidate.
                    If Not Me.UseAlternateMonthAppearances Then
                        Return
                    End If

            End Select

            ' Header-related look changes are examined to decide whether the layout must be
            ' remeasured or a repaint is enough.
            If lookEnum = PropertyIds.MonthHeaderAppearance OrElse _
                lookEnum = PropertyIds.AlternateMonthHeaderAppearance OrElse _
                lookEnum = PropertyIds.YearLook OrElse _
                lookEnum = PropertyIds.MonthsOfYearLook Then

                ' Lookup order: a MonthHeaderAppearance change inside the notification; otherwise
                ' the notification itself when it is the alternate header; otherwise a
                ' HeaderAppearance change, kept only when its source is a MonthLook.
                Dim propChange As PropChangeInfo = e.PropChangeInfo.FindPropId(PropertyIds.MonthHeaderAppearance)

                ' if a monthheaderappearance has changed
                If propChange Is Nothing Then
                    If CType(e.PropChangeInfo.PropId, PropertyIds) = PropertyIds.AlternateMonthHeaderAppearance Then
                        propChange = e.PropChangeInfo
                    Else
                        ' or the headerappearance of monthlook
                        propChange = e.PropChangeInfo.FindPropId(PropertyIds.HeaderAppearance)

                        ' The GetType comparison is exact, so a HeaderAppearance change whose
                        ' source is any type other than MonthLook itself is discarded.
                        If Not propChange Is Nothing AndAlso GetType(MonthLook) IsNot propChange.Source.GetType() Then
                            propChange = Nothing
                        End If
                    End If
                End If

                ' The trigger of the header change names the appearance property that changed.
                ' With no trigger, or with a text or image alignment or image change, metrics are
                ' recomputed and children dirtied; any other property, such as a color, reaches
                ' the plain invalidate below.
                If Not propChange Is Nothing Then
                    ' unless the change did not affect metrics
                    propChange = propChange.Trigger

                    If propChange Is Nothing OrElse _
                        propChange.FindPropId(AppearancePropIds.TextHAlign) IsNot Nothing OrElse _
                        propChange.FindPropId(AppearancePropIds.TextVAlign) IsNot Nothing OrElse _
                        propChange.FindPropId(AppearancePropIds.Image) IsNot Nothing OrElse _
                        propChange.FindPropId(AppearancePropIds.ImageHAlign) IsNot Nothing OrElse _
                        propChange.FindPropId(AppearancePropIds.ImageVAlign) IsNot Nothing Then

                        Me.MetricsChanged()
                        Me.ControlUIElement.DirtyChildElements()
                        Return
                    End If
                End If
            End If

            ' Default for every look change not returned from above: repaint the whole control
            ' element without remeasuring.
            Me.ControlUIElement.Invalidate()
        End Sub ' CalendarLookChanged

#End Region ' CalendarLookChanged

#Region "OnSubObjectPropChanged"

        ''' <summary>
        ''' Handles property changes from sub-objects owned by the control: it repaints, remeasures
        ''' when the control appearance's font name or size changes, runs the base handler, and then
        ''' forwards the change through NotifyPropChange under the property id that matches the
        ''' sub-object.
        ''' </summary>
        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            ' if we haven't been created ( or we're being disposed ) then
            ' don't dirty the UIElements
            If Not Me.Created Then
                ' Returning here also skips the base handler and the forwarding below, so before
                ' the control is created no sub-object change is passed on from this method.
                Return
            End If

            ' Any sub-object change repaints; the font check below decides whether a remeasure is
            ' needed as well.
            Me.ControlUIElement.Invalidate()

            ' Keep track if we need to adjust the size as needed.
            If Me.HasAppearance AndAlso propChangeInfo.Source Is Me.appearanceValue.RootAppearance Then

                ' FindTrigger(Nothing) is used as the change that names the property actually
                ' modified; its PropId type decides whether the change was to a font field or to
                ' the FontData object as a whole.
                Dim lastChange As PropChangeInfo = propChangeInfo.FindTrigger(Nothing)
                Dim adjustSize As Boolean = False

                ' Example: setting SizeInPoints or Name on the control appearance's font
                ' remeasures and resizes the control; any other font field leaves adjustSize False
                ' and is handled by the repaint above.
                If TypeOf lastChange.PropId Is FontDataPropIds Then

                    Select Case CType(lastChange.PropId, FontDataPropIds)
                        Case FontDataPropIds.Name, FontDataPropIds.SizeInPoints
                            adjustSize = True

                    End Select

                ElseIf TypeOf lastChange.PropId Is AppearancePropIds AndAlso _
                    CType(lastChange.PropId, AppearancePropIds) = AppearancePropIds.FontData Then

                    adjustSize = True

                End If


                If adjustSize Then
                    Me.MetricsChanged()
                    Me.AdjustSizeIfPossible()
                End If
            End If

            ' The base handler runs after this class's own refresh and before the change is
            ' forwarded to listeners on the control.
            MyBase.OnSubObjectPropChanged(propChangeInfo)

            ' forward prop changed messages to the controls consumer
            Dim subObj As Object = propChangeInfo.Source

            ' Use the RootAppearance property which calls ProvideRootAppearance
            '
            If Me.HasAppearance AndAlso subObj Is Me.appearanceValue.RootAppearance Then
                ' Checks run in this order and the first reference match wins; a sub-object
                ' matching none of them is not forwarded from here.
                Me.NotifyPropChange(PropertyIds.Appearance, propChangeInfo)

            ElseIf Me.HasMonthPopupAppearance AndAlso subObj Is Me.MonthPopupRootAppearance Then
                Me.NotifyPropChange(PropertyIds.MonthPopupAppearance, propChangeInfo)

            ElseIf Me.HasScrollButtonAppearance AndAlso subObj Is Me.ScrollButtonRootAppearance Then
                Me.NotifyPropChange(PropertyIds.ScrollButtonAppearance, propChangeInfo)

            ElseIf subObj Is Me.Appearances Then
                Me.NotifyPropChange(PropertyIds.Appearances, propChangeInfo)
            End If
        End Sub ' OnSubObjectPropChanged

#End Region ' OnSubObjectPropChanged

#Region "OnCalendarInfoAttach"

        ''' <summary>
        ''' newInfo is Nothing when the control is being detached from its calendar info; in that
        ''' case the remembered active day is simply cleared and nothing is remeasured.
        ''' </summary>
        Protected Overrides Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)
            MyBase.OnCalendarInfoAttach(newInfo, oldInfo)

            If Not newInfo Is Nothing Then
                ' Read through Me.CalendarInfo after the base attach has run, so the next
                ' ActiveDay change can repaint the day that was active when attaching.
                Me.oldActiveDay = Me.CalendarInfo.ActiveDay
            Else
                oldActiveDay = Nothing
            End If

            ' A new calendar info can carry different days, fonts and descriptions, so metrics,
            ' visible months and size are all refreshed.
            If Not newInfo Is Nothing Then
                ' reset the metrics since different calendars on different computers
                ' may have slightly different fonts.
                Me.MetricsChanged()
                Me.VisibleMonths.Reset()

                Me.AdjustSizeIfPossible()
            End If

        End Sub ' OnCalendarInfoAttach 

#End Region ' OnCalendarInfoAttach

#Region "OnCalendarLookAttach"

        ''' <summary>
        ''' Attaching a look only repaints; no remeasure is done here, and later look changes go
        ''' through CalendarLookChanged.
        ''' </summary>
        Protected Overrides Sub OnCalendarLookAttach(ByVal newLook As UltraCalendarLook, ByVal oldLook As UltraCalendarLook)
            MyBase.OnCalendarLookAttach(newLook, oldLook)
            Me.ControlUIElement.Invalidate()
        End Sub ' OnCalendarLookAttach 

#End Region ' OnCalendarLookAttach

#Region "ShouldCalendarReceiveFocus"

        ''' <summary>
        ''' True only when focusing is allowed by AllowFocus, WinForms reports the control as
        ''' focusable, and it does not already have focus.
        ''' </summary>
        Protected Overrides Function ShouldCalendarReceiveFocus() As Boolean
            Return (Me.AllowFocus AndAlso _
                        Me.CanFocus AndAlso _
                        Not Me.Focused)
        End Function ' ShouldCalendarReceiveFocus

#End Region ' ShouldCalendarReceiveFocus

#Region "MetricsChanged"

        ''' <summary>
        ''' Compares the resolved month dimensions before and after the base recalculation. Example:
        ''' 3x2 becoming 2x2 after a font change rebuilds the visible months through Reset; an
        ''' unchanged 3x2 only repaints the control element.
        ''' </summary>
        Protected Overrides Sub MetricsChanged()
            ' If someone changes a setting that does not change the monthdimensions, we still
            ' need to re-measure the calendar to make sure our reserved space is appropriate.
            '
            Dim oldSize As Size = Me.MonthDimensionsResolved

            MyBase.MetricsChanged()

            ' Check if the month dimensions actually changed.
            '
            If oldSize <> Me.MonthDimensionsResolved Then
                ' Resetting the visible months rebuilds the set of displayed months for the new
                ' column and row counts.
                Me.VisibleMonths.Reset()
            Else
                Me.ControlUIElement.Invalidate(False)
            End If
        End Sub ' MetricsChanged

#End Region ' MetricsChanged

#Region "AdjustSizeIfPossible"

        ''' <summary>
        ''' In SizeToCalendar mode the Size assignment goes through SetBoundsCore, which in that
        ''' mode snaps the requested size to whole months again. In every mode the child elements
        ''' are dirtied so the layout is redone.
        ''' </summary>
        Protected Overrides Sub AdjustSizeIfPossible()
            ' if we are sizing to the calendar then adjust our size accordingly.
            If Me.ResizeMode = ResizeMode.SizeToCalendar Then
                Me.Size = Me.MonthSizeInfo.SizeToShowAllMonths
            End If

            ' Use the ChildElementLayoutPendingPercolateToTop behavior
            ' on the UIElement to verify the layout will actually happen
            ' (it adds it to the list of layout pending elements only if needed)
            Me.ControlUIElement.DirtyChildElements(True)
        End Sub ' AdjustSizeIfPossible

#End Region ' AdjustSizeIfPossible

#Region "InvalidateCalendarControlUIElement"

        ''' <summary>
        ''' Override through which the base class's repaint request reaches this control's element
        ''' tree.
        ''' </summary>
        Protected Overrides Sub InvalidateCalendarControlUIElement()
            Me.ControlUIElement.Invalidate()
        End Sub

#End Region ' InvalidateCalendarControlUIElement

#Region "DirtyCalendarElements"

        ''' <summary>
        ''' Override through which the base class's layout request reaches this control's element
        ''' tree.
        ''' </summary>
        Protected Overrides Sub DirtyCalendarElements()
            Me.ControlUIElement.DirtyChildElements()
        End Sub

#End Region ' DirtyCalendarElements

#Region "AdjustCalendarPosition"

        ''' <summary>
        ''' Moves the month area and its sibling elements as a block so the calendar sits inside the
        ''' parent's borders according to CalendarAlign; only the CalendarAlign setter calls it, and
        ''' only in the BaseOnControlSize and UseMonthDimensions modes.
        ''' </summary>
        Private Sub AdjustCalendarPosition()
            Dim monthArea As MonthAreaUIElement = TryCast(Me.ControlUIElement.GetDescendant(GetType(MonthAreaUIElement)), MonthAreaUIElement)

            ' Without a month area or its parent there is nothing to position.
            If monthArea Is Nothing OrElse monthArea.Parent Is Nothing Then
                Return
            End If

            ' orgRect keeps the month area's location before alignment, so the offset below is
            ' measured from it.
            Dim rectInsideBorders As Rectangle = monthArea.Parent.RectInsideBorders
            Dim calendarRect As Rectangle = monthArea.Rect
            Dim orgRect As Rectangle = monthArea.Rect

            Dim horizontalAlign As HAlign
            Dim verticalAlign As VAlign

            ' Splits the ContentAlignment into separate horizontal and vertical alignments for the
            ' two helpers.
            AppearanceData.HVAlignFromContentAlignment(Me.calendarAlignValue, horizontalAlign, verticalAlign)

            ' The helpers move calendarRect within rectInsideBorders; only its change in location
            ' is used afterwards.
            DrawUtility.AdjustHAlign(horizontalAlign, calendarRect, rectInsideBorders)
            DrawUtility.AdjustVAlign(verticalAlign, calendarRect, rectInsideBorders)

            ' Every child of the parent, including the month area itself, shifts by the same
            ' delta. Example: if calendarRect moves from x=4 to x=54 and y stays the same, every
            ' child is offset 50 pixels right and 0 down.
            For Each element As UIElement In monthArea.Parent.ChildElements
                element.Offset(calendarRect.Location.X - orgRect.Location.X, _
                               calendarRect.Location.Y - orgRect.Location.Y, _
                               True)
            Next

            ' The whole parent is repainted because every child element has moved.
            monthArea.Parent.Invalidate()
        End Sub

#End Region ' AdjustCalendarPosition

#Region "CalendarControlBorderStyleResolved"

        ''' <summary>
        ''' Override that gives the base class the resolved border style, with Default already
        ''' mapped.
        ''' </summary>
        Protected Overrides Function CalendarControlBorderStyleResolved() As UIElementBorderStyle
            Return Me.BorderStyleResolved
        End Function

#End Region ' CalendarControlBorderStyleResolved

#Region "VerifyScrollButtonsEnabled"

        ''' <summary>
        ''' Recomputes each scroll button's Enabled state from CanScroll; does nothing when the
        ''' buttons are hidden.
        ''' </summary>
        Protected Overrides Sub VerifyScrollButtonsEnabled()
            If Not Me.ScrollButtonsVisible Then
                Return
            End If

            Dim buttonUIElement As MonthScrollButtonUIElement
            Dim buttonDirection As System.Windows.Forms.ScrollButton

            ' Only direct children of the control element are scanned; buttons nested deeper in
            ' the tree are not updated here.
            For Each childElement As UIElement In Me.ControlUIElement.ChildElements
                ' find the scroll buttons
                If TypeOf childElement Is MonthScrollButtonUIElement Then
                    buttonUIElement = TryCast(childElement, MonthScrollButtonUIElement)

                    ' update the enabled state based on calling CanScroll
                    buttonDirection = CType(buttonUIElement.GetContext(GetType(System.Windows.Forms.ScrollButton)), System.Windows.Forms.ScrollButton)
                    ' The scroll direction is stored as the button element's ScrollButton context,
                    ' and CanScroll is asked for that direction.
                    buttonUIElement.Enabled = Me.CanScroll(buttonDirection)
                End If
            Next
        End Sub

#End Region ' VerifyScrollButtonsEnabled

#Region "CalendarControlUIElement"

        ''' <summary>
        ''' Override that gives the base class access to the same root element that ControlUIElement
        ''' creates.
        ''' </summary>
        Protected Friend Overrides Function CalendarControlUIElement() As ControlUIElementBase
            Return Me.ControlUIElement
        End Function

#End Region ' CalendarControlUIElement

#Region "ResolveCalendarAppearance"

        ''' <summary>
        ''' Resolves the appearance for the control.
        ''' </summary>
        ''' <param name="appearance">Reference to the appearance information to be 
        ''' populated with the control's appearance settings.</param>
        ''' <param name="requestedProps">Flags identifying the properties that need
        ''' to be resolved.</param>
        Protected Friend Overrides Sub ResolveCalendarAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' The public override always resolves fonts fully; only the Friend overload below can
            ' skip font resolution.
            Me.ResolveCalendarAppearance(appearance, requestedProps, True)
        End Sub

        ''' <summary>
        ''' Resolution order: the control Appearance is merged first, then unset font size and name
        ''' come from Font, then unset back color, fore color, border color and background image
        ''' come from the control's own properties. Each fallback clears its bit in the ByRef
        ''' requestedProps, so the caller sees that property as resolved.
        ''' </summary>
        Friend Overloads Sub ResolveCalendarAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal fullyResolveFonts As Boolean)
            ' get the control's appearance first
            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' With fullyResolveFonts False, font name and size stay unset here so they can be
            ' resolved later.
            If fullyResolveFonts Then

                ' If fonts are not specified and the corresponding font property is
                ' requested then pick it up from the control's font
                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) AndAlso (requestedProps And AppearancePropFlags.FontSize) <> 0 Then
                    ' Example: a requested FontSize that no appearance set takes the control
                    ' Font's size, and FontSize is removed from requestedProps.
                    appearance.FontData.SizeInPoints = Me.Font.SizeInPoints
                    requestedProps = requestedProps And (Not AppearancePropFlags.FontSize)
                End If

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) AndAlso (requestedProps And AppearancePropFlags.FontName) <> 0 Then
                    appearance.FontData.Name = Me.Font.Name
                    requestedProps = requestedProps And (Not AppearancePropFlags.FontName)
                End If
            End If

            ' If appearance hasn't been set from the root or the control's backcolor then
            ' pick it up from the control itself (the .BackColor and .ForeColor properties).
            ' Do the same thing for BorderColor if it hasn't been set from the root appearance.
            '
            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) _
                AndAlso ((requestedProps And AppearancePropFlags.BackColor) > 0) Then

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                    ' Falls back to the control's BackColor, which the constructor sets to the
                    ' Window system color.
                    appearance.BackColor = Me.BackColor
                    requestedProps = requestedProps And (Not AppearancePropFlags.BackColor)
                End If
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) _
                AndAlso ((requestedProps And AppearancePropFlags.ForeColor) > 0) Then

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                    appearance.ForeColor = Me.ForeColor
                    requestedProps = requestedProps And (Not AppearancePropFlags.ForeColor)
                End If
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) _
                AndAlso ((requestedProps And AppearancePropFlags.BorderColor) <> 0) Then

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                    ' Border color falls back to the control's ForeColor, not its BackColor.
                    appearance.BorderColor = Me.ForeColor
                    requestedProps = requestedProps And (Not AppearancePropFlags.BorderColor)
                End If
            End If

            If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageBackground) _
                AndAlso ((requestedProps And AppearancePropFlags.ImageBackground) <> 0) Then

                If Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageBackground) Then
                    ' Taken from the control's BackgroundImage, which may be Nothing.
                    appearance.ImageBackground = Me.BackgroundImage
                    requestedProps = requestedProps And (Not AppearancePropFlags.ImageBackground)
                End If
            End If

        End Sub

#End Region ' ResolveCalendarAppearance

#Region "InitializeFontOverride"

        ''' <summary>
        ''' Resolve the fonts lazily which is necessary optimization because otherwise everytime control's font
        ''' changes all the fonts (even the ones that have been set) in the appearances get cleared out and 
        ''' appearance gets dirtied. Through lazy font resolution, only the fonts that have not been set an 
        ''' appearance get left empty. And that is the one that gets resolved upto the control's font.
        ''' </summary>
        ''' <param name="appearance"></param>
        Protected Friend Overrides Sub InitializeFontOverride(ByRef appearance As AppearanceData)
            ' Starts with both font fields requested; each one satisfied below has its bit
            ' cleared, so later steps skip it.
            Dim requestedProps As AppearancePropFlags = AppearancePropFlags.FontName Or AppearancePropFlags.FontSize
            ' Recorded before anything is copied, so the later step acts on the caller's original
            ' settings, not on values filled in by the first step.
            Dim requestedPropsWasFontName As Boolean = appearance.HasPropertyBeenSet(AppearancePropFlags.FontName)
            Dim requestedPropsWasFontSize As Boolean = appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize)

            ' Font fields the control Appearance sets explicitly are copied onto the passed
            ' appearance, and their bits are cleared.
            If requestedProps <> 0 AndAlso Me.HasAppearance AndAlso Me.Appearance.HasFontData Then
                ' Initialize font's name and/or size from the control's appearance if requested and 
                ' also provided by the control's appearance.
                If (requestedProps And AppearancePropFlags.FontName) <> 0 AndAlso _
                    Me.Appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) Then

                    requestedProps = requestedProps And (Not AppearancePropFlags.FontName)
                    appearance.FontData.Name = Me.Appearance.FontData.Name
                End If
                If (requestedProps And AppearancePropFlags.FontSize) <> 0 AndAlso _
                    Me.Appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) Then

                    requestedProps = requestedProps And (Not AppearancePropFlags.FontSize)
                    appearance.FontData.SizeInPoints = Me.Appearance.FontData.SizeInPoints
                End If
            End If

            ' If the font name and/or font size had been set on the passed in appearance, then
            ' set the remaining ones to the control's font here.
            If requestedPropsWasFontName OrElse requestedPropsWasFontSize Then
                ' The control Font fills the remaining fields only when the passed appearance
                ' already had a name or size. Example: nothing set on the passed appearance and
                ' only Name set on the control Appearance: Name is copied and size is left unset
                ' for lazy resolution later.
                If requestedProps <> 0 Then
                    If (requestedProps And AppearancePropFlags.FontName) <> 0 Then
                        requestedProps = requestedProps And (Not AppearancePropFlags.FontName)
                        appearance.FontData.Name = Me.Font.Name
                    End If
                    If (requestedProps And AppearancePropFlags.FontSize) <> 0 Then
                        requestedProps = requestedProps And (Not AppearancePropFlags.FontSize)
                        appearance.FontData.SizeInPoints = Me.Font.SizeInPoints
                    End If
                End If
            End If
        End Sub

#End Region ' InitializeFontOverride

#Region "EventManager"

        ''' <summary>
        ''' Created on first read and owned by this control; each event-raising method goes through
        ''' it.
        ''' </summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As MonthViewMultiEventManager
            Get
                If Me.eventManagerValue Is Nothing Then
                    Me.eventManagerValue = New MonthViewMultiEventManager(Me)
                End If

                Return Me.eventManagerValue
            End Get
        End Property

#End Region ' EventManager

#Region "Properties"

        ' ----------------------------------------------------------------------------------
        <LocalizedCategory("LC_Behavior"), _
        LocalizedDescription("LD_UltraMonthViewMulti_P_AllowFocus")> _
        Public Property AllowFocus() As Boolean
            Get
                Return Me.allowFocusValue
            End Get
            Set(ByVal value As Boolean)
                ' Only an actual change updates styles and notifies; Selectable decides whether
                ' WinForms will give the control focus, and ShouldCalendarReceiveFocus and the
                ' accessible State also read this flag.
                If value <> Me.allowFocusValue Then
                    Me.allowFocusValue = value

                    ' The SetStyle and UpdateStyles methods determine whether the control
                    ' can receive focus.
                    Me.SetStyle(ControlStyles.Selectable, value)
                    Me.UpdateStyles()

                    Me.NotifyPropChange(PropertyIds.AllowFocus)
                End If
            End Set
        End Property ' AllowFocus

#Region "ShouldSerialize/Reset Routines"

        Protected Function ShouldSerializeAllowFocus() As Boolean
            ' Serialized only when it differs from the default of True.
            Return Not allowFocusValue = allowFocusDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAllowFocus()
            ' Goes through the property setter so that the style update and the change
            ' notification both happen.
            Me.AllowFocus = allowFocusDefault
        End Sub


#End Region ' ShouldSerialize/Reset Routines

        ' ----------------------------------------------------------------------------------
        <LocalizedDescription("LD_UltraMonthViewMulti_P_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property Appearance() As AppearanceBase
            Get
                ' On first read the holder is created and its changes are hooked to the same
                ' sub-object handler, so appearance edits reach OnSubObjectPropChanged.
                If Me.appearanceValue Is Nothing Then
                    Me.appearanceValue = New AppearanceHolder()
                    AddHandler Me.appearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' Reassigned on every read, so the holder always resolves against the current
                ' Appearances collection.
                Me.appearanceValue.Collection = Me.Appearances

                Return Me.appearanceValue.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                ' Skips the work when the holder already holds exactly this appearance; otherwise
                ' it stores the value and notifies.
                If Me.appearanceValue Is Nothing OrElse _
                    False = Me.appearanceValue.HasAppearance OrElse _
                    value IsNot Me.appearanceValue.Appearance Then

                    ' Lazily create the holder
                    '
                    If Me.appearanceValue Is Nothing Then
                        Me.appearanceValue = New AppearanceHolder()
                        AddHandler Me.appearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.appearanceValue.Collection = Me.Appearances

                    ' Use the AppearanceHolder's setter to set the value.
                    '
                    Me.appearanceValue.Appearance = value

                    ' Send out notification that the Appearance property has changed
                    '
                    Me.NotifyPropChange(PropertyIds.Appearance)
                End If
            End Set
        End Property ' Appearance

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property HasAppearance() As Boolean
            Get
                ' Reports presence without triggering the getter's lazy creation, which is why
                ' internal code checks this before touching Appearance.
                Return Not Me.appearanceValue Is Nothing AndAlso Me.appearanceValue.HasAppearance
            End Get
        End Property ' HasAppearance


#Region "ShouldSerialize/Reset Routines"

        ' ----------------------------------------------------------------------------------
        Protected Function ShouldSerializeAppearance() As Boolean
            ' Serialized only when an appearance exists and the holder reports settings worth
            ' saving.
            Return Me.HasAppearance AndAlso Me.appearanceValue.ShouldSerialize()
        End Function

        ' ----------------------------------------------------------------------------------
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetAppearance()
            ' With no appearance there is nothing to reset; otherwise the reset can change fonts,
            ' so the control remeasures and resizes after repainting.
            If Me.HasAppearance Then
                Me.appearanceValue.Reset()

                ' invalidate the control
                Me.ControlUIElement.Invalidate()
                Me.MetricsChanged()
                Me.AdjustSizeIfPossible()
            End If
        End Sub


#End Region ' ShouldSerialize/Reset Routines

        ' ----------------------------------------------------------------------------------
        <LocalizedDescription("LD_UltraMonthViewMulti_P_BorderStyle"), _
        LocalizedCategory("LC_Appearance")> _
        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.borderStyleValue
            End Get
            Set(ByVal value As UIElementBorderStyle)
                ' Validation runs only when the value changes; an undefined enum value throws
                ' ArgumentException. Borders take space, so a valid change remeasures and resizes
                ' before notifying.
                If value <> Me.borderStyleValue Then
                    If Not [Enum].IsDefined(GetType(UIElementBorderStyle), value) Then
                        Throw New ArgumentException()
                    End If

                    Me.borderStyleValue = value

                    Me.MetricsChanged()
                    Me.AdjustSizeIfPossible()

                    Me.NotifyPropChange(PropertyIds.BorderStyle)
                End If
            End Set
        End Property ' BorderStyle

#Region "ShouldSerialize/Reset Routines"

        Protected Function ShouldSerializeBorderStyle() As Boolean
            ' Compares with Default rather than borderStyleDefault, because Default is what the
            ' field holds initially.
            Return (Me.borderStyleValue <> UIElementBorderStyle.Default)
        End Function 'ShouldSerializeBorderStyle

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetBorderStyle()
            ' Resets to Default, whose resolved style then depends on the view style.
            Me.BorderStyle = UIElementBorderStyle.Default
        End Sub

#End Region 'ShouldSerialize/Reset Routine

        ' ----------------------------------------------------------------------------------
        <Browsable(False), _
        LocalizedDescription("LD_UltraMonthViewMulti_P_BorderStyleResolved"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), _
        EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                ' Example: Default under an Office2003 or VisualStudio2005 view style resolves to
                ' None, under any other view style to Inset; any explicit style is returned
                ' unchanged.
                If Me.borderStyleValue = UIElementBorderStyle.Default Then
                    If Me.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse _
                        Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                        Return UIElementBorderStyle.None
                    End If

                    Return borderStyleDefault
                End If

                Return Me.borderStyleValue
            End Get
        End Property ' BorderStyleResolved

        ' ----------------------------------------------------------------------------------
        <LocalizedCategory("LC_Appearance"), _
        LocalizedDescription("LD_UltraMonthViewMulti_P_CalendarAlign")> _
        Public Property CalendarAlign() As ContentAlignment
            Get
                Return Me.calendarAlignValue
            End Get
            Set(ByVal value As ContentAlignment)
                ' Validation runs only on change and undefined values throw ArgumentException; in
                ' SizeToCalendar mode the calendar is not repositioned immediately, but the new
                ' value is still stored and notified.
                If value <> Me.calendarAlignValue Then
                    If Not [Enum].IsDefined(GetType(ContentAlignment), value) Then
                        Throw New ArgumentException()
                    End If

                    Me.calendarAlignValue = value
                    If Me.ResizeMode = ResizeMode.BaseOnControlSize OrElse Me.ResizeMode = ResizeMode.UseMonthDimensions Then
                        Me.AdjustCalendarPosition()
                    End If

                    Me.NotifyPropChange(PropertyIds.CalendarAlign)
                End If
            End Set
        End Property ' CalendarAlign

#Region "ShouldSerialize/Reset Routines"

        Protected Function ShouldSerializeCalendarAlign() As Boolean
            ' Serialized only when different from MiddleCenter.
            Return Not Me.calendarAlignValue = calendarAlignDefault
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetCalendarAlign()
            Me.CalendarAlign = calendarAlignDefault
        End Sub

#End Region ' ShouldSerialize/Reset Routines

        ' ----------------------------------------------------------------------------------
        <LocalizedDescription("LD_UltraMonthViewMulti_P_ResizeMode"), _
        LocalizedCategory("LC_Behavior")> _
        Public Property ResizeMode() As ResizeMode
            Get
                Return Me.resizeModeValue
            End Get
            Set(ByVal value As ResizeMode)
                ' Validated only on change; undefined values throw ArgumentException.
                If value <> Me.resizeModeValue Then
                    If Not [Enum].IsDefined(GetType(ResizeMode), value) Then
                        Throw New ArgumentException()
                    End If

                    Me.resizeModeValue = value

                    ' Remeasures before the visible months are rebuilt and the size adjusted, so
                    ' both steps use metrics for the new mode.
                    Me.MetricsChanged()

                    ' the scroll counts may need to change
                    Me.VisibleMonths.Reset()

                    Me.AdjustSizeIfPossible()
                    Me.NotifyPropChange(PropertyIds.ResizeMode)

                End If
            End Set
        End Property ' ResizeMode

#Region "ShouldSerialize/Reset Routines"

        Protected Function ShouldSerializeResizeMode() As Boolean
            ' SizeToCalendar is the default mode, so only other modes are serialized.
            Return ResizeMode.SizeToCalendar <> Me.resizeModeValue
        End Function


        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Sub ResetResizeMode()
            ' Returns to SizeToCalendar through the setter, which remeasures and resizes.
            Me.ResizeMode = ResizeMode.SizeToCalendar
        End Sub

#End Region ' ShouldSerialize/Reset Routines

        ' ----------------------------------------------------------------------------------
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property UIElement() As UltraMonthViewMultiUIElement
            Get
                ' ControlUIElement always returns an UltraMonthViewMultiUIElement here, so the
                ' cast does not fail.
                Return CType(Me.ControlUIElement, UltraMonthViewMultiUIElement)
            End Get
        End Property ' UIElement

        ' ----------------------------------------------------------------------------------
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property CurrentState() As MonthViewMultiState
            Get
                ' Builds a bit set that PerformKeyAction passes to the key-action mappings.
                ' Example: month popup closed, three visible months and an active day gives
                ' VisibleMonths Or ActiveDay.
                Dim state As MonthViewMultiState = MonthViewMultiState.None

                ' Month popup is visible
                If DropDownManager.IsDroppedDown(Me) Then
                    state = state Or MonthViewMultiState.MonthPopupDisplayed
                End If

                ' VisibleMonths > 0
                Dim hasVisibleMonths As Boolean = Me.VisibleMonths.Count > 0
                If hasVisibleMonths Then
                    state = state Or MonthViewMultiState.VisibleMonths
                End If

                ' CalendarInfo.ActiveDay
                Dim info As UltraCalendarInfo = Me.CalendarInfo
                If Not info.ActiveDay Is Nothing Then
                    state = state Or MonthViewMultiState.ActiveDay
                End If

                Return state
            End Get
        End Property ' CurrentState

        ' ----------------------------------------------------------------------------------
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property KeyActionMappings() As KeyActionMappings
            Get
                ' Created on first read and reused, so mappings added by callers persist.
                If Me.keyActionMappingsValue Is Nothing Then
                    Me.keyActionMappingsValue = New KeyActionMappings()
                End If

                Return Me.keyActionMappingsValue
            End Get
        End Property ' KeyActionMappings

        ' ----------------------------------------------------------------------------------
        ''' <summary> 
        ''' Gets or sets whether to automaticaly invoke the default Appointment Dialog when a 
        ''' double click is made on an Appointment.
        ''' </summary>
        <LocalizedCategory("LC_Behavior"), DefaultValue(autoAppointmentDialogDefault), _
        LocalizedDescription("LD_UltraMonthViewMulti_P_AutoAppointmentDialog")> _
        Public Property AutoAppointmentDialog() As Boolean
            Get
                Return Me.autoAppointmentDialogValue
            End Get
            Set(ByVal value As Boolean)
                ' An unchanged value returns early without notifying.
                If Me.autoAppointmentDialogValue = value Then
                    Return
                End If

                Me.autoAppointmentDialogValue = value

                Me.NotifyPropChange(PropertyIds.AutoAppointmentDialog)
            End Set
        End Property ' AutoAppointmentDialog

#End Region ' Properties

#Region "Methods"

#Region "GetControlSize"

        ' ----------------------------------------------------------------------------------
        Public Function GetControlSize(ByVal columns As Integer, ByVal rows As Integer) As Size
            ' Measures using the control's current display style, resize mode and resolved border
            ' styles; SetBoundsCore uses this to compare the current month dimensions with a
            ' requested size.
            Return Me.MonthSizeInfo.GetPotentialControlSize( _
                columns, rows, _
                Me.DayOfWeekDisplayStyle, _
                Me.ResizeMode, _
                Me.BorderStyleResolved, _
                Me.BorderStyleCalendarResolved)
        End Function


        Public Function GetControlSize(ByVal columns As Integer, ByVal rows As Integer, _
            ByVal dayOfWeekDisplayStyle As DayOfWeekDisplayStyle, _
            ByVal resizeMode As ResizeMode, _
            ByVal borderStyleControl As UIElementBorderStyle, _
            ByVal borderStyleCalendar As UIElementBorderStyle) As Size

            ' Lets callers measure a layout that is not applied, passing every setting explicitly.
            Return Me.MonthSizeInfo.GetPotentialControlSize( _
                columns, rows, _
                dayOfWeekDisplayStyle, _
                resizeMode, _
                borderStyleControl, _
                borderStyleCalendar)
        End Function

#End Region ' GetControlSize

#Region "GetDayFromPoint"

        ' ----------------------------------------------------------------------------------
        Public Function GetDayFromPoint(ByVal x As Integer, ByVal y As Integer) As Day
            ' Wraps the coordinates in a Point and hit-tests against this control's element tree.
            Return MyBase.InternalGetDayFromPoint(New Point(x, y), Me.ControlUIElement)
        End Function ' GetDayFromPoint

        ' ----------------------------------------------------------------------------------
        Public Function GetDayFromPoint(ByVal point As Point) As Day
            ' Hit-tests the point against this control's element tree through the base helper.
            Return MyBase.InternalGetDayFromPoint(point, Me.ControlUIElement)
        End Function ' GetDayFromPoint

#End Region ' GetDayFromPoint

#Region "Scroll"

        ' ----------------------------------------------------------------------------------
        Public Sub Scroll(ByVal numberOfMonths As Integer)
            ' Delegates to the base scroll logic with the given number of months.
            Me.InternalScroll(numberOfMonths)
        End Sub ' Scroll

#End Region ' Scroll

#Region "PerformAction"

        ''' <summary>
        ''' Performs the specified action.
        ''' </summary>
        ''' <param name="actionCode">Action to invoke.</param>
        ''' <remarks>
        ''' <seealso cref="MonthViewMultiAction"/>
        ''' </remarks>
        Public Overridable Function PerformAction(ByVal actionCode As MonthViewMultiAction) As Boolean
            ' Runs the action with no Shift or Control modifier in effect.
            Return Me.PerformKeyAction(actionCode, False, False)
        End Function ' PerformAction

        ''' <summary>
        ''' Performs the specified action.
        ''' </summary>
        ''' <param name="actionCode">Action to perform.</param>
        ''' <param name="shift">Whether the shift key was in effect while performing the action.</param>
        ''' <param name="control">Whether the control key was in effect while performing the action.</param>
        ''' <seealso cref="MonthViewMultiAction"/>
        Public Overridable Function PerformKeyAction(ByVal actionCode As MonthViewMultiAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' The action is rejected without any event when the mappings do not allow it in the
            ' current state.
            If Not Me.KeyActionMappings.IsActionAllowed(actionCode, CInt(Me.CurrentState)) Then
                Return False
            End If

            Dim args As New BeforeMonthViewMultiPerformActionEventArgs(actionCode)

            ' fire the cancelable event
            Me.OnBeforePerformAction(args)

            ' if the event was canceled the quit now
            If args.Cancel Then
                ' A canceled BeforePerformAction stops the action and AfterPerformAction is not
                ' raised.
                Return False
            End If

            ' AfterPerformAction is raised whatever the helper returns, including False for an
            ' unmapped action code; the helper's result is what the caller receives.
            Dim shouldScroll As Boolean = Me.PerformKeyActionHelper(actionCode, shift, control)

            ' fire the AfterPerformAction event to notify any interested parties
            Dim afterArgs As New AfterMonthViewMultiPerformActionEventArgs(actionCode)
            Me.OnAfterPerformAction(afterArgs)
            Return shouldScroll
        End Function ' PerformKeyAction

        ' ----------------------------------------------------------------------------------
        Private Function PerformKeyActionHelper(ByVal actionCode As MonthViewMultiAction, ByVal shift As Boolean, ByVal control As Boolean) As Boolean
            ' Each action maps one-to-one onto the base MonthCalendarAction of the same name,
            ' passing the modifier flags through unchanged.
            Select Case actionCode
                Case MonthViewMultiAction.FirstVisibleDayKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.FirstVisibleDayKeepSelection, shift, control)

                Case MonthViewMultiAction.FirstVisibleDay
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.FirstVisibleDay, shift, control)

                Case MonthViewMultiAction.LastVisibleDayKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.LastVisibleDayKeepSelection, shift, control)

                Case MonthViewMultiAction.LastVisibleDay
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.LastVisibleDay, shift, control)

                Case MonthViewMultiAction.FirstDayOfMonth
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.FirstDayOfMonth, shift, control)

                Case MonthViewMultiAction.FirstDayOfMonthKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.FirstDayOfMonthKeepSelection, shift, control)

                Case MonthViewMultiAction.LastDayOfMonth
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.LastDayOfMonth, shift, control)

                Case MonthViewMultiAction.LastDayOfMonthKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.LastDayOfMonthKeepSelection, shift, control)

                Case MonthViewMultiAction.FirstVisibleDayOfWeekKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.FirstVisibleDayOfWeekKeepSelection, shift, control)

                Case MonthViewMultiAction.FirstVisibleDayOfWeek
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.FirstVisibleDayOfWeek, shift, control)

                Case MonthViewMultiAction.LastVisibleDayOfWeek
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.LastVisibleDayOfWeek, shift, control)

                Case MonthViewMultiAction.LastVisibleDayOfWeekKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.LastVisibleDayOfWeekKeepSelection, shift, control)

                Case MonthViewMultiAction.PreviousControl
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.PreviousControl, shift, control)

                Case MonthViewMultiAction.NextControl
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.NextControl, shift, control)

                Case MonthViewMultiAction.PreviousDayKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.PreviousDayKeepSelection, shift, control)

                Case MonthViewMultiAction.NextDayKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.NextDayKeepSelection, shift, control)

                Case MonthViewMultiAction.PreviousDay
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.PreviousDay, shift, control)

                Case MonthViewMultiAction.NextDay
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.NextDay, shift, control)

                Case MonthViewMultiAction.SameDayInPreviousWeekKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInPreviousWeekKeepSelection, shift, control)

                Case MonthViewMultiAction.SameDayInPreviousWeek
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInPreviousWeek, shift, control)

                Case MonthViewMultiAction.SameDayInNextWeek
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInNextWeek, shift, control)

                Case MonthViewMultiAction.SameDayInNextWeekKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInNextWeekKeepSelection, shift, control)

                Case MonthViewMultiAction.ScrollPrevious
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.ScrollPrevious, shift, control)

                Case MonthViewMultiAction.ScrollNext
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.ScrollNext, shift, control)

                Case MonthViewMultiAction.SameDayInPreviousMonth
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInPreviousMonth, shift, control)

                Case MonthViewMultiAction.SameDayInPreviousMonthKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInPreviousMonthKeepSelection, shift, control)

                Case MonthViewMultiAction.SameDayInNextMonth
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInNextMonth, shift, control)

                Case MonthViewMultiAction.SameDayInNextMonthKeepSelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.SameDayInNextMonthKeepSelection, shift, control)

                Case MonthViewMultiAction.CloseMonthPopup
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.CloseMonthPopup, shift, control)

                Case MonthViewMultiAction.ToggleDaySelection
                    Return MyBase.PerformCalendarAction( _
                        UltraMonthViewMultiBase.MonthCalendarAction.ToggleDaySelection, shift, control)

                Case Else
                    ' Action codes not listed above do nothing and report False.
                    Return False
            End Select
        End Function ' PerformKeyActionHelper

#End Region ' PerformAction

#Region "EnsureVisible"

        ''' <summary>
        ''' Scrolls the specified month into view.
        ''' </summary>
        ''' <param name="month">Month to scroll into view.</param>
        Public Overridable Sub EnsureVisible(ByVal month As Month)
            ' Delegates to the base; CalendarInfoChanged also calls this when a new active day has
            ' no visible element.
            MyBase.InternalEnsureVisible(month)
        End Sub ' EnsureVisible

#End Region ' EnsureVisible

#Region "GetMonthFromPoint"

        ''' <summary>
        ''' Returns the month displayed at the specified point.
        ''' </summary>
        ''' <param name="x">X coordinate relative to the control.</param>
        ''' <param name="y">Y coordinate relative to the control.</param>
        ''' <returns>Month instance or null if coordinates are outside the visible months.</returns>
        ''' <seealso cref="VisibleMonth.Month"/>
        ''' <seealso cref="ControlUIElementBase.ElementFromPoint"/>
        Public Function GetMonthFromPoint(ByVal x As Integer, ByVal y As Integer) As VisibleMonth
            ' Wraps the coordinates and uses the Point overload.
            Return Me.GetMonthFromPoint(New Point(x, y))
        End Function ' GetMonthFromPoint

        ''' <summary>
        ''' Returns the month displayed at the specified point.
        ''' </summary>
        ''' <param name="point">Point relative to the control.</param>
        ''' <returns>Month instance or null if point is outside the visible months.</returns>
        ''' <seealso cref="VisibleMonth.Month"/>
        ''' <seealso cref="ControlUIElementBase.ElementFromPoint"/>
        Public Function GetMonthFromPoint(ByVal point As Point) As VisibleMonth
            Dim retVal As VisibleMonth = Nothing

            ' ElementFromPoint returns Nothing outside every element, which leaves the result
            ' Nothing.
            Dim element As UIElement = Me.ControlUIElement.ElementFromPoint(point)
            If Not element Is Nothing Then
                ' The VisibleMonth context is looked up from the element that was hit; elements
                ' without one, such as areas outside the months, return Nothing.
                Dim item As Object = element.GetContext(GetType(VisibleMonth), True)
                If TypeOf item Is VisibleMonth Then
                    retVal = CType(item, VisibleMonth)
                End If
            End If

            Return retVal
        End Function ' GetMonthFromPoint 

#End Region ' GetMonthFromPoint

#End Region ' Methods 

#Region "Base Class Overrides"

#Region "OnEndInit"

        ''' <summary>
        ''' Overriden. Called when this control has reached the end of its initialization.
        ''' </summary>
        Protected Overrides Sub OnEndInit()
            ' call the base first.
            MyBase.OnEndInit()

            ' adjust the size if necessary
            If Me.ResizeMode = ResizeMode.SizeToCalendar Then
                ' SetBoundsCore skips the month snapping while initializing, so in SizeToCalendar
                ' mode the size is adjusted once initialization has ended.
                Me.AdjustSizeIfPossible()
            End If
        End Sub ' OnEndInit

#End Region ' OnEndInit

#End Region ' Base Class Overrides

#Region "Events"

#Region "Event Declarations"

#Region "BeforeDisplayDayToolTip"

        ''' <summary>
        ''' Occurs before displaying a day tooltip allowing for custom text to be specified.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_BeforeDisplayDayToolTip")> _
        Public Event BeforeDisplayDayToolTip As BeforeDisplayDayToolTipEventHandler

#End Region ' BeforeDisplayDayToolTip

#Region "BeforeMonthScroll"

        ''' <summary>
        ''' Occurs before scrolling the months.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> Changing the <see cref="DateRangeScrollCount"/> property from this
        ''' event will have no effect on the current scrolling operation. Since this event is fired before
        ''' the scroll count is used, changing the scroll count from this event will be taken into consideration 
        ''' in subsequent scroll operations.</p>
        ''' </remarks>
        ''' <seealso cref="BeforeMonthScrollEventArgs"/>
        ''' <seealso cref="DateRangeScrollCount"/>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_BeforeMonthScroll")> _
        Public Event BeforeMonthScroll As BeforeMonthScrollEventHandler

#End Region ' BeforeMonthScroll

#Region "AfterMonthScroll"

        ''' <summary>
        ''' Occurs after scrolling the months.
        ''' </summary>
        ''' <seealso cref="BeforeMonthScrollEventArgs"/>
        ''' <seealso cref="DateRangeScrollCount"/>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_AfterMonthScroll")> _
        Public Event AfterMonthScroll As EventHandler

#End Region ' AfterMonthScroll

#Region "VisibleMonthsChanged"

        ''' <summary>
        ''' Occurs when the number of visible months is changed.
        ''' </summary>
        ''' <seealso cref="VisibleMonths"/>
        ''' <seealso cref="VisibleMonth"/>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_VisibleMonthsChanged")> _
        Public Event VisibleMonthsChanged As EventHandler

#End Region ' VisibleMonthsChanged

#Region "BeforeDisplayMonthPopup"

        ''' <summary>
        ''' Occurs before displaying the month popup.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_BeforeDisplayMonthPopup")> _
        Public Event BeforeDisplayMonthPopup As BeforeDisplayMonthPopupEventHandler

#End Region ' BeforeDisplayMonthPopup 

#Region "AfterDisplayMonthPopup"

        ' ----------------------------------------------------------------------------------
        ''' <summary>
        ''' Occurs after displaying the month popup.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_AfterDisplayMonthPopup")> _
        Public Event AfterDisplayMonthPopup As AfterDisplayMonthPopupEventHandler

#End Region ' AfterDisplayMonthPopup

#Region "BeforeDisplayContextMenu"
        ''' <summary>
        ''' Occurs before displaying a context menu typically in response to pressing the 
        ''' appropriate windows key or a right mouse button.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_BeforeDisplayContextMenu"), _
         Obsolete("This event is no longer being invoked and will be removed in a future version of control.")> _
        Public Event BeforeDisplayContextMenu As CancelableUIElementEventHandler

#End Region ' BeforeDisplayContextMenu

#Region "AfterDisplayContextMenu"

        ' -------------------------------------------------------------------------------
        ''' <summary>
        ''' Occurs after displaying a context menu typically in response to pressing the 
        ''' appropriate windows key or a right mouse button.
        ''' </summary>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_AfterDisplayContextMenu"), _
             Obsolete("This event is no longer being invoked and will be removed in a future version of control.")> _
        Public Event AfterDisplayContextMenu As UIElementEventHandler

#End Region ' AfterDisplayContextMenu

#Region "AfterPerformAction"
        ' ----------------------------------------------------------------------------------
        ''' <summary> 
        ''' Occurs after performing a specific action.
        ''' </summary> 
        <LocalizedDescription("LD_UltraMonthViewMulti_E_AfterPerformAction")> _
        Public Event AfterPerformAction As AfterMonthViewMultiPerformActionEventHandler

#End Region ' AfterPerformAction

#Region "BeforePerformAction"

        ' ----------------------------------------------------------------------------------
        ''' <summary> 
        ''' Occurs just before performing a specific action. The providers default action 
        ''' will NOT be performed if the developer cancels the event.
        ''' </summary> 
        ''' <remarks>
        ''' <p class="body">Occurs just before performing a specific action. The providers 
        ''' default action will not be performed if the developer cancels the event.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraMonthViewMulti_E_BeforePerformAction")> _
        Public Event BeforePerformAction As BeforeMonthViewMultiPerformActionEventHandler

#End Region ' BeforePerformAction

#End Region ' Event Declarations

#Region "Event Invocation Methods"

#Region "BeforeDisplayDayToolTip"

        ' ----------------------------------------------------------------------------------
        ''' <summary>
        ''' Invokes the BeforeDisplayDayToolTip event providing a way to change the text to be 
        ''' displayed in the tooltip.
        ''' </summary>
        ''' <param name="e">Additional event data.</param>
        Protected Overrides Sub OnBeforeDisplayDayToolTip(ByVal e As DayToolTipEventArgs)
            ' don't fire the event if no one is listening
            If Me.BeforeDisplayDayToolTipEvent Is Nothing Then Return

            ' Common pattern for the event methods: return when no handler is attached, return
            ' when EventManager says the event may not fire, otherwise raise it between an
            ' in-progress increment and a decrement in Finally.
            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.BeforeDisplayDayToolTip) Then Return

            ' Incremented only once the event is known to fire, so the count tracks events
            ' actually being raised.
            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.BeforeDisplayDayToolTip)
            Try
                RaiseEvent BeforeDisplayDayToolTip(Me, e)
            Finally
                ' Done in Finally so an exception thrown by a handler does not leave the event
                ' counted as in progress.
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.BeforeDisplayDayToolTip)
            End Try
        End Sub ' OnBeforeDisplayDayToolTip 

#End Region ' BeforeDisplayDayToolTip

#Region "BeforeMonthScroll"

        ' ----------------------------------------------------------------------------------
        Protected Overrides Sub OnBeforeMonthScroll(ByVal e As BeforeMonthScrollEventArgs)
            ' don't fire the event if no one is listening
            If Me.BeforeMonthScrollEvent Is Nothing Then Return

            ' Follows the same gate as the other events; per the event's documentation, a scroll
            ' count changed here takes effect only on later scrolls.
            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.BeforeMonthScroll) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.BeforeMonthScroll)
            Try
                RaiseEvent BeforeMonthScroll(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.BeforeMonthScroll)
            End Try
        End Sub ' OnBeforeMonthScroll

#End Region ' BeforeMonthScroll

#Region "AfterMonthScroll"

        ' ----------------------------------------------------------------------------------
        Protected Overrides Sub OnAfterMonthScroll(ByVal e As EventArgs)
            ' don't fire the event if no one is listening
            If Me.AfterMonthScrollEvent Is Nothing Then Return

            ' Same gate and in-progress bookkeeping as the other event methods.
            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.AfterMonthScroll) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.AfterMonthScroll)
            Try
                RaiseEvent AfterMonthScroll(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.AfterMonthScroll)
            End Try
        End Sub ' OnAfterMonthScroll

#End Region ' AfterMonthScroll

#Region "VisibleMonthsChanged"

        Protected Overrides Sub OnVisibleMonthsChanged(ByVal e As System.EventArgs)
            ' Unlike the other events, this one is also suppressed until the control has been
            ' created, so visible-month changes during setup raise nothing.
            If Not Me.Created OrElse Me.VisibleMonthsChangedEvent Is Nothing Then
                Return
            End If

            ' Same EventManager gate and counter as the other events.
            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.VisibleMonthsChanged) Then
                Return
            End If

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.VisibleMonthsChanged)
            Try
                RaiseEvent VisibleMonthsChanged(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.VisibleMonthsChanged)
            End Try
        End Sub

#End Region ' VisibleMonthsChanged

#Region "BeforeDisplayMonthPopup"

        ' ----------------------------------------------------------------------------------
        Protected Overrides Sub OnBeforeDisplayMonthPopup(ByVal e As BeforeDisplayMonthPopupEventArgs)
            ' don't fire the event if no one is listening
            If Me.BeforeDisplayMonthPopupEvent Is Nothing Then Return

            ' Same gate and in-progress bookkeeping as the other event methods.
            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.BeforeDisplayMonthPopup) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.BeforeDisplayMonthPopup)
            Try
                RaiseEvent BeforeDisplayMonthPopup(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.BeforeDisplayMonthPopup)
            End Try
        End Sub ' OnBeforeDisplayMonthPopup

#End Region ' BeforeDisplayMonthPopup

#Region "AfterDisplayMonthPopup"

        ' ----------------------------------------------------------------------------------
        Protected Overrides Sub OnAfterDisplayMonthPopup(ByVal e As AfterDisplayMonthPopupEventArgs)
            ' don't fire the event if no one is listening
            If Me.AfterDisplayMonthPopupEvent Is Nothing Then Return

            ' Same gate and in-progress bookkeeping as the other event methods.
            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.AfterDisplayMonthPopup) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.AfterDisplayMonthPopup)
            Try
                RaiseEvent AfterDisplayMonthPopup(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.AfterDisplayMonthPopup)
            End Try
        End Sub ' OnAfterDisplayMonthPopup

#End Region ' AfterDisplayMonthPopup

#Region "BeforeDisplayContextMenu"

        ' ----------------------------------------------------------------------------------
        <Obsolete("The Before and AfterDisplayContextMenu events are no longer being invoked and will be removed in a future version of control.")> _
        Protected Overridable Sub OnBeforeDisplayContextMenu(ByVal e As CancelableUIElementEventArgs)
            ' Marked obsolete, but still follows the same gate and bookkeeping as the other event
            ' methods.
            If Me.BeforeDisplayContextMenuEvent Is Nothing Then Return

            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.BeforeDisplayContextMenu) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.BeforeDisplayContextMenu)
            Try
                RaiseEvent BeforeDisplayContextMenu(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.BeforeDisplayContextMenu)
            End Try
        End Sub ' OnBeforeDisplayContextMenu

#End Region ' BeforeDisplayContextMenu

#Region "AfterDisplayContextMenu"

        ' ----------------------------------------------------------------------------------
        <Obsolete("The Before and AfterDisplayContextMenu events are no longer being invoked and will be removed in a future version of control.")> _
        Protected Overridable Sub OnAfterDisplayContextMenu(ByVal e As UIElementEventArgs)
            ' Marked obsolete, but still follows the same gate and bookkeeping as the other event
            ' methods.
            If Me.AfterDisplayContextMenuEvent Is Nothing Then Return

            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.AfterDisplayContextMenu) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.AfterDisplayContextMenu)
            Try
                RaiseEvent AfterDisplayContextMenu(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.AfterDisplayContextMenu)
            End Try
        End Sub ' OnAfterDisplayContextMenu

#End Region ' AfterDisplayContextMenu

#Region "AfterPerformAction"
        ' ----------------------------------------------------------------------------------
        ''' <summary>
        ''' Fires the AfterPerformAction event. 
        ''' </summary>
        ''' <param name="e">Additional event data.</param>
        Protected Overridable Sub OnAfterPerformAction(ByVal e As AfterMonthViewMultiPerformActionEventArgs)
            ' Unlike the other event methods, a Nothing argument throws even when no handler is
            ' attached, because this check runs first.
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            End If

            ' Returns quietly when no handler is attached.
            If Me.AfterPerformActionEvent Is Nothing Then Return

            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.AfterPerformAction) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.AfterPerformAction)
            Try
                RaiseEvent AfterPerformAction(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.AfterPerformAction)
            End Try
        End Sub ' OnAfterPerformAction
#End Region ' AfterPerformAction

#Region "BeforePerformAction"

        ' ----------------------------------------------------------------------------------
        ''' <summary>
        ''' Fires the BeforePerformAction event.
        ''' </summary>
        ''' <param name="e">Additional event data.</param>
        Protected Overridable Sub OnBeforePerformAction(ByVal e As BeforeMonthViewMultiPerformActionEventArgs)
            ' A Nothing argument throws before any handler check, as in OnAfterPerformAction.
            If e Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            End If

            If Me.BeforePerformActionEvent Is Nothing Then Return

            If Not Me.EventManager.CanFireEvent(MonthViewMultiEventIds.BeforePerformAction) Then Return

            Me.EventManager.IncrementInProgress(MonthViewMultiEventIds.BeforePerformAction)
            Try
                ' Handlers may set Cancel on these arguments; PerformKeyAction reads it right
                ' after this method returns.
                RaiseEvent BeforePerformAction(Me, e)
            Finally
                Me.EventManager.DecrementInProgress(MonthViewMultiEventIds.BeforePerformAction)
            End Try

        End Sub ' OnBeforePerformAction

#End Region ' BeforePerformAction 

#End Region ' Event Invocation Methods

#Region "UIElement Invocation Method"

#Region "IsInputKey"

        ' ----------------------------------------------------------------------------------
        ''' <summary>
        ''' Overridden. Determines if a specific key is used by this control.
        ''' </summary>
        ''' <param name="keyData">Key information</param>
        ''' <returns>Boolean flag indicating whether the indicated key is used by the control.</returns>
        ''' <remarks>
        ''' <p class="note"><b>Note:</b> This method will always return true when the keydown is 
        ''' tab, arrow and escape keys, regardless of the keydown key mappings.</p>
        ''' </remarks>
        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            ' If it is the tab, arrows or escape key let the control
            ' process it otherwise we lose control of our own
            ' arrow key/tab actions
            If ((keyData And Keys.KeyCode) = Keys.Right) OrElse _
               ((keyData And Keys.KeyCode) = Keys.Left) OrElse _
               ((keyData And Keys.KeyCode) = Keys.Up) OrElse _
               ((keyData And Keys.KeyCode) = Keys.Down) OrElse _
               ((keyData And Keys.KeyCode) = Keys.Escape) OrElse _
               ((keyData And Keys.KeyCode) = Keys.Tab) Then

                ' The key code is masked off the modifiers first, so combinations such as
                ' Shift+Tab or Ctrl+Right also count. Returning True makes WinForms deliver these
                ' keys to the control rather than using them for dialog navigation.
                Return True
            End If

            ' Every other key is left to the base decision.
            Return MyBase.IsInputKey(keyData)
        End Function ' IsInputKey 

#End Region ' IsInputKey

#End Region ' UIElement Invocation Method

#Region "Base Class Overrides"

#Region "SetBoundsCore"

        ''' <summary>
        ''' Overridden. Invoked when the position of control changes.
        ''' </summary>
        ''' <param name="x">specifies new left position of the control bounds.</param>
        ''' <param name="y">specifies new top position of the control bounds.</param>
        ''' <param name="width">specifies new width of the control bounds.</param>
        ''' <param name="height">specifies new height of the control bounds.</param>
        ''' <param name="specified">Specifies which component values should be applied as the bounds of the control are set.</param>
        ''' <remarks>
        ''' <seealso cref="ResizeMode"/>
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Overrides Sub SetBoundsCore( _
            ByVal x As Integer, _
            ByVal y As Integer, _
            ByVal width As Integer, _
            ByVal height As Integer, _
            ByVal specified As BoundsSpecified _
            )
            ' If the control sizes to the calendar then adjust the
            ' month dimensions to the new bounds.
            ' Don't handle changes during the initialization phase though
            If Not Me.IsInitializing AndAlso Me.ResizeMode = ResizeMode.SizeToCalendar Then
                ' Applies when the width, the height, or nothing specific (None) is being set; a
                ' change of location alone keeps the requested bounds unchanged.
                If (specified And (BoundsSpecified.Width Or BoundsSpecified.Height)) = (BoundsSpecified.Width Or BoundsSpecified.Height) OrElse _
                     (specified And BoundsSpecified.Width) = BoundsSpecified.Width OrElse _
                     (specified And BoundsSpecified.Height) = BoundsSpecified.Height OrElse _
                     specified = Nothing Then

                    ' Before the control has been created, metrics are marked changed first so the
                    ' measurements below are taken fresh.
                    If Not Me.Created Then
                        Me.MetricsChanged()
                    End If

                    ' Determine the maximum size that will fit in our bounds
                    Dim maxMonthWidth As Integer
                    ' GetMaxMonthSize returns, as columns and rows, how many months fit into the
                    ' requested width and height.
                    Dim maxMonthHeight As Integer

                    Me.MonthSizeInfo.GetMaxMonthSize(width, height, _
                        maxMonthWidth, maxMonthHeight)

                    ' Make sure we never resize to 0 for the MonthDimensions.
                    Dim maxMonthSize As New Size( _
                        Math.Max(maxMonthWidth, 1), _
                        Math.Max(maxMonthHeight, 1))

                    ' md holds the current columns (Width) and rows (Height) of months, measured
                    ' below at their control size.
                    Dim md As Size = Me.MonthDimensionsResolved

                    ' By default the month dimensions follow the new bounds
                    Dim resizeToMonths As Boolean = True

                    ' check to see if now we can fit more months in this area
                    Dim ctrlSize As Size = Me.GetControlSize(md.Width, md.Height)

                    ' Positive deltas mean the current month layout is larger than the requested
                    ' size.
                    Dim widthDelta As Integer = ctrlSize.Width - width
                    Dim heightDelta As Integer = ctrlSize.Height - height

                    ' In design mode, keep the current size when the requested size is just slightly too small
                    If Me.DesignMode Then
                        ' In design mode a request falling short by 1 to 10 pixels keeps the
                        ' current layout. Example: the current layout needs 300 wide and 295 is
                        ' requested, delta 5: size stays. If 280 is requested, delta 20: months
                        ' are refitted. The height is tested only when the width delta is outside
                        ' that range.
                        If 10 >= widthDelta AndAlso 0 < widthDelta Then
                            resizeToMonths = False
                        ElseIf 10 >= heightDelta AndAlso 0 < heightDelta Then
                            resizeToMonths = False
                        End If
                    End If

                    ' Refitting: month dimensions become the largest grid that fits, with at least
                    ' one column and one row, and the bounds are replaced by the size that shows
                    ' exactly those months.
                    If resizeToMonths Then
                        ' Reset the month dimensions so that it allows us to resize
                        ' to a different month size.  
                        Me.ResetMonthDimensions(maxMonthSize)

                        ' Remeasured after the dimensions change, so SizeToShowAllMonths reflects
                        ' the new grid.
                        Me.MetricsChanged()

                        Dim monthSize As Size = Me.MonthSizeInfo.SizeToShowAllMonths
                        width = monthSize.Width
                        height = monthSize.Height

                    Else
                        ' Keeping the layout means the requested width and height are discarded in
                        ' favor of the current size.
                        width = Me.Size.Width
                        height = Me.Size.Height
                    End If
                End If
            End If

            ' The base applies the bounds, possibly replaced above; x, y and specified pass
            ' through unchanged.
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub

#End Region ' SetBoundsCore

#Region "Virtual Method Overrides"

        ''' <summary>
        ''' A new control font changes month sizes, so the control remeasures and resizes after the
        ''' base has applied the font.
        ''' </summary>
        Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
            MyBase.OnFontChanged(e)

            ' The month sizes need to be recalculated if the control font changes.
            Me.MetricsChanged()
            Me.AdjustSizeIfPossible()
        End Sub

        Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
            ' Cleared before painting, matching the selection-change logic in CalendarInfoChanged,
            ' which calls Update only while this flag is set.
            paintPending = False
            MyBase.OnPaint(pe)

            ' only notify accessibility clients when the repaint occurs
            If Me.AccessibilityNotifyReorder Then
                ' A pending reorder notice is sent to accessibility clients only once a repaint
                ' happens, and the flag is cleared so it is sent once.
                Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Reorder, -1)
                Me.AccessibilityNotifyReorder = False
            End If
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)

            ' Every resize marks metrics changed; through the override, the visible months are
            ' rebuilt if the resolved month dimensions differ, otherwise the control is repainted.
            Me.MetricsChanged()
        End Sub

        ''' <summary>
        ''' Hidden from the property grid and from code completion; reads and writes pass straight
        ''' through to the base Text.
        ''' </summary>
        <Browsable(False), _
        EditorBrowsable(EditorBrowsableState.Never)> _
        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
            End Set
        End Property

        ' Dirty the control when RightToLeft changes
        Protected Overrides Sub OnRightToLeftChanged(ByVal e As EventArgs)
            MyBase.OnRightToLeftChanged(e)

            ' Right-to-left changes the element arrangement, so the child elements are laid out
            ' again.
            Me.ControlUIElement.DirtyChildElements()
        End Sub

        Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
            ' Each wheel event scrolls once, whatever its magnitude: a negative Delta, such as
            ' -120 when the wheel turns toward the user, uses ScrollButton.Left, and any other
            ' Delta uses ScrollButton.Right.
            Me.ScrollMonths(If(e.Delta < 0, System.Windows.Forms.ScrollButton.Left, System.Windows.Forms.ScrollButton.Right))

            MyBase.OnMouseWheel(e)
        End Sub

#End Region ' Virtual Method Overrides

#End Region ' Base Class Overrides

#Region "Accessibility"

        ''' <summary>
        ''' Overridden. Notifies accessibility clients of the focus change.
        ''' </summary>
        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            ' Besides the base focus handling, accessibility clients are told the control itself
            ' now has focus.
            MyBase.OnGotFocus(e)

            ' notify accessibility clients
            Me.AccessibilityNotifyClientsInternal(AccessibleEvents.Focus, 0)
        End Sub


        ' ----------------------------------------------------------------------------------
        Protected Class MonthViewMultiAccessibleObject
            Inherits UltraControlBase.UltraControlAccessibleObject

            ' ----------------------------------------------------------------------------------
            Private monthViewMultiValue As UltraMonthViewMulti

            ' ----------------------------------------------------------------------------------
            Public Sub New(ByVal monthViewMulti As UltraMonthViewMulti)
                ' Keeps a typed reference to the control so every member below can read its
                ' visible months, scroll buttons and active day.
                MyBase.New(monthViewMulti)

                Me.monthViewMultiValue = monthViewMulti
            End Sub ' New

            ' ----------------------------------------------------------------------------------
            Public Overrides ReadOnly Property Bounds() As Rectangle
                Get
                    ' Returns the base bounds unchanged; State marks the object offscreen when
                    ' these bounds are empty.
                    Return MyBase.Bounds
                End Get
            End Property ' Bounds 

            ' ----------------------------------------------------------------------------------
            Public Overrides Function GetChild(ByVal index As Integer) As AccessibleObject
                ' Child layout: index 0 is the active day (or this object when the control is
                ' focused); with scroll buttons, index 1 is the left button and the last index the
                ' right button, with months between them. Example: three months with buttons gives
                ' six children, so indices 2 to 4 map to months 0 to 2.
                Dim childCount As Integer = Me.GetChildCount()

                If index < 0 OrElse index >= childCount Then
                    Return Nothing
                End If

                ' If the index is 0, then just return the active day or the control.
                ' We do not need to account for the monthpopup since it appears over the control
                ' and otherwise we need to make sure we account for the other child objects.
                '
                If index = 0 Then
                    Dim child As AccessibleObject = Nothing

                    ' May be Nothing when there is no active day object; a focused control then
                    ' exposes itself in this slot.
                    child = Me.MonthViewMulti.ActiveDayAccessibleObject

                    If child Is Nothing AndAlso Me.MonthViewMulti.Focused Then
                        child = Me
                    End If

                    Return child
                End If


                ' Without scroll buttons, months start at index 1, so index 1 to the last index
                ' map to months 0 onward.
                If Me.MonthViewMulti.ScrollButtonsVisible Then
                    ' If button's are visible the first child is the left scroll button
                    If index = 1 Then
                        Return Me.MonthViewMulti.LeftMonthScrollButtonAccessibleObject
                    End If

                    ' ..and the last is the right scroll button.
                    If index = childCount - 1 Then
                        Return Me.MonthViewMulti.RightMonthScrollButtonAccessibleObject
                    End If

                    ' Lower the index since we've returned the button if we're interested in it
                    index -= 2
                Else
                    index -= 1
                End If

                ' An index beyond the visible months, which the earlier range check already
                ' excludes, would return Nothing here.
                Dim visibleMonthCount As Integer = Me.MonthViewMulti.VisibleMonths.Count

                If index < visibleMonthCount Then
                    Dim visibleMonthItem As VisibleMonth = Me.MonthViewMulti.VisibleMonths(index)

                    If Not visibleMonthItem Is Nothing Then
                        Return visibleMonthItem.AccessibilityObject
                    End If
                End If

                Return Nothing
            End Function

            ' ----------------------------------------------------------------------------------
            Public Overrides Function GetChildCount() As Integer

                ' include the number visible months and the scroll buttons (and the activeday)
                Dim childCount As Integer = Me.MonthViewMulti.VisibleMonths.Count + _
                            (If(Me.MonthViewMulti.ScrollButtonsVisible, 2, 0)) + 1

                ' The count is visible months plus two when the scroll buttons are shown, plus one
                ' for the active-day slot, which is counted even when that slot holds Nothing.
                Return childCount
            End Function ' GetChildCount()

            ' ----------------------------------------------------------------------------------
            Public Overrides Function GetFocused() As AccessibleObject
                Dim child As AccessibleObject = Nothing

                ' Focus on the control reports this object itself; otherwise the selected child,
                ' the active day, is reported as focused.
                If Me.MonthViewMulti.Focused Then
                    child = Me
                Else
                    child = Me.GetSelected()
                End If

                Return child
            End Function 'GetFocused

            ' ----------------------------------------------------------------------------------
            Public Overrides Function GetSelected() As AccessibleObject
                Dim child As AccessibleObject = Nothing
                Dim info As UltraCalendarInfo = Me.MonthViewMulti.CalendarInfo

                If info Is Nothing Then
                    Return Nothing
                End If

                ' Only an active day whose element exists and is fully visible is reported; a
                ' partly hidden or undisplayed active day yields Nothing.
                If info.ActiveDay IsNot Nothing Then
                    Dim activeDayElement As DayUIElement = TryCast(Me.MonthViewMulti.controlUIElementValue.GetDescendant( _
                        GetType(DayUIElement), info.ActiveDay), DayUIElement)

                    If Not activeDayElement Is Nothing AndAlso activeDayElement.IsFullyVisible Then
                        child = activeDayElement.AccessibilityInstance
                    End If
                End If

                Return child
            End Function 'GetSelected

            ' ----------------------------------------------------------------------------------
            Public Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer) As AccessibleObject
                ' check to see if the point is over the normal children ( month, arrow, etc )
                ' and if it is use the default hit test behavior since it will check if it is over the
                ' MonthPopup
                Dim child As AccessibleObject = MyBase.HitTest(x, y)
                ' Any result other than this object itself, such as the month popup, is returned
                ' as is; only when the base lands on the control itself are the element trees
                ' consulted.
                If Not child Is Me Then
                    Return child
                End If

                ' see if the point is over one of the elements
                Dim uie As UIElement = Me.MonthViewMulti.UIElement

                ' if the UIElement is null then return Nothing
                If uie Is Nothing Then
                    Return Nothing
                End If

                ' Lets the element tree find the accessible object for the element under the
                ' point.
                Return uie.HitTest(x, y)
            End Function

            ' ----------------------------------------------------------------------------------
            Public Overrides Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
                ' when navigating to the first child, go to the child at index 1.
                If navdir = AccessibleNavigation.FirstChild Then
                    ' The first child is taken to be index 1, skipping the active-day slot at
                    ' index 0; every other direction uses the base navigation.
                    Return Me.GetChild(1)
                End If

                Return MyBase.Navigate(navdir)
            End Function

            ' ----------------------------------------------------------------------------------
            Public Overrides ReadOnly Property Role() As AccessibleRole
                Get
                    ' A role set explicitly on the control wins; otherwise the control reports
                    ' itself as a table.
                    If Me.monthViewMultiValue.AccessibleRole <> AccessibleRole.Default Then
                        Return MyBase.Role
                    End If

                    Return AccessibleRole.Table
                End Get
            End Property ' Role

            ' ----------------------------------------------------------------------------------
            Public Overrides ReadOnly Property State() As AccessibleStates
                Get
                    ' Disabled gives Unavailable only; enabled and visible adds Focusable when
                    ' focus is allowed and possible, plus Focused when it has focus; enabled but
                    ' hidden gives Invisible.
                    Dim accState As AccessibleStates = AccessibleStates.None
                    Dim monthView As UltraMonthViewMulti = Me.MonthViewMulti

                    If Not monthView.Enabled Then
                        accState = accState Or AccessibleStates.Unavailable
                    Else
                        If monthView.Visible Then
                            If monthView.AllowFocus AndAlso monthView.CanFocus Then
                                accState = accState Or AccessibleStates.Focusable
                            End If

                            If monthView.Focused Then
                                accState = accState Or AccessibleStates.Focused
                            End If
                        Else
                            accState = accState Or AccessibleStates.Invisible
                        End If
                    End If

                    ' Empty bounds add Offscreen on top of whatever state was computed above.
                    If Me.Bounds.IsEmpty Then
                        accState = accState Or AccessibleStates.Offscreen
                    End If

                    Return accState
                End Get
            End Property ' State

            ' ----------------------------------------------------------------------------------
            Public Overrides Property Name() As String
                Get
                    Dim baseName As String = MyBase.Name

                    ' When the base provides no name, the control's Name is used as the accessible
                    ' name.
                    If baseName Is Nothing Then
                        Return Me.MonthViewMulti.Name
                    End If

                    Return baseName
                End Get
                Set(ByVal value As String)
                    MyBase.Name = value
                End Set
            End Property ' Name

            ' ----------------------------------------------------------------------------------
            Friend ReadOnly Property MonthViewMulti() As UltraMonthViewMulti
                Get
                    ' Exposes the owning control to the other members of this class.
                    Return Me.monthViewMultiValue
                End Get
            End Property
        End Class

        Protected Overrides Function CreateAccessibilityInstance() As System.Windows.Forms.AccessibleObject
            ' WinForms asks for this object when accessibility clients first query the control;
            ' the nested class then supplies the children, state and role described above.
            Return New UltraMonthViewMulti.MonthViewMultiAccessibleObject(Me)
        End Function

#End Region ' Accessibility

#End Region ' Events

    End Class ' UltraMonthViewMulti 

#End Region ' Class UltraMonthViewMulti

End Namespace
