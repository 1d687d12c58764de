#Region "Imports"

Imports System
Imports System.Diagnostics

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinSchedule

Imports System.Text
Imports System.Text.RegularExpressions

Imports Infragistics.Shared
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.Design

#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "UltraDayView Class"
    ' 12/31/01 UWD16

    ' 2/27/02 BR07585
    ' Added group scrollbar to the client area. The user should now be able to 
    ' scroll groups that don't fit in view. Groups should maintain the same 
    ' width regardless of whether scrollbar is visible or not.
    ' Also implemented ShowOwnerHeader property on UltraDayView.


    ''' <summary>
    ''' A control for displaying a calendar showing a single day view.
    ''' </summary>
    <DesignerAttribute(GetType(Infragistics.Win.UltraWinSchedule.UltraDayViewDesigner)), DefaultEvent("BeforeTimeSlotSelectionChanged"), DefaultProperty("TimeSlotInterval"), ToolboxBitmap(GetType(UltraWinSchedule.UltraDayView))> _
    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Implements Infragistics.Shared.IUltraLicensedComponent, ISelectionManager, ISilentTextBoxOwner, IEmbeddableEditorOwner

#Region "Private Vars"

        Private debugging As Boolean = False

#Region "Compatibility"

        ' 8/11/04 UWM310 - Plug into ultralicensing
        ' 
        Private license As Infragistics.Shared.UltraLicense = Nothing


#End Region

        Private firstVisibleDaySelected As VisibleDay
        Private lastVisibleDaySelected As VisibleDay

        Private _groupScrollPosition As Integer
        Private _columnScrollPosition As Integer

        ' 7/25/06 - UWS406
        Private _activeOwner As Owner

        Private _inViewColumns As InViewColumnsCollection

        ' 10/6/06 - UWS496
        Private _preferredInViewColumnCount As Integer

        ' 1/18/07 - BR19537
        Private _preferredInViewGroupCount As Integer


        ' 2/12/04 UWS411
        '
        Private _preferredColumnWidth As Integer

        ' 6/1/04 UWS479
        ' 
        Private _minimumHeadingAreaHeight As Integer

        ''' <summary>
        ''' Being Shared and ReadOnly, this holds one value for every UltraDayView. Only a Shared
        ''' initializer or Shared constructor can set it.
        ''' </summary>
        Private Shared ReadOnly defaultShowEditorButtons As ShowEditorButtons

        Private mainElement As Infragistics.Win.UltraWinSchedule.DayView.UltraDayViewUIElement = Nothing
        Private _borderStyle As UIElementBorderStyle = UIElementBorderStyle.Default
        Private appearanceHolder As AppearanceHolder = Nothing
        Private allDayEventAreaAppearanceHolder As AppearanceHolder = Nothing
        Private editAppearanceHolder As AppearanceHolder = Nothing
        Private nonWorkingHourTimeSlotAppearanceHolder As AppearanceHolder = Nothing
        Private workingHourTimeSlotAppearanceHolder As AppearanceHolder = Nothing
        Private selectedVisibleDayAppearanceHolder As AppearanceHolder = Nothing
        Private selectedTimeSlotAppearanceHolder As AppearanceHolder = Nothing
        Private timeSlotDescriptorAppearanceHolder As AppearanceHolder = Nothing
        Private _idleTimeBarColor As System.Drawing.Color = System.Drawing.Color.White
        Private _timeSlots As TimeSlotsCollection = Nothing
        Private _firstVisibleTimeSlotIndex As Integer = 0
        Private _timeSlotInterval As TimeSlotInterval = Infragistics.Win.UltraWinSchedule.TimeSlotInterval.FifteenMinutes
        Private _timeSlotHeight As Integer = 0
        Private timeSlotHeightDirty As Boolean = True
        Private inTimeSlotHeight_get As Boolean = False
        Private _timeSlotDescriptorAreaMetrics As TimeSlotDescriptorAreaMetrics = Nothing
        Private dayHeaderHeightDirty As Boolean = True
        Private _visibleDays As VisibleDaysCollection = Nothing
        Private _selectedVisibleDays As VisibleDaysCollection = Nothing
        Private _timeSlotScrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo = Nothing
        Private _resetTimeSlotScrollBarMetrics As Boolean = True
        Private _resetColumnGroupScrollBarMetrics As Boolean = True
        Private _columnGroupScrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo = Nothing
        Private _calendarInfoChangedEventHandler As CalendarInfoChangedEventHandler = Nothing
        Private _calendarLookChangedEventHandler As CalendarLookChangedEventHandler = Nothing
        Private _reminderImage As System.Drawing.Image = Nothing
        Private _moreItemsUpImage As System.Drawing.Image = Nothing
        Private _moreItemsDownImage As System.Drawing.Image = Nothing
        Private _dragCursor As System.Windows.Forms.Cursor = Nothing
        Private _dragPlusCursor As System.Windows.Forms.Cursor = Nothing
        Private _showMoreItemsUpIndicator As Boolean = False
        Private _showMoreItemsDownIndicator As Boolean = False
        Private _autoAppointmentDialog As Boolean = True
        Private _autoAppointmentCreate As Boolean = False
        Private _autoCreatedAppointment As Appointment = Nothing
        Private _eventManager As DayViewEventManager = Nothing
        Private _allDayEventManager As AllDayEventManager = Nothing
        Private apptResizeData As AppointmentResizeData = Nothing
        Private _appointmentDragData As AppointmentDragData = Nothing
        Private timeSlotPivot As SelectableTimeSlot = Nothing
        Private lastTimeSlotSelectedViaDrag As SelectableTimeSlot = Nothing
        Private _selectedTimeSlotRange As SelectedTimeSlotRange = Nothing
        Private selectingTimeSlots As Boolean = False
        Private visibleDayPivot As VisibleDay = Nothing
        Private appointmentPivot As Appointment = Nothing
        Private holidayPivot As Holiday = Nothing
        Private selectAppointmentReceived As Boolean = False
        Private appointmentsWereDragged As Boolean = False
        Private _doubleClickReceived As Boolean = False
        Private _toolTip As ToolTip = Nothing
        Private _inPlaceApptEditManager As InPlaceApptEditManager = Nothing
        Private _keyActionMappings As UltraDayViewKeyActionMappings = Nothing
        Private selectedDaysChangeTriggeredInternally As Boolean = False
        Private _hideTimeSlotDescriptorArea As Boolean = False
        Private _scrollbarVisible As Boolean = True
        Private initializing As Boolean = False
        Private _minimumVisibleTimeSlots As Integer = 0
        Private isInitializingComponent As Boolean = False
        Private defaultEditor As EmbeddableEditorBase = Nothing
        Private _embeddableEditorOwner As UltraScheduleControlBaseEmbeddableEditorOwner = Nothing
        Friend editModeActivity As IEditableActivity = Nothing
        ''' <summary>
        ''' This is evaluated once, at construction, from the local clock. Nothing shown here moves
        ''' it forward when the date changes.
        ''' </summary>
        Friend childElementsPositioningDate As DateTime = DateTime.Today
        Friend activityEnteringEditMode As IEditableActivity = Nothing
        Private _appointmentEditor As EmbeddableEditorBase = Nothing
        Private _appointmentEditorControl As System.Windows.Forms.Control = Nothing
        Private appointmentEditorControlName As String = Nothing
        ''' <summary>
        ''' Shared fields are initialized before any instance is built, so this copy picks up
        ''' defaultShowEditorButtons as it stands when the first control is created.
        ''' </summary>
        Private _showEditorButtons As ShowEditorButtons = defaultShowEditorButtons
        Private isInBeforeExitEditMode As Boolean = False
        Private calculatedTimeSlotHeight As Integer = 0
        Private _additionalTimeZoneLabel As String = String.Empty
        Private _currentTimeZoneLabel As String = String.Empty
        Private _additionalTimeZoneVisible As Boolean = False
        Private _appointmentShadowVisible As DefaultableBoolean = DefaultableBoolean.Default
        Private _additionalTimeZoneUtcOffset As TimeSpan = TimeSpan.Zero
        Private currentTimeIndicatorTimer As System.Windows.Forms.Timer = Nothing
        Private _currentTimeIndicatorVisible As DefaultableBoolean = DefaultableBoolean.Default
        Private _dayTextFormat As String = String.Empty
        Private _dayHeaderHeightMinimum As Integer = 0
        Private _ownerHeaderHeight As Integer = 0
        Private ownerHeaderHeightVersion As Integer = 0
        Private _maximumVisibleDays As Integer = 0
        Private _timeSlotDescriptorLabelStyle As TimeSlotDescriptorLabelStyle = Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.Default
        Private _allowColumnResizing As DefaultableBoolean = DefaultableBoolean.Default
        Private _columnScrolling As DayViewColumnScrolling = DayViewColumnScrolling.Default
        Private _groupingStyle As DayViewGroupingStyle = DayViewGroupingStyle.NoGrouping
        Private _minimumColumnWidth As Integer = DefaultMinimumColumnWidth
        Private _showOwnerHeader As DefaultableBoolean = DefaultableBoolean.Default
        Private _needColumnGroupScrollbar As Boolean = False
        Private _minimumTimeSlotHeight As Integer = 0
        Private _showDayHeader As Boolean = True
        Friend allDayEventResizeInfo As Infragistics.Win.UltraWinSchedule.DayView.AllDayEventResizeInfo = Nothing
        Private _timeSlotsAdditionalTimeZone As TimeSlotsCollection = Nothing
        Private _scrollHandler As System.Windows.Forms.ScrollEventHandler = Nothing
        Private _scrollValueChangedHandler As System.EventHandler = Nothing

#End Region ' Private Vars

#Region "Constants"

        ''' <summary>
        ''' The _minimumColumnWidth initializer uses this value. Because a Const is fixed at compile
        ''' time, declaring it after that field is fine.
        ''' </summary>
        Private Const DefaultMinimumColumnWidth As Integer = 20

#End Region ' Constants

#Region "Constructor"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Try
                ' Only FileNotFoundException is swallowed here, and it leaves license as Nothing.
                ' Any other exception from validation propagates out of the constructor. TryCast
                ' also leaves license as Nothing when the returned license is not an UltraLicense.
                license = TryCast(LicenseManager.Validate(GetType(UltraDayView), Me), Infragistics.Shared.UltraLicense)
            Catch ex As System.IO.FileNotFoundException
            End Try

            ' AllPaintingInWmPaint together with UserPaint makes the control paint itself and
            ' ignore background-erase messages. This avoids a separate erase pass before each
            ' paint.
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            ' On every resize the whole client area is invalidated, not just the newly exposed
            ' part.
            Me.SetStyle(ControlStyles.ResizeRedraw, True)
            ' Windows Forms double buffering is off, so painting goes straight to the screen
            ' unless the drawing code buffers it itself.
            Me.SetStyle(ControlStyles.DoubleBuffer, False)
            ' StandardClick and StandardDoubleClick make the control raise Click and DoubleClick
            ' from its own mouse input.
            Me.SetStyle(ControlStyles.StandardClick, True)
            Me.SetStyle(ControlStyles.StandardDoubleClick, True)

            ' This is the only helper the constructor builds eagerly. The other manager fields are
            ' declared as Nothing.
            _allDayEventManager = New AllDayEventManager(Me)
        End Sub

#End Region ' Constructor

#Region "Events"

#Region "BeforeAppointmentEdited"

        ''' <summary>
        ''' Occurs before an appointment is edited (or added).
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeAppointmentEdited")> _
        Public Event BeforeAppointmentEdited As BeforeAppointmentEditedEventHandler

#End Region ' BeforeAppointmentEdited

#Region "AfterAppointmentEdited"

        ''' <summary>
        ''' Occurs after an appointment is edited (or added).
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The AfterAppointmentEdited event is fired when the user double-clicks an appointment, or when a new appointment has been added to the collection.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_E_AfterAppointmentEdited")> _
        Public Event AfterAppointmentEdited As AfterAppointmentEditedEventHandler

#End Region ' AfterAppointmentEdited

#Region "BeforeAppointmentsMoved"

        ''' <summary>
        ''' Occurs before one or more appointments are moved by the user (mouse drag).
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeAppointmentsMoved")> _
        Public Event BeforeAppointmentsMoved As BeforeAppointmentsMovedEventHandler

#End Region ' BeforeAppointmentsMoved

#Region "AfterAppointmentsMoved"

        ''' <summary>
        ''' Occurs after an appointment was moved.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_AfterAppointmentsMoved")> _
        Public Event AfterAppointmentsMoved As AfterAppointmentsMovedEventHandler

#End Region ' AfterAppointmentsMoved

#Region "BeforeAppointmentResized"

        ''' <summary>
        ''' Occurs before appointment is resized.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeAppointmentResized")> _
        Public Event BeforeAppointmentResized As BeforeAppointmentResizedEventHandler

#End Region ' BeforeAppointmentResized

#Region "AfterAppointmentResized"

        ''' <summary>
        ''' Occurs after an appointment is resized.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_AfterAppointmentResized")> _
        Public Event AfterAppointmentResized As AfterAppointmentResizedEventHandler

#End Region ' AfterAppointmentResized

#Region "BeforeTimeSlotSelectionChanged"

        ''' <summary>
        ''' Occurs before the selection is changed either in response by the user dragging or
        ''' programatically selecting time slots.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeTimeSlotSelectionChanged")> _
        Public Event BeforeTimeSlotSelectionChanged As BeforeTimeSlotSelectionChangedEventHandler

#End Region ' BeforeTimeSlotSelectionChanged

#Region "AfterTimeSlotSelectionChanged"

        ''' <summary>
        ''' Occurs after time slot selection has changed either by user action or programmatically.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_AfterTimeSlotSelectionChanged")> _
        Public Event AfterTimeSlotSelectionChanged As AfterTimeSlotSelectionChangedEventHandler

#End Region ' AfterTimeSlotSelectionChanged

#Region "BeforeToolTipAppointmentDisplayed"

        ''' <summary>
        ''' Occurs before an AppointmentToolTip is displayed.  This event provides an opportunity to cancel the ToolTip's display.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeAppointmentToolTipDisplayed")> _
        Public Event BeforeAppointmentToolTipDisplayed As BeforeAppointmentToolTipDisplayedEventHandler

#End Region ' BeforeToolTipAppointmentDisplayed

#Region "BeforeAppointmentDeleted"

        ''' <summary>
        ''' Occurs before appointment is deleted.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeAppointmentsDeleted")> _
        Public Event BeforeAppointmentsDeleted As BeforeAppointmentsDeletedEventHandler

#End Region ' BeforeAppointmentDeleted

#Region "AfterAppointmentDeleted"

        ''' <summary>
        ''' Occurs after the appointment is deleted from the UltraDayView control.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_AfterAppointmentsDeleted")> _
        Public Event AfterAppointmentsDeleted As AfterAppointmentsDeletedEventHandler

#End Region

#Region "BeforeScroll"

        ''' <summary>
        ''' Occurs before scrolling day area.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_BeforeScroll")> _
        Public Event BeforeScroll As BeforeDayViewScrollEventHandler

#End Region ' BeforeScroll

#Region "AfterScroll"

        ''' <summary>
        ''' Occurs after any kind of scrolling occurrs, either through programatic or visual scrolling.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_AfterScroll")> _
        Public Event AfterScroll As AfterDayViewScrollEventHandler

#End Region ' AfterScroll

#Region "InitializeVisibleDay"

        ''' <summary>
        ''' Occurs when a VisibleDay is initialized, such as when a new VisibleDay is added to the collection.
        ''' </summary>
        <LocalizedDescription("LD_UltraDayView_E_InitializeVisibleDay")> _
        Public Event InitializeVisibleDay As InitializeVisibleDayEventHandler

#End Region ' InitializeVisibleDay

        ' 7/25/06 - UWS406
#Region "BeforeActiveOwnerChanged"

        ''' <summary>
        ''' Occurs before the ActiveOwner is changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use the BeforeActiveOwnerChanged event to be notified immediately before the ActiveOwner is changed and to optionally cancel the ActiveOwner change if necessary.</p>
        ''' </remarks>
        <LocalizedDescription("LD_E_BeforeActiveOwnerChanged")> _
        Public Event BeforeActiveOwnerChanged As BeforeActiveOwnerChangedEventHandler

#End Region ' BeforeActiveOwnerChanged

#Region "AfterActiveOwnerChanged"

        ''' <summary>
        ''' Occurs when the ActiveOwner has changed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Use the AfteractiveOwnerChanged event to be notified immediately after the ActiveOwner has changed.</p>
        ''' </remarks>
        <LocalizedDescription("LD_E_AfterActiveOwnerChanged")> _
        Public Event AfterActiveOwnerChanged As AfterActiveOwnerChangedEventHandler

#End Region ' AfterActiveOwnerChanged

        ' 4/15/05 BR03430 BR03431
        ' Added the ability to drag appointments between views.
        ' Added AppointmentsDragComplete, BeforeDayViewPerformAction and AfterDayViewPerformAction
        ' events to notify about what was dragged and what actions are going to be perfromed upon 
        ' dropping. Users can examine those events and change some of the passed in arguments to
        ' affect the move or copy operation. Publicly exposed DayViewAction enum and PerformAction
        ' method.
        '
#Region "AfterPerformAction/BeforePerformAction"

        ' 4/16/05 - NAS 5.2 Unbound mode
        ' 
        ' ------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Occurs after an action such as appointment move or resize is performed.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">The AfterPerformAction event is fired after an action such as an appointment move or resize, 
        ''' either through user interaction or through the PerformAction method.</para>
        ''' <seealso cref="AppointmentsDragComplete"/>
        ''' <seealso cref="BeforeDayViewPerformAction"/>
        ''' <seealso cref="PerformAction"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_E_AfterPerformAction")> _
        Public Event AfterPerformAction As AfterDayViewPerformActionEventHandler

        ' ------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Occurs before an action such as appointment move or resize is performed.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The BeforePerformAction event is fired before an action such as an appointment move or resize, 
        ''' either through user interaction or through the PerformAction method.</p>
        ''' <seealso cref="AppointmentsDragComplete"/>
        ''' <seealso cref="AfterDayViewPerformAction"/>
        ''' <seealso cref="PerformAction"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_E_BeforePerformAction")> _
        Public Event BeforePerformAction As BeforeDayViewPerformActionEventHandler

#End Region

#Region "AppointmentsDragComplete"

        ' 4/16/05 - NAS 5.2 Unbound mode
        ' 
        ' ------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Occurs after all appointments are dragged by the user either moving or resizing the appointments.
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">The AppointmentsDragComplete is fired after the appointments are 
        ''' dragged by movement or resizing. Your code can provide custom logic in this event 
        ''' for canceling or adding on to the actions that are performed.</para>
        ''' <seealso cref="BeforeDayViewPerformAction"/>
        ''' <seealso cref="AfterDayViewPerformAction"/>
        ''' <seealso cref="PerformAction"/>
        ''' <seealso cref="DayViewPropertyCategory.SchedulingBehavior"/>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_E_AppointmentsDragComplete")> _
        Public Event AppointmentsDragComplete As AppointmentsDragCompleteEventHandler

#End Region ' AppointmentsDragComplete


#End Region ' Events

#Region "Properties"

        ' 7/31/04 UWM140
        ' 
        ' ---------------------------------------------------------------------------------
        <DesignOnly(True), _
         EditorBrowsable(EditorBrowsableState.Never), _
         LocalizedCategory("LC_Design"), _
         LocalizedDescription("LD_UltraDayView_P_About"), _
         ParenthesizePropertyName(True), _
         DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden), _
         Editor(GetType(Infragistics.Shared.AboutDialogEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public ReadOnly Property About() As Object
            Get
                ' The returned value is never meaningful. The property exists so the designer can
                ' open the about dialog through its editor. DesignOnly limits it to design time,
                ' and hidden serialization keeps it out of generated designer code.
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' This is a private, explicit implementation, so the license can be reached only through
        ''' IUltraLicensedComponent. It is Nothing when validation in the constructor threw
        ''' FileNotFoundException or returned something other than an UltraLicense.
        ''' </summary>
        Private ReadOnly Property Infragistics_Shared_IUltraLicensedComponent_License() As Infragistics.Shared.UltraLicense Implements Infragistics.Shared.IUltraLicensedComponent.License
            Get
                Return license
            End Get
        End Property

#End Region ' Properties

#Region "Methods"

#Region "OnAppointmentEdited"

        ' 6/3/02 UWD78
        ' Added BeforeAppointmentEdited event and the DayViewUserInterface property to
        ' UltraDayViewPropertyCategory to be able to control the user interface applied
        ' to a particular calendar's appointements.
        '
        ' 6/20/02
        ' Uncommented the AfterAppointmentEdited event and added the firing code.
        ' Also modified ScheduleEventManager class to add a way to get the number of pending
        ' 'Add'/'Edit' events.


        Protected Overridable Sub OnBeforeAppointmentEdited(ByVal e As CancelableAppointmentEventArgs)
            ' These methods are overridable so derived controls can act before or instead of the
            ' handlers. An override that does not call the base method stops the event from being
            ' raised. A null argument is rejected before raising, so handlers always receive one.
            ' RaiseEvent with no handlers attached does nothing.
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_V2_Exception_138"))
            RaiseEvent BeforeAppointmentEdited(Me, e)
        End Sub

        Protected Overridable Sub OnAfterAppointmentEdited(ByVal e As AppointmentEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_61"))
            RaiseEvent AfterAppointmentEdited(Me, e)
        End Sub

#End Region ' OnAppointmentEdited

#Region "OnAppointmentMoved"

        Protected Overridable Sub OnBeforeAppointmentsMoved(ByVal e As CancelableAppointmentsEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_62"))
            RaiseEvent BeforeAppointmentsMoved(Me, e)
        End Sub

        Protected Overridable Sub OnAfterAppointmentsMoved(ByVal e As AfterAppointmentsMovedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_63"))
            RaiseEvent AfterAppointmentsMoved(Me, e)
        End Sub

#End Region ' OnAppointmentMoved

#Region "OnAppointmentResized"

        Protected Overridable Sub OnBeforeAppointmentResized(ByVal e As BeforeAppointmentResizedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_64"))
            RaiseEvent BeforeAppointmentResized(Me, e)
        End Sub

        Protected Overridable Sub OnAfterAppointmentResized(ByVal e As AppointmentEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_65"))
            RaiseEvent AfterAppointmentResized(Me, e)
        End Sub

#End Region ' OnAppointmentResized

#Region "OnAppointmentSelectionChanged"

        ''' <summary>
        ''' Handlers receive the same args object the caller built, so a handler can change it
        ''' before the selection change goes ahead.
        ''' </summary>
        Protected Overridable Sub OnBeforeTimeSlotSelectionChanged(ByVal e As BeforeTimeSlotSelectionChangedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_66"))
            RaiseEvent BeforeTimeSlotSelectionChanged(Me, e)
        End Sub

        Protected Overridable Sub OnAfterTimeSlotSelectionChanged(ByVal e As System.EventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_67"))
            RaiseEvent AfterTimeSlotSelectionChanged(Me, e)
        End Sub

#End Region ' OnAppointmentSelectionChanged

#Region "OnToolTipAppointmentDisplayed"

        Protected Overridable Sub OnBeforeAppointmentToolTipDisplayed(ByVal e As BeforeAppointmentToolTipDisplayedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_68"))
            RaiseEvent BeforeAppointmentToolTipDisplayed(Me, e)
        End Sub

#End Region ' OnToolTipAppointmentDisplayed

#Region "OnAppointmentDeleted"

        ''' <summary>
        ''' As with the other Before events, handlers receive the caller's own args instance.
        ''' </summary>
        Protected Overridable Sub OnBeforeAppointmentsDeleted(ByVal e As BeforeAppointmentsDeletedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_69"))
            RaiseEvent BeforeAppointmentsDeleted(Me, e)
        End Sub

        Protected Overridable Sub OnAfterAppointmentsDeleted(ByVal e As System.EventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_70"))
            RaiseEvent AfterAppointmentsDeleted(Me, e)
        End Sub
#End Region ' OnAppointmentDeleted

#Region "OnScroll"

        ''' <summary>
        ''' Both scroll events and InitializeVisibleDay are raised only through FireEvent. The event
        ''' manager's CanFireEvent check therefore applies to them as well.
        ''' </summary>
        Protected Overridable Sub OnBeforeScroll(ByVal e As BeforeDayViewScrollEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_71"))
            RaiseEvent BeforeScroll(Me, e)
        End Sub

        Protected Overridable Sub OnAfterScroll(ByVal e As AfterDayViewScrollEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_72"))
            RaiseEvent AfterScroll(Me, e)
        End Sub

#End Region ' OnScroll

#Region "OnInitializeVisibleDay"

        Protected Overridable Sub OnInitializeVisibleDay(ByVal e As VisibleDayEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"), SR.GetString("LE_ArgumentNullException_72"))
            RaiseEvent InitializeVisibleDay(Me, e)
        End Sub

#End Region ' OnInitializeVisibleDay

        ' 7/25/06 - UWS406
#Region "OnActiveOwnerChanged"

        Protected Overridable Sub OnBeforeActiveOwnerChanged(ByVal e As BeforeActiveOwnerChangedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            RaiseEvent BeforeActiveOwnerChanged(Me, e)
        End Sub

        Protected Overridable Sub OnAfterActiveOwnerChanged(ByVal e As AfterActiveOwnerChangedEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            RaiseEvent AfterActiveOwnerChanged(Me, e)
        End Sub

#End Region ' OnActiveOwnerChanged

        ' 4/15/05 BR03430 BR03431
        ' Added the ability to drag appointments between views.
        ' Added AppointmentsDragComplete, BeforeDayViewPerformAction and AfterDayViewPerformAction
        ' events to notify about what was dragged and what actions are going to be perfromed upon 
        ' dropping. Users can examine those events and change some of the passed in arguments to
        ' affect the move or copy operation.


#Region "On***PerformAction, OnAppointmentsDragComplete"

#Region "OnBeforePerformAction/OnAfterPerformAction"

        ' ------------------------------------------------------------------------------------
        Protected Overridable Sub OnBeforePerformAction(ByVal e As BeforeDayViewPerformActionEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            RaiseEvent BeforePerformAction(Me, e)
        End Sub

        ' ------------------------------------------------------------------------------------
        Protected Overridable Sub OnAfterPerformAction(ByVal e As AfterDayViewPerformActionEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            RaiseEvent AfterPerformAction(Me, e)
        End Sub

#End Region

#Region "OnAppointmentsDragComplete"

        ' ------------------------------------------------------------------------------------
        Protected Overridable Sub OnAppointmentsDragComplete(ByVal e As AppointmentsDragCompleteEventArgs)
            If e Is Nothing Then Throw New System.ArgumentNullException(SR.GetString("LE_ArgumentNullException_59"))
            RaiseEvent AppointmentsDragComplete(Me, e)
        End Sub

#End Region


#End Region

#Region "FireEvent"

        ''' <summary>
        ''' Central dispatcher for the control's events. It checks with the event manager, counts
        ''' the id as in progress while handlers run, and passes e to the matching On* method.
        ''' Handlers receive this same e instance, so any changes they make to it are visible to the
        ''' caller once this returns.
        ''' </summary>
        Friend Sub FireEvent(ByVal id As DayViewEventIds, ByVal e As System.EventArgs)
            ' 10/14/02
            ' Check if the event can be fired or not.
            '
            If Not Me.EventManager.CanFireEvent(id) Then
                Return
            End If

            ' 7/3/02
            ' Added new ScheduleEventManager class.
            '
            If Not [Enum].IsDefined(GetType(DayViewEventIds), id) Then
                ' Debug.Assert acts only in debug builds. In a release build an undefined id
                ' returns silently without raising anything.
                Debug.Assert(False, "Invalid id passed in to UltraScheduleDataProvider's FireEvent")
                Return
            End If

            ' The count is raised only after both checks above pass, so their early returns leave
            ' it untouched and need no matching decrement.
            Me.EventManager.IncrementInProgress(id)

            Try
                ' An id that is defined but has no Case below raises nothing. It is still counted
                ' in and out as in progress.
                Select Case id
                    Case DayViewEventIds.BeforeAppointmentEdited
                        ' TryCast gives Nothing when e is not of the expected type. A mismatched
                        ' argument type therefore surfaces as ArgumentNullException from the On*
                        ' method, not as an InvalidCastException.
                        Me.OnBeforeAppointmentEdited(TryCast(e, CancelableAppointmentEventArgs))
                    Case DayViewEventIds.AfterAppointmentEdited
                        Me.OnAfterAppointmentEdited(TryCast(e, AppointmentEventArgs))
                    Case DayViewEventIds.BeforeAppointmentsMoved
                        Me.OnBeforeAppointmentsMoved(TryCast(e, CancelableAppointmentsEventArgs))
                    Case DayViewEventIds.AfterAppointmentsMoved
                        Me.OnAfterAppointmentsMoved(TryCast(e, AfterAppointmentsMovedEventArgs))
                    Case DayViewEventIds.BeforeAppointmentResized
                        Me.OnBeforeAppointmentResized(TryCast(e, BeforeAppointmentResizedEventArgs))
                    Case DayViewEventIds.AfterAppointmentResized
                        Me.OnAfterAppointmentResized(TryCast(e, AppointmentEventArgs))
                    Case DayViewEventIds.BeforeTimeSlotSelectionChanged
                        Me.OnBeforeTimeSlotSelectionChanged(TryCast(e, BeforeTimeSlotSelectionChangedEventArgs))
                    Case DayViewEventIds.AfterTimeSlotSelectionChanged
                        ' This passes e without a cast, so any EventArgs is accepted. Only a null
                        ' e is rejected.
                        Me.OnAfterTimeSlotSelectionChanged(e)
                    Case DayViewEventIds.BeforeAppointmentToolTipDisplayed
                        Me.OnBeforeAppointmentToolTipDisplayed(TryCast(e, BeforeAppointmentToolTipDisplayedEventArgs))
                    Case DayViewEventIds.BeforeAppointmentsDeleted
                        Me.OnBeforeAppointmentsDeleted(TryCast(e, BeforeAppointmentsDeletedEventArgs))
                    Case DayViewEventIds.AfterAppointmentsDeleted
                        ' As with AfterTimeSlotSelectionChanged, any EventArgs is accepted and
                        ' only Nothing throws.
                        Me.OnAfterAppointmentsDeleted(e)
                    Case DayViewEventIds.BeforeScroll
                        Me.OnBeforeScroll(TryCast(e, BeforeDayViewScrollEventArgs))
                    Case DayViewEventIds.AfterScroll
                        Me.OnAfterScroll(TryCast(e, AfterDayViewScrollEventArgs))
                    Case DayViewEventIds.InitializeVisibleDay
                        Me.OnInitializeVisibleDay(TryCast(e, VisibleDayEventArgs))
                    Case DayViewEventIds.BeforeActiveOwnerChanged
                        ' 7/25/06 - UWS406
                        Me.OnBeforeActiveOwnerChanged(TryCast(e, BeforeActiveOwnerChangedEventArgs))
                    Case DayViewEventIds.AfterActiveOwnerChanged
                        Me.OnAfterActiveOwnerChanged(TryCast(e, AfterActiveOwnerChangedEventArgs))

                        ' 4/15/05 BR03430 BR03431
                        ' Added the ability to drag appointments between views.
                        ' Added AppointmentsDragComplete, BeforeDayViewPerformAction and AfterDayViewPerformAction
                        ' events to notify about what was dragged and what actions are going to be perfromed upon 
                        ' dropping. Users can examine those events and change some of the passed in arguments to
                        ' affect the move or copy operation.

                        ' ----------------------------------------------------------------------------------
                    Case DayViewEventIds.AfterPerformAction
                        Me.OnAfterPerformAction(TryCast(e, AfterDayViewPerformActionEventArgs))
                    Case DayViewEventIds.BeforePerformAction
                        Me.OnBeforePerformAction(TryCast(e, BeforeDayViewPerformActionEventArgs))

                        ' ----------------------------------------------------------------------------------
                    Case DayViewEventIds.AppointmentsDragComplete
                        Me.OnAppointmentsDragComplete(TryCast(e, AppointmentsDragCompleteEventArgs))

                        ' ----------------------------------------------------------------------------------
                End Select
            Finally
                ' This runs even when a handler throws or an On* method rejects a null argument,
                ' so the in-progress count for this id always returns to its earlier value. The
                ' exception still reaches whoever called FireEvent.
                Me.EventManager.DecrementInProgress(id)
            End Try
        End Sub

#End Region ' FireEvent

#End Region ''Methods

    End Class

#End Region ' UltraDayView Class

End Namespace
