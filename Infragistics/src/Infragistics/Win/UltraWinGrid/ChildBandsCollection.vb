' Keeps, for one parent row, a child band object for each band in the layout whose parent is that
' row's band, and gives each child band its own lazily created rows collection. Before List, Count
' and the indexers return anything, the collection compares the parent band's ColumnsVersion with
' the version it last synchronized and rebuilds itself if they differ. A rebuild keeps existing
' child band objects for bands still present, which preserves their rows, orders them as in the
' layout, and disposes the rest. Group-by rows are never synchronized here. The remaining members
' walk the child bands in order to find first and last rows, step between bands, and map flat
' scroll and accessibility indices onto per-band ranges.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinGrid
#End Region

Namespace Infragistics.Win.UltraWinGrid


	''' <summary>
	''' Represents the band segment of a row.
	''' </summary>
	'
	Public Class UltraGridChildBand
		Inherits Infragistics.Shared.KeyedSubObjectBase



		''' <summary>
		''' Both the owning collection and the band are required; the child band's key is always
		''' taken from the band.
		''' </summary>
		Friend Sub New(ByVal parentCollection As ChildBandsCollection, ByVal band As UltraGridBand)
            If (parentCollection Is Nothing) Then Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_43"))
            If (band Is Nothing) Then Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_44"))

            Me.parentCollection = parentCollection
            Me._band = band
        End Sub

		''' <summary>
		''' Returns the band object
		''' </summary>
		Public ReadOnly Property Band() As UltraGridBand
			Get
				Return Me._band
			End Get
		End Property

        Public ReadOnly Property ParentRow() As UltraGridRow
            Get
                ' The parent row is not stored on the child band; it is read from the owning
                ' collection.
                Return parentCollection.ParentRow
            End Get
        End Property

        Public ReadOnly Property Index() As Integer
            Get
                ' The index is looked up on each call rather than stored, because synchronization
                ' can move a child band to a new position.
                Return parentCollection.IndexOf(Me)
            End Get
        End Property

        Friend ReadOnly Property HaveRowsBeenInitialized() As Boolean
            Get
                ' True only once the Rows property has created the collection; unlike Rows, this
                ' check never creates it.
                Return Not Nothing Is _rows
            End Get
        End Property

      Friend ReadOnly Property HasRowsBeenAllocated() As Boolean
         Get
            Return Not Nothing Is _rows
         End Get
      End Property

      Friend ReadOnly Property TopLevelRows() As RowsCollection
         Get
            ' Going through Rows, this creates the rows collection if it does not exist yet.
            Return Me.Rows.TopLevelRowsCollection
         End Get
      End Property

        Friend ReadOnly Property IsGroupByChildBand() As Boolean
            Get
                ' A child band directly beneath an ordinary row of another band counts as group-by
                ' whenever its band has group-by sort columns.
                If Me.Band.HasGroupBySortColumns AndAlso _
                    Not Me.ParentRow.Band Is Me.Band Then
                    Return Me.Band.HasGroupBySortColumns
                ElseIf Me.Band.HasGroupBySortColumns AndAlso _
                    TypeOf Me.ParentRow Is UltraGridGroupByRow Then

                    Dim groupByRow As UltraGridGroupByRow = CType(Me.ParentRow, UltraGridGroupByRow)
                    Dim columnIndex As Integer = _
                        groupByRow.Band.SortedColumns.IndexOf(groupByRow.Column)

                    If (columnIndex >= 0) Then
                        Dim nextSortedColumn As UltraGridColumn = Nothing
                        If 1 + columnIndex < groupByRow.Band.SortedColumns.Count Then
                            nextSortedColumn = groupByRow.Band.SortedColumns(1 + columnIndex)
                        End If

                        If (Not nextSortedColumn Is Nothing AndAlso _
                            nextSortedColumn.IsGroupByColumn) Then

                            Return True

                        End If

                    End If

                End If
                Return False
            End Get
        End Property


        Public ReadOnly Property Rows() As RowsCollection
            Get
                ' The field is assigned before the initialize event fires, so a handler that reads
                ' Rows again gets this same collection instead of creating a second one.
                If (Me._rows Is Nothing) Then
                    ' Create a new collection of rows for this band.
                    '
                    Me._rows = New RowsCollection(Me._band, Me.ParentRow)
                    Me._rows.DirtyRows()

                    Me._rows.FireInitializeRowsCollection()
                End If

                Return Me._rows
            End Get
        End Property


        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Key() As String
            Get
                Return Me._band.Key
            End Get
            Set(ByVal Value As String)
                ' The key always mirrors the band key and cannot be set.
                Throw New NotSupportedException(SR.GetString("LER_NotSupportedException_345"))
            End Set
        End Property


        Protected Overrides Sub OnDispose()
            ' Only a rows collection that was actually created is disposed.
            If (Not Me._rows Is Nothing) Then
                Me._rows.Dispose()
            End If

            Me._rows = Nothing

            MyBase.OnDispose()
        End Sub


        Friend Function GetAccessibleChild(ByVal index As Integer) As AccessibleObject

            ' If ParentRow is not expanded, then the ChildBand effectively doesn't exist..
            '
            If Not Me.ParentRow.IsExpanded Then
                Return Nothing
            End If

            ' Accessible children are ordered as an optional card-labels object, then the rows,
            ' then an optional card scrollbar. With labels, 3 rows and a scrollbar, index 0 is the
            ' labels, 1 to 3 are rows 0 to 2, 4 is the scrollbar, and 5 gives Nothing.
            If (Not Me.CardLabelsAccessibilityObject Is Nothing) Then
                If (0 = index) Then
                    Return Me.CardLabelsAccessibilityObject
                Else
                    index -= 1
                End If
            End If

            If (index >= 0 AndAlso index < Me.Rows.Count) Then
                Return Me.Rows(index).AccessibilityObject
            End If

            index -= Me.Rows.Count

            Dim cardScrollbarAccessibilityObject As AccessibleObject = Me.CardScrollbarAccessibilityObject
            If (Not cardScrollbarAccessibilityObject Is Nothing) Then
                If (0 = index) Then
                    Return cardScrollbarAccessibilityObject
                Else
                    index -= 1
                End If
            End If

            Return Nothing
        End Function

        Friend Function GetAccessibleChildCount() As Integer

            ' If ParentRow is not expanded, then the ChildBand effectively doesn't exist..
            '
            If Not Me.ParentRow.IsExpanded Then
                Return 0
            End If

            ' The count follows the same layout as GetAccessibleChild, so the two must change
            ' together.
            Dim count As Integer = Me.Rows.Count
            If (Not Me.CardLabelsAccessibilityObject Is Nothing) Then
                count += 1
            End If

            If (Not Me.CardScrollbarAccessibilityObject Is Nothing) Then
                count += 1
            End If

            Return count

        End Function

        Friend ReadOnly Property CardLabelsAccessibilityObject() As AccessibleObject
            Get
                ' A labels object exists only for a visible card-view band using merged labels; it
                ' is created once and cached.
                If (Me._band.HiddenResolved) Then
                    Return Nothing
                End If

                If (Not Me._band.CardView OrElse CardStyle.MergedLabels <> Me._band.CardSettings.StyleResolved) Then
                    Return Nothing
                End If

                If (Me._cardLabelsAccessibilityObject Is Nothing) Then
                    Me._cardLabelsAccessibilityObject = Me._band.Layout.Grid.CreateAccessibilityInstance(New HeadersCollection.HeadersAccessibleObject(Me))
                End If

                Return Me._cardLabelsAccessibilityObject
            End Get
        End Property
        Friend ReadOnly Property CardScrollbarAccessibilityObject() As AccessibleObject
            Get
                ' If ParentRow is not expanded, then the ChildBand effectively doesn't exist..
                '
                If Not Me.ParentRow.IsExpanded OrElse Not Me._band.CardView Then
                    Return Nothing
                End If

                ' Find the row-col region element that is holding this
                ' band's header elements.
                '
                Dim layout As UltraGridLayout = Me._band.Layout
                Dim intersectionElement As RowColRegionIntersectionUIElement = _
                    TryCast(layout.UIElement.GetDescendant(GetType(RowColRegionIntersectionUIElement), New Object() {layout.ActiveRowScrollRegion, layout.ActiveColScrollRegion}), RowColRegionIntersectionUIElement)

                If (Not intersectionElement Is Nothing) Then

                    For Each childElement As UIElement In intersectionElement.ChildElements
                        Dim cardAreaElement As CardAreaUIElement = TryCast(childElement, CardAreaUIElement)
                        ' A card area matches only if it shows this band for this same parent row,
                        ' so card areas of sibling rows are skipped.
                        If Not cardAreaElement Is Nothing AndAlso cardAreaElement.Band Is Me._band AndAlso Me.ParentRow Is cardAreaElement.Rows.ParentRow Then
                            Return cardAreaElement.ScrollbarAccessibilityObject
                        End If
                    Next childElement
                End If

                Return Nothing
            End Get
        End Property

#Region "Private Members"

		''' <summary>
		''' The band this child band represents; it is set once in the constructor.
		''' </summary>
		Private _band As UltraGridBand
        Private parentCollection As ChildBandsCollection

        ''' <summary>
        ''' Created on first request by CardLabelsAccessibilityObject and kept afterwards.
        ''' </summary>
        Private _cardLabelsAccessibilityObject As AccessibleObject

        ''' <summary>
        ''' Stays Nothing until Rows is first read; HaveRowsBeenInitialized and HasRowsBeenAllocated
        ''' test it.
        ''' </summary>
        Private _rows As RowsCollection = Nothing
#End Region 'Private Members

	End Class

#Region "ChildBandsCollection"

    ''' <summary>
    ''' A collection of <see cref="UltraGridChildBand"/> objects.
    ''' </summary>
    Public Class ChildBandsCollection

        Inherits KeyedSubObjectsCollectionBase

        Friend Sub New(ByVal parentRow As UltraGridRow)
            ' A parent row is required because synchronization reads its band.
            If parentRow Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_45"))
            End If

            Me._parentRow = parentRow
        End Sub 'New

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Read-only to callers; the contents are managed only by synchronization.
                Return True
            End Get
        End Property

        Public ReadOnly Property ParentRow() As UltraGridRow
            Get
                Return _parentRow
            End Get
        End Property

#Region "Private Methods"

        Private Function ExtractChildBand(ByVal list As System.Collections.ArrayList, ByVal endIndex As Integer, ByVal band As UltraGridBand) As UltraGridChildBand
            ' Only the old entries, 0 to endIndex, are searched. A match has its slot set to
            ' Nothing, so it is not disposed afterwards and cannot be matched twice.
            For i As Integer = 0 To endIndex Step 1
                Dim childBand As UltraGridChildBand = CType(list.Item(i), UltraGridChildBand)

                If childBand IsNot Nothing AndAlso Object.ReferenceEquals(childBand.Band, band) Then
                    list(i) = Nothing
                    Return childBand
                End If
            Next i

            Return Nothing
        End Function

        ''' <summary>
        ''' Synchronizes the child bands with the bands of the layout.
        ''' </summary>
        Private Sub SynchronizeChildBands()

            ' Don't sync child bands on groupby rows because in that different logic is used
            '  for populating child bands of group by rows.
            '
            If verifiedBandsVersion = _parentRow.BandInternal.ColumnsVersion OrElse TypeOf _parentRow Is UltraGridGroupByRow Then
                Return
            End If

            Dim parentBand As UltraGridBand = _parentRow.BandInternal
            If parentBand.Layout Is Nothing Then
                Return
            End If

            Dim bands As BandsCollection = parentBand.Layout.Bands
            ' The version is recorded before the list is rebuilt, so the Me.List read below, which
            ' calls this method again, returns at once instead of recursing.
            verifiedBandsVersion = parentBand.ColumnsVersion

            Dim items As System.Collections.ArrayList = Me.List
            Dim i As Integer
            Dim endIndex As Integer = items.Count - 1
            ' The loop starts at index 1, so the first band in the layout is never added as a
            ' child band.
            For i = 1 To bands.Count - 1

                Dim band As UltraGridBand = bands(i)
                If band.ParentBand Is parentBand Then

                    ' If the thing is already in the list, then don't allocate this band again..
                    '
                    Dim childBand As UltraGridChildBand = ExtractChildBand(items, endIndex, band)
                    If childBand Is Nothing Then
                        childBand = New UltraGridChildBand(Me, band)
                    End If

                    ' Kept and new child bands are appended after the old entries. For example,
                    ' old [B2, B3] with layout children B3 and B4 becomes [B2, Nothing, B3, B4],
                    ' and after the cleanup below it is [B3, B4].
                    items.Add(childBand)
                End If
            Next

            Try
                ' Any old entry that was not extracted belongs to a band that is no longer a child
                ' band, so it is disposed.
                For i = 0 To endIndex Step 1
                    If items(i) IsNot Nothing Then
                        CType(items(i), UltraGridChildBand).Dispose()
                    End If
                Next i

            Finally

                ' Wrap in a finally block, since the explicit Dispose could throw an exception.
                items.RemoveRange(0, endIndex + 1)

            End Try

        End Sub 'SynchronizeChildBands

#End Region 'Private Methods

#Region "Base Class Overrides"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Protected Overrides ReadOnly Property List() As System.Collections.ArrayList
            Get
                ' Every read of the list synchronizes first, so derived classes and enumeration
                ' see the current child bands.
                SynchronizeChildBands()
                Return MyBase.List
            End Get
        End Property


        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Synchronizing before counting keeps the count consistent with the indexers.
                SynchronizeChildBands()
                Return MyBase.Count
            End Get
        End Property


        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As UltraGridChildBand
            Get
                SynchronizeChildBands()
                ' An out-of-range index is handled by the base GetItem.
                Return CType(MyBase.GetItem(index), UltraGridChildBand)
            End Get
        End Property

        ' A string based indexer to the ChildBandsCollection


        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraGridChildBand
            Get
                SynchronizeChildBands()
                Return CType(MyBase.GetItem(key), UltraGridChildBand)
            End Get
        End Property


        Default Public Overloads ReadOnly Property Item(ByVal band As UltraGridBand) As UltraGridChildBand
            Get
                SynchronizeChildBands()

                Dim index As Integer
                ' The search is linear and compares bands by reference; it returns Nothing when
                ' the band is not a child band of this row.
                For index = 0 To Me.Count - 1 Step 1
                    If band Is Me.Item(index).Band Then
                        Return Me.Item(index)
                    End If
                Next

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns whether a row has any immediate child rows.
        ''' </summary>
        ''' 
        Friend Function HasChildRowsInternal(ByVal includeRowTypes As IncludeRowTypes) As Boolean
            Dim childBand As UltraGridChildBand
            For Each childBand In Me
                ' Reading Rows creates a rows collection for each child band visited, up to the
                ' first one that has rows.
                If childBand.Rows.GetRowCount(includeRowTypes) > 0 Then
                    Return True
                End If
            Next childBand

            Return False
        End Function

        ''' <summary>
        ''' Returns whether a row has any immediate child rows.
        ''' </summary>
        ''' 
        Public ReadOnly Property HasChildRows() As Boolean
            Get
                Return Me.HasChildRowsInternal(IncludeRowTypes.DataRowsOnly)
            End Get
        End Property

        Friend Sub Refresh(ByVal action As RefreshRow, ByVal refreshDescendantRows As Boolean)
            Dim childBand As UltraGridChildBand
            For Each childBand In Me
                ' Only rows collections that already exist are refreshed, so refreshing does not
                ' create collections that were never needed.
                If childBand.HaveRowsBeenInitialized Then
                    childBand.Rows.Refresh(action, refreshDescendantRows)
                End If
            Next childBand
        End Sub

        ''' <summary>
        ''' Returns the first row in the collection. If the collection is empty returns Nothing
        ''' </summary>
        Public ReadOnly Property FirstRow() As UltraGridRow
            Get
                Return Me.GetFirstRow(False, IncludeRowTypes.DataRowsOnly)
            End Get
        End Property

        ''' <summary>
        ''' Returns the last row in the collection. If the collection is empty returns Nothing
        ''' </summary>
        Public ReadOnly Property LastRow() As UltraGridRow
            Get
                Return Me.GetLastRow(False, IncludeRowTypes.DataRowsOnly)
            End Get
        End Property


        Friend Function GetFirstRow(ByVal excludeCardBands As Boolean, ByVal includeRowTypes As IncludeRowTypes) As UltraGridRow
            Dim bandIndex As Integer

            ' Child bands are taken in order, optionally skipping card-view bands, and the first
            ' band with a row at index 0 supplies it.
            For bandIndex = 0 To Me.Count - 1 Step 1
                If Not excludeCardBands OrElse Not Me.Item(bandIndex).Band.CardView Then
                    Dim rows As RowsCollection = Me.Item(bandIndex).Rows
                    Dim row As UltraGridRow = rows.GetRowAtIndex(0, includeRowTypes)

                    If Not row Is Nothing Then
                        Return row
                    End If
                End If
            Next bandIndex

            Return Nothing
        End Function

        Friend Function GetNextChildBand(ByVal band As UltraGridChildBand, ByVal excludeCardBands As Boolean) As UltraGridChildBand
            ' Scans forward from the position after the given band, skipping card-view bands when
            ' asked, and returns Nothing when no band remains.
            Dim index As Integer = Me.IndexOf(band) + 1

            If index >= 0 AndAlso index < Me.Count Then
                While index < Me.Count
                    If Not excludeCardBands OrElse Not Me.Item(index).Band.CardView Then
                        Return Me.Item(index)
                    End If

                    index += 1
                End While
            End If

            Return Nothing
        End Function
        Friend Function GetPreviousChildBand(ByVal band As UltraGridChildBand, ByVal excludeCardBands As Boolean) As UltraGridChildBand
            ' This mirrors GetNextChildBand but moves backward from the position before the given
            ' band.
            Dim index As Integer = Me.IndexOf(band) - 1

            If index >= 0 Then
                While index >= 0
                    If Not excludeCardBands OrElse Not Me.Item(index).Band.CardView Then
                        Return Me.Item(index)
                    End If

                    index -= 1
                End While
            End If

            Return Nothing
        End Function

        Friend Function GetLastRow(ByVal excludeCardBands As Boolean, ByVal includeRowTypes As IncludeRowTypes) As UltraGridRow
            Dim bandIndex As Integer

            ' Child bands are scanned from last to first, and the row count of the first band with
            ' rows gives the index of its last row.
            For bandIndex = Me.Count - 1 To 0 Step -1
                If Not excludeCardBands OrElse Not Me.Item(bandIndex).Band.CardView Then
                    Dim rows As RowsCollection = Me.Item(bandIndex).Rows
                    Dim rowCount As Integer

                    rowCount = rows.GetRowCount(includeRowTypes)

                    If rowCount > 0 Then
                        Return rows.GetRowAtIndex(rowCount - 1, includeRowTypes)
                    End If
                End If
            Next bandIndex

            Return Nothing
        End Function

        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                ' A small starting capacity is used, since a row usually has few child bands.
                Return 1
            End Get
        End Property


#Region "All"

        Public Overrides Property All() As Object()
            Get
                Return MyBase.All
            End Get
            Set(ByVal Value As Object())
                ' Replacing the whole contents is refused, because the contents come only from
                ' synchronization.
                Throw New NotSupportedException
            End Set
        End Property


#End Region

#Region "Insert and Remove"

        Friend Shadows Function InternalAdd(ByVal ChildBand As UltraGridChildBand) As Integer
            Return MyBase.InternalAdd(ChildBand)
        End Function

        Friend Shadows Sub InternalClear()
            MyBase.InternalClear()
        End Sub

#End Region

#End Region 'Base Class Overrides

#Region "Public Properties"

        Public ReadOnly Property Enumerator() As ChildBandEnumerator
            Get
                ' A new enumerator is created on each read.
                Return New ChildBandEnumerator(Me)
            End Get
        End Property

#End Region 'Public Properties

        Public Overrides ReadOnly Property AllowDuplicateKeys() As Boolean
            Get
                ' Keys are band keys, and duplicates are accepted.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Locates the first row (in a depth first manner) and its corresponding columns in the collection and returns it.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If no row is found, null is returned.</p>
        ''' </remarks>
        ''' <returns>Returns an <see cref="UltraGridRow"/> object or null</returns>
        '''
        Friend Function GetFirstVisibleRow() As UltraGridRow
            Dim index As Integer
            Dim band As UltraGridChildBand
            Dim row As UltraGridRow
            For index = 0 To Me.Count - 1
                band = Me.Item(index)
                ' Hidden bands are skipped, and the first visible row of the first band that has
                ' one is returned.
                If band IsNot Nothing AndAlso Not band.Band.HiddenResolved Then
                    row = band.Rows.GetFirstVisibleRow()
                    If row IsNot Nothing Then
                        Return row
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Locates the last row (in depth first manner ) and its corresponding columns in the collection and returns it.
        ''' </summary>
        ''' <remarks>
        ''' <p class="body">If no row is found, null is returned.</p>
        ''' </remarks>
        ''' <returns>Returns an <see cref="UltraGridRow"/> object or null</returns>
        '''
        Friend Function GetLastVisibleRow() As UltraGridRow
            Dim index As Integer
            Dim band As UltraGridChildBand
            Dim row As UltraGridRow

            ' The scan runs from the last child band backward, skipping hidden bands.
            For index = Me.Count - 1 To 0 Step -1
                band = Me.Item(index)

                If band IsNot Nothing AndAlso Not band.Band.HiddenResolved Then
                    row = band.Rows.GetLastVisibleRow()
                    If row IsNot Nothing Then
                        Return row
                    End If
                End If
            Next

            Return Nothing
        End Function

#Region "Protected Methods"

        Protected Overrides Sub OnDispose()

            ' Each child band is disposed before the base collection disposes itself.
            For i As Integer = 0 To Me.List.Count - 1
                Dim item As UltraGridChildBand = TryCast(Me.List(i), UltraGridChildBand)

                If item IsNot Nothing Then
                    item.Dispose()
                End If
            Next

            MyBase.OnDispose()
        End Sub

#End Region 'Protected Methods

        ' Counts the scrollable rows of the visible child bands.
        '
        Friend ReadOnly Property ScrollCount() As Integer
            Get
                Dim count As Integer = 0

                Dim i As Integer = 0
                Dim c As Integer = Me.Count
                While i < c

                    Dim band As UltraGridChildBand = Me.Item(i)

                    ' Hidden bands add nothing, matching how GetItemAtScrollIndex skips them.
                    If Not band.Band.HiddenResolved Then
                        count += band.Rows.ScrollCount
                    End If

                    i += 1
                End While

                Return count
            End Get
        End Property

        Friend Function GetItemAtScrollIndex(ByVal scrollIndex As Integer) As UltraGridRow
            Dim bandIndex As Integer

            For bandIndex = 0 To Me.Count - 1

                Dim band As UltraGridChildBand = Me.Item(bandIndex)

                If Not band.Band.HiddenResolved Then
                    Dim count As Integer = band.Rows.ScrollCount

                    ' The scroll index is reduced by each visible band's count until it falls
                    ' inside a band. With counts 3 and 5, index 4 becomes 1 in the second band;
                    ' index 8 runs past both bands.
                    If scrollIndex < count Then
                        Return band.Rows.GetRowAtScrollIndex(scrollIndex)

                    Else
                        scrollIndex -= count
                    End If
                End If
            Next bandIndex

            ' An index past every band means the parent row's scroll count no longer matches, so
            ' the parent row is notified before Nothing is returned.
            If Not Me.ParentRow Is Nothing Then
                Me.ParentRow.NotifyScrollCountChanged()
            End If

            Return Nothing
        End Function

        Friend Function GetAccessibleChild(ByVal index As Integer) As AccessibleObject
            For Each childBand As UltraGridChildBand In Me
                Dim bandAccessibleChildCount As Integer = childBand.GetAccessibleChildCount

                ' The flat index is mapped onto each band's accessible children in turn. With band
                ' counts 2 and 4, index 3 becomes index 1 of the second band.
                If index >= 0 AndAlso index < bandAccessibleChildCount Then
                    Return childBand.GetAccessibleChild(index)
                Else
                    index -= bandAccessibleChildCount
                End If

            Next childBand

            Return Nothing
        End Function

        Friend Function GetAccessibleChildCount() As Integer
            Dim result As Integer = 0
            For Each childBand As UltraGridChildBand In Me
                result += childBand.GetAccessibleChildCount
            Next childBand

            Return result
        End Function

        Friend Function Exists(ByVal band As UltraGridBand) As Boolean
            Dim bandCount As Integer = Me.Count
            For index As Integer = 0 To bandCount - 1
                ' Bands are compared by reference.
                If band Is Me.Item(index).Band Then
                    Return True
                End If
            Next index
            Return False
        End Function

#Region "Private Variables"

        Private _parentRow As UltraGridRow

        ''' <summary>
        ''' Starts at -1, the "never synchronized" value, before the first comparison with
        ''' ColumnsVersion.
        ''' </summary>
        Private verifiedBandsVersion As Integer = -1
#End Region 'Private Variables

    End Class 'ChildBandsCollection

#End Region

#Region "ChildBandEnumerator"
    ''' <summary>
    ''' Enumerator for the <see cref="ChildBandsCollection"/>.
    ''' </summary>
    '''
    Public Class ChildBandEnumerator
        Inherits DisposableObjectEnumeratorBase

        ''' <summary>
        ''' Creates a new child bands enumerator object.
        ''' </summary>
        ''' <param name="ChildBands">child bands collection to be wrapped by the enumerator object</param>
        '''
        Public Sub New(ByVal ChildBands As ChildBandsCollection)
            MyBase.New(ChildBands)

        End Sub 'New

        ''' <summary>
        ''' Gets the <see cref="UltraGridChildBand"/> at the current position.
        ''' </summary>
        '''
        Public Shadows ReadOnly Property Current() As UltraGridChildBand
            Get
                ' The base value is cast to UltraGridChildBand, since the wrapped collection holds
                ' child bands.
                Return CType(MyBase.Current, UltraGridChildBand)
            End Get
        End Property


    End Class

#End Region

End Namespace
