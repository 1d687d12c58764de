' Stand-in for the control vendor's UltraGridRow (Infragistics.Win.UltraWinGrid), which is not in the code base: a row
' of a band in a rows collection, showing one object of the data source's list. Its cells' values are the list
' object's fields (through the columns' property descriptors); it knows its place among its siblings and its
' child rows in the child bands, whether it is hidden, filtered out or expanded. Written from the callers in Infragistics'
' UltraWinGrid folder; only the members they use.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.Layout

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGridRow
        Inherits ActivateableGridItemBase

        Private ReadOnly _band As UltraGridBand
        Private _parentCollection As RowsCollection
        Private _listObject As Object
        Private _listIndex As Integer = -1
        Private _cells As CellsCollection
        Private _childBands As ChildBandsCollection
        Private _expanded As Boolean
        Private _hidden As Boolean
        Private _isFilteredOut As Boolean
        Private _selected As Boolean
        Private _isAddRow As Boolean
        Private _fixed As Boolean
        Private _activation As Activation = Activation.AllowEdit

        Public Sub New(ByVal band As UltraGridBand, ByVal parentCollection As RowsCollection)
            Me._band = band
            Me._parentCollection = parentCollection
        End Sub

        Friend Sub New(ByVal band As UltraGridBand, ByVal parentCollection As RowsCollection, ByVal listObject As Object, ByVal listIndex As Integer)
            Me.New(band, parentCollection)
            Me._listObject = listObject
            Me._listIndex = listIndex
        End Sub

#Region "Place in the rows"

        Public Overrides ReadOnly Property Band() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Friend ReadOnly Property BandInternal() As UltraGridBand
            Get
                Return Me._band
            End Get
        End Property

        Public ReadOnly Property Layout() As UltraGridLayout
            Get
                Return If(Me._band Is Nothing, Nothing, Me._band.Layout)
            End Get
        End Property

        ''' <summary>The rows collection that holds this row.</summary>
        Public ReadOnly Property ParentCollection() As RowsCollection
            Get
                Return Me._parentCollection
            End Get
        End Property

        ''' <summary>The row whose child rows hold this row, Nothing for a row of the top level.</summary>
        Public ReadOnly Property ParentRow() As UltraGridRow
            Get
                Return If(Me._parentCollection Is Nothing, Nothing, Me._parentCollection.ParentRow)
            End Get
        End Property

        ''' <summary>The object of the data source's list this row shows.</summary>
        Public ReadOnly Property ListObject() As Object
            Get
                Return Me._listObject
            End Get
        End Property

        ''' <summary>The index of the row's object in the data source's list, -1 when it has none.</summary>
        Public ReadOnly Property ListIndex() As Integer
            Get
                Return Me._listIndex
            End Get
        End Property

        Friend Sub InternalSetListObject(ByVal listObject As Object, ByVal listIndex As Integer)
            Me._listObject = listObject
            Me._listIndex = listIndex
        End Sub

        ''' <summary>The position of the row in its collection (in sorted order).</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return If(Me._parentCollection Is Nothing, -1, Me._parentCollection.IndexOf(Me))
            End Get
        End Property

        ''' <summary>The position of the row among the visible rows of its collection, -1 when hidden.</summary>
        Public ReadOnly Property VisibleIndex() As Integer
            Get
                If Me._parentCollection Is Nothing OrElse Me.HiddenResolved Then Return -1
                Return Me._parentCollection.GetVisibleIndex(Me)
            End Get
        End Property

        ''' <summary>True while the row is still in its collection.</summary>
        Friend ReadOnly Property IsStillValid() As Boolean
            Get
                Return Not Me.Disposed AndAlso Me._parentCollection IsNot Nothing AndAlso Me._parentCollection.Contains(Me)
            End Get
        End Property

        ''' <summary>How deep the row is: 0 for a top level row.</summary>
        Friend ReadOnly Property OverallHierarchyLevel() As Integer
            Get
                Dim level As Integer = 0
                Dim row As UltraGridRow = Me.ParentRow
                While row IsNot Nothing
                    level += 1
                    row = row.ParentRow
                End While
                Return level
            End Get
        End Property

        ''' <summary>True when the row is in the rows collection or under one of its rows.</summary>
        Friend Function IsDescendantOf(ByVal rows As RowsCollection) As Boolean
            Dim row As UltraGridRow = Me
            While row IsNot Nothing
                If row.ParentCollection Is rows Then Return True
                row = row.ParentRow
            End While
            Return False
        End Function

        Public Function IsDescendantOf(ByVal ancestor As UltraGridRow) As Boolean
            Dim row As UltraGridRow = Me.ParentRow
            While row IsNot Nothing
                If row Is ancestor Then Return True
                row = row.ParentRow
            End While
            Return False
        End Function

        ''' <summary>The nearest row that is this row or an ancestor of it and of the other row.</summary>
        Friend Function GetCommonParent(ByVal other As UltraGridRow) As UltraGridRow
            Dim row As UltraGridRow = Me
            While row IsNot Nothing
                If other Is row OrElse other.IsDescendantOf(row) Then Return row
                row = row.ParentRow
            End While
            Return Nothing
        End Function

#End Region

#Region "Kind of row"

        Public Overridable ReadOnly Property IsDataRow() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property IsGroupByRow() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsAddRow() As Boolean
            Get
                Return Me._isAddRow
            End Get
        End Property

        Friend Sub InternalSetIsAddRow(ByVal value As Boolean)
            Me._isAddRow = value
        End Sub

        Public ReadOnly Property IsTemplateAddRow() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsSummaryRow() As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property IsCard() As Boolean
            Get
                Return Me._band IsNot Nothing AndAlso Me._band.CardView
            End Get
        End Property

        Friend Overridable ReadOnly Property IsSpecialRow() As Boolean
            Get
                Return False
            End Get
        End Property

#End Region

#Region "Cells"

        Public ReadOnly Property Cells() As CellsCollection
            Get
                If Me._cells Is Nothing Then Me._cells = New CellsCollection(Me)
                Return Me._cells
            End Get
        End Property

        Public Function HasCell(ByVal column As UltraGridColumn) As Boolean
            Return Me._cells IsNot Nothing AndAlso Me._cells.HasCell(column)
        End Function

        ''' <summary>The cell of the column when it has been made, else Nothing (no cell is made).</summary>
        Friend Function GetCellIfAllocated(ByVal column As UltraGridColumn) As UltraGridCell
            Return If(Me._cells Is Nothing, Nothing, Me._cells.GetCellIfAllocated(column))
        End Function

        Friend Overridable Function CreateCell(ByVal column As UltraGridColumn) As UltraGridCell
            Return New UltraGridCell(Me.Cells, column)
        End Function

        ''' <summary>The value of the column's field in the row's list object (a bound column), Nothing for an
        ''' unbound column.</summary>
        Public Overridable Function GetCellValue(ByVal column As UltraGridColumn) As Object
            If Me._listObject Is Nothing OrElse column Is Nothing Then Return Nothing
            Dim descriptor As PropertyDescriptor = column.PropertyDescriptor
            If descriptor Is Nothing Then Return Nothing
            Return descriptor.GetValue(Me._listObject)
        End Function

        Friend Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object)
            Me.SetCellValue(column, val, False)
        End Sub

        Friend Overridable Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object, ByVal suppressErrorMessagePrompt As Boolean)
            If Me._listObject Is Nothing OrElse column Is Nothing Then Return
            Dim descriptor As PropertyDescriptor = column.PropertyDescriptor
            If descriptor Is Nothing OrElse descriptor.IsReadOnly Then Return
            Dim target As Type = If(System.Nullable.GetUnderlyingType(descriptor.PropertyType), descriptor.PropertyType)
            If val IsNot Nothing AndAlso Not TypeOf val Is DBNull AndAlso Not target.IsInstanceOfType(val) Then
                val = Convert.ChangeType(val, target, System.Globalization.CultureInfo.CurrentCulture)
            End If
            descriptor.SetValue(Me._listObject, val)
        End Sub

        Friend Function GetCellText(ByVal column As UltraGridColumn) As String
            Return column.GetCellText(Me)
        End Function

        ''' <summary>Ends the edit of the row's list object (it is written to the data source).</summary>
        Public Overridable Function Update() As Boolean
            Dim editable As IEditableObject = TryCast(Me._listObject, IEditableObject)
            If editable IsNot Nothing Then editable.EndEdit()
            If Me._cells IsNot Nothing Then
                For i As Integer = 0 To Me._band.Columns.Count - 1
                    Dim cell As UltraGridCell = Me._cells.GetCellIfAllocated(Me._band.Columns(i))
                    If cell IsNot Nothing Then cell.SetDataChanged(False)
                Next
            End If
            Return True
        End Function

        Friend Overridable Function GetResolvedCellActivation(ByVal column As UltraGridColumn) As Activation
            Return Me.GetCellActivationResolved(column)
        End Function

        ''' <summary>The activation of the row's cells of the column: the stricter of the row's and the column's.</summary>
        Friend Function GetCellActivationResolved(ByVal column As UltraGridColumn) As Activation
            Return CType(Math.Max(CInt(Me._activation), CInt(column.CellActivation)), Activation)
        End Function

        Friend Overridable Function GetEditorResolved(ByVal column As UltraGridColumn) As EmbeddableEditorBase
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            If cell IsNot Nothing AndAlso cell.Editor IsNot Nothing Then Return cell.Editor
            Return column.GetEditor(Nothing)
        End Function

        Friend Overridable Function GetValueListResolved(ByVal column As UltraGridColumn) As IValueList
            Dim cell As UltraGridCell = Me.GetCellIfAllocated(column)
            If cell IsNot Nothing AndAlso cell.ValueList IsNot Nothing Then Return cell.ValueList
            Return column.GetValueList(Nothing)
        End Function

#End Region

#Region "State"

        Public Property Activation() As Activation
            Get
                Return Me._activation
            End Get
            Set(ByVal value As Activation)
                Me._activation = value
                Me.NotifyPropChange(PropertyIds.Activation)
            End Set
        End Property

        Public Overridable Property Hidden() As Boolean
            Get
                Return Me._hidden
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._hidden Then
                    Me._hidden = value
                    If Me._parentCollection IsNot Nothing Then Me._parentCollection.DirtyParentRowScrollCount()
                    Me.NotifyPropChange(PropertyIds.Hidden)
                End If
            End Set
        End Property

        Friend ReadOnly Property HiddenInternal() As Boolean
            Get
                Return Me._hidden
            End Get
        End Property

        ''' <summary>True when the row is not shown: hidden itself, in a hidden band, or filtered out (when the band
        ''' hides filtered out rows).</summary>
        Public ReadOnly Property HiddenResolved() As Boolean
            Get
                If Me._hidden Then Return True
                If Me._band IsNot Nothing AndAlso Me._band.HiddenResolved Then Return True
                Return Me.IsFilteredOut AndAlso (Me._band Is Nothing OrElse Me._band.RowFilterActionResolved = RowFilterAction.HideFilteredOutRows)
            End Get
        End Property

        ''' <summary>True when the row fails the column filters that apply to it.</summary>
        Public ReadOnly Property IsFilteredOut() As Boolean
            Get
                If Me._parentCollection IsNot Nothing Then Me._parentCollection.EnsureFiltersEvaluated()
                Return Me._isFilteredOut
            End Get
        End Property

        Friend Sub InternalSetFilteredOut(ByVal value As Boolean)
            Me._isFilteredOut = value
        End Sub

        Public Property Expanded() As Boolean
            Get
                Return Me._expanded
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._expanded Then
                    Me._expanded = value
                    If Me._parentCollection IsNot Nothing Then Me._parentCollection.DirtyParentRowScrollCount()
                    Me.NotifyPropChange(PropertyIds.Expandable)
                End If
            End Set
        End Property

        Public ReadOnly Property IsExpanded() As Boolean
            Get
                Return Me._expanded AndAlso Me.HasChild()
            End Get
        End Property

        Public Property Fixed() As Boolean
            Get
                Return Me._fixed
            End Get
            Set(ByVal value As Boolean)
                Me._fixed = value
            End Set
        End Property

        Friend ReadOnly Property FixedResolved() As Boolean
            Get
                Return Me._fixed
            End Get
        End Property

#End Region

#Region "Child rows"

        Public ReadOnly Property ChildBands() As ChildBandsCollection
            Get
                If Me._childBands Is Nothing Then Me._childBands = New ChildBandsCollection(Me)
                Return Me._childBands
            End Get
        End Property

        Friend ReadOnly Property HaveChildRowsBeenCreated() As Boolean
            Get
                Return Me._childBands IsNot Nothing
            End Get
        End Property

        ''' <summary>True when the row has a child row (in any child band).</summary>
        Public Function HasChild() As Boolean
            Return Me.GetChild(ChildRow.First) IsNot Nothing
        End Function

        Public Function HasChild(ByVal excludeHidden As Boolean, ByVal includeRowTypes As IncludeRowTypes) As Boolean
            Return Me.GetChild(ChildRow.First, Nothing, includeRowTypes) IsNot Nothing
        End Function

        Public Function GetChild(ByVal child As ChildRow) As UltraGridRow
            Return Me.GetChild(child, Nothing, IncludeRowTypes.DataRowsOnly)
        End Function

        ''' <summary>The first or last child row (of the band, or of any child band).</summary>
        Public Function GetChild(ByVal child As ChildRow, ByVal band As UltraGridBand, ByVal includeRowTypes As IncludeRowTypes) As UltraGridRow
            If Me._band Is Nothing OrElse Me.Layout Is Nothing Then Return Nothing
            Dim bands As New List(Of UltraGridBand)()
            For i As Integer = 0 To Me.Layout.Bands.Count - 1
                Dim b As UltraGridBand = Me.Layout.Bands(i)
                If b.ParentBand Is Me._band AndAlso (band Is Nothing OrElse b Is band) Then bands.Add(b)
            Next
            If child = ChildRow.Last Then bands.Reverse()
            For Each b As UltraGridBand In bands
                Dim rows As RowsCollection = Me.ChildBands(b).Rows
                If rows Is Nothing OrElse rows.Count = 0 Then Continue For
                Return If(child = ChildRow.First, rows.GetFirstVisibleRow(), rows.GetLastVisibleRow())
            Next
            Return Nothing
        End Function

        Friend ReadOnly Property HasExpansionIndicator() As Boolean
            Get
                Return Me.HasChild()
            End Get
        End Property

#End Region

#Region "Siblings"

        ''' <summary>The first, last, next or previous visible row of the same collection (of the same band under
        ''' other parents too when spanParents).</summary>
        Public Function GetSibling(ByVal sibling As SiblingRow, ByVal spanBands As Boolean, ByVal spanParents As Boolean, ByVal includeRowTypes As IncludeRowTypes) As UltraGridRow
            If Me._parentCollection Is Nothing Then Return Nothing
            Select Case sibling
                Case SiblingRow.First
                    Return Me._parentCollection.GetFirstVisibleRow()
                Case SiblingRow.Last
                    Return Me._parentCollection.GetLastVisibleRow()
                Case SiblingRow.Next
                    Dim r As UltraGridRow = Me._parentCollection.GetRowAtVisibleIndexOffset(Me, 1)
                    If r Is Nothing AndAlso spanParents Then r = Me.GetCrossParentSibling(True, spanBands)
                    Return r
                Case Else
                    Dim r As UltraGridRow = Me._parentCollection.GetRowAtVisibleIndexOffset(Me, -1)
                    If r Is Nothing AndAlso spanParents Then r = Me.GetCrossParentSibling(False, spanBands)
                    Return r
            End Select
        End Function

        Public Function GetSibling(ByVal sibling As SiblingRow) As UltraGridRow
            Return Me.GetSibling(sibling, False, False, IncludeRowTypes.DataRowsOnly)
        End Function

        ''' <summary>The first (next) or last (previous) row of the same band under the parent row's next or previous
        ''' sibling.</summary>
        Friend Function GetCrossParentSibling(ByVal [next] As Boolean, ByVal spanBands As Boolean) As UltraGridRow
            Dim parent As UltraGridRow = Me.ParentRow
            While parent IsNot Nothing
                parent = parent.GetSibling(If([next], SiblingRow.Next, SiblingRow.Previous), spanBands, True, IncludeRowTypes.DataRowsOnly)
                If parent Is Nothing Then Return Nothing
                Dim r As UltraGridRow = parent.GetChild(If([next], ChildRow.First, ChildRow.Last), Me._band, IncludeRowTypes.DataRowsOnly)
                If r IsNot Nothing Then Return r
            End While
            Return Nothing
        End Function

        Public Function HasNextSibling(ByVal spanBands As Boolean, ByVal spanParents As Boolean, ByVal includeRowTypes As IncludeRowTypes) As Boolean
            Return Me.GetSibling(SiblingRow.Next, spanBands, spanParents, includeRowTypes) IsNot Nothing
        End Function

        Public Function HasNextSibling(ByVal spanParents As Boolean, ByVal includeRowTypes As IncludeRowTypes) As Boolean
            Return Me.HasNextSibling(False, spanParents, includeRowTypes)
        End Function

        Public Function HasPrevSibling(ByVal spanBands As Boolean, ByVal spanParents As Boolean, ByVal includeRowTypes As IncludeRowTypes) As Boolean
            Return Me.GetSibling(SiblingRow.Previous, spanBands, spanParents, includeRowTypes) IsNot Nothing
        End Function

        Public Function HasPrevSibling(ByVal spanParents As Boolean, ByVal includeRowTypes As IncludeRowTypes) As Boolean
            Return Me.HasPrevSibling(False, spanParents, includeRowTypes)
        End Function

        ''' <summary>The next visible row in the order rows are shown: the first child of an expanded row, else the
        ''' next sibling, else the next sibling of the nearest ancestor that has one.</summary>
        Public Function GetNextVisibleRow() As UltraGridRow
            If Me.IsExpanded Then
                Dim child As UltraGridRow = Me.GetChild(ChildRow.First)
                If child IsNot Nothing Then Return child
            End If
            Dim row As UltraGridRow = Me
            While row IsNot Nothing
                Dim [next] As UltraGridRow = row.GetSibling(SiblingRow.Next)
                If [next] IsNot Nothing Then Return [next]
                row = row.ParentRow
            End While
            Return Nothing
        End Function

        ''' <summary>The previous visible row in the order rows are shown.</summary>
        Public Function GetPrevVisibleRow() As UltraGridRow
            Dim prev As UltraGridRow = Me.GetSibling(SiblingRow.Previous)
            If prev Is Nothing Then Return Me.ParentRow
            While prev.IsExpanded
                Dim last As UltraGridRow = prev.GetChild(ChildRow.Last)
                If last Is Nothing Then Exit While
                prev = last
            End While
            Return prev
        End Function

        ''' <summary>How many lines the row takes when scrolling: itself and, when expanded, its visible descendants.</summary>
        Friend ReadOnly Property ScrollCountInternal() As Integer
            Get
                If Me.HiddenResolved Then Return 0
                Dim n As Integer = 1
                If Me._expanded AndAlso Me._childBands IsNot Nothing Then
                    For i As Integer = 0 To Me._childBands.Count - 1
                        Dim rows As RowsCollection = Me._childBands(i).Rows
                        If rows IsNot Nothing Then n += rows.ScrollCount
                    Next
                End If
                Return n
            End Get
        End Property

#End Region

        Friend Overridable Sub FireInitializeRow()
            If Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing Then
                Me.Layout.Grid.FireInitializeRow(New InitializeRowEventArgs(Me, False))
            End If
        End Sub

        Friend Overrides Sub CalcSelectionRange(ByVal newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)
            newSelection.Rows.Add(Me)
        End Sub

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Overrides Property Selected() As Boolean
            Get
                Return Me._selected
            End Get
            Set(ByVal value As Boolean)
                If value <> Me._selected Then
                    Me._selected = value
                    Me.InvalidateItem()
                End If
            End Set
        End Property

        Friend Overrides ReadOnly Property ActivationResolved() As Activation
            Get
                Return Me._activation
            End Get
        End Property

        Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
            Get
                Return CType(Me._band, ISelectionStrategyProvider).SelectionStrategyRow
            End Get
        End Property

        Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
            Get
                Return SelectChange.Row
            End Get
        End Property


        Friend Overridable ReadOnly Property RowScrollTip() As String
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property AutoPreviewHeight() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Overridable Sub InternalPositionToRow(ByVal oldPositions As Stack)
        End Sub

        Friend Overridable ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
            Get
                Return Nothing
            End Get
        End Property

        Friend Overridable ReadOnly Property BorderStyleCellResolved() As UIElementBorderStyle
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property IsFilterRow() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>True when elem is of the kind of element the row shows in (a RowUIElement).</summary>
        Friend Overridable Function IsUIElementCompatible(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
            Return TypeOf elem Is RowUIElement
        End Function

        ''' <summary>True when elem shows this row.</summary>
        Friend Overridable Function HasSameContext(ByVal parent As UIElement, ByVal elem As UIElement) As Boolean
            Dim rowElement As RowUIElementBase = TryCast(elem, RowUIElementBase)
            Return rowElement IsNot Nothing AndAlso rowElement.contextRow Is Me
        End Function

        ''' <summary>The width of the row's selector: the band's.</summary>
        Friend Overridable ReadOnly Property RowSelectorExtentResolved() As Integer
            Get
                Return If(Me._band Is Nothing, 0, Me._band.RowSelectorExtent)
            End Get
        End Property

        Friend Overridable Sub AdjustUIElementRect(ByRef elemRect As Rectangle)
        End Sub

        ''' <summary>A new element to show the row in.</summary>
        Friend Overridable Function CreateRowUIElement(ByVal parent As UIElement) As UIElement
            Return New RowUIElement(parent)
        End Function

        ''' <summary>Makes elem (from CreateRowUIElement) show this row.</summary>
        Friend Overridable Sub InitializeUIElement(ByVal elem As UIElement)
            DirectCast(elem, RowUIElement).InitializeRow(Me)
        End Sub

        ''' <summary>The editor owner of the column's cells (the row is the owner context).</summary>
        Friend Overridable Function GetEditorOwnerInfo(ByVal column As UltraGridColumn) As GridEmbeddableEditorOwnerInfoBase
            Return If(column Is Nothing, Nothing, column.EditorOwnerInfo)
        End Function

        Friend Overridable Sub OnActiveStateChanged(ByVal activated As Boolean)
        End Sub

        Friend Overridable ReadOnly Property FixedResolvedLocation() As FixedRowStyle
            Get
                Return Nothing
            End Get
        End Property

        Friend Overridable ReadOnly Property HasSpecialRowSeparatorBefore() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable ReadOnly Property HasSpecialRowSeparatorAfter() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overridable ReadOnly Property RowSpacingBeforeResolvedBase() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Overridable ReadOnly Property RowSpacingAfterResolvedBase() As Integer
            Get
                Return 0
            End Get
        End Property

        Friend Overridable ReadOnly Property RowPromptResolved() As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The height of the row itself: the band's row height.</summary>
        Friend Overridable ReadOnly Property BaseHeight() As Integer
            Get
                Return If(Me._band Is Nothing, 0, Me._band.RowHeightResolved)
            End Get
        End Property

        Friend Overridable ReadOnly Property LayoutManager() As LayoutManagerBase
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>The element showing the row where the scroll regions meet (Nothing when the row is not shown there).</summary>
        Public Overrides Function [GetUIElement](ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement
            Dim gridElement As UIElement = If(Me.Layout Is Nothing, Nothing, Me.Layout.GetUIElement(verifyElements))
            If gridElement Is Nothing Then Return Nothing
            Dim intersection As UIElement = gridElement.GetDescendant(GetType(RowColRegionIntersectionUIElement), New Object() {rsr, csr})
            If intersection Is Nothing Then Return Nothing
            Return intersection.GetDescendant(GetType(RowUIElementBase), New Object() {Me})
        End Function

        Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
            Get
                Return False
            End Get
        End Property

        Friend sortedRows_SparseArrayOwnerData As Object

    End Class

End Namespace
