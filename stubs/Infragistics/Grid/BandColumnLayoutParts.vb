' Further members of the project's partial classes UltraGridBand, UltraGridColumn and UltraGridLayout that their
' other parts call but that are not in the code base. Written from those callers; only the members they use.
' Column synchronization across bands and exclusive column scroll regions are not modelled: those members keep
' the unsynchronized layout (no adjustment).
Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridBand

        Friend Sub EnsureFixedHeadersBeforeNonFixed()
        End Sub

        Friend Sub BuildSynchronizedColLists(ByVal unused As Object)
        End Sub

        Friend ReadOnly Property OriginAdjustmentDuringColSynch() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The position of the column among the band's columns.</summary>
        Friend Function GetSyncPosition(ByVal column As UltraGridColumn) As Integer
            Return Me.Columns.IndexOf(column)
        End Function

        Friend Sub AdjustWidthDuringColSynch(ByVal adjustment As Integer)
        End Sub

        ''' <summary>In the horizontal view style a band starts where the previous one ended and is as wide as its extent.</summary>
        Friend Shared Sub GetBandOriginExtent_HorizontalViewStyle(ByVal band As UltraGridBand, ByVal csr As ColScrollRegion, ByVal startBandOrigin As Integer, ByRef origin As Integer, ByRef extent As Integer)
            origin = startBandOrigin
            extent = band.GetExtent()
        End Sub

        Friend ReadOnly Property AllowRowLayoutCellSizingResolved() As RowLayoutSizing
            Get
                Return RowLayoutSizing.Horizontal
            End Get
        End Property

        Friend ReadOnly Property AllowRowLayoutLabelSizingResolved() As RowLayoutSizing
            Get
                Return RowLayoutSizing.Horizontal
            End Get
        End Property

    End Class

    Partial Public Class UltraGridColumn

        ''' <summary>The width the column needs for its header (isLabel) and/or the cells of the rows (isCell).</summary>
        Friend Function PerformAutoResizeHelper(ByVal rows As RowsCollection, ByVal nRows As Integer, ByVal applyWidth As Boolean, ByVal isLabel As Boolean, ByVal isCell As Boolean) As Integer
            Dim width As Integer = 0
            If isLabel AndAlso Me.Layout IsNot Nothing Then
                width = Me.Layout.CalculateFontSize(New AppearanceData(), Me.Header.Caption).Width + 8
            End If
            If isCell Then
                Dim source As RowsCollection = If(rows, If(Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing, Nothing, Me.Band.Layout.Rows))
                If source IsNot Nothing Then width = Math.Max(width, Me.CalculateMaxCellTextWidth(Integer.MaxValue \ 2, source, nRows))
            End If
            If applyWidth AndAlso width > 0 Then Me.Width = width
            Return width
        End Function

        ''' <summary>The width of the cell's text in the row.</summary>
        Friend Function CalculateCellTextWidth(ByVal row As UltraGridRow, ByVal g As Graphics, ByVal sf As StringFormat, ByVal maxWidth As Integer) As Integer
            Dim text As String = Me.GetCellText(row)
            If String.IsNullOrEmpty(text) Then Return 0
            Dim font As Font = If(Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing, Me.Layout.Grid.Font, Control.DefaultFont)
            Dim size As SizeF = If(g Is Nothing, CType(TextRenderer.MeasureText(text, font), SizeF), g.MeasureString(text, font, maxWidth, sf))
            Return Math.Min(maxWidth, CInt(Math.Ceiling(size.Width)))
        End Function

        ''' <summary>Summary text is not measured in this code base.</summary>
        Friend Function CalculateMaxSummaryTextWidth(ByVal maxWidth As Integer, ByVal row As UltraGridRow) As Integer
            Return 0
        End Function

        ''' <summary>The default range of MinDate/MaxDate: the range of DateTime.</summary>
        Friend Sub SetMinDateMaxDateDefault(ByRef defaultMin As DateTime, ByRef defaultMax As DateTime)
            defaultMin = DateTime.MinValue
            defaultMax = DateTime.MaxValue
        End Sub

        ''' <summary>Groups the rows by this column (or ungroups them when it already groups them).</summary>
        Friend Sub ClickGroupByButton()
            If Me.Band Is Nothing Then Return
            If Me.IsGroupByColumn Then
                Me.Band.SortedColumns.Remove(Me)
            Else
                Me.Band.SortedColumns.Add(Me, False, True)
            End If
        End Sub

        Friend Sub InternalSetLevel(ByVal level As Integer, ByVal notify As Boolean)
            Me.InternalSetLevel(level)
            If notify Then Me.NotifyPropChange(PropertyIds.Level)
        End Sub

        Friend Sub SetGroup(ByVal group As UltraGridGroup, ByVal visiblePosition As Integer, ByVal level As Integer)
            Me.SetGroup(group)
            Me.InternalSetLevel(level)
        End Sub

    End Class

    Partial Public Class UltraGridLayout

        Friend Function GetUIElement(ByVal verify As Boolean, ByVal unused As Boolean) As UIElement
            Return Me.GetUIElement(verify)
        End Function

        Friend Function CalculateFontSize(ByVal appData As AppearanceData, ByVal text As String, ByVal availableWidth As Integer) As Size
            Dim size As Size = Me.CalculateFontSize(appData, text)
            If availableWidth > 0 AndAlso size.Width > availableWidth Then size.Width = availableWidth
            Return size
        End Function

        Friend Sub ClearViewStyle(ByVal dirtyGrid As Boolean)
            Me.ClearViewStyle()
            If dirtyGrid AndAlso Me.Grid IsNot Nothing Then Me.Grid.Invalidate()
        End Sub

        ''' <summary>The next (or previous) visible cell of the row from the cell; the first (or last) when cell is Nothing.</summary>
        Friend Function GetNextCell(ByVal forward As Boolean, ByVal row As UltraGridRow, ByVal cell As UltraGridCell, ByVal shift As Boolean, ByVal ctl As Boolean, ByVal a As Boolean, ByVal b As Boolean, ByVal c As Boolean) As UltraGridCell
            If row Is Nothing OrElse row.Band Is Nothing Then Return Nothing
            Dim columns As New List(Of UltraGridColumn)()
            For Each column As UltraGridColumn In row.Band.Columns
                If Not column.Hidden Then columns.Add(column)
            Next
            columns.Sort(Function(x, y) x.Header.VisiblePosition.CompareTo(y.Header.VisiblePosition))
            If columns.Count = 0 Then Return Nothing
            Dim index As Integer = If(cell Is Nothing, -1, columns.IndexOf(cell.Column))
            Dim nextIndex As Integer
            If index < 0 Then
                nextIndex = If(forward, 0, columns.Count - 1)
            Else
                nextIndex = If(forward, index + 1, index - 1)
            End If
            If nextIndex < 0 OrElse nextIndex >= columns.Count Then Return Nothing
            Return row.Cells(columns(nextIndex))
        End Function

        Friend Function GetNextCell(ByVal forward As Boolean, ByVal row As UltraGridRow, ByVal cell As UltraGridCell, ByVal shift As Boolean, ByVal ctl As Boolean, ByVal a As Boolean, ByVal b As Boolean, ByVal c As Boolean, ByVal selectCell As Boolean, ByVal d As Boolean) As UltraGridCell
            Return Me.GetNextCell(forward, row, cell, shift, ctl, a, b, c)
        End Function

        ''' <summary>The row an UltraCombo key action moves to: the next or previous visible row from the selected row.</summary>
        Friend Function GetSelectableItem(ByVal action As UltraGridAction, ByVal shift As Boolean, ByVal control As Boolean) As GridItemBase
            Dim dropDown As UltraDropDownBase = TryCast(Me.Grid, UltraDropDownBase)
            Dim active As UltraGridRow = If(dropDown IsNot Nothing, dropDown.SelectedRow, If(Me.Grid Is Nothing, Nothing, Me.Grid.ActiveRow))
            Select Case action
                Case UltraGridAction.NextRow, UltraGridAction.BelowRow
                    If active Is Nothing Then Return Me.Rows.GetFirstVisibleRow()
                    Return If(active.GetSibling(SiblingRow.Next), active)
                Case UltraGridAction.PrevRow, UltraGridAction.AboveRow
                    If active Is Nothing Then Return Me.Rows.GetFirstVisibleRow()
                    Return If(active.GetSibling(SiblingRow.Previous), active)
                Case UltraGridAction.FirstRowInBand, UltraGridAction.FirstRowInGrid
                    Return Me.Rows.GetFirstVisibleRow()
                Case UltraGridAction.LastRowInBand, UltraGridAction.LastRowInGrid
                    Return Me.Rows.GetLastVisibleRow()
            End Select
            Return Nothing
        End Function

        ''' <summary>Adds a row to the list of the band (the band's list must be an IBindingList allowing new rows).</summary>
        Friend Function FindNativeRecordsetHelper(ByVal key As String, ByVal bandNumber As Integer, ByVal autoGenerate As Boolean, ByVal addNew As Boolean) As Object
            If bandNumber < 0 OrElse bandNumber >= Me.Bands.Count Then Return Nothing
            Dim list As System.ComponentModel.IBindingList = TryCast(Me.Bands(bandNumber).List, System.ComponentModel.IBindingList)
            If list Is Nothing OrElse Not addNew OrElse Not list.AllowNew Then Return list
            Return list.AddNew()
        End Function

    End Class

End Namespace
