Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Collection that contains <see cref="UltraGridCell"/> objects.
    ''' </summary>
    ''' <related type="Topic" href="HowToUseUltraWinGrid.htm">How do I use the UltraWinGrid to...</related>
    ''' <related type="Topic" href="KeyMembersofthe.htm">What objects make up the UltraWinGrid</related>
    Public Class CellsCollection
        Inherits KeyedSubObjectsCollectionBase

        ' ctor
        Public Sub New(ByVal row As UltraGridRow)
            ' This collection starts with no cell slots.
            Me.ownerRow = row
            ' The value -1 records that the list has never been synchronized with the band's
            ' columns; the first synchronizing access compares it with the band's ColumnsVersion.
            Me.columnsCollectionVersion = -1
        End Sub

        ' accessors
        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                ' Cells are added and removed only by following the band's columns, never by
                ' callers.
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Gets the ultra grid row that the collection belongs to.
        ''' </summary>
        Friend ReadOnly Property Row() As UltraGridRow
            Get
                Return Me.ownerRow
            End Get
        End Property


        ''' <summary>
        ''' Returns the  <see cref="UltraGridCell"/>  at the specified index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
            Get
                ' Synchronizing first keeps list positions equal to column indexes before any
                ' lookup.
                Me.SynchronizeWithColumnsColection()
                Return CType(Me.GetItem(index), UltraGridCell)
            End Get
        End Property

        ''' <summary>
        ''' Returns the  <see cref="UltraGridCell"/>  with the specified key.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
            Get
                Me.SynchronizeWithColumnsColection()

                Return CType(Me.GetItem(key), UltraGridCell)
            End Get
        End Property

        Friend Sub ResetOriginalValues()
            Dim i As Integer
            ' This reads the raw list without synchronizing, so only cells already allocated are
            ' reset and none are created.
            For i = 0 To Me.List.Count - 1
                Dim cell As UltraGridCell = CType(Me.List(i), UltraGridCell)
                If Not cell Is Nothing Then
                    cell.ResetOriginalValue()
                End If
            Next i
        End Sub


        ''' <summary>
        ''' Returns the  <see cref="UltraGridCell"/>  for the specified column. This property does not create the cell, just returns it if it exists
        ''' </summary>
        ''' <param name="column">The  <see cref="UltraGridColumn"/>  for the cell.</param>
        Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As UltraGridCell
            Get
                Me.SynchronizeWithColumnsColection()

                Return CType(Me.GetItem(column.Index), UltraGridCell)
            End Get
        End Property

        ''' <summary>
        ''' Returns true of the specified cell has been allocated. 
        ''' </summary>
        Public Function HasCell(ByVal index As Integer) As Boolean
            Me.SynchronizeWithColumnsColection()

            ' An unknown key gives an index of -1 from IndexOf, and the list indexer rejects a
            ' negative index.
            If index < 0 Then
                Return False
            End If

            Return Not (Nothing Is Me.List(index))
        End Function

        ''' <summary>
        ''' Returns true of the specified cell has been allocated. 
        ''' </summary>
        Public Function HasCell(ByVal key As String) As Boolean
            Return Me.HasCell(Me.Row.Band.Columns.IndexOf(key))
        End Function

        ''' <summary>
        ''' Returns true of the cell for the specified column has been allocated. 
        ''' </summary>
        Public Function HasCell(ByVal column As UltraGridColumn) As Boolean
            Dim index As Integer = column.Index

            Return Me.HasCell(index)
        End Function

        ''' <summary>
        ''' Returns the index of the  <see cref="UltraGridCell"/>  with the specified key.
        ''' </summary>
        ''' <returns>The index of the  <see cref="UltraGridCell"/>  in the collection, or -1 if the item isn't found.</returns>
        Public Overrides Function IndexOf(ByVal key As String) As Integer
            Return Me.Row.Band.Columns.IndexOf(key)
        End Function

        ' Support Keyed API set
        Protected Overrides Function GetItem(ByVal key As String) As IKeyedSubObject
            Dim column As UltraGridColumn = Me.Row.Band.Columns(key)

            Return Me.Item(column)
        End Function

        ''' <summary>
        ''' When a slot is empty, the cell is created for that column, hooked for property change
        ''' notifications and stored, so later calls return the same instance.
        ''' </summary>
        Public Overrides Function GetItem(ByVal index As Integer) As Object
            Dim cell As UltraGridCell = CType(Me.List(index), UltraGridCell)

            If Nothing Is cell Then
                cell = Me.Row.CreateCell(Me.Row.BandInternal.Columns(index))

                AddHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler

                Me.List(index) = cell
            End If

            Return cell
        End Function

        Private Sub InternalRemove(ByVal index As Integer)
            Dim cellList As System.Collections.ArrayList = Me.List

            Dim cell As UltraGridCell = CType(cellList(index), UltraGridCell)

            If Not cell Is Nothing Then
                ' The cell is told of its removal before its slot is taken out.
                CType(cell, IKeyedSubObject).OnRemovedFromCollection(Me)
            End If

            cellList.RemoveAt(index)
        End Sub

        Private Sub InternalClear()
            Dim cellList As ArrayList = Me.List

            Dim i As Integer
            For i = 0 To cellList.Count - 1
                Dim cell As UltraGridCell = CType(cellList(i), UltraGridCell)

                If Not cell Is Nothing Then
                    CType(cell, IKeyedSubObject).OnRemovedFromCollection(Me)
                End If
            Next i

            cellList.Clear()
        End Sub

        Private Sub SynchronizeWithColumnsColection()
            Dim band As UltraGridBand = Me.Row.BandInternal
            ' Synchronization is skipped while the band's columns version is unchanged since the
            ' last pass.
            If band.ColumnsVersion = Me.columnsCollectionVersion Then
                Return
            End If

            Dim columns As ColumnsCollection = band.Columns
            Dim numColumns As Integer = columns.Count

            ' if there are no columns then just clear the collection and return
            ' 
            If numColumns = 0 Then
                ' The version is stored before clearing so an empty band is not re-processed on
                ' each access.
                Me.columnsCollectionVersion = band.ColumnsVersion

                Me.InternalClear()
                Return
            End If

            Dim cellList As ArrayList = Me.List

            ' increase the capacity if need be
            ' 
            If cellList.Count < numColumns Then
                ' Capacity is raised once to the column count to avoid repeated growth while slots
                ' are inserted below.
                cellList.Capacity = numColumns
            End If

            ' First pass: 
            ' 
            '    - remove any non-null slots whose indexes
            '      disagree with their position in the array
            ' 
            Dim i As Integer = 0
            Do While i < cellList.Count
                If Not (cellList(i) Is Nothing) Then
                    ' Each allocated cell must sit at its column's index. A negative index means
                    ' its column is gone, so the slot is removed and the loop stays on that
                    ' position.
                    Dim index As Integer = CType(cellList(i), UltraGridCell).Column.Index
                    If index < 0 Then
                        Me.InternalRemove(i)
                        i = i - 1
                    Else
                        If index < i Then
                            ' When a cell's column index is below its position, the slot before it
                            ' is removed. The loop steps back two so the same cell is checked
                            ' again at its new position.
                            Me.InternalRemove(i - 1)
                            i = i - 2
                        Else
                            If index > i Then
                                ' make sure there is a null slot available
                                ' 
                                cellList.Insert(i, Nothing)
                            End If
                        End If
                    End If
                End If
                i = i + 1
            Loop

            ' Second pass: 
            ' 
            '    - make sure the array only contains as many
            '      items as there are columns
            ' 
            If numColumns < cellList.Count Then
                ' The list is trimmed or padded with null slots so that Count always equals the
                ' column count afterwards.
                cellList.RemoveRange(numColumns, cellList.Count - numColumns)
            Else
                While numColumns > cellList.Count
                    cellList.Add(Nothing)
                End While
            End If

            Me.columnsCollectionVersion = band.ColumnsVersion
        End Sub

        ''' <summary>
        ''' Returns the initial size a collection can grow to
        ''' </summary>
        Protected Overrides ReadOnly Property InitialCapacity() As Integer
            Get
                Return Me.Row.Band.Columns.Count
            End Get
        End Property

        ''' <summary>
        ''' Returns an array containing all the items in the collection.
        ''' </summary>
        Public Overrides Property All() As Object()
            Get
                Me.SynchronizeWithColumnsColection()

                ' Every slot is read through GetItem, so reading All allocates every cell in the
                ' row.
                Dim objects() As Object = New Object(Me.Count - 1) {}
                Dim i As Integer
                For i = 0 To Me.Count - 1
                    objects(i) = Me.GetItem(i)
                Next i
                Return objects
            End Get

            Set(ByVal value As Object())
                ' The contents follow the band's columns, so the whole array cannot be replaced.
                Throw New NotSupportedException()
            End Set
        End Property

        Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            ' A cell change is wrapped under PropertyIds.Cell for this collection's listeners. It
            ' is then passed to the owning row under PropertyIds.Cells.
            Dim newPropChange As New PropChangeInfo(Me, PropertyIds.Cell, propChange)
            Me.NotifyPropChange(newPropChange)

            If Me.ownerRow IsNot Nothing Then
                Me.ownerRow.InternalNotifyPropChange(PropertyIds.Cells, newPropChange)
            End If
        End Sub

        Public Function GetEnumerator() As CellEnumerator
            ' The collection is synchronized before enumeration so the enumerated slots match the
            ' current columns.
            Me.SynchronizeWithColumnsColection()

            Return New CellEnumerator(Me)
        End Function

        Public Overrides ReadOnly Property Count() As Integer
            Get
                ' Synchronizing makes Count equal the band's column count, including slots whose
                ' cells are not yet created.
                Me.SynchronizeWithColumnsColection()

                Return MyBase.Count
            End Get
        End Property

        ' methods
        Friend Function GetCellIfAllocated(ByVal column As UltraGridColumn) As UltraGridCell
            Me.SynchronizeWithColumnsColection()

            Dim index As Integer = column.Index

            ' A column with a negative index has no slot in this list.
            If index < 0 Then
                Return Nothing
            End If

            ' Unlike Item, this returns Nothing for an empty slot instead of creating the cell.
            Return CType(Me.List(index), UltraGridCell)
        End Function

        ' dispose support
        Protected Overrides Sub OnDispose()
            Dim cellList As ArrayList = Me.List
            Dim i As Integer
            For i = 0 To cellList.Count - 1
                Dim cell As UltraGridCell = TryCast(cellList(i), UltraGridCell)

                If Not cell Is Nothing Then
                    cell.Dispose()
                End If
            Next i

            Me.List.Clear()
            ' The version is moved off its last synchronized value, so the next synchronizing
            ' access rebuilds the now-empty list.
            Me.columnsCollectionVersion -= 1
        End Sub

        Friend Sub RemoveCellsFromSelected(ByVal selectedCells As SelectedCellsCollection)
            If Not selectedCells Is Nothing AndAlso selectedCells.Count > 0 Then
                Dim i As Integer
                ' Only cells already allocated are removed from the selection; empty slots are
                ' skipped and no cells are created.
                For i = 0 To Me.List.Count - 1
                    Dim cell As UltraGridCell = TryCast(Me.List(i), UltraGridCell)
                    If Not cell Is Nothing Then
                        selectedCells.Remove(cell)
                    End If
                Next i
            End If
        End Sub

        ' fields
        Private ownerRow As UltraGridRow
        Private columnsCollectionVersion As Integer

    End Class

    ''' <summary>
    ''' An enumerator for Infragistics.Win.CellsCollection objects. Clients should not
    ''' instantiate this class directly - instead, use the GetEnumerator method of the
    ''' CellsCollection class.
    ''' </summary>
    ''' <seealso cref="CellsCollection.GetEnumerator">
    ''' </seealso>
    Public Class CellEnumerator
        Implements IEnumerator

        ''' <summary>
        ''' Initializes new CellEnumerator object for the and Infragistics.Win.CellsCollection.
        ''' Call the GetEnumerator method of the CellsCollection class instead.
        ''' </summary>
        ''' <param name="cells">The SubObjectsCollection to be enumerated.</param>
        ''' <seealso>
        '''     CellsCollection GetEnumerator
        ''' </seealso>
        Public Sub New(ByVal cells As CellsCollection)
            ' The enumerator wraps the collection's own IEnumerable enumerator. Current casts each
            ' item to UltraGridCell.
            enumerator = CType(cells, IEnumerable).GetEnumerator()
        End Sub

        Public Sub New(ByVal cells As SelectedCellsCollection)
            enumerator = CType(cells, IEnumerable).GetEnumerator()
        End Sub

        ' IEnumerator
        '
        Private Sub IEnumerator_Reset() Implements IEnumerator.Reset
            enumerator.Reset()
        End Sub

        Private Function IEnumerator_MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return enumerator.MoveNext()
        End Function

        Private ReadOnly Property IEnumerator_Current() As Object Implements IEnumerator.Current
            Get
                Return enumerator.Current
            End Get
        End Property

        ' Public Properties
        Public ReadOnly Property Current() As UltraGridCell
            Get
                Return CType(enumerator.Current, UltraGridCell)
            End Get
        End Property

        Public Function MoveNext() As Boolean
            Return CType(Me, IEnumerator).MoveNext()
        End Function

        Private enumerator As IEnumerator = Nothing
    End Class
End Namespace
