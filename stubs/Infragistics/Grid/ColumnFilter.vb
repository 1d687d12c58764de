' Stand-in for the control vendor's ColumnFilter and ColumnFiltersCollection (Infragistics.Win.UltraWinGrid), which
' are not in the code base: the filter conditions of a column, joined by And or Or, and the filters of a band's
' (or a rows collection's) columns. A row passes a column filter with no conditions; otherwise it passes when all
' (And) or any (Or) of the conditions' MeetsCriteria hold. Written from the callers in Infragistics' UltraWinGrid folder.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    <Serializable()> _
    Public Class ColumnFilter
        Inherits Infragistics.Shared.SubObjectBase
        Implements ICloneable

        Private _column As UltraGridColumn
        Private _filterConditions As FilterConditionsCollection
        Private _logicalOperator As FilterLogicalOperator = FilterLogicalOperator.And

        Friend filterOperandModifiedSinceLastApply As Boolean
        Friend filterOperatorModifiedSinceLastApply As Boolean
        Friend filterRowOperandValue As Object
        Friend filterRowOperatorValue As Object

        Public Sub New(ByVal column As UltraGridColumn)
            Me._column = column
        End Sub

        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property

        Public ReadOnly Property FilterConditions() As FilterConditionsCollection
            Get
                If Me._filterConditions Is Nothing Then
                    Me._filterConditions = New FilterConditionsCollection(Me)
                    AddHandler Me._filterConditions.SubObjectPropChanged, AddressOf Me.OnFilterConditionsChanged
                End If
                Return Me._filterConditions
            End Get
        End Property

        Public ReadOnly Property HasFilterConditions() As Boolean
            Get
                Return Me._filterConditions IsNot Nothing AndAlso Me._filterConditions.Count > 0
            End Get
        End Property

        Public Property LogicalOperator() As FilterLogicalOperator
            Get
                Return Me._logicalOperator
            End Get
            Set(ByVal value As FilterLogicalOperator)
                If value <> Me._logicalOperator Then
                    Me._logicalOperator = value
                    Me.NotifyPropChange(PropertyIds.ColumnFilters)
                End If
            End Set
        End Property

        Private Sub OnFilterConditionsChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.FilterConditions, propChange)
        End Sub

        Public Sub ClearFilterConditions()
            If Me._filterConditions IsNot Nothing Then Me._filterConditions.Clear()
        End Sub

        ''' <summary>True when the row passes this filter.</summary>
        Public Function DoesRowPassFilter(ByVal row As UltraGridRow) As Boolean
            If Not Me.HasFilterConditions Then Return True
            Dim isAnd As Boolean = Me._logicalOperator = FilterLogicalOperator.And
            For i As Integer = 0 To Me._filterConditions.Count - 1
                Dim meets As Boolean = Me._filterConditions(i).MeetsCriteria(row)
                If isAnd AndAlso Not meets Then Return False
                If Not isAnd AndAlso meets Then Return True
            Next
            Return isAnd
        End Function

        Friend Shared Function GetLogicalOperatorText(ByVal logicalOperator As FilterLogicalOperator) As String
            Return If(logicalOperator = FilterLogicalOperator.Or, SR.GetString("FilterLogicalOperator_Or"), SR.GetString("FilterLogicalOperator_And"))
        End Function

        Friend Sub InitializeFrom(ByVal source As ColumnFilter)
            Me._logicalOperator = source._logicalOperator
            If source.HasFilterConditions Then
                Me.FilterConditions.InitializeFrom(source._filterConditions)
            ElseIf Me._filterConditions IsNot Nothing Then
                Me._filterConditions.Clear()
            End If
        End Sub

        Public Function Clone() As ColumnFilter
            Dim copy As New ColumnFilter(Me._column)
            copy.InitializeFrom(Me)
            Return copy
        End Function

        Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
            Return Me.Clone()
        End Function

        Friend Function ShouldSerialize() As Boolean
            Return Me.HasFilterConditions
        End Function

        Public Overrides Function ToString() As String
            If Not Me.HasFilterConditions Then Return String.Empty
            Dim sb As New System.Text.StringBuilder()
            For i As Integer = 0 To Me._filterConditions.Count - 1
                If i > 0 Then sb.Append(" ").Append(GetLogicalOperatorText(Me._logicalOperator)).Append(" ")
                Me._filterConditions(i).ToString(sb, i = 0)
            Next
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>The column filters of a band, one for each column, made on first use.</summary>
    Public Class ColumnFiltersCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Private ReadOnly _owner As Object
        Private ReadOnly _filters As New Dictionary(Of UltraGridColumn, ColumnFilter)()
        Private _logicalOperator As FilterLogicalOperator = FilterLogicalOperator.And

        Public Sub New(ByVal owner As Object)
            Me._owner = owner
        End Sub

        Private ReadOnly Property Band() As UltraGridBand
            Get
                If TypeOf Me._owner Is UltraGridBand Then Return DirectCast(Me._owner, UltraGridBand)
                If TypeOf Me._owner Is RowsCollection Then Return DirectCast(Me._owner, RowsCollection).Band
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Count() As Integer
            Get
                Dim band As UltraGridBand = Me.Band
                Return If(band Is Nothing, 0, band.Columns.Count)
            End Get
        End Property

        ''' <summary>The filter of the column (made when first asked for).</summary>
        Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As ColumnFilter
            Get
                Dim filter As ColumnFilter = Nothing
                If Not Me._filters.TryGetValue(column, filter) Then
                    filter = New ColumnFilter(column)
                    Me._filters(column) = filter
                    AddHandler filter.SubObjectPropChanged, AddressOf Me.OnFilterChanged
                End If
                Return filter
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As ColumnFilter
            Get
                Return Me.Item(Me.Band.Columns(index))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As String) As ColumnFilter
            Get
                Return Me.Item(Me.Band.Columns(key))
            End Get
        End Property

        Public Property LogicalOperator() As FilterLogicalOperator
            Get
                Return Me._logicalOperator
            End Get
            Set(ByVal value As FilterLogicalOperator)
                If value <> Me._logicalOperator Then
                    Me._logicalOperator = value
                    Me.NotifyPropChange(PropertyIds.ColumnFilters)
                End If
            End Set
        End Property

        Private Sub OnFilterChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.ColumnFilters, propChange)
        End Sub

        ''' <summary>True when the column at the index has a filter made for it.</summary>
        Public Function HasColumnFilter(ByVal index As Integer) As Boolean
            Return Me.HasColumnFilter(Me.Band.Columns(index))
        End Function

        Public Function HasColumnFilter(ByVal column As UltraGridColumn) As Boolean
            Return column IsNot Nothing AndAlso Me._filters.ContainsKey(column)
        End Function

        ''' <summary>True when the row passes the filters of every column but skipColumn (joined by LogicalOperator).</summary>
        Public Function DoesRowPassFilters(ByVal row As UltraGridRow, ByVal skipColumn As UltraGridColumn) As Boolean
            Dim anyFilter As Boolean = False
            Dim isAnd As Boolean = Me._logicalOperator = FilterLogicalOperator.And
            For Each pair As KeyValuePair(Of UltraGridColumn, ColumnFilter) In Me._filters
                If pair.Key Is skipColumn OrElse Not pair.Value.HasFilterConditions Then Continue For
                anyFilter = True
                Dim passes As Boolean = pair.Value.DoesRowPassFilter(row)
                If isAnd AndAlso Not passes Then Return False
                If Not isAnd AndAlso passes Then Return True
            Next
            Return isAnd OrElse Not anyFilter
        End Function

        Public Function DoesRowPassFilters(ByVal row As UltraGridRow) As Boolean
            Return Me.DoesRowPassFilters(row, Nothing)
        End Function

        Public Sub ClearAllFilters()
            For Each filter As ColumnFilter In Me._filters.Values
                filter.ClearFilterConditions()
            Next
        End Sub

        Friend Function InternalShouldSerialize() As Boolean
            For Each filter As ColumnFilter In Me._filters.Values
                If filter.ShouldSerialize() Then Return True
            Next
            Return False
        End Function

        Friend Sub InitializeFrom(ByVal source As ColumnFiltersCollection, ByVal categories As PropertyCategories)
            Me.InitializeFrom(source)
        End Sub

        Friend Sub InitializeFrom(ByVal source As ColumnFiltersCollection)
            Me._logicalOperator = source._logicalOperator
            Me.ClearAllFilters()
            For Each pair As KeyValuePair(Of UltraGridColumn, ColumnFilter) In source._filters
                Dim band As UltraGridBand = Me.Band
                Dim column As UltraGridColumn = If(band IsNot Nothing AndAlso band.Columns.Exists(pair.Key.Key), band.Columns(pair.Key.Key), pair.Key)
                Me.Item(column).InitializeFrom(pair.Value)
            Next
        End Sub
    End Class

End Namespace
