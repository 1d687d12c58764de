Namespace Infragistics.Win.UltraWinGrid

#Region "ViewStyleMultiBase Class"

    ''' <summary>
    ''' Derived from the ViewStyleBase class.
    ''' </summary>
    Friend MustInherit Class ViewStyleMultiBase
        Inherits ViewStyleBase

#Region "Constructor"

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="layout">
        ''' The layout object that owns this style object.
        ''' </param>
        Friend Sub New(ByVal layout As UltraGridLayout)
            MyBase.New(layout)
        End Sub 'New


#End Region 'Constructor

#Region "Extended Properties"

#Region "IsMultiBandDisplay"

        Friend Overrides ReadOnly Property IsMultiBandDisplay() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region 'IsMultiBandDisplay

#Region "IsLastRow"

        ' check row is last if neither it nor any of its parents have a next sibling
        '
        Friend Overrides Function IsLastRow(ByVal row As UltraGridRow) As Boolean
            ' A row is not last while it has a next sibling, an expanded child, or a sibling in a
            ' following sibling band. Special rows count.
            Dim retValue As Boolean = row.HasNextSibling(False, True, IncludeRowTypes.SpecialRows) OrElse (row.Expanded AndAlso row.HasChild(True, IncludeRowTypes.SpecialRows)) OrElse row.HasSiblingInNextSiblingBand(True)
            If retValue Then
                Return False
            End If

            ' there is more to it...if the current row doesn't have a next sibling,
            ' check its parent, if it doesn't, check parent of its parent, if none do
            '
            Dim parentRow As UltraGridRow = row.ParentRow
            While parentRow IsNot Nothing

                ' For ancestors, children are not checked, because the starting row already lies
                ' on that path.
                retValue = parentRow.HasNextSibling(False, True, IncludeRowTypes.SpecialRows) OrElse parentRow.HasSiblingInNextSiblingBand(True)

                If retValue Then
                    Return False
                End If
                parentRow = parentRow.ParentRow
            End While

            Return True
        End Function 'IsLastRow

#End Region 'IsLastRow

#Region "LastRow"

        Friend Overrides ReadOnly Property LastRow() As UltraGridRow
            Get
                Dim row As UltraGridRow = Nothing

                ' loop thru all the visible rows and get the last one
                ' 
                Dim visibleRow As UltraGridRow = MyBase.LastRow
                ' Walks forward from the base class's last row to the end of the visible chain.
                ' Returns Nothing when the base class returns Nothing.
                While visibleRow IsNot Nothing

                    row = visibleRow
                    visibleRow = visibleRow.GetNextVisibleRow()
                End While

                Return row
            End Get
        End Property

#End Region 'LastRow

#End Region 'Extended Properties

    End Class 'ViewStyleMultiBase

#End Region 'ViewStyleMultiBase Class

End Namespace
