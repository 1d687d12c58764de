' Stand-in for the control vendor's grid event arguments and delegates (Infragistics.Win.UltraWinGrid), which are
' not in the code base. Written from the callers in Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinGrid

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Private ReadOnly _layout As UltraGridLayout
        Public Sub New(ByVal layout As UltraGridLayout)
            Me._layout = layout
        End Sub
        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return Me._layout
            End Get
        End Property
    End Class
    Public Delegate Sub InitializeLayoutEventHandler(ByVal sender As Object, ByVal e As InitializeLayoutEventArgs)

    Public Class InitializeRowEventArgs
        Inherits EventArgs
        Private ReadOnly _row As UltraGridRow
        Private ReadOnly _reInitialize As Boolean
        Public Sub New(ByVal row As UltraGridRow, ByVal reInitialize As Boolean)
            Me._row = row
            Me._reInitialize = reInitialize
        End Sub
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property
        Public ReadOnly Property ReInitialize() As Boolean
            Get
                Return Me._reInitialize
            End Get
        End Property
    End Class
    Public Delegate Sub InitializeRowEventHandler(ByVal sender As Object, ByVal e As InitializeRowEventArgs)

    Public Class RowSelectedEventArgs
        Inherits EventArgs
        Private ReadOnly _row As UltraGridRow
        Public Sub New(ByVal control As Object, ByVal row As UltraGridRow)
            Me._row = row
        End Sub
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property
    End Class
    Public Delegate Sub RowSelectedEventHandler(ByVal sender As Object, ByVal e As RowSelectedEventArgs)

    Public Class DropDownEventArgs
        Inherits EventArgs
        Private ReadOnly _owner As Control
        Public Sub New(ByVal owner As Control)
            Me._owner = owner
        End Sub
        Public ReadOnly Property Owner() As Control
            Get
                Return Me._owner
            End Get
        End Property
    End Class
    Public Delegate Sub DropDownEventHandler(ByVal sender As Object, ByVal e As DropDownEventArgs)

    Public Class CancelableDropDownEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _owner As Control
        Public Sub New(ByVal owner As Control)
            Me._owner = owner
        End Sub
        Public ReadOnly Property Owner() As Control
            Get
                Return Me._owner
            End Get
        End Property
    End Class
    Public Delegate Sub CancelableDropDownEventHandler(ByVal sender As Object, ByVal e As CancelableDropDownEventArgs)

    Public Class RowEventArgs
        Inherits EventArgs
        Private ReadOnly _row As UltraGridRow
        Public Sub New(ByVal row As UltraGridRow)
            Me._row = row
        End Sub
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property
    End Class
    Public Delegate Sub RowEventHandler(ByVal sender As Object, ByVal e As RowEventArgs)

    Public Class CancelableRowEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _row As UltraGridRow
        Public Sub New(ByVal row As UltraGridRow)
            Me._row = row
        End Sub
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return Me._row
            End Get
        End Property
    End Class
    Public Delegate Sub CancelableRowEventHandler(ByVal sender As Object, ByVal e As CancelableRowEventArgs)

    Public Class CellEventArgs
        Inherits EventArgs
        Private ReadOnly _cell As UltraGridCell
        Public Sub New(ByVal cell As UltraGridCell)
            Me._cell = cell
        End Sub
        Public ReadOnly Property Cell() As UltraGridCell
            Get
                Return Me._cell
            End Get
        End Property
    End Class
    Public Delegate Sub CellEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)

    Public Class CancelableCellEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _cell As UltraGridCell
        Public Sub New(ByVal cell As UltraGridCell)
            Me._cell = cell
        End Sub
        Public ReadOnly Property Cell() As UltraGridCell
            Get
                Return Me._cell
            End Get
        End Property
    End Class
    Public Delegate Sub CancelableCellEventHandler(ByVal sender As Object, ByVal e As CancelableCellEventArgs)

    Public Class CancelableAutoSizeEditEventArgs
        Inherits CancelEventArgs
    End Class

    Public Class BeforeSelectChangeEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _type As Type
        Private ReadOnly _newSelections As Selected
        Public Sub New(ByVal type As Type, ByVal newSelections As Selected)
            Me._type = type
            Me._newSelections = newSelections
        End Sub
        Public ReadOnly Property Type() As Type
            Get
                Return Me._type
            End Get
        End Property
        Public ReadOnly Property NewSelections() As Selected
            Get
                Return Me._newSelections
            End Get
        End Property
    End Class
    Public Delegate Sub BeforeSelectChangeEventHandler(ByVal sender As Object, ByVal e As BeforeSelectChangeEventArgs)

    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs
        Private ReadOnly _type As Type
        Public Sub New(ByVal type As Type)
            Me._type = type
        End Sub
        Public ReadOnly Property Type() As Type
            Get
                Return Me._type
            End Get
        End Property
    End Class
    Public Delegate Sub AfterSelectChangeEventHandler(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)

    Public Class BeforeRowsDeletedEventArgs
        Inherits CancelEventArgs
        Private ReadOnly _rows As UltraGridRow()
        Private _displayPromptMsg As Boolean
        Public Sub New(ByVal rows As UltraGridRow(), ByVal displayPromptMsg As Boolean)
            Me._rows = rows
            Me._displayPromptMsg = displayPromptMsg
        End Sub
        Public ReadOnly Property Rows() As UltraGridRow()
            Get
                Return Me._rows
            End Get
        End Property
        Public Property DisplayPromptMsg() As Boolean
            Get
                Return Me._displayPromptMsg
            End Get
            Set(ByVal value As Boolean)
                Me._displayPromptMsg = value
            End Set
        End Property
    End Class
    Public Delegate Sub BeforeRowsDeletedEventHandler(ByVal sender As Object, ByVal e As BeforeRowsDeletedEventArgs)

End Namespace
