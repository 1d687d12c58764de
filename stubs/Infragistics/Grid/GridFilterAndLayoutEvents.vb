' Stand-in for the control vendor's further grid event arguments and delegates (Infragistics.Win.UltraWinGrid),
' which are not in the code base. Written from the callers in Infragistics' UltraWinGrid folder: what each constructor is
' given, read back by the handlers, and what a handler may change.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Public Class AfterCardsScrollEventArgs
        Inherits EventArgs
        Private _rows As RowsCollection
        Public Sub New(ByVal rows As RowsCollection)
            Me._rows = rows
        End Sub
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property
    End Class
    Public Delegate Sub AfterCardsScrollEventHandler(ByVal sender As Object, ByVal e As AfterCardsScrollEventArgs)

    Public Class AfterColPosChangedEventArgs
        Inherits EventArgs
        Private _posChanged As PosChanged
        Private _columnHeaders As Object
        Public Sub New(ByVal posChanged As PosChanged, ByVal columnHeaders As Object)
            Me._posChanged = posChanged
            Me._columnHeaders = columnHeaders
        End Sub
        Public ReadOnly Property PosChanged() As PosChanged
            Get
                Return Me._posChanged
            End Get
        End Property
        Public ReadOnly Property ColumnHeaders() As Object
            Get
                Return Me._columnHeaders
            End Get
        End Property
    End Class
    Public Delegate Sub AfterColPosChangedEventHandler(ByVal sender As Object, ByVal e As AfterColPosChangedEventArgs)

    Public Class BeforeColPosChangedEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _posChanged As PosChanged
        Private _columnHeaders As Object
        Public Sub New(ByVal posChanged As PosChanged, ByVal columnHeaders As Object)
            Me._posChanged = posChanged
            Me._columnHeaders = columnHeaders
        End Sub
        Public ReadOnly Property PosChanged() As PosChanged
            Get
                Return Me._posChanged
            End Get
        End Property
        Public ReadOnly Property ColumnHeaders() As Object
            Get
                Return Me._columnHeaders
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeColPosChangedEventHandler(ByVal sender As Object, ByVal e As BeforeColPosChangedEventArgs)

    Public Class AfterRowFilterChangedEventArgs
        Inherits EventArgs
        Private _column As UltraGridColumn
        Private _newColumnFilter As ColumnFilter
        Public Sub New(ByVal column As UltraGridColumn, ByVal newColumnFilter As ColumnFilter)
            Me._column = column
            Me._newColumnFilter = newColumnFilter
        End Sub
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property
        Public ReadOnly Property NewColumnFilter() As ColumnFilter
            Get
                Return Me._newColumnFilter
            End Get
        End Property
    End Class
    Public Delegate Sub AfterRowFilterChangedEventHandler(ByVal sender As Object, ByVal e As AfterRowFilterChangedEventArgs)

    Public Class BeforeRowFilterChangedEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _newColumnFilter As ColumnFilter
        Public Sub New(ByVal newColumnFilter As ColumnFilter)
            Me._newColumnFilter = newColumnFilter
        End Sub
        Public ReadOnly Property NewColumnFilter() As ColumnFilter
            Get
                Return Me._newColumnFilter
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeRowFilterChangedEventHandler(ByVal sender As Object, ByVal e As BeforeRowFilterChangedEventArgs)

    Public Class BeforeRowFilterDropDownPopulateEventArgs
        Inherits EventArgs
        Private _column As UltraGridColumn
        Private _rows As RowsCollection
        Private _valueList As ValueList
        Private _handled As Boolean
        Public Sub New(ByVal column As UltraGridColumn, ByVal rows As RowsCollection, ByVal valueList As ValueList)
            Me._column = column
            Me._rows = rows
            Me._valueList = valueList
        End Sub
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property
        Public ReadOnly Property ValueList() As ValueList
            Get
                Return Me._valueList
            End Get
        End Property
        Public Property Handled() As Boolean
            Get
                Return Me._handled
            End Get
            Set(ByVal value As Boolean)
                Me._handled = value
            End Set
        End Property
    End Class
    Public Delegate Sub BeforeRowFilterDropDownPopulateEventHandler(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownPopulateEventArgs)

    Public Class BeforeRowFilterDropDownEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _column As UltraGridColumn
        Private _rows As RowsCollection
        Private _valueList As ValueList
        Public Sub New(ByVal column As UltraGridColumn, ByVal rows As RowsCollection, ByVal valueList As ValueList)
            Me._column = column
            Me._rows = rows
            Me._valueList = valueList
        End Sub
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property
        Public ReadOnly Property ValueList() As ValueList
            Get
                Return Me._valueList
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeRowFilterDropDownEventHandler(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownEventArgs)

    Public Class BeforeCustomRowFilterDialogEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _column As UltraGridColumn
        Private _rows As RowsCollection
        Public Sub New(ByVal column As UltraGridColumn, ByVal rows As RowsCollection)
            Me._column = column
            Me._rows = rows
        End Sub
        Public ReadOnly Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
        End Property
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeCustomRowFilterDialogEventHandler(ByVal sender As Object, ByVal e As BeforeCustomRowFilterDialogEventArgs)

    Public Class DoubleClickRowEventArgs
        Inherits EventArgs
        Private _row As UltraGridRow
        Private _rowArea As RowArea
        Public Sub New(ByVal row As UltraGridRow, ByVal rowArea As RowArea)
            Me._row = row
            Me._rowArea = rowArea
        End Sub
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property
        Public ReadOnly Property RowArea() As RowArea
            Get
                Return Me._rowArea
            End Get
        End Property
    End Class
    Public Delegate Sub DoubleClickRowEventHandler(ByVal sender As Object, ByVal e As DoubleClickRowEventArgs)

    Public Class ErrorEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _dataErrorInfo As DataErrorInfo
        Public Sub New(ByVal dataErrorInfo As DataErrorInfo)
            Me._dataErrorInfo = dataErrorInfo
        End Sub
        Public ReadOnly Property DataErrorInfo() As DataErrorInfo
            Get
                Return Me._dataErrorInfo
            End Get
        End Property
    End Class
    Public Delegate Sub ErrorEventHandler(ByVal sender As Object, ByVal e As ErrorEventArgs)

    Public Class FilterCellValueChangedEventArgs
        Inherits EventArgs
        Private _filterCell As UltraGridFilterCell
        Private _applyNewFilter As Boolean
        Public Sub New(ByVal filterCell As UltraGridFilterCell)
            Me._filterCell = filterCell
        End Sub
        Public Sub New(ByVal filterCell As UltraGridFilterCell, ByVal applyNewFilter As Boolean)
            Me.New(filterCell)
            Me._applyNewFilter = applyNewFilter
        End Sub
        Public ReadOnly Property FilterCell() As UltraGridFilterCell
            Get
                Return Me._filterCell
            End Get
        End Property
        Public Property ApplyNewFilter() As Boolean
            Get
                Return Me._applyNewFilter
            End Get
            Set(ByVal value As Boolean)
                Me._applyNewFilter = value
            End Set
        End Property
    End Class
    Public Delegate Sub FilterCellValueChangedEventHandler(ByVal sender As Object, ByVal e As FilterCellValueChangedEventArgs)

    Public Class SummaryValueChangedEventArgs
        Inherits EventArgs
        Private _summaryValue As SummaryValue
        Public Sub New(ByVal summaryValue As SummaryValue)
            Me._summaryValue = summaryValue
        End Sub
        Public ReadOnly Property SummaryValue() As SummaryValue
            Get
                Return Me._summaryValue
            End Get
        End Property
    End Class
    Public Delegate Sub SummaryValueChangedEventHandler(ByVal sender As Object, ByVal e As SummaryValueChangedEventArgs)

    Public Class AfterRowLayoutItemResizedEventArgs
        Inherits EventArgs
        Private _rowLayoutItem As Object
        Public Sub New(ByVal rowLayoutItem As Object)
            Me._rowLayoutItem = rowLayoutItem
        End Sub
        Public ReadOnly Property RowLayoutItem() As Object
            Get
                Return Me._rowLayoutItem
            End Get
        End Property
    End Class
    Public Delegate Sub AfterRowLayoutItemResizedEventHandler(ByVal sender As Object, ByVal e As AfterRowLayoutItemResizedEventArgs)

    Public Class BeforeRowLayoutItemResizedEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _rowLayoutItem As Object
        Private _oldSize As Size
        Private _newSize As Size
        Public Sub New(ByVal rowLayoutItem As Object, ByVal oldSize As Size)
            Me._rowLayoutItem = rowLayoutItem
            Me._oldSize = oldSize
            
        End Sub
        Public Sub New(ByVal rowLayoutItem As Object, ByVal oldSize As Size, ByVal newSize As Size)
            Me.New(rowLayoutItem, oldSize)
            Me._newSize = newSize
        End Sub
        Public ReadOnly Property RowLayoutItem() As Object
            Get
                Return Me._rowLayoutItem
            End Get
        End Property
        Public ReadOnly Property OldSize() As Size
            Get
                Return Me._oldSize
            End Get
        End Property
        Public Property NewSize() As Size
            Get
                Return Me._newSize
            End Get
            Set(ByVal value As Size)
                Me._newSize = value
            End Set
        End Property
    End Class
    Public Delegate Sub BeforeRowLayoutItemResizedEventHandler(ByVal sender As Object, ByVal e As BeforeRowLayoutItemResizedEventArgs)

    Public Class InitializeRowsCollectionEventArgs
        Inherits EventArgs
        Private _rows As RowsCollection
        Public Sub New(ByVal rows As RowsCollection)
            Me._rows = rows
        End Sub
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property
    End Class
    Public Delegate Sub InitializeRowsCollectionEventHandler(ByVal sender As Object, ByVal e As InitializeRowsCollectionEventArgs)

    Public Class FilterRowEventArgs
        Inherits EventArgs
        Private _row As UltraGridRow
        Private _rowFilteredOut As Boolean
        Public Sub New(ByVal row As UltraGridRow)
            Me._row = row
        End Sub
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property
        Public Property RowFilteredOut() As Boolean
            Get
                Return Me._rowFilteredOut
            End Get
            Set(ByVal value As Boolean)
                Me._rowFilteredOut = value
            End Set
        End Property
    End Class
    Public Delegate Sub FilterRowEventHandler(ByVal sender As Object, ByVal e As FilterRowEventArgs)

    Public Class BeforeSortChangeEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private _band As UltraGridBand
        Private _sortedColumns As SortedColumnsCollection
        Public Sub New(ByVal band As UltraGridBand, ByVal sortedColumns As SortedColumnsCollection)
            Me._band = band
            Me._sortedColumns = sortedColumns
        End Sub
        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property
        Public ReadOnly Property SortedColumns() As SortedColumnsCollection
            Get
                Return Me._sortedColumns
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeSortChangeEventHandler(ByVal sender As Object, ByVal e As BeforeSortChangeEventArgs)

    Public Class BandEventArgs
        Inherits EventArgs
        Private _band As UltraGridBand
        Public Sub New(ByVal band As UltraGridBand)
            Me._band = band
        End Sub
        Public ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property
    End Class
    Public Delegate Sub BandEventHandler(ByVal sender As Object, ByVal e As BandEventArgs)

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>What went wrong with the data of a row or cell, where, and the message shown.</summary>
    Public Class DataErrorInfo
        Private ReadOnly _exception As Exception
        Private ReadOnly _invalidValue As Object
        Private ReadOnly _row As UltraGridRow
        Private ReadOnly _cell As UltraGridCell
        Private ReadOnly _source As DataErrorSource
        Private _errorText As String

        Public Sub New(ByVal exception As Exception, ByVal invalidValue As Object, ByVal row As UltraGridRow, ByVal cell As UltraGridCell, ByVal source As DataErrorSource, ByVal errorText As String)
            Me._exception = exception
            Me._invalidValue = invalidValue
            Me._row = row
            Me._cell = cell
            Me._source = source
            Me._errorText = errorText
        End Sub

        Public ReadOnly Property Exception() As Exception
            Get
                Return Me._exception
            End Get
        End Property

        Public ReadOnly Property InvalidValue() As Object
            Get
                Return Me._invalidValue
            End Get
        End Property

        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property

        Public ReadOnly Property Cell() As UltraGridCell
            Get
                Return Me._cell
            End Get
        End Property

        Public ReadOnly Property Source() As DataErrorSource
            Get
                Return Me._source
            End Get
        End Property

        Public Property ErrorText() As String
            Get
                Return Me._errorText
            End Get
            Set(ByVal value As String)
                Me._errorText = value
            End Set
        End Property
    End Class

End Namespace
