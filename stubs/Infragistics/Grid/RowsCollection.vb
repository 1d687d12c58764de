' Stand-in for the control vendor's RowsCollection (Infragistics.Win.UltraWinGrid), which is not in the code base: the
' rows of a band under one parent row (or the top level rows). Its rows are made from the data source's list (the
' band's binding manager's list at the top level, the parent row's field of the band's parent column below it),
' one for each list object, then sorted by the band's sorted columns (stably) and marked filtered out by the column
' filters that apply. Visible rows are those not hidden, not in a hidden band and not hidden by a filter. Written from
' the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class RowsCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Public Interface IRowCallback
            Function ProcessRow(ByVal row As UltraGridRow) As Boolean
        End Interface

        Private _band As UltraGridBand
        Private _parentRow As UltraGridRow
        Private ReadOnly _rows As New List(Of UltraGridRow)()
        Private _rowsDirty As Boolean = True
        Private _verifiedSortVersion As Integer = -1
        Private _verifiedFiltersVersion As Integer = -1
        Private _dataChangedVersion As Integer
        Private _columnFilters As ColumnFiltersCollection

        Friend verifiedGroupByHierarchyBandsVersion As Integer = -1
        Friend verifiedSpecialRowsCacheVersion As Integer = -1
        Friend fireInitializeRowsOnAllRow As Boolean

        Public Sub New(ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow)
            Me._band = band
            Me._parentRow = parentRow
        End Sub

        Private Sub New()
        End Sub

        ''' <summary>A rows collection of no band yet (Initialize gives it one).</summary>
        Friend Shared Function CreateEmptyRowsCollection() As RowsCollection
            Return New RowsCollection()
        End Function

        Friend Sub Initialize(ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow, ByVal unused As Object)
            Me._band = band
            Me._parentRow = parentRow
            Me._rowsDirty = True
        End Sub

#Region "Owner"

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Public ReadOnly Property ParentRow() As UltraGridRow
            Get
                Return Me._parentRow
            End Get
        End Property

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return If(Me._band Is Nothing, Nothing, Me._band.Layout)
            End Get
        End Property

        Friend ReadOnly Property IsTopLevel() As Boolean
            Get
                Return Me._parentRow Is Nothing
            End Get
        End Property

        ''' <summary>The top level rows collection above this one.</summary>
        Friend ReadOnly Property TopLevelRowsCollection() As RowsCollection
            Get
                Dim rows As RowsCollection = Me
                While rows._parentRow IsNot Nothing AndAlso rows._parentRow.ParentCollection IsNot Nothing
                    rows = rows._parentRow.ParentCollection
                End While
                Return rows
            End Get
        End Property

        Friend ReadOnly Property IsGroupByRows() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property GroupByRowLevel() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend ReadOnly Property IsStillValid() As Boolean
            Get
                Return Not Me.Disposed AndAlso (Me._parentRow Is Nothing OrElse Me._parentRow.IsStillValid)
            End Get
        End Property

        ''' <summary>The column filters of these rows (used when the band filters each rows collection apart).</summary>
        Public ReadOnly Property ColumnFilters() As ColumnFiltersCollection
            Get
                If Me._columnFilters Is Nothing Then Me._columnFilters = New ColumnFiltersCollection(Me)
                Return Me._columnFilters
            End Get
        End Property

        Private ReadOnly Property FiltersInEffect() As ColumnFiltersCollection
            Get
                If Me._band Is Nothing Then Return Nothing
                If Me._band.RowFilterModeResolved = RowFilterMode.AllRowsInBand Then Return Me._band.ColumnFilters
                Return Me._columnFilters
            End Get
        End Property

#End Region

#Region "Rows from the data source"

        ''' <summary>The list the rows show: the band's list at the top level, the parent row's child list below it.</summary>
        Private Function GetList() As IList
            If Me._band Is Nothing Then Return Nothing
            Dim data As Object
            If Me._parentRow Is Nothing Then
                data = Me._band.List
            Else
                Dim column As UltraGridColumn = Me._band.ParentColumn
                If column Is Nothing OrElse column.PropertyDescriptor Is Nothing OrElse Me._parentRow.ListObject Is Nothing Then Return Nothing
                data = column.PropertyDescriptor.GetValue(Me._parentRow.ListObject)
            End If
            Dim source As IListSource = TryCast(data, IListSource)
            If source IsNot Nothing Then data = source.GetList()
            Return TryCast(data, IList)
        End Function

        ''' <summary>Makes the rows again from the list when they were dirtied (keeping the rows of objects still in it).</summary>
        Friend Sub EnsureNotDirty()
            If Not Me._rowsDirty Then Return
            Me._rowsDirty = False
            Dim old As New Dictionary(Of Object, UltraGridRow)()
            For Each row As UltraGridRow In Me._rows
                If row.ListObject IsNot Nothing AndAlso Not old.ContainsKey(row.ListObject) Then old(row.ListObject) = row
            Next
            Me._rows.Clear()
            Me.InternalClear()
            Dim list As IList = Me.GetList()
            If list IsNot Nothing Then
                For i As Integer = 0 To list.Count - 1
                    Dim item As Object = list(i)
                    Dim row As UltraGridRow = Nothing
                    If item IsNot Nothing AndAlso old.TryGetValue(item, row) Then
                        row.InternalSetListObject(item, i)
                        old.Remove(item)
                    Else
                        row = New UltraGridRow(Me._band, Me, item, i)
                    End If
                    Me._rows.Add(row)
                Next
            End If
            For Each gone As UltraGridRow In old.Values
                gone.Dispose()
            Next
            Me._verifiedSortVersion = -1
            Me._verifiedFiltersVersion = -1
            Me.EnsureSorted()
            For Each row As UltraGridRow In Me._rows
                Me.InternalAdd(row)
            Next
            Me._dataChangedVersion += 1
            Me.FireInitializeRowsCollection()
            For Each row As UltraGridRow In Me._rows
                row.FireInitializeRow()
            Next
        End Sub

        ''' <summary>Sorts the rows by the band's sorted columns when the sort changed since they were sorted.</summary>
        Private Sub EnsureSorted()
            If Me._band Is Nothing Then Return
            Dim version As Integer = If(Me._band.HasSortedColumns, Me._band.SortedColumns.SortVersion, 0)
            If version = Me._verifiedSortVersion Then Return
            Me._verifiedSortVersion = version
            Dim rows As UltraGridRow() = Me._rows.ToArray()
            If Me._band.HasSortedColumns Then
                Utilities.SortMerge(rows, New RowsSortComparer(Me))
            Else
                Utilities.SortMerge(rows, New ListIndexComparer())
            End If
            Me._rows.Clear()
            Me._rows.AddRange(rows)
            Me.InternalClear()
            For Each row As UltraGridRow In Me._rows
                Me.InternalAdd(row)
            Next
        End Sub

        ''' <summary>Marks each row filtered out or not when the filters changed since they were evaluated.</summary>
        Friend Sub EnsureFiltersEvaluated()
            Me.EnsureNotDirty()
            If Me._band Is Nothing Then Return
            Dim filters As ColumnFiltersCollection = Me.FiltersInEffect
            Dim version As Integer = Me._band.RowFiltersVersion
            If version = Me._verifiedFiltersVersion AndAlso filters IsNot Nothing Then Return
            Me._verifiedFiltersVersion = version
            For Each row As UltraGridRow In Me._rows
                row.InternalSetFilteredOut(filters IsNot Nothing AndAlso Not filters.DoesRowPassFilters(row))
            Next
        End Sub

        Private Sub Verify()
            Me.EnsureNotDirty()
            Me.EnsureSorted()
            Me.EnsureFiltersEvaluated()
        End Sub

        ''' <summary>Makes the rows again from the list when they are next used.</summary>
        Friend Sub DirtyRows()
            Me._rowsDirty = True
            Me.DirtyParentRowScrollCount()
        End Sub

        Friend ReadOnly Property IsRowsDirty() As Boolean
            Get
                Return Me._rowsDirty
            End Get
        End Property

        Friend Sub DirtyDataList()
            Me.DirtyRows()
        End Sub

        ''' <summary>Brings the rows up to date and returns the version of their data.</summary>
        Friend Function VerifyVersion() As Integer
            Me.Verify()
            Return Me._dataChangedVersion
        End Function

        Friend ReadOnly Property DataChangedVersion() As Integer
            Get
                Return Me._dataChangedVersion
            End Get
        End Property

        ''' <summary>Re-reads the rows (ReloadData), or fires InitializeRow again, or just redraws them.</summary>
        Public Sub Refresh(ByVal action As RefreshRow, ByVal refreshDescendantRows As Boolean)
            Select Case action
                Case RefreshRow.ReloadData
                    Me.DirtyRows()
                Case RefreshRow.FireInitializeRow
                    For Each row As UltraGridRow In Me.ToList()
                        row.FireInitializeRow()
                    Next
            End Select
            If Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing Then Me.Layout.Grid.Invalidate()
        End Sub

        Public Sub Refresh(ByVal action As RefreshRow)
            Me.Refresh(action, False)
        End Sub

        Friend Sub UnBind()
            Me.InternalClearHelper()
        End Sub

        Friend Sub InternalClearHelper()
            For Each row As UltraGridRow In Me._rows
                row.Dispose()
            Next
            Me._rows.Clear()
            Me.InternalClear()
            Me._rowsDirty = True
        End Sub

        Friend Sub FireInitializeRowsCollection()
            If Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing Then Return
            Me.Layout.Grid.FireCommonEvent(CommonEventIds.InitializeRowsCollection, New InitializeRowsCollectionEventArgs(Me), True)
        End Sub

        ''' <summary>Called when the row count shown changes: the parent row's scroll count changes with it.</summary>
        Friend Sub DirtyParentRowScrollCount()
            If Me.Layout IsNot Nothing Then Me.Layout.BumpScrollableRowCountVersion()
        End Sub

        ''' <summary>Moves the row to where the sort puts it.</summary>
        Friend Sub MoveRowToCorrectSortOrder(ByVal row As UltraGridRow)
            Me._verifiedSortVersion = -1
            Me.EnsureSorted()
        End Sub

#End Region

#Region "Rows"

        Private Function ToList() As List(Of UltraGridRow)
            Me.Verify()
            Return Me._rows
        End Function

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Return Me.ToList().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return Me.ToList()(index)
            End Get
        End Property

        Public Overrides Function GetItem(ByVal index As Integer) As Object
            Return Me.ToList()(index)
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return Me.ToList().IndexOf(TryCast(value, UltraGridRow))
        End Function

        Public Shadows Function Contains(ByVal row As UltraGridRow) As Boolean
            Return Me._rows.Contains(row)
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return Me.ToList().ToArray().GetEnumerator()
        End Function

        ''' <summary>The rows as an array of UltraGridRow (so callers may cast it to UltraGridRow()).</summary>
        Public Overrides Property All() As Object()
            Get
                Return Me.ToList().ToArray()
            End Get
            Set(ByVal value As Object())
                MyBase.All = value
            End Set
        End Property

        ''' <summary>The rows in list (unsorted) order.</summary>
        Friend ReadOnly Property UnSortedActualRows() As UnSortedActualRowsList
            Get
                Return New UnSortedActualRowsList(Me)
            End Get
        End Property

        ''' <summary>The rows of a rows collection in the order of their list indexes.</summary>
        Friend NotInheritable Class UnSortedActualRowsList
            Private ReadOnly _rows As UltraGridRow()

            Friend Sub New(ByVal owner As RowsCollection)
                Me._rows = owner.ToList().ToArray()
                Array.Sort(Me._rows, New ListIndexComparer())
            End Sub

            Friend ReadOnly Property Count() As Integer
                Get
                    Return Me._rows.Length
                End Get
            End Property

            Friend Function GetItem(ByVal index As Integer, ByVal create As Boolean) As UltraGridRow
                If index < 0 OrElse index >= Me._rows.Length Then Return Nothing
                Return Me._rows(index)
            End Function

            Friend Function GetItem(ByVal index As Integer, ByVal create As Boolean, ByVal fireInitializeRow As Boolean, ByRef hasValue As Boolean) As UltraGridRow
                Dim row As UltraGridRow = Me.GetItem(index, create)
                hasValue = row IsNot Nothing
                Return row
            End Function

            Friend Function ToArray(ByVal create As Boolean) As UltraGridRow()
                Return DirectCast(Me._rows.Clone(), UltraGridRow())
            End Function
        End Class

        Friend ReadOnly Property ActualRowsCount() As Integer
            Get
                Return Me.Count
            End Get
        End Property

        Friend ReadOnly Property ActualRowsCount_NoSync() As Integer
            Get
                Return Me._rows.Count
            End Get
        End Property

        Friend Function GetRowAtIndex(ByVal index As Integer, ByVal includeRowTypes As IncludeRowTypes) As UltraGridRow
            Return Me.GetRowAtIndex(index)
        End Function

        Friend Function GetRowAtIndex(ByVal index As Integer) As UltraGridRow
            Dim rows As List(Of UltraGridRow) = Me.ToList()
            Return If(index >= 0 AndAlso index < rows.Count, rows(index), Nothing)
        End Function

        ''' <summary>The row showing the list object at the list index.</summary>
        Public Function GetRowWithListIndex(ByVal listIndex As Integer) As UltraGridRow
            For Each row As UltraGridRow In Me.ToList()
                If row.ListIndex = listIndex Then Return row
            Next
            Return Nothing
        End Function

        Friend Function GetRowWithListIndex(ByVal listIndex As Integer, ByVal dontSyncRows As Boolean) As UltraGridRow
            If dontSyncRows Then
                For Each row As UltraGridRow In Me._rows
                    If row.ListIndex = listIndex Then Return row
                Next
                Return Nothing
            End If
            Return Me.GetRowWithListIndex(listIndex)
        End Function

        ''' <summary>How many rows of the kinds there are (the data rows; this model has no special rows).</summary>
        Friend Function GetRowCount(ByVal includeRowTypes As IncludeRowTypes) As Integer
            Return Me.Count
        End Function

#End Region

#Region "Visible rows"

        Private Shared Function IsVisible(ByVal row As UltraGridRow) As Boolean
            Return Not row.HiddenResolved
        End Function

        ''' <summary>How many of the rows are shown.</summary>
        Public ReadOnly Property VisibleRowCount() As Integer
            Get
                Dim n As Integer = 0
                For Each row As UltraGridRow In Me.ToList()
                    If IsVisible(row) Then n += 1
                Next
                Return n
            End Get
        End Property

        Friend ReadOnly Property HasAnyVisibleRows() As Boolean
            Get
                Return Me.GetFirstVisibleRow() IsNot Nothing
            End Get
        End Property

        Friend Function GetVisibleIndex(ByVal row As UltraGridRow) As Integer
            Dim n As Integer = 0
            For Each r As UltraGridRow In Me.ToList()
                If r Is row Then Return If(IsVisible(r), n, -1)
                If IsVisible(r) Then n += 1
            Next
            Return -1
        End Function

        Public Function GetRowAtVisibleIndex(ByVal visibleIndex As Integer) As UltraGridRow
            Dim n As Integer = 0
            For Each r As UltraGridRow In Me.ToList()
                If IsVisible(r) Then
                    If n = visibleIndex Then Return r
                    n += 1
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The visible row offset visible rows from the row (Nothing past either end).</summary>
        Public Function GetRowAtVisibleIndexOffset(ByVal row As UltraGridRow, ByVal offset As Integer) As UltraGridRow
            Dim index As Integer = Me.GetVisibleIndex(row)
            If index < 0 Then Return Nothing
            Return Me.GetRowAtVisibleIndex(index + offset)
        End Function

        Public Function GetFirstVisibleRow() As UltraGridRow
            For Each r As UltraGridRow In Me.ToList()
                If IsVisible(r) Then Return r
            Next
            Return Nothing
        End Function

        Public Function GetLastVisibleRow() As UltraGridRow
            Dim rows As List(Of UltraGridRow) = Me.ToList()
            For i As Integer = rows.Count - 1 To 0 Step -1
                If IsVisible(rows(i)) Then Return rows(i)
            Next
            Return Nothing
        End Function

        ''' <summary>How many lines the rows take when scrolling (each visible row and its expanded descendants).</summary>
        Friend ReadOnly Property ScrollCount() As Integer
            Get
                Dim n As Integer = 0
                For Each r As UltraGridRow In Me.ToList()
                    n += r.ScrollCountInternal
                Next
                Return n
            End Get
        End Property

        ''' <summary>The row at the scroll position (counting expanded descendants).</summary>
        Friend Function GetRowAtScrollIndex(ByVal scrollIndex As Integer) As UltraGridRow
            Dim row As UltraGridRow = Me.GetFirstVisibleRow()
            Dim n As Integer = 0
            While row IsNot Nothing AndAlso n < scrollIndex
                row = row.GetNextVisibleRow()
                n += 1
            End While
            Return row
        End Function

#End Region

#Region "Cards, fixed rows, merged cells"

        Private _firstVisibleCard As UltraGridRow
        Private _cardAreaHeight As Integer
        Private _mergedCellCache As MergedCellCache

        ''' <summary>The first row shown in the card area (the first visible row unless set).</summary>
        Friend Property FirstVisibleCard() As UltraGridRow
            Get
                If Me._firstVisibleCard Is Nothing OrElse Not Me._firstVisibleCard.IsStillValid Then Me._firstVisibleCard = Me.GetFirstVisibleRow()
                Return Me._firstVisibleCard
            End Get
            Set(ByVal value As UltraGridRow)
                Me._firstVisibleCard = value
            End Set
        End Property

        Friend ReadOnly Property InternalFirstVisibleCard() As UltraGridRow
            Get
                Return Me._firstVisibleCard
            End Get
        End Property

        Friend Property CardAreaHeight() As Integer
            Get
                Return Me._cardAreaHeight
            End Get
            Set(ByVal value As Integer)
                Me._cardAreaHeight = value
            End Set
        End Property

        ''' <summary>How many rows of cards fit in the height (one card per row of cards in this model).</summary>
        Friend Function GetTotalActualRowsInCardArea(ByVal height As Integer) As Integer
            If Me._band Is Nothing OrElse Me._band.CardHeight <= 0 Then Return 1
            Return Math.Max(1, height \ Me._band.CardHeight)
        End Function

        Friend ReadOnly Property IsCardAreaHorizontalScrollbarVisible() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Function GetRelatedVisibleCard(ByVal row As UltraGridRow, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridRow
            Select Case navType
                Case NavigateType.First, NavigateType.Topmost
                    Return Me.GetFirstVisibleRow()
                Case NavigateType.Last, NavigateType.Bottommost
                    Return Me.GetLastVisibleRow()
                Case NavigateType.Next, NavigateType.Below
                    Return Me.GetRowAtVisibleIndexOffset(row, 1)
                Case NavigateType.Prev, NavigateType.Above
                    Return Me.GetRowAtVisibleIndexOffset(row, -1)
            End Select
            Return Nothing
        End Function

        ''' <summary>True when the rows' scroll region may show these rows (their parent row, if any, is expanded).</summary>
        Friend Function IsPotentiallyVisibleOnScreen() As Boolean
            Dim parent As UltraGridRow = Me._parentRow
            While parent IsNot Nothing
                If Not parent.Expanded OrElse parent.HiddenResolved Then Return False
                parent = parent.ParentRow
            End While
            Return True
        End Function

        ''' <summary>Fixed rows are not kept apart in this model: the rows show in sorted order.</summary>
        Friend ReadOnly Property SupportsFixedRows() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Sub MoveFixedRowsToProperLocation()
        End Sub

        Friend Function IsFixedAddRow(ByVal row As UltraGridRow) As Boolean
            Return False
        End Function

        ''' <summary>True when a row may still be added under the band's maximum row count.</summary>
        Friend ReadOnly Property ContainsLessThanMaxRows() As Boolean
            Get
                Return Me._band Is Nothing OrElse Me.Count < Me._band.MaxRows
            End Get
        End Property

        ''' <summary>The rows that have been made.</summary>
        Friend ReadOnly Property NonNullItems() As UltraGridRow()
            Get
                Return Me.ToList().ToArray()
            End Get
        End Property

        ''' <summary>The data source's list the rows show, by list index.</summary>
        Friend ReadOnly Property Data_List() As IList
            Get
                Return Me.GetList()
            End Get
        End Property

        ''' <summary>Sorts and filters the rows again when their band's sort or filters changed.</summary>
        Friend Sub EnsureSortedAndFilteredHelper(ByVal processMode As Object, ByVal band As UltraGridBand)
            Me.Verify()
        End Sub

        ''' <summary>The filters of the rows, made when not made yet.</summary>
        Friend ReadOnly Property ActiveColumnFiltersForceAllocation() As ColumnFiltersCollection
            Get
                Return If(Me.FiltersInEffect, Me.ColumnFilters)
            End Get
        End Property

        Friend ReadOnly Property MergedCellCache() As MergedCellCache
            Get
                If Me._mergedCellCache Is Nothing Then Me._mergedCellCache = New MergedCellCache(Me)
                Return Me._mergedCellCache
            End Get
        End Property

        ''' <summary>Formulas are not calculated here (no calculation manager is in the code base).</summary>
        Friend Sub NotifyCalcManager_ValueChanged(ByVal row As UltraGridRow)
        End Sub

        Friend Sub NotifyCalcManager_ValueChanged(ByVal row As UltraGridRow, ByVal column As UltraGridColumn)
        End Sub

#End Region

        ''' <summary>Calls the callback for each row of the band among these rows and (recursively) their
        ''' descendants, until it returns False.</summary>
        Friend Function InternalTraverseRowsHelper(ByVal band As UltraGridBand, ByVal callback As IRowCallback, ByVal recursive As Boolean) As Boolean
            Return Me.InternalTraverseRowsHelper(band, callback, recursive, False)
        End Function

        Friend Function InternalTraverseRowsHelper(ByVal band As UltraGridBand, ByVal callback As IRowCallback, ByVal recursive As Boolean, ByVal includeSpecialRows As Boolean) As Boolean
            For Each row As UltraGridRow In Me.ToList().ToArray()
                If band Is Nothing OrElse row.Band Is band Then
                    If Not callback.ProcessRow(row) Then Return False
                End If
                If recursive AndAlso row.Band IsNot band AndAlso Me.Layout IsNot Nothing Then
                    For i As Integer = 0 To Me.Layout.Bands.Count - 1
                        Dim childBand As UltraGridBand = Me.Layout.Bands(i)
                        If childBand.ParentBand Is row.Band Then
                            Dim rows As RowsCollection = row.ChildBands(childBand).Rows
                            If rows IsNot Nothing AndAlso Not rows.InternalTraverseRowsHelper(band, callback, True, includeSpecialRows) Then Return False
                        End If
                    Next
                End If
            Next
            Return True
        End Function

        ''' <summary>Orders rows by the sorted columns of their collection's band: each column's values compared
        ''' (descending when its sort indicator says so), then by list index.</summary>
        Public Class RowsSortComparer
            Implements IComparer

            Private ReadOnly _columns As UltraGridColumn()

            Public Sub New(ByVal rows As RowsCollection)
                Dim list As New List(Of UltraGridColumn)()
                If rows IsNot Nothing AndAlso rows.Band IsNot Nothing AndAlso rows.Band.HasSortedColumns Then
                    For i As Integer = 0 To rows.Band.SortedColumns.Count - 1
                        list.Add(rows.Band.SortedColumns(i))
                    Next
                End If
                Me._columns = list.ToArray()
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Dim r1 As UltraGridRow = DirectCast(x, UltraGridRow)
                Dim r2 As UltraGridRow = DirectCast(y, UltraGridRow)
                For Each column As UltraGridColumn In Me._columns
                    Dim result As Integer = DefaultCompare(r1.GetCellValue(column), r2.GetCellValue(column), column)
                    If column.SortIndicator = SortIndicator.Descending Then result = -result
                    If result <> 0 Then Return result
                Next
                Return r1.ListIndex.CompareTo(r2.ListIndex)
            End Function

            Friend Shared Function DefaultCompare(ByVal val1 As Object, ByVal val2 As Object, ByVal column As UltraGridColumn) As Integer
                Dim caseInsensitive As Boolean = column Is Nothing OrElse column.SortComparisonType <> SortComparisonType.CaseSensitive
                Return DefaultCompare(val1, val2, False, caseInsensitive)
            End Function

            ''' <summary>Nothing and DBNull first, then values of the same comparable type by their order, else by text.</summary>
            Friend Shared Function DefaultCompare(ByVal val1 As Object, ByVal val2 As Object, ByVal nullsLast As Boolean, ByVal caseInsensitive As Boolean) As Integer
                Dim null1 As Boolean = val1 Is Nothing OrElse TypeOf val1 Is DBNull
                Dim null2 As Boolean = val2 Is Nothing OrElse TypeOf val2 Is DBNull
                If null1 AndAlso null2 Then Return 0
                If null1 Then Return If(nullsLast, 1, -1)
                If null2 Then Return If(nullsLast, -1, 1)
                If TypeOf val1 Is String OrElse TypeOf val2 Is String Then
                    Return String.Compare(val1.ToString(), val2.ToString(), If(caseInsensitive, StringComparison.CurrentCultureIgnoreCase, StringComparison.CurrentCulture))
                End If
                If val1.GetType() Is val2.GetType() AndAlso TypeOf val1 Is IComparable Then Return DirectCast(val1, IComparable).CompareTo(val2)
                Try
                    Return Convert.ToDouble(val1).CompareTo(Convert.ToDouble(val2))
                Catch ex As Exception
                    Return String.Compare(val1.ToString(), val2.ToString(), StringComparison.CurrentCulture)
                End Try
            End Function
        End Class

        ''' <summary>Orders rows by their list index.</summary>
        Public Class ListIndexComparer
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Return DirectCast(x, UltraGridRow).ListIndex.CompareTo(DirectCast(y, UltraGridRow).ListIndex)
            End Function
        End Class
    End Class

End Namespace
