Namespace Infragistics.Win.UltraWinGrid
    ''' <summary>
    ''' Classes derived from this class serve as base classes for the 
    ''' special rows in the grid (filter row, add-row, etc...)
    ''' </summary>
    Public Class UltraGridSpecialRowBase
        Inherits Global.Infragistics.Win.UltraWinGrid.UltraGridRow

        '******************************************************************
        ' UltraGridSpecialRowBase Constructor
        '******************************************************************
        Friend Sub New(ByVal parentCollection As RowsCollection)
            ' The band is taken from the collection the row belongs to, so parentCollection must
            ' not be Nothing.
            MyBase.New(parentCollection.Band, parentCollection)

        End Sub

        '******************************************************************
        ' GetCellValue method
        '
        ' Special rows hold no cell values by default.
        '******************************************************************
        Public Overrides Function GetCellValue(ByVal column As UltraGridColumn) As Object
            Return Nothing

        End Function

        ''' <summary>
        ''' Values written here are dropped, so a subclass that keeps cell values must override this
        ''' along with GetCellValue.
        ''' </summary>
        Friend Overrides Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object, ByVal suppressErrorMessagePrompt As Boolean)
            ' Do nothing.
        End Sub

        '******************************************************************
        ' AutoPreviewHeight property
        '******************************************************************
        Public Overrides ReadOnly Property AutoPreviewHeight() As Integer
            Get
                Return 0
            End Get
        End Property

        '******************************************************************
        ' IsDataRow property
        '******************************************************************
        Public Overrides ReadOnly Property IsDataRow() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides Sub FireInitializeRow()
            ' Special rows do not support initialize row.
        End Sub


        '******************************************************************
        ' Update method
        '******************************************************************
        Public Overrides Function Update() As Boolean
            ' There is nothing to write back, so the update always reports success.
            Return True

        End Function


        '******************************************************************
        ' IsSpecialRow
        '
        ' Return true to indicate that this row is a special row
        '******************************************************************
        Friend Overrides ReadOnly Property IsSpecialRow() As Boolean
            Get
                Return True
            End Get
        End Property

        '******************************************************************
        ' InternalPositionToRow
        '
        ' By default, special rows, when activated, try to position to
        ' their parent rows.
        '******************************************************************
        Friend Overrides Sub InternalPositionToRow(ByVal oldPositions As Stack)
            ' With no parent row there is nothing to position to, so activation leaves the
            ' position unchanged.
            Dim parentRow As UltraGridRow = Me.ParentRow
            If Not parentRow Is Nothing Then
                parentRow.InternalPositionToRow(oldPositions)
            End If
        End Sub

        '******************************************************************
        ' RowScrollTip
        '
        ' Return Nothing to signify that no scroll tip text is present
        ' for special rows
        '******************************************************************
        Friend Overrides ReadOnly Property RowScrollTip() As String
            Get
                Return Nothing
            End Get
        End Property

    End Class ' UltraGridSpecialRowBase

End Namespace ' Infragistics.Win.UltraWinGrid
