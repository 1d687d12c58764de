' More of the stand-in UltraGridRow (see UltraGridRow.vb): how its cells, cell buttons, row selector and merged cells
' resolve their appearance (the cell's column first, then the overrides of the band and of the layout, the selected or
' active state over the plain one), its card height, and the sibling tests across bands. Written from the callers in
' Infragistics' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports oaidx = Infragistics.Win.UltraWinGrid.UltraGridOverride.OverrideAppearanceIndex

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridRow

        Private Sub MergeOverride(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal index As oaidx)
            If Me._band Is Nothing Then Return
            Me._band.MergeOverrideAppearances(appData, flags, index)
            If Me.Layout IsNot Nothing Then Me.Layout.MergeOverrideAppearances(appData, flags, index)
        End Sub

        ''' <summary>Resolves the appearance of the row's cell of the column: selected, active, the cell's column, the
        ''' overrides' cell and row appearances.</summary>
        Friend Sub ResolveCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal cellOnly As Boolean, ByVal inEditMode As Boolean, ByVal isHotTracked As Boolean)
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            If (cell IsNot Nothing AndAlso cell.Selected) OrElse Me.Selected Then
                Me.MergeOverride(appData, flags, oaidx.SelectedCell)
                Me.MergeOverride(appData, flags, oaidx.SelectedRow)
            End If
            If cell IsNot Nothing AndAlso cell.IsActiveCell Then Me.MergeOverride(appData, flags, oaidx.ActiveCell)
            If column IsNot Nothing AndAlso column.HasCellAppearance Then column.CellAppearance.MergeData(appData, flags)
            Me.MergeOverride(appData, flags, oaidx.Cell)
            If Not cellOnly Then
                If Me.VisibleIndex Mod 2 = 1 Then Me.MergeOverride(appData, flags, oaidx.RowAlternate)
                Me.MergeOverride(appData, flags, oaidx.Row)
            End If
        End Sub

        Friend Sub ResolveCellButtonAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            If column IsNot Nothing AndAlso column.HasCellButtonAppearance Then column.CellButtonAppearance.MergeData(appData, flags)
            Me.ResolveCellAppearance(column, appData, flags, True, False, False)
        End Sub

        Friend Sub ResolveRowSelectorAppearance(ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            Me.MergeOverride(appData, flags, oaidx.RowSelector)
        End Sub

        Friend Sub ResolveMergedCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            Me.ResolveCellAppearance(column, appData, flags, True, False, False)
        End Sub

        ''' <summary>The height of the row's card (the band's card height).</summary>
        Friend ReadOnly Property CardHeight() As Integer
            Get
                Return If(Me._band Is Nothing, 0, Me._band.CardHeight)
            End Get
        End Property

        Friend ReadOnly Property IsCardCompressed() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend ReadOnly Property IsCardStyleCompressed() As Boolean
            Get
                Return Me.IsCard AndAlso Me._band.CardSettings.StyleResolved = CardStyle.Compressed
            End Get
        End Property

        ''' <summary>True when a sibling band of the row's band (under the same parent row) shows rows before (after) it.</summary>
        Friend Function HasSiblingInPrevSiblingBand(ByVal visibleOnly As Boolean) As Boolean
            Return Me.HasRowsInSiblingBand(-1)
        End Function

        Friend Function HasSiblingInNextSiblingBand(ByVal visibleOnly As Boolean) As Boolean
            Return Me.HasRowsInSiblingBand(1)
        End Function

        Private Function HasRowsInSiblingBand(ByVal direction As Integer) As Boolean
            Dim parent As UltraGridRow = Me.ParentRow
            If parent Is Nothing OrElse Me.Layout Is Nothing Then Return False
            Dim bands As New List(Of UltraGridBand)()
            For i As Integer = 0 To Me.Layout.Bands.Count - 1
                If Me.Layout.Bands(i).ParentBand Is parent.Band Then bands.Add(Me.Layout.Bands(i))
            Next
            Dim index As Integer = bands.IndexOf(Me._band) + direction
            While index >= 0 AndAlso index < bands.Count
                Dim rows As RowsCollection = parent.ChildBands(bands(index)).Rows
                If rows IsNot Nothing AndAlso rows.HasAnyVisibleRows Then Return True
                index += direction
            End While
            Return False
        End Function

        ''' <summary>The next visible row in the order rows are shown (or the previous one, when Not forward).</summary>
        Friend Function GetNextVisibleRelative(ByVal forward As Boolean, ByVal spanBands As Boolean, ByVal includeSpecial As Boolean) As UltraGridRow
            Return If(forward, Me.GetNextVisibleRow(), Me.GetPrevVisibleRow())
        End Function

        ''' <summary>True when the row's list object reports an error (for the column, or for the row as a whole).</summary>
        Friend Function HasDataError(ByVal column As UltraGridColumn) As Boolean
            Dim info As IDataErrorInfo = TryCast(Me._listObject, IDataErrorInfo)
            If info Is Nothing Then Return False
            If column Is Nothing Then Return Not String.IsNullOrEmpty(info.Error)
            Return Not String.IsNullOrEmpty(info(column.Key))
        End Function

        Friend Function HasDataError() As Boolean
            Return Me.HasDataError(Nothing)
        End Function

        ''' <summary>The image shown for a data error (the layout's data error image).</summary>
        Friend Function GetDataErrorImage(ByVal column As UltraGridColumn, ByRef appearance As AppearanceData) As Image
            Return If(Me.Layout Is Nothing, Nothing, Me.Layout.DataErrorImageFromResource)
        End Function

        Friend ReadOnly Property RowSpacingBeforeResolved() As Integer
            Get
                Return Me.RowSpacingBeforeResolvedBase
            End Get
        End Property

        Friend ReadOnly Property RowSpacingAfterResolved() As Integer
            Get
                Return Me.RowSpacingAfterResolvedBase
            End Get
        End Property

        Friend Sub InternalOnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
            Me.NotifyPropChange(PropertyIds.Cell, propChange)
        End Sub

        Friend Sub NotifyScrollCountChanged()
            If Me._parentCollection IsNot Nothing Then Me._parentCollection.DirtyParentRowScrollCount()
        End Sub

        ''' <summary>The previous visible sibling of the row.</summary>
        Friend ReadOnly Property Previous() As UltraGridRow
            Get
                Return Me.GetSibling(SiblingRow.Previous)
            End Get
        End Property
        Private _height As Integer = -1

        ''' <summary>The height of the row: the height it was sized to, else the band's row height.</summary>
        Public ReadOnly Property Height() As Integer
            Get
                Return If(Me._height > 0, Me._height, Me.BaseHeight)
            End Get
        End Property

        Friend Sub SetHeight(ByVal height As Integer, ByVal byMouse As Boolean)
            If height <> Me._height Then
                Me._height = height
                Me.NotifyScrollCountChanged()
            End If
        End Sub

        Friend ReadOnly Property MinRowHeight() As Integer
            Get
                Return If(Me._band Is Nothing, 1, Me._band.GetMinRowHeight())
            End Get
        End Property

        Friend ReadOnly Property IsFixedHeight() As Boolean
            Get
                Return Me._band IsNot Nothing AndAlso Me._band.IsRowSizingFixed
            End Get
        End Property

        ''' <summary>Sizes the row to its tallest cell's text.</summary>
        Public Sub PerformAutoSize()
            Me._height = -1
            Me.NotifyScrollCountChanged()
        End Sub

        ''' <summary>The number the row selector shows for the row (its place among the visible rows, from 1).</summary>
        Friend ReadOnly Property RowSelectorNumer() As Integer
            Get
                Return Me.VisibleIndex + 1
            End Get
        End Property

        Friend ReadOnly Property FixedRowIndicatorResolved() As FixedRowIndicator
            Get
                Return If(Me._band Is Nothing, FixedRowIndicator.None, Me._band.FixedRowIndicatorResolved)
            End Get
        End Property

        Friend Sub OnFixedRowIndicatorClicked()
            Me.Fixed = Not Me.Fixed
        End Sub

        ''' <summary>The text of the scroll tip while the rows are scrolled past this row.</summary>
        Friend Function GetScrollTip(ByVal totalHeight As Integer) As String
            Dim column As UltraGridColumn = If(Me._band Is Nothing, Nothing, Me._band.ScrollTipCol)
            If column Is Nothing Then Return Me.RowScrollTip
            Return column.GetCellText(Me)
        End Function

        ''' <summary>The band's columns changed: the row's cells are made again when next used.</summary>
        Friend Sub OnColumnsChanged()
            Me._cells = Nothing
        End Sub

        Friend Sub InternalDecrementVerifiedVersion()
        End Sub

        Friend ReadOnly Property IsAddRowFromTemplate() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Deletes the row's list object from its list.</summary>
        Friend Function DeleteHelper() As Boolean
            Dim list As IList = If(Me._parentCollection Is Nothing, Nothing, Me._parentCollection.Data_List)
            If list Is Nothing OrElse Me._listObject Is Nothing OrElse list.IsReadOnly Then Return False
            list.Remove(Me._listObject)
            Me._parentCollection.DirtyRows()
            Return True
        End Function

        Private _accessibilityObject As AccessibleObject

        Friend ReadOnly Property AccessibilityObject() As AccessibleObject
            Get
                If Me._accessibilityObject Is Nothing AndAlso Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing Then
                    Me._accessibilityObject = Me.Layout.Grid.CreateAccessibilityInstance(Me)
                End If
                Return Me._accessibilityObject
            End Get
        End Property

        Private _rowSpacingBefore As Integer = -1
        Private _rowSpacingAfter As Integer = -1
        Private _dataChanged As Boolean

        ''' <summary>The space above the row (-1: the band's).</summary>
        Public Property RowSpacingBefore() As Integer
            Get
                Return Me._rowSpacingBefore
            End Get
            Set(ByVal value As Integer)
                Me._rowSpacingBefore = value
                Me.NotifyScrollCountChanged()
            End Set
        End Property

        ''' <summary>The space below the row (-1: the band's).</summary>
        Public Property RowSpacingAfter() As Integer
            Get
                Return Me._rowSpacingAfter
            End Get
            Set(ByVal value As Integer)
                Me._rowSpacingAfter = value
                Me.NotifyScrollCountChanged()
            End Set
        End Property

        ''' <summary>True when a cell of the row was changed since the row was last updated.</summary>
        Public ReadOnly Property DataChanged() As Boolean
            Get
                Return Me._dataChanged
            End Get
        End Property

        Friend Sub SetDataChanged(ByVal value As Boolean)
            Me._dataChanged = value
        End Sub

        ''' <summary>Redraws the row's cell of the column in every scroll region.</summary>
        Friend Sub InvalidateCellAllRegions(ByVal column As UltraGridColumn, ByVal recalcRects As Boolean, ByVal invalidate As Boolean)
            If Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing Then Return
            If recalcRects Then Me.Layout.Grid.DirtyGridElement() Else Me.Layout.Grid.Invalidate()
        End Sub

        ''' <summary>True when a column filter applies to the row's collection.</summary>
        Friend ReadOnly Property HasFilters() As Boolean
            Get
                If Me._band Is Nothing Then Return False
                Dim filters As ColumnFiltersCollection = Me._band.ColumnFilters
                For i As Integer = 0 To Me._band.Columns.Count - 1
                    If filters.HasColumnFilter(i) AndAlso filters(i).HasFilterConditions Then Return True
                Next
                Return False
            End Get
        End Property
    End Class

End Namespace
