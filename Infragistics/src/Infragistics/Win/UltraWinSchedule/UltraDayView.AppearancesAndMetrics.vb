' Resolves the appearance of the day view's heading and time-slot label elements, and computes the
' scroll positions and heights that lay out its columns, groups and heading area. Each Resolve
' method takes an AppearanceData and a set of still-requested property flags by reference. It
' walks a fixed chain: item-level appearances, then CalendarLook appearances, then hard-coded
' defaults picked by view style, with the control's Appearance merged at a set point in that
' chain. Each default is written only when its flag is still requested and the property is still
' unset, and the flag is then cleared, so a value supplied by an earlier step wins. The scroll
' position setters clamp the new value, fire BeforeScroll and AfterScroll around the change unless
' the control is initializing, end any in-place edit, and dirty and invalidate the control element
' so the layout is rebuilt.
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinScrollBar
Imports Infragistics.Win.UltraWinSchedule.DayView

Namespace Infragistics.Win.UltraWinSchedule

#Region " Interface "

    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Implements IUltraLicensedComponent
        Implements ISelectionManager
        Implements ISilentTextBoxOwner
        Implements IEmbeddableEditorOwner

#Region " Member Variables "



        ''' <summary>
        ''' Height reserved for the all-day event area when HeadingAreaHeight has to shrink the
        ''' heading to keep the minimum number of time slots visible; it is only read here.
        ''' </summary>
        Friend Shared ReadOnly DEFAULT_ALL_DAY_EVENT_AREA_HEIGHT As Integer

#End Region

#Region " Appearance Related "

        ''' <summary>
        ''' Fills the appearance of one all-day item, which may be an Appointment or a Holiday; any
        ''' other object skips straight to the shared defaults below. Appointments take from the
        ''' edit, selected, own, all-day and appointment appearances in that order, and holidays
        ''' from the selected, own and holiday appearances. Back color depends on view style and
        ''' selection: under Office2003 a selected appointment that is not being edited gets
        ''' SystemColors.Control, while an unselected one reaches the default further down and gets
        ''' Color.White.
        ''' </summary>
        Friend Sub ResolveAllDayEventAppearance(ByVal allDayEvent As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal includeEditAppearance As Boolean)
            If TypeOf allDayEvent Is Appointment Then
                ' TryCast is used because the only check made is that the object is an
                ' Appointment. The edit-mode query goes through the explicit
                ' IEmbeddableEditorOwner implementation, which is why Me is first cast to that
                ' interface.
                Dim act As IEditableActivity = (TryCast(allDayEvent, IEditableActivity))
                Dim owner As IEmbeddableEditorOwner = Me
                Dim isInEditMode As Boolean = owner.IsActivityInEditMode(act)
                ' The edit appearance is merged first, so it outranks the selection and item
                ' appearances. It applies only when the caller asks for it and this appointment is
                ' the one being edited in place.
                If includeEditAppearance AndAlso isInEditMode AndAlso Me.HasEditAppearance Then
                    Me.EditAppearance.MergeData(appearance, requestedProps)
                End If

                ' If the all-day event appointment is selected, apply uisng selected apointment appearance.
                '
                If CType(allDayEvent, Appointment).Selected Then
                    If Me.CalendarLook.HasSelectedAppointmentAppearance Then
                        Me.CalendarLook.SelectedAppointmentAppearance.MergeData(appearance, requestedProps)
                    End If

                    ' If no selected appearance supplied a back color, one is forced here, so a
                    ' selected item never reaches the unselected default at the end of the method.
                    If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        If Not isInEditMode Then
                            ' Since Office2003 and VS2005 view styles appointments and holidays are drawn trasnparent.
                            ' However if the appearancesolid was FromAppStyle, then we got to set the backcolor for it to
                            ' be drawn.
                            ' 
                            If Me.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                                appearance.BackColor = SystemColors.Control
                            Else
                                appearance.BackColor = Color.White
                            End If
                        Else
                            ' An appointment in edit mode gets the window color whatever the view
                            ' style is.
                            appearance.BackColor = SystemColors.Window
                        End If
                        ' Clearing the flag keeps every later merge and default in this method
                        ' from replacing the color picked here.
                        requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
                    End If
                End If

                ' Appearance on the appointment is next in precedence.
                '
                If CType(allDayEvent, Appointment).HasAppearance Then
                    ' The item's own Appearance is merged after the selected appearance, so for a
                    ' selected item it only fills what the selected appearance left unset.
                    CType(allDayEvent, Appointment).Appearance.MergeData(appearance, requestedProps)
                End If

                ' Look appearance for all day events.
                '
                If Me.CalendarLook.HasAllDayEventAppearance Then
                    ' The all-day look outranks the general appointment look because it is merged
                    ' first.
                    Me.CalendarLook.AllDayEventAppearance.MergeData(appearance, requestedProps)
                End If

                ' Look appearance for appointments.
                '
                If Me.CalendarLook.HasAppointmentAppearance Then
                    Me.CalendarLook.AppointmentAppearance.MergeData(appearance, requestedProps)
                End If
            ElseIf TypeOf allDayEvent Is Holiday Then
                ' If the all-day event holiday is selected, apply uisng selected holiday appearance.
                '
                If CType(allDayEvent, Holiday).Selected Then
                    If Me.CalendarLook.HasSelectedHolidayAppearance Then
                        Me.CalendarLook.SelectedHolidayAppearance.MergeData(appearance, requestedProps)
                    End If

                    ' This forces a back color in the same way as for selected appointments,
                    ' except that holidays have no edit-mode case.
                    If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        ' Since Office2003 and VS2005 view styles appointments and holidays are drawn trasnparent.
                        ' However if the appearancesolid was FromAppStyle, then we got to set the backcolor for it to
                        ' be drawn.
                        ' 
                        If Me.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                            appearance.BackColor = SystemColors.Control
                        Else
                            appearance.BackColor = Color.White
                        End If
                        requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
                    End If
                End If

                ' Appearance on the holiday is next in precedence.
                '
                If CType(allDayEvent, Holiday).HasAppearance Then
                    CType(allDayEvent, Holiday).Appearance.MergeData(appearance, requestedProps)
                End If

                ' Look appearance.
                '
                If Me.CalendarLook.HasHolidayAppearance Then
                    ' Holidays have no all-day-specific look, so HolidayAppearance is the last
                    ' item-level source before the defaults.
                    Me.CalendarLook.HolidayAppearance.MergeData(appearance, requestedProps)
                End If
            End If

            ' Unselected items, and any object that is neither type, arrive here. The two
            ' view-style colors are the reverse of those used for selected items.
            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                If Me.CalendarLook.ViewStyle = ViewStyle.Office2003 OrElse Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005 Then
                    appearance.BackColor = Color.White
                Else
                    appearance.BackColor = SystemColors.Control
                End If
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
            End If

            ' Border color defaults to WindowFrame.
            '
            If 0 <> (requestedProps And AppearancePropFlags.BorderColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                ' Border color defaults to WindowFrame for every view style.
                appearance.BorderColor = SystemColors.WindowFrame
                requestedProps = requestedProps And Not (AppearancePropFlags.BorderColor)
            End If

            ' Default the horizontal and vertical alignment to Center and Middle.
            '
            If 0 <> (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not (AppearancePropFlags.TextHAlign)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not (AppearancePropFlags.TextVAlign)
            End If

            ' Develper appearance is applied last, so that it takes precedence.
            '
            If Me.HasAppearance Then
                ' Back color, border and alignment defaults are already fixed at this point, so
                ' the control's Appearance can only add properties that are still requested, such
                ' as fore color, font and alpha.
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Get the rest of the defaults that are not already set.
            ' Foreground.
            '
            If 0 <> (requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                ' The remaining defaults fill what neither the item chain nor the control's
                ' Appearance set. Font name and size come from AllDayEventUIElement's constants.
                appearance.ForeColor = SystemColors.WindowText
                requestedProps = requestedProps And Not (AppearancePropFlags.ForeColor)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.FontName) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) Then
                appearance.FontData.Name = AllDayEventUIElement.FONT_NAME
                requestedProps = requestedProps And Not (AppearancePropFlags.FontName)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.FontSize) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) Then
                appearance.FontData.SizeInPoints = AllDayEventUIElement.FONT_SIZE
                requestedProps = requestedProps And Not (AppearancePropFlags.FontSize)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColorAlpha) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorAlpha) Then
                ' Both alphas default to Opaque, so an item is translucent only when some
                ' appearance in the chain sets an alpha.
                appearance.BackColorAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColorAlpha)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.ForegroundAlpha) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForegroundAlpha) Then
                appearance.ForegroundAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not (AppearancePropFlags.ForegroundAlpha)
            End If
        End Sub

        ''' <summary>
        ''' Fills the appearance of the band that holds all-day events. The font flags are removed
        ''' from the request up front, so neither AllDayEventAreaAppearance nor the control's
        ''' Appearance supplies bold, italic, strikeout, underline, name or size through this path;
        ''' those properties stay as the caller passed them.
        ''' </summary>
        Friend Sub ResolveAllDayEventAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim office2003 As Boolean = (Me.CalendarLook.ViewStyle = ViewStyle.Office2003)
            Dim vs2005 As Boolean = (Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005)

            ' Clear appearance propties that we don't want the AllDayEventAreaAppearance to drive.
            '
            requestedProps = requestedProps And Not ( _
                                                     AppearancePropFlags.FontBold Or _
                                                     AppearancePropFlags.FontItalic Or _
                                                     AppearancePropFlags.FontStrikeout Or _
                                                     AppearancePropFlags.FontUnderline Or _
                                                     AppearancePropFlags.FontName Or _
                                                     AppearancePropFlags.FontSize _
                                                     )

            ' First apply the the items not set to the all-day-event area appearance.
            '
            If Me.HasAllDayEventAreaAppearance Then
                ' The area appearance outranks every default below because each default checks
                ' HasPropertyBeenSet first.
                Me.AllDayEventAreaAppearance.MergeData(appearance, requestedProps)
            End If

            ' BackColor, border color, backalpha, backgradientstyle.
            '
            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                If vs2005 Then
                    ' VisualStudio2005 takes its back color from the library's color table; every
                    ' other style, Office2003 included, uses ControlDark.
                    appearance.BackColor = VisualStudio2005ColorTable.Colors.ToolboxGroupHeaderBackColor
                Else
                    appearance.BackColor = SystemColors.ControlDark
                End If
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BorderColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                ' Border is WindowText for Office2003 and VisualStudio2005 and ControlDarkDark
                ' otherwise, so these style checks differ from the back color rule above.
                If office2003 OrElse vs2005 Then
                    appearance.BorderColor = SystemColors.WindowText
                Else
                    appearance.BorderColor = SystemColors.ControlDarkDark
                End If
                requestedProps = requestedProps And Not (AppearancePropFlags.BorderColor)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColorAlpha) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorAlpha) Then
                appearance.BackColorAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColorAlpha)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                ' The gradient defaults to None, so the area paints flat unless an appearance asks
                ' for a gradient.
                appearance.BackGradientStyle = GradientStyle.None
                requestedProps = requestedProps And Not (AppearancePropFlags.BackGradientStyle)
            End If

            ' ImageBackground is removed from the request without being set, so the control's
            ' Appearance below cannot put its background image on this area.
            If 0 <> (requestedProps And AppearancePropFlags.ImageBackground) Then
                requestedProps = requestedProps And Not (AppearancePropFlags.ImageBackground)
            End If


            ' Apply the Appearance property last so it overrides everything else.
            '
            If Me.HasAppearance Then
                ' Back color, border, alpha and gradient are already settled, so the control's
                ' Appearance here only adds properties that are still requested, such as fore
                ' color or text alignment.
                Me.Appearance.MergeData(appearance, requestedProps)
            End If
        End Sub

        Friend Sub ResolveHourElementAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' Convenience overload that permits the large hour font; the final choice still
            ' depends on UseLargeFontOnHourElement.
            ResolveHourElementAppearance(appearance, requestedProps, True)
        End Sub
        ''' <summary>
        ''' Resolves the hour label beside the time slots in this order:
        ''' TimeSlotDescriptorAppearance, HourUIElement's font defaults, then the control's
        ''' Appearance. Passing False for allowLargeFont forces the normal font even when
        ''' UseLargeFontOnHourElement is True.
        ''' </summary>
        Friend Sub ResolveHourElementAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, allowLargeFont As Boolean)
            If Me.HasTimeSlotDescriptorAppearance Then
                Me.TimeSlotDescriptorAppearance.MergeData(appearance, requestedProps)
            End If

            Dim useLargeFont As Boolean = allowLargeFont AndAlso UseLargeFontOnHourElement
            ' This runs after the descriptor appearance, so its font defaults only fill what that
            ' appearance left unset.
            DayView.HourUIElement.SetFontAppearanceDefaults(useLargeFont, appearance, requestedProps)

            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If
        End Sub

        ''' <summary>
        ''' Resolves the minute label. FontSize is hidden from TimeSlotDescriptorAppearance during
        ''' its merge, so a size set there reaches hour labels through ResolveHourElementAppearance
        ''' but not minute labels.
        ''' </summary>
        Friend Sub ResolveMinuteElementAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasTimeSlotDescriptorAppearance Then
                requestedProps = requestedProps And Not (AppearancePropFlags.FontSize)
                Me.TimeSlotDescriptorAppearance.MergeData(appearance, requestedProps)
                ' The flag is added back before the defaults call so that HourUIElement can supply
                ' the normal minute-label size.
                requestedProps = requestedProps Or AppearancePropFlags.FontSize
            End If

            ' False always selects the normal font, whatever UseLargeFontOnHourElement is set to.
            DayView.HourUIElement.SetFontAppearanceDefaults(False, appearance, requestedProps)

            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If
        End Sub

        ''' <summary>
        ''' Resolves the time-zone label the same way as the minute label, with FontSize hidden from
        ''' the descriptor appearance. It then adds left, bottom and character-trimming defaults
        ''' before merging the control's Appearance.
        ''' </summary>
        Friend Sub ResolveTimeZoneLabelElementAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.HasTimeSlotDescriptorAppearance Then
                requestedProps = requestedProps And Not (AppearancePropFlags.FontSize)
                Me.TimeSlotDescriptorAppearance.MergeData(appearance, requestedProps)
                requestedProps = requestedProps Or AppearancePropFlags.FontSize
            End If

            DayView.HourUIElement.SetFontAppearanceDefaults(False, appearance, requestedProps)

            If 0 <> (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                ' Left and bottom alignment place the label in the lower left of its cell, and
                ' Character trimming cuts a label that is too long at a character.
                appearance.TextHAlign = HAlign.Left
                requestedProps = requestedProps And Not (AppearancePropFlags.TextHAlign)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Bottom
                requestedProps = requestedProps And Not (AppearancePropFlags.TextVAlign)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.TextTrimming) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextTrimming) Then
                appearance.TextTrimming = TextTrimming.Character
                requestedProps = requestedProps And Not (AppearancePropFlags.TextTrimming)
            End If
            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If
        End Sub

        ''' <summary>
        ''' Resolves a day column header for the given date, in this order: today's header
        ''' appearance, the DayLook header for that exact date, CalendarLook.DayHeaderAppearance,
        ''' style defaults, the control's Appearance, grouping-driven bold, then the remaining
        ''' defaults. Passing Date.MinValue skips the DayLook lookup.
        ''' </summary>
        Friend Sub ResolveDayHeaderAppearance(ByVal [date] As Date, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim office2003 As Boolean = (Me.CalendarLook.ViewStyle = ViewStyle.Office2003)
            Dim vs2005 As Boolean = (Me.CalendarLook.ViewStyle = ViewStyle.VisualStudio2005)

            ' Date.Equals compares the full value, so only a date with no time part that equals
            ' today takes this branch.
            If [date].Equals(Date.Today) Then
                If Me.CalendarLook.HasTodayHeaderAppearance Then
                    Me.CalendarLook.TodayHeaderAppearance.MergeData(appearance, requestedProps)
                End If

                ' When ThemesActive is True under Office2003 or VisualStudio2005, today's header
                ' gets a vertical gradient. Without themes it falls through to the ordinary header
                ' defaults below.
                If (office2003 OrElse vs2005) AndAlso Me.ThemesActive Then
                    If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                        appearance.BackColor = If(office2003, SystemColors.Control, VisualStudio2005ColorTable.Colors.DockManagerTabAreaGradientLight)
                        requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
                    End If

                    If 0 <> (requestedProps And AppearancePropFlags.BackColor2) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                        ' Under Office2003 the gradient starts at Control and its second color is
                        ' derived from SystemColors.Control; under VisualStudio2005 both ends are
                        ' fixed color table entries.
                        appearance.BackColor2 = If(office2003, Outlook2003Colors.GetTodayHeaderBackColor2(SystemColors.Control), VisualStudio2005ColorTable.Colors.HighlightMouseDownGradientLight)
                        requestedProps = requestedProps And Not (AppearancePropFlags.BackColor2)
                    End If

                    If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                        appearance.BackGradientStyle = GradientStyle.Vertical
                        requestedProps = requestedProps And Not (AppearancePropFlags.BackGradientStyle)
                    End If
                End If
            End If


            ' Resolve the appearance from the YearLook, taking into account that the DayLook could be
            ' getting shared across multiple days.  The DayLook is resolved for the first possible 
            ' applicable date of the shared daylook.
            '
            If Not [date].Equals(Date.MinValue) Then
                ' Walks from the YearLook to the MonthLook to the DayLook. It stops without error
                ' when the year or month look does not exist or when GetDayLook returns Nothing,
                ' so a date with no custom look only costs the existence checks.
                Dim year As Integer = [date].Year
                Dim iMonth As Integer = [date].Month
                Dim day As Integer = [date].Day
                If Me.CalendarLook.YearExists(year) Then
                    Dim yearLook As YearLook = Me.CalendarLook.GetYearLook(year)
                    If yearLook.MonthsOfYear.Exists(iMonth) Then
                        Dim monthLook As MonthLook = yearLook.MonthsOfYear(iMonth)
                        Dim dayLook As DayLook = monthLook.DaysOfMonth.GetDayLook(day, False)
                        If dayLook IsNot Nothing AndAlso dayLook.HasHeaderAppearance Then
                            dayLook.HeaderAppearance.MergeData(appearance, requestedProps)
                        End If
                    End If
                End If
            End If

            ' The shared DayHeaderAppearance comes after the today and per-date looks, so either
            ' of those can override it.
            If Me.CalendarLook.HasDayHeaderAppearance Then
                Me.CalendarLook.DayHeaderAppearance.MergeData(appearance, requestedProps)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' Ordinary headers, and today's header when themes are off, default to Control, or
                ' to the toolbar gradient's start color under VisualStudio2005.
                appearance.BackColor = If(vs2005, VisualStudio2005ColorTable.Colors.ToolbarGradientLight, SystemColors.Control)
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
            End If

            If vs2005 AndAlso 0 <> (requestedProps And AppearancePropFlags.BackColor2) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2) Then
                ' Only VisualStudio2005 supplies a default second gradient color here.
                appearance.BackColor2 = VisualStudio2005ColorTable.Colors.ToolbarGradientDark
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor2)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColorAlpha) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorAlpha) Then
                appearance.BackColorAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColorAlpha)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                ' VisualStudio2005 gets VerticalBump and every other style gets Vertical; a themed
                ' today header has already set Vertical above.
                appearance.BackGradientStyle = If(vs2005, GradientStyle.VerticalBump, GradientStyle.Vertical)
                requestedProps = requestedProps And Not (AppearancePropFlags.BackGradientStyle)
            End If

            ' ImageBackground is removed from the request so the control's Appearance cannot put
            ' its background image on day headers.
            If 0 <> (requestedProps And AppearancePropFlags.ImageBackground) Then
                requestedProps = requestedProps And Not (AppearancePropFlags.ImageBackground)
            End If


            ' Develper appearance is applied last, so that it takes precedence.
            '
            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Bold-ize the day heading if grouping style is OwnerWithinDate.
            '
            If Me._groupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
                ' With OwnerWithinDate the date header defaults to bold. With DateWithinOwner the
                ' flag is removed, so nothing in this method sets it. Any other grouping style
                ' leaves FontBold as the earlier merges set it.
                If 0 <> (requestedProps And AppearancePropFlags.FontBold) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) Then
                    appearance.FontData.Bold = DefaultableBoolean.True
                    requestedProps = requestedProps And Not (AppearancePropFlags.FontBold)
                End If
            ElseIf Me._groupingStyle = DayViewGroupingStyle.DateWithinOwner Then
                ' Remove the FontBold. The header element control will handle making it Bold.
                requestedProps = requestedProps And Not AppearancePropFlags.FontBold
            End If

            ' Default the horizontal and vertical alignment to Center and Middle.
            '
            If 0 <> (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not (AppearancePropFlags.TextHAlign)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not (AppearancePropFlags.TextVAlign)
            End If

            ' Rest of the defaults and properties that have not been set.
            '
            If 0 <> (requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not (AppearancePropFlags.ForeColor)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.BorderColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appearance.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not (AppearancePropFlags.BorderColor)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.FontName) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) Then
                ' Font name and size fall back to DayHeaderUIElement's constants, which
                ' ResolveOwnerHeaderAppearance also uses, so both header kinds share the same
                ' default font.
                appearance.FontData.Name = DayHeaderUIElement.FONT_NAME
                requestedProps = requestedProps And Not (AppearancePropFlags.FontName)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.FontSize) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) Then
                appearance.FontData.SizeInPoints = DayHeaderUIElement.FONT_SIZE
                requestedProps = requestedProps And Not (AppearancePropFlags.FontSize)
            End If
        End Sub

        ''' <summary>
        ''' Resolves an owner header. A Nothing owner is allowed and only skips the owner's own
        ''' HeaderAppearance. After the owner and CalendarLook owner appearances and the alignment
        ''' defaults, it takes part of CalendarLook.DayHeaderAppearance, then applies defaults that
        ''' do not depend on view style, the control's Appearance, and the same font defaults as day
        ''' headers.
        ''' </summary>
        Friend Sub ResolveOwnerHeaderAppearance(ByVal owner As Owner, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            ' First resolve from the owner's appearance.
            '
            If owner IsNot Nothing AndAlso owner.HasHeaderAppearance Then
                owner.HeaderAppearance.MergeData(appearance, requestedProps)
            End If

            ' Then from the CalendarLook.OwnerHeaderAppearance.
            '
            If Me.CalendarLook.HasOwnerHeaderAppearance Then
                Me.CalendarLook.OwnerHeaderAppearance.MergeData(appearance, requestedProps)
            End If

            ' Default the horizontal and vertical alignment to Center and Middle.
            '
            If 0 <> (requestedProps And AppearancePropFlags.TextHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextHAlign) Then
                appearance.TextHAlign = HAlign.Center
                requestedProps = requestedProps And Not (AppearancePropFlags.TextHAlign)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.TextVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.TextVAlign) Then
                appearance.TextVAlign = VAlign.Middle
                requestedProps = requestedProps And Not (AppearancePropFlags.TextVAlign)
            End If

            ' Default the horizontal and vertical alignment for the image to Center and Middle.
            '
            If 0 <> (requestedProps And AppearancePropFlags.ImageHAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign) Then
                ' Image alignment is centered as well, so an owner image sits in the middle of the
                ' header.
                appearance.ImageHAlign = HAlign.Center
                requestedProps = requestedProps And Not (AppearancePropFlags.ImageHAlign)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.ImageVAlign) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign) Then
                appearance.ImageVAlign = VAlign.Middle
                requestedProps = requestedProps And Not (AppearancePropFlags.ImageVAlign)
            End If

            ' Bold-ize the owner heading if grouping style is DateWithinOwner.
            '
            If Me._groupingStyle = DayViewGroupingStyle.DateWithinOwner Then
                ' Bold mirrors the day header rule: owner headers default to bold under
                ' DateWithinOwner, and under OwnerWithinDate the flag is removed.
                If 0 <> (requestedProps And AppearancePropFlags.FontBold) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontBold) Then
                    appearance.FontData.Bold = DefaultableBoolean.True
                    requestedProps = requestedProps And Not (AppearancePropFlags.FontBold)
                End If
            ElseIf Me._groupingStyle = DayViewGroupingStyle.OwnerWithinDate Then
                ' Remove the FontBold. The header element control will handle making it Bold.
                requestedProps = requestedProps And Not AppearancePropFlags.FontBold
            End If

            ' Resolve the DayHeader appearance which controls the look and feel of the elements
            ' underneath it.
            '
            If Me.CalendarLook.HasDayHeaderAppearance Then
                ' A constant mask removes a fixed set of flags before the day header merge, so
                ' DayHeaderAppearance can only supply the flags outside it. The removed flags are
                ' never requested again, so no later step in this method fills them.
                requestedProps = requestedProps And Not CType(&H3DC0L, AppearancePropFlags)
                Me.CalendarLook.DayHeaderAppearance.MergeData(appearance, requestedProps)
            End If

            ' Default the BackColor to the control color.
            '
            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                ' Back color defaults to Control with no view-style variation, unlike day headers.
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackColorAlpha) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColorAlpha) Then
                appearance.BackColorAlpha = Alpha.Opaque
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColorAlpha)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.BackGradientStyle) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle) Then
                appearance.BackGradientStyle = GradientStyle.None
                requestedProps = requestedProps And Not (AppearancePropFlags.BackGradientStyle)
            End If

            ' As with day headers, a background image from the control's Appearance is excluded.
            If 0 <> (requestedProps And AppearancePropFlags.ImageBackground) Then
                requestedProps = requestedProps And Not (AppearancePropFlags.ImageBackground)
            End If

            ' Rest of the appearance from the Appearance property.
            '
            If Me.HasAppearance Then
                Me.Appearance.MergeData(appearance, requestedProps)
            End If

            ' Resolve some defaults.
            '
            If 0 <> (requestedProps And AppearancePropFlags.ForeColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not (AppearancePropFlags.ForeColor)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.BackColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.Control
                requestedProps = requestedProps And Not (AppearancePropFlags.BackColor)
            End If
            If 0 <> (requestedProps And AppearancePropFlags.BorderColor) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor) Then
                appearance.BorderColor = SystemColors.ControlDark
                requestedProps = requestedProps And Not (AppearancePropFlags.BorderColor)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.FontName) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontName) Then
                appearance.FontData.Name = DayHeaderUIElement.FONT_NAME
                requestedProps = requestedProps And Not (AppearancePropFlags.FontName)
            End If

            If 0 <> (requestedProps And AppearancePropFlags.FontSize) AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.FontSize) Then
                appearance.FontData.SizeInPoints = DayHeaderUIElement.FONT_SIZE
                requestedProps = requestedProps And Not (AppearancePropFlags.FontSize)
            End If
        End Sub

#End Region

#Region " Overridden Properties "

        ''' <summary>
        ''' True only when grouping is not Disabled and there is an active owner whose Locked is
        ''' True. With grouping Disabled the result is False whatever the owner.
        ''' </summary>
        Friend ReadOnly Property ActiveOwnerLocked() As Boolean
            Get
                Dim retValue As Boolean = True

                If DayViewGroupingStyle.Disabled = Me._groupingStyle Then
                    Return False
                End If

                Dim currentOwner As Owner = Me.ActiveOwner

                Return currentOwner IsNot Nothing AndAlso currentOwner.Locked = retValue
            End Get
        End Property

#End Region

#Region " Internal Properties "

        Friend ReadOnly Property AutoCreatedAppointment() As Appointment
            Get
                ' Returns the stored field as it is; nothing is created or checked here.
                Return Me._autoCreatedAppointment
            End Get
        End Property

        Friend ReadOnly Property ColumnGroupScrollBar() As ScrollBarInfo
            Get
                ' ConfigureColumnGroupScrollBar runs on every read, so the scroll bar's settings
                ' are brought up to date before the caller uses it.
                Me.ConfigureColumnGroupScrollBar()
                Return Me._columnGroupScrollBar
            End Get
        End Property

        ''' <summary>
        ''' The getter calls VerifyColumnGroupScrollPositions before returning the field. The setter
        ''' clamps to the range from 0 to LargestColumnScrollPosition and does nothing when the
        ''' clamped value equals the current one.
        ''' </summary>
        Friend Property ColumnScrollPosition() As Integer
            Get
                Me.VerifyColumnGroupScrollPositions()
                Return Me._columnScrollPosition
            End Get
            Set(ByVal value As Integer)
                ' Ensure that the value is within some meaninful range.
                '
                Dim newValue As Integer = 0
                Dim maxScrollPosition As Integer = Me.LargestColumnScrollPosition
                ' For example, with LargestColumnScrollPosition at 5, -2 becomes 0 and 9 becomes
                ' 5; setting 5 when the position is already 5 fires no events.
                If value < 0 Then
                    newValue = 0
                ElseIf value > maxScrollPosition Then
                    newValue = maxScrollPosition
                Else
                    newValue = value
                End If

                If newValue <> Me._columnScrollPosition Then
                    ' The logical column used for the event arguments adds the columns skipped by
                    ' group scrolling, unless columns scroll straight across groups. With 12
                    ' logical columns in 3 groups each group has 4, so at group position 2 a new
                    ' column value of 1 maps to logical column 9.
                    Dim index As Integer = newValue
                    Dim groupCount As Integer = Me.LogicalGroupCount
                    If groupCount > 1 AndAlso Me.ColumnScrollingResolved <> DayViewColumnScrolling.ColumnsAcrossGroups Then
                        Dim groupPos As Integer = Me.GroupScrollPosition
                        If groupPos > 0 Then
                            Dim numColumnsPerGroup As Integer = Me.LogicalColumnCount \ groupCount
                            index += numColumnsPerGroup * groupPos
                        End If
                    End If

                    Dim date_ As Date = Me.GetDateAtLogicalColumn(index)

                    Dim owner As Owner = Me.GetOwnerAtLogicalColumn(index)

                    Dim args As New BeforeDayViewScrollEventArgs(date_, owner, DayViewScrollType.Column)

                    ' BeforeScroll is skipped while initializing, and the check below ignores
                    ' Cancel in that case, so the position always changes during initialization.
                    If Not Me.initializing Then Me.FireEvent(DayViewEventIds.BeforeScroll, args)

                    If Not args.Cancel OrElse Me.initializing Then
                        ' end edit while scrolling
                        '
                        Me.InPlaceApptEditManager.EndCurrentEdit(False)

                        ' The field is set before the cached metrics are reset and the child
                        ' elements are dirtied, so the rebuilt layout reads the new position.
                        Me._columnScrollPosition = newValue
                        ' clear cached column group scroll bar values
                        '
                        Me.ResetColumnGroupScrollbarMetrics()

                        Me.ControlUIElement.DirtyChildElements(False)

                        Me.ControlUIElement.Invalidate(True)

                        ' AfterScroll reports the same date and owner that were computed before
                        ' the change.
                        If Not Me.initializing Then
                            Dim args2 As New AfterDayViewScrollEventArgs(date_, owner, DayViewScrollType.Column)
                            Me.FireEvent(DayViewEventIds.AfterScroll, args2)
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The group offset, clamped to the range from 0 to LargestGroupScrollPosition. The event's
        ''' date and owner come from the current column position plus the new group's first column:
        ''' with 4 columns per group, column position 1 and new group position 2 give logical column
        ''' 9.
        ''' </summary>
        Friend Property GroupScrollPosition() As Integer
            Get
                Me.VerifyColumnGroupScrollPositions()
                Return Me._groupScrollPosition
            End Get
            Set(ByVal value As Integer)
                Dim newValue As Integer = 0
                Dim maxScrollPosition As Integer = Me.LargestGroupScrollPosition
                If value < 0 Then
                    newValue = 0
                ElseIf value > maxScrollPosition Then
                    newValue = maxScrollPosition
                Else
                    newValue = value
                End If

                If newValue <> Me._groupScrollPosition Then
                    Dim index As Integer = Me.ColumnScrollPosition
                    If newValue > 0 Then
                        Dim numColumnsPerGroup As Integer = Me.LogicalColumnCount \ Me.LogicalGroupCount
                        index += numColumnsPerGroup * newValue
                    End If
                    Dim date_ As Date = Me.GetDateAtLogicalColumn(index)

                    Dim owner As Owner = Me.GetOwnerAtLogicalColumn(index)

                    Dim args As New BeforeDayViewScrollEventArgs(date_, owner, DayViewScrollType.Group)

                    ' Uses the same event and cancel rules as the column setter, with the scroll
                    ' type reported as Group.
                    If Not Me.initializing Then Me.FireEvent(DayViewEventIds.BeforeScroll, args)


                    If Not args.Cancel OrElse Me.initializing Then
                        ' end edit while scrolling
                        '
                        Me.InPlaceApptEditManager.EndCurrentEdit(False)

                        Me._groupScrollPosition = newValue
                        ' clear cached column group scroll bar values
                        '
                        Me.ResetColumnGroupScrollbarMetrics()

                        Me.ControlUIElement.DirtyChildElements(False)

                        Me.ControlUIElement.Invalidate(True)

                        If Not Me.initializing Then
                            Dim args2 As New AfterDayViewScrollEventArgs(date_, owner, DayViewScrollType.Group)
                            Me.FireEvent(DayViewEventIds.AfterScroll, args2)
                        End If
                    End If
                End If
            End Set
        End Property

        ' Same as systemInformation.HorizontalSCroll.Height but we if we determine that
        ' no scroll bars will be visible then we return 0.
        '
        Friend ReadOnly Property ColumnGroupScrollBarHeight() As Integer
            Get
                If (Not Me.NeedColumnGroupScrollBar) Then
                    Return 0
                End If

                Return SystemInformation.HorizontalScrollBarHeight
            End Get
        End Property


        ' Returns the time slot descriptor area metrics, creating them when they
        ' have not been created yet.
        '
        Friend ReadOnly Property TimeSlotDescriptorAreaMetrics() As TimeSlotDescriptorAreaMetrics
            Get
                If Me._timeSlotDescriptorAreaMetrics Is Nothing Then
                    Me._timeSlotDescriptorAreaMetrics = New TimeSlotDescriptorAreaMetrics(Me)
                End If

                Return Me._timeSlotDescriptorAreaMetrics
            End Get
        End Property


        ' Returns true if the column scrolling is configured to display
        ' scroll buttons for group scrolling.
        '
        Friend ReadOnly Property HasGroupScrollButtons() As Boolean
            Get
                ' Only ColumnsAndGroupsSeparately and GroupScrollButtonsOnly show group scroll
                ' buttons; every other resolved setting, ColumnsAcrossGroups included, returns
                ' False.
                Select Case Me.ColumnScrollingResolved
                    Case DayViewColumnScrolling.ColumnsAndGroupsSeparately, DayViewColumnScrolling.GroupScrollButtonsOnly
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        ''' <summary>
        ''' The height above the time slots, made up of the day header, the all-day event area and
        ''' the owner header. It grows so the space left below holds whole slots, shrinks so that at
        ''' least MinimumVisibleTimeSlotsResolved slots fit, and never goes below
        ''' MinimumHeadingAreaHeight. Example: with header parts summing to 50, an inside height of
        ''' 500, 20-pixel slots, more than 450 pixels of slots and a small minimum, 450 is left; 450
        ''' Mod 20 is 10, so the heading becomes 60 and exactly 22 slots fit below.
        ''' </summary>
        Friend ReadOnly Property HeadingAreaHeight() As Integer
            Get
                Dim areaHeight As Integer = Me.DayHeaderHeightMinimum
                ' The AllDayEventManager.AllDayEventAreaHeight returns 0 if 
                ' all day events aren't displayed.
                '
                areaHeight += Me.AllDayEventManager.AllDayEventAreaHeight
                areaHeight += Me.OwnerHeaderHeight
                ' If nothing is displayed in the heading area, it takes up no height.
                If areaHeight = 0 Then
                    ' Returning here also skips the MinimumHeadingAreaHeight floor applied at the
                    ' end.
                    Return 0
                End If

                Dim allowSpaceForScroll As Integer = Me.ControlUIElement.RectInsideBorders.Height - areaHeight
                Dim neededTimeSlotArea As Integer = Me.TotalTimeSlots * Me.TimeSlotHeight
                ' When all slots fit with room to spare, the spare pixels go to the heading so the
                ' slots end at the bottom edge. For example, 48 slots of 20 pixels need 960, so
                ' with 1150 available the heading grows by 190.
                If allowSpaceForScroll > neededTimeSlotArea Then
                    areaHeight += allowSpaceForScroll - neededTimeSlotArea
                    allowSpaceForScroll = neededTimeSlotArea
                End If

                Dim minHeight As Integer = Me.TimeSlotHeight * Me.MinimumVisibleTimeSlotsResolved

                ' When fewer than the minimum slots fit, the heading is rebuilt from the day
                ' header plus the default all-day height, leaving out the owner header and the
                ' actual all-day height. If those sum to 50 and the inside height is 120, 70 is
                ' left, which is no more than a 100-pixel minimum, so the heading becomes 70 Mod
                ' 20 + 50 = 60. Otherwise it is sized so that exactly the minimum slot height
                ' remains.
                If minHeight > 0 AndAlso allowSpaceForScroll < minHeight Then
                    Dim minDisplayAreaHeight As Integer = Me.DayHeaderHeightMinimum + UltraDayView.DEFAULT_ALL_DAY_EVENT_AREA_HEIGHT
                    Dim timeSlotAreaHeight As Integer = Me.ControlUIElement.RectInsideBorders.Height - minDisplayAreaHeight
                    If timeSlotAreaHeight <= minHeight Then
                        areaHeight = timeSlotAreaHeight Mod Me.TimeSlotHeight + minDisplayAreaHeight
                    Else
                        areaHeight = timeSlotAreaHeight - minHeight + minDisplayAreaHeight
                    End If
                ElseIf allowSpaceForScroll < Me.TimeSlotHeight Then
                    ' With less than one slot of space left, all of that space goes to the
                    ' heading.
                    areaHeight += allowSpaceForScroll
                Else
                    areaHeight += allowSpaceForScroll Mod Me.TimeSlotHeight
                End If

                Dim minAreaHeight As Integer = Me.MinimumHeadingAreaHeight
                Return If(areaHeight < minAreaHeight, minAreaHeight, areaHeight)
            End Get
        End Property

        ' Returns number of time  slots per descriptor based  on the configured interval.
        ' So, if the interval  is set to 15 minutes  then Return value will be 4 (which
        ' means 60 minutes / 15 minutes).
        '
        Friend ReadOnly Property TimeSlotsPerDescriptor() As Integer
            Get
                ' Integer division by the interval's numeric value. A 10-minute interval gives 6,
                ' and an interval that does not divide 60 evenly loses the remainder; 45, for
                ' example, gives 1.
                Return 60 \ CInt(Me._timeSlotInterval)
            End Get
        End Property

#End Region

    End Class


#End Region

End Namespace
