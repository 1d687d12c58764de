#Region "Imports"

Imports System.ComponentModel

Imports Infragistics.Shared
Imports Infragistics.Win

Imports Infragistics.Win.UltraWinSchedule.DayView
Imports Infragistics.Win.UltraWinSchedule.Shared


#End Region ' Imports

Namespace Infragistics.Win.UltraWinSchedule

#Region "UltraDayView"

    Partial Public Class UltraDayView
        Inherits UltraScheduleControlBase
        Implements IUltraLicensedComponent, ISelectionManager, ISilentTextBoxOwner, IEmbeddableEditorOwner


#Region "Private Variables"





#End Region ' Private Variables

#Region "Properties"

#Region "FirstVisibleTimeSlot"

        ''' <summary>
        ''' Returns or sets the time slot within the TimeSlot collection scrolled into view.
        ''' </summary>
        <
        Browsable(False),
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)
        >
        Public Property FirstVisibleTimeSlot() As Infragistics.Win.UltraWinSchedule.TimeSlot
            Get
                Return Me.TimeSlots(Me.FirstVisibleTimeSlotIndex)
            End Get

            Set(ByVal value As Infragistics.Win.UltraWinSchedule.TimeSlot)
                ' Debug.Assert is removed from release builds. There, a Nothing value fails at
                ' value.Index with a NullReferenceException.
                Debug.Assert(Not value Is Nothing, "Null time slot passed to firstVisibleTimeSlot setter")
                ' Setting the slot already first in view does nothing: no scrollbar reset and no
                ' notification.
                If Not value.Index = Me.FirstVisibleTimeSlotIndex Then
                    Me.ResetTimeSlotScrollbarMetrics()
                    Me.FirstVisibleTimeSlotIndex = value.Index
                    Me.NotifyPropChange(PropertyIds.FirstVisibleTimeSlot)
                End If
            End Set
        End Property

#End Region ' FirstVisibleTimeSlot

#Region "Font"

        ''' <summary>
        '''<p class="body">The<b> Font </b>property is not applicable to the <b>UltraDayView </b>control.</p>
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b>This property is not applicable to the <b>UltraDayView </b>control.</p>
        ''' </remarks>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)>
        Public Overrides Property Font() As System.Drawing.Font
            Get
                Return MyBase.Font
            End Get

            Set(ByVal value As System.Drawing.Font)
                MyBase.Font = value
            End Set
        End Property

#End Region ' Font

#Region "ForeColor"

        ''' <summary>
        ''' This property is not applicable to the UltraDayView control.
        ''' </summary>
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Never),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public Shadows Property ForeColor() As Color
            Get
                Return MyBase.ForeColor
            End Get
            Set(ByVal Value As Color)
                MyBase.ForeColor = Value
            End Set
        End Property

#End Region ' ForeColor

#Region "GroupingStyle"

        ''' <summary>
        ''' Determines how column groups (owners) are displayed in the UltraDayView.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property can be used to display columns in groups. Depending on the value of the property, you will be able to view groups in the <b>UltraDayView</b> in different ways.</p> 
        ''' <p class="body">Note that the <b>GroupingStyle</b> property is collection-independent, therefore, it shall be effective regardless of whether column groups are formed at design time or during run time.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior")>
        <LocalizedDescription("LD_UltraDayView_P_GroupingStyle")>
        Public Property GroupingStyle() As DayViewGroupingStyle
            Get
                Return Me._groupingStyle
            End Get
            Set(ByVal value As DayViewGroupingStyle)
                If value <> Me._groupingStyle Then
                    ' Validation happens only for a changed value. An undefined enum value throws
                    ' ArgumentOutOfRangeException.
                    If Not System.Enum.IsDefined(GetType(DayViewGroupingStyle), value) Then
                        Throw New System.ArgumentOutOfRangeException("DayViewGroupingStyle")
                    End If

                    Me._groupingStyle = value

                    Me.NotifyPropChange(PropertyIds.GroupingStyle)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeGroupingStyle() As [Boolean]
            ' NoGrouping is the default: it is left out of serialization and restored by
            ' ResetGroupingStyle.
            Return Me._groupingStyle <> DayViewGroupingStyle.NoGrouping
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetGroupingStyle()
            Me.GroupingStyle = DayViewGroupingStyle.NoGrouping
        End Sub

#End Region ' GroupingStyle

#Region "ScrollbarVisible"

        ''' <summary>
        ''' Displays or hides the time slots scroll bar.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property determines if the time slot scroll bar should show up at run-time if the time slots in UltraDayView cannot be displayed completely.</p>
        ''' <p class="body">Use the <b>ScrollbarVisible</b> property to show or hide time slots scroll bar in UltraDayView control.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraDayView_P_ScrollbarVisible")>
        Public Property ScrollbarVisible() As Boolean
            Get
                Return Me._scrollbarVisible
            End Get
            Set(ByVal value As [Boolean])
                If value <> Me._scrollbarVisible Then
                    Me._scrollbarVisible = value
                    ' Child elements are rebuilt, not only repainted, because the scrollbar takes
                    ' part in the layout.
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.ScrollbarVisible)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeScrollbarVisible() As [Boolean]
            ' True is the default, so only False is serialized.
            Dim defaultVal As Boolean = True
            Return Me._scrollbarVisible <> defaultVal
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetScrollbarVisible()
            ' Writes the field directly, with no layout refresh or change notification.
            Me._scrollbarVisible = True
        End Sub

#End Region ' ScrollbarVisible

#Region "HideTimeSlotDescriptorArea"

        ''' <summary>
        ''' Displays or hides the Time Slot Descriptor area.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Enable the <b>HideTimeSlotDescriptorArea</b> property if you want to hide the time slot descriptor area which is showing the corresponding time of the time slot.</p> 
        ''' <p class="body">Note that <b>HideTimeSlotDescriptorArea</b> property is dependent on the <b>TimeSlotInterval</b> property in the <b>UltraDayView</b>.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_P_HideTimeSlotDescriptorArea"), LocalizedCategory("LC_Appearance")>
        Public Property HideTimeSlotDescriptorArea() As [Boolean]
            Get
                Return Me._hideTimeSlotDescriptorArea
            End Get
            Set(ByVal value As [Boolean])
                If value <> Me._hideTimeSlotDescriptorArea Then
                    Me._hideTimeSlotDescriptorArea = value
                    ' The descriptor area's width is remeasured when it is shown or hidden, and
                    ' the current time indicator is re-checked after that.
                    Me.TimeSlotDescriptorAreaMetrics.WidthDirty = True
                    Me.VerifyCurrentTimeIndicatorVisibility()
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.HideTimeSlotDescriptorArea)
                End If

            End Set
        End Property

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)>
        Public Sub ResetHideTimeSlotDescriptorArea()
            ' Writes the field directly, with no layout refresh or change notification.
            Me._hideTimeSlotDescriptorArea = False
        End Sub

#End Region ' HideTimeSlotDescriptorArea

#Region "IdleTimeBarColor"

        ''' <summary>
        ''' Returns or sets the color of the bar that indicates the user’s idle hours before and after its appointments.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">By default, the idle hours of the user are displayed with a black bar, located to the left of each column. Use the <b>IdleTimeBarColor</b> property to change the default color of the bar at run-time.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraDayView_P_IdleTimeBarColor")>
        Public Property IdleTimeBarColor() As Color
            Get
                Return Me._idleTimeBarColor
            End Get
            Set(ByVal Value As Color)
                If (Value <> Me._idleTimeBarColor) Then
                    Me._idleTimeBarColor = Value

                    ' A colour change only repaints; no child elements are rebuilt.
                    Me.Invalidate()
                    Me.NotifyPropChange(PropertyIds.IdleTimeBarColor)

                End If
            End Set
        End Property

        Protected Function ShouldSerializeIdleTimeBarColor() As [Boolean]
            ' White is the default: Reset restores it and it is left out of serialization.
            Return _idleTimeBarColor <> Color.White
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsableAttribute(EditorBrowsableState.Advanced)>
        Public Sub ResetIdleTimeBarColor()
            Me.IdleTimeBarColor = Color.White
        End Sub


#End Region ' IdleTimeBarColor

#Region "InViewColumns"

        ''' <summary>
        ''' Returns a collection of InViewColumns. Each element is one column which is visible in the control.
        ''' </summary>
        ''' <remarks>
        ''' <p class="note"><b>Note: </b><i>Visible Column</i> is meant a day segment in a given year. E.g. the dates 1/1/2008 through 1/3/2008 constitute one column while the same entity represents three columns if it is spread over two years i.e. 12/30/2007 to 1/3/2008.</p>
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property InViewColumns() As Infragistics.Win.UltraWinSchedule.InViewColumnsCollection
            Get
                If Me._inViewColumns Is Nothing Then
                    Me._inViewColumns = New InViewColumnsCollection(Me)
                End If
                Return Me._inViewColumns
            End Get
        End Property

#End Region ' InViewColumns

#Region "InViewColumnCount"

        ''' <summary>
        ''' Returns the number of days shown at the present moment on UltraDayView's viewable area.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">In case the column scrolling is unrestricted (<see cref="UltraDayView.ColumnScrollingResolved"/>), the value returned by this property is exactly the number of days that can be shown in the UltraDayView's area at this point. Note that, in case you resize or scroll the UltraDayView at runtime, then, depending on the outcome of the resizing or scrolling, this property's value will most probably change.</p>
        ''' <p class="body">In case column scrolling is only across columns in groups (<see cref="UltraDayView.ColumnScrollingResolved"/>), the property's value will reflect the number of days per group that are displayed at the current moment in UltraDayView's viewable area.</p>
        ''' <seealso cref="UltraDayView.LogicalColumnCount"/> 
        ''' </remarks>
        <Browsable(False), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property InViewColumnCount() As Int32
            Get
                ' Sized from the stored preferred width; see GetInViewColumnCount.
                Return GetInViewColumnCount(Me._preferredColumnWidth)
            End Get
        End Property

        ''' <summary>
        ''' Returns the number of days in each group which are visible at the present moment on UltraDayView's area.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This is the number of columns which should be visible upon any timeslot scrolling event.</p>
        ''' </remarks>
        Friend Function GetInViewColumnCount(ByVal preferredColWidth As Int32) As Int32
            ' The count comes from three steps: choose a count from the preferred width or the
            ' preferred column count, cap it by MinimumColumnWidth, then, when grouping without
            ' ColumnsAcrossGroups scrolling, trim it to a whole multiple of the in-view group
            ' count so every group in view shows the same number of columns.
            Dim totalColumnCount As Int32 = Me.LogicalColumnCount

            Dim answer As Int32 = totalColumnCount
            Dim dayViewWidth As Int32 = 0
            ' The width stays 0 while initializing or before the window handle exists. Width-based
            ' sizing is then skipped and the preferred count, or every column, is used instead.
            If Not Me.initializing AndAlso Me.IsHandleCreated Then
                dayViewWidth = Me.DayAreaWidth
            End If

            Debug.Assert(dayViewWidth >= 0)

            ' Calculate the number of columns which need though to be displayed.
            '
            If preferredColWidth > 0 AndAlso dayViewWidth > 0 Then
                ' A preferred width wins over PreferredInViewColumnCount whenever a real width is
                ' known. Max keeps one column when the preferred width is wider than the area. For
                ' example, 700 \ 100 = 7 columns, trimmed to the total if fewer exist.
                answer = Math.Max(1, dayViewWidth \ preferredColWidth)
                answer = Math.Min(answer, totalColumnCount)
            ElseIf Me._preferredInViewColumnCount > 0 Then
                ' Used only when the width or the preferred width is unknown. 0 here means not set
                ' and falls through to showing every column.
                answer = Math.Min(Me._preferredInViewColumnCount, totalColumnCount)
            Else
                answer = totalColumnCount
            End If

            If dayViewWidth > 0 Then
                ' Whatever the preferences, columns never get narrower than MinimumColumnWidth:
                ' 700 px at 20 px allows 35 columns at most. One column is still kept when the
                ' area is narrower than the minimum.
                Dim maxColumns As Int32 = dayViewWidth \ Me.MinimumColumnWidth
                maxColumns = Math.Max(1, maxColumns)
                answer = Math.Min(maxColumns, answer)
            End If

            ' With no columns at all the group arithmetic below is skipped and 0 is returned.
            If (totalColumnCount = 0) Then Return 0

            ' Proceed to groups
            If Me.ColumnScrollingResolved <> DayViewColumnScrolling.ColumnsAcrossGroups AndAlso (Me._groupingStyle <> DayViewGroupingStyle.NoGrouping) Then
                Dim totalGroups As Int32 = Me.LogicalGroupCount
                ' Integer division: 12 columns over 4 groups gives 3 per group.
                Dim columnsPerGroup As Int32 = totalColumnCount \ totalGroups
                Dim inViewGroups As Int32
                ' An explicit group count wins, capped at the number of groups.
                If Me._preferredInViewGroupCount > 0 Then
                    inViewGroups = Math.Min(Me._preferredInViewGroupCount, totalGroups)
                ElseIf (preferredColWidth = 0 OrElse dayViewWidth = 0) AndAlso Me._preferredInViewColumnCount > 0 Then
                    ' When the count came from PreferredInViewColumnCount, groups round up so a
                    ' partly shown group still counts: 7 columns at 5 per group gives 1 + 6 \ 5 =
                    ' 2 groups.
                    inViewGroups = 1 + (answer - 1) \ columnsPerGroup
                    inViewGroups = Math.Min(inViewGroups, totalGroups)
                Else
                    ' Width-based sizing rounds down instead and keeps at least one group: 7
                    ' columns at 5 per group gives 1 group.
                    inViewGroups = Math.Max(1, answer \ columnsPerGroup)
                End If
                ' There are never more groups in view than columns in view.
                inViewGroups = Math.Min(inViewGroups, answer)

                If 0 < inViewGroups Then
                    ' Cap to the columns the in-view groups hold, then round down to a multiple of
                    ' the group count: 7 columns over 2 groups of 5 gives Min(7, 10) = 7, then 7 \
                    ' 2 * 2 = 6, so each group shows 3 columns.
                    answer = Math.Min(answer, columnsPerGroup * inViewGroups)
                    answer \= inViewGroups
                    answer = answer * inViewGroups
                End If
            End If

            Return answer
        End Function

#End Region ' InViewColumnCount

#Region "InViewGroupCount"

        ''' <summary>
        ''' This property specifies the number of column groups (owners) which are visible at the moment within UltraDayView's visible area.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The property returns the number of column groups which are (logically) visible in UltraDayView. When the <b>GroupingStyle</b> property is set to One Group per Page, only a single group at a time should be displayed thus the property will always exhibit a constant value of 1. Anyway there may be situations, in which the grouping style is NoGrouping, but according to the column scrolling policy used, partial groups are displayed. For instance, in case the background height is insufficient to display all day units within the time slots presently on the user’s screen, then, if the <b>ColumnScrollingResolved</b> property value is set to ColumnsAcrossGroups, the <b>InViewGroupCount</b> property’s value will indicate the amount of groups at the moment visible.</p>
        ''' <seealso cref="UltraDayView.LogicalGroupCount"/> 
        ''' </remarks>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property InViewGroupCount() As Int32
            Get

                ' Without grouping the whole view counts as one group.
                If Me._groupingStyle = DayViewGroupingStyle.NoGrouping Then
                    Return 1
                End If

                Dim groupCount As Int32 = Me.LogicalGroupCount
                ' Fewer than two groups also means one, which keeps the division below from
                ' dividing by zero.
                If groupCount < 2 Then Return 1

                Dim columnCount As Int32 = Me.LogicalColumnCount
                Dim columnsPerGroup As Int32 = columnCount \ groupCount

                Dim visibleColumnCount As Int32 = Me.InViewColumnCount

                ' We know that not all groups can be visible at same time and remain to figure
                ' out the number thats possible
                If Me.ColumnScrollingResolved = DayViewColumnScrolling.ColumnsAcrossGroups Then
                    ' Column scrolling can split a group, so a partly visible group counts: 7
                    ' visible columns at 5 per group gives (7 + 4) \ 5 = 2.
                    Return (visibleColumnCount + columnsPerGroup - 1) \ columnsPerGroup
                Else
                    ' Make sure Preferred isn't > NumberGroups
                    Dim preferredCount As Int32
                    If Me._preferredInViewGroupCount > 0 Then
                        preferredCount = Math.Min(Me._preferredInViewGroupCount, groupCount)
                    Else
                        preferredCount = groupCount
                    End If

                    ' If there if less than 2 columns per group then N columns => N groups.
                    If columnsPerGroup < 2 Then Return visibleColumnCount

                    ' An explicit preference is used but never exceeds the number of visible
                    ' columns.
                    If Me._preferredInViewGroupCount > 0 Then
                        Return Math.Min(preferredCount, visibleColumnCount)
                    Else
                        ' Otherwise round up: 11 visible columns at 5 per group gives 1 + 10 \ 5 =
                        ' 3. The check above guarantees at least 2 columns per group here.
                        Return 1 + (visibleColumnCount - 1) \ columnsPerGroup
                    End If
                End If
            End Get
        End Property

#End Region ' InViewGroupCount

#Region "KeyActionMappings"

        ''' <summary>
        ''' Returns the UltraDayViewKeyActionMappings collection which lets you assign keyboard actions to key combinations.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property KeyActionMappings() As UltraDayViewKeyActionMappings
            Get
                If Me._keyActionMappings Is Nothing Then
                    Me._keyActionMappings = New UltraDayViewKeyActionMappings()
                End If

                Return Me._keyActionMappings
            End Get
        End Property

#End Region ' KeyActionMappings

#Region "LogicalColumnCount"
        ''' <summary>
        ''' Returns the entire number of list columns, of all group owners, that contain time slots cells for the VisibleDays visible days.
        ''' </summary>
        ''' <seealso cref="UltraDayView.InViewColumnCount"/> 
        ''' <remarks>
        ''' <p class="body">If the <b>GroupingStyle</b> property of the UltraDayView is set to NoGrouping then this property has the same value as the VisibleDays property value.</p>
        ''' </remarks>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property LogicalColumnCount() As Int32
            Get
                ' there will be a column per group-visible-day combo
                Return Me.VisibleDays.Count * Me.LogicalOwnerCount
            End Get
        End Property

#End Region ' LogicalColumnCount

#Region "MaximumVisibleDays"

        ''' <summary>
        ''' Determines the maximum number of days that can be viewable in the UltraDayView.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The default value of <b>MaximumVisibleDays</b> property is zero, but this value is adjusted properly in case of current <b>GroupingStyle</b> not equal to 0. If you want to set days limit for every group of column, use One Group per Page grouping style.</p>
        ''' <p class="body">If <b>MaximumVisibleDays</b> property is set to 0 and <b>GroupingStyle</b> property is set to NoGrouping then the days limit is set to 14.</p>
        ''' <p class="note"><b>Note: </b>In case you need to limit the number and range of dates displayed in UltraDayView’s area, the recommended approach is to set visible date range in <b>UltraDayView</b>. This can be achieved by assigning proper dates to <see cref="DateRange.StartDate"></see> and <see cref="DateRange.EndDate"></see> in <see cref="UltraDayView.VisibleDays"></see> collection. This setting has also role of limiting appointment count displayed in <b>UltraDayView</b>, because only <see cref="Appointment"></see>s intersecting with given range are fetched from data bound data source.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"), LocalizedDescription("LD_UltraDayView_P_MaximumVisibleDays")>
        Public Property MaximumVisibleDays() As Int32
            Get
                Return Me._maximumVisibleDays
            End Get
            Set(ByVal value As Int32)
                If value <> Me._maximumVisibleDays Then
                    ' Checked only once the value differs, so assigning the current value never
                    ' throws. 0 means not set; see MaximumVisibleDaysResolved.
                    If value < 0 Then
                        Throw New System.ArgumentOutOfRangeException
                    End If

                    Me._maximumVisibleDays = value
                    ' Reset the _visibleDays limit
                    Me.ReloadVisibleDays(True, True)
                    ' The column count is VisibleDays.Count times the owner count, so the column
                    ' and group scrollbar is dirtied after the days are reloaded.
                    Me.DirtyColumnGroupScrollbar()

                    Me.NotifyPropChange(PropertyIds.MaximumVisibleDays)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMaximumVisibleDays() As [Boolean]
            Return _maximumVisibleDays > 0
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetMaximumVisibleDays()
            Me.MaximumVisibleDays = 0
        End Sub

#End Region ' MaximumVisibleDays

#Region "MaximumVisibleDaysResolved"

        ''' <summary>
        ''' Returns the effective maximum number of days visible in UltraDayView.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">In case the <b>MaximumVisibleDays</b> property is set to 0, then the actual value of the MaximumVisibleDaysResolved property is different depending of the grouping style. In case there are no groups within the UltraDayView (NoGrouping) then the value is set at 14. The purpose of this limitation is to prevent using spans of dates too long for the UltraDayView to display. If not limited, it will attempt to render many time slots and might get slow. When the control is configured to group owners, the limitation implemented is to display only one group per page.</p>
        ''' </remarks>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property MaximumVisibleDaysResolved() As Int32
            Get
                If _maximumVisibleDays > 0 Then
                    Return _maximumVisibleDays
                Else
                    ' A positive MaximumVisibleDays wins. Otherwise the limit is 14 days without
                    ' grouping and 0 with grouping.
                    Return If((Me._groupingStyle <> DayViewGroupingStyle.NoGrouping), 0, 14)
                End If
            End Get
        End Property

#End Region ' MaximumVisibleDaysResolved

#Region "MinimumColumnWidth"

        ''' <summary>
        ''' This property sets the minimum column width in UltraDayView units.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>MinimumColumnWidth</b> property exists to accommodate the functioning of the <see cref="TimeSlotUIElement.ColorBarWidthResolved"></see> property which will follow this property to assure its requirement to resolve to a value that doesn’t exceed the column’s width. The <b>ColorBarWidthResolved</b> unit value is assigned to be equal to the <b>MinimumColumnWidth</b> unit value if the column width is smaller, thus they will always share the same value which is the resolution of the smaller one.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_P_MinimumColumnWidth"), LocalizedCategory("LC_Appearance")>
        Public Property MinimumColumnWidth() As Int32
            Get
                ' Reads never go below the colour bar width plus 2, whatever was stored, so a
                ' column can always hold the colour bar. A smaller stored value is kept and
                ' serialized as set, but reads back as that floor.
                Return Math.Max(Me._minimumColumnWidth, TimeSlotUIElement.COLOR_BAR_WIDTH + 2)
            End Get
            Set(ByVal Value As Int32)
                If Value <> Me._minimumColumnWidth Then
                    ' Validation runs only for a changed value. 0 and negatives throw, while any
                    ' positive value is accepted even if it lies below the floor applied on read.
                    If Value < 1 Then
                        Throw New System.ArgumentOutOfRangeException
                    End If
                    Me._minimumColumnWidth = Value
                    Me.DirtyColumnGroupScrollbar()
                    Me.NotifyPropChange(PropertyIds.MinimumColumnWidth)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeMinimumColumnWidth() As [Boolean]
            ' Compares the stored field, not the floored getter, against the default of 20.
            Return Me._minimumColumnWidth <> UltraDayView.DefaultMinimumColumnWidth
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetMinimumColumnWidth()
            Me.MinimumColumnWidth = UltraDayView.DefaultMinimumColumnWidth
        End Sub

#End Region ' MinimumColumnWidth

#Region "MinimumVisibleTimeSlots"

        ''' <summary>
        ''' Returns or sets the minimum number of Time Slots that should be displayed at any point of time.
        ''' </summary>
        ''' <returns>The minimum number of time slots that should be displayed at any point of time.</returns>
        ''' <remarks>
        ''' <p class="body">In case the UltraDayView control’s space isn’t adequate for displaying all time slot records at once, a scrollbar is added to allow scrolling throughout time slot records. The <b>MinimumVisibleTimeSlots</b> property can be used to specify the minimum number of time slot records that should be displayed regardless of the UltraDayView available space.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_MinimumVisibleTimeSlots"),
         DefaultValue(0)>
        Public Property MinimumVisibleTimeSlots() As Int32
            Get
                Return _minimumVisibleTimeSlots
            End Get
            Set(ByVal Value As Int32)
                If _minimumVisibleTimeSlots <> Value Then
                    ' Negative values throw. 0 is the declared default and asks for no minimum.
                    If Value < 0 Then Throw New System.ArgumentOutOfRangeException("value", Value, "Value must be at least '0'")

                    ' While InitializeComponent runs, the value is only stored and layout is left
                    ' alone.
                    If Not isInitializingComponent Then
                        ' Layout is rebuilt only when the new minimum exceeds the visible slots,
                        ' or when it is lowered while the all-day event area is taller than the
                        ' day area. Both tests read the old value, so the field must keep being
                        ' assigned after this block.
                        If Value > TotalVisibleTimeSlots OrElse
                            Value < _minimumVisibleTimeSlots AndAlso Me.AllDayEventManager.AllDayEventAreaHeight > DayAreaHeight Then

                            ' The descriptor, day header and time slot heights are marked dirty
                            ' together, so the child elements rebuilt below are all remeasured
                            ' with the new minimum.
                            ResetTimeSlotScrollbarMetrics()

                            TimeSlotDescriptorAreaMetrics.HeightDirty = True
                            dayHeaderHeightDirty = True
                            timeSlotHeightDirty = True

                            Me.ControlUIElement.DirtyChildElements()
                        End If
                    End If
                    _minimumVisibleTimeSlots = Value
                    NotifyPropChange(PropertyIds.MinimumVisibleTimeSlots)
                End If
            End Set
        End Property

        Private ReadOnly Property MinimumVisibleTimeSlotsResolved() As Int32
            Get
                ' Clamped to the slots that exist: asking for 50 when only 48 exist gives 48.
                If Me.MinimumVisibleTimeSlots > Me.TotalTimeSlots Then
                    Return Me.TotalTimeSlots
                Else
                    Return Me.MinimumVisibleTimeSlots
                End If
            End Get
        End Property

#End Region ' MinimumVisibleTimeSlots

#Region "NonWorkingHourTimeSlotAppearance"

        ''' <summary>
        ''' A reference to an instance of the appearance associated with the background colors of all non working hour time slots.
        ''' </summary>
        ''' <remarks> 
        ''' <p class="body">UltraDayView supports the ability to configure the appearance of the UltraDayView by exposing UltraWinSchedule appearance object, which could be reused between different controls. Scenarios such as controlling the specific color of non working hour time slots can be achieved by using classes such as <see cref="Appearance"/> on certain UltraWinSchedule controls.</p>
        ''' <p class="note"><b>Note: </b>If you set all UltraDayView properties of appearance type to the single value such as <see cref="NonWorkingHourTimeSlotAppearance"/>, <see cref="SelectedVisibleDayAppearance"/>, <see cref="SelectedTimeSlotAppearance"/>, <see cref="TimeSlotDescriptorAppearance"/>, all these properties get the same values and they will continuously update texts.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_NonWorkingHourTimeSlotAppearance"),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property NonWorkingHourTimeSlotAppearance() As AppearanceBase
            Get
                If Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing Then
                    Me.nonWorkingHourTimeSlotAppearanceHolder = New AppearanceHolder
                    AddHandler Me.nonWorkingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                ' The holder is pointed at the control's current Appearances collection on every
                ' read and write, so it tracks that collection.
                Me.nonWorkingHourTimeSlotAppearanceHolder.Collection = Me.Appearances

                Return Me.nonWorkingHourTimeSlotAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                ' Reassigning the same appearance object, compared by reference, does nothing. A
                ' first assignment always goes through, even of Nothing.
                If Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing OrElse
                    Not Me.nonWorkingHourTimeSlotAppearanceHolder.HasAppearance OrElse
                    Not Me.nonWorkingHourTimeSlotAppearanceHolder.Appearance Is Value Then

                    If Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing Then
                        Me.nonWorkingHourTimeSlotAppearanceHolder = New AppearanceHolder
                        AddHandler Me.nonWorkingHourTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.nonWorkingHourTimeSlotAppearanceHolder.Collection = Me.Appearances

                    Me.nonWorkingHourTimeSlotAppearanceHolder.Appearance = Value

                    ' An appearance change only repaints; layout is left as it is.
                    Me.Invalidate()
                    Me.NotifyPropChange(PropertyIds.NonWorkingHourTimeSlotAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the control has an appearance object assigned.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasNonWorkingHourTimeSlotAppearance() As Boolean
            Get
                ' Checks without creating a holder, unlike the getter, which allocates one on
                ' first read.
                Return Not Me.nonWorkingHourTimeSlotAppearanceHolder Is Nothing AndAlso Me.nonWorkingHourTimeSlotAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeNonWorkingHourTimeSlotAppearance() As Boolean
            ' Requires both an assigned appearance and holder content to write.
            Return Me.HasNonWorkingHourTimeSlotAppearance AndAlso Me.nonWorkingHourTimeSlotAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetNonWorkingHourTimeSlotAppearance()
            ' There is nothing to reset when no appearance was ever set.
            If Me.HasNonWorkingHourTimeSlotAppearance Then
                Me.nonWorkingHourTimeSlotAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' NonWorkingHourTimeSlotAppearance

#Region "PreferredColumnWidth"

        ''' <summary>
        ''' Gets or sets the default column width which will be used to display the number and content of columns available in the DayView.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>PreferredColumnWidth</b> property can be used to specify the basic column width (as supposed). In case the <b>InviewColumnCount</b> property is set to 0, the column’s width will be used to detect the number of columns which should be displayed at run time.</p>
        ''' </remarks>
        <LocalizedDescription("LD_UltraDayView_P_PreferredColumnWidth"), LocalizedCategory("LC_Behavior")>
        Public Property PreferredColumnWidth() As Int32
            Get
                Return Me._preferredColumnWidth
            End Get
            Set(ByVal Value As Int32)
                If Value <> Me._preferredColumnWidth Then
                    ' 0 is the default and means no preferred width. GetInViewColumnCount then
                    ' falls back to PreferredInViewColumnCount.
                    If Value < 0 Then
                        Throw New System.ArgumentOutOfRangeException
                    End If
                    Me._preferredColumnWidth = Value
                    ' The in-view column count follows from this value, so the column and group
                    ' scrollbar is dirtied.
                    Me.DirtyColumnGroupScrollbar()
                    Me.NotifyPropChange(PropertyIds.PreferredColumnWidth)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePreferredColumnWidth() As [Boolean]
            Return Me._preferredColumnWidth <> 0
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetPreferredColumnWidth()
            Me.PreferredColumnWidth = 0
        End Sub

#End Region ' PreferredColumnWidth

#Region "PreferredInViewColumnCount"

        ''' <summary>
        ''' This property determines the preferred number of columns which must be viewable at a time on UltraDayView.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Once set by the programmer, to a value greater than 0, the <b>PreferredInViewColumnCount</b> property assigns a strict number of columns which should be displayed at the same time. This number can be modified afterwards at run-time, but will remain permanent unless manually not picked up by the programmer or the end-user.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"),
         LocalizedDescription("LD_UltraDayView_P_PreferredInViewColumnCount")>
        Public Property PreferredInViewColumnCount() As Int32
            Get
                Return Me._preferredInViewColumnCount
            End Get
            Set(ByVal Value As Int32)
                If Value <> Me._preferredInViewColumnCount Then
                    ' 0 means not set. When both a real area width and a preferred column width
                    ' are known, the width wins and this value is not consulted.
                    If Value < 0 Then
                        Throw New System.ArgumentOutOfRangeException
                    End If
                    Me._preferredInViewColumnCount = Value
                    Me.DirtyColumnGroupScrollbar()
                    Me.NotifyPropChange(PropertyIds.PreferredInViewColumnCount)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePreferredInViewColumnCount() As [Boolean]
            Return Me._preferredInViewColumnCount <> 0
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetPreferredInViewColumnCount()
            Me.PreferredInViewColumnCount = 0
        End Sub

#End Region ' PreferredInViewColumnCount

#Region "PreferredInViewGroupCount"

        ''' <summary>
        ''' Returns or sets the default number of group owner columns which should be visible within the UltraDayView demarcated area, in case situations such as resizing appear.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The<b> PreferredInViewGroupCount </b>property is activated once comes to displaying more owner columns than other groups, in a given time slot interval. This property takes into consideration height or area constraints by the UltraDayView's realized allowable setting.<br>Please note that this property corresponds to the</br> <see cref="InViewGroupCount"></see> property as far as values are concerned. It actually adjusts it in case the latter’s values are contradicting the former.</p> 
        ''' <p class="body">In order to display all of the <b>UltraDayView</b>'s column records in a single time slot interval, you may assign the value 1 to the <b>PreferredInViewGroupCount</b> property and then increase the column's width as desired until the entire column records become viewable.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Behavior"),
         LocalizedDescription("LD_UltraDayView_P_PreferredInViewGroupCount")>
        Public Property PreferredInViewGroupCount() As Int32
            Get
                Return Me._preferredInViewGroupCount
            End Get
            Set(ByVal Value As Int32)
                If Value <> Me._preferredInViewGroupCount Then
                    ' 0 means not set. A positive value caps the in-view groups at the total group
                    ' count.
                    If Value < 0 Then
                        Throw New System.ArgumentOutOfRangeException
                    End If
                    Me._preferredInViewGroupCount = Value
                    Me.DirtyColumnGroupScrollbar()
                    Me.NotifyPropChange(PropertyIds.PreferredInViewGroupCount)
                End If
            End Set
        End Property

        Protected Function ShouldSerializePreferredInViewGroupCount() As [Boolean]
            Return Me._preferredInViewGroupCount <> 0
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetPreferredInViewGroupCount()
            Me.PreferredInViewGroupCount = 0
        End Sub

#End Region ' PreferredInViewGroupCount

#Region "SelectedVisibleDayAppearance"

        ''' <summary>
        ''' Sets or returns a reference to an instance of the appearance associated with the background colors of all of the columns in the selected visible day(s).
        ''' </summary>
        ''' <remarks> 
        ''' <p class="body">UltraDayView supports the ability to configure the appearance of the UltraDayView by exposing UltraWinSchedule appearance object, which could be reused between different controls. Scenarios such as controlling the specific color of selected visible columns can be achieved by using classes such as <see cref="Appearance"/> properties on certain UltraWinSchedule controls.</p>
        ''' <p class="note"><b>Note: </b>If you set all UltraDayView properties of appearance type to the single value such as <see cref="NonWorkingHourTimeSlotAppearance"/>, <see cref="SelectedVisibleDayAppearance"/>, <see cref="SelectedTimeSlotAppearance"/>, <see cref="TimeSlotDescriptorAppearance"/>, all these properties get the same values and they will continuously update texts.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_SelectedVisibleDayAppearance"),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property SelectedVisibleDayAppearance() As AppearanceBase
            Get
                ' Same holder pattern as NonWorkingHourTimeSlotAppearance: created and subscribed
                ' on first read.
                If Me.selectedVisibleDayAppearanceHolder Is Nothing Then
                    Me.selectedVisibleDayAppearanceHolder = New AppearanceHolder
                    AddHandler Me.selectedVisibleDayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.selectedVisibleDayAppearanceHolder.Collection = Me.Appearances

                Return Me.selectedVisibleDayAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.selectedVisibleDayAppearanceHolder Is Nothing OrElse
                    Not Me.selectedVisibleDayAppearanceHolder.HasAppearance OrElse
                    Not Me.selectedVisibleDayAppearanceHolder.Appearance Is Value Then

                    If Me.selectedVisibleDayAppearanceHolder Is Nothing Then
                        Me.selectedVisibleDayAppearanceHolder = New AppearanceHolder
                        AddHandler selectedVisibleDayAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.selectedVisibleDayAppearanceHolder.Collection = Me.Appearances

                    Me.selectedVisibleDayAppearanceHolder.Appearance = Value

                    Me.Invalidate()
                    Me.NotifyPropChange(PropertyIds.SelectedVisibleDayAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the control has an appearance object assigned.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasSelectedVisibleDayAppearance() As Boolean
            Get
                Return Not Me.selectedVisibleDayAppearanceHolder Is Nothing AndAlso Me.selectedVisibleDayAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeSelectedVisibleDayAppearance() As Boolean
            Return Me.HasSelectedVisibleDayAppearance AndAlso Me.selectedVisibleDayAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetSelectedVisibleDayAppearance()
            If Me.HasSelectedVisibleDayAppearance Then
                Me.selectedVisibleDayAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' SelectedVisibleDayAppearance

#Region "SelectedTimeSlotAppearance"

        ''' <summary>
        ''' Sets or returns a reference to an instance of the appearance associated with the background colors of the selected time slot(s).
        ''' </summary>
        ''' <remarks> 
        ''' <p class="body">UltraDayView supports the ability to configure the appearance of the UltraDayView by exposing UltraWinSchedule appearance object, which could be reused between different controls. Scenarios such as controlling the specific color of selected time slots can be achieved by using classes such as <see cref="Appearance"/> properties on certain UltraWinSchedule controls.</p>
        ''' <p class="note"><b>Note: </b>If you set all UltraDayView properties of appearance type to the single value such as <see cref="NonWorkingHourTimeSlotAppearance"/>, <see cref="SelectedVisibleDayAppearance"/>, <see cref="SelectedTimeSlotAppearance"/>, <see cref="TimeSlotDescriptorAppearance"/>, all these properties get the same values and they will continuously update texts.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_SelectedTimeSlotAppearance"),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property SelectedTimeSlotAppearance() As AppearanceBase
            Get
                ' Same holder pattern as NonWorkingHourTimeSlotAppearance: created and subscribed
                ' on first read.
                If Me.selectedTimeSlotAppearanceHolder Is Nothing Then
                    Me.selectedTimeSlotAppearanceHolder = New AppearanceHolder
                    AddHandler Me.selectedTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.selectedTimeSlotAppearanceHolder.Collection = Me.Appearances

                Return Me.selectedTimeSlotAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.selectedTimeSlotAppearanceHolder Is Nothing OrElse
                     Not Me.selectedTimeSlotAppearanceHolder.HasAppearance OrElse
                     Not Me.selectedTimeSlotAppearanceHolder.Appearance Is Value Then

                    If Me.selectedTimeSlotAppearanceHolder Is Nothing Then
                        Me.selectedTimeSlotAppearanceHolder = New AppearanceHolder
                        AddHandler Me.selectedTimeSlotAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.selectedTimeSlotAppearanceHolder.Collection = Me.Appearances

                    Me.selectedTimeSlotAppearanceHolder.Appearance = Value

                    Me.Invalidate()
                    Me.NotifyPropChange(PropertyIds.SelectedTimeSlotAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the control has an appearance object assigned.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasSelectedTimeSlotAppearance() As Boolean
            Get
                Return Not Me.selectedTimeSlotAppearanceHolder Is Nothing AndAlso Me.selectedTimeSlotAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeSelectedTimeSlotAppearance() As Boolean
            Return Me.HasSelectedTimeSlotAppearance AndAlso Me.selectedTimeSlotAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetSelectedTimeSlotAppearance()
            If Me.HasSelectedTimeSlotAppearance Then
                Me.selectedTimeSlotAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' SelectedTimeSlotAppearance

#Region "SelectedTimeSlotRange"

        ''' <summary>
        ''' Returns the SelectedTimeSlotRange that represents the currently selected range of time slots.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property SelectedTimeSlotRange() As Infragistics.Win.UltraWinSchedule.SelectedTimeSlotRange
            Get
                ' Relies on SetDefaultSelectedTimeSlotRange assigning the field. Otherwise Nothing
                ' is returned.
                If Me._selectedTimeSlotRange Is Nothing Then
                    Me.SetDefaultSelectedTimeSlotRange()
                End If

                Return Me._selectedTimeSlotRange
            End Get
        End Property


#End Region ' SelectedTimeSlotRange

#Region "SelectedVisibleDays"

        ''' <summary>
        ''' Returns the collection of <see cref="DayViewDateRange"></see> objects that contain information about what days are currently selected, and the start and end dates for the visible days.
        ''' </summary>
        ''' <seealso cref="UltraDayView.VisibleDays"/> 
        ''' <remarks>
        ''' <p class="body">SelectedVisibleDays is a collection of <see cref="DayViewDateRange"></see> that represents a range of dates that are selected and also visible in the control. This property allows the developer to know what is selected and visible. In addition, the developer can change what dates should be selected and scroll the UltraDayView accordingly.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Misc"),
         LocalizedDescription("LD_UltraDayView_P_SelectedVisibleDays"),
         Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property SelectedVisibleDays() As VisibleDaysCollection
            Get
                If Me._selectedVisibleDays Is Nothing Then
                    Me._selectedVisibleDays = New VisibleDaysCollection(Me)
                End If
                Return Me._selectedVisibleDays
            End Get
        End Property


#End Region ' SelectedVisibleDays

#Region "ShowOwnerHeader"

        ''' <summary>
        ''' Determines if every owner (or group of owners) have its owner header which presents the owner images and owner names.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">Groups can be defined on the UltraDayView by setting the <b>GroupingStyle</b> property. Then, if any behavior for displaying or hiding owner headers is needed one can use <b>ShowOwnerHeader</b> property. In case <b>ShowOwnerHeader</b> is set to 'Default' property then the property returns True. </p>
        ''' <p class="note"><b>Note: </b><b>ShowOwnerHeader</b> property does not deal with owner rows in the <see cref="VisibleDaysCollection"></see>.<br/> When grouping is in effect, one owner header will be drawn for each owner and it is most likely the first row in the owner’s columns.</br></p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_P_ShowOwnerHeader")>
        Public Property ShowOwnerHeader() As DefaultableBoolean
            Get
                Return Me._showOwnerHeader
            End Get
            Set(ByVal value As DefaultableBoolean)
                If value <> Me._showOwnerHeader Then
                    ' Checked only for changed values; undefined values throw
                    ' ArgumentOutOfRangeException.
                    If Not System.Enum.IsDefined(GetType(DefaultableBoolean), value) Then
                        Throw New System.ArgumentOutOfRangeException("ShowOwnerHeader")
                    End If

                    Me._showOwnerHeader = value
                    ' We do not know if the flag is used anywhere in the current views. Because of that
                    ' force UI Elements to verify children.
                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.ShowOwnerHeader)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeShowOwnerHeader() As [Boolean]
            Return Me._showOwnerHeader <> DefaultableBoolean.[Default]
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetShowOwnerHeader()
            Me.ShowOwnerHeader = DefaultableBoolean.[Default]
        End Sub

#End Region ' ShowOwnerHeader

#Region "ShowOwnerHeaderResolved"

        ''' <summary>
        ''' Returns the value of the <see cref="UltraDayView.ShowOwnerHeader"></see> property resolved to a boolean value.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property ShowOwnerHeaderResolved() As [Boolean]
            Get
                ' Owner headers are never shown without grouping, whatever ShowOwnerHeader holds.
                If Me._groupingStyle = DayViewGroupingStyle.NoGrouping Then
                    Return False
                End If
                Select Case Me._showOwnerHeader
                    Case DefaultableBoolean.[True]
                        Return True
                    Case DefaultableBoolean.[False]
                        Return False
                    ' Default, and any value outside the enum, resolve to True.
                    Case DefaultableBoolean.[Default]
                        Return True
                    Case Else
                        Return True
                End Select
            End Get
        End Property

#End Region ' ShowOwnerHeaderResolved

#Region "TimeSlotDescriptorAppearance"

        ''' <summary>
        ''' Sets or returns a reference to an instance of the appearance associated with the background colors of the time slot descriptor area in the view.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">UltraDayView supports the ability to configure the appearance of the UltraDayView by exposing UltraWinSchedule appearance object, which could be reused between different controls. Scenarios such as controlling the specific color of a particular time slot descriptor area can be achieved by using classes such as <see cref="Appearance"/> properties on certain UltraWinSchedule controls.</p>
        ''' <p class="note"><b>Note: </b>If you set all UltraDayView properties of appearance type to the single value such as <see cref="NonWorkingHourTimeSlotAppearance"/>, <see cref="SelectedVisibleDayAppearance"/>, <see cref="SelectedTimeSlotAppearance"/>, <see cref="TimeSlotDescriptorAppearance"/>, all these properties get the same values and they will continuously update texts.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_TimeSlotDescriptorAppearance"),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Property TimeSlotDescriptorAppearance() As AppearanceBase
            Get
                ' Same holder pattern as NonWorkingHourTimeSlotAppearance: created and subscribed
                ' on first read.
                If Me.timeSlotDescriptorAppearanceHolder Is Nothing Then
                    Me.timeSlotDescriptorAppearanceHolder = New AppearanceHolder
                    AddHandler Me.timeSlotDescriptorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Me.timeSlotDescriptorAppearanceHolder.Collection = Me.Appearances

                Return Me.timeSlotDescriptorAppearanceHolder.Appearance
            End Get
            Set(ByVal Value As AppearanceBase)
                If Me.timeSlotDescriptorAppearanceHolder Is Nothing OrElse
                    Not Me.timeSlotDescriptorAppearanceHolder.HasAppearance OrElse
                    Not Me.timeSlotDescriptorAppearanceHolder.Appearance Is Value Then

                    If Me.timeSlotDescriptorAppearanceHolder Is Nothing Then
                        Me.timeSlotDescriptorAppearanceHolder = New AppearanceHolder
                        AddHandler Me.timeSlotDescriptorAppearanceHolder.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    End If

                    Me.timeSlotDescriptorAppearanceHolder.Collection = Me.Appearances

                    Me.timeSlotDescriptorAppearanceHolder.Appearance = Value

                    Me.Invalidate()
                    Me.NotifyPropChange(PropertyIds.TimeSlotDescriptorAppearance)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Indicates if the control has an appearance object assigned.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property HasTimeSlotDescriptorAppearance() As Boolean
            Get
                Return Not Me.timeSlotDescriptorAppearanceHolder Is Nothing AndAlso Me.timeSlotDescriptorAppearanceHolder.HasAppearance
            End Get
        End Property

        Protected Function ShouldSerializeTimeSlotDescriptorAppearance() As Boolean
            Return Me.HasTimeSlotDescriptorAppearance AndAlso Me.timeSlotDescriptorAppearanceHolder.ShouldSerialize()
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetTimeSlotDescriptorAppearance()
            If Me.HasTimeSlotDescriptorAppearance Then
                Me.timeSlotDescriptorAppearanceHolder.Reset()
            End If
        End Sub

#End Region ' TimeSlotDescriptorAppearance

#Region "TimeSlotInterval"

        ''' <summary>
        ''' Returns or sets the time slot interval to be used between time slots.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">This property is designed to be used along with the <b>UltraDayViewUIElement.TimeSlotAreaHeightResolved</b> property, in order to define the UltraDayView's time slot interval layout.<br/>The <b>TimeSlotInterval</b> property is used to set the time interval, which will be displayed within time slots, whereas the <b>UltraDayViewUIElement.TimeSlotAreaHeightResolved</b> property is used to set the area height (in pixels) to be adjusted to each time slot.</br></p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_TimeSlotInterval")>
        Public Property TimeSlotInterval() As TimeSlotInterval
            Get
                Return Me._timeSlotInterval
            End Get
            Set(ByVal Value As TimeSlotInterval)
                If Value <> Me._timeSlotInterval Then
                    ' Values outside the enum throw ArgumentException. The check is skipped when
                    ' the value is unchanged.
                    If Not System.Enum.IsDefined(GetType(TimeSlotInterval), Value) Then
                        Throw New System.ArgumentException
                    End If

                    Me._timeSlotInterval = Value

                    ' True only when a collection already exists and was built for a different
                    ' interval.
                    Dim copyCollection As Boolean = Not Me._timeSlots Is Nothing AndAlso Not Me._timeSlots.TimeSlotInterval = Value

                    Me.DirtyTimeSlots(copyCollection)

                    Me.ControlUIElement.DirtyChildElements()
                    Me.NotifyPropChange(PropertyIds.TimeSlotInterval)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeTimeSlotInterval() As [Boolean]
            ' FifteenMinutes is the value Reset restores and the one left out of serialization.
            Return Me._timeSlotInterval <> Infragistics.Win.UltraWinSchedule.TimeSlotInterval.FifteenMinutes
        End Function

        ''' <summary>
        ''' Resets the property to its default value.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Advanced)>
        Public Sub ResetTimeSlotInterval()
            Me.TimeSlotInterval = Infragistics.Win.UltraWinSchedule.TimeSlotInterval.FifteenMinutes
        End Sub

#End Region ' TimeSlotInterval

#Region "TimeSlots"

        ''' <summary>
        ''' Gets or sets the reference to a collection of <see cref="TimeSlot"></see> objects that represent a time-sequence in the day view.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">The <b>TimeSlots</b> property holds the TimeSlot array. Each TimeSlot represents a time-sequence in the day view. At run-time, the default setting of the <b>TimeSlots</b> property may be altered through coding.</p>
        ''' </remarks>
        <LocalizedCategory("LC_Appearance"),
         LocalizedDescription("LD_UltraDayView_P_TimeSlots"),
         Browsable(False),
         DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property TimeSlots() As TimeSlotsCollection
            Get
                If Me._timeSlots Is Nothing Then
                    ' Built with the interval current at the first read.
                    Me._timeSlots = New TimeSlotsCollection(Me, Me._timeSlotInterval)

                    If Not Me.mainElement Is Nothing Then

                        ' Since the main element has already been created, clear it so that
                        ' its child elements get recreated reflecting the current items
                        ' in the time slots collection.
                        '
                        Me.mainElement.VerifyChildElements(True)
                    End If

                    AddHandler Me._timeSlots.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If

                Return Me._timeSlots
            End Get
        End Property

#End Region ' TimeSlots

#Region "UIElement"

        ''' <summary>
        '''The UIElement is the top most visual object displayed by the UltraDayView and it represents the UltraDayView working area.
        ''' </summary>
        <Browsable(False),
         DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
        Public ReadOnly Property UIElement() As Infragistics.Win.UltraWinSchedule.DayView.UltraDayViewUIElement
            Get
                Return Me.mainElement
            End Get
        End Property

#End Region ' UIElement

#Region "VisibleDays"

        ''' <summary>
        ''' Gets or sets the collection of <see cref="DayViewDateRange"></see> objects that specify the range of dates that will be visible (displayed) in the view. 
        ''' </summary>
        <
        LocalizedCategory("LC_Misc"),
        Browsable(False),
        DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)
        >
        Public ReadOnly Property VisibleDays() As VisibleDaysCollection
            Get
                ' Built on first read and never left empty. A new collection is seeded with the
                ' calendar's active day, so the column count starts at one day per owner.
                If Me._visibleDays Is Nothing Then
                    Me._visibleDays = New VisibleDaysCollection(Me)
                    AddHandler Me._visibleDays.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                    ' make the active day be the first one when nothing is added
                    '
                    Dim calInfo As Infragistics.Win.UltraWinSchedule.UltraCalendarInfo = Me.CalendarInfo
                    If Me._visibleDays.Count = 0 Then
                        Me._visibleDays.Add(calInfo.ActiveDay)
                    End If
                End If

                Return Me._visibleDays
            End Get
        End Property

#End Region ' VisibleDays

#End Region ' Properties


    End Class

#End Region ' UltraDayView

End Namespace
