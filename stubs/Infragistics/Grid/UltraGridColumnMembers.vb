' Members of UltraGridColumn (Infragistics' UltraWinGrid/UltraGridColumn*.vb) that its files and their callers use but that no
' file of the code base holds: whether the column groups the rows, and the band it is put in. Written from the callers.
Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridColumn

        ''' <summary>True when the band groups its rows by this column.</summary>
        Public ReadOnly Property IsGroupByColumn() As Boolean
            Get
                Return Me._isGroupByColumn
            End Get
        End Property

        Friend Sub InternalSetIsGroupByColumn(ByVal value As Boolean)
            Me._isGroupByColumn = value
        End Sub

        ''' <summary>Puts the column (and its header) in the band.</summary>
        Friend Sub InitBand(ByVal band As UltraGridBand, ByVal calledFromEndInit As Boolean)
            Me._band = band
        End Sub
    End Class

End Namespace
