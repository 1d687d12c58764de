Imports Infragistics.Win.CalcEngine

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Iterates over grid rows for calc reference range requests. Uses recursion
    ''' to handle multi-level references.
    ''' </summary>
    Friend Class RefRowIterator
        Private band As UltraGridBand = Nothing
        Private tuple As RefTuple = Nothing
        Private childTuple As RefTuple = Nothing
        Private child As RefRowIterator = Nothing
        Private rows As RowsCollection = Nothing
        Private row As UltraGridRow = Nothing
        Private recalcDeferredIterator As Boolean = False
        Private usedInRangeRecalc As Boolean = False
        Private rowIndexType As FormulaRowIndexSource = FormulaRowIndexSource.Default
        Private lowestLevelIterator As RefRowIterator = Nothing
        Private firstTime As Boolean = True
        Private recalcDeferredRowsList As ArrayList = Nothing

        ' Row Indexing feature. Used by GetFirstRow and GetNextRow.
        Private rowIndexInRowsSortedByListIndex As Integer = -1
        Private rowsSortedByListIndex As UltraGridRow() = Nothing

        Private Sub New(band As UltraGridBand, tuple As RefTuple)
            Me.band = band
            Me.tuple = tuple
            Me.rowIndexType = Me.band.FormulaRowIndexSourceResolved
        End Sub

        ''' <summary>
        ''' Creates the next sub-iterator.
        ''' </summary>
        ''' <param name="layout">UltraGridLayout to use to generate the iterator.</param>
        ''' <param name="rp">Tokenized calc reference string.</param>
        ''' <param name="referenceBeingEnumerated">RefCellCollection or RefSummaryValueCollection enumerating the top level iterator.</param>
        ''' <returns>New sub iterator.</returns>
        Friend Shared Function CreateRowIterator(layout As UltraGridLayout,
            rp As RefParser, referenceBeingEnumerated As UltraGridRefBase) As RefRowIterator
            Dim extentBand As UltraGridBand = Nothing

            If TypeOf referenceBeingEnumerated Is SummarySettingsReference Then
                extentBand = DirectCast(referenceBeingEnumerated, SummarySettingsReference).Summary.Band
            ElseIf TypeOf referenceBeingEnumerated Is NestedSummarySettingsReference Then
                extentBand = DirectCast(referenceBeingEnumerated, NestedSummarySettingsReference).Summary.Band
            End If

            ' BR33802
            ' Just identify whether we're dealing with a column reference
            Dim isForColumnRef As Boolean = TypeOf referenceBeingEnumerated Is ColumnReference OrElse TypeOf referenceBeingEnumerated Is NestedColumnReference
            Dim refColumn As UltraGridColumn = Nothing
            If isForColumnRef Then
                refColumn = referenceBeingEnumerated.ColumnContext
            End If

            Dim forceCalculateVirtualRowIndex As Boolean = False

            ' BR35063
            ' When dealing with a column reference whose band uses ListIndex, the rows
            ' being iterated either belong to another band or are the top level rows.
            ' In that case the row indexes are calculated from the rows collection.
            If isForColumnRef AndAlso refColumn IsNot Nothing AndAlso refColumn.Band.FormulaRowIndexSourceResolved = FormulaRowIndexSource.ListIndex Then
                Dim coll As RowsCollection = If(TypeOf referenceBeingEnumerated Is ColumnReference, layout.Rows, DirectCast(referenceBeingEnumerated, NestedColumnReference).Rows)
                If coll IsNot Nothing AndAlso (coll.Band IsNot refColumn.Band OrElse coll.IsTopLevel) Then
                    forceCalculateVirtualRowIndex = True
                End If
            End If

            Dim tupleList As ArrayList = RefUtils.InsertGroupByColumnTuples(layout, rp, extentBand)

            ' With no tuples no iterator is built, and Nothing is returned.
            If tupleList Is Nothing OrElse tupleList.Count = 0 Then
                Return Nothing
            End If

            Dim recalcDeferred As Boolean = referenceBeingEnumerated.RecalcDeferred
            Dim prevBand As UltraGridBand = Nothing
            Dim prevTuple As RefTuple = Nothing
            Dim firstLevelIterator As RefRowIterator = Nothing
            Dim prevLevelIterator As RefRowIterator = Nothing
            Dim foundDataTuple As Boolean = False

            For Each tuple As RefTuple In tupleList
                ' Deferred recalculation holds only while every tuple scope is Any or Index. One
                ' other scope turns it off for the whole chain, since the flag is copied to every
                ' level below.
                recalcDeferred = recalcDeferred AndAlso
                    (tuple.Scope = RefTuple.RefScope.Any OrElse
                    tuple.Scope = RefTuple.RefScope.Index)

                ' A column is looked up only after the first tuple has fixed a band, and never for
                ' summary-value tuples.
                Dim tupleColumn As UltraGridColumn = If(prevBand IsNot Nothing AndAlso tuple.Scope <> RefTuple.RefScope.SummaryValue,
                    RefUtils.GetColumn(prevBand, tuple.Name, False), Nothing)

                Dim levelIterator As RefRowIterator = Nothing

                ' If this tuple refers to a band or is the first tuple for
                ' this iterator, then create a new row iterator for this level
                If prevBand Is Nothing OrElse (tupleColumn IsNot Nothing AndAlso tupleColumn.IsChaptered) Then
                    prevBand = RefUtils.GetBand(layout, prevBand, tuple.Name)
                    prevTuple = tuple
                    foundDataTuple = False

                    ' UWG3118
                    ' Take into account summary values. Even if the band has group-by sort columns,
                    ' the summary values from other bands should be accessible.
                    If Not prevBand.HasGroupBySortColumns Then
                        levelIterator = New RefRowIterator(prevBand, tuple)
                        foundDataTuple = True
                    End If
                Else
                    If Not foundDataTuple Then
                        If tuple.Scope <> RefTuple.RefScope.SummaryValue AndAlso
                            prevBand.NormalizedCalcReferenceName = tuple.Name Then
                            foundDataTuple = True
                            levelIterator = New RefRowIterator(prevBand, tuple)
                        Else
                            ' A group-by column level leaves foundDataTuple False, so the next
                            ' tuple can still open another group-by level or the band's data
                            ' level.
                            If tupleColumn IsNot Nothing AndAlso tupleColumn.IsGroupByColumn Then
                                foundDataTuple = False
                                levelIterator = New RefRowIterator(prevBand, tuple)
                            Else
                                foundDataTuple = True
                                levelIterator = New RefRowIterator(prevBand, prevTuple)
                                levelIterator.childTuple = tuple
                            End If
                        End If
                    Else
                        ' foundDataTuple is only True after a level iterator was created, so
                        ' prevLevelIterator is set here. Further column or summary tuples just
                        ' replace the leaf target of the last level.
                        prevLevelIterator.childTuple = tuple
                    End If
                End If

                If levelIterator IsNot Nothing Then
                    If firstLevelIterator Is Nothing Then
                        firstLevelIterator = levelIterator
                    End If

                    If prevLevelIterator IsNot Nothing Then
                        prevLevelIterator.child = levelIterator
                        ' Linking always overwrites childTuple with the child's tuple, so a
                        ' childTuple set earlier on this level is dropped.
                        prevLevelIterator.childTuple = levelIterator.tuple
                    End If

                    prevLevelIterator = levelIterator
                End If
            Next

            Dim lowestLevelIterator As RefRowIterator = prevLevelIterator
            prevLevelIterator = firstLevelIterator

            While prevLevelIterator IsNot Nothing
                prevLevelIterator.lowestLevelIterator = lowestLevelIterator
                ' BR35063
                ' Pass the flag into the RefRowIterators so we'll indicate whether to verify
                ' a row's matching RowsCollection during enumeration
                prevLevelIterator.usedInRangeRecalc = forceCalculateVirtualRowIndex
                prevLevelIterator.recalcDeferredIterator = recalcDeferred
                prevLevelIterator = prevLevelIterator.child
            End While

            ' Only the top level starts on the layout's root rows. Deeper levels get their rows
            ' from the parent row in MoveNext.
            firstLevelIterator.rows = layout.Rows
            Return firstLevelIterator
        End Function

        Private ReadOnly Property GridLayout As UltraGridLayout
            Get
                Return Me.band.Layout
            End Get
        End Property

        ''' <summary>
        ''' Returns the current row.
        ''' </summary>
        Public ReadOnly Property Current As UltraGridRow
            Get
                ' The deepest level's row is the current one. Upper levels only decide which
                ' collection it comes from.
                If child Is Nothing Then
                    Return Me.row
                End If

                Return child.Current
            End Get
        End Property

        ''' <summary>
        ''' Returns the current rows collection. Used for summary value iteration.
        ''' </summary>
        Public ReadOnly Property CurrentRowsCollection As RowsCollection
            Get
                ' For summary iteration this is the leaf's rows collection, giving one summary
                ' value per collection.
                If child Is Nothing Then
                    Return rows
                End If

                Return child.CurrentRowsCollection
            End Get
        End Property

        ''' <summary>
        ''' Locates the first row meeting the row index criterion in rows collection taking into
        ''' consideration group-by rows.
        ''' </summary>
        ''' <returns>First row meeting the row index criterion if any, null otherwise.</returns>
        Private Function GetFirstRow() As UltraGridRow
            Dim tmpRowIndexType As FormulaRowIndexSource = rowIndexType

            ' Row Indexing
            If FormulaRowIndexSource.ListIndex = tmpRowIndexType Then
                ' List-index ordering applies only at the leaf level. Levels with a child fall
                ' through to RowIndex lookup, as do group-by rows collections outside range
                ' recalc.
                If Me.child Is Nothing Then
                    Me.rowsSortedByListIndex = Nothing
                    Me.rowIndexInRowsSortedByListIndex = -1

                    ' In range recalc the flat list of actual rows can reach past this collection.
                    ' If its first row does not descend from this collection, the level yields
                    ' nothing.
                    If Me.usedInRangeRecalc Then
                        Dim firstRow As UltraGridRow = If(Me.rows.UnSortedActualRows.Count > 0, Me.rows.UnSortedActualRows.GetItem(0, True), Nothing)
                        If firstRow Is Nothing OrElse Not firstRow.IsDescendantOf(Me.rows) Then
                            Me.rowsSortedByListIndex = Nothing
                            Return Nothing
                        End If

                        Me.rowsSortedByListIndex = Me.rows.UnSortedActualRows.ToArray(True)
                    ElseIf Not Me.rows.IsGroupByRows Then
                        Me.rowsSortedByListIndex = DirectCast(Me.rows.All, UltraGridRow())

                        ' Rows are walked in list-index order, e.g. rows shown with list indexes
                        ' 5, 2, 9 are returned as 2, 5, 9.
                        Infragistics.Win.Utilities.SortMerge(Me.rowsSortedByListIndex, New RowsCollection.ListIndexComparer())
                    End If

                    If Me.rowsSortedByListIndex IsNot Nothing Then
                        If Me.rowsSortedByListIndex.Length > 0 Then
                            Me.rowIndexInRowsSortedByListIndex = 0
                            Return Me.rowsSortedByListIndex(Me.rowIndexInRowsSortedByListIndex)
                        Else
                            ' An empty array ends the level without falling back to RowIndex
                            ' lookup.
                            Me.rowsSortedByListIndex = Nothing
                            Return Nothing
                        End If
                    End If
                End If

                tmpRowIndexType = FormulaRowIndexSource.RowIndex
            End If

            Return RefUtils.GetRow(Me.rows, 0, tmpRowIndexType)
        End Function

        ''' <summary>
        ''' Locates the next row meeting the row index criterion in rows collection taking into
        ''' consideration group-by rows. This method assumes the current row is not a group-by row.
        ''' </summary>
        ''' <returns>Next row meeting the row index criterion if any, null otherwise.</returns>
        Private Function GetNextRow() As UltraGridRow
            Dim tmpRowIndexType As FormulaRowIndexSource = Me.rowIndexType

            ' Row Indexing
            If FormulaRowIndexSource.ListIndex = tmpRowIndexType Then
                ' Requires a current row. This step advances the cursor built by GetFirstRow; a
                ' group-by row or a level with a child uses calc-index stepping instead.
                If Me.child Is Nothing AndAlso Not Me.row.IsGroupByRow Then
                    Me.rowIndexInRowsSortedByListIndex += 1
                    If Me.rowsSortedByListIndex Is Nothing _
                        OrElse Me.rowIndexInRowsSortedByListIndex >= Me.rowsSortedByListIndex.Length Then
                        Return Nothing
                    End If
                    Return Me.rowsSortedByListIndex(Me.rowIndexInRowsSortedByListIndex)
                End If

                tmpRowIndexType = FormulaRowIndexSource.RowIndex
            End If

            ' Example: a current row with calc index 4 asks for the row with index 5. A negative
            ' index ends the walk.
            Dim nextRowIndex As Integer = RefUtils.GetRowCalcIndex(Me.row, tmpRowIndexType)

            If nextRowIndex < 0 Then
                Return Nothing
            End If

            Return RefUtils.GetRow(Me.rows, nextRowIndex + 1, tmpRowIndexType)
        End Function

        ''' <summary>
        ''' Retrieves the next object in the series.
        ''' </summary>
        ''' <returns>True if there are elements left (and current is set), false otherwise.</returns>
        Public Function MoveNext() As Boolean
            ' Recursively defer to child iterator.
            If child IsNot Nothing AndAlso Not firstTime Then
                If child.MoveNext() Then
                    Return True
                End If
            End If

            While True
                ' init must be read before firstTime is cleared, because it chooses between
                ' first-row and next-row lookups below.
                Dim init As Boolean = firstTime

                firstTime = False

                If recalcDeferredIterator Then
                    ' BR01196
                    ' For the top level deferred iterator, cache the top rows.
                    ' We don't want to cache for the child iterators because
                    ' the rows are dependent on the row that the parent iterator is using.
                    If init Then
                        ' The visible rows are fetched each time a level starts. Child levels
                        ' restart for every parent row, so they fetch again for their new rows
                        ' collection.
                        Me.recalcDeferredRowsList =
                            GridLayout.GetVisibleRowsFromAllScrollRegions(rows, False, False, True)
                    End If

                    Dim count As Integer
                    Dim rowIndex As Integer

                    ' BR02275
                    ' Move to the next row, and for index scopes keep moving until
                    ' the row with the requested index is found.
                    Do
                        If row IsNot Nothing Then
                            ' The next position is one past the current row in the visible list.
                            ' With no current row the walk starts at position 0.
                            rowIndex = 1 + recalcDeferredRowsList.IndexOf(row)
                        Else
                            rowIndex = 0
                        End If

                        count = recalcDeferredRowsList.Count
                        If rowIndex >= 0 AndAlso rowIndex < count Then
                            row = DirectCast(recalcDeferredRowsList(rowIndex), UltraGridRow)
                        Else
                            row = Nothing
                        End If

                        ' For Index scope, visible rows are skipped until one's calc index equals
                        ' ScopeIndex. For example, ScopeIndex 3 over visible calc indexes 0, 1, 3
                        ' lands on the third row. Other scopes take each visible row in turn.
                        If row Is Nothing OrElse tuple.Scope <> RefTuple.RefScope.Index Then
                            Exit Do
                        End If
                    Loop While tuple.ScopeIndex <> RefUtils.GetRowCalcIndex(row)
                Else
                    ' UWG1581
                    ' We always end up using the RefScope.All if it's deferred so just deferring
                    ' to the child iterator here.
                    Dim scope As RefTuple.RefScope = Me.tuple.Scope

                    ' A child with All scope makes this level enumerate every row, overriding its
                    ' own Index or Identifier scope.
                    If childTuple IsNot Nothing Then
                        If childTuple.Scope = RefTuple.RefScope.All Then
                            scope = RefTuple.RefScope.All

                            ' OB15358
                            ' When the child tuple is a summary value, we don't expect to return
                            ' rows - we expect to return values instead. Returning rows from the
                            ' parent iterator would end up summarizing the parent row, so after
                            ' the first time we just return false.
                        ElseIf childTuple.Scope = RefTuple.RefScope.SummaryValue Then
                            ' A summary-value childTuple only ever sits on a level with no child
                            ' iterator, because linking a child overwrites childTuple. Such a
                            ' level yields at most once per rows collection: the first call
                            ' returns True whether or not a row was found, and every later call
                            ' ends here.
                            If Not init Then
                                row = Nothing
                                Return False
                            End If
                        End If
                    End If

                    Select Case scope
                        Case RefTuple.RefScope.All, RefTuple.RefScope.Any
                            ' With a summary-value child, True is returned even when no row
                            ' exists. The summary enumerator reads CurrentRowsCollection, which on
                            ' this childless level is this level's own rows, not a row.
                            row = If(init, GetFirstRow(), GetNextRow())
                            ' OB15358
                            If row Is Nothing AndAlso childTuple IsNot Nothing AndAlso childTuple.Scope = RefTuple.RefScope.SummaryValue Then
                                ' Return true here so that the child iterator
                                ' can enumerate the summary values
                                Return True
                            End If

                        Case RefTuple.RefScope.Identifier
                            row = If(init, GetFirstRow(), GetNextRow())
                            Dim nameValueList As RefParser.NameValuePair() = Nothing
                            If row Is Nothing Then
                                Exit Select
                            End If

                            ' UWG1805
                            ' If the row is a group-by row the nameValueList should just contain the tuple.ScopeID.
                            If row.IsGroupByRow Then
                                ' Group-by rows have no cells, so the whole ScopeID is matched as
                                ' the value of the group-by column.
                                nameValueList = New RefParser.NameValuePair() {
                                    New RefParser.NameValuePair(DirectCast(row, UltraGridGroupByRow).Column.FormulaHolder.NormalizedCalcReferenceName, Me.tuple.ScopeID)
                                }
                            Else
                                Dim errorMsg As String = Nothing
                                ' A parse error is raised as UltraCalcException rather than ending
                                ' the walk.
                                nameValueList = RefParser.ParseNameValuePairs(Me.tuple.ScopeID, errorMsg)

                                If errorMsg IsNot Nothing Then
                                    Throw New UltraCalcException(errorMsg)
                                End If
                            End If

                            ' Move forward until a row matches the criteria.
                            While row IsNot Nothing
                                ' match the nameValuePair with values in Cell dictionary
                                If Not RefUtils.DoesRowMatchCriteria(row, nameValueList) Then
                                    ' get the next row
                                    row = GetNextRow()
                                Else
                                    Exit While
                                End If
                            End While

                        Case RefTuple.RefScope.Index
                            ' Index scope yields at most one row: it is looked up only on the
                            ' first call, and later calls end the level.
                            row = If(init, RefUtils.GetRow(Me.rows, tuple.ScopeIndex), Nothing)
                            ' With ListIndex the lookup can return a row from another collection.
                            ' Only a row directly in this collection counts.
                            If Me.rowIndexType = FormulaRowIndexSource.ListIndex AndAlso
                                row IsNot Nothing AndAlso
                                row.ParentCollection IsNot Me.rows Then
                                row = Nothing
                            End If

                        Case Else
                            ' Any other scope, including SummaryValue as a level's own tuple, is
                            ' rejected as an invalid reference.
                            Throw New UltraCalcException(SR.GetString("LER_Calc_InvalidReference_InvalidScope", tuple.ToString()))
                    End Select
                End If

                ' If we have a valid row, and a child iterator, init it with the new rows collection
                If row IsNot Nothing AndAlso child IsNot Nothing Then
                    ' InitRowsCollection also resets the child, so its next MoveNext starts from
                    ' the first row of this row's child band.
                    child.InitRowsCollection(row.ChildBands(child.band).Rows)
                End If

                If row Is Nothing Then
                    Exit While
                End If

                ' A parent row whose child yields nothing is skipped and the loop moves to the
                ' next parent row, so only parents with matching descendants are returned.
                If child Is Nothing OrElse child.MoveNext() Then
                    Exit While
                End If
            End While

            Return (row IsNot Nothing)
        End Function

        ''' <summary>
        ''' Resets the iterator.
        ''' </summary>
        Public Sub Reset()
            ' Child levels need no reset here. With firstTime set, the next MoveNext skips the
            ' child and re-initializes it from the first parent row. The list-index array and the
            ' visible rows list are rebuilt then as well.
            row = Nothing
            firstTime = True
        End Sub

        Private Sub InitRowsCollection(rows As RowsCollection)
            Me.rows = rows
            Me.Reset()
        End Sub
    End Class

    ''' <summary>
    ''' Holds reference to the object implementing ICollection interface that
    ''' returns UltraCalcReference for each cell.
    ''' </summary>
    Friend Class RefCellCollection
        Implements IUltraCalcReferenceCollection, System.Collections.IEnumerable

        ''' <summary>
        ''' Column for this reference.
        ''' </summary>
        Private column As UltraGridColumn = Nothing
        ''' <summary>
        ''' Scope of the reference.
        ''' </summary>
        Private scopeRP As RefParser = Nothing
        ''' <summary>
        ''' Reference that the current reference collection is for.
        ''' </summary>
        Private referenceBeingEnumerated As UltraGridRefBase = Nothing

        ''' <summary>
        ''' Creates a collection of UltraCalcReference objects based on scope and calc ref.
        ''' </summary>
        ''' <param name="referenceBeingEnumerated">Reference that the current reference collection is for.</param>
        ''' <param name="column">Column to build the collection from.</param>
        ''' <param name="scopeRP">Tokenized reference string limiting the columns.</param>
        Public Sub New(referenceBeingEnumerated As UltraGridRefBase,
            column As UltraGridColumn, scopeRP As RefParser)
            Me.referenceBeingEnumerated = referenceBeingEnumerated
            Me.column = column
            Me.scopeRP = scopeRP
        End Sub

#Region "RefCellCollection Enumeration"

        ''' <summary>
        ''' Returns an <see cref="IEnumerator"/> to use to locate the cell references.
        ''' </summary>
        ''' <returns>An IEnumerator instance.</returns>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New RefCellCollectionEnumerator(Me)
        End Function

        ''' <summary>
        ''' For the given column, enumerates valid rows.
        ''' </summary>
        Private Class RefCellCollectionEnumerator
            Implements System.Collections.IEnumerator

            ''' <summary>
            ''' Current cell.
            ''' </summary>
            Private cell As UltraGridCell = Nothing
            ''' <summary>
            ''' Row iterator used to find the rows.
            ''' </summary>
            Private rowIterator As RefRowIterator = Nothing
            ''' <summary>
            ''' Collection that created this instance.
            ''' </summary>
            Private collection As RefCellCollection

            ''' <summary>
            ''' Creates a RefCellCollectionEnumerator.
            ''' </summary>
            ''' <param name="collection">RefCellCollection that created this instance.</param>
            Friend Sub New(collection As RefCellCollection)
                Me.collection = collection
                ' Gather the rows collection
                Me.rowIterator = RefRowIterator.CreateRowIterator(
                    collection.column.Layout, collection.scopeRP, collection.referenceBeingEnumerated)
            End Sub

            ''' <summary>
            ''' Returns the current element in the series
            ''' </summary>
            ''' <returns>Object of type UltraCalcReferenceCell.</returns>
            Public ReadOnly Property Current As Object Implements System.Collections.IEnumerator.Current
                Get
                    ' BR36150
                    ' Current can be called after we exhausted our source rows, in which case we
                    ' should throw an InvalidOperationException
                    If Me.cell Is Nothing Then
                        Throw New System.InvalidOperationException()
                    End If
                    Return RefUtils.GetCellReference(Me.cell)
                End Get
            End Property

            ''' <summary>
            ''' Moves to the next eligible row.
            ''' </summary>
            ''' <returns>True if there are still cells left, false otherwise.</returns>
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                If Not Me.rowIterator.MoveNext() Then
                    Return False
                End If

                ' The cell is taken from the deepest level's row, indexed by the referenced
                ' column.
                Me.cell = Me.rowIterator.Current.Cells(Me.collection.column)

                ' For group-by rows, the cells returned by indexer would be null
                ' as group-by rows don't have cells, they have group
                ' by-row-descriptors.
                Return Me.cell IsNot Nothing
            End Function

            ''' <summary>
            ''' Resets the enumerator to the start.
            ''' </summary>
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                Me.cell = Nothing
                Me.rowIterator.Reset()
            End Sub
        End Class
#End Region 'RefCellCollection Enumeration
    End Class

    ''' <summary>
    ''' Holds reference to the object implementing ICollection interface that
    ''' returns UltraCalcReference for each summary.
    ''' </summary>
    Friend Class RefSummaryValueCollection
        Implements IUltraCalcReferenceCollection, System.Collections.IEnumerable

        ''' <summary>
        ''' Reference that the current reference collection is for.
        ''' </summary>
        Private referenceBeingEnumerated As UltraGridRefBase
        ''' <summary>
        ''' Summary settings that the collection is centered on.
        ''' </summary>
        Private settings As SummarySettings = Nothing
        ''' <summary>
        ''' Scope of the reference.
        ''' </summary>
        Private scopeRP As RefParser = Nothing

        ''' <summary>
        ''' Creates a RefSummaryValueCollection.
        ''' </summary>
        ''' <param name="referenceBeingEnumerated">Reference that the current reference collection is for.</param>
        ''' <param name="summarySettings">SummarySettings on which the summary is based on.</param>
        ''' <param name="scopeRP">RefParser containing the scope containing the reference
        ''' to be passed to the collection's Indexer</param>
        Public Sub New(referenceBeingEnumerated As UltraGridRefBase, summarySettings As SummarySettings, scopeRP As RefParser)
            ' Settings are required because the enumerator takes the layout from them.
            If summarySettings Is Nothing Then
                Throw New ArgumentNullException("summarySettings")
            End If

            Me.settings = summarySettings
            Me.referenceBeingEnumerated = referenceBeingEnumerated
            Me.scopeRP = scopeRP
        End Sub

#Region "RefSummaryValueCollection Enumeration"

        ''' <summary>
        ''' Returns an <see cref="IEnumerator"/> to use to locate the summary value references.
        ''' </summary>
        ''' <returns>An IEnumerator instance.</returns>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New RefSummaryValueCollectionEnumerator(Me)
        End Function

        ''' <summary>
        ''' For the given summary, enumerates valid rows collections.
        ''' </summary>
        Private Class RefSummaryValueCollectionEnumerator
            Implements System.Collections.IEnumerator

            ''' <summary>
            ''' RefRowIterator used for rows collection iteration.
            ''' </summary>
            Private rowIterator As RefRowIterator

            ''' <summary>
            ''' RefSummaryValueCollection that created this instance.
            ''' </summary>
            Private collection As RefSummaryValueCollection

            ''' <summary>
            ''' Creates a RefSummaryValueCollectionEnumerator.
            ''' </summary>
            ''' <param name="collection">RefSummaryValueCollection that created this instance.</param>
            Friend Sub New(collection As RefSummaryValueCollection)
                Me.collection = collection
                ' Gather the rows collection
                Me.rowIterator = RefRowIterator.CreateRowIterator(
                    collection.settings.Layout, collection.scopeRP, collection.referenceBeingEnumerated)
            End Sub

            ''' <summary>
            ''' Returns the current element in the series
            ''' </summary>
            ''' <returns>Object of type UltraCalcReferenceSummary.</returns>
            Public ReadOnly Property Current As Object Implements System.Collections.IEnumerator.Current
                Get
                    ' A new reference is built from the deepest level's current rows collection on
                    ' every read.
                    Return RefUtils.GetSummaryValueReference(Me.rowIterator.CurrentRowsCollection, Me.collection.settings)
                End Get
            End Property

            ''' <summary>
            ''' Moves to the next eligible row.
            ''' </summary>
            ''' <returns>True if there are still rows left, false otherwise.</returns>
            Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
                Return Me.rowIterator.MoveNext()
            End Function

            ''' <summary>
            ''' Resets the enumerator to the start.
            ''' </summary>
            Public Sub Reset() Implements System.Collections.IEnumerator.Reset
                Me.rowIterator.Reset()
            End Sub
        End Class
#End Region 'RefSummaryValueCollection Enumeration
    End Class

End Namespace
