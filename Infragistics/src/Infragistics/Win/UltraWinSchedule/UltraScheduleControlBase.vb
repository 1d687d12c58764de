' Base behavior shared by the schedule controls. It creates a calendar info object and a calendar
' look object on first use and keeps them in a private component container. It watches their
' Disposed events so a stale reference is dropped, and it turns appearance-collection changes into
' property-change notifications. Assigning a PrintDocument switches the control into print mode,
' which sends measuring graphics, day visibility, color rendering and selection hiding to that
' document. Shared helpers rewrite date and time format strings while leaving single-quoted
' literal text alone, build appointment tooltip text, and load symbol bitmaps from embedded
' resources. Dispose detaches the calendar objects through the attach hooks, then releases the
' container, the streams and the images.
#Region "Imports"

Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinSchedule
Imports System.Drawing.Drawing2D
Imports Infragistics.Win.UltraWinSchedule.Resources
Imports System.ComponentModel.Design
Imports System.Security.Permissions
Imports System.IO
Imports System.Drawing.Text

#End Region

Namespace Infragistics.Win.UltraWinSchedule

    ''' <summary>
    ''' Subclasses get the calendar objects, print-mode switches and format helpers from this class,
    ''' plus overridable hooks for attach, initialization and appointment dialog events.
    ''' </summary>
    Public MustInherit Class UltraScheduleControlBase
        Inherits UltraControlBase
        Implements ISupportInitialize


#Region "Constants"

        ''' <summary>
        ''' Win32 virtual-key codes; each value matches the standard VK_ constant of the same name.
        ''' </summary>
        Friend Const VK_F4 As Integer = &H73

        Friend Const VK_TAB As Integer = &H9
        Friend Const VK_PRIOR As Integer = &H21
        Friend Const VK_NEXT As Integer = &H22
        Friend Const VK_END As Integer = &H23
        Friend Const VK_HOME As Integer = &H24
        Friend Const VK_UP As Integer = &H26
        Friend Const VK_DOWN As Integer = &H28
        Friend Const VK_ESCAPE As Integer = &H1B
        Friend Const VK_LEFT As Integer = &H25
        Friend Const VK_RIGHT As Integer = &H27
        Friend Const VK_ENTER As Integer = &HD

        ''' <summary>
        ''' Win32 keyboard window-message identifiers.
        ''' </summary>
        Friend Const WM_KEYDOWN As Integer = &H100
        Friend Const WM_KEYUP As Integer = &H101
        Friend Const WM_CHAR As Integer = &H102

        ''' <summary>
        ''' Win32 left and right mouse-button-down message identifiers.
        ''' </summary>
        Friend Const WM_LBUTTONDOWN As Integer = &H201
        Friend Const WM_RBUTTONDOWN As Integer = &H204

        Friend Const serializeAppearances As String = "Appearances"
        ''' <summary>
        ''' Largest number of description characters that GetAppointmentToolTipText appends; any
        ''' longer description is cut at this length.
        ''' </summary>
        Friend Const MaxDescriptionLength As Integer = 256


#End Region

#Region "Member Variables"

        ''' <summary>
        ''' Created on demand by ComponentContainer. It holds only the calendar info and look
        ''' instances that the getters create, so disposing it disposes those instances too.
        ''' </summary>
        Private m_componentContainer As IContainer

        ''' <summary>
        ''' Backing fields for CalendarInfo and CalendarLook. Each can be assigned from outside,
        ''' created lazily by its getter, or cleared by OnDisposed when the object is disposed
        ''' elsewhere.
        ''' </summary>
        Private m_calendarInfo As UltraCalendarInfo = Nothing
        Private m_calendarLook As UltraCalendarLook = Nothing

        Private m_appearances As AppearancesCollection = Nothing

        Friend Shared ReadOnly MINIMUM_ACTIVITY_TOOLTIP_WIDTH As Integer = 152
        ''' <summary>
        ''' True between BeginInit and EndInit; read through IsInitializing.
        ''' </summary>
        Private m_isInitializing As Boolean = False

        ''' <summary>
        ''' A non-null value puts the control in print mode; IsPrint, HideSelection, ColorRenderMode
        ''' and the graphics helpers all test it.
        ''' </summary>
        Private m_printDocument As UltraSchedulePrintDocument = Nothing
        ''' <summary>
        ''' Bitmaps decoded on first read from embedded resources. Their source streams are stored
        ''' beside them because a Bitmap built from a stream needs that stream to stay open; Dispose
        ''' releases both.
        ''' </summary>
        Private m_reminderSymbol As Image = Nothing
        Private m_recurrenceSymbol As Image = Nothing
        Private m_varianceSymbol As Image = Nothing
        ''' <summary>
        ''' Tri-state cache: Default means the installed fonts have not been scanned yet.
        ''' IsMSOutlookFontAvailable replaces it with True or False on the first read.
        ''' </summary>
        Private m_isMSOutlookFontAvailable As DefaultableBoolean = DefaultableBoolean.Default
        Private reminderSymbolStream As Stream = Nothing
        Private recurrenceSymbolStream As Stream = Nothing
        Private varianceSymbolStream As Stream = Nothing

        ''' <summary>
        ''' Selects the primary or the alternate selection settings on CalendarInfo; the
        ''' SelectedDateRanges, MaxSelectedDays and SelectTypeDay properties below follow it.
        ''' </summary>
        Private m_useAlternateSelectedDateRanges As Boolean = False


        'Property Change Notification
        '
        ' SubObjectPropChangeHandler
        '
        Private m_subObjectPropChangeHandler As SubObjectPropChangeEventHandler = Nothing

        ' DisposedHandler 
        '
        Private m_disposedEventHandler As EventHandler = Nothing

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Only derived classes can construct this MustInherit base.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

#End Region


#Region "Method Overrides/Overloads"

        ''' <summary>
        ''' Every change inside the appearances collection is reported under the single Appearances
        ''' id, whichever appearance changed. Changes from any other source keep their own PropId.
        ''' </summary>
        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)

            If propChangeInfo.Source Is m_appearances Then
                ' Tell the grid to dirty itself.  
                '
                NotifyPropChange(PropertyIds.Appearances)
            Else
                NotifyPropChange(propChangeInfo.PropId)
            End If
        End Sub

        ''' <summary>
        ''' Called on every change of the attached calendar info: lazy creation, replacement,
        ''' disposal elsewhere and control disposal, with newInfo Nothing when detaching. In design
        ''' mode a newly attached info is filled with sample owners.
        ''' </summary>
        Protected Overridable Sub OnCalendarInfoAttach(ByVal newInfo As UltraCalendarInfo, ByVal oldInfo As UltraCalendarInfo)
            If Not newInfo Is Nothing Then
                If Me.DesignMode Then newInfo.Owners.InitializeDesignTimeSampleOwners()
            End If
        End Sub

        ''' <summary>
        ''' Empty hook for subclasses; called in the same situations as OnCalendarInfoAttach, with
        ''' oldLook set so handlers can unhook it.
        ''' </summary>
        Protected Overridable Sub OnCalendarLookAttach(ByVal newLook As UltraCalendarLook, ByVal oldLook As UltraCalendarLook)
        End Sub


        ''' <summary>
        ''' FlatMode and SupportThemes change how child UI elements draw, so those are dirtied
        ''' before the base class raises the change. Every other id passes straight to the base.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(ByVal e As Infragistics.Win.PropertyChangedEventArgs)
            If TypeOf e.ChangeInfo.PropId Is UltraControlPropIds Then
                Select Case CType(e.ChangeInfo.PropId, UltraControlPropIds)
                    Case UltraControlPropIds.FlatMode, UltraControlPropIds.SupportThemes
                        If (Not Me.ControlUIElement Is Nothing) Then
                            Me.ControlUIElement.DirtyChildElements()
                        End If
                End Select
            End If
            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' In print mode text is measured with the print document's graphics so sizes match the
        ''' printed page; otherwise the shared cached graphics from DrawUtility is used. Each call
        ''' should be paired with ReleaseCachedGraphics.
        ''' </summary>
        Friend Function GetCachedGraphics() As Graphics

            If Me.IsPrint Then
                Return Me.PrintDocument.GetMeasurementGraphics()
            End If

            Return DrawUtility.GetCachedGraphics(Me)

        End Function

        ''' <summary>
        ''' Only the screen path gives the graphics back to DrawUtility; in print mode the graphics
        ''' came from the print document and is not released here.
        ''' </summary>
        Friend Sub ReleaseCachedGraphics(ByVal g As Graphics)
            ' BR09388
            ' Added GetCachedGraphics to pass in the control for printing scenario. See that method. 
            '
            If Not Me.IsPrint Then
                DrawUtility.ReleaseCachedGraphics(g)
            End If
        End Sub

        ''' <summary>
        ''' Looks up the calendar's own day object for the framework weekday and defers to the
        ''' object-based overload.
        ''' </summary>
        Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As System.DayOfWeek) As Boolean
            Return Me.IsDayOfWeekVisible(Me.CalendarInfo.DaysOfWeek(dayOfWeek))
        End Function

        ' Introducing Print and Export capabilities
        '
        Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As DayOfWeekEnum) As Boolean
            Return Me.IsDayOfWeekVisible(Me.CalendarInfo.DaysOfWeek(dayOfWeek))
        End Function

        ''' <summary>
        ''' The print document decides visibility while printing. Otherwise a null day counts as
        ''' hidden and the day's own Visible flag is the answer.
        ''' </summary>
        Friend Function IsDayOfWeekVisible(ByVal dayOfWeek As DayOfWeek) As Boolean
            If Me.IsPrint Then
                Return Me.PrintDocument.IsDayOfWeekVisible(dayOfWeek, Me)
            End If

            Return Not IsNothing(dayOfWeek) AndAlso dayOfWeek.Visible
        End Function

        ' Method to get the first visible day in the DaysOfWeek Collection
        '
        Friend Function GetFirstVisibleDay() As DayOfWeek
            ' The collection's first visible day can still be hidden by the print document's
            ' rules. In that case IsDayOfWeekVisible rejects it and the search moves forward
            ' through GetNextVisibleDay.
            Dim firstDayOfWeek As DayOfWeek = Me.CalendarInfo.DaysOfWeek.GetFirstVisibleDay()
            ' A null day is returned unchanged rather than searched past.
            If Me.IsDayOfWeekVisible(firstDayOfWeek) OrElse IsNothing(firstDayOfWeek) Then
                Return firstDayOfWeek
            End If

            Return Me.GetNextVisibleDay(firstDayOfWeek.DayOfTheWeek)
        End Function

        ''' <summary>
        ''' Asks the collection for the next visible day, then keeps stepping while
        ''' IsDayOfWeekVisible rejects the result, because print mode can hide days the collection
        ''' reports as visible.
        ''' </summary>
        Friend Function GetNextVisibleDay(ByVal dayOfTheWeek As DayOfWeekEnum) As DayOfWeek
            Dim nextDayOfWeek As DayOfWeek = Me.CalendarInfo.DaysOfWeek.GetNextVisibleDay(dayOfTheWeek)
            If Me.IsDayOfWeekVisible(nextDayOfWeek) OrElse IsNothing(nextDayOfWeek) Then
                Return nextDayOfWeek
            End If


            ' If the nextVisible day results in a day that is not visible, loop until 
            ' it eventually results in reaching/returning the first visible day in DaysOfWeek
            ' 
            Dim i As Integer
            ' The first lookup plus six more makes seven, one for each weekday, so the search ends
            ' with Nothing instead of cycling when no day passes.
            For i = 0 To 5
                ' Each step starts from the day just found, not from the original argument, so the
                ' walk moves one visible day further each time.
                nextDayOfWeek = Me.CalendarInfo.DaysOfWeek.GetNextVisibleDay(nextDayOfWeek.DayOfTheWeek)
                If Me.IsDayOfWeekVisible(nextDayOfWeek) Then
                    Return nextDayOfWeek
                End If
            Next

            ' if a visible day is not found, return nothing
            Return Nothing

        End Function

        ''' <summary>
        ''' Backward counterpart of GetNextVisibleDay: first lookup, then up to six more steps, and
        ''' Nothing when no day passes.
        ''' </summary>
        Friend Function GetPreviousVisibleDay(ByVal dayOfTheWeek As DayOfWeekEnum) As DayOfWeek
            Dim previousDayOfWeek As DayOfWeek = Me.CalendarInfo.DaysOfWeek.GetPreviousVisibleDay(dayOfTheWeek)
            If Me.IsDayOfWeekVisible(previousDayOfWeek) OrElse IsNothing(previousDayOfWeek) Then
                Return previousDayOfWeek
            End If


            ' If the previous visible day results in a day that is not visible, loop until
            ' it eventually results in reaching/returning last visible day in DaysOfWeek
            '
            Dim i As Integer
            For i = 0 To 5
                previousDayOfWeek = Me.CalendarInfo.DaysOfWeek.GetPreviousVisibleDay(previousDayOfWeek.DayOfTheWeek)
                If Me.IsDayOfWeekVisible(previousDayOfWeek) Then
                    Return previousDayOfWeek
                End If
            Next

            ' if a visible day is not found, return nothing
            Return Nothing
        End Function

#End Region


#Region "Properties"
#Region "Public bindable properties that are settable at run-time"

        ''' <summary>
        ''' The getter creates a control-owned instance on first read. It subscribes Disposed and
        ''' the appointment-dialog event, puts the instance in the private container so it is
        ''' disposed with the control, then calls OnCalendarInfoAttach with no old value.
        ''' </summary>
        <LocalizedCategory("LC_Data"), _
        DefaultValue(CStr(Nothing)), _
        TypeConverter(GetType(CalendarInfoConverter))> _
        Property CalendarInfo() As UltraCalendarInfo
            Get
                If m_calendarInfo Is Nothing Then
                    m_calendarInfo = New UltraCalendarInfo(Me)
                    AddHandler m_calendarInfo.Disposed, DisposedEventHandler

                    AddHandler m_calendarInfo.BeforeDisplayAppointmentDialog, AddressOf Me.OnBeforeDisplayAppointmentDialog

                    ' Only instances created here go into the container. An info assigned through
                    ' the setter is not disposed when the control is disposed.
                    ComponentContainer.Add(m_calendarInfo)
                    OnCalendarInfoAttach(m_calendarInfo, Nothing)
                End If

                Return m_calendarInfo
            End Get

            Set(ByVal Value As UltraCalendarInfo)
                ' Assigning the instance already attached does nothing, so handlers are never
                ' subscribed twice.
                If Not Value Is m_calendarInfo Then

                    Dim oldInfo As UltraCalendarInfo = m_calendarInfo

                    ' The old info is unhooked before the swap so its events no longer reach this
                    ' control.
                    If Not oldInfo Is Nothing Then
                        RemoveHandler oldInfo.Disposed, DisposedEventHandler

                        RemoveHandler oldInfo.BeforeDisplayAppointmentDialog, AddressOf Me.OnBeforeDisplayAppointmentDialog


                        ' Remove that old baby from the component container
                        '
                        If Not m_componentContainer Is Nothing Then
                            ' Removes and disposes the first UltraCalendarInfo found in the
                            ' container. Only the getter adds one, so this affects only a
                            ' control-created instance. Its Disposed handler was already removed
                            ' above, so disposing it does not re-enter OnDisposed.
                            For Each comp As IComponent In m_componentContainer.Components
                                If TypeOf comp Is UltraCalendarInfo Then
                                    m_componentContainer.Remove(comp)
                                    comp.Dispose()
                                    Exit For
                                End If
                            Next
                        End If

                    End If

                    ' BR09655
                    ' Don't put the new calendar info in the component container, it is done in the 
                    ' Get method, and we will put the new item in the container in there if it does
                    ' not exist yet and we need one by a Get.

                    m_calendarInfo = Value
                    ' Value may be Nothing. The field then stays empty until the next Get creates
                    ' a fresh owned instance.
                    If m_calendarInfo IsNot Nothing Then
                        AddHandler m_calendarInfo.Disposed, DisposedEventHandler

                        AddHandler m_calendarInfo.BeforeDisplayAppointmentDialog, AddressOf Me.OnBeforeDisplayAppointmentDialog

                    End If

                    ' The previous info is passed so subclasses can detach from it.
                    OnCalendarInfoAttach(m_calendarInfo, oldInfo)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same lifecycle as CalendarInfo: lazy owned creation, a container entry, a Disposed
        ''' subscription and an attach hook call, but without the appointment-dialog event.
        ''' </summary>
        <LocalizedCategory("LC_Appearance"), _
        DefaultValue(CStr(Nothing)), _
        TypeConverter(GetType(CalendarLookConverter))> _
        Property CalendarLook() As UltraCalendarLook
            Get
                If m_calendarLook Is Nothing Then
                    m_calendarLook = New UltraCalendarLook(Me)
                    AddHandler m_calendarLook.Disposed, DisposedEventHandler
                    ComponentContainer.Add(m_calendarLook)
                    OnCalendarLookAttach(m_calendarLook, Nothing)
                End If

                Return m_calendarLook
            End Get

            Set(ByVal Value As UltraCalendarLook)
                If Not Value Is m_calendarLook Then

                    Dim oldLook As UltraCalendarLook = m_calendarLook

                    If Not oldLook Is Nothing Then
                        RemoveHandler oldLook.Disposed, DisposedEventHandler
                        If Not m_componentContainer Is Nothing Then
                            ' Removes and disposes only the look that the getter created. Its
                            ' Disposed handler is already gone, so no callback follows.
                            For Each comp As IComponent In m_componentContainer.Components
                                If TypeOf comp Is UltraCalendarLook Then
                                    m_componentContainer.Remove(comp)
                                    comp.Dispose()
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' A Nothing value leaves the field empty; the next Get then builds a new owned
                    ' look.
                    m_calendarLook = Value
                    If Not m_calendarLook Is Nothing Then
                        AddHandler m_calendarLook.Disposed, DisposedEventHandler
                    End If
                    OnCalendarLookAttach(m_calendarLook, oldLook)
                End If
            End Set
        End Property

        ' UWG1064
        ' The appearance collection is lazily instantiated in the Get.
        '
        <LocalizedCategory("LC_Appearance"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content), _
        LocalizedDescription("LD_UltraScheduleControlBase_P_Appearances")> _
        ReadOnly Property Appearances() As AppearancesCollection
            Get
                ' Created on the first read and wired to SubObjectPropChangeHandler, so edits to
                ' any appearance in it reach OnSubObjectPropChanged.
                If m_appearances Is Nothing Then
                    ' UWG1209
                    ' Don't allow deserialization of the appearance collection to
                    ' make it browsable.
                    m_appearances = New AppearancesCollection(Nothing)

                    ' Hook up in PropChangeNotification chain.
                    '
                    AddHandler m_appearances.SubObjectPropChanged, SubObjectPropChangeHandler
                End If

                Return m_appearances
            End Get
        End Property

        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeAppearances() As Boolean
            ' The collection is serialized only when it exists and holds at least one appearance;
            ' a never-read or empty collection is not written.
            If Not (m_appearances Is Nothing) AndAlso m_appearances.Count > 0 Then
                Return True
            End If

            Return False
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Overridable Sub ResetAppearances()
            ' Unhooks and drops the collection, and the next read creates an empty one; no
            ' property change is raised here.
            If Not m_appearances Is Nothing Then
                RemoveHandler m_appearances.SubObjectPropChanged, SubObjectPropChangeHandler
                m_appearances = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Setting a document enters print mode and setting Nothing returns to screen mode; nothing
        ''' else changes when it is set.
        ''' </summary>
        Friend Property PrintDocument() As UltraSchedulePrintDocument
            Get
                Return Me.m_printDocument
            End Get

            Set(ByVal Value As UltraSchedulePrintDocument)
                Me.m_printDocument = Value
            End Set
        End Property

        ''' <summary>
        ''' Print mode means exactly that a print document is assigned.
        ''' </summary>
        Friend ReadOnly Property IsPrint() As Boolean
            Get
                Return Not Me.m_printDocument Is Nothing
            End Get
        End Property

        ''' <summary>
        ''' Selection highlighting is hidden only while printing.
        ''' </summary>
        Friend ReadOnly Property HideSelection() As Boolean
            Get
                Return Me.IsPrint()
            End Get
        End Property

        ''' <summary>
        ''' The more-activity indicator is likewise hidden only while printing.
        ''' </summary>
        Friend ReadOnly Property HideMoreActivityIndicator() As Boolean
            Get
                Return Me.IsPrint()
            End Get
        End Property

        ''' <summary>
        ''' Uses the print document's color style while printing and full color on screen;
        ''' TodayBorderColor adjusts its result by this value.
        ''' </summary>
        Friend ReadOnly Property ColorRenderMode() As ColorRenderMode
            Get
                If Not Me.m_printDocument Is Nothing Then
                    Return Me.m_printDocument.PrintColorStyle
                End If
                Return Infragistics.Win.ColorRenderMode.Color
            End Get
        End Property


        ''' <summary>
        ''' Created on first use, so a control whose calendar objects are all supplied from outside
        ''' never allocates a container.
        ''' </summary>
        Private ReadOnly Property ComponentContainer() As System.ComponentModel.IContainer
            Get
                If (m_componentContainer Is Nothing) Then
                    m_componentContainer = New Container
                End If
                Return (m_componentContainer)
            End Get
        End Property


        ''' <summary>
        ''' Gets or sets a value that determines whether <see cref="UltraCalendarInfo.AlternateSelectedDateRanges"/> should be used for appointment selection.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>UseAlternateSelectedDateRanges</b> property determines whether <see cref="UltraCalendarInfo.SelectedDateRanges"/> or 
        ''' <see cref="UltraCalendarInfo.AlternateSelectedDateRanges"/> should be used for appointment selection.</p>
        ''' <p class="body">When the <b>UseAlternateSelectedDateRanges</b> is set to <b>False</b>, then <see cref="UltraCalendarInfo.SelectedDateRanges"/> are used. When the <b>UseAlternateSelectedDateRanges</b> property is set to <b>True</b> then <see cref="UltraCalendarInfo.AlternateSelectedDateRanges"/> are used.</p>
        ''' </remarks>
        ''' <seealso cref="UltraCalendarInfo.SelectedDateRanges"/>  <seealso cref="UltraCalendarInfo.AlternateSelectedDateRanges"/> 
        <LocalizedCategory("LC_Behavior")> _
        <DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        <LocalizedDescription("LD_UltraScheduleControlBase_P_UseAlternateSelectedDateRanges")> _
        Public Property UseAlternateSelectedDateRanges() As Boolean
            Get
                Return Me.m_useAlternateSelectedDateRanges
            End Get
            Set(ByVal value As Boolean)
                ' Only a real change stores the value and raises the notification, so assigning
                ' the current value causes no redraw.
                If value <> Me.m_useAlternateSelectedDateRanges Then
                    Me.m_useAlternateSelectedDateRanges = value
                    Me.NotifyPropChange(PropertyIds.UseAlternateSelectedDateRanges)
                End If
            End Set
        End Property
        <EditorBrowsable(EditorBrowsableState.Never)> _
        Protected Function ShouldSerializeUseAlternateSelectedDateRanges() As Boolean
            ' Serialized only when True, which matches the False value that
            ' ResetUseAlternateSelectedDateRanges restores.
            Return Me.m_useAlternateSelectedDateRanges
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overridable Sub ResetUseAlternateSelectedDateRanges()
            ' Resets through the property setter, so the change notification is raised if the
            ' value was True.
            Me.UseAlternateSelectedDateRanges = False
        End Sub

#End Region
#End Region

#Region "Events"

#End Region


#Region "Private Properties"

        ''' <summary>
        ''' One delegate is created and reused, so the AddHandler in Appearances and the
        ''' RemoveHandler in ResetAppearances refer to the same instance.
        ''' </summary>
        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If m_subObjectPropChangeHandler Is Nothing Then
                    m_subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                End If

                Return m_subObjectPropChangeHandler
            End Get

        End Property

        ''' <summary>
        ''' A single cached handler serves both the calendar info and the look; OnDisposed tells
        ''' them apart by the sender.
        ''' </summary>
        Private ReadOnly Property DisposedEventHandler() As EventHandler
            Get
                If Me.m_disposedEventHandler Is Nothing Then
                    Me.m_disposedEventHandler = New EventHandler(AddressOf OnDisposed)
                End If

                Return Me.m_disposedEventHandler
            End Get
        End Property

        ''' <summary>
        ''' Runs when an attached info or look is disposed by someone else. It unhooks the object,
        ''' clears the field and calls the attach hook with Nothing as new and the disposed object
        ''' as old. The next getter read then creates a replacement.
        ''' </summary>
        Private Sub OnDisposed(ByVal sender As Object, ByVal e As EventArgs)

            If sender Is Me.m_calendarLook Then
                RemoveHandler m_calendarLook.Disposed, DisposedEventHandler
                m_calendarLook = Nothing
                OnCalendarLookAttach(Nothing, TryCast(sender, UltraCalendarLook))
            ElseIf sender Is Me.m_calendarInfo Then
                RemoveHandler m_calendarInfo.Disposed, DisposedEventHandler

                RemoveHandler m_calendarInfo.BeforeDisplayAppointmentDialog, AddressOf Me.OnBeforeDisplayAppointmentDialog

                m_calendarInfo = Nothing
                ' m_calendarInfo was cleared just above, so the hook receives Nothing as the new
                ' info.
                OnCalendarInfoAttach(m_calendarInfo, TryCast(sender, UltraCalendarInfo))
            End If

        End Sub

        ''' <summary>
        ''' The look and then the info are detached, each with its hook call, before the container
        ''' is disposed. The container then disposes any owned instances, and since their Disposed
        ''' handlers are already removed, OnDisposed does not run.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not m_calendarLook Is Nothing Then
                    Dim oldLook As UltraCalendarLook = m_calendarLook
                    RemoveHandler m_calendarLook.Disposed, DisposedEventHandler
                    m_calendarLook = Nothing
                    OnCalendarLookAttach(Nothing, oldLook)
                End If

                If Not m_calendarInfo Is Nothing Then
                    Dim oldInfo As UltraCalendarInfo = m_calendarInfo
                    RemoveHandler m_calendarInfo.Disposed, DisposedEventHandler

                    RemoveHandler m_calendarInfo.BeforeDisplayAppointmentDialog, AddressOf Me.OnBeforeDisplayAppointmentDialog

                    m_calendarInfo = Nothing
                    OnCalendarInfoAttach(Nothing, oldInfo)
                End If

                If Not m_componentContainer Is Nothing Then
                    m_componentContainer.Dispose()
                    m_componentContainer = Nothing
                End If

                ' Each symbol stream is closed and its field cleared; the bitmaps built from those
                ' streams are disposed next.
                If Not reminderSymbolStream Is Nothing Then
                    reminderSymbolStream.Close()
                    reminderSymbolStream = Nothing
                End If

                If Not recurrenceSymbolStream Is Nothing Then
                    recurrenceSymbolStream.Close()
                    recurrenceSymbolStream = Nothing
                End If

                If Not varianceSymbolStream Is Nothing Then
                    varianceSymbolStream.Close()
                    varianceSymbolStream = Nothing
                End If

                If Not m_reminderSymbol Is Nothing Then
                    m_reminderSymbol.Dispose()
                    m_reminderSymbol = Nothing
                End If

                If Not m_recurrenceSymbol Is Nothing Then
                    m_recurrenceSymbol.Dispose()
                    m_recurrenceSymbol = Nothing
                End If

                If Not m_varianceSymbol Is Nothing Then
                    m_varianceSymbol.Dispose()
                    m_varianceSymbol = Nothing
                End If
            End If
            ' The base Dispose is called in both cases, whether or not disposing is True.
            MyBase.Dispose(disposing)

        End Sub

#End Region


#Region "Protected Methods"

        ''' <summary>
        ''' Adapts the calendar info's BeforeDisplayAppointmentDialog event to the protected
        ''' overridable hook, discarding the sender.
        ''' </summary>
        Private Sub OnBeforeDisplayAppointmentDialog(ByVal sender As Object, ByVal e As DisplayAppointmentDialogEventArgs)
            OnBeforeDisplayAppointmentDialog(e)

        End Sub

        ''' <summary>
        ''' Empty by default; subclasses override it to react before the appointment dialog is
        ''' shown.
        ''' </summary>
        Protected Overridable Sub OnBeforeDisplayAppointmentDialog(ByVal args As DisplayAppointmentDialogEventArgs)
        End Sub

        Protected Function PerformAction(ByVal param1 As Integer, ByVal param2 As Boolean, _
        ByVal param3 As Boolean) As Boolean
            Return False
        End Function


        ''' <summary>
        ''' Let other objects push key events into this control so its own OnKeyDown, OnKeyPress and
        ''' OnKeyUp logic runs as if the control had received them.
        ''' </summary>
        Friend Sub OnKeyDownForwarded(ByVal e As KeyEventArgs)
            OnKeyDown(e)
        End Sub

        Friend Sub OnKeyPressForwarded(ByVal e As KeyPressEventArgs)
            OnKeyPress(e)
        End Sub

        Friend Sub OnKeyUpForwarded(ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        ''' <summary>
        ''' Same forwarding for mouse-up, which runs this control's OnMouseUp.
        ''' </summary>
        Friend Sub ForwardMouseUp(ByVal e As MouseEventArgs)
            OnMouseUp(e)
        End Sub

        ''' <summary>
        ''' Characters typed with Control held are not claimed as input, so Ctrl combinations go
        ''' through normal key preprocessing; every other character goes to the control.
        ''' </summary>
        Protected Overrides Function IsInputChar(ByVal charCode As Char) As Boolean

            If (ModifierKeys And Keys.Control) = Keys.Control Then
                Return False
            End If

            Return True

        End Function

#End Region


#Region "Internal Methods"

        ''' <summary>
        ''' Replaces any instances of "dddd" or "ddd" with the appropriate phrase from the DaysOfWeek Collection
        ''' </summary>
        Friend Sub ApplyDayOfWeekDescriptionToFormatString(ByVal [date] As DateTime, ByRef formatString As String)

            ' The calendar's day object for the date's weekday supplies the custom names.
            Dim dayOfWeek As DayOfWeek = Me.CalendarInfo.DaysOfWeek([date].DayOfWeek)

            If IsNothing(dayOfWeek) Then
                Return
            End If

            If formatString Is Nothing OrElse formatString = String.Empty Then
                Return
            End If

            ' if there are no day of week descriptions, there will be no action
            '
            If dayOfWeek.LongDescription Is Nothing OrElse dayOfWeek.LongDescription.Length = 0 Then
                If dayOfWeek.ShortDescription Is Nothing OrElse dayOfWeek.ShortDescription.Length = 0 Then
                    Return
                End If
            End If

            ' The long form is replaced first. Its replacement is quoted, so the later "ddd" pass
            ' skips it and cannot match three letters of "dddd". Example: "dddd, MMM d" with long
            ' description Monday becomes "'Monday', MMM d" and is unchanged by the "ddd" pass.
            If (Not dayOfWeek.LongDescription Is Nothing AndAlso dayOfWeek.LongDescription.Length > 0) Then
                ' Wrapping the description in single quotes makes DateTime formatting print it as
                ' literal text and makes later replacement passes skip it.
                Dim longDescription As New StringBuilder("'")
                longDescription.Append(dayOfWeek.LongDescription)
                longDescription.Append("'")

                ReplaceIfNotInsideLiteralString("dddd", longDescription.ToString(), formatString)
            End If

            'Finally, format the short day description
            '
            If (Not dayOfWeek.ShortDescription Is Nothing AndAlso dayOfWeek.ShortDescription.Length > 0) Then
                Dim shortDescription As New StringBuilder("'")
                shortDescription.Append(dayOfWeek.ShortDescription)
                shortDescription.Append("'")

                ReplaceIfNotInsideLiteralString("ddd", shortDescription.ToString(), formatString)
            End If
        End Sub

        ''' <summary>
        ''' Replaces any instances of "MMMM" or "MMM" with the appropriate phrase from the MonthsOfYear Collection
        ''' </summary>
        Friend Sub ApplyMonthOfYearDescriptionToFormatString(ByVal [date] As DateTime, ByRef formatString As String)

            ' MonthsOfYear is indexed by the date's month number, 1 through 12.
            Dim monthOfYear As MonthOfYear = Me.CalendarInfo.MonthsOfYear([date].Month)

            If IsNothing(monthOfYear) Then
                Return
            End If


            If formatString Is Nothing OrElse formatString.Length = 0 Then
                Return
            End If

            ' if there are no month of year descriptions, there will be no action
            '
            If monthOfYear.LongDescription Is Nothing OrElse monthOfYear.LongDescription.Length = 0 Then
                If monthOfYear.ShortDescription Is Nothing OrElse monthOfYear.ShortDescription.Length = 0 Then
                    Return
                End If
            End If

            ' Same ordering as the day version: the quoted "MMMM" replacement goes first so the
            ' "MMM" pass cannot split it.
            If (Not monthOfYear.LongDescription Is Nothing AndAlso monthOfYear.LongDescription.Length > 0) Then
                Dim longDescription As New StringBuilder("'")
                longDescription.Append(monthOfYear.LongDescription)
                longDescription.Append("'")
                ReplaceIfNotInsideLiteralString("MMMM", longDescription.ToString(), formatString)
            End If

            'Finally, format the short description
            '
            If (Not monthOfYear.ShortDescription Is Nothing AndAlso monthOfYear.ShortDescription.Length > 0) Then
                Dim shortDescription As New StringBuilder("'")
                shortDescription.Append(monthOfYear.ShortDescription)
                shortDescription.Append("'")
                ReplaceIfNotInsideLiteralString("MMM", shortDescription.ToString(), formatString)
            End If
        End Sub

        ''' <summary>
        ''' Trims characters from both ends, recursing, until the string starts and ends with d, M,
        ''' y or a quote. The string is passed ByRef, so each level sees the shortened value.
        ''' Example: ", d MMM yyyy." loses its trailing period, then the leading comma and space,
        ''' giving "d MMM yyyy".
        ''' </summary>
        Friend Shared Sub StripLiteralsOffEndsOfDateFormatString(ByRef val As String)

            If val Is Nothing OrElse val.Length = 0 Then
                Return
            End If

            If Not (val.EndsWith("d") OrElse val.EndsWith("M") _
                OrElse val.EndsWith("y") OrElse val.EndsWith("'")) Then

                val = val.Substring(0, val.Length - 1)
                StripLiteralsOffEndsOfDateFormatString(val)
            End If

            If Not (val.StartsWith("d") OrElse val.StartsWith("M") _
                OrElse val.StartsWith("y") OrElse val.StartsWith("'")) Then

                val = val.Substring(1, val.Length - 1)
                StripLiteralsOffEndsOfDateFormatString(val)
            End If

            Return

        End Sub 'StripLiteralsOffEndsOfDateFormatString

        ''' <summary>
        ''' Linear scan; returns False for null or empty text.
        ''' </summary>
        Friend Shared Function ContainsChar(ByVal text As String, ByVal character As Char) As Boolean
            If text Is Nothing OrElse text.Length = 0 Then
                Return False
            End If

            Dim j As Integer
            For j = 0 To text.Length - 1
                If text.Chars(j) = character Then
                    Return True
                End If
            Next

            Return False
        End Function


        ''' <summary>
        ''' Asserts and then demands the UnmanagedCode permission. Any exception from either call is
        ''' caught and reported as False; otherwise the result is True.
        ''' </summary>
        Friend Shared ReadOnly Property HasUnmanagedCodeRights() As Boolean
            Get
                Try
                    Dim secPerm As New SecurityPermission(SecurityPermissionFlag.UnmanagedCode)
                    secPerm.Assert()
                    secPerm.Demand()
                Catch
                    Return False
                End Try

                Return True

            End Get
        End Property

        ''' <summary>
        ''' The endpoints are tested first as a quick exit. Otherwise each calendar day from the
        ''' earlier date to the later one, inclusive, is checked until one is enabled. Example:
        ''' start March 5 and end March 2 are swapped and checked from March 2 to March 5.
        ''' </summary>
        Friend Function IsAnyDayInDateRangeEnabled(ByVal startDate As DateTime, ByVal endDate As DateTime) As Boolean

            If (Me.CalendarInfo.IsDateEnabled(startDate)) OrElse _
                (Me.CalendarInfo.IsDateEnabled(endDate)) Then

                ' immediately return
                Return True
            End If

            Dim currDate As DateTime = startDate.Date
            Dim finalDate As DateTime = endDate.Date

            'Assuming start and end occur in this order
            If startDate > endDate Then
                ' set the current date to be the end date and check each date up until
                ' you reach the start date
                currDate = endDate
                finalDate = startDate
            End If

            While currDate <= finalDate
                If Me.CalendarInfo.IsDateEnabled(currDate) Then
                    Return True
                End If

                currDate = currDate.AddDays(1)

            End While

            ' if no dates are enabled, return false
            Return False
        End Function


        ''' <summary>
        ''' Builds a short time from the culture's LongTimePattern: removes seconds and AM/PM
        ''' outside literals, trims stray separators, and appends the lowercase designator with no
        ''' space when the pattern uses a 12-hour clock. All-day or null appointments give an empty
        ''' string.
        ''' </summary>
        Friend Shared Function GetFormattedAppointmentTime(ByVal appointment As Appointment, ByVal endTime As Boolean) As String

            'days events will not have a start-end time
            If (appointment Is Nothing) OrElse appointment.AllDayEvent Then
                Return String.Empty
            End If

            ' Need to strip out the AM/PM designator, and add the lower-cased designator back in
            ' at the end of the formatted time so that it looks like it does in the ToolTip in MOM.
            ' 
            Dim AMDesignator As String = CultureInfo.CurrentCulture.DateTimeFormat.AMDesignator.ToLower(CultureInfo.CurrentCulture)
            Dim PMDesignator As String = CultureInfo.CurrentCulture.DateTimeFormat.PMDesignator.ToLower(CultureInfo.CurrentCulture)
            Dim dateTimeFormat As String = CultureInfo.CurrentCulture.DateTimeFormat.LongTimePattern


            ' Remove the seconds and the AM/PM designator.
            '
            ReplaceIfNotInsideLiteralString("s", String.Empty, dateTimeFormat)
            ' Example: "h:mm:ss tt" becomes "h:mm: tt" after removing "s", then "h:mm: " after
            ' removing "t"; the trim below leaves "h:mm".
            ReplaceIfNotInsideLiteralString("t", String.Empty, dateTimeFormat)

            StripLiteralsOffEndsOfTimeFormatString(dateTimeFormat)

            ' A lowercase h means a 12-hour clock, so the designator must be appended by hand
            ' after the AM/PM field was removed.
            Dim formatUses12HourClock As Boolean = ContainsChar(dateTimeFormat, "h"c)

            Dim formattedTime As String
            Dim dateTime As System.DateTime

            If endTime Then
                dateTime = appointment.EndDateTime
            Else
                dateTime = appointment.StartDateTime
            End If

            formattedTime = dateTime.ToString(dateTimeFormat)

            If formatUses12HourClock Then
                ' Hours 0 to 11 take the AM designator and 12 to 23 the PM one. Example: 14:30
                ' with "h:mm" gives "2:30" plus the lowercase PM designator.
                If dateTime.Hour < 12 Then
                    formattedTime += AMDesignator
                Else
                    formattedTime += PMDesignator
                End If
            End If

            Return formattedTime

        End Function

        ''' <summary>
        ''' Produces "start-end Subject (Location)", then a CRLF and the description cut to
        ''' MaxDescriptionLength characters. Empty subject or location parts are left out. All-day
        ''' or null appointments give an empty string.
        ''' </summary>
        Friend Shared Function GetAppointmentToolTipText(ByVal appointment As Appointment) As String

            'days events will not have a start-end time
            If (appointment Is Nothing) OrElse appointment.AllDayEvent Then
                Return String.Empty
            End If

            Dim sb As New StringBuilder(50)
            sb.Append(GetFormattedAppointmentTime(appointment, False))
            sb.Append("-"c)  ' ranges are delimited by a dash
            sb.Append(GetFormattedAppointmentTime(appointment, True))

            If (Not appointment.Subject Is Nothing AndAlso appointment.Subject.Length > 0) Then
                sb.Append(" "c)
                sb.Append(appointment.Subject)
            End If

            If (Not appointment.Location Is Nothing AndAlso appointment.Location.Length > 0) Then
                sb.Append(" (")
                sb.Append(appointment.Location)
                sb.Append(")")
            End If

            ' If there are any tooltip items beyond the subject and location, then append 
            ' them, but only in the case when the appointment is not a multi-day event. MOM 
            ' will not display multi-day events in this way.
            '
            If Not appointment.IsMultiDay OrElse appointment.EndDateTime.Subtract(appointment.StartDateTime) < New TimeSpan(1, 0, 0, 0) Then

                ' Need to append line-breaks between the already existing value and the additional
                ' item(s) we are about to add.
                '
                sb.Append(ControlChars.Cr).Append(ControlChars.Lf)
                ' Only the first MaxDescriptionLength (256) characters are kept.
                If appointment.Description.Length > MaxDescriptionLength Then	'truncate if too long
                    sb.Append(appointment.Description.Substring(0, MaxDescriptionLength))
                Else
                    sb.Append(appointment.Description)
                End If
            End If

            Return sb.ToString()

        End Function


        ''' <summary>
        ''' Time counterpart of the date trimmer: keeps trimming until both ends are h, H, m, s, t
        ''' or a quote, so "h:mm: " becomes "h:mm".
        ''' </summary>
        Friend Shared Sub StripLiteralsOffEndsOfTimeFormatString(ByRef val As String)

            If val Is Nothing OrElse val.Length = 0 Then
                Return
            End If

            If Not (val.EndsWith("h") OrElse val.EndsWith("H") OrElse val.EndsWith("m") _
                OrElse val.EndsWith("s") OrElse val.EndsWith("t") OrElse val.EndsWith("'")) Then

                val = val.Substring(0, val.Length - 1)
                StripLiteralsOffEndsOfTimeFormatString(val)
            End If

            If Not (val.StartsWith("h") OrElse val.StartsWith("H") OrElse val.StartsWith("m") _
                OrElse val.StartsWith("s") OrElse val.StartsWith("t") OrElse val.StartsWith("'")) Then

                val = val.Substring(1, val.Length - 1)
                StripLiteralsOffEndsOfTimeFormatString(val)
            End If

            Return

        End Sub 'StripLiteralsOffEndsOfTimeFormatString

        ''' <summary>
        ''' In the case of an odd number of quotes, remove the last one in the string
        ''' </summary>
        Friend Shared Sub CleanFormatString(ByRef formatString As String)
            If formatString Is Nothing OrElse formatString.Length = 0 Then
                Return
            End If

            ' Counts single quotes. One quote is removed; with an odd count above one, only the
            ' last quote is removed; an even count is left alone. Example: "d 'de' MMMM 'x"
            ' becomes "d 'de' MMMM x". The Finally block strips every backslash on each path,
            ' including the early Returns.
            Try
                Dim separator As Char = "'"c
                Dim i As Integer

                ' First Count the number of occurances of the separator
                '
                Dim count As Integer = 0
                For i = 0 To formatString.Length - 1
                    If formatString.Chars(i) = separator Then
                        count += 1
                    End If
                Next

                ' If there is only one quote, simply remove it
                '
                If count = 1 Then
                    formatString = formatString.Replace("'", "")
                    Return
                ElseIf count Mod 2 <> 0 Then
                    For i = formatString.Length - 1 To 1 Step -1
                        If formatString.Chars(i) = separator Then

                            ' if for some reason the string begins with a quote, remove the first quote
                            '
                            If i = 0 Then
                                formatString = formatString.Substring(1, formatString.Length - 1)
                                Return
                            ElseIf i = formatString.Length - 1 Then
                                formatString = formatString.Substring(0, formatString.Length - 1)
                                Return
                            Else
                                ' Splices out the quote at index i by joining the text before and
                                ' after it.
                                formatString = formatString.Substring(0, i) & formatString.Substring(i + 1, formatString.Length - (i + 1))
                                Return
                            End If
                        End If
                    Next
                End If
            Finally
                ' Remove any backslashes
                '
                formatString = formatString.Replace("\", String.Empty)
            End Try
            Return
        End Sub 'CleanFormatString

        ''' <summary>
        ''' Compares the parity of the date's month with today's month: True when one is odd and the
        ''' other even. Example: with today in March, June is True and November is False. December
        ''' and January alternate across the year boundary.
        ''' </summary>
        Friend Shared Function IsMonthAlternate(ByVal [date] As Date) As Boolean

            Dim thisMonth As Int32
            thisMonth = DateTime.Today.Month Mod 2

            Dim datesMonth As Int32
            datesMonth = [date].Month Mod 2

            Return thisMonth <> datesMonth

        End Function


        '/////
        '/////  This function is to be used to replace characters or strings within literal strings
        '/////  so as not to corrupt format strings if not necessary
        Friend Shared Sub ReplaceIfNotInsideLiteralString(ByVal oldValue As String, ByVal newValue As String, ByRef val As String)

            ' Splitting on single quotes puts unquoted text at even indexes and quoted text at odd
            ' ones. Only even pieces are rewritten, then the quotes are put back. Example:
            ' replacing "d" with "X" in "d 'de' MMMM" gives the pieces "d ", "de", " MMMM" and
            ' rebuilds "X 'de' MMMM".
            If (val Is Nothing) OrElse (val.Length = 0) Then
                Return
            End If

            ' Splitting the string is the easiest way to replace the characters 
            ' or strings of interest
            '
            Dim separator(0) As Char
            separator(0) = "'"c
            Dim strArray() As String = val.Split(separator)

            ' First thing to do is check to see if there is only one set of 
            ' literal strings
            ' If that is the case then there are no valid replacements to be performed
            '
            If strArray.Length = 2 Then
                val = val.Replace(separator(0).ToString(), String.Empty)
                Return
            End If

            Dim replace As Boolean = False
            Dim i As Int32

            ' Every other string from the split array will be what we're looking for
            '
            For i = 0 To strArray.Length - 1
                If i Mod 2 = 1 Then
                    replace = True
                Else
                    replace = False
                End If

                If Not replace Then
                    strArray(i) = strArray(i).Replace(oldValue, newValue)
                End If
            Next

            Dim joinedString As String = String.Empty
            Dim sep As Char = separator(0)

            For i = 0 To strArray.Length - 1
                ' Rebuild rules: a leading quote makes the empty first piece emit just a quote. A
                ' trailing quote makes the empty last piece emit just a quote. A last piece with
                ' no trailing quote is emitted bare, and every other piece is followed by a quote.
                If (val.StartsWith(sep.ToString()) AndAlso i = 0) OrElse _
                    (val.EndsWith(sep.ToString()) AndAlso i = strArray.Length - 1) Then
                    joinedString = joinedString & sep
                ElseIf (i = strArray.Length - 1) AndAlso (Not val.EndsWith(sep.ToString())) Then
                    joinedString += strArray(i)
                Else
                    joinedString = joinedString & strArray(i) & sep
                End If
            Next

            If joinedString.Length > 1 Then
                ' The rebuild emits an extra quote when the string ends with one. Example: "'abc'"
                ' rebuilds as "'abc''", and this step trims it back to "'abc'".
                If joinedString.Substring(joinedString.Length - 2, 2) = sep.ToString() & sep.ToString() Then
                    joinedString = joinedString.Substring(0, joinedString.Length - 1)
                End If
            End If

            val = joinedString
            Return
        End Sub 'ReplaceIfNotInsideLiteralString

        ''' <summary>
        ''' Will remove the year portion of a date format sting (using logic from MOM 2005)
        ''' </summary>
        Friend Shared Sub StripYearPortionFromFormatString(ByRef formatString As String)

            ' RemoveYear is tried first. Only if it throws does the older pattern-based method
            ' below run.
            Try
                Dim result As String = RemoveYear(formatString)
                formatString = result
                Return
            Catch
            End Try

            ' If the RemoveYear method didn't work, this is the previous method
            If Not ContainsChar(formatString, "'"c) Then
                formatString = formatString.Replace("y", String.Empty)
                Return
            End If

            Dim yearMonthPattern As String = CultureInfo.CurrentCulture.DateTimeFormat.YearMonthPattern
            Dim monthDayPattern As String = CultureInfo.CurrentCulture.DateTimeFormat.MonthDayPattern
            Dim longDatePattern As String = CultureInfo.CurrentCulture.DateTimeFormat.LongDatePattern
            Dim yearPortion As String = String.Empty
            Dim index As Int32 = -1
            Dim ret As Boolean = False

            ' Finds the longest prefix of MonthDayPattern that appears in YearMonthPattern. What
            ' is left of YearMonthPattern without it is treated as the year portion. Example:
            ' "MMMM yyyy" and "MMMM dd" give the prefix "MMMM " and the year portion "yyyy".
            Dim testValue As String = monthDayPattern
            While testValue.Length > 0
                index = yearMonthPattern.IndexOf(testValue)
                If index >= 0 Then
                    ret = True
                    Exit While
                End If

                testValue = testValue.Substring(0, testValue.Length - 1)
            End While

            ' When no prefix matches, the fallback removes y only outside literals.
            If Not ret Then
                ReplaceIfNotInsideLiteralString("y", String.Empty, formatString)
                Return
            End If

            yearPortion = yearMonthPattern
            yearPortion = yearPortion.Replace(testValue, String.Empty)
            formatString = formatString.Replace(yearPortion, String.Empty)

            ReplaceIfNotInsideLiteralString("y", String.Empty, formatString)
        End Sub 'StripYearPortionFromFormatString

        '/////
        '/////  This function is used by the StripYearPortionFromFormatString method
        '/////  so as not to corrupt format strings if not necessary
        '/////  Also performs the logic used in MOM 2005
        Private Shared Function RemoveYear(ByVal format As String) As String
            ' Splits the format into tokens: quoted literals, year runs, month runs, era "gg", day
            ' runs, separators, whitespace and other text. Month and day tokens are kept. A year
            ' token deletes the filler text gathered since the last month or day token, and filler
            ' is then skipped until the next month or day. Era tokens fall through every case and
            ' are dropped.
            Dim pattern As String = "(?<literals>('[^']*'))|(?<year>[y]+)|(?<month>[M]+)|(?<era>gg)|(?<day>d+)|(?<separator>[/,.]+)|(?<whitespace>[\f\n\r\t\v\x85\p{Z}]+)|(?<other>[^\f\n\r\t\v\x85\p{Z}'Mdgy]+)"
            Dim rexp As New Regex(pattern, RegexOptions.ExplicitCapture)
            Dim matchList As MatchCollection = rexp.Matches(format)
            Dim result As New StringBuilder()

            Dim startPos As Integer = -1
            Dim lastPosition As Integer = -1
            Dim encounteredYear As Boolean = False

            For Each m As Match In matchList
                ' Each match succeeds in exactly one named group. Groups(0) is the Match object
                ' itself and is excluded by the type check.
                For i As Integer = 0 To m.Groups.Count - 1
                    Dim g As Group = m.Groups(i)
                    If g.Success AndAlso g.GetType() IsNot GetType(Match) Then
                        Dim groupName As String = rexp.GroupNameFromNumber(i)
                        Select Case String.IsInterned(groupName)
                            Case "year"
                                ' startPos marks where filler began after the last month or day.
                                ' Example: "d MMMM yyyy" has its trailing space removed here and
                                ' becomes "d MMMM".
                                If startPos >= 0 Then
                                    Dim remove_length As Integer = result.Length - startPos
                                    result.Remove(startPos, remove_length)
                                End If
                                encounteredYear = True
                                ' eat this one
                                Exit Select

                            Case "month", "day"
                                encounteredYear = False

                                ' add a space if the previous component was the year
                                ' case format like mm/yy/dd
                                If lastPosition = result.Length Then
                                    result.Append(" "c)
                                End If

                                Dim currentLength As Integer = result.Length
                                result.Append(g.Value)
                                ' remember tail of the string
                                lastPosition = result.Length
                                startPos = -1
                                Exit Select
                            Case "separator", "literals", "whitespace", "other"
                                ' don't need to remove spaces between literals if we did not meet year
                                If Not encounteredYear Then
                                    If startPos = -1 Then
                                        ' Only the first piece of a filler run sets startPos, so a
                                        ' later year token removes the whole run.
                                        startPos = result.Length
                                    End If

                                    result.Append(g.Value)
                                    Dim currentLength As Integer = result.Length
                                End If
                        End Select
                    End If
                Next
            Next

            Return result.ToString()
        End Function

        ''' <summary>
        ''' True when the form is the application's active form, or when it is the active MDI child
        ''' of its MDI parent; a null form is never active.
        ''' </summary>
        Friend Shared Function IsFormActive(ByVal form As Form) As Boolean
            ' nothing can certainly not be active
            If form Is Nothing Then
                Return False
            End If

            ' if the active form is our form, then return true
            '
            If form Is System.Windows.Forms.Form.ActiveForm Then
                Return True
            End If

            ' if our form is an MDI child of a container form, check if our form is the 
            ' MDI child of the active form.
            '
            If form.IsMdiChild _
                AndAlso Not form.MdiParent Is Nothing _
                AndAlso form Is form.MdiParent.ActiveMdiChild Then

                Return True
            End If

            ' the form is not active.
            '
            Return False
        End Function

        ''' <summary>
        ''' Returns the text before the first line feed. A carriage return just before it is kept,
        ''' so "ab" CR LF "cd" gives "ab" followed by CR. Text without a line feed is returned
        ''' whole.
        ''' </summary>
        Friend Shared Function GetFirstLineOfString(ByVal text As String) As String

            If text Is Nothing OrElse text.Length = 0 Then
                Return String.Empty
            End If

            Dim foundLineEnding As Boolean = False
            Dim i As Int32
            For i = 0 To text.Length - 1
                If text.Chars(i) = ControlChars.Lf Then
                    foundLineEnding = True
                    Exit For
                End If
            Next

            If Not foundLineEnding Then
                Return text
            End If

            Return text.Substring(0, i)

        End Function

#End Region

#Region "Internal Properties"

        ''' <summary>
        ''' Exposes the protected DesignMode value to other types in the assembly.
        ''' </summary>
        Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return Me.DesignMode
            End Get
        End Property


        ''' <summary>
        ''' Nothing unless a subclass also implements IEmbeddableEditorOwner.
        ''' </summary>
        Friend ReadOnly Property EditorInfoProvider() As IEmbeddableEditorOwner
            Get
                Return TryCast(Me, IEmbeddableEditorOwner)
            End Get
        End Property

#End Region


#Region "Public Methods"
#End Region

#Region "ISupportInitialize implementation"

        ''' <summary>
        ''' Explicit private implementation. BeginInit sets the flag before calling OnBeginInit, so
        ''' the hook already sees IsInitializing as True.
        ''' </summary>
        Private Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            m_isInitializing = True
            OnBeginInit()
        End Sub

        ''' <summary>
        ''' The flag is cleared before OnEndInit, so IsInitializing is already False inside that
        ''' hook.
        ''' </summary>
        Private Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            m_isInitializing = False
            OnEndInit()
        End Sub

#End Region

#Region "Protected OnBeginInit/OnEndInit Methods"

        Protected Overridable Sub OnBeginInit()

        End Sub

        Protected Overridable Sub OnEndInit()

        End Sub

#End Region

#Region "Internal Properties, ISupportInitialize implementation and others"

        Friend ReadOnly Property IsInitializing() As Boolean
            Get
                Return m_isInitializing
            End Get
        End Property

        ''' <summary>
        ''' (propId And X) = propId holds when every bit of propId lies within X. The result is
        ''' False for any single listed color, alpha or background-image id, and also for zero. Any
        ''' other id returns True.
        ''' </summary>
        Friend Shared Function ShouldDirtyElementsOnAppearancePropChange(ByVal propId As AppearancePropIds) As Boolean

            '/////
            '/////  Try not to dirty elements in CalendarDataArea if we have the following
            '/////  properties modified cause they are populated in the Appointment class and
            '/////  it would be wise to reuse the UI elements until those element actually is scrolled
            '/////  out of view
            If (propId And AppearancePropIds.AlphaLevel) = propId OrElse _
                     (propId And AppearancePropIds.BackColor) = propId OrElse _
                     (propId And AppearancePropIds.BackColor2) = propId OrElse _
                     (propId And AppearancePropIds.BackColorAlpha) = propId OrElse _
                        (propId And AppearancePropIds.BackColorDisabled) = propId OrElse _
                        (propId And AppearancePropIds.BorderAlpha) = propId OrElse _
                        (propId And AppearancePropIds.BorderColor) = propId OrElse _
                        (propId And AppearancePropIds.BorderColor3DBase) = propId OrElse _
                        (propId And AppearancePropIds.ForeColor) = propId OrElse _
                        (propId And AppearancePropIds.ForeColorDisabled) = propId OrElse _
                        (propId And AppearancePropIds.ForegroundAlpha) = propId OrElse _
                        (propId And AppearancePropIds.ImageAlpha) = propId OrElse _
                        (propId And AppearancePropIds.ImageBackground) = propId OrElse _
                        (propId And AppearancePropIds.ImageBackgroundAlpha) = propId OrElse _
                        (propId And AppearancePropIds.ThemedElementAlpha) = propId Then

                Return False
            End If
            Return True

        End Function


        Friend ReadOnly Property ThemesActive() As Boolean
            Get
                ' All four conditions must hold: the control allows themes, the platform supports
                ' them, a theme is active, and application controls are themed.
                Return Me.SupportThemes AndAlso XPThemes.ThemesSupported AndAlso XPThemes.IsThemeActive AndAlso XPThemes.AppControlsThemeThemed
            End Get
        End Property


        '/////
        '/////  This function returns the today border color based on the style and whether themes are active
        Friend ReadOnly Property TodayBorderColor() As Color
            Get
                ' if we have no border, return empty
                If Me.CalendarLook.ViewStyle = ViewStyle.OneNote Then
                    Return Color.Empty
                End If

                Dim todayBorder As Color

                'If the user has set this Appearance's BorderColor explicitly, then
                'use that Appearance's BorderColor instead of the default
                '
                If Me.CalendarLook.HasTodayHeaderAppearance AndAlso Me.CalendarLook.TodayHeaderAppearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                    todayBorder = Me.CalendarLook.TodayHeaderAppearance.BorderColor
                ElseIf Me.CalendarLook.ViewStyle = ViewStyle.Office2003 Then
                    todayBorder = Outlook2003Colors.GetTodayBorderColor(Me.SupportThemes)
                Else
                    todayBorder = VisualStudio2005ColorTable.Colors.ToolBorder
                End If

                ' Print mode can ask for grayscale, which converts the color, or monochrome, which
                ' drops the border.
                Select Case Me.ColorRenderMode
                    Case Infragistics.Win.ColorRenderMode.Color
                        Return todayBorder
                    Case Infragistics.Win.ColorRenderMode.GrayScale
                        Return DrawUtility.ConvertToGrayScale(todayBorder)
                    Case Infragistics.Win.ColorRenderMode.Monochrome
                        Return Color.Empty
                End Select

                ' Any other render mode value returns the color unchanged.
                Return todayBorder
            End Get
        End Property


        ''' <summary>
        ''' Decoded from the embedded bitmap on first read and cached. The stream stays referenced
        ''' for the bitmap's lifetime, and Dispose closes both.
        ''' </summary>
        Friend ReadOnly Property ReminderSymbol() As Image
            Get
                If m_reminderSymbol Is Nothing Then
                    Dim reminderSymbolSource As System.Type = GetType(UltraScheduleControlBase)
                    reminderSymbolStream = reminderSymbolSource.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "reminder_symbol.bmp")
                    m_reminderSymbol = New Bitmap(Me.reminderSymbolStream)
                End If
                Return Me.m_reminderSymbol
            End Get
        End Property

        ''' <summary>
        ''' Same lazy load-and-cache pattern as ReminderSymbol, using the recurrence bitmap.
        ''' </summary>
        Friend ReadOnly Property RecurrenceSymbol() As Image
            Get
                If m_recurrenceSymbol Is Nothing Then
                    Dim recurrenceSymbolSource As System.Type = GetType(UltraScheduleControlBase)
                    recurrenceSymbolStream = recurrenceSymbolSource.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "recurrence_symbol.bmp")
                    m_recurrenceSymbol = New Bitmap(Me.recurrenceSymbolStream)
                End If

                Return Me.m_recurrenceSymbol
            End Get
        End Property

        ''' <summary>
        ''' Same lazy pattern again, for the variance bitmap.
        ''' </summary>
        Friend ReadOnly Property VarianceSymbol() As Image
            Get
                If m_varianceSymbol Is Nothing Then
                    Dim varianceSymbolSource As System.Type = GetType(UltraScheduleControlBase)
                    varianceSymbolStream = varianceSymbolSource.Module.Assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "variance_symbol.bmp")
                    m_varianceSymbol = New Bitmap(Me.varianceSymbolStream)
                End If
                Return Me.m_varianceSymbol
            End Get
        End Property


        ''' <summary>
        ''' Scans the installed font families once, comparing names exactly with case. The answer is
        ''' cached in the tri-state field, so later reads only compare the field.
        ''' </summary>
        Friend ReadOnly Property IsMSOutlookFontAvailable() As Boolean
            Get
                If Me.m_isMSOutlookFontAvailable = DefaultableBoolean.Default Then
                    Dim installedFonts As New InstalledFontCollection
                    If installedFonts Is Nothing Then Return False

                    ' Stored as False before the scan, so a search that finds nothing still caches
                    ' a negative answer.
                    Me.m_isMSOutlookFontAvailable = DefaultableBoolean.False

                    Dim i As Integer
                    For i = 0 To installedFonts.Families.GetLength(0) - 1

                        Dim family As FontFamily = installedFonts.Families(i)
                        If family.Name = "MS Outlook" Then
                            Me.m_isMSOutlookFontAvailable = DefaultableBoolean.True
                            Exit For
                        End If
                    Next
                End If

                Return Me.m_isMSOutlookFontAvailable = DefaultableBoolean.True
            End Get
        End Property

        ''' <summary>
        ''' These three properties choose between the primary and alternate selection settings on
        ''' CalendarInfo by UseAlternateSelectedDateRanges, so callers need not test the flag.
        ''' </summary>
        Friend ReadOnly Property SelectedDateRanges() As SelectedDateRanges
            Get
                If Not Me.UseAlternateSelectedDateRanges Then
                    Return Me.CalendarInfo.SelectedDateRanges
                End If

                Return Me.CalendarInfo.AlternateSelectedDateRanges
            End Get
        End Property

        Friend ReadOnly Property MaxSelectedDays() As Integer
            Get
                If Not Me.UseAlternateSelectedDateRanges Then
                    Return Me.CalendarInfo.MaxSelectedDays
                End If

                Return Me.CalendarInfo.MaxAlternateSelectedDays
            End Get
        End Property

        Friend ReadOnly Property SelectTypeDay() As SelectType
            Get
                If Not Me.UseAlternateSelectedDateRanges Then
                    Return Me.CalendarInfo.SelectTypeDay
                End If

                Return Me.CalendarInfo.AlternateSelectTypeDay
            End Get
        End Property
        ''' <summary>
        ''' Returns the system highlight color except for the second view style tested. There, a
        ''' reported theme name other than the one compared selects a color from the library's color
        ''' table. Subclasses may override.
        ''' </summary>
        Friend Overridable ReadOnly Property DefaultSelectedDateBackColor() As Color
            Get
                Select Case Me.CalendarLook.ViewStyle
                    Case ViewStyle.Office2003
                        Return SystemColors.Highlight
                    Case ViewStyle.VisualStudio2005
                        If XPThemes.CurrentThemeName Is Nothing OrElse XPThemes.CurrentThemeName.Equals("Metallic") Then
                            Return SystemColors.Highlight
                        Else
                            Return VisualStudio2005ColorTable.Colors.HighlightMouseDownGradientLight
                        End If
                End Select
                Return SystemColors.Highlight
            End Get
        End Property

#End Region

    End Class 'UltraScheduleControlBase
End Namespace
