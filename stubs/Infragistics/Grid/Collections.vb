' Stand-in for the control vendor's grid collections BandsCollection, ColumnsCollection and SortedColumnsCollection
' (Infragistics.Win.UltraWinGrid), which are not in the code base: the bands of a layout, the columns of a band (by
' index or key), and the columns a band sorts and groups by, in order (the group-by columns first). Written from the
' callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Class BandsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase

        Private ReadOnly _layout As UltraGridLayout

        Public Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._layout
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                Return DirectCast(Me.GetItem(index), UltraGridBand)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraGridBand
            Get
                Return DirectCast(Me.GetItem(key), UltraGridBand)
            End Get
        End Property

        Friend Overloads Function InternalAdd(ByVal band As UltraGridBand) As Integer
            Return MyBase.InternalAdd(band)
        End Function

        ''' <summary>Adds the band of the parent column (band zero when both are Nothing), taking the old band of the
        ''' same parent column key when there is one.</summary>
        Friend Overloads Function InternalAdd(ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn, ByVal oldBands As UltraGridBand()) As UltraGridBand
            Dim band As UltraGridBand = Nothing
            If oldBands IsNot Nothing AndAlso parentColumn IsNot Nothing Then
                For Each old As UltraGridBand In oldBands
                    If old IsNot Nothing AndAlso old.ParentColumn IsNot Nothing AndAlso String.Equals(old.ParentColumn.Key, parentColumn.Key, StringComparison.OrdinalIgnoreCase) Then
                        band = old
                        Exit For
                    End If
                Next
            End If
            If band Is Nothing Then band = New UltraGridBand(Me._layout, parentBand, parentColumn)
            MyBase.InternalAdd(band)
            Return band
        End Function

        ''' <summary>The band whose parent column is the column (the band a chaptered column shows).</summary>
        Friend Function GetChildBand(ByVal parentColumn As UltraGridColumn) As UltraGridBand
            For i As Integer = 0 To Me.Count - 1
                If Me(i).ParentColumn Is parentColumn Then Return Me(i)
            Next
            Return Nothing
        End Function

        ''' <summary>Removes every band but the first, and returns them.</summary>
        Friend Function ClearAllButBandZero() As UltraGridBand()
            Dim removed As New List(Of UltraGridBand)()
            For i As Integer = Me.Count - 1 To 1 Step -1
                removed.Insert(0, Me(i))
                Me.InternalRemove(i)
            Next
            Return removed.ToArray()
        End Function

        Friend Sub DirtyOrigins()
            Me.NotifyPropChange(PropertyIds.Bands)
        End Sub

        Friend Sub ClearDrawCache()
            For i As Integer = 0 To Me.Count - 1
                Me(i).ClearDrawCache()
            Next
        End Sub

        Friend Sub InitAppearanceHolders()
            For i As Integer = 0 To Me.Count - 1
                Me(i).InitAppearanceHolders()
            Next
        End Sub

        ''' <summary>Takes the settings of the source's bands into the bands of the same key.</summary>
        Friend Sub InitializeFrom(ByVal source As BandsCollection, ByVal categories As PropertyCategories)
            For i As Integer = 0 To source.Count - 1
                Dim sourceBand As UltraGridBand = source(i)
                Dim band As UltraGridBand = If(Me.Exists(sourceBand.Key), Me(sourceBand.Key), If(i < Me.Count, Me(i), Nothing))
                If band IsNot Nothing Then band.InitializeFrom(sourceBand, categories)
            Next
        End Sub
    End Class

    ''' <summary>The columns of a band; saved with its band as the columns themselves (each saves its settings).</summary>
    <Serializable()> _
    Public Class ColumnsCollection
        Inherits Infragistics.Shared.KeyedSubObjectsCollectionBase
        Implements System.Runtime.Serialization.ISerializable, System.Runtime.Serialization.IDeserializationCallback

        Private _band As UltraGridBand
        Private _deserializedColumns As UltraGridColumn()

        Public Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        ''' <summary>The columns read back (added once the whole layout is read); they get their band when it is given
        ''' them (InitBand).</summary>
        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            Me._deserializedColumns = DirectCast(info.GetValue("Columns", GetType(UltraGridColumn())), UltraGridColumn())
        End Sub

        Private Sub OnDeserialization(ByVal sender As Object) Implements System.Runtime.Serialization.IDeserializationCallback.OnDeserialization
            If Me._deserializedColumns Is Nothing Then Return
            For Each column As UltraGridColumn In Me._deserializedColumns
                Me.InternalAdd(column)
            Next
            Me._deserializedColumns = Nothing
        End Sub

        Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            Dim columns As New List(Of UltraGridColumn)()
            For i As Integer = 0 To Me.Count - 1
                columns.Add(Me(i))
            Next
            info.AddValue("Columns", columns.ToArray())
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return DirectCast(Me.GetItem(index), UltraGridColumn)
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                Return DirectCast(Me.GetItem(key), UltraGridColumn)
            End Get
        End Property

        ''' <summary>Adds an unbound column with the key.</summary>
        Public Function Add(ByVal key As String) As UltraGridColumn
            Me.ValidateKeyDoesNotExist(key)
            Dim column As New UltraGridColumn(Me._band, key)
            Me.InternalAdd(column)
            Me.NotifyPropChange(PropertyIds.Add)
            Return column
        End Function

        Friend Overloads Function InternalAdd(ByVal column As UltraGridColumn) As Integer
            Return MyBase.InternalAdd(column)
        End Function

        Public Sub Remove(ByVal column As UltraGridColumn)
            Me.InternalRemove(column)
            Me.NotifyPropChange(PropertyIds.Remove)
        End Sub

        ''' <summary>How many columns are bound to a field of the data source (they come first).</summary>
        Public ReadOnly Property BoundColumnsCount() As Integer
            Get
                Dim n As Integer = 0
                For i As Integer = 0 To Me.Count - 1
                    If Me(i).IsBound Then n += 1
                Next
                Return n
            End Get
        End Property

        Friend Sub InitBand(ByVal band As UltraGridBand, ByVal calledFromEndInit As Boolean)
            Me._band = band
            For i As Integer = 0 To Me.Count - 1
                Me(i).InitBand(band, calledFromEndInit)
            Next
        End Sub

        ''' <summary>Removes the columns that are bound to no field.</summary>
        Public Sub ClearUnbound()
            For i As Integer = Me.Count - 1 To 0 Step -1
                If Not Me(i).IsBound Then Me.InternalRemove(i)
            Next
            Me.NotifyPropChange(PropertyIds.ClearUnbound)
        End Sub

        Friend Sub ClearDrawCache()
            For i As Integer = 0 To Me.Count - 1
                Me(i).ClearDrawCache()
            Next
        End Sub

        ''' <summary>True when a column other than the given one is visible.</summary>
        Friend Function AreThereAnyOtherVisibleColumns(ByVal column As UltraGridColumn) As Boolean
            For i As Integer = 0 To Me.Count - 1
                If Me(i) IsNot column AndAlso Not Me(i).Hidden Then Return True
            Next
            Return False
        End Function

        ''' <summary>True when two columns would be saved under the same key.</summary>
        Friend Function HasConflictingColumnIDs() As Boolean
            Dim keys As New Hashtable(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To Me.Count - 1
                Dim key As String = Me(i).Key
                If String.IsNullOrEmpty(key) Then Continue For
                If keys.ContainsKey(key) Then Return True
                keys(key) = True
            Next
            Return False
        End Function

        Friend Sub InitializeFrom(ByVal source As ColumnsCollection, ByVal propCat As PropertyCategories)
            For i As Integer = 0 To source.Count - 1
                Dim sourceColumn As UltraGridColumn = source(i)
                Dim column As UltraGridColumn
                If Not String.IsNullOrEmpty(sourceColumn.Key) AndAlso Me.Exists(sourceColumn.Key) Then
                    column = Me(sourceColumn.Key)
                ElseIf Not sourceColumn.IsBound Then
                    column = Me.Add(sourceColumn.Key)
                Else
                    Continue For
                End If
                column.InitializeFrom(sourceColumn, propCat)
            Next
        End Sub
    End Class

    ''' <summary>The columns a band sorts by; saved as the band's serialized column ids (with their sort direction and
    ''' group-by), matched to the band's columns when loaded.</summary>
    <Serializable()> _
    Public Class SortedColumnsCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase
        Implements System.Runtime.Serialization.ISerializable

        Private _band As UltraGridBand
        Private _sortVersion As Integer
        Private _serializedColumnIDs As ArrayList

        Public Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            Me.InitDuringDeserialization(DirectCast(info.GetValue("SerializedColumnIDs", GetType(SerializedColumnID())), SerializedColumnID()))
        End Sub

        Private Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            Dim ids As New List(Of SerializedColumnID)()
            For i As Integer = 0 To Me.Count - 1
                ids.Add(Me._band.GetSerializedColumnId(Me(i)))
            Next
            info.AddValue("SerializedColumnIDs", ids.ToArray())
        End Sub

        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Return DirectCast(Me.GetItem(index), UltraGridColumn)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                Dim i As Integer = Me.IndexOf(key)
                Return If(i < 0, Nothing, Me(i))
            End Get
        End Property

        ''' <summary>Incremented each time the sort changes.</summary>
        Friend ReadOnly Property SortVersion() As Integer
            Get
                Return Me._sortVersion
            End Get
        End Property

        Friend Sub BumpSortVersion()
            Me._sortVersion += 1
            Me.NotifyPropChange(PropertyIds.SortIndicator)
        End Sub

        Friend Sub OnSortChanged()
            Me.BumpSortVersion()
        End Sub

        Public Overloads Function IndexOf(ByVal key As String) As Integer
            For i As Integer = 0 To Me.Count - 1
                If String.Equals(Me(i).Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function Exists(ByVal key As String) As Boolean
            Return Me.IndexOf(key) >= 0
        End Function

        ''' <summary>Sorts by the column (after the columns sorted already, or only by it when not appending).</summary>
        Public Function Add(ByVal column As UltraGridColumn, ByVal descending As Boolean) As Integer
            Return Me.Add(column, descending, False)
        End Function

        ''' <summary>Sorts by the column; a group-by column goes after the other group-by columns.</summary>
        Public Function Add(ByVal column As UltraGridColumn, ByVal descending As Boolean, ByVal groupBy As Boolean) As Integer
            If Me.Contains(column) Then Me.InternalRemove(column)
            Dim index As Integer = If(groupBy, Me.LastGroupByColIndex + 1, Me.Count)
            Me.InternalInsert(index, column)
            column.InternalSetIsGroupByColumn(groupBy)
            column.InternalSetSortIndicator(If(descending, SortIndicator.Descending, SortIndicator.Ascending))
            Me.BumpSortVersion()
            Return index
        End Function

        Public Sub Remove(ByVal column As UltraGridColumn)
            If Not Me.Contains(column) Then Return
            Me.InternalRemove(column)
            Me.BumpSortVersion()
        End Sub

        Public Sub Clear()
            Me.InternalClear()
            Me.BumpSortVersion()
        End Sub

        ''' <summary>The index of the last group-by column, -1 when none groups.</summary>
        Friend ReadOnly Property LastGroupByColIndex() As Integer
            Get
                Dim last As Integer = -1
                For i As Integer = 0 To Me.Count - 1
                    If Me(i).IsGroupByColumn Then last = i
                Next
                Return last
            End Get
        End Property

        Friend ReadOnly Property LastGroupByColumn() As UltraGridColumn
            Get
                Dim i As Integer = Me.LastGroupByColIndex
                Return If(i < 0, Nothing, Me(i))
            End Get
        End Property

        Friend Sub ClearGroupByColumns()
            For i As Integer = Me.Count - 1 To 0 Step -1
                If Me(i).IsGroupByColumn Then
                    Me(i).InternalSetIsGroupByColumn(False)
                    Me.InternalRemove(i)
                End If
            Next
            Me.BumpSortVersion()
        End Sub

        ''' <summary>True when the sort was loaded as column keys not yet matched to columns.</summary>
        Friend ReadOnly Property HasSerializedColumnIDs() As Boolean
            Get
                Return Me._serializedColumnIDs IsNot Nothing AndAlso Me._serializedColumnIDs.Count > 0
            End Get
        End Property

        ''' <summary>Keeps the loaded ids; the list is wrapped, not copied, as the formatter fills in its items after this.</summary>
        Friend Sub InitDuringDeserialization(ByVal columnKeys As IList)
            Me._serializedColumnIDs = ArrayList.Adapter(columnKeys)
        End Sub

        ''' <summary>Matches loaded column ids (or keys) to the band's columns, a serialized id setting its column's sort
        ''' indicator and group-by, and drops columns no longer in the band.</summary>
        Friend Sub VerifyColumns()
            If Me._band Is Nothing Then Return
            If Me._serializedColumnIDs IsNot Nothing Then
                For Each key As Object In Me._serializedColumnIDs
                    Dim id As SerializedColumnID = TryCast(key, SerializedColumnID)
                    Dim k As String = Convert.ToString(key)
                    Dim column As UltraGridColumn = If(id IsNot Nothing, Me._band.GetMatchingColumn(id), If(Me._band.Columns.Exists(k), Me._band.Columns(k), Nothing))
                    If column Is Nothing OrElse Me.Contains(column) Then Continue For
                    Me.InternalAdd(column)
                    If id Is Nothing Then Continue For
                    column.InternalSetIsGroupByColumn(id.IsGroupByColumn)
                    column.InternalSetSortIndicator(id.SortIndicator)
                Next
                Me._serializedColumnIDs = Nothing
            End If
            For i As Integer = Me.Count - 1 To 0 Step -1
                If Not Me._band.Columns.Contains(Me(i)) Then Me.InternalRemove(i)
            Next
        End Sub

        Friend Sub InitBand(ByVal band As UltraGridBand)
            Me._band = band
        End Sub

        Friend Sub InitializeFrom(ByVal source As SortedColumnsCollection, ByVal categories As PropertyCategories)
            Me.InitializeFrom(source)
        End Sub

        Friend Sub InitializeFrom(ByVal source As SortedColumnsCollection)
            Me.InternalClear()
            For i As Integer = 0 To source.Count - 1
                Dim key As String = source(i).Key
                If Me._band IsNot Nothing AndAlso Me._band.Columns.Exists(key) Then Me.InternalAdd(Me._band.Columns(key))
            Next
            If source._serializedColumnIDs IsNot Nothing Then Me._serializedColumnIDs = New ArrayList(source._serializedColumnIDs)
            ' A loaded layout's sort is its column keys: they are matched to the band's columns now (nothing else matches
            ' them until the band's columns change).
            Me.VerifyColumns()
            Me.BumpSortVersion()
        End Sub
    End Class

End Namespace
