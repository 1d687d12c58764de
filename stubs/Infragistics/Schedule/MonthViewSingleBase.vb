' Stand-in for the control vendor's UltraMonthViewSingleBase (the shared part of the single month view and the week
' view), which is not in the code base. Written from its two subclasses (UltraMonthViewSingle.vb, UltraWeekView.vb)
' and the MonthViewSingle/WeekView elements; only the members they use. Layout measures are plain: the control's
' font and a few pixels of padding.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.UltraWinSchedule

    Public Enum ViewStyle
        Automatic
        Standard
        Office2003
        VisualStudio2005
        OneNote
        ' The look a calendar look starts with (the calendar combo's drop down button compares against it).
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> [Default] = Standard
    End Enum

    <Flags()> Public Enum ActivityDisplayStyleEnum
        None = 0
        Appointments = 1
        Holidays = 2
        Notes = 4
        All = 7
    End Enum

    Public Enum TimeDisplayStyleEnum
        UseSystemSetting
        Regional
        Time24Hour
        Clock
        None
    End Enum

    Public Enum UltraMonthViewSingleEventIds
        BeforePerformAction
        AfterPerformAction
        DayOfWeekHeaderClicked
    End Enum

    Public Enum OwnerNavigationStyle
        None
        Scrollbar
        ScrollButtons
        DropDown
        DropDownAndScrollbar
    End Enum

    Public Enum OwnerDisplayStyle
        Separate
        Merged
        Unseparated
    End Enum

    Public Enum WeekDisplayMode
        AllVisibleDays
        FirstHalf
        SecondHalf
    End Enum

    Public Enum DayDisplayStyle
        Text
        Image
    End Enum

    ''' <summary>Enables and disables the events of a single month view or week view.</summary>
    Public Class UltraMonthViewSingleEventManager
        Inherits EventManagerBase

        Private ReadOnly _control As UltraMonthViewSingleBase

        Public Sub New(ByVal control As UltraMonthViewSingleBase)
            MyBase.New(System.Enum.GetValues(GetType(UltraMonthViewSingleEventIds)).Length)
            Me._control = control
        End Sub

        Public ReadOnly Property Control() As UltraMonthViewSingleBase
            Get
                Return Me._control
            End Get
        End Property

        Public Overloads Function InProgress(ByVal eventid As UltraMonthViewSingleEventIds) As Boolean
            Return MyBase.InProgress(CInt(eventid))
        End Function

        Public Overloads Function IsEnabled(ByVal eventid As UltraMonthViewSingleEventIds) As Boolean
            Return MyBase.IsEnabled(CInt(eventid))
        End Function

        Public Overloads Sub SetEnabled(ByVal eventid As UltraMonthViewSingleEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CInt(eventid), enabled)
        End Sub

        Friend Overloads Sub IncrementInProgress(ByVal eventid As UltraMonthViewSingleEventIds)
            MyBase.IncrementInProgress(CInt(eventid))
        End Sub

        Friend Overloads Sub DecrementInProgress(ByVal eventid As UltraMonthViewSingleEventIds)
            MyBase.DecrementInProgress(CInt(eventid))
        End Sub

        Public Function CanFireEvent(ByVal eventid As UltraMonthViewSingleEventIds) As Boolean
            Return Me.IsEnabled(eventid)
        End Function

    End Class

    ''' <summary>The arguments of a single month or week view's scroll (cancelable before it happens).</summary>
    Public Class BeforeScrollEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _control As UltraMonthViewSingleBase
        Private ReadOnly _type As ScrollEventType

        Public Sub New(ByVal control As UltraMonthViewSingleBase, ByVal type As ScrollEventType)
            Me._control = control
            Me._type = type
        End Sub

        Public ReadOnly Property ScrollEventType() As ScrollEventType
            Get
                Return Me._type
            End Get
        End Property

        Public ReadOnly Property Control() As UltraMonthViewSingleBase
            Get
                Return Me._control
            End Get
        End Property
    End Class

    Public Class AfterScrollEventArgs
        Inherits EventArgs

        Private ReadOnly _control As UltraMonthViewSingleBase
        Private ReadOnly _type As ScrollEventType

        Public Sub New(ByVal control As UltraMonthViewSingleBase, ByVal type As ScrollEventType)
            Me._control = control
            Me._type = type
        End Sub

        Public ReadOnly Property ScrollEventType() As ScrollEventType
            Get
                Return Me._type
            End Get
        End Property

        Public ReadOnly Property Control() As UltraMonthViewSingleBase
            Get
                Return Me._control
            End Get
        End Property
    End Class

    Public Class MoreActivityIndicatorClickedEventArgs
        Inherits EventArgs

        Private ReadOnly _control As UltraMonthViewSingleBase
        Private ReadOnly _date As DateTime

        Public Sub New(ByVal control As UltraMonthViewSingleBase, ByVal [date] As DateTime)
            Me._control = control
            Me._date = [date]
        End Sub

        Public ReadOnly Property [Date]() As DateTime
            Get
                Return Me._date
            End Get
        End Property
    End Class

    Public Delegate Sub BeforeScrollEventHandler(ByVal sender As Object, ByVal e As BeforeScrollEventArgs)
    Public Delegate Sub AfterScrollEventHandler(ByVal sender As Object, ByVal e As AfterScrollEventArgs)
    Public Delegate Sub MoreActivityIndicatorClickedEventHandler(ByVal sender As Object, ByVal e As MoreActivityIndicatorClickedEventArgs)

    Partial Public MustInherit Class UltraMonthViewSingleBase

#Region "Fields the views share"

        Friend license As UltraLicense
        Friend borderStyleValue As UIElementBorderStyle = UIElementBorderStyle.Default
        Friend borderStyleDayValue As UIElementBorderStyle = UIElementBorderStyle.Default
        Friend editModeActivity As IEditableActivity
        Friend isDraggingActivity As Boolean
        Friend isDraggingScrollThumb As Boolean
        Friend lastScrollValue As Integer
        Friend pivotItem As ISelectableItem
        Friend previousActiveDay As DateTime = DateTime.MinValue
        Friend scrollActionCanceled As Boolean
        Friend sendAccessibilityReorderEventOnPaint As Boolean
        Friend Const headerPadding As Integer = 4
        Friend Const INTER_OWNER_HORIZONTAL_SPACING As Integer = 4

        Private _vScrollBar As ScrollBarInfo
        Private _toolTip As ToolTip
        Private _scrollTip As ToolTip
        Private _horizontalScrollbar As ScrollBarInfo
        Private _horizontalScrollPos As Integer
        Private _swapDropDownList As ValueList
        Private _embeddableEditorOwner As UltraScheduleControlBaseEmbeddableEditorOwner
        Private _appointmentEditor As EmbeddableEditorBase
        Private _appointmentEditorControl As Control
        Private _noteEditor As EmbeddableEditorBase
        Private _noteEditorControl As Control
        Private _defaultEditor As EmbeddableEditorBase
        Private _showEditorButtons As ShowEditorButtons = ShowEditorButtons.Default
        Private _activityDisplayStyle As ActivityDisplayStyleEnum = ActivityDisplayStyleEnum.All
        Private _timeDisplayStyle As TimeDisplayStyleEnum = TimeDisplayStyleEnum.UseSystemSetting
        Private _appointmentEndTimeVisible As Boolean = True
        Private _autoAppointmentDialog As Boolean = True
        Private _dayDisplayStyle As DayDisplayStyleEnum = DayDisplayStyleEnum.Auto
        Private _ownerDisplayStyle As OwnerDisplayStyle = OwnerDisplayStyle.Separate
        Private _ownerNavigationStyle As OwnerNavigationStyle = OwnerNavigationStyle.Scrollbar
        Private _maximumOwnersInView As Integer = 3
        Private _showOwnerHeader As DefaultableBoolean = DefaultableBoolean.Default
        Private _scrollbarVisible As Boolean = True
        Private _firstScrollDate As DateTime = DateTime.MinValue
        Private _weekDisplayMode As WeekDisplayMode = WeekDisplayMode.AllVisibleDays
        Private _appearanceHolder As AppearanceHolder
        Private _singleEventManager As UltraMonthViewSingleEventManager
        Private _activeOwner As Owner

        Public Event BeforeScroll As BeforeScrollEventHandler
        Public Event AfterScroll As AfterScrollEventHandler
        Public Event MoreActivityIndicatorClicked As MoreActivityIndicatorClickedEventHandler

#End Region

#Region "Scroll bars and tips"

        ''' <summary>The vertical scroll bar that scrolls the view a week at a time.</summary>
        Friend ReadOnly Property vScrollBar() As ScrollBarInfo
            Get
                If Me._vScrollBar Is Nothing Then
                    Me._vScrollBar = New ScrollBarInfo(Me, Orientation.Vertical, Me.Appearances)
                    Me._vScrollBar.Minimum = 0
                    Me._vScrollBar.Maximum = 100
                    AddHandler Me._vScrollBar.ValueChanged, AddressOf Me.OnScrollValueChanged
                    AddHandler Me._vScrollBar.Scroll, AddressOf Me.OnInternalScroll
                End If
                Return Me._vScrollBar
            End Get
        End Property

        Friend ReadOnly Property toolTip() As ToolTip
            Get
                If Me._toolTip Is Nothing Then Me._toolTip = New ToolTip(Me)
                Return Me._toolTip
            End Get
        End Property

        Friend ReadOnly Property scrollTip() As ToolTip
            Get
                If Me._scrollTip Is Nothing Then Me._scrollTip = New ToolTip(Me)
                Return Me._scrollTip
            End Get
        End Property

        Public Property ScrollbarVisible() As Boolean
            Get
                Return Me._scrollbarVisible
            End Get
            Set(ByVal value As Boolean)
                If value = Me._scrollbarVisible Then Return
                Me._scrollbarVisible = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Friend Function GetScrollbarWidth() As Integer
            If Not Me._scrollbarVisible Then Return 0
            Return SystemInformation.VerticalScrollBarWidth
        End Function

        Public Property ScrollChangeSmall() As Integer
            Get
                Return 1
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        ''' <summary>The date the scroll thumb counts weeks from.</summary>
        Friend Property FirstScrollDate() As DateTime
            Get
                Return Me._firstScrollDate
            End Get
            Set(ByVal value As DateTime)
                Me._firstScrollDate = value
            End Set
        End Property

        Friend Function GetEarliestThumbDate() As DateTime
            If Me.CalendarInfo Is Nothing Then Return DateTime.MinValue
            Return Me.CalendarInfo.MinDate
        End Function

        Friend Function GetLatestThumbDate() As DateTime
            If Me.CalendarInfo Is Nothing Then Return DateTime.MaxValue
            Return Me.CalendarInfo.MaxDate
        End Function

        Protected Overridable Sub OnBeforeScroll(ByVal e As BeforeScrollEventArgs)
            RaiseEvent BeforeScroll(Me, e)
        End Sub

        Protected Overridable Sub OnAfterScroll(ByVal e As AfterScrollEventArgs)
            RaiseEvent AfterScroll(Me, e)
        End Sub

        Friend Sub OnMoreActivityIndicatorClicked(ByVal e As MoreActivityIndicatorClickedEventArgs)
            RaiseEvent MoreActivityIndicatorClicked(Me, e)
        End Sub

        Friend Sub AccessibilityNotifyClientsInternal(ByVal accEvent As AccessibleEvents, ByVal childID As Integer)
            Me.AccessibilityNotifyClients(accEvent, childID)
        End Sub

#End Region

#Region "Owners"

        Public Property OwnerDisplayStyle() As OwnerDisplayStyle
            Get
                Return Me._ownerDisplayStyle
            End Get
            Set(ByVal value As OwnerDisplayStyle)
                If value = Me._ownerDisplayStyle Then Return
                Me._ownerDisplayStyle = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property OwnerNavigationStyle() As OwnerNavigationStyle
            Get
                Return Me._ownerNavigationStyle
            End Get
            Set(ByVal value As OwnerNavigationStyle)
                If value = Me._ownerNavigationStyle Then Return
                Me._ownerNavigationStyle = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property MaximumOwnersInView() As Integer
            Get
                Return Me._maximumOwnersInView
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then Throw New ArgumentOutOfRangeException("MaximumOwnersInView")
                If value = Me._maximumOwnersInView Then Return
                Me._maximumOwnersInView = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property ShowOwnerHeader() As DefaultableBoolean
            Get
                Return Me._showOwnerHeader
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value = Me._showOwnerHeader Then Return
                Me._showOwnerHeader = value
                Me.NotifyPropChange(PropertyIds.ShowOwnerHeader)
            End Set
        End Property

        ''' <summary>Owner headers show unless turned off, when the owners are shown side by side (grouped).</summary>
        Friend ReadOnly Property ShowOwnerHeaderResolved() As Boolean
            Get
                If Me._showOwnerHeader = DefaultableBoolean.False Then Return False
                If Me._showOwnerHeader = DefaultableBoolean.True Then Return True
                Return Me.IsAppointmentGroupingInEffect
            End Get
        End Property

        ''' <summary>Owners get a column each when several owners are visible and they are not merged.</summary>
        Friend ReadOnly Property IsAppointmentGroupingInEffect() As Boolean
            Get
                If Me.CalendarInfo Is Nothing OrElse Me._ownerDisplayStyle = OwnerDisplayStyle.Merged Then Return False
                Return Me.CalendarInfo.VisibleOwners.Count > 1
            End Get
        End Property

        Friend ReadOnly Property VisibleOwnerCountResolved() As Integer
            Get
                If Me.CalendarInfo Is Nothing Then Return 1
                If Not Me.IsAppointmentGroupingInEffect Then Return 1
                Return Math.Max(1, Math.Min(Me._maximumOwnersInView, Me.CalendarInfo.VisibleOwners.Count - Me._horizontalScrollPos))
            End Get
        End Property

        ''' <summary>The owners whose columns are in view, from the horizontal scroll position on.</summary>
        Friend Function GetOwnersInView() As Owner()
            Dim result As New List(Of Owner)()
            If Me.CalendarInfo Is Nothing Then Return result.ToArray()
            If Not Me.IsAppointmentGroupingInEffect Then
                result.Add(Nothing)
                Return result.ToArray()
            End If
            Dim owners As VisibleOwnersCollection = Me.CalendarInfo.VisibleOwners
            For i As Integer = Me._horizontalScrollPos To Math.Min(owners.Count, Me._horizontalScrollPos + Me.VisibleOwnerCountResolved) - 1
                result.Add(owners(i))
            Next
            Return result.ToArray()
        End Function

        Friend ReadOnly Property OwnerHeaderHeight() As Integer
            Get
                If Not Me.ShowOwnerHeaderResolved Then Return 0
                Return Me.Font.Height + 2 * headerPadding
            End Get
        End Property

        Friend Function GetOwnerColumnWidth(ByVal visiblePosition As Integer) As Integer
            Dim count As Integer = Me.VisibleOwnerCountResolved
            Dim total As Integer = Math.Max(0, Me.ClientSize.Width - Me.GetScrollbarWidth() - (count - 1) * INTER_OWNER_HORIZONTAL_SPACING)
            Dim width As Integer = total \ count
            If visiblePosition = count - 1 Then width = total - width * (count - 1)
            Return width
        End Function

        Friend Function GetOwnerFromPoint(ByVal x As Integer, ByVal y As Integer) As Owner
            Dim owners As Owner() = Me.GetOwnersInView()
            If owners.Length = 0 Then Return Nothing
            Dim left As Integer = 0
            For i As Integer = 0 To owners.Length - 1
                Dim w As Integer = Me.GetOwnerColumnWidth(i)
                If x >= left AndAlso x < left + w + INTER_OWNER_HORIZONTAL_SPACING Then Return owners(i)
                left += w + INTER_OWNER_HORIZONTAL_SPACING
            Next
            Return owners(owners.Length - 1)
        End Function

        Friend Property HorizontalScrollPos() As Integer
            Get
                Return Me._horizontalScrollPos
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(Me.MinHorzScrollPos, Math.Min(Me.MaxHorzScrollPos, value))
                If value = Me._horizontalScrollPos Then Return
                Me._horizontalScrollPos = value
                If Me._horizontalScrollbar IsNot Nothing Then Me._horizontalScrollbar.Value = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Friend ReadOnly Property MinHorzScrollPos() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend ReadOnly Property MaxHorzScrollPos() As Integer
            Get
                If Me.CalendarInfo Is Nothing Then Return 0
                Return Math.Max(0, Me.CalendarInfo.VisibleOwners.Count - Me._maximumOwnersInView)
            End Get
        End Property

        Friend Sub DoOwnerScroll(ByVal delta As Integer)
            Me.HorizontalScrollPos = Me._horizontalScrollPos + delta
        End Sub

        Friend ReadOnly Property ShouldDisplayHorizontalScrollBar() As Boolean
            Get
                Return Me.IsAppointmentGroupingInEffect AndAlso Me.MaxHorzScrollPos > 0 AndAlso
                    (Me._ownerNavigationStyle = OwnerNavigationStyle.Scrollbar OrElse Me._ownerNavigationStyle = OwnerNavigationStyle.DropDownAndScrollbar)
            End Get
        End Property

        Friend ReadOnly Property HorizontalScrollbar() As ScrollBarInfo
            Get
                If Me._horizontalScrollbar Is Nothing Then
                    Me._horizontalScrollbar = New ScrollBarInfo(Me, Orientation.Horizontal, Me.Appearances)
                    AddHandler Me._horizontalScrollbar.ValueChanged, AddressOf Me.OnHorizontalScrollValueChanged
                End If
                Return Me._horizontalScrollbar
            End Get
        End Property

        Private Sub OnHorizontalScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Me.HorizontalScrollPos = Me._horizontalScrollbar.Value
        End Sub

        ''' <summary>Keeps the horizontal scroll bar's range on the visible owners.</summary>
        Friend Sub VerifyHorizontalScrollBar()
            If Me._horizontalScrollbar Is Nothing AndAlso Not Me.ShouldDisplayHorizontalScrollBar Then Return
            Dim bar As ScrollBarInfo = Me.HorizontalScrollbar
            bar.Minimum = Me.MinHorzScrollPos
            bar.Maximum = Me.MaxHorzScrollPos + Math.Max(1, Me.VisibleOwnerCountResolved) - 1
            bar.LargeChange = Math.Max(1, Me.VisibleOwnerCountResolved)
            bar.SmallChange = 1
            If Me._horizontalScrollPos > Me.MaxHorzScrollPos Then Me._horizontalScrollPos = Me.MaxHorzScrollPos
            bar.Value = Me._horizontalScrollPos
        End Sub

        ''' <summary>The list the owner header's drop down button shows: the visible owners by name.</summary>
        Friend ReadOnly Property SwapDropDownList() As ValueList
            Get
                Me.VerifySwapDropDownList()
                Return Me._swapDropDownList
            End Get
        End Property

        Friend Sub VerifySwapDropDownList()
            If Me._swapDropDownList Is Nothing Then Me._swapDropDownList = New ValueList()
            Me._swapDropDownList.ValueListItems.Clear()
            If Me.CalendarInfo Is Nothing Then Return
            For Each o As Owner In Me.CalendarInfo.VisibleOwners
                Me._swapDropDownList.ValueListItems.Add(o, o.Name)
            Next
        End Sub

        Friend Sub ResolveOwnerHeaderAppearance(ByVal owner As Owner, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If owner IsNot Nothing AndAlso owner.HasHeaderAppearance Then owner.HeaderAppearance.MergeData(appearance, requestedProps)
            If Me.CalendarLook IsNot Nothing AndAlso Me.CalendarLook.HasOwnerHeaderAppearance Then Me.CalendarLook.OwnerHeaderAppearance.MergeData(appearance, requestedProps)
            Me.ResolveRemainingFontSettings(appearance, requestedProps)
        End Sub

#End Region

#Region "Activities"

        Public Property ActivityDisplayStyle() As ActivityDisplayStyleEnum
            Get
                Return Me._activityDisplayStyle
            End Get
            Set(ByVal value As ActivityDisplayStyleEnum)
                If value = Me._activityDisplayStyle Then Return
                Me._activityDisplayStyle = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property TimeDisplayStyle() As TimeDisplayStyleEnum
            Get
                Return Me._timeDisplayStyle
            End Get
            Set(ByVal value As TimeDisplayStyleEnum)
                If value = Me._timeDisplayStyle Then Return
                Me._timeDisplayStyle = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property AppointmentEndTimeVisible() As Boolean
            Get
                Return Me._appointmentEndTimeVisible
            End Get
            Set(ByVal value As Boolean)
                If value = Me._appointmentEndTimeVisible Then Return
                Me._appointmentEndTimeVisible = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property AutoAppointmentDialog() As Boolean
            Get
                Return Me._autoAppointmentDialog
            End Get
            Set(ByVal value As Boolean)
                Me._autoAppointmentDialog = value
            End Set
        End Property

        Public Property DayDisplayStyle() As DayDisplayStyleEnum
            Get
                Return Me._dayDisplayStyle
            End Get
            Set(ByVal value As DayDisplayStyleEnum)
                If value = Me._dayDisplayStyle Then Return
                Me._dayDisplayStyle = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Friend Property WeekDisplayMode() As WeekDisplayMode
            Get
                Return Me._weekDisplayMode
            End Get
            Set(ByVal value As WeekDisplayMode)
                Me._weekDisplayMode = value
            End Set
        End Property

        ''' <summary>Whether any kind of activity is shown on the date (a print may narrow the dates).</summary>
        Friend Function DisplayActivityInDay(ByVal [date] As DateTime) As Boolean
            Return Me._activityDisplayStyle <> ActivityDisplayStyleEnum.None
        End Function

        Friend Function DisplayDayNumber(ByVal [date] As DateTime) As Boolean
            Return True
        End Function

        ''' <summary>A print shows only the activities of the printed days: the range is kept to the print's dates.</summary>
        Friend Sub AdjustActivityDateRange(ByRef firstDate As DateTime, ByRef lastDate As DateTime)
            If Me.PrintDocument Is Nothing Then Return
            If firstDate < Me.PrintDocument.StartDate.Date Then firstDate = Me.PrintDocument.StartDate.Date
            If lastDate > UltraCalendarInfo.ForceLatestTimeOfDay(Me.PrintDocument.EndDate) Then lastDate = UltraCalendarInfo.ForceLatestTimeOfDay(Me.PrintDocument.EndDate)
        End Sub

        Friend Function GetAppointmentRectHeight(ByVal appointment As Appointment) As Integer
            Return Me.Font.Height + Me.AppointmentPadding
        End Function

        Friend Function GetHolidayRectHeight(ByVal holiday As Holiday) As Integer
            Return Me.Font.Height + Me.HolidayPadding
        End Function

        Friend Function GetNoteRectHeight(ByVal note As Note) As Integer
            Return Me.Font.Height + Me.AppointmentPadding
        End Function

        Friend ReadOnly Property AppointmentPadding() As Integer
            Get
                Return 4
            End Get
        End Property

        Friend ReadOnly Property HolidayPadding() As Integer
            Get
                Return 2
            End Get
        End Property

        Friend Function GetDefaultPaddingConst() As Integer
            Return 2
        End Function

        Friend Function GetInterActivityPaddingConst() As Integer
            Return 1
        End Function

        Friend Function GetDayNumberBorderPaddingConst() As Integer
            Return 2
        End Function

        Friend Function GetClockImageSizeConst() As Integer
            Return 12
        End Function

        Friend ReadOnly Property ShouldDisplayAppointmentTooltips() As Boolean
            Get
                Return Not Me.IsPrint
            End Get
        End Property

        Friend ReadOnly Property ShouldDisplayNoteTooltips() As Boolean
            Get
                Return Not Me.IsPrint
            End Get
        End Property

        ''' <summary>Text of a time for an activity, with the AM/PM designator unless the display is 24-hour.</summary>
        Friend Function GetTimeWithAMPMDesignator(ByVal time As DateTime, ByVal ignoreControlProperties As Boolean) As String
            If Not ignoreControlProperties AndAlso Me._timeDisplayStyle = TimeDisplayStyleEnum.Time24Hour Then Return time.ToString("HH:mm")
            Return time.ToString("h:mm tt")
        End Function

        ''' <summary>Creates an appointment over the selected days (a day each, all day when several) and shows it.</summary>
        Friend Sub AddNewAppointmentForSelectedDays()
            If Me.CalendarInfo Is Nothing Then Return
            Dim startDate As DateTime = Me.CalendarInfo.ActiveDay.Date
            Dim endDate As DateTime = startDate
            If Me.CalendarInfo.SelectedDateRanges.Count > 0 Then
                startDate = Me.CalendarInfo.SelectedDateRanges(0).StartDate.Date
                endDate = Me.CalendarInfo.SelectedDateRanges(Me.CalendarInfo.SelectedDateRanges.Count - 1).EndDate.Date
            End If
            Dim appt As Appointment = Me.CalendarInfo.Appointments.Add(startDate, endDate.AddDays(1), String.Empty)
            If appt Is Nothing Then Return
            appt.AllDayEvent = True
            If Me._autoAppointmentDialog Then
                Me.CalendarInfo.DisplayAppointmentDialog(appt)
            Else
                Me.EditActivity(appt)
            End If
        End Sub

        ''' <summary>Removes the selected appointments and notes from the calendar.</summary>
        Friend Sub RemoveSelectedActivities()
            If Me.CalendarInfo Is Nothing Then Return
            For Each appt As Appointment In Me.CalendarInfo.SelectedAppointments.SelectedAppointmentsArray
                Me.CalendarInfo.Appointments.Remove(appt)
            Next
            For Each n As Note In New ArrayList(Me.CalendarInfo.SelectedNotes)
                Me.CalendarInfo.Notes.Remove(n)
            Next
        End Sub

        ''' <summary>Starts editing the activity's text in place.</summary>
        Friend Sub EditActivity(ByVal item As Object)
            Dim activity As IEditableActivity = TryCast(item, IEditableActivity)
            If activity Is Nothing OrElse activity.IsReadOnly Then Return
            Me.editModeActivity = activity
            activity.EditModeControl = Me
            Me.DirtyControlChildElements(True)
        End Sub

        Friend ReadOnly Property IsInEditMode() As Boolean
            Get
                Return Me.editModeActivity IsNot Nothing
            End Get
        End Property

        Friend Sub ResetSelectionStrategyActivity()
        End Sub

        Friend Sub ResetSelectionStrategyDay()
        End Sub

        Friend Function IsDaySelected(ByVal [date] As DateTime) As Boolean
            If Me.CalendarInfo Is Nothing Then Return False
            Return Me.SelectedDateRanges.Exists([date])
        End Function

        Friend Function IsDayActive(ByVal [date] As DateTime) As Boolean
            If Me.CalendarInfo Is Nothing OrElse Me.CalendarInfo.ActiveDay Is Nothing Then Return False
            Return Me.CalendarInfo.ActiveDay.Date.Date = [date].Date
        End Function

        Friend Shared Function RemoveTime(ByVal [date] As DateTime) As DateTime
            Return [date].Date
        End Function

#End Region

#Region "Editors"

        Friend ReadOnly Property EmbeddableEditorOwner() As UltraScheduleControlBaseEmbeddableEditorOwner
            Get
                If Me._embeddableEditorOwner Is Nothing Then Me._embeddableEditorOwner = New UltraScheduleControlBaseEmbeddableEditorOwner(Me)
                Return Me._embeddableEditorOwner
            End Get
        End Property

        Public Property AppointmentEditor() As EmbeddableEditorBase
            Get
                Return Me._appointmentEditor
            End Get
            Set(ByVal value As EmbeddableEditorBase)
                Me._appointmentEditor = value
            End Set
        End Property

        Public Property AppointmentEditorControl() As Control
            Get
                Return Me._appointmentEditorControl
            End Get
            Set(ByVal value As Control)
                Me._appointmentEditorControl = value
            End Set
        End Property

        Public Property NoteEditor() As EmbeddableEditorBase
            Get
                Return Me._noteEditor
            End Get
            Set(ByVal value As EmbeddableEditorBase)
                Me._noteEditor = value
            End Set
        End Property

        Public Property NoteEditorControl() As Control
            Get
                Return Me._noteEditorControl
            End Get
            Set(ByVal value As Control)
                Me._noteEditorControl = value
            End Set
        End Property

        Public Property ShowEditorButtons() As ShowEditorButtons
            Get
                Return Me._showEditorButtons
            End Get
            Set(ByVal value As ShowEditorButtons)
                Me._showEditorButtons = value
            End Set
        End Property

        ''' <summary>The editor shown for an activity: the control's editor for its kind, else a text editor.</summary>
        Friend Function GetEditor(ByVal activity As IEditableActivity) As EmbeddableEditorBase
            Dim editor As EmbeddableEditorBase = Nothing
            If TypeOf activity Is Appointment Then editor = Me._appointmentEditor
            If TypeOf activity Is Note Then editor = Me._noteEditor
            If editor IsNot Nothing Then Return editor
            If Me._defaultEditor Is Nothing Then Me._defaultEditor = New EditorWithText(Me.EmbeddableEditorOwner)
            Return Me._defaultEditor
        End Function

        Friend Function IsDefaultEditorInUse(ByVal activity As Object) As Boolean
            If TypeOf activity Is Appointment Then Return Me._appointmentEditor Is Nothing
            If TypeOf activity Is Note Then Return Me._noteEditor Is Nothing
            Return True
        End Function

        ''' <summary>An activity's element includes the editor's elements when it is being edited or its buttons show.</summary>
        Friend Function ShouldIncludeEditElements(ByVal activity As Object) As Boolean
            If Me.editModeActivity IsNot Nothing AndAlso Me.editModeActivity Is activity Then Return True
            Return Me._showEditorButtons = ShowEditorButtons.Always
        End Function

#End Region

#Region "Appearance and measuring"

        Public Property Appearance() As AppearanceBase
            Get
                If Me._appearanceHolder Is Nothing Then
                    Me._appearanceHolder = New AppearanceHolder()
                    Me._appearanceHolder.Collection = Me.Appearances
                End If
                Return Me._appearanceHolder.Appearance
            End Get
            Set(ByVal value As AppearanceBase)
                If Me._appearanceHolder Is Nothing Then Me._appearanceHolder = New AppearanceHolder()
                Me._appearanceHolder.Appearance = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public ReadOnly Property HasAppearance() As Boolean
            Get
                Return Me._appearanceHolder IsNot Nothing AndAlso Me._appearanceHolder.HasAppearance
            End Get
        End Property

        Public Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me.borderStyleValue
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If value = Me.borderStyleValue Then Return
                Me.borderStyleValue = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        Public Property BorderStyleDay() As UIElementBorderStyle
            Get
                Return Me.borderStyleDayValue
            End Get
            Set(ByVal value As UIElementBorderStyle)
                If value = Me.borderStyleDayValue Then Return
                Me.borderStyleDayValue = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        ''' <summary>The control's own appearance, then the look's, then the control's colours and font.</summary>
        Friend Sub ResolveControlAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasAppearance Then Me.Appearance.MergeData(appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = Me.BackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = Me.ForeColor
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
            Me.ResolveRemainingFontSettings(appearance, requestedProps)
        End Sub

        Friend Sub ResolveAppointmentAppearance(ByVal appointment As Appointment, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If appointment IsNot Nothing AndAlso appointment.HasAppearance Then appointment.Appearance.MergeData(appearance, requestedProps)
            If Me.CalendarLook IsNot Nothing Then
                If appointment IsNot Nothing AndAlso appointment.IsSelected AndAlso Me.CalendarLook.HasSelectedAppointmentAppearance Then Me.CalendarLook.SelectedAppointmentAppearance.MergeData(appearance, requestedProps)
                If Me.CalendarLook.HasAppointmentAppearance Then Me.CalendarLook.AppointmentAppearance.MergeData(appearance, requestedProps)
            End If
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso appointment IsNot Nothing AndAlso appointment.IsSelected Then
                appearance.BackColor = SystemColors.Highlight
                appearance.ForeColor = SystemColors.HighlightText
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor)
            End If
            Me.ResolveRemainingFontSettings(appearance, requestedProps)
        End Sub

        Friend Sub ResolveHolidayAppearance(ByVal holiday As Holiday, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If holiday IsNot Nothing AndAlso holiday.HasAppearance Then holiday.Appearance.MergeData(appearance, requestedProps)
            If Me.CalendarLook IsNot Nothing AndAlso Me.CalendarLook.HasHolidayAppearance Then Me.CalendarLook.HolidayAppearance.MergeData(appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = Color.LightYellow
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            Me.ResolveRemainingFontSettings(appearance, requestedProps)
        End Sub

        Friend Sub ResolveNoteAppearance(ByVal note As Note, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.CalendarLook IsNot Nothing Then Me.CalendarLook.ResolveNoteAppearance(note, appearance, requestedProps, False, True)
            Me.ResolveRemainingFontSettings(appearance, requestedProps)
        End Sub

        ''' <summary>Fills the font properties still asked for from the control's font, and the colours from the
        ''' system's window colours.</summary>
        Friend Sub ResolveRemainingFontSettings(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If (requestedProps And AppearancePropFlags.FontData) <> 0 Then
                If appearance.FontData.Name Is Nothing OrElse appearance.FontData.Name.Length = 0 Then appearance.FontData.Name = Me.Font.Name
                If appearance.FontData.SizeInPoints <= 0 Then appearance.FontData.SizeInPoints = Me.Font.SizeInPoints
                requestedProps = requestedProps And Not AppearancePropFlags.FontData
            End If
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 Then
                appearance.ForeColor = SystemColors.WindowText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 Then
                appearance.BackColor = SystemColors.Window
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
            If (requestedProps And AppearancePropFlags.BorderColor) <> 0 Then
                appearance.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
            End If
        End Sub

        ''' <summary>The size of the text in the font resolved for the context (an element or an appearance holder).</summary>
        Friend Function MeasureString(ByVal text As String, ByVal context As Object) As Size
            Dim g As Graphics = Me.GetCachedGraphics()
            Try
                Return Size.Ceiling(g.MeasureString(If(text, String.Empty), Me.Font))
            Finally
                Me.ReleaseCachedGraphics(g)
            End Try
        End Function

        Friend Function ConvertHAlignVAlignToContentAlignment(ByVal hAlign As HAlign, ByVal vAlign As VAlign) As ContentAlignment
            Return AppearanceData.ContentAlignmentFromHVAlign(hAlign, vAlign)
        End Function

        ''' <summary>A rectangle of the size placed in the bounds by the alignment.</summary>
        Friend Shared Function GetAlignedRectangle(ByVal size As Size, ByVal alignment As ContentAlignment, ByVal bounds As Rectangle) As Rectangle
            Dim x As Integer = bounds.X
            Dim y As Integer = bounds.Y
            Select Case alignment
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    x = bounds.X + (bounds.Width - size.Width) \ 2
                Case ContentAlignment.TopRight, ContentAlignment.MiddleRight, ContentAlignment.BottomRight
                    x = bounds.Right - size.Width
            End Select
            Select Case alignment
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    y = bounds.Y + (bounds.Height - size.Height) \ 2
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    y = bounds.Bottom - size.Height
            End Select
            Return Rectangle.Intersect(New Rectangle(x, y, size.Width, size.Height), bounds)
        End Function

        ''' <summary>Places a text element's rectangle inside its parent by the alignment.</summary>
        Friend Sub AlignTextUIElement(ByVal element As UIElement, ByVal font As Font, ByVal alignment As ContentAlignment)
            If element Is Nothing OrElse element.Parent Is Nothing Then Return
            Dim text As String = String.Empty
            Dim textElement As TextUIElementBase = TryCast(element, TextUIElementBase)
            If textElement IsNot Nothing Then text = textElement.Text
            Dim size As Size = TextRenderer.MeasureText(text, If(font, Me.Font))
            element.Rect = GetAlignedRectangle(size, alignment, element.Rect)
        End Sub

        Friend Sub AlignImageUIElement(ByVal element As UIElement, ByVal alignment As ContentAlignment)
            Dim imageElement As ImageUIElement = TryCast(element, ImageUIElement)
            If imageElement Is Nothing OrElse imageElement.Image Is Nothing Then Return
            element.Rect = GetAlignedRectangle(imageElement.Image.Size, alignment, element.Rect)
        End Sub

        ''' <summary>The element that holds the calendar's days (the control element's first child).</summary>
        Friend Function GetCalendarContainerElement() As UIElement
            Return Me.GetControlUIElement()
        End Function

        Friend Function GetControlUIElement() As ControlUIElementBase
            Return Me.ControlUIElement
        End Function

        ''' <summary>The container under a point: the owner element there when owners are shown separately, else the control element.</summary>
        Friend Function GetCalendarContainerElement(ByVal x As Integer, ByVal y As Integer) As UIElement
            Dim controlElement As UIElement = Me.GetControlUIElement()
            If controlElement Is Nothing Then Return Nothing
            Dim pt As New Point(x, y)
            Dim owners As ArrayList = New ArrayList()
            Me.CollectOwnerElements(controlElement, owners)
            For Each element As UIElement In owners
                If element.Rect.Contains(pt) Then Return element
            Next
            Return controlElement
        End Function

        Private Sub CollectOwnerElements(ByVal parent As UIElement, ByVal list As ArrayList)
            If parent.ChildElements Is Nothing Then Return
            For Each child As UIElement In parent.ChildElements
                If TypeOf child Is MonthViewSingle.OwnerUIElement Then
                    list.Add(child)
                Else
                    Me.CollectOwnerElements(child, list)
                End If
            Next
        End Sub

        ''' <summary>The next date after the given one whose day of the week is visible (the same weekday a week on when it is the only one).</summary>
        Friend Overloads Function GetNextVisibleDay(ByVal [date] As DateTime) As DateTime
            Dim d As DateTime = [date]
            For i As Integer = 1 To 7
                If d >= DateTime.MaxValue.Date Then Return d
                d = d.AddDays(1)
                If Me.IsDayOfWeekVisible(d.DayOfWeek) Then Return d
            Next
            Return [date].AddDays(1)
        End Function

        ''' <summary>The last date before the given one whose day of the week is visible.</summary>
        Friend Overloads Function GetPreviousVisibleDay(ByVal [date] As DateTime) As DateTime
            Dim d As DateTime = [date]
            For i As Integer = 1 To 7
                If d <= DateTime.MinValue.AddDays(1) Then Return d
                d = d.AddDays(-1)
                If Me.IsDayOfWeekVisible(d.DayOfWeek) Then Return d
            Next
            Return [date].AddDays(-1)
        End Function

        ''' <summary>The owner whose days keyboard navigation and new appointments act on.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property ActiveOwner() As Owner
            Get
                If Me._activeOwner IsNot Nothing AndAlso Me.CalendarInfo IsNot Nothing AndAlso Not Me.CalendarInfo.Owners.Contains(Me._activeOwner) AndAlso Me._activeOwner IsNot Me.CalendarInfo.Owners.UnassignedOwner Then
                    Me._activeOwner = Nothing
                End If
                Return Me._activeOwner
            End Get
            Set(ByVal value As Owner)
                If value Is Me._activeOwner Then Return
                Me._activeOwner = value
                Me.DirtyControlChildElements(True)
            End Set
        End Property

        ''' <summary>Turns the view's own events on and off.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public ReadOnly Property EventManager() As UltraMonthViewSingleEventManager
            Get
                If Me._singleEventManager Is Nothing Then Me._singleEventManager = New UltraMonthViewSingleEventManager(Me)
                Return Me._singleEventManager
            End Get
        End Property

        ''' <summary>Shows the appointment dialog for the selected appointment, or for a new all-day appointment over the selected days.</summary>
        Public Sub DisplayAppointmentDialog()
            If Me.CalendarInfo Is Nothing Then Return
            If Me.CalendarInfo.SelectedAppointments.Count > 0 Then
                Me.CalendarInfo.DisplayAppointmentDialog(Me.CalendarInfo.SelectedAppointments(0))
                Return
            End If
            Dim startDate As DateTime = Me.CalendarInfo.ActiveDay.Date
            Dim endDate As DateTime = startDate
            If Me.CalendarInfo.SelectedDateRanges.Count > 0 Then
                startDate = Me.CalendarInfo.SelectedDateRanges(0).StartDate.Date
                endDate = Me.CalendarInfo.SelectedDateRanges(Me.CalendarInfo.SelectedDateRanges.Count - 1).EndDate.Date
            End If
            Me.CalendarInfo.DisplayAppointmentDialog(startDate, endDate.AddDays(1), True, Me.ActiveOwner)
        End Sub

        ''' <summary>How many days a week row shows (the visible days of the week).</summary>
        Friend Function GetNumberOfVisibleDays() As Integer
            Dim count As Integer = 0
            For i As Integer = 0 To 6
                If Me.IsDayOfWeekVisible(CType(i, System.DayOfWeek)) Then count += 1
            Next
            Return count
        End Function

#End Region

    End Class

End Namespace
