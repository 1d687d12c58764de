#Region "Imports"

Imports System.Security
Imports System.Security.Permissions
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinSchedule.DayView

#End Region

Namespace Infragistics.Win.UltraWinSchedule

    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Implements ISelectionManager


#Region "Member Variables"



        ' The day view needs to support 24 hour times, so the index is an Integer.













#End Region

#Region "Internal Properties"

        Friend ReadOnly Property TimeSlotHeight() As Integer

            Get

                ' The flag stops a nested read made during this calculation from starting it
                ' again. That nested read skips to the stretch step and uses whatever height is
                ' already stored in _timeSlotHeight.
                If Me.timeSlotHeightDirty AndAlso Not Me.inTimeSlotHeight_get Then

                    Me.inTimeSlotHeight_get = True

                    ' Get the timeslot height based on the calculated font.
                    '
                    Dim fontName As String
                    Dim fontSize As Single
                    Dim sizeText As Size

                    fontSize = DayView.AppointmentUIElement.FONT_SIZE
                    fontName = ""

                    ' The largest font size wins. The font name comes from the first appearance
                    ' that supplies one: the calendar look's appointment appearance, then the
                    ' control appearance, then the default name.
                    If Me.CalendarLook.HasAppointmentAppearance Then
                        Dim fontData As Infragistics.Win.FontData = CalendarLook.AppointmentAppearance.FontData

                        If fontData.SizeInPoints > fontSize Then
                            fontSize = fontData.SizeInPoints
                        End If

                        If fontName.Length = 0 AndAlso fontData.Name IsNot Nothing Then
                            fontName = fontData.Name
                        End If

                    End If

                    If Me.HasAppearance Then
                        Dim fontData As Infragistics.Win.FontData = Me.Appearance.FontData

                        If fontData.SizeInPoints > fontSize Then
                            fontSize = fontData.SizeInPoints
                        End If

                        If fontName.Length = 0 AndAlso Not fontData.Name Is Nothing Then
                            fontName = fontData.Name
                        End If

                    End If

                    If fontName.Length = 0 Then
                        fontName = DayView.AppointmentUIElement.FONT_NAME
                    End If

                    ' Get the appearance data without allowing the theme to interfere.
                    '
                    Dim data As New AppearanceData()

                    ' If the font cannot be created or measured with the resolved name, the same
                    ' size is measured with Tahoma instead.
                    Try
                        Dim font As New Font(fontName, fontSize)
                        sizeText = Me.MeasureString(data, font, "Wy")
                        font.Dispose()
                    Catch
                        Dim fallbackFont As New Font("Tahoma", fontSize)
                        sizeText = Me.MeasureString(data, fallbackFont, "Wy")
                        fallbackFont.Dispose()
                    End Try


                    ' Update the height.
                    Me._timeSlotHeight = sizeText.Height + 5

                    Dim searchHeight As Integer = Me._timeSlotHeight

                    If Not Me.HideTimeSlotDescriptorArea Then
                        ' The time slot descriptor function better accurately describe its height
                        Dim timeSlotDescriptorHeight As Integer = Me.TimeSlotDescriptorAreaMetrics.HourSize.Height + 4

                        ' The slots covered by one descriptor must together be at least as tall as
                        ' the hour label. For example, HourSize.Height 30 + 4 = 34 against 2 slots
                        ' of 15 gives 34 \ 2 = 17 per slot.
                        If timeSlotDescriptorHeight > (searchHeight * Me.TimeSlotsPerDescriptor) Then
                            Me._timeSlotHeight = timeSlotDescriptorHeight \ Me.TimeSlotsPerDescriptor
                        Else
                            Me._timeSlotHeight = searchHeight
                        End If

                    Else
                        Me._timeSlotHeight = searchHeight

                    End If

                    Me.timeSlotHeightDirty = False


                    Me.inTimeSlotHeight_get = False

                    ' This keeps the unstretched, measured height. The stretch test below and the
                    ' MinimumTimeSlotHeight setter use it, so a height stretched on an earlier
                    ' read never feeds into the next decision.
                    Me.calculatedTimeSlotHeight = Me._timeSlotHeight

                End If

                ' This step runs on every read, not only when the height is dirty, so the
                ' stretched height follows the current size of the element.
                If Not Me.UIElement Is Nothing Then
                    Dim nonScrollableHeight As Integer
                    Dim itemsToShowHeight As Integer
                    Dim scrollableHeight As Integer

                    ' Calculate the height of the elements above and below the scrollable time slots
                    nonScrollableHeight = DayHeaderHeightMinimum + Me.AllDayEventManager.AllDayEventAreaHeight + OwnerHeaderHeight

                    ' Calculate the height of all time slots
                    itemsToShowHeight = Me.TotalTimeSlots * calculatedTimeSlotHeight + nonScrollableHeight

                    ' Calculate the height of the time slot element's area
                    scrollableHeight = Me.UIElement.RectInsideBorders.Height

                    ' If all the time slots fit with room to spare, stretch them
                    ' so that they fill the available height.
                    '
                    If (itemsToShowHeight < scrollableHeight) Then
                        ' Ensure that we always have a height of at least one
                        ' otherwise we can make a timeslot with a height zero and 
                        ' an endtime earlier than the starttime
                        Me._timeSlotHeight = System.Math.Max(1, (scrollableHeight - nonScrollableHeight) \ Me.TotalTimeSlots)
                    Else
                        Me._timeSlotHeight = Me.calculatedTimeSlotHeight
                    End If


                    ' The minimum is applied last, so it wins over both the measured height and
                    ' the stretched height.
                    If _timeSlotHeight < MinimumTimeSlotHeight Then
                        _timeSlotHeight = MinimumTimeSlotHeight
                    End If

                End If


                Return Me._timeSlotHeight

            End Get

        End Property

        Friend ReadOnly Property TimeSlotDescriptorHeight() As Integer

            Get

                Return Me.TimeSlotHeight * Me.TimeSlotsPerDescriptor

            End Get

        End Property

        Friend ReadOnly Property TotalTimeSlots() As Integer
            Get
                Return Me.GetTotalTimeSlots()
            End Get
        End Property


        ''' <summary>
        ''' The total number of <see cref="TimeSlot"/>s that will fit within the vertical <see cref="TimeSlotDescriptorAreaMetrics.Height"/>, at the <see cref="TimeSlotHeight"/>.
        ''' </summary>
        Friend ReadOnly Property TotalVisibleTimeSlots() As Integer

            Get

                ' Let the heading occupy whatever it needs to. We have the rest
                Dim timeSlotHeightAreaAvailable As Integer = Me.TimeSlotDescriptorAreaMetrics.Height

                ' This reads the value cached by the last NeedColumnGroupScrollBar read; it does
                ' not recompute it. When the bar is needed, its height is taken from the space for
                ' slots.
                If Me._needColumnGroupScrollbar Then
                    timeSlotHeightAreaAvailable -= SystemInformation.HorizontalScrollBarHeight
                End If

                ' If no height is left, the result is 0, never a negative count.
                If timeSlotHeightAreaAvailable < 1 Then
                    Return 0
                End If

                ' Only whole slots count. For example, 500 pixels at 22 per slot gives 22 slots,
                ' and the result is then capped at the total number of slots.
                Dim areaAvailableForTimeSlots As Integer = timeSlotHeightAreaAvailable \ Me.TimeSlotHeight

                areaAvailableForTimeSlots = Math.Min(areaAvailableForTimeSlots, Me.TotalTimeSlots)


                Return areaAvailableForTimeSlots

            End Get

        End Property

        Friend ReadOnly Property TotalVisibleTimeSlotDescriptors() As Integer

            Get
                Dim count As Integer = 0
                '
                ' Cache properties before using them in loops.
                Dim totalVisible As Integer = Me.TotalVisibleTimeSlots
                Dim tspd As Integer = Me.TimeSlotsPerDescriptor

                ' Cache the TimeSlotsInFirstHour property because we use it multiple times.
                Dim timeSlotsInFirstHour As Integer = Me.TimeSlotsInFirstHour

                Dim firstVisibleTimeSlot As Infragistics.Win.UltraWinSchedule.TimeSlot = Me.FirstVisibleTimeSlot

                ' This uses the stored field directly, so the clamp in the property getter is not
                ' applied here.
                Dim _firstVisibleTimeSlotIndex As Integer = Me._firstVisibleTimeSlotIndex

                ' The first descriptor may be partly scrolled off. Its visible slots are counted
                ' as one descriptor and taken off the total before the remaining full descriptors
                ' are counted.
                If _firstVisibleTimeSlotIndex < timeSlotsInFirstHour Then

                    count += 1 ' First TimeSlotDescriptorUIElement
                    totalVisible -= timeSlotsInFirstHour - _firstVisibleTimeSlotIndex

                ElseIf firstVisibleTimeSlot.StartTime.Minute <> 0 Then

                    ' First TimeSlotDescriptorUIElement is a partial element
                    count += 1
                    ' TimeSlotInterval is a count of minutes here. For example, a first slot
                    ' starting at 9:30 with a 30 minute interval leaves 30 minutes, which is 1
                    ' slot, before the next hour.
                    Dim remainingMinutes As Integer = 60 - firstVisibleTimeSlot.StartTime.Minute
                    Dim remainingTimeSlots As Integer = remainingMinutes \ CInt(Me.TimeSlotInterval)
                    totalVisible -= remainingTimeSlots

                End If

                ' Calculate how many full TimeSlotDescriptorUIElements will fit into the remaining visible
                ' time slot area.
                count += CInt(Math.Ceiling(CDbl(totalVisible) / CDbl(tspd)))

                Return Math.Min(count, Me.TotalTimeSlots)
            End Get

        End Property


        ''' <summary>
        ''' The <see cref="FirstVisibleTimeSlotIndex"/> is used as an offset when indexing the <see cref="TimeSlots"/> collection during rendering.<br />
        ''' Use the <see cref="FirstVisibleTimeSlot"/> to get the TimeSlot object when scrolling so that the index remains within the bounds of the collection.
        ''' </summary>
        Friend Property FirstVisibleTimeSlotIndex() As Integer
            Get

                ' The getter quietly clamps the stored index when the slot count or visible count
                ' has shrunk. No BeforeScroll or AfterScroll event is fired for this clamp.
                If Me._firstVisibleTimeSlotIndex > Me.LargestAllowableFirstVisibleTimeSlotIndex Then
                    Me._firstVisibleTimeSlotIndex = Me.LargestAllowableFirstVisibleTimeSlotIndex
                End If

                Return Me._firstVisibleTimeSlotIndex

            End Get
            Set(ByVal value As Integer)

                ' This compares the raw value with the stored index before clamping. Setting an
                ' out-of-range value can therefore still fire events for an index that is
                ' unchanged after clamping.
                If value = Me._firstVisibleTimeSlotIndex Then
                    Return
                End If

                Dim newFirstVisibleTimeSlotIndex As Integer = 0
                If value < 0 Then
                    newFirstVisibleTimeSlotIndex = 0
                ElseIf value > Me.LargestAllowableFirstVisibleTimeSlotIndex Then
                    newFirstVisibleTimeSlotIndex = Me.LargestAllowableFirstVisibleTimeSlotIndex
                Else
                    newFirstVisibleTimeSlotIndex = value
                End If


                ' Fire Cancelable BeforeScroll event.
                Dim e As New BeforeDayViewScrollEventArgs(Me.TimeSlots(newFirstVisibleTimeSlotIndex))

                ' Fire before event. Don't fire if we are initializing because we might not
                ' have a CalendarInfo, for example, and the user's code might expect them to.
                If Not Me.initializing Then
                    Me.FireEvent(DayViewEventIds.BeforeScroll, e)
                End If

                ' Abort if the user cancelled the scrolling
                If Not e.Cancel OrElse Me.initializing Then

                    Me._firstVisibleTimeSlotIndex = newFirstVisibleTimeSlotIndex

                    ' Make sure we redraw everything.
                    Me.ControlUIElement.DirtyChildElements(False)
                    Me.ControlUIElement.Invalidate(True)

                    ' Fire off the AfterScroll event.
                    If Not Me.initializing Then
                        Dim e2 As New AfterDayViewScrollEventArgs(Me.TimeSlots(Me._firstVisibleTimeSlotIndex))
                        Me.FireEvent(DayViewEventIds.AfterScroll, e2)
                    End If

                    ' if we are in the middle of an in-place edit then end the 
                    ' edit if the activity is no longer in view
                    If Me.InPlaceApptEditManager.EditInProgress Then

                        ' An open in-place edit stays open when its appointment is shown in the
                        ' all-day area, which does not scroll with the slots, or when it is still
                        ' in view. Otherwise the edit is ended.
                        If DisplayAppointmentInAllDayEventArea(Me.InPlaceApptEditManager.Appointment) Then
                            Return
                        End If

                        If IsAppointmentInView(Me.InPlaceApptEditManager.Appointment, Me.InPlaceApptEditManager.AppointmentDate) Then
                            Return
                        End If

                        Me.InPlaceApptEditManager.EndCurrentEdit(True)

                    End If


                End If

            End Set
        End Property

        ''' <summary>
        ''' Virtual Index of the LastVisibleTimeSlot
        ''' </summary>
        Friend ReadOnly Property LastVisibleTimeSlotIndex() As Integer
            Get

                ' This is based on the stored field, not the clamped property. For example, a
                ' first index of 10 with 20 visible slots gives 29.
                Return Me._firstVisibleTimeSlotIndex + Me.TotalVisibleTimeSlots - 1

            End Get

        End Property

        Friend ReadOnly Property LargestColumnScrollPosition() As Integer

            Get
                Dim inViewColumnCount As Integer = Me.InViewColumnCount
                Dim groupCount As Integer = Me.LogicalGroupCount
                ' When columns scroll across groups, or there is only one group, the limit is the
                ' difference between total and in-view columns. Otherwise the limit is per group.
                If Me.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups OrElse
                   groupCount = 1 Then
                    Return Me.LogicalColumnCount - inViewColumnCount
                End If

                Dim inViewGroupCount As Integer = Me.InViewGroupCount
                ' Both counts are divided per group. For example, 12 logical columns in 3 groups
                ' gives 4 per group, and 6 in-view columns across 3 groups gives 2, so the largest
                ' position is 2.
                Dim columnsPerGroup As Integer = inViewColumnCount \ inViewGroupCount
                Dim logicalColumnsPerGroup As Integer = Me.LogicalColumnCount \ groupCount

                Return Math.Max(0, logicalColumnsPerGroup - columnsPerGroup)
            End Get

        End Property

        Friend ReadOnly Property LargestGroupScrollPosition() As Integer

            Get
                Dim logicalGroupCount As Integer = Me.LogicalGroupCount
                If Me.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups OrElse
                   logicalGroupCount = 1 Then
                    Return 0
                Else
                    Return Math.Max(0, logicalGroupCount - Me.InViewGroupCount)
                End If
            End Get


        End Property


        Friend ReadOnly Property LargestAllowableFirstVisibleTimeSlotIndex() As Integer

            Get

                ' This keeps a full page of slots visible while keeping the index inside the
                ' collection. For example, 48 slots with 20 visible gives 28, and with 0 visible
                ' it gives 47.
                Return Math.Min((Me.TotalTimeSlots - 1), (Me.TotalTimeSlots - Me.TotalVisibleTimeSlots))

            End Get

        End Property


        Friend ReadOnly Property TimeSlotDescriptorSmallFont() As Font

            Get

                ' Each read creates a new Font, so the caller owns it and must dispose of it.
                Dim style As FontStyle = FontStyle.Regular

                If DayView.TimeSlotDescriptorUIElement.SMALL_FONT_BOLD = DefaultableBoolean.True Then
                    style = style Or FontStyle.Bold
                End If

                If DayView.TimeSlotDescriptorUIElement.SMALL_FONT_ITALIC = DefaultableBoolean.True Then
                    style = style Or FontStyle.Italic
                End If

                If DayView.TimeSlotDescriptorUIElement.SMALL_FONT_STRIKEOUT = DefaultableBoolean.True Then
                    style = style Or FontStyle.Strikeout
                End If

                If DayView.TimeSlotDescriptorUIElement.SMALL_FONT_UNDERLINE = DefaultableBoolean.True Then
                    style = style Or FontStyle.Underline
                End If

                Return New Font(DayView.TimeSlotDescriptorUIElement.SMALL_FONT_NAME, _
                    CSng(DayView.TimeSlotDescriptorUIElement.SMALL_FONT_SIZE), _
                    style)

            End Get
        End Property

        Friend ReadOnly Property NeedGroupScrollButtons() As Boolean
            Get
                Select Case Me.ColumnScrollingResolved
                    Case Infragistics.Win.UltraWinSchedule.DayViewColumnScrolling.ColumnsAndGroupsSeparately, _
                         Infragistics.Win.UltraWinSchedule.DayViewColumnScrolling.GroupScrollButtonsOnly
                        Return Me.InViewGroupCount < Me.LogicalGroupCount
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Friend ReadOnly Property NeedColumnGroupScrollBar() As Boolean
            Get
                ' Besides answering the question, this read stores the result that
                ' TotalVisibleTimeSlots uses. The stored value is reset on every read, and None
                ' and GroupScrollButtonsOnly leave it False.
                Me._needColumnGroupScrollbar = False

                Select Case Me.ColumnScrollingResolved
                    Case DayViewColumnScrolling.ColumnsAcrossGroups
                        Me._needColumnGroupScrollbar = Me.InViewColumnCount < Me.LogicalColumnCount

                    Case DayViewColumnScrolling.GroupScrollbarOnly
                        Me._needColumnGroupScrollbar = Me.InViewGroupCount < Me.LogicalGroupCount

                    Case DayViewColumnScrolling.ColumnsWithinGroupsOnly, _
                         DayViewColumnScrolling.ColumnsAndGroupsSeparately
                        ' Integer division per group, in the same way as
                        ' LargestColumnScrollPosition.
                        Dim logicalColumnsPerGroup As Integer = Me.LogicalColumnCount \ Me.LogicalGroupCount
                        Dim inViewColumnsPerGroup As Integer = Me.InViewColumnCount \ Me.InViewGroupCount
                        Me._needColumnGroupScrollbar = inViewColumnsPerGroup < logicalColumnsPerGroup

                    Case DayViewColumnScrolling.None, _
                         DayViewColumnScrolling.GroupScrollButtonsOnly

                End Select

                Return Me._needColumnGroupScrollbar
            End Get
        End Property

        Friend ReadOnly Property NeedTimeSlotScrollBar() As Boolean
            Get
                Return Me.ScrollbarVisible AndAlso Me.TotalVisibleTimeSlots < Me.TotalTimeSlots
            End Get
        End Property


#Region "TimeSlotScrollBar Properties"

        Friend ReadOnly Property ScrollBarWidth() As Integer

            Get

                ' Reading the width also configures the scroll bar. The width is non-zero only
                ' when a scroll bar object exists afterwards.
                Me.ConfigureTimeSlotScrollBar()

                If Me._timeSlotScrollBar IsNot Nothing Then
                    Return SystemInformation.VerticalScrollBarWidth
                End If

                Return 0

            End Get

        End Property

        Friend ReadOnly Property TimeSlotScrollBar() As ScrollBarInfo

            Get

                Me.ConfigureTimeSlotScrollBar()

                Return Me._timeSlotScrollBar

            End Get

        End Property


#End Region ' End TimeSlotScrollBar Properties

        Friend ReadOnly Property DayAreaHeight() As Integer

            Get

                Return Me.TimeSlotDescriptorAreaMetrics.Height

            End Get

        End Property

        Friend ReadOnly Property DayAreaWidth() As Integer

            Get

                Return Me.ControlUIElement.RectInsideBorders.Width - Me.ScrollBarWidth - Me.TimeSlotDescriptorAreaMetrics.ContainerWidth

            End Get

        End Property

        Friend ReadOnly Property HeadingAreaWidth() As Integer

            Get
                Return Me.DayAreaWidth
            End Get

        End Property


        ''' <summary>
        ''' The height needed to display the owner header area.
        ''' </summary>
        Friend ReadOnly Property OwnerHeaderHeight() As Integer
            Get

                ' If there is no owner information being displayed, its height = 0
                If Not Me.ShowOwnerHeaderResolved Then
                    Return 0
                End If

                ' The height is recalculated only when the visible owners collection's version
                ' changes. A change to an owner's header appearance that leaves the version
                ' unchanged keeps the cached height.
                If Me.ownerHeaderHeightVersion <> Me.CalendarInfo.VisibleOwners.Version Then
                    ' Return the height needed to display the Header area(s)
                    Dim appearance As AppearanceData = New AppearanceData()
                    Dim flags As AppearancePropFlags = AppearancePropFlags.FontName Or AppearancePropFlags.Image Or AppearancePropFlags.FontSize
                    Me.ResolveOwnerHeaderAppearance(Nothing, appearance, flags)

                    Dim imageHeight As Integer = 0
                    Dim image As Image = TryCast(appearance.Image, Image)
                    If image IsNot Nothing Then
                        imageHeight = image.Size.Height
                    End If


                    Dim owner As Owner
                    For Each owner In Me.CalendarInfo.VisibleOwners

                        If owner.HasHeaderAppearance Then
                            Dim fontData As Infragistics.Win.FontData = owner.HeaderAppearance.FontData

                            ' Owner header appearances can only raise the font size and the image
                            ' height. The font name always comes from the resolved header
                            ' appearance.
                            If fontData.SizeInPoints > appearance.FontData.SizeInPoints Then
                                appearance.FontData.SizeInPoints = fontData.SizeInPoints
                            End If

                            image = TryCast(owner.HeaderAppearance.Image, Image)
                            If image IsNot Nothing Then
                                If image.Size.Height > imageHeight Then
                                    imageHeight = image.Size.Height
                                End If
                            End If
                        End If

                    Next owner


                    Dim sizeText As Size = Me.MeasureString(appearance, Nothing, "Wy")
                    Dim horizontalFontPadding As Integer = If(Me.FlatMode, 2, 3)
                    ' The height is the taller of the text and the image, plus 2 pixels in flat
                    ' mode or 3 otherwise. For example, 16 pixel text with a 16 pixel image gives
                    ' 19 without flat mode.
                    Me._ownerHeaderHeight = Math.Max(imageHeight, sizeText.Height) + horizontalFontPadding

                    Me.ownerHeaderHeightVersion = Me.CalendarInfo.VisibleOwners.Version
                End If

                Return Me._ownerHeaderHeight

            End Get

        End Property

        Friend ReadOnly Property DayHeaderHeightMinimum() As Integer

            Get
                ' While the header is hidden this returns 0 and leaves the dirty flag set, so the
                ' height is measured once the header is shown again.
                If Not Me._showDayHeader Then
                    Return 0
                End If

                If Me.dayHeaderHeightDirty Then
                    Dim fontName As String
                    Dim fontSize As Single

                    fontSize = DayView.DayHeaderUIElement.FONT_SIZE
                    fontName = ""
                    Dim fontData As FontData


                    If Me.CalendarLook.HasDayHeaderAppearance Then
                        fontData = CalendarLook.DayHeaderAppearance.FontData

                        If fontData.SizeInPoints > fontSize Then
                            fontSize = fontData.SizeInPoints
                        End If

                        If fontName.Length = 0 AndAlso fontData.Name IsNot Nothing Then
                            fontName = fontData.Name
                        End If

                    End If

                    If Me.HasAppearance Then

                        fontData = Me.Appearance.FontData

                        If fontData.SizeInPoints > fontSize Then
                            fontSize = fontData.SizeInPoints
                        End If

                        If fontName.Length = 0 AndAlso Not fontData.Name Is Nothing Then
                            fontName = fontData.Name
                        End If

                    End If

                    If fontName.Length = 0 Then
                        fontName = DayView.DayHeaderUIElement.FONT_NAME
                    End If

                    Dim headerFont As New Font(fontName, fontSize)
                    Dim sizeText As Size = Me.MeasureString(New AppearanceData(), headerFont, "Wy")
                    headerFont.Dispose()
                    ' Padding is 2 pixels for the Office2003 view style and 4 for the others.
                    Dim padding As Integer = If(CalendarLook.ViewStyle = Infragistics.Win.UltraWinSchedule.ViewStyle.Office2003, 2, 4)
                    Me._dayHeaderHeightMinimum = sizeText.Height + padding
                    Me.dayHeaderHeightDirty = False
                End If

                Return Me._dayHeaderHeightMinimum

            End Get
        End Property

        ''' <summary>
        ''' The height of the day header area.
        ''' </summary>
        Friend ReadOnly Property DayHeaderHeight() As Integer

            Get
                ' Don't take the all day event height into account if we aren't showing
                ' the all day event area.
                If Not Me.CalendarInfo.AllowAllDayEvents Then
                    ' Without all-day events, the day header takes the whole heading area except
                    ' the owner header.
                    Return Me.HeadingAreaHeight - Me.OwnerHeaderHeight
                End If

                Return Me.DayHeaderHeightMinimum
            End Get

        End Property


        Friend ReadOnly Property ReminderImage() As Image

            Get

                If Not (Me._reminderImage Is Nothing) Then
                    Return Me._reminderImage
                End If

                Dim assembly As System.Reflection.Assembly = GetType(UltraDayView).Module.Assembly
                Dim resourceStream As System.IO.Stream = assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "bell.ico")
                Dim icon As New Icon(resourceStream)

                ' The icon is converted to a bitmap and cached, so the icon and its resource
                ' stream can be released right away.
                Me._reminderImage = icon.ToBitmap()

                icon.Dispose()
                resourceStream.Close()

                Return Me._reminderImage
            End Get

        End Property

        Friend ReadOnly Property MoreItemsUpImage() As Image
            Get

                If Me._moreItemsUpImage Is Nothing Then
                    Me._moreItemsUpImage = MoreActivityIndicator.GetMoreActivityIndicator(False)
                End If

                Return Me._moreItemsUpImage

            End Get
        End Property ' MoreItemsUpImage

        Friend ReadOnly Property MoreItemsDownImage() As Image
            Get

                If Me._moreItemsDownImage Is Nothing Then
                    Me._moreItemsDownImage = MoreActivityIndicator.GetMoreActivityIndicator(True)
                End If

                Return Me._moreItemsDownImage

            End Get

        End Property ' MoreItemsDownImage

        Friend Property ShowMoreItemsUpIndicator() As Boolean

            Get
                ' Hiding the indicator wins over the stored flag. The stored flag is kept, so it
                ' shows again once HideMoreActivityIndicator is cleared.
                If Me.HideMoreActivityIndicator Then
                    Return False
                End If

                Return Me._showMoreItemsUpIndicator
            End Get
            Set(ByVal value As Boolean)
                Me._showMoreItemsUpIndicator = value
            End Set
        End Property

        Friend Property ShowMoreItemsDownIndicator() As Boolean

            Get
                If Me.HideMoreActivityIndicator Then
                    Return False
                End If

                Return Me._showMoreItemsDownIndicator
            End Get
            Set(ByVal value As Boolean)
                Me._showMoreItemsDownIndicator = value
            End Set

        End Property

        Friend ReadOnly Property AllDayEventManager() As AllDayEventManager
            Get
                Return Me._allDayEventManager
            End Get
        End Property

        Friend ReadOnly Property AppointmentResizeData() As AppointmentResizeData

            Get
                If Me.apptResizeData Is Nothing Then
                    Me.apptResizeData = New AppointmentResizeData()
                End If
                Return Me.apptResizeData
            End Get
        End Property

        Friend ReadOnly Property DragCursor() As Cursor
            Get
                ' The cursor is loaded from the assembly's resources on first use and then reused.
                If Me._dragCursor Is Nothing Then
                    Dim assembly As System.Reflection.Assembly
                    Dim resourceStream As System.IO.Stream
                    assembly = GetType(UltraDayView).Module.Assembly
                    resourceStream = assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "DRAGMOVE.CUR")
                    Me._dragCursor = New Cursor(resourceStream)
                    resourceStream.Close()
                End If
                Return Me._dragCursor
            End Get

        End Property

        Friend ReadOnly Property DragPlusCursor() As Cursor
            Get
                If Me._dragPlusCursor Is Nothing Then
                    Dim assembly As System.Reflection.Assembly
                    Dim resourceStream As System.IO.Stream
                    assembly = GetType(UltraDayView).Module.Assembly
                    resourceStream = assembly.GetManifestResourceStream(AssemblyRef.ResourcesType, "DragMovePlus.cur")
                    Me._dragPlusCursor = New Cursor(resourceStream)
                    resourceStream.Close()
                End If
                Return Me._dragPlusCursor
            End Get
        End Property

        Friend Property AppointmentDragData() As AppointmentDragData
            Get
                Return Me._appointmentDragData
            End Get
            Set(ByVal value As AppointmentDragData)
                Me._appointmentDragData = value
            End Set
        End Property

        Friend ReadOnly Property ToolTip() As ToolTip
            Get
                If Me._toolTip Is Nothing Then
                    Me._toolTip = New ToolTip(Me)
                End If
                Return Me._toolTip
            End Get
        End Property

        Friend ReadOnly Property InPlaceApptEditManager() As InPlaceApptEditManager
            Get
                If Me._inPlaceApptEditManager Is Nothing Then
                    Me._inPlaceApptEditManager = New InPlaceApptEditManager(Me)
                End If
                Return Me._inPlaceApptEditManager
            End Get
        End Property

#End Region ' Friend Properties

#Region "Friend Methods"

        Friend Sub DisplayAppointmentDialog(ByVal allDayEvent As Boolean, ByVal startTime As DateTime, ByVal owner As Owner)
            Me.DisplayAppointmentDialog(allDayEvent, startTime, owner, TimeSpan.Zero)
        End Sub 'DisplayAppointmentDialog

        Friend Sub DisplayAppointmentDialog(ByVal allDayEvent As Boolean, ByVal startTime As DateTime, ByVal owner As Owner, ByVal timeSpanned As TimeSpan)
            ' Use the default appointment duration unless passed something else
            '
            Dim minutes As Integer

            ' A zero span means a default length of one time slot interval in minutes. Other spans
            ' are truncated to whole minutes, so 90.7 minutes becomes 90.
            If timeSpanned = TimeSpan.Zero Then
                minutes = CInt(Me.TimeSlotInterval)
            Else
                minutes = CInt(Fix(timeSpanned.TotalMinutes))
            End If

            ' Calculate the endtime based on the starttime and the duration.
            '
            Dim endTime As DateTime = startTime.AddMinutes(minutes)

            ' Display the dialog.
            Me.DisplayAppointmentDialog(allDayEvent, startTime, endTime, owner)
        End Sub 'DisplayAppointmentDialog


        Friend Sub DisplayAppointmentDialog(ByVal allDayEvent As Boolean, ByVal startTime As DateTime, ByVal endTime As DateTime, ByVal owner As Owner)

            Me.CalendarInfo.DisplayAppointmentDialog(startTime, endTime, allDayEvent, owner)

        End Sub


        Friend ReadOnly Property UseLargeFontOnHourElement() As Boolean

            Get

                ' The Font size used for hours in a TimeSlotDescriptorUIElement needs to be larger when
                ' the TimeSlotDescriptorUIElement shows more than 1 TimeSlot.
                Return Me.TimeSlotsPerDescriptor > 1 AndAlso Me.TimeSlotDescriptorLabelStyleResolved = Infragistics.Win.UltraWinSchedule.TimeSlotDescriptorLabelStyle.HourOnly

            End Get

        End Property


        ''' <summary>
        ''' The number of column groups based on the grouping style setting
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The value will be 1, the number of visible owners (when using <see cref="DayViewGroupingStyle.DateWithinOwner"/>) or the number of <see cref="VisibleDay"/>s (when using <see cref="DayViewGroupingStyle.OwnerWithinDate"/>).</p>
        ''' </remarks>
        Friend ReadOnly Property LogicalGroupCount() As Integer

            Get

                Select Case Me._groupingStyle

                    Case Infragistics.Win.UltraWinSchedule.DayViewGroupingStyle.DateWithinOwner
                        ' When no owners are visible, a default owner is used for 
                        ' displaying the current date, so at least 1 group is left for display.
                        Return Math.Max(1, Me.CalendarInfo.VisibleOwners.Count)

                    Case Infragistics.Win.UltraWinSchedule.DayViewGroupingStyle.OwnerWithinDate
                        Return Me.VisibleDays.Count

                    Case Else
                        Return 1

                End Select

            End Get

        End Property


        Friend ReadOnly Property LogicalOwnerCount() As Integer

            Get

                ' Without grouping there is no need to go through the Owners collection.
                '
                If Me._groupingStyle = DayViewGroupingStyle.NoGrouping Then
                    Return 1
                End If

                ' Return the number of visible owners.
                Return Me.CalendarInfo.VisibleOwners.Count

            End Get

        End Property

#End Region ' Friend Methods

#Region "Properties"

        Friend Property DoubleClickReceived() As Boolean
            Get
                Return _doubleClickReceived
            End Get

            Set(ByVal Value As Boolean)
                _doubleClickReceived = Value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets a value that determines the minimum allowable height of a time slot.
        ''' </summary>
        Friend Property MinimumTimeSlotHeight() As Integer
            Get

                Return Me._minimumTimeSlotHeight

            End Get
            Set(ByVal value As Integer)

                ' If we're not changing the value, just bail.
                If Me._minimumTimeSlotHeight = value Then
                    Return
                End If

                ' Set the new value of the height.
                Me._minimumTimeSlotHeight = value

                ' Record whether the metrics need to be invalidated.
                Dim wasInvalidated As Boolean = True

                ' There are three cases. A height below the new minimum is raised to it. A minimum
                ' below the measured height sends the height back to the measured value. Otherwise
                ' nothing changes. For example, with a measured height of 19, a minimum of 25
                ' gives 25, and a later minimum of 10 gives 19 again.
                If Me._timeSlotHeight < value Then
                    ' If the timeslot height is less than the minimum height,
                    ' then fix it and invalidate the metrics.
                    Me._timeSlotHeight = value
                ElseIf value < Me.calculatedTimeSlotHeight Then
                    ' Go back to the calculated height.
                    Me._timeSlotHeight = Me.calculatedTimeSlotHeight
                Else
                    wasInvalidated = False

                End If

                ' If the _timeSlotHeight was changed, then the metrics are invalid.
                If wasInvalidated Then
                    ' Only a changed height dirties the descriptor metrics and the day header
                    ' height.
                    Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True
                    Me.dayHeaderHeightDirty = True
                End If

            End Set

        End Property


        ''' <summary>
        ''' Get or Set the minimum height of the area that displays the <see cref="UltraDayView"/> column heading.
        ''' </summary>
        Friend Property MinimumHeadingAreaHeight() As Integer
            Get

                Return Me._minimumHeadingAreaHeight

            End Get
            Set(ByVal value As Integer)
                ' Unlike MinimumTimeSlotHeight, this dirties the metrics and the child elements
                ' even when the value is unchanged.
                Me._minimumHeadingAreaHeight = value

                Me.TimeSlotDescriptorAreaMetrics.HeightDirty = True

                Me.dayHeaderHeightDirty = True

                ' Notify the UIElement hierarchy that the heights have changed.
                If Not Me.ControlUIElement Is Nothing Then
                    Me.ControlUIElement.DirtyChildElements(False)
                End If

            End Set
        End Property

        Friend Property ShowDayHeader() As Boolean
            Get
                Return Me._showDayHeader
            End Get
            Set(ByVal value As Boolean)
                Me._showDayHeader = value
                Me.DirtyCachedHeights()
            End Set
        End Property

#End Region ' Properties

#Region "ISelectionManager Implementation"

        Private Function ISelectionManager_ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
            ' If we got a mouse down, and are not focused, focus me.
            Dim appointment As Appointment = TryCast(item, Appointment)
            Dim inEditMode As Boolean = appointment IsNot Nothing AndAlso EditorInfoProvider.IsActivityInEditMode(appointment)
            ' Focus is taken only for an actual item and only when not already focused. It is not
            ' taken while the appointment is in edit mode, so a click does not pull focus away
            ' from its editor.
            If item IsNot Nothing AndAlso Not Me.Focused AndAlso Not inEditMode Then
                Try
                    Dim uiPermission As UIPermission = Nothing

                    Dim myType As System.Type = MyBase.GetType()
                    ' The UI permission is asserted only when HasSamePublicKey reports true for
                    ' this type, and the assertion is reverted right after Focus.
                    If DisposableObject.HasSamePublicKey(myType) Then
                        uiPermission = New UIPermission(UIPermissionWindow.AllWindows)
                        uiPermission.Assert()
                    End If


                    MyBase.Focus()

                    ' end the assertion
                    If uiPermission IsNot Nothing Then
                        CodeAccessPermission.RevertAssert()
                    End If

                Catch
                    ' catch the security exception

                End Try
            End If

            ' This always returns False.
            Return False
        End Function

        Private Sub ISelectionManager_ClearInitialSelection() Implements ISelectionManager.ClearInitialSelection
        End Sub

        Private Sub ISelectionManager_EnterSnakingMode(ByVal item As ISelectableItem) Implements ISelectionManager.EnterSnakingMode

        End Sub

        ''' <summary>
        ''' Scrolls the view vertically by one time slot when the user drags to the top or bottom of the day area.
        ''' </summary>
        ''' <param name="timerInterval">The frequency at which timer ticked.</param>
        Private Sub ISelectionManager_DoDragScrollVertical(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollVertical
            Dim pt As Point = MyBase.PointToClient(System.Windows.Forms.Cursor.Position)
            Dim dayAreaElem As DayAreaUIElement = Me.DayAreaNearestPoint(pt)
            Dim didScroll As Boolean = False

            ' The tick scrolls up only when the point is within one slot height of the top of the
            ' nearest day area. Every other point scrolls down; the band test itself is in
            ' DoesDragNeedScrollVertical. Each tick moves exactly one slot, and timerInterval is
            ' not used.
            If (pt.Y < dayAreaElem.Rect.Top + Me.TimeSlotHeight) Then

                ' Scroll up one time slot
                If Me.FirstVisibleTimeSlotIndex > 0 Then
                    Me.ScrollBy(-1)
                    didScroll = True
                End If

            ElseIf (Me.LastVisibleTimeSlotIndex < Me.TotalTimeSlots - 1) Then
                ' Scroll down one time slot
                Me.ScrollBy(1)
                didScroll = True
            End If

            ' After scrolling, the selection or resize range is extended to the slot now under the
            ' cursor. This does not happen while appointments are dragged, because that data is
            ' not Nothing during a drag.
            If didScroll AndAlso Me.timeSlotPivot IsNot Nothing AndAlso Me._appointmentDragData Is Nothing Then
                If Me.selectingTimeSlots OrElse Me.AppointmentResizeData.Resizing Then

                    Dim timeSlotToSelect As SelectableTimeSlot = CType(Me.TimeSlotNearestPoint(pt, False).SelectableItem, SelectableTimeSlot)

                    If timeSlotToSelect IsNot Nothing Then
                        ' Always select contiguous - looks ugly otherwise
                        Dim selectionStrategy As ISelectionStrategy = New SelectionStrategyContiguous(Me)

                        ' are we resizing an appointment or selecting a timeslot
                        If selectingTimeSlots Then
                            timeSlotToSelect.Type = SelectableTimeSlotType.TimeSlotSelection
                        Else
                            timeSlotToSelect.Type = SelectableTimeSlotType.AppointmentResizing
                        End If


                        ' Process this as if an arrow key were pressed and held
                        '
                        selectionStrategy.ProcessKeyBoardItem(timeSlotToSelect, True, False)

                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Horizontal drag scrolling is not supported by the day view.
        ''' </summary>
        ''' <param name="timerInterval">The frequency at which timer ticked.</param>
        Private Sub ISelectionManager_DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        End Sub

        Private Function ISelectionManager_DoesDragNeedScrollVertical(ByVal MouseLoc As Point, ByRef nTimerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollVertical
            ' Scrolling is considered only for a time slot selection with a pivot, an appointment
            ' drag, or a resize. Reading AppointmentResizeData creates that object if it does not
            ' exist yet.
            If (Me.timeSlotPivot IsNot Nothing AndAlso Me.selectingTimeSlots) OrElse _
               Me._appointmentDragData IsNot Nothing OrElse _
               Me.AppointmentResizeData.Resizing Then

                ' We only want to scroll if the mouse is in the top or bottom 
                ' time slot of the visible area.
                Dim top As DayAreaUIElement = Me.DayAreaNearestPoint(MouseLoc)

                ' The two bands span the control width minus the scroll bar, and are one slot tall
                ' at the top and at the bottom of the nearest day area.
                Dim rect As Rectangle = Me.ControlUIElement.RectInsideBorders
                rect.Width -= Me.ScrollBarWidth
                rect.Y = top.RectInsideBorders.Y
                rect.Height = Me.TimeSlotHeight

                Dim rect2 As Rectangle = Me.ControlUIElement.RectInsideBorders
                rect2.Width -= Me.ScrollBarWidth

                rect2.Y = top.RectInsideBorders.Bottom - Me.TimeSlotHeight
                rect2.Height = Me.TimeSlotHeight

                Const ScrollInterval As Integer = 10


                ' A band counts only when there is still room to scroll that way, so the timer
                ' stops at either end of the day.
                If (rect.Contains(MouseLoc) AndAlso Me.FirstVisibleTimeSlotIndex <> 0) OrElse (rect2.Contains(MouseLoc) AndAlso Me.LastVisibleTimeSlotIndex <> Me.TotalTimeSlots - 1) Then

                    nTimerInterval = ScrollInterval

                    ' Indicate that we should scroll.
                    Return True

                End If

            End If

            ' Indicate that we should not scroll.
            Return False
        End Function 'DoesDragNeedScrollVertical

        Private Function ISelectionManager_DoesDragNeedScrollHorizontal(ByVal MouseLoc As Point, ByRef nTimerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal

            Return False
        End Function 'DoesDragNeedScrollHorizontal

        ''' <summary>
        ''' Ends any time slot selection or resize and starts an in-place edit of a clicked appointment.
        ''' </summary>
        Private Sub ISelectionManager_OnMouseUp(ByRef msginfo As MouseMessageInfo) Implements ISelectionManager.OnMouseUp

            ' Retrieve the state of the debugging flag.
            Dim isDebugging As Boolean = Me.debugging

            ' End the current drag or resize.
            '
            Me.lastTimeSlotSelectedViaDrag = Nothing
            Me.selectingTimeSlots = False

            Me.AppointmentResizeData.EndResize()


            ' Process Appointment selection and display for InPlaceEditing.
            If Me.selectAppointmentReceived Then

                ' This is the last chance to find out if the mouse was clicked on a selected
                ' activity and not dragged to another TimeSlot.
                If Not Me.appointmentsWereDragged AndAlso CalendarInfo.SelectedAppointments.Count = 1 Then

                    Dim pt As Point = New Point(msginfo.X, msginfo.Y)

                    Dim dayElem As DayUIElement = Me.DayNearestPoint(pt)


                    If dayElem IsNot Nothing Then

                        ' Use the appointment pivot if there is one, otherwise the selected appointment.
                        Dim selectedAppointment As Appointment = Me.appointmentPivot
                        If selectedAppointment Is Nothing Then selectedAppointment = CalendarInfo.SelectedAppointments(0)
                        ' Whether the appointment had to be scrolled into view decides the third
                        ' argument of StartEdit for normal appointment elements. All-day elements
                        ' always pass True.
                        Dim scrollResult As Boolean = Me.ScrollAppointmentIntoView(selectedAppointment, dayElem.Date)

                        Dim apptUIElement As Infragistics.Win.UIElement = Me.GetAppointmentUIElementFromPoint(pt)
                        If apptUIElement IsNot Nothing Then


                            ' Any appointment element other than an all-day event element is cast
                            ' to AppointmentUIElement below.
                            If apptUIElement.GetType() Is GetType(AllDayEventUIElement) Then

                                selectedAppointment = appointmentPivot
                                If selectedAppointment Is Nothing Then selectedAppointment = CalendarInfo.SelectedAppointments(0)

                                Me.InPlaceApptEditManager.StartEdit(selectedAppointment, dayElem.Date, True)

                            Else

                                ' Make sure the mouse point was in the body area of the appointmentUIElement
                                Dim apptUIElem As AppointmentUIElement = CType(apptUIElement, AppointmentUIElement)
                                ' Only a click in the body area starts an edit; a click elsewhere
                                ' on the element leaves it selected.
                                If apptUIElem.PointInBodyArea(pt) Then
                                    If scrollResult Then

                                        selectedAppointment = appointmentPivot
                                        If selectedAppointment Is Nothing Then selectedAppointment = CalendarInfo.SelectedAppointments(0)

                                        Me.InPlaceApptEditManager.StartEdit(selectedAppointment, dayElem.Date, True)
                                    Else

                                        selectedAppointment = appointmentPivot
                                        If selectedAppointment Is Nothing Then selectedAppointment = CalendarInfo.SelectedAppointments(0)
                                        Me.InPlaceApptEditManager.StartEdit(selectedAppointment, dayElem.Date, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                Me.selectAppointmentReceived = False
            End If


            ' This is reset on every mouse up so that the next click starts from a clean state.
            Me.appointmentsWereDragged = False

        End Sub


        ''' <summary>
        ''' Returns the control associated with this ISelectionManager
        ''' </summary>
        ''' <returns>The Control in this opaque interface</returns>
        ''' <remarks>
        ''' This can be useful for objects such as ScrollBars to invalidate portions of a 
        ''' control without needing to maintain a reference to the control directly.
        ''' </remarks>
        Private Function ISelectionManager_GetControl() As System.Windows.Forms.Control Implements ISelectionManager.GetControl
            Return Me
        End Function


        Private Function ISelectionManager_GetPivotItem(ByVal item As ISelectableItem) As ISelectableItem Implements ISelectionManager.GetPivotItem

            ' Check item type here so as to return the correct pivot item
            If TypeOf item Is SelectableTimeSlot Then
                Return Me.timeSlotPivot
            ElseIf TypeOf item Is VisibleDay Then
                Return Me.visibleDayPivot
            ElseIf TypeOf item Is Appointment Then
                Return Me.appointmentPivot
            ElseIf TypeOf item Is Holiday Then
                Return Me.holidayPivot
            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' Get a selection strategy for an item type
        ''' </summary>
        ''' <param name="item">An item of one type - used for passing this object to newly-created selection strategy
        ''' so that it can create pivot items if necessary or adjust current selection set if necessary</param>
        ''' <returns></returns>
        Private Function ISelectionManager_GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy

            ' No selection at design-time.
            If (MyBase.DesignMode) Then
                Return Nothing
            End If

            ' This is an exact type match, unlike the TypeOf tests for appointments and holidays,
            ' so a type derived from SelectableTimeSlot gets no strategy here.
            If item.GetType() Is GetType(SelectableTimeSlot) Then
                Dim timeSlot As SelectableTimeSlot = TryCast(item, SelectableTimeSlot)
                If timeSlot.Type = SelectableTimeSlotType.TimeSlotSelection Then
                    ' This flag tells the drag scroll code that a time slot selection is in
                    ' progress. It is cleared on mouse up.
                    selectingTimeSlots = True
                    ' Always select contiguous - looks ugly otherwise
                    Return New SelectionStrategyContiguous(Me)
                ElseIf (timeSlot.Type = SelectableTimeSlotType.AppointmentResizing) Then
                    Return New SelectionStrategyContiguous(Me)
                End If
            ElseIf item.GetType() Is GetType(VisibleDay) Then
                ' Always select contiguous - looks ugly otherwise
                Return New SelectionStrategyContiguous(Me)
            End If

            If TypeOf item Is Appointment OrElse TypeOf item Is Holiday Then
                ' Appointments and holidays follow the calendar's SelectTypeActivity setting. A
                ' value not listed here falls through and returns Nothing.
                Select Case CalendarInfo.SelectTypeActivity
                    Case SelectType.Extended
                        Return New SelectionStrategyExtended(Me)

                    Case SelectType.ExtendedAutoDrag
                        Return New SelectionStrategyExtendedAutoDrag(Me)

                    Case SelectType.None
                        Return New SelectionStrategyNone(Me)

                    Case SelectType.Single

                        Return New SelectionStrategySingle(Me)

                    Case SelectType.SingleAutoDrag
                        Return New SelectionStrategySingleAutoDrag(Me)
                End Select
            End If

            Return Nothing

        End Function


        Private Function ISelectionManager_IsItemSelectableWithCurrentSelection(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsItemSelectableWithCurrentSelection

            If TypeOf item Is SelectableTimeSlot Then
                ' With grouping on, time slots and appointments can join the selection only when
                ' they belong to the active owner. Days and holidays are always allowed.
                Return DirectCast(item, SelectableTimeSlot).Owner Is Me._activeOwner OrElse Me._groupingStyle = DayViewGroupingStyle.NoGrouping
            ElseIf TypeOf item Is VisibleDay Then
                Return True
            ElseIf TypeOf item Is Appointment Then
                Return DirectCast(item, Appointment).Owner Is Me._activeOwner OrElse Me._groupingStyle = DayViewGroupingStyle.NoGrouping
            ElseIf TypeOf item Is Holiday Then
                ' Selection of holidays with the mouse and arrow keys is supported.
                Return True
            End If

            Return False

        End Function


        Private Function ISelectionManager_IsMaxSelectedItemsExceeded(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.IsMaxSelectedItemsExceeded

            ' The day view does not limit the total selection to a maximum value.
            '
            Return False

        End Function

#End Region ' ISelectionManager Implementation

    End Class ' endUltraDayView

End Namespace
