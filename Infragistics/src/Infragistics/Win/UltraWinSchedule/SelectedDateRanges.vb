#Region " Imports "
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Shared
#End Region 'Imports

Namespace Infragistics.Win.UltraWinSchedule

    Public Class SelectedDateRanges
        Inherits Infragistics.Shared.SubObjectsCollectionBase

#Region " Fields "
        Private Const DefaultInitialCapacity As Integer = 10

        ' This is incremented each time the collection changes, so certain controls (like the Calendar and 
        ' MonthCalendarBase) can validate that the date they're trying to select isn't already in the collection
        ' In addition, this property is used when checking to see if the Ranges collection changed
        ' during BeforeSelectedDateRangeChange events (added for DE4320)
        Private collectionVersion As Integer = Integer.MinValue + 1

        ' Used in CountSelectedItems.  This number may not be correct 
        ' if the ranges collection is changed behind the scenes 
        Private selectedCountCollectionVersion As Integer = Integer.MinValue
        ''' <summary>
        ''' The cached count is valid only while selectedCountCollectionVersion equals Version. The
        ''' two versions start one apart, so the first SelectedDaysCount always counts.
        ''' </summary>
        Private selectedDaysCountCache As Integer = 0
        Private owningCalendarInfo As UltraCalendarInfo = Nothing
        Private isClone As Boolean = False

        Private oldDateRangeStack As Stack = Nothing

        ' Reusing a collection to store the old dates before firing BeforeSelectedDateRangeChange events
        Private reusableSelectedDateRangesCollection As SelectedDateRanges = Nothing

        ' Flag used to indicate if we should be firing the alternate events.  Necessary because
        ' the alternate and regular DR collections share the same Calendar Info, so we were getting
        ' the wrong Before/After events fired (VSWH 20169)
        Private isAlternateCollection As Boolean = False
#End Region

#Region " Constructor "

        ''' <summary>
        ''' Subscribes to CalendarInfoChanged so MinDate, MaxDate and Enabled changes can trim the
        ''' selection. isAlternate picks the alternate select type, limit and events.
        ''' </summary>
        Friend Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal isAlternate As Boolean)
            If owningCalendarInfo Is Nothing Then
                Throw New ArgumentNullException
            End If
            Me.isAlternateCollection = isAlternate
            Me.owningCalendarInfo = owningCalendarInfo
            AddHandler Me.owningCalendarInfo.CalendarInfoChanged, New CalendarInfoChangedEventHandler(AddressOf OnCalendarInfoChanged)
        End Sub

        ''' <summary>
        ''' Builds a read-only copy that is not subscribed to CalendarInfoChanged. Its DateRange
        ''' objects are new, never the source's, and are copied in source order. A Nothing source
        ''' gives an empty clone with the non-alternate flag.
        ''' </summary>
        Private Sub New(ByVal owningCalendarInfo As UltraCalendarInfo, ByVal collectionToClone As SelectedDateRanges)
            ' For Clone purposes only
            Me.isClone = True
            Me.owningCalendarInfo = owningCalendarInfo
            If collectionToClone Is Nothing Then Exit Sub
            Me.isAlternateCollection = collectionToClone.IsAlternate
            Dim i As Integer
            For i = 0 To collectionToClone.Count - 1
                Dim item As DateRange = TryCast(collectionToClone.GetItem(i), DateRange)
                Me.InternalAdd(internalCreateItem(item.StartDate, item.EndDate))
            Next
        End Sub
#End Region

#Region " Overrides and ReadOnly Properties"

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return DefaultInitialCapacity
            End Get
        End Property

        ''' <summary>
        ''' True for snapshots and the working collection. Their public Add, Remove, Clear and
        ''' ExchangeDates throw NotSupportedException once they get past their nothing-to-do checks.
        ''' </summary>
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return isClone
            End Get
        End Property

#Region " CalendarInfo "
        <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public ReadOnly Property CalendarInfo() As UltraCalendarInfo
            Get
                Return owningCalendarInfo
            End Get
        End Property
#End Region

#End Region 'Overrides and ReadOnly Properties

#Region "CalendarInfo Events Handler"

        ''' <summary>
        ''' Keeps the selection in step with calendar settings. Clones return at once.
        ''' </summary>
        Protected Sub OnCalendarInfoChanged(ByVal sender As Object, ByVal e As CalendarInfoChangedEventArgs)
            ' The underlying Ranges could change if properties change
            ' that have an effect on whether selected
            ' days get deselected behind the scenes, or
            ' that affects the calculation of SelectedDaysCount
            If Me.isClone Then
                Exit Sub
            End If

            Select Case CType(e.PropChangeInfo.PropId, PropertyIds)

                Case PropertyIds.MaxDate, PropertyIds.MinDate
                    ' should remove the days that are out of range
                    Try
                        ' Goes through the public Remove, so Before/After events fire and a
                        ' handler can cancel the trim. AddDays past DateTime.MaxValue or MinValue
                        ' throws ArgumentOutOfRangeException, an ArgumentException. A MaxDate or
                        ' MinDate at that edge is therefore skipped by the catch.
                        If CType(e.PropChangeInfo.PropId, PropertyIds) = PropertyIds.MaxDate Then
                            Me.Remove(Me.CalendarInfo.MaxDate.AddDays(1), DateTime.MaxValue)
                        Else
                            Me.Remove(DateTime.MinValue, Me.CalendarInfo.MinDate.AddDays(-1))
                        End If
                    Catch ex As ArgumentException
                        ' ignore...
                    End Try
                    ' Then drop each range's cached day collection and move the version, so the
                    ' day count is recounted.
                    Me.ClearSelectedDaysCollections()
                    Me.CollectionChanged()

                Case PropertyIds.DaysOfWeek
                    ' only need to reset out the DayCollection count if visible or Enabled changes
                    If Not e.PropChangeInfo.FindPropId(PropertyIds.Visible) Is Nothing OrElse _
                        Not e.PropChangeInfo.FindPropId(PropertyIds.Enabled) Is Nothing Then
                        ' The version moves before IsMaxItemsExceeded so SelectedDaysCount
                        ' recounts instead of reading the cache. Days that became selectable can
                        ' push the count over the limit. The trim then runs through internal
                        ' methods, with no Before/After events.
                        Me.CollectionChanged()
                        Me.IsMaxItemsExceeded(True)
                        Me.ClearSelectedDaysCollections()
                    End If

                Case PropertyIds.MaxSelectedDays
                    ' Not handled as whether or not this property (MaxSelectedDays) will ever have an effect
                    ' depends on the value of SelectType.

                Case PropertyIds.SelectTypeDay, PropertyIds.AlternateSelectTypeDay
                    ' Changing the select type does not trim the current selection.
                    Return

                Case Else
                    ' only care about this if we're a day, week or a month, becase the CountSelectedDaysCollection
                    ' only deals with us
                    Dim enabledChange As PropChangeInfo = e.PropChangeInfo.FindPropId(PropertyIds.Enabled)
                    ' This branch acts only on Enabled changes, and only from the types listed
                    ' below.
                    If enabledChange Is Nothing Then
                        Return
                    End If
                    Dim sourceType As Type = enabledChange.Source.GetType()
                    If sourceType Is GetType(Day) OrElse _
                        sourceType Is GetType(Week) OrElse _
                        sourceType Is GetType(Month) OrElse _
                        sourceType Is GetType(Year) OrElse _
                        sourceType Is GetType(DayOfWeek) OrElse _
                        sourceType Is GetType(DayOfMonth) OrElse _
                        sourceType Is GetType(DayOfYear) OrElse _
                        sourceType Is GetType(MonthOfYear) OrElse _
                        sourceType Is GetType(WeekOfYear) Then

                        Me.CollectionChanged()
                        Me.IsMaxItemsExceeded(True)
                        Me.ClearSelectedDaysCollections()

                    End If
            End Select
        End Sub
#End Region

#Region " Clone (Necessary to avoid caling CalendarChanged) "
        ''' <summary>
        ''' The snapshot holds its own DateRange objects, so later changes here do not reach it. It
        ''' rejects public changes and ignores calendar changes.
        ''' </summary>
        Friend Function CreateSnapShot() As SelectedDateRanges
            Return New SelectedDateRanges(Me.CalendarInfo, Me)
        End Function
#End Region

#Region " Date Range helper functions"
        ' Helper Function
        Friend Function Min(ByVal d1 As DateTime, ByVal d2 As DateTime) As DateTime
            If d1 < d2 Then
                Return d1
            Else
                Return d2
            End If
        End Function

        ' Helper Function
        Friend Function Max(ByVal d1 As DateTime, ByVal d2 As DateTime) As DateTime
            If d1 > d2 Then
                Return d1
            Else
                Return d2
            End If
        End Function

        ' Helper function to check if there is an overlapping daterange
        Friend Function DoesOverlappingDateRangeExist(ByVal start As DateTime, ByVal [end] As DateTime) As Boolean
            ' simulate an Add to check the start and end date
            Dim localStart As DateTime = If(start < [end], start, [end])
            Dim localEnd As DateTime = If(start < [end], [end], start)

            Dim dr As DateRange
            For Each dr In Me
                ' Together the three tests mean the two spans share at least one day. A range that
                ' ends on the day before localStart only touches and does not count. Times are not
                ' stripped here.
                If (dr.StartDate >= localStart AndAlso dr.StartDate <= localEnd) OrElse _
                    (dr.StartDate < localStart AndAlso dr.EndDate > localEnd) OrElse _
                    (dr.EndDate >= localStart AndAlso dr.EndDate <= localEnd) Then

                    Return True
                End If
            Next
            Return False

        End Function
#End Region

#Region " Internal APIs"

        ''' <summary>
        ''' Use another SelectedRanges collection (reusable) as a working collection.
        ''' </summary>
        Friend Function ApplySelectionChange(ByVal initialSelection As SelectedDateRanges, _
                                             ByVal pivotDate As DateTime, _
                                             ByVal selectItemDate As DateTime, _
                                             ByVal [select] As Boolean, _
                                             ByVal clearExistingSelection As Boolean, _
                                             ByRef wouldHaveExceededMaxSelectedDays As Boolean, _
                                             ByVal pivotSize As Integer) As Boolean

            ' Account for unaccounted time - VS 13113
            pivotDate = UltraCalendarInfo.RemoveTime(pivotDate)
            selectItemDate = UltraCalendarInfo.RemoveTime(selectItemDate)

            ' Returns True if the cancel property of the args is True
            ' The clearExistingSelection parameter value indicates if exisiting selection should be cleared.

            ' Create a temp SelectedDateRanges to hold SelectedDateRanges after the applied change; if cancel selection change,
            ' no need to do anything
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(False, Me.isAlternateCollection)

            ' When clearExistingSelection is set or initialSelection is Nothing, the working
            ' collection stays empty. The result then holds only the pivot-to-item range when
            ' selecting, and nothing at all when deselecting.
            If Not clearExistingSelection AndAlso Not initialSelection Is Nothing Then
                ' Make newDateRanges the same as initial selection whenever it's available and selection should not be cleared
                SelectedDateRanges.CloneItems(initialSelection, newDateRanges)
                ' With pivotSize 1, pivot day 10 and item day 14, days 11-14 are dropped from the
                ' copy and days 10-14 are then added, so the pivot day itself is never removed.
                ' The six-argument overload passes 0 when selecting.
                If [select] Then
                    ' If selecting, remove dates outside of pivotDate - selectItemDate range
                    newDateRanges.internalRemoveDates(pivotDate.AddDays(pivotSize), selectItemDate)
                Else
                    ' Deselecting removes pivot through item from the copy of the initial
                    ' selection, and nothing is added afterwards.
                    newDateRanges.internalRemoveDates(pivotDate, selectItemDate)
                End If
            End If

            wouldHaveExceededMaxSelectedDays = False

            If [select] Then
                ' simple selection or during mouse-drag, so always add
                Dim wasCollectionModified As Boolean = False
                newDateRanges.AddAndCombineRanges(pivotDate, selectItemDate, wasCollectionModified)
                If wasCollectionModified Then
                    ' AddAndCombineRanges does not call CollectionChanged. This working collection
                    ' is a clone, and OnSubObjectPropChanged ignores item changes on clones.
                    ' Without this bump, IsMaxItemsExceeded could reuse a day count cached before
                    ' the add.
                    newDateRanges.CollectionChanged()
                End If
                ' update wouldHaveExceededMaxSelectedDays
                wouldHaveExceededMaxSelectedDays = newDateRanges.IsMaxItemsExceeded(True)
            End If

            ' IsMaxItemsExceeded(True) has already trimmed newDateRanges to the limit. Handlers
            ' therefore see the trimmed selection, and the flag tells them trimming happened.
            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, wouldHaveExceededMaxSelectedDays, wouldHaveExceededMaxSelectedDays)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            ' True tells the caller the change was cancelled; this collection is left as it was.
            If args.Cancel Then
                Return True
            Else
                ' The warning box appears only if handlers leave both
                ' DisplayMaxSelectedDaysErrorMsg and WasMaxSelectedDaysExceeded set.
                If args.DisplayMaxSelectedDaysErrorMsg AndAlso args.WasMaxSelectedDaysExceeded Then
                    ' display the error message
                    MessageBox.Show(SR.GetString("MaxSelectedDaysExceededError"), SR.GetString("MaxSelectedDaysExceededError_MessageBoxCaption"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                ' copy the new date ranges back to the original
                SelectedDateRanges.CloneItems(newDateRanges, Me)
                ' Make sure all subscribers get this notification 
                Me.NotifyPropChange(PropertyIds.DateRange)
                ' at the moment, we don't use the args.
                Dim afterArgs As New System.EventArgs()
                Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)
                Return False
            End If

        End Function

        Friend Function ApplySelectionChange(ByVal initialSelection As SelectedDateRanges, _
                                         ByVal pivotDate As DateTime, _
                                         ByVal selectItemDate As DateTime, _
                                         ByVal [select] As Boolean, _
                                         ByVal clearExistingSelection As Boolean, _
                                         ByRef wouldHaveExceededMaxSelectedDays As Boolean) As Boolean

            ' After stripping time, +1 when the pivot is on or before the item day, -1 otherwise.
            ' Selecting overrides it with 0 below.
            Dim pivotSize As Integer = If(UltraCalendarInfo.RemoveTime(pivotDate) <= UltraCalendarInfo.RemoveTime(selectItemDate), 1, -1)

            If [select] Then
                ' Always treat the ranges as to the left of the pivot; removal of pivot should
                ' not occur while adding the ranges to the selected dateranges. 
                pivotSize = 0
            End If

            Return ApplySelectionChange(initialSelection, pivotDate, selectItemDate, [select], clearExistingSelection, wouldHaveExceededMaxSelectedDays, pivotSize)

        End Function

        ''' <summary>
        ''' True when the selectable days exceed what SelectTypeDay allows: none for None, one for
        ''' Single, MaxSelectedDaysCount otherwise. With enforceMax set, the collection is trimmed
        ''' in place through internal methods, so no Before/After events fire.
        ''' </summary>
        Private Function IsMaxItemsExceeded(ByVal enforceMax As Boolean) As Boolean

            If Me.Count = 0 Then
                Return False
            End If

            Select Case Me.SelectTypeDay
                Case SelectType.None
                    If Me.SelectedDaysCount = 0 Then
                        Return False
                    End If
                Case SelectType.Single
                    If Me.SelectedDaysCount <= 1 Then
                        Return False
                    End If
                ' EstimateSelectedItemCount counts every day in each range, while
                ' SelectedDaysCount counts only selectable ones. The estimate is never below the
                ' real count, so an estimate within the limit proves the real count is within it
                ' too.
                Case Else
                    ' ExtendedAutoDrag 
                    If Me.EstimateSelectedItemCount() <= Me.MaxSelectedDaysCount Then
                        ' Checking with the estimated selected dates first to avoid
                        ' the expensive CountSelectedItems operation
                        Return False
                    End If
                    If Me.SelectedDaysCount <= Me.MaxSelectedDaysCount Then
                        ' The estimate may be larger than the actual count of selectable days,
                        ' so check the actual count as well.
                        Return False
                    End If
            End Select

            If enforceMax Then
                Me.EnforceMaxSelectedDaysCount()
            End If
            Return True

        End Function

        ''' <summary>
        ''' Copies by date, reusing destination's pooled DateRange objects rather than sharing
        ''' source's. CollectionChanged at the end makes the cached count recount.
        ''' </summary>
        Private Shared Sub CloneItems(ByVal source As SelectedDateRanges, ByVal destination As SelectedDateRanges)
            ' make destination the same as source
            destination.internalClearItems()
            Dim i As Integer
            For i = 0 To source.Count - 1
                Dim item As DateRange = TryCast(source.GetItem(i), DateRange)
                destination.InternalAdd(destination.internalCreateItem(item.StartDate, item.EndDate))
            Next
            destination.CollectionChanged()
        End Sub

        ''' <summary>
        ''' Each instance has one working collection, and every public change reuses it. The
        ''' collection handed to Before handlers in the event args is overwritten by the next
        ''' change.
        ''' </summary>
        Private Function GetReusableSelectedDateRangesCollection(ByVal copyCurrentItems As Boolean, ByVal isAlternate As Boolean) As SelectedDateRanges
            If Me.reusableSelectedDateRangesCollection Is Nothing Then
                ' Create the collection only when
                ' actually requested. For calendar combo
                ' where there is no date range change,
                ' there is no need to spend time/space.
                If copyCurrentItems Then
                    reusableSelectedDateRangesCollection = New SelectedDateRanges(Me.CalendarInfo, Me)
                Else
                    ' The typed Nothing makes this call bind to the private clone constructor, not
                    ' the Friend (UltraCalendarInfo, Boolean) one. The working collection is
                    ' therefore a read-only clone that never subscribes to CalendarInfoChanged.
                    reusableSelectedDateRangesCollection = New SelectedDateRanges(Me.CalendarInfo, CType(Nothing, SelectedDateRanges))
                End If
            Else
                If copyCurrentItems Then
                    SelectedDateRanges.CloneItems(Me, reusableSelectedDateRangesCollection)
                Else
                    ' We will always use reusableSelectedDateRangesCollection as a working 
                    ' collection for any item changes to the selected date ranges. While
                    ' doing so, we clear the existing items.
                    reusableSelectedDateRangesCollection.internalClearItems()
                End If
            End If
            ' Set on every call because SelectTypeDay, MaxSelectedDaysCount and the Fire helpers
            ' on the working collection all read this flag.
            reusableSelectedDateRangesCollection.IsAlternate = isAlternate
            Return reusableSelectedDateRangesCollection
        End Function

#End Region

#Region " Private APIs"

        ''' <summary>
        ''' While this is True, the public mutators throw NotSupportedException.
        ''' </summary>
        Private ReadOnly Property IsBeforeSelectedChangeFiring() As Boolean
            Get
                Return Me.owningCalendarInfo.EventManager.InProgress(CalendarInfoEventIds.BeforeSelectedDateRangeChange)
            End Get
        End Property

        Private Sub CollectionChanged()
            ' If Me.Version = Integer.MaxValue then wrap around to Integer.MinValue
            If Me.collectionVersion = Integer.MaxValue Then
                ' VB integer addition is overflow-checked, so the explicit wrap keeps the
                ' increment from throwing OverflowException. Within this class Version is only
                ' compared for equality.
                Me.collectionVersion = Integer.MinValue
            Else
                Me.collectionVersion = Me.collectionVersion + 1
            End If
        End Sub

        Private Sub ClearSelectedDaysCollections()
            ' force the collections of selected days to be reset, because the calendar info properties
            ' have changed.
            Dim dr As DateRange
            For Each dr In Me
                dr.ClearDaysCollection()
            Next
        End Sub

        ''' <summary>
        ''' Relies on the ranges being ordered by StartDate and not overlapping. Returns the first
        ''' range containing the date, or Nothing.
        ''' </summary>
        Private Function GetRangeFromDate(ByVal [date] As Date) As DateRange
            Dim index As Integer
            For index = 0 To Me.Count - 1
                Dim dr As DateRange = CType(Me.GetItem(index), DateRange)
                If dr.IsDateInRange([date]) Then
                    Return dr
                End If
                If dr.StartDate > [date] Then
                    ' Since Dr's are ordered by start date, once we find a date range whose
                    ' start date is greater than the passed in date, alll the dateranges after
                    ' that have a start date which is greater than the passed in date as they
                    ' are ordered; so we can exit early
                    Return Nothing
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Recounts day by day only when Version has moved since the last count. A change that does
        ''' not move Version leaves the cached value in use.
        ''' </summary>
        Private Function CountSelectedItems() As Integer

            ' count the number of days that are selected.  This count use used to make sure that the 
            ' the MaxSelectDay property is enforced

            ' Let's see if we really need to recount the selected items
            If Me.Version = Me.selectedCountCollectionVersion Then
                Return Me.selectedDaysCountCache
            End If

            Dim selectedItemCount As Integer = 0

            ' Recount the days in all dateranges
            Dim i As Integer
            For i = 0 To Me.Count - 1
                ' get the current DateRange object
                Dim dr As DateRange = TryCast(Me.GetItem(i), DateRange)
                selectedItemCount = selectedItemCount + Me.CountSelectedDaysInDateRange(dr)
            Next
            Me.selectedDaysCountCache = selectedItemCount
            Me.selectedCountCollectionVersion = Me.Version
            Return selectedItemCount
        End Function

        ''' <summary>
        ''' Inclusive of both ends and counts only days IsDateSelectable accepts. The loop body runs
        ''' at least once, so the start day is always tested.
        ''' </summary>
        Private Function CountSelectedDaysInDateRange(ByVal dr As DateRange) As Integer
            ' gather the count of the days selected
            Dim startDate As DateTime = dr.StartDate
            Dim selectedCount As Integer = 0
            Dim endDate As DateTime = dr.EndDate
            Do
                If Me.CalendarInfo.IsDateSelectable(startDate) Then
                    selectedCount = selectedCount + 1
                End If
                startDate = startDate.AddDays(1)
                If startDate > endDate Then
                    Exit Do
                End If

            Loop
            Return selectedCount
        End Function

        ''' <summary>
        ''' Counts calendar days per range inclusively, ignoring IsDateSelectable. A range from day
        ''' 3 to day 7 adds 4 + 1 = 5. Fix drops any part day.
        ''' </summary>
        Private Function EstimateSelectedItemCount() As Integer
            Dim selectedItemCount As Integer = 0
            Dim dr As DateRange
            Dim timeSpan As TimeSpan
            For Each dr In Me
                timeSpan = dr.EndDate.Subtract(dr.StartDate)
                selectedItemCount = selectedItemCount + CInt(Fix(timeSpan.TotalDays)) + 1
            Next
            Return selectedItemCount
        End Function

        ''' <summary>
        ''' Trims from the last range backwards until the selectable-day count fits. For
        ''' SelectType.None every range is removed. For other types nothing is trimmed unless
        ''' MaxSelectedDaysCount is above 0. Example: limit 5, all days selectable, ranges of days
        ''' 1-3 and 6-9. The count is 7 and the difference 2. The last range holds 4 days, so its
        ''' end moves from 9 to 7, leaving days 1-3 and 6-7.
        ''' </summary>
        Private Sub EnforceMaxSelectedDaysCount()

            ' Check the SelectType property
            ' only enforce when MaxSelectedDays is > 0
            Dim currentSelectType As SelectType = Me.SelectTypeDay
            Select Case currentSelectType
                Case SelectType.None : Me.internalClearItems()
                Case Else
                    If Me.MaxSelectedDaysCount > 0 Then
                        Dim countDifference As Integer = 0

                        If currentSelectType = SelectType.Single Then
                            ' For the single selection case only one day may stay selected
                            countDifference = Me.CountSelectedItems() - 1
                        Else
                            countDifference = Me.CountSelectedItems() - Me.MaxSelectedDaysCount
                        End If

                        If countDifference <= 0 Then
                            Exit Sub
                        End If

                        'Start removing items... (starting at the end)
                        Dim index As Integer
                        For index = Me.Count - 1 To 0 Step -1

                            Dim dr As DateRange = CType(Me.GetItem(index), DateRange)
                            ' A range whose selectable days do not exceed the remaining difference
                            ' is dropped whole. This includes a range with no selectable days at
                            ' all.
                            Dim daysInRange As Integer = Me.CountSelectedDaysInDateRange(dr)

                            ' See if we can remove the entire date range
                            If daysInRange <= countDifference Then
                                ' This range should be removed because there are fewer days
                                ' in the DR than the countDifference
                                Me.internalRemoveItem(dr)
                            Else
                                ' Need to remove some days from the end of this DR
                                ' Capture the new end date
                                Dim newEndDate As DateTime = dr.EndDate

                                ' Unselectable days at the end are stepped over without counting,
                                ' so they are dropped as well. The loop ends with newEndDate one
                                ' day before the last removed selectable day, and that becomes the
                                ' new end.
                                Do While countDifference > 0
                                    If Me.CalendarInfo.IsDateSelectable(newEndDate) Then
                                        countDifference = countDifference - 1
                                    End If

                                    'Move to the date preceding this one
                                    newEndDate = newEndDate.AddDays(-1)
                                Loop
                                ' set the new end date
                                dr.Reset(dr.StartDate, newEndDate)

                                ' Make sure we aren't removing too many days
                                Exit For
                            End If

                            countDifference = countDifference - daysInRange

                            If countDifference <= 0 Then
                                Exit For
                            End If
                        Next
                    End If
            End Select

            ' Moves the version and recounts, so the next SelectedDaysCount returns
            ' this value without a rescan.
            Me.CollectionChanged()
            Me.CountSelectedItems()

        End Sub

        ''' <summary>
        ''' The removed DateRange is pooled, and internalCreateItem may later reset it to other
        ''' dates. A caller still holding it can see its dates change.
        ''' </summary>
        Private Sub internalRemoveItem(ByVal dr As DateRange)
            ' put DateRange in internal Removed collection
            Me.OldDateRanges.Push(dr)

            ' unwire propertyChanged
            RemoveHandler dr.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            Me.InternalRemove(dr)
        End Sub

        ''' <summary>
        ''' Pops a pooled DateRange when one exists, so the returned object may be one this
        ''' collection removed earlier.
        ''' </summary>
        Private Function internalCreateItem(ByVal startDate As DateTime, ByVal endDate As DateTime) As DateRange
            ' create new DateRange, reusing a removed one if available
            Dim dateRange As DateRange = Nothing

            If Me.OldDateRanges.Count > 0 Then
                dateRange = DirectCast(Me.OldDateRanges.Pop(), DateRange)
                dateRange.Reset(startDate, endDate)
            Else
                dateRange = New DateRange(Me.CalendarInfo, startDate, endDate)
            End If

            ' Wired in by InternalAdd()
            Return dateRange
        End Function

        ''' <summary>
        ''' Unwires and pools every item before clearing. Does not call CollectionChanged.
        ''' </summary>
        Private Sub internalClearItems()

            ' unwire all property changed eventhandlers and put DateRange's in internal Removed collection
            Dim dr As DateRange
            For Each dr In Me
                RemoveHandler dr.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                Me.OldDateRanges.Push(dr)
            Next

            ' Remove all SubObjects from collection
            Me.InternalClear()
        End Sub

        Private ReadOnly Property OldDateRanges() As Stack
            Get
                If Me.oldDateRangeStack Is Nothing Then
                    Me.oldDateRangeStack = New Stack(5)
                End If
                Return Me.oldDateRangeStack
            End Get
        End Property

        Private ReadOnly Property Version() As Integer
            Get
                Return Me.collectionVersion
            End Get
        End Property

#Region "internalAdd - no events"
        ' internalAdd - No Events
        Private Sub internalAddHelper(ByVal dr As DateRange)
            ' make sure a valid daterange was added
            If dr Is Nothing Then
                Exit Sub
            End If
            ' wire before internalInsertItem is called

            AddHandler dr.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            Me.internalInsertItem(dr)
        End Sub

#End Region

        ''' <summary>
        ''' Adds a range and merges it with ranges it touches or covers, so no two held ranges
        ''' overlap or sit side by side. Fires no events and does not call CollectionChanged.
        ''' Example: with days 1-3 and 7-9 held, adding 4-6 finds day 3 and day 7. It stretches the
        ''' first range to 1-9 and removes the second.
        ''' </summary>
        Private Function AddAndCombineRanges(ByVal startDate As Date, ByVal endDate As Date, ByRef collectionModified As Boolean) As DateRange

            Dim sameDateRange As DateRange = Nothing
            Dim crossStartDate As DateRange = Nothing
            Dim dateRange As DateRange = Nothing
            Dim start As Date
            Dim [end] As Date

            collectionModified = False
            ' VerifyForMinMaxDate orders and clamps startDate and endDate in place through ByRef,
            ' so the code below sees the clamped dates.
            If Not VerifyForMinMaxDate(startDate, endDate) Then

                ' The dates are outside of the Min/Max range, so nothing is added
                Return Nothing
            End If

            If startDate < endDate Then
                start = UltraCalendarInfo.RemoveTime(startDate)
                [end] = UltraCalendarInfo.RemoveTime(endDate)
            Else
                start = UltraCalendarInfo.RemoveTime(endDate)
                [end] = UltraCalendarInfo.RemoveTime(startDate)
            End If

            If Me.Count = 0 Then

                ' This is the first DateRange added
                dateRange = Me.internalCreateItem(start, [end])
                Me.internalAddHelper(dateRange)
                collectionModified = True
                Return dateRange
            End If

            ' There are DateRanges in the collection already, lets add this one carefully
            ' Find the ranges that contain the day before the start and the day after the end,
            ' without going past the edges of the Date range
            Dim dayBeforeStart As Date = If(start <= Date.MinValue.AddDays(1), Date.MinValue, start.AddDays(-1))
            ' The edge checks keep AddDays from throwing ArgumentOutOfRangeException at
            ' Date.MinValue or Date.MaxValue.
            Dim dayAfterEnd As Date = If([end] >= Date.MaxValue.AddDays(-1), Date.MaxValue, [end].AddDays(1))
            sameDateRange = Me.GetRangeFromDate(dayBeforeStart)
            crossStartDate = Me.GetRangeFromDate(dayAfterEnd)

            ' Determine if a new DateRange needs to be added or not
            If sameDateRange Is Nothing AndAlso crossStartDate Is Nothing Then

                ' No existing date range needs to be adjusted, so add a new one
                dateRange = Me.internalCreateItem(start, [end])
                Me.internalAddHelper(dateRange)
                collectionModified = True
            ElseIf sameDateRange Is crossStartDate Then

                ' Nothing to do - Nothing would be modified as the date range has been selected already
                collectionModified = False
                ' Both neighbours are the same range. It already spans from the day before start
                ' to the day after end, so the new days are already selected.
                Return sameDateRange
            Else

                ' This is where we can decide what date range in the collection to keep
                If Not sameDateRange Is Nothing AndAlso Not crossStartDate Is Nothing Then

                    ' The range passed in touches both of 2 existing date ranges.
                    ' Reset the sameDateRange to start at the existing start date of sameDateRange and go thru the end date of the
                    ' range crossStartDate.
                    ' Remove the date range crossStartDate.

                    sameDateRange.Reset(sameDateRange.StartDate, crossStartDate.EndDate)
                    Me.internalRemoveItem(crossStartDate)
                    dateRange = sameDateRange
                    collectionModified = True

                ElseIf Not crossStartDate Is Nothing Then

                    ' Extend this DR to start at start and use the existing end date as the end of the new range.
                    crossStartDate.Reset(start, crossStartDate.EndDate)
                    dateRange = crossStartDate
                    collectionModified = True

                ElseIf Not sameDateRange Is Nothing Then

                    ' Extend the date range to include the new end date.
                    ' The start date remains the same.
                    sameDateRange.Reset(sameDateRange.StartDate, [end])
                    dateRange = sameDateRange
                    collectionModified = True

                End If
            End If


            ' Clean up
            Dim index As Integer
            ' Runs backwards because items are removed while indexing. It drops ranges lying
            ' wholly inside the result. Example: adding days 3-9 over a held 5-6 touches no
            ' neighbour, so 3-9 is created and then 5-6 is removed.
            For index = Me.Count - 1 To 0 Step -1

                ' see if there are data ranges that can be combined and removed
                Dim tempDateRange As DateRange = TryCast(Me.GetItem(index), DateRange)
                If Not tempDateRange Is dateRange AndAlso _
                    dateRange.IsDateInRange(tempDateRange.StartDate) AndAlso _
                    dateRange.IsDateInRange(tempDateRange.EndDate) Then

                    ' Get rid of this DateRange in this collection
                    Me.internalRemoveItem(tempDateRange)
                End If
            Next

            Return dateRange
        End Function

        ''' <summary>
        ''' Orders the two dates and clamps them into MinDate to MaxDate. Returns False only when
        ''' both lie on the same side outside that span. Example: with MinDate on day 10, days 5-12
        ''' become 10-12, and days 3-8 are rejected.
        ''' </summary>
        Private Function VerifyForMinMaxDate(ByRef startDate As DateTime, ByRef endDate As DateTime) As Boolean
            Dim tempDate As DateTime

            If startDate > endDate Then

                ' Adjust the dates so that they are sequential,
                ' This will help in creating new DateRanges
                tempDate = startDate
                startDate = endDate
                endDate = tempDate
            End If

            With Me.CalendarInfo

                ' The following code will adjust the dates
                ' to stay within the boundaries of the Min/Max dates
                If startDate < .MinDate AndAlso endDate < .MinDate Then

                    ' Both the start and end dates are less than the Calendar min date,
                    ' set the start and end dates to calendar's min date, 
                    ' and don't add anything.
                    startDate = .MinDate
                    endDate = .MinDate
                    Return False
                End If

                If startDate > .MaxDate AndAlso endDate > .MaxDate Then

                    ' Both the start and end dates are greater than the Calendar max date,
                    ' set the start and end dates to calendar's max date, 
                    ' and don't add anything.
                    startDate = .MaxDate
                    endDate = .MaxDate
                    Return False
                End If

                ' Clamp the dates to the Min/Max range
                If startDate < .MinDate Then
                    startDate = .MinDate
                ElseIf startDate > .MaxDate Then
                    startDate = .MaxDate
                End If

                If endDate < .MinDate Then
                    endDate = .MinDate
                ElseIf endDate > .MaxDate Then
                    endDate = .MaxDate
                End If
            End With

            Return True

        End Function

#Region " internalInsertItem "
        ''' <summary>
        ''' Inserts before the first range with a later StartDate, so ranges stay ordered by start
        ''' and an equal start goes after the existing one. GetRangeFromDate's early exit depends on
        ''' this order.
        ''' </summary>
        Private Sub internalInsertItem(ByVal dateRange As DateRange)
            Dim index As Integer
            Dim sortedIndex As Integer = Me.Count
            Dim count As Integer = Me.Count

            For index = 0 To count - 1
                If dateRange.StartDate < CType(Me.GetItem(index), DateRange).StartDate Then
                    sortedIndex = index
                    Exit For
                End If
            Next index

            Me.InternalInsert(sortedIndex, dateRange)
        End Sub

#End Region 'internalInsertItem

#Region " internalRemoveDate "
        ' Removes the date without firing events 
        Private Sub internalRemoveDate(ByVal [date] As DateTime)
            ' Account for Unaccounted time - VS 13113
            Dim targetDate As DateTime = UltraCalendarInfo.RemoveTime([date])
            ' Example: removing day 3 from a range of days 1-5 resets it to 1-2 and adds 4-5. A
            ' one-day range is removed outright.
            Dim dr As DateRange = Me.GetRangeFromDate(targetDate)

            If dr Is Nothing Then
                ' No DateRange goes with this date, so nothing to change
                Exit Sub
            End If

            If dr.StartDate = dr.EndDate Then
                ' This is a single date DateRange, so there is nothing left in this range,
                ' Remove from the collection
                Me.internalRemoveItem(dr)
                Exit Sub
            End If

            If targetDate = dr.StartDate Then
                ' First Date is a match
                dr.Reset(targetDate.AddDays(1), dr.EndDate)
                Exit Sub
            End If
            If targetDate = dr.EndDate Then
                ' Last Date is a match
                dr.Reset(dr.StartDate, targetDate.AddDays(-1))
                Exit Sub
            End If

            Dim startDate As Date = dr.StartDate
            Dim endDate As Date = dr.EndDate

            ' Change the original date range so that it ends right before the target date
            dr.Reset(startDate, targetDate.AddDays(-1))

            ' Make a new DateRange to put after the target date
            Dim newDR As DateRange = Me.internalCreateItem(targetDate.AddDays(1), endDate)
            Me.internalAddHelper(newDR)
        End Sub 'internalRemoveDate 

#End Region 'internalRemoveDate

#Region " internalRemoveDates"

        ' Removes the dates without firing events 
        Private Function internalRemoveDates(ByVal start As DateTime, ByVal [end] As DateTime) As Boolean
            ' Returns True when any day was removed. On False, Remove(startDate, endDate) skips
            ' its events and ExchangeDates falls back to Add.
            Dim startDate As DateTime
            Dim endDate As DateTime

            If Me.Count = 0 Then
                ' No DateRanges in the list, so just return
                Return False
            End If

            ' Make sure the dates are in the right order
            If start <= [end] Then
                startDate = UltraCalendarInfo.RemoveTime(start)
                endDate = UltraCalendarInfo.RemoveTime([end])
            Else
                startDate = UltraCalendarInfo.RemoveTime([end])
                endDate = UltraCalendarInfo.RemoveTime(start)
            End If

            Dim wasRemvoed As Boolean = False
            ' startDateRange contains startDate
            ' endDateRange contains endDate 
            Dim startDateRange As DateRange = Me.GetRangeFromDate(startDate)
            Dim endDateRange As DateRange = Me.GetRangeFromDate(endDate)

            ' newDr is used to find the ranges that lie completely inside the removed dates
            Dim newDR As New DateRange(Me.CalendarInfo, startDate, endDate)

            ' False only when neither end date falls inside a range. Ranges lying wholly between
            ' the two dates are still removed by the clean-up loop below.
            If Not startDateRange Is endDateRange OrElse Not startDateRange Is Nothing Then

                If startDateRange Is endDateRange Then

                    ' The same range has both of the dates
                    If startDate = startDateRange.StartDate AndAlso endDate = startDateRange.EndDate Then

                        ' An identical date range
                        ' The range starts on startDate and ends on endDate
                        Me.internalRemoveItem(startDateRange)
                    ElseIf startDate = startDateRange.StartDate Then

                        ' The first dates of the range are to be removed
                        startDateRange.Reset(endDate.AddDays(1), startDateRange.EndDate)

                    ElseIf endDate = startDateRange.EndDate Then

                        ' the last dates of the range are to be removed
                        startDateRange.Reset(startDateRange.StartDate, startDate.AddDays(-1))
                    Else

                        ' An internal part of a range is to be removed 
                        ' Resets the startDateRange to be the first part of the range and 
                        ' creates a new date range for the remainder

                        ' Make sure we grab the date range we are about to destroy before we destroy it
                        Dim originalStartDate As DateTime = startDateRange.StartDate
                        Dim originalEndDate As DateTime = startDateRange.EndDate

                        ' Set the current dateRange to the first half. Have to do this before we 
                        ' internalInsert the second half.
                        startDateRange.Reset(originalStartDate, startDate.AddDays(-1))

                        ' Example: removing days 4-6 from a range of days 1-10 leaves 1-3 here and
                        ' adds 7-10.
                        Dim insertedDateRange As DateRange = Me.internalCreateItem(endDate.AddDays(1), originalEndDate)
                        Me.internalAddHelper(insertedDateRange)
                    End If
                    wasRemvoed = True

                ElseIf Not startDateRange Is Nothing Then

                    ' Adjust the end date of startDateRange to be one day before startDate
                    If startDateRange.StartDate = startDate Then

                        ' In this condition the given start date is the same as the date range start date.
                        ' Hence complete date range is to be removed
                        Me.internalRemoveItem(startDateRange)
                    Else

                        startDateRange.Reset(startDateRange.StartDate, startDate.AddDays(-1))
                    End If
                    wasRemvoed = True
                End If
                If Not startDateRange Is endDateRange AndAlso Not endDateRange Is Nothing Then

                    ' Adjust the start date of endDateRange to be one day after endDate
                    If endDateRange.EndDate = endDate Then

                        ' In this condition the given endDate is the same as the date range endDate
                        ' Hence the complete date range is to be removed 
                        Me.internalRemoveItem(endDateRange)
                    Else

                        endDateRange.Reset(endDate.AddDays(1), endDateRange.EndDate)
                    End If
                    wasRemvoed = True
                End If
            End If

            ' Clean up
            Dim index As Integer
            Dim item As DateRange
            ' Backwards because items are removed while indexing.
            For index = Me.Count - 1 To 0 Step -1
                item = TryCast(Me.GetItem(index), DateRange)
                If newDR.IsDateInRange(item.StartDate) AndAlso newDR.IsDateInRange(item.EndDate) Then
                    Me.internalRemoveItem(item)
                    wasRemvoed = True
                End If
            Next

            Return wasRemvoed

        End Function

#End Region 'internalRemoveDates

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)

            If Me.isClone Then
                Exit Sub
            End If

            Me.NotifyPropChange(PropertyIds.DateRange, propChangeInfo)

            ' Any property change on a held DateRange moves the version, so the cached day count
            ' is recounted next time.
            Me.collectionVersion = Me.collectionVersion + 1

        End Sub

        Public ReadOnly Property SelectedDaysCount() As Integer
            Get
                Return CountSelectedItems()
            End Get
        End Property
#End Region

#Region " Public APIs "

        Public Function Add(ByVal startDate As DateTime, ByVal numberOfDays As Integer) As DateRange
            ' numberOfDays counts days after startDate, and the range is inclusive. Day 10 with 3
            ' gives days 10-13, four days. With -3 it gives days 7-10, and 0 selects one day.
            Dim endDate As DateTime = UltraCalendarInfo.RemoveTime(startDate.AddDays(numberOfDays))
            startDate = UltraCalendarInfo.RemoveTime(startDate)

            If startDate <= endDate Then
                ' Since we can't trust the sign of numberOfDays 
                ' param, order the dates before adding
                Return Me.Add(startDate, endDate)
            Else
                Return Me.Add(endDate, startDate)
            End If
        End Function

        Public Function Add(ByVal day As Day) As DateRange
            If day Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_21"))
            End If

            Return Me.Add(day.Date, day.Date)
        End Function

        Public Function Add(ByVal [date] As DateTime) As DateRange
            Return Me.Add([date], [date])
        End Function


        Public Function Add(ByVal startDate As DateTime, ByVal endDate As DateTime) As DateRange

            If isClone Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_22"))
            Else
                ' Any Add while a BeforeSelectedDateRangeChange event is in progress throws, so
                ' handlers cannot change this collection mid-event.
                If Me.IsBeforeSelectedChangeFiring Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_24"))
                End If
            End If

            ' Create a new selected date range collection using the copy of the existing collection.
            ' The change under consideration will be already applied to this transient collection.
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(True, Me.isAlternateCollection)

            Dim success As Boolean
            ' The flag comes back False when the range was already fully selected or lies wholly
            ' outside MinDate to MaxDate. In that case no events fire.
            newDateRanges.AddAndCombineRanges(startDate, endDate, success)
            ' Check if the collection was modified or not
            If Not success Then
                ' Collection was not modified so just return the existing item if any.
                Return Me.GetRangeFromDate(startDate)
            End If


            ' Fire the BeforeSelectedDateRange event
            Dim exceedMaxSelectionCount As Boolean = newDateRanges.IsMaxItemsExceeded(True)
            ' The line above has already trimmed newDateRanges to the limit; the flag reports that
            ' trimming happened.
            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, exceedMaxSelectionCount, exceedMaxSelectionCount)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            If args.Cancel Then
                ' Change was canceled.
                Return Nothing
            Else
                If args.DisplayMaxSelectedDaysErrorMsg AndAlso args.WasMaxSelectedDaysExceeded Then
                    ' display the error message
                    MessageBox.Show(SR.GetString("MaxSelectedDaysExceededError"), SR.GetString("MaxSelectedDaysExceededError_MessageBoxCaption"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                ' Now, copy the new collection to the original one.
                SelectedDateRanges.CloneItems(newDateRanges, Me)
                ' Update the collection version so that any outstanding listeners can detect change.
                Me.CollectionChanged()

                ' Fire the PropChangeEvent so others know the selection change
                Me.NotifyPropChange(PropertyIds.DateRange)
                Dim afterArgs As New System.EventArgs()

                ' Fire AfterSelectedDateRangeChange event.
                Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)
            End If

            ' Returns the range holding startDate after the merge. This can be Nothing when
            ' startDate was clamped up to MinDate or the change was rejected.
            Return Me.GetRangeFromDate(startDate)
        End Function

        Public Shadows Function GetEnumerator() As DateRangeEnumerator
            Return New DateRangeEnumerator(Me)
        End Function

        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As DateRange
            Get
                Return CType(Me.GetItem(index), DateRange)
            End Get
        End Property

        Public Function Exists(ByVal [date] As DateTime) As Boolean
            Return Me.Exists([date], True)
        End Function


        Public Function Exists(ByVal [date] As DateTime, ByVal ensureSelected As Boolean) As Boolean
            If ensureSelected Then
                ' With ensureSelected True a covered but unselectable date reports False.
                Return Not Me.GetRangeFromDate([date]) Is Nothing AndAlso Me.CalendarInfo.IsDateSelectable([date])
            Else
                Return Not Me.GetRangeFromDate([date]) Is Nothing
            End If
        End Function

        ''' <summary>
        ''' An empty collection returns before the clone and in-event checks, so Clear on it neither
        ''' throws nor fires events.
        ''' </summary>
        Public Sub Clear()
            ' Is there anything to clear?
            If Me.Count = 0 Then
                Exit Sub
            End If

            If isClone Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_22"))
            Else
                If Me.IsBeforeSelectedChangeFiring Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_24"))
                End If
            End If

            ' Create a new selected date range collection using the copy of the existing collection.
            ' The change under consideration will be already applied to this transient collection.
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(True, Me.isAlternateCollection)
            newDateRanges.internalClearItems()

            ' Fire the BeforeSelectedDateRange event
            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, False, False)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            If args.Cancel Then
                ' Change was canceled.
                Exit Sub
            End If

            Me.internalClearItems()
            Me.CollectionChanged()

            ' Fire the PropChangeEvent so others know the selection change
            Me.NotifyPropChange(PropertyIds.DateRange)
            Dim afterArgs As New System.EventArgs()

            ' Fire AfterSelectedDateRangeChange event.
            Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)

        End Sub

        Public Sub Remove(ByVal day As Day)
            If day Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_21"))
            End If

            Me.Remove(day.Date)
        End Sub

        ''' <summary>
        ''' Exists also requires the date to be selectable. A date inside a range that the calendar
        ''' reports as not selectable is left in place, and no events fire. Removing a day from the
        ''' middle of a range splits it in two.
        ''' </summary>
        Public Sub Remove(ByVal [date] As DateTime)

            ' We already use GetRangeFromDate to determine if there is a range to delete
            If Not Me.Exists([date]) Then
                Exit Sub
            End If

            If isClone Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_22"))
            Else
                If Me.IsBeforeSelectedChangeFiring Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_24"))
                End If
            End If

            ' Create a new selected date range collection using the copy of the existing collection.
            ' The change under consideration will be already applied to this transient collection.
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(True, Me.isAlternateCollection)
            newDateRanges.internalRemoveDate([date])

            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, False, False)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            If args.Cancel Then
                Exit Sub
            End If

            ' it all checked out
            Me.internalRemoveDate([date])
            Me.CollectionChanged()

            ' Fire the PropChangeEvent so others know the selection change
            Me.NotifyPropChange(PropertyIds.DateRange)
            Dim afterArgs As New System.EventArgs()

            ' Fire AfterSelectedDateRangeChange event.
            Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)

        End Sub

        ''' <summary>
        ''' A Nothing or non-member range returns quietly, before the clone and in-event checks. A
        ''' member whose CalendarInfo differs from this one's throws ArgumentException.
        ''' </summary>
        Public Sub Remove(ByVal dateRange As DateRange)
            If dateRange Is Nothing Then
                Exit Sub
            End If

            ' We use Contains to determine if there is a range to delete
            If Not Me.Contains(dateRange) Then
                Exit Sub
            End If

            If isClone Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_22"))
            Else
                If Me.IsBeforeSelectedChangeFiring Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_24"))
                End If
            End If

            If Not Object.ReferenceEquals(Me.CalendarInfo, dateRange.CalendarInfo) Then
                Throw New ArgumentException(SR.GetString("LE_ArgumentException_24"), SR.GetString("LE_V2_Exception_129"))
            End If

            ' Create a new selected date range collection using the copy of the existing collection.
            ' The change under consideration will be already applied to this transient collection.
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(True, Me.isAlternateCollection)
            newDateRanges.internalRemoveDates(dateRange.StartDate, dateRange.EndDate)

            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, False, False)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            If args.Cancel Then
                Exit Sub
            End If

            ' it all checked out
            Me.internalRemoveItem(dateRange)
            Me.CollectionChanged()

            ' Fire the PropChangeEvent so others know the selection change
            Me.NotifyPropChange(PropertyIds.DateRange)
            Dim afterArgs As New System.EventArgs()

            ' Fire AfterSelectedDateRangeChange event.
            Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)

        End Sub

        Public Sub RemoveAt(ByVal index As Integer)
            If index < 0 OrElse index >= Me.Count Then
                Throw New ArgumentOutOfRangeException
            End If
            Me.Remove(TryCast(Me.GetItem(index), DateRange))
        End Sub

        ''' <summary>
        ''' Removes every day between the two dates, given in either order. When nothing in that
        ''' span is selected, no events fire.
        ''' </summary>
        Public Sub Remove(ByVal startDate As DateTime, ByVal endDate As DateTime)

            If isClone Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_22"))
            Else
                If Me.IsBeforeSelectedChangeFiring Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_24"))
                End If
            End If

            ' Create a new selected date range collection using the copy of the existing collection.
            ' The change under consideration will be already applied to this transient collection.
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(True, Me.isAlternateCollection)
            If Not newDateRanges.internalRemoveDates(startDate, endDate) Then
                ' Nothing there to remove
                Exit Sub
            End If

            ' Fire the BeforeSelectedDateRange event
            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, False, False)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            If args.Cancel Then
                ' Change was canceled.
                Exit Sub
            End If

            ' Now, copy the new collection to the original one.
            SelectedDateRanges.CloneItems(newDateRanges, Me)
            ' Update the collection version so that any outstanding listeners can detect change.
            Me.CollectionChanged()

            ' Fire the PropChangeEvent so others know the selection change
            Me.NotifyPropChange(PropertyIds.DateRange)
            Dim afterArgs As New System.EventArgs()

            ' Fire AfterSelectedDateRangeChange event.
            Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)
        End Sub

        Public Shadows Sub CopyTo(ByVal array() As DateRange, ByVal index As Integer)
            MyBase.CopyTo(array, index)
        End Sub

        ''' <summary>
        ''' Moves one selected day to another in a single Before/After pair, with no max-days check.
        ''' Dates on the same calendar day do nothing. When dateToRemove is not selected, it falls
        ''' back to Add(dateToAdd), which fires its own events.
        ''' </summary>
        Public Sub ExchangeDates(ByVal dateToAdd As Date, ByVal dateToRemove As Date)

            If isClone Then
                Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_22"))
            Else
                If Me.IsBeforeSelectedChangeFiring Then
                    Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_24"))
                End If
            End If


            ' ONE MORE CONDITION TO AVOID CALENDAR CHANGE
            If dateToAdd.Date = dateToRemove.Date Then
                Exit Sub
            End If


            ' Create a new selected date range collection using the copy of the existing collection.
            ' The change under consideration will be already applied to this transient collection.
            Dim newDateRanges As SelectedDateRanges = Me.GetReusableSelectedDateRangesCollection(True, Me.isAlternateCollection)

            Dim wasRemovedSuccessfully As Boolean = newDateRanges.internalRemoveDates(dateToRemove, dateToRemove)

            If Not wasRemovedSuccessfully Then
                ' Couldn't find the date to remove, let's just do an Add
                Me.Add(dateToAdd)
                Exit Sub
            End If

            Dim addedToExistingRange As Boolean = False
            ' The flag this sets is not checked. The events fire even if dateToAdd was already
            ' selected, because the removal alone changed the collection.
            newDateRanges.AddAndCombineRanges(dateToAdd, dateToAdd, addedToExistingRange)

            ' Fire the BeforeSelectedDateRange event
            Dim args As New BeforeSelectedDateRangeChangeEventArgs(newDateRanges, False, False)
            Me.FireBeforeSelectedDateRangeChangeHelper(args)

            If args.Cancel Then
                ' Change was canceled.
                Exit Sub
            End If

            ' Now, copy the new collection to the original one.
            SelectedDateRanges.CloneItems(newDateRanges, Me)
            ' Update the collection version so that any outstanding listeners can detect change.
            Me.CollectionChanged()

            ' Fire the PropChangeEvent so others know the selection change
            Me.NotifyPropChange(PropertyIds.DateRange)
            Dim afterArgs As New System.EventArgs()

            ' Fire AfterSelectedDateRangeChange event.
            Me.FireAfterSelectedDateRangeChangeHelper(afterArgs)

        End Sub
#End Region

#Region " Alternate-related methods "

        ''' <summary>
        ''' Reads the alternate or the regular setting according to IsAlternate.
        ''' MaxSelectedDaysCount and the Fire helpers below follow the same flag.
        ''' </summary>
        Private ReadOnly Property SelectTypeDay() As SelectType
            Get
                Return If(Me.isAlternateCollection, Me.owningCalendarInfo.AlternateSelectTypeDay, Me.owningCalendarInfo.SelectTypeDay)
            End Get
        End Property

        Friend Property IsAlternate() As Boolean
            Get
                Return Me.isAlternateCollection
            End Get
            Set(ByVal Value As Boolean)
                Me.isAlternateCollection = Value
            End Set
        End Property

        Private Sub FireBeforeSelectedDateRangeChangeHelper(ByVal e As BeforeSelectedDateRangeChangeEventArgs)
            If Me.isAlternateCollection Then
                Me.CalendarInfo.FireBeforeAlternateSelectedDateRangeChange(e)
            Else
                Me.CalendarInfo.FireBeforeSelectedDateRangeChange(e)
            End If
        End Sub

        Private Sub FireAfterSelectedDateRangeChangeHelper(ByVal e As System.EventArgs)
            If Me.isAlternateCollection Then
                Me.CalendarInfo.FireAfterAlternateSelectedDateRangeChange(e)
            Else
                Me.CalendarInfo.FireAfterSelectedDateRangeChange(e)
            End If
        End Sub

#End Region ' Alternate-related methods        

#Region " Properties "

        Private ReadOnly Property MaxSelectedDaysCount() As Integer
            Get
                Return If(Me.isAlternateCollection, Me.owningCalendarInfo.MaxAlternateSelectedDays, Me.owningCalendarInfo.MaxSelectedDays)
            End Get
        End Property
#End Region ' Properties                


    End Class

    Public Class DateRangeEnumerator
        Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

        Friend Sub New(ByVal ranges As SelectedDateRanges)
            MyBase.New(ranges)
        End Sub

        Public Shadows ReadOnly Property Current() As DateRange
            Get
                Return DirectCast(DirectCast(Me, IEnumerator).Current, DateRange)
            End Get
        End Property

    End Class
End Namespace
