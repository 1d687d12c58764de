' Members of UltraGridBand (Infragistics' UltraWinGrid/UltraGridBand*.vb) that its files use but that no file of the code
' base holds: its columns, sorted columns and summaries collections (made on first read, like its Groups), the
' tests on them, the level of the band in the band hierarchy, and UseRowLayout. Written from the callers.
Imports System.ComponentModel
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Columns() As ColumnsCollection
            Get
                If Me._columns Is Nothing Then
                    Me._columns = New ColumnsCollection(Me)
                    AddHandler Me._columns.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._columns
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property SortedColumns() As SortedColumnsCollection
            Get
                If Me._sortedColumns Is Nothing Then
                    Me._sortedColumns = New SortedColumnsCollection(Me)
                    AddHandler Me._sortedColumns.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._sortedColumns
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Summaries() As SummarySettingsCollection
            Get
                If Me._summaries Is Nothing Then
                    Me._summaries = New SummarySettingsCollection(Me)
                    AddHandler Me._summaries.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._summaries
            End Get
        End Property

        Friend ReadOnly Property HasSortedColumns() As Boolean
            Get
                Return Me._sortedColumns IsNot Nothing AndAlso Me._sortedColumns.Count > 0
            End Get
        End Property

        ''' <summary>True when any of the sorted columns groups the rows.</summary>
        Friend ReadOnly Property HasGroupBySortColumns() As Boolean
            Get
                If Not Me.HasSortedColumns Then Return False
                For i As Integer = 0 To Me._sortedColumns.Count - 1
                    If Me._sortedColumns(i).IsGroupByColumn Then Return True
                Next
                Return False
            End Get
        End Property

        Friend ReadOnly Property HasSummaries() As Boolean
            Get
                Return Me._summaries IsNot Nothing AndAlso Me._summaries.Count > 0
            End Get
        End Property

        Friend ReadOnly Property HasGroups() As Boolean
            Get
                Return Me._groups IsNot Nothing AndAlso Me._groups.Count > 0
            End Get
        End Property

        ''' <summary>0 for the root band, 1 for its child bands, and so on.</summary>
        Public ReadOnly Property HierarchicalLevel() As Integer
            Get
                Dim level As Integer = 0
                Dim band As UltraGridBand = Me.ParentBand
                While band IsNot Nothing
                    level += 1
                    band = band.ParentBand
                End While
                Return level
            End Get
        End Property

        Public Property UseRowLayout() As Boolean
            Get
                Return Me._useRowLayout
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._useRowLayout Then
                    Me._useRowLayout = value
                    Me.NotifyPropChange(PropertyIds.RowLayoutColumnInfo)
                End If
            End Set
        End Property

        Friend ReadOnly Property UseRowLayoutResolved() As Boolean
            Get
                Return Me._useRowLayout
            End Get
        End Property

        Protected Function ShouldSerializeUseRowLayout() As Boolean
            Return Me._useRowLayout
        End Function

        Public Sub ResetUseRowLayout()
            Me.UseRowLayout = False
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        ''' <summary>The binding manager of the band's list (set when the grid binds to its data source).</summary>
        Friend Property BindingManager() As BindingManagerBase
            Get
                Return Me.m_bindingManager
            End Get
            Set(ByVal value As BindingManagerBase)
                Me.m_bindingManager = value
            End Set
        End Property

        ''' <summary>The list of the band's binding manager, Nothing when it has none.</summary>
        Friend ReadOnly Property List() As IList
            Get
                Dim cm As CurrencyManager = TryCast(Me.m_bindingManager, CurrencyManager)
                Return If(cm Is Nothing, Nothing, cm.List)
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        ''' <summary>The navigation path of the band's list under the grid's data source.</summary>
        Public ReadOnly Property DataMember() As String
            Get
                Return Me._dataMember
            End Get
        End Property

        ''' <summary>Binds the band to the binding manager's list: a column for each of the list's item properties
        ''' (the columns of the same key are kept), each given its property descriptor (which also makes the child
        ''' bands of list properties); the band's key is the list's name.</summary>
        Friend Sub InitListManager(ByVal bindingManager As BindingManagerBase, ByVal dataMember As String, ByVal oldBands As UltraGridBand())
            Me.UnWireDataSource()
            Me.m_bindingManager = bindingManager
            Me._dataMember = dataMember
            If bindingManager Is Nothing Then Return

            If String.IsNullOrEmpty(Me.Key) Then
                Dim cm As CurrencyManager = TryCast(bindingManager, CurrencyManager)
                Dim typed As ITypedList = If(cm Is Nothing, Nothing, TryCast(cm.List, ITypedList))
                Dim name As String = If(typed Is Nothing, Nothing, typed.GetListName(Nothing))
                If String.IsNullOrEmpty(name) AndAlso Not String.IsNullOrEmpty(dataMember) Then name = dataMember.Substring(dataMember.LastIndexOf("."c) + 1)
                If Not String.IsNullOrEmpty(name) Then MyBase.Key = name
            End If

            Dim columns As ColumnsCollection = Me.Columns
            For Each descriptor As PropertyDescriptor In bindingManager.GetItemProperties()
                Dim column As UltraGridColumn
                If columns.Exists(descriptor.Name) Then
                    column = columns(descriptor.Name)
                Else
                    column = New UltraGridColumn(Me, descriptor.Name)
                    columns.InternalAdd(column)
                End If
                column.InitPropertyDescriptor(descriptor, oldBands)
            Next
            ' Headers ordered while the band had fewer columns (a grid drawn before it was bound) are ordered again.
            Me.DirtyOrderedHeaders()

            Me.WireDataSource()
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        Private _orderedColumnHeaders As HeadersCollection
        Private _orderedGroupHeaders As HeadersCollection

        ''' <summary>Orders the headers again when they are next used.</summary>
        Friend Sub DirtyOrderedHeaders()
            Me._orderedColumnHeaders = Nothing
            Me._orderedGroupHeaders = Nothing
        End Sub

        Private Shared Function OrderHeaders(ByVal headers As List(Of HeaderBase)) As HeadersCollection
            ' By visible position where one is set, else by their place in the collection (stable).
            Dim keyed As New List(Of KeyValuePair(Of Integer, HeaderBase))()
            For i As Integer = 0 To headers.Count - 1
                Dim pos As Integer = headers(i).SerializedVisiblePosition
                keyed.Add(New KeyValuePair(Of Integer, HeaderBase)(If(pos >= 0, pos, i), headers(i)))
            Next
            Dim sorted As KeyValuePair(Of Integer, HeaderBase)() = keyed.ToArray()
            Utilities.SortMerge(sorted, New HeaderPositionComparer())
            Dim result As New HeadersCollection(sorted.Length)
            For Each pair As KeyValuePair(Of Integer, HeaderBase) In sorted
                result.Add(pair.Value)
            Next
            Return result
        End Function

        Private Class HeaderPositionComparer
            Implements IComparer

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
                Return DirectCast(x, KeyValuePair(Of Integer, HeaderBase)).Key.CompareTo(DirectCast(y, KeyValuePair(Of Integer, HeaderBase)).Key)
            End Function
        End Class

        ''' <summary>The headers of the band's columns, in their visible order.</summary>
        Friend ReadOnly Property OrderedColumnHeaders() As HeadersCollection
            Get
                If Me._orderedColumnHeaders Is Nothing Then
                    Dim list As New List(Of HeaderBase)()
                    For i As Integer = 0 To Me.Columns.Count - 1
                        list.Add(Me.Columns(i).Header)
                    Next
                    Me._orderedColumnHeaders = OrderHeaders(list)
                End If
                Return Me._orderedColumnHeaders
            End Get
        End Property

        ''' <summary>The headers of the band's groups, in their visible order.</summary>
        Friend ReadOnly Property OrderedGroupHeaders() As HeadersCollection
            Get
                If Me._orderedGroupHeaders Is Nothing Then
                    Dim list As New List(Of HeaderBase)()
                    If Me.HasGroups Then
                        For i As Integer = 0 To Me._groups.Count - 1
                            list.Add(Me._groups(i).Header)
                        Next
                    End If
                    Me._orderedGroupHeaders = OrderHeaders(list)
                End If
                Return Me._orderedGroupHeaders
            End Get
        End Property

        ''' <summary>The headers the band shows in a row: its group headers when it shows groups, else its column headers.</summary>
        Friend ReadOnly Property OrderedHeaders() As HeadersCollection
            Get
                Return If(Me.GroupsDisplayed, Me.OrderedGroupHeaders, Me.OrderedColumnHeaders)
            End Get
        End Property

        Friend Sub InitializeOrderedColumns()
            Me._orderedColumnHeaders = Nothing
        End Sub

        Friend Sub InitializeOrderedGroups()
            Me._orderedGroupHeaders = Nothing
        End Sub

        ''' <summary>True when any header of the band may be fixed (the layout uses fixed headers).</summary>
        Friend ReadOnly Property UseFixedHeaders() As Boolean
            Get
                Return Me.Layout IsNot Nothing AndAlso Me.Layout.UseFixedHeaders AndAlso Not Me.UseRowLayoutResolved AndAlso Not Me.CardView
            End Get
        End Property

        Friend Function IsHeaderFixed(ByVal csr As ColScrollRegion, ByVal header As HeaderBase) As Boolean
            Return header IsNot Nothing AndAlso header.FixedResolved
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        ''' <summary>Points the band's override appearances at the layout's appearances collection.</summary>
        Friend Sub InitAppearanceHolders()
            If Me.HasOverride Then Me.overrideObj.InitLayout(Me.Layout)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        ''' <summary>Sorts by the column in the direction (None or Disabled: no longer by it), after the columns sorted
        ''' already, or instead of the non-grouping ones when clearExisting.</summary>
        Friend Sub SetSortedColumn(ByVal column As UltraGridColumn, ByVal sortIndicator As SortIndicator, ByVal clearExisting As Boolean)
            Dim sorted As SortedColumnsCollection = Me.SortedColumns
            If clearExisting Then
                For i As Integer = sorted.Count - 1 To 0 Step -1
                    Dim other As UltraGridColumn = sorted(i)
                    If other IsNot column AndAlso Not other.IsGroupByColumn Then
                        other.InternalSetSortIndicator(SortIndicator.None)
                        sorted.Remove(other)
                    End If
                Next
            End If
            column.InternalSetSortIndicator(sortIndicator)
            If sortIndicator = SortIndicator.Ascending OrElse sortIndicator = SortIndicator.Descending Then
                If Not sorted.Contains(column) Then
                    sorted.Add(column, sortIndicator = SortIndicator.Descending, column.IsGroupByColumn)
                Else
                    sorted.BumpSortVersion()
                End If
            ElseIf sorted.Contains(column) Then
                sorted.Remove(column)
            End If
        End Sub

        Friend Sub SetSortedColumn(ByVal column As UltraGridColumn, ByVal sortIndicator As SortIndicator, ByVal clearExisting As Boolean, ByVal singleSort As Boolean)
            Me.SetSortedColumn(column, sortIndicator, clearExisting OrElse singleSort)
        End Sub

        Public Sub ResetSortedColumns()
            If Me._sortedColumns IsNot Nothing Then
                For i As Integer = 0 To Me._sortedColumns.Count - 1
                    Me._sortedColumns(i).InternalSetSortIndicator(SortIndicator.None)
                Next
                Me._sortedColumns.Clear()
            End If
        End Sub

        Protected Function ShouldSerializeSummaries() As Boolean
            Return Me.HasSummaries
        End Function

        Public Sub ResetSummaries()
            If Me._summaries IsNot Nothing Then Me._summaries.InternalClearAll()
        End Sub

        Protected Function ShouldSerializeHidden() As Boolean
            Return Me._hidden
        End Function

        Protected Function ShouldSerializeCardView() As Boolean
            Return Me._cardView
        End Function

        Public Property SummaryFooterCaption() As String
            Get
                Return Me._summaryFooterCaption
            End Get
            Set(ByVal value As String)
                Me._summaryFooterCaption = value
                Me.NotifyPropChange(PropertyIds.Caption)
            End Set
        End Property

        Protected Function ShouldSerializeSummaryFooterCaption() As Boolean
            Return Me._summaryFooterCaption IsNot Nothing
        End Function

        Public Sub ResetSummaryFooterCaption()
            Me.SummaryFooterCaption = Nothing
        End Sub

        Protected Function ShouldSerializeRowLayouts() As Boolean
            Return Me.rowLayouts IsNot Nothing AndAlso Me.rowLayouts.Count > 0
        End Function

        Public Sub ResetRowLayouts()
            If Me.rowLayouts IsNot Nothing Then Me.rowLayouts = Nothing
        End Sub

        Public Property RowLayoutLabelStyle() As RowLayoutLabelStyle
            Get
                Return Me.m_rowLayoutLabelStyle
            End Get
            Set(ByVal value As RowLayoutLabelStyle)
                If value <> Me.m_rowLayoutLabelStyle Then
                    Me.m_rowLayoutLabelStyle = value
                    Me.DirtyRowLayoutCachedInfo()
                    Me.NotifyPropChange(PropertyIds.LabelPosition)
                End If
            End Set
        End Property

        Protected Function ShouldSerializeRowLayoutLabelStyle() As Boolean
            Return Me.m_rowLayoutLabelStyle <> RowLayoutLabelStyle.Separate
        End Function

        Public Sub ResetRowLayoutLabelStyle()
            Me.RowLayoutLabelStyle = RowLayoutLabelStyle.Separate
        End Sub

        Public Property RowLayoutLabelPosition() As LabelPosition
            Get
                Return Me._rowLayoutLabelPosition
            End Get
            Set(ByVal value As LabelPosition)
                If value <> Me._rowLayoutLabelPosition Then
                    Me._rowLayoutLabelPosition = value
                    Me.DirtyRowLayoutCachedInfo()
                    Me.NotifyPropChange(PropertyIds.LabelPosition)
                End If
            End Set
        End Property

        Friend ReadOnly Property RowLayoutLabelPositionResolved() As LabelPosition
            Get
                Return If(Me._rowLayoutLabelPosition = LabelPosition.Default, LabelPosition.Left, Me._rowLayoutLabelPosition)
            End Get
        End Property

        Protected Function ShouldSerializeRowLayoutLabelPosition() As Boolean
            Return Me._rowLayoutLabelPosition <> LabelPosition.Default
        End Function

        Public Sub ResetRowLayoutLabelPosition()
            Me.RowLayoutLabelPosition = LabelPosition.Default
        End Sub

        ''' <summary>True when the row layout puts the column headers in an area of their own above the cells.</summary>
        Friend ReadOnly Property AreColumnHeadersInSeparateLayoutArea() As Boolean
            Get
                Return Me.UseRowLayoutResolved AndAlso Me.m_rowLayoutLabelStyle = RowLayoutLabelStyle.Separate AndAlso Not Me.CardView
            End Get
        End Property

        ''' <summary>The grid-bag layout manager of the band's cells in row layout mode.</summary>
        Friend ReadOnly Property RowLayoutManager() As GridBagLayoutManager
            Get
                If Me.gridBagRowLayoutManager Is Nothing Then Me.gridBagRowLayoutManager = New GridBagLayoutManager()
                Return Me.gridBagRowLayoutManager
            End Get
        End Property

        ''' <summary>The grid-bag layout manager of the band's headers in row layout mode.</summary>
        Friend ReadOnly Property HeaderLayoutManager() As GridBagLayoutManager
            Get
                If Me.gridBagHeaderLayoutManager Is Nothing Then Me.gridBagHeaderLayoutManager = New GridBagLayoutManager()
                Return Me.gridBagHeaderLayoutManager
            End Get
        End Property

        ''' <summary>Forgets the row layout's cached sizes and item positions (made again when next needed).</summary>
        Friend Sub DirtyRowLayoutCachedInfo()
            Me._layoutItemDimensionsCellArea = Nothing
            Me._layoutItemDimensionsHeaderArea = Nothing
            Me._preferredRowLayoutSize = Size.Empty
            Me._preferredHeaderLayoutSize = Size.Empty
            Me._minimumRowLayoutSize = Size.Empty
            Me._minimumHeaderLayoutSize = Size.Empty
        End Sub

        Friend Function GetFirstVisibleCol(ByVal csr As ColScrollRegion, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim header As HeaderBase = Me.OrderedColumnHeaders.FirstVisibleHeader
            Return If(header Is Nothing, Nothing, header.Column)
        End Function

        Friend Function GetLastVisibleCol(ByVal csr As ColScrollRegion, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim header As HeaderBase = Me.OrderedColumnHeaders.LastVisibleHeader
            Return If(header Is Nothing, Nothing, header.Column)
        End Function

        ''' <summary>The number of child bands (only the visible ones when visibleBandsOnly).</summary>
        Friend Function GetChildBandCount(ByVal visibleBandsOnly As Boolean) As Integer
            If Me.Layout Is Nothing Then Return 0
            Dim n As Integer = 0
            For i As Integer = 0 To Me.Layout.Bands.Count - 1
                Dim band As UltraGridBand = Me.Layout.Bands(i)
                If band.ParentBand Is Me AndAlso (Not visibleBandsOnly OrElse Not band.HiddenResolved) Then n += 1
            Next
            Return n
        End Function

        ''' <summary>The band's list as an IBindingList, Nothing when it is none.</summary>
        Friend ReadOnly Property BindingList() As IBindingList
            Get
                Return TryCast(Me.List, IBindingList)
            End Get
        End Property

        Friend ReadOnly Property IsBoundToIBindingList() As Boolean
            Get
                Return Me.BindingList IsNot Nothing
            End Get
        End Property

        ''' <summary>True when the band's list may not be changed.</summary>
        Friend ReadOnly Property IsBoundListReadOnly() As Boolean
            Get
                Dim list As IList = Me.List
                Return list IsNot Nothing AndAlso list.IsReadOnly
            End Get
        End Property

        ''' <summary>The rows collection of the band under the active row's ancestors (the top level rows for band zero).</summary>
        Friend Function GetCurrentParentRows(ByVal dontSyncRows As Boolean) As RowsCollection
            Return Me.GetCurrentParentRows(dontSyncRows, False)
        End Function

        Friend Function GetCurrentParentRows(ByVal dontSyncRows As Boolean, ByVal createIfNeeded As Boolean) As RowsCollection
            If Me.Layout Is Nothing Then Return Nothing
            If Me.ParentBand Is Nothing Then Return Me.Layout.Rows
            Dim grid As UltraGridBase = Me.Layout.Grid
            Dim row As UltraGridRow = If(grid Is Nothing, Nothing, grid.ActiveRow)
            While row IsNot Nothing AndAlso row.Band IsNot Me.ParentBand
                row = row.ParentRow
            End While
            If row Is Nothing Then Return Nothing
            Return row.ChildBands(Me).Rows
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        ' The row layout's cached item positions and sizes, which the band's files set and read but do not declare.
        Private _layoutItemDimensionsCellArea As GridBagLayoutItemDimensionsCollection = Nothing
        Private _layoutItemDimensionsHeaderArea As GridBagLayoutItemDimensionsCollection = Nothing
        Private _preferredRowLayoutSize As System.Drawing.Size = System.Drawing.Size.Empty
        Private _preferredHeaderLayoutSize As System.Drawing.Size = System.Drawing.Size.Empty
        Private _minimumRowLayoutSize As System.Drawing.Size = System.Drawing.Size.Empty
        Private _minimumHeaderLayoutSize As System.Drawing.Size = System.Drawing.Size.Empty
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        ''' <summary>Called when the band's list changes: the rows are made again from it and redrawn.</summary>
        Private Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
            If Me.Layout Is Nothing Then Return
            If Me.ParentBand Is Nothing Then
                Me.Layout.Rows.DirtyRows()
            End If
            If Me.Layout.RowScrollRegions IsNot Nothing Then Me.Layout.RowScrollRegions.DirtyAllVisibleRows()
            If Me.Layout.Grid IsNot Nothing Then Me.Layout.Grid.DirtyGridElement()
        End Sub

        ''' <summary>Whether rows may be deleted (the resolved AllowDelete).</summary>
        Friend ReadOnly Property AllowDelete() As Boolean
            Get
                Return Me.AllowDeleteResolved <> DefaultableBoolean.False
            End Get
        End Property

        Friend ReadOnly Property InternalSortedColumns() As SortedColumnsCollection
            Get
                Return Me._sortedColumns
            End Get
        End Property

        ''' <summary>The band's visible columns in their visible order.</summary>
        Friend Function GetLayoutVisibleColumns() As UltraGridColumn()
            Dim list As New List(Of UltraGridColumn)()
            Dim headers As HeadersCollection = Me.OrderedColumnHeaders
            For i As Integer = 0 To headers.Count - 1
                If Not headers(i).Hidden Then list.Add(headers(i).Column)
            Next
            Return list.ToArray()
        End Function

        Friend Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridColumn
            Dim columns As UltraGridColumn() = Me.GetLayoutVisibleColumns()
            If columns.Length = 0 Then Return Nothing
            Dim index As Integer = Array.IndexOf(columns, column)
            Select Case navType
                Case NavigateType.First
                    Return columns(0)
                Case NavigateType.Last
                    Return columns(columns.Length - 1)
                Case NavigateType.Next
                    Return If(index >= 0 AndAlso index + 1 < columns.Length, columns(index + 1), Nothing)
                Case NavigateType.Prev
                    Return If(index > 0, columns(index - 1), Nothing)
            End Select
            Return Nothing
        End Function

        Friend Shared Function MapToNavigateType(ByVal relation As VisibleRelation) As NavigateType
            Select Case relation
                Case VisibleRelation.First
                    Return NavigateType.First
                Case VisibleRelation.Last
                    Return NavigateType.Last
                Case VisibleRelation.Next
                    Return NavigateType.Next
                Case Else
                    Return NavigateType.Prev
            End Select
        End Function

        ''' <summary>The column whose value the scroll tip shows (ScrollTipField), Nothing when none.</summary>
        Friend ReadOnly Property ScrollTipCol() As UltraGridColumn
            Get
                Dim field As String = Me.ScrollTipField
                If String.IsNullOrEmpty(field) OrElse Not Me.Columns.Exists(field) Then Return Nothing
                Return Me.Columns(field)
            End Get
        End Property

        Friend ReadOnly Property IsRowSizingFixed() As Boolean
            Get
                Dim sizing As RowSizing = Me.RowSizingResolved
                Return sizing = RowSizing.Fixed OrElse sizing = RowSizing.AutoFixed
            End Get
        End Property

        ''' <summary>The least height a row may be sized to: its cells' minimum height.</summary>
        Friend Function GetMinRowHeight() As Integer
            Return Math.Max(1, Me.MinHeightRequiredByColumns)
        End Function

        ''' <summary>Sizes the row (all the band's rows when rows are sized together).</summary>
        Friend Sub ResizeRow(ByVal row As UltraGridRow, ByVal height As Integer, ByVal byMouse As Boolean)
            row.SetHeight(height, byMouse)
        End Sub

        Private _majorRowHeightVersion As Integer = 0

        Friend Sub BumpMajorRowHeightVersion()
            Me._majorRowHeightVersion += 1
            If Me.Layout IsNot Nothing Then Me.Layout.BumpScrollableRowCountVersion()
        End Sub

        Friend Function GetFixedHeaders_OriginDelta(ByVal csr As ColScrollRegion) As Integer
            Return 0
        End Function

        ''' <summary>Makes each header's visible position its actual place in the order.</summary>
        Friend Sub SetVisiblePositionsToActual()
            Dim headers As HeadersCollection = Me.OrderedColumnHeaders
            For i As Integer = 0 To headers.Count - 1
                headers(i).VisiblePosition = i
            Next
        End Sub

        Friend Sub InternalRefreshSummaries()
            If Me._summaries IsNot Nothing Then Me.NotifyPropChange(PropertyIds.Summaries)
        End Sub

        Friend ReadOnly Property FixedCellSeparatorColorResolved() As Color
            Get
                Return If(Me.Layout Is Nothing, SystemColors.ControlDark, Me.Layout.FixedCellSeparatorColorDefault)
            End Get
        End Property
    End Class

End Namespace
