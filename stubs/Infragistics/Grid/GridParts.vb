' Further members of the stand-in grid classes (see the files of those classes for what they stand in for), written
' from the callers in Infragistics' UltraWinGrid folder; only the members they use. Where the vendor computes a layout
' detail this code base does not model (exclusive column scroll regions, merged-cell height matrices, card scroll
' ranges) the member keeps the plain behaviour noted on it.
Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.CalcEngine

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridGroupByRow
        Private _column As UltraGridColumn

        ''' <summary>The column the rows of this group-by row are grouped by.</summary>
        Public Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
            Friend Set(ByVal value As UltraGridColumn)
                Me._column = value
            End Set
        End Property
    End Class

    Partial Public Class CellUIElementBase
        ''' <summary>Gets the column's editor element for the cell (reusing the previous one when the editor allows): when the
        ''' cell shows its editor (the display styles other than plain text) or is being edited; the cell then leaves the
        ''' drawing of its value to the editor (FullEditorDisplay). Nothing when the cell draws its text itself.</summary>
        Friend Function GetEmbeddableEditorElementHelper(ByVal column As UltraGridColumn, ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal cell As UltraGridCell, ByVal previous As EmbeddableUIElementBase) As EmbeddableUIElementBase
            If column Is Nothing OrElse row Is Nothing Then Return Nothing
            Dim editor As EmbeddableEditorBase = column.GetEditor(row)
            If editor Is Nothing Then Return Nothing
            If Me.cellDisplayStyle = CellDisplayStyle.PlainText AndAlso Not (cell IsNot Nothing AndAlso cell.IsInEditMode) Then Return Nothing
            Me.cellDisplayStyle = CellDisplayStyle.FullEditorDisplay
            Return editor.GetEmbeddableElement(Me, column.EditorOwnerInfo, row, previous)
        End Function

        ''' <summary>Places an image element in the rect by the horizontal and vertical alignments.</summary>
        Friend Shared Sub PositionImageElement(ByVal image As Image, ByVal imageElement As ImageUIElement, ByVal rect As Rectangle, ByVal hAlign As HAlign, ByVal vAlign As VAlign)
            If image Is Nothing OrElse imageElement Is Nothing Then Return
            Dim size As Size = image.Size
            If size.Width > rect.Width OrElse size.Height > rect.Height Then
                imageElement.Rect = rect
                Return
            End If
            Dim x As Integer = rect.X
            Dim y As Integer = rect.Y
            Select Case hAlign
                Case HAlign.Center : x += (rect.Width - size.Width) \ 2
                Case HAlign.Right : x = rect.Right - size.Width
            End Select
            Select Case vAlign
                Case VAlign.Middle : y += (rect.Height - size.Height) \ 2
                Case VAlign.Bottom : y = rect.Bottom - size.Height
            End Select
            imageElement.Rect = New Rectangle(x, y, size.Width, size.Height)
        End Sub
    End Class

    Partial Public Class RowCellAreaUIElementBase
        Friend InFirstCardAreaRow As Boolean
        Friend InLastCardAreaCol As Boolean

        ''' <summary>The row of this element's context.</summary>
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return TryCast(Me.GetContext(GetType(UltraGridRow)), UltraGridRow)
            End Get
        End Property
    End Class

    Partial Public Class CardLabelAreaUIElement
        Friend InFirstCardAreaRow As Boolean
    End Class

    Partial Public Class DataAreaUIElement
        ''' <summary>True when the data area is the one of the row-layout designer (never, in this code base).</summary>
        Friend ReadOnly Property RowLayoutDesignerElement() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Partial Public Class GroupByBoxUIElement
        Friend ReadOnly Property GroupByBox() As GroupByBox
            Get
                Return TryCast(Me.GetContext(GetType(GroupByBox)), GroupByBox)
            End Get
        End Property
    End Class

    Partial Public Class MergedCellCache
        Private ReadOnly _rows As RowsCollection

        Friend Sub New(ByVal rows As RowsCollection)
            Me._rows = rows
        End Sub

        Friend ReadOnly Property Rows() As RowsCollection
            Get
                Return Me._rows
            End Get
        End Property

        ''' <summary>Cells are never merged in this code base, so no merged cell is found.</summary>
        Friend Function GetMergedCell(ByVal row As UltraGridRow, ByVal column As UltraGridColumn, ByVal create As Boolean) As MergedCell
            Return Nothing
        End Function

        Friend Sub InvalidateItemAllRegions(ByVal mergedCell As MergedCell, ByVal dirtyDataAreaElement As Boolean)
            If Me._rows IsNot Nothing AndAlso Me._rows.Layout IsNot Nothing AndAlso Me._rows.Layout.Grid IsNot Nothing Then Me._rows.Layout.Grid.Invalidate()
        End Sub
    End Class

    Partial Public Class MergedCellCollection
        Private _column As UltraGridColumn
        Private _mergedCellCache As MergedCellCache

        Friend Property Column() As UltraGridColumn
            Get
                Return Me._column
            End Get
            Set(ByVal value As UltraGridColumn)
                Me._column = value
            End Set
        End Property

        Friend Property MergedCellCache() As MergedCellCache
            Get
                Return Me._mergedCellCache
            End Get
            Set(ByVal value As MergedCellCache)
                Me._mergedCellCache = value
            End Set
        End Property
    End Class

    Partial Public Class ColumnsCollection
        ''' <summary>The tallest header font of the visible columns.</summary>
        Friend ReadOnly Property MaxHeaderFontHeight() As Integer
            Get
                Dim height As Integer = 0
                For Each column As UltraGridColumn In Me
                    If column.Hidden Then Continue For
                    Dim appData As New AppearanceData()
                    Dim flags As AppearancePropFlags = AppearancePropFlags.FontData
                    column.Header.ResolveAppearance(appData, flags)
                    Dim font As Font = If(column.Layout IsNot Nothing AndAlso column.Layout.Grid IsNot Nothing, column.Layout.Grid.Font, Control.DefaultFont)
                    height = Math.Max(height, font.Height)
                Next
                Return height
            End Get
        End Property

        ''' <summary>Header pictures are not measured here; no extra height.</summary>
        Friend ReadOnly Property MaxHeaderPictureHeight() As Integer
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The height the visible columns' cells need: the tallest cell font, with the cell borders and padding above
        ''' and below it and the pixel each side that the cell's editor keeps inside the cell.</summary>
        Friend ReadOnly Property MinHeightRequiredByColumns() As Integer
            Get
                Dim height As Integer = 0
                For Each column As UltraGridColumn In Me
                    If column.Hidden OrElse column.Band Is Nothing OrElse column.Layout Is Nothing Then Continue For
                    Dim appData As New AppearanceData()
                    Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), AppearancePropFlags.FontData)
                    context.IsCellOnly = True
                    column.ResolveAppearance(appData, context)
                    Dim borders As Integer = column.Layout.GetBorderThickness(column.Band.BorderStyleCellResolved)
                    height = Math.Max(height, column.Layout.CalculateFontHeight(appData) + 2 * (borders + column.Band.CellPaddingResolved + 1))
                Next
                Return height
            End Get
        End Property

        Friend ReadOnly Property listInternal(ByVal index As Integer) As UltraGridColumn
            Get
                If index < 0 OrElse index >= Me.Count Then Return Nothing
                Return Me(index)
            End Get
        End Property
    End Class

    Partial Public Class GroupsCollection
        Friend ReadOnly Property MaxHeaderFontHeight() As Integer
            Get
                Return Control.DefaultFont.Height
            End Get
        End Property

        Friend ReadOnly Property MaxHeaderPictureHeight() As Integer
            Get
                Return 0
            End Get
        End Property
    End Class

    Partial Public Class ColScrollRegion
        ''' <summary>No column scroll region is exclusive to a header in this code base.</summary>
        Friend ReadOnly Property ExclusiveColScrollRegion() As ColScrollRegion
            Get
                Return Nothing
            End Get
        End Property

        Friend Sub UpdateExclusiveWidthWithCardBand(ByVal band As UltraGridBand)
        End Sub

        Friend Sub AdjustExclusiveWidth(ByVal header As HeaderBase, ByVal visibleHeader As Object)
        End Sub

        Friend Sub AdjustWidthDuringColSynch(ByVal header As HeaderBase, ByVal adjustment As Integer)
        End Sub
    End Class

    Partial Public Class SummarySettingsCollection
        ''' <summary>Adds a summary of the given type over the source column.</summary>
        Public Function Add(ByVal key As String, ByVal summaryType As SummaryType, ByVal sourceColumn As UltraGridColumn) As SummarySettings
            Dim summary As New SummarySettings(key, summaryType, sourceColumn)
            Me.InternalAdd(summary)
            Return summary
        End Function

        Public Sub Clear()
            Me.InternalClear()
        End Sub

        Friend Sub OnDeserializationComplete(ByVal band As UltraGridBand)
        End Sub

        Friend Sub InitializeFrom(ByVal source As SummarySettingsCollection, ByVal propCat As PropertyCategories)
            Me.Clear()
            If source Is Nothing Then Return
            For Each summary As SummarySettings In source
                Dim column As UltraGridColumn = Nothing
                If summary.SourceColumn IsNot Nothing AndAlso Me.Band IsNot Nothing AndAlso Me.Band.Columns.Exists(summary.SourceColumn.Key) Then column = Me.Band.Columns(summary.SourceColumn.Key)
                Me.Add(summary.Key, summary.SummaryType, column)
            Next
        End Sub

        Friend Sub BumpSummariesVersion()
            For Each summary As SummarySettings In Me
                summary.BumpCalculationsVersion()
            Next
        End Sub
    End Class

    Partial Public Class UltraGridCell
        ''' <summary>Fires the grid's ClickCellButton event for this cell.</summary>
        Friend Sub OnButtonClick()
            Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
            If grid IsNot Nothing Then grid.OnClickCellButtonInternal(New CellEventArgs(Me))
        End Sub

        ''' <summary>True when the cell's column and row allow editing.</summary>
        Friend ReadOnly Property CanBeModified() As Boolean
            Get
                Return Me.Column IsNot Nothing AndAlso Me.Column.CellActivation = Activation.AllowEdit AndAlso Me.Row IsNot Nothing
            End Get
        End Property
    End Class

    Partial Public Class UltraDropDownBase
        ''' <summary>The drop-down area is sized when it is shown; nothing is cached to recalculate.</summary>
        Friend Sub ReCalculateDropDownSize()
        End Sub
    End Class

    Partial Public Class UltraGridBase
        ''' <summary>The layout used for printing; printing is not in this code base, so there is none.</summary>
        Friend ReadOnly Property PrintLayout() As UltraGridLayout
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Partial Public Class UltraGrid
        ''' <summary>Occurs when the button of a cell (ColumnStyle.Button / EditButton) is clicked.</summary>
        Public Event ClickCellButton As CellEventHandler

        Friend Sub OnClickCellButtonInternal(ByVal e As CellEventArgs)
            RaiseEvent ClickCellButton(Me, e)
        End Sub

        Friend ReadOnly Property Printing_DontInitializeRows() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Partial Public Class UltraGridGroup
        Friend Sub AdjustAllColumnWidths(ByVal a As Boolean, ByVal b As Boolean, ByVal c As Boolean, ByVal d As Boolean, ByVal e As Boolean, ByVal column As UltraGridColumn)
        End Sub

        Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal context As ResolveAppearanceContext)
            If Me.Header Is Nothing Then Return
            Dim flags As AppearancePropFlags = context.UnresolvedProps
            Me.Header.ResolveAppearance(appData, flags)
        End Sub

        Friend Sub CalculateHeaderRect(ByRef rect As Rectangle, ByRef fixedHeaders As Rectangle)
        End Sub

        Friend Sub GetColumnWidthRange(ByVal byMouse As Boolean, ByVal adjustGroupWidthAlso As Boolean, ByVal column As UltraGridColumn, ByRef minWidth As Integer, ByRef maxWidth As Integer)
            minWidth = 0
            maxWidth = Integer.MaxValue
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class HeaderBase
        ''' <summary>The sort indicator shown by the header: none, except for column headers.</summary>
        Public Overridable ReadOnly Property SortIndicator() As SortIndicator
            Get
                Return SortIndicator.None
            End Get
        End Property

        ''' <summary>True when the header shows the filter drop-down icon: column headers of a band filtered by header icons.</summary>
        Friend Overridable ReadOnly Property HasFilterIcons() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

    Partial Public Class ColumnHeader
        Friend Overrides ReadOnly Property HasFilterIcons() As Boolean
            Get
                Dim band As UltraGridBand = If(Me.Column Is Nothing, Nothing, Me.Column.Band)
                Return band IsNot Nothing AndAlso band.AllowRowFilteringResolved = DefaultableBoolean.True AndAlso band.FilterUITypeResolved = FilterUIType.HeaderIcons
            End Get
        End Property

        ''' <summary>True when the header shows the row-summaries button.</summary>
        Friend ReadOnly Property AllowRowSummaries() As Boolean
            Get
                Dim band As UltraGridBand = If(Me.Column Is Nothing, Nothing, Me.Column.Band)
                If band Is Nothing Then Return False
                If Me.Column.AllowRowSummaries <> UltraWinGrid.AllowRowSummaries.Default Then Return Me.Column.AllowRowSummaries = UltraWinGrid.AllowRowSummaries.True
                Return band.AllowRowSummariesResolved = UltraWinGrid.AllowRowSummaries.True
            End Get
        End Property

        Friend ReadOnly Property FixedHeaderIndicatorResolved() As FixedHeaderIndicator
            Get
                Return FixedHeaderIndicator.None
            End Get
        End Property

        ''' <summary>The largest size of the header in a row layout: no limit.</summary>
        Friend ReadOnly Property MaximumSize() As Size
            Get
                Return Size.Empty
            End Get
        End Property

        ''' <summary>True when any filter condition of the column is in effect on the rows.</summary>
        Friend Function AreFiltersActive(ByVal rows As RowsCollection) As Boolean
            If rows Is Nothing OrElse Me.Column Is Nothing Then Return False
            Dim filters As ColumnFiltersCollection = rows.ColumnFilters
            Return filters IsNot Nothing AndAlso filters.HasColumnFilter(Me.Column) AndAlso filters(Me.Column).FilterConditions.Count > 0
        End Function

        ''' <summary>Cell padding is not modelled: the rect is left unchanged.</summary>
        Friend Sub AdjustForCellPadding(ByRef rect As Rectangle)
        End Sub

        ''' <summary>Shrinks the rect by one pixel on each side for the cell borders.</summary>
        Friend Sub AdjustForCellBorders(ByRef rect As Rectangle)
            rect.Inflate(-1, -1)
        End Sub

        ''' <summary>Places the picture of the appearance at the left of the rect; the rest of the rect is left for text. Returns False (not scaled).</summary>
        Friend Function AdjustForCellPicture(ByRef rect As Rectangle, ByRef imageRect As Rectangle, ByVal appearance As AppearanceData) As Boolean
            Return False
        End Function

        Friend Overloads Sub InitializeFrom(ByVal source As ColumnHeader, ByVal categories As PropertyCategories)
            Me.InitializeFrom(source)
        End Sub

        ''' <summary>The owner of the header's filter drop-down.</summary>
        Friend Function GetRowFilterDropDownOwner() As RowFilterDropDownOwner
            Return New RowFilterDropDownOwner() With {.ColumnHeader = Me}
        End Function

        ''' <summary>Owner of the filter drop-down list shown for a column header.</summary>
        Friend Class RowFilterDropDownOwner
            ''' <summary>The custom filter dialog is not shown from the filter row here: the filter is left as it is.</summary>
            Friend Sub ShowCustomFilterDialogHelper(ByVal newFilter As ColumnFilter, ByVal rows As RowsCollection)
            End Sub
        End Class
    End Class

    Partial Public Class HeadersCollection
        Friend Shadows Sub InternalClear()
            MyBase.InternalClear()
        End Sub

        Friend Shadows Function InternalAdd(ByVal item As Object) As Integer
            Return MyBase.InternalAdd(item)
        End Function

        Friend Shadows Sub InternalInsert(ByVal index As Integer, ByVal item As Object)
            MyBase.InternalInsert(index, item)
        End Sub

        Friend Shadows Sub InternalRemove(ByVal item As Object)
            MyBase.InternalRemove(item)
        End Sub
    End Class

    Partial Public Class RowLayoutsCollection
        Friend Sub InitializeFrom(ByVal source As RowLayoutsCollection)
            Me.InternalClear()
        End Sub

        Friend Sub Clear()
            Me.InternalClear()
        End Sub
    End Class

    ''' <summary>Stand-in for the vendor's SummaryLayoutItem: the layout item of a column's summary in a row layout, sized like the column.</summary>
    Friend Class SummaryLayoutItem
        Implements Infragistics.Win.Layout.ILayoutItem

        Private ReadOnly column As UltraGridColumn

        Friend Sub New(ByVal column As UltraGridColumn)
            Me.column = column
        End Sub

        Public ReadOnly Property PreferredSize() As Size Implements Infragistics.Win.Layout.ILayoutItem.PreferredSize
            Get
                Return New Size(Me.column.Width, Control.DefaultFont.Height + 4)
            End Get
        End Property

        Public ReadOnly Property MinimumSize() As Size Implements Infragistics.Win.Layout.ILayoutItem.MinimumSize
            Get
                Return New Size(0, Control.DefaultFont.Height + 4)
            End Get
        End Property

        Public ReadOnly Property IsVisible() As Boolean Implements Infragistics.Win.Layout.ILayoutItem.IsVisible
            Get
                Return Not Me.column.Hidden
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class RowPromptUIElement
        ''' <summary>Row prompts (the vendor's "click here to add a row" text) are not shown in this code base: no element is added.</summary>
        Friend Shared Sub AddRowPromptElementHelper(ByVal row As UltraGridRow, ByVal parent As UIElement, ByVal unused As Object, ByVal previous As RowPromptUIElement)
        End Sub
    End Class

    Partial Public Class DataErrorIconUIElement
        Private _imageAppData As AppearanceData

        ''' <summary>Keeps the appearance the error icon is drawn with.</summary>
        Friend Sub InitImageAppData(ByVal appData As AppearanceData)
            Me._imageAppData = appData
        End Sub
    End Class

    Partial Public Class CellUIElementBase
        ''' <summary>The rect the element's own drawing is clipped to: its whole rect.</summary>
        Friend ReadOnly Property ClipSelfRect() As Rectangle
            Get
                Return Me.Rect
            End Get
        End Property
    End Class

    Partial Public Class HeaderUIElement
        ''' <summary>Clips the element's own drawing to the rect (Rectangle.Empty: no clip).</summary>
        Friend Sub InternalSetClipSelfRegion(ByVal rect As Rectangle)
            Me.InternalSetClipSelfRegion(If(rect.IsEmpty, Nothing, New Region(rect)))
        End Sub
    End Class

    Partial Public MustInherit Class GridItemBase
        Friend Sub InvalidateItemAllRegions(ByVal recalcRects As Boolean, ByVal unused As Boolean)
            Me.InvalidateItemAllRegions(recalcRects)
        End Sub
    End Class

    Partial Friend Class MergedCell
        ''' <summary>Merged cells are never formed in this code base, so no heights are calculated.</summary>
        Friend Sub EnsureHeightMatrixCalculated()
        End Sub
    End Class

    Partial Public Class UltraGridRow
        Friend Sub ResolveMergedCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags, ByVal forceSelected As Boolean)
            Me.ResolveMergedCellAppearance(column, appData, flags)
        End Sub
    End Class

    ''' <summary>Stand-in for the vendor's LayoutUtility: whether an element is in the active scroll regions (all are, with one region pair).</summary>
    Friend NotInheritable Class LayoutUtility
        Private Sub New()
        End Sub

        Friend Shared Function IsElementInActiveScrollRegion(ByVal element As UIElement) As Boolean
            Return element IsNot Nothing
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class BandsCollection
        ''' <summary>Takes the settings of the loaded (deserialized) bands into the bands of the same key.</summary>
        Friend Sub InitializeFrom(ByVal source As BandsSerializer, ByVal categories As PropertyCategories)
            If source Is Nothing Then Return
            For i As Integer = 0 To source.Count - 1
                Dim sourceBand As UltraGridBand = source(i)
                Dim band As UltraGridBand = If(Me.Exists(sourceBand.Key), Me(sourceBand.Key), If(i < Me.Count, Me(i), Nothing))
                If band IsNot Nothing Then band.InitializeFrom(sourceBand, categories)
            Next
        End Sub

        ''' <summary>Nothing to initialize: the bands take their layout when they are created.</summary>
        Friend Sub InitLayout(ByVal layout As UltraGridLayout, ByVal calledFromEndInit As Boolean)
        End Sub
    End Class

    Partial Public Class UltraGridLayout
        Friend Sub OnOverrideChanged(ByVal propChange As PropChangeInfo, ByVal band As UltraGridBand)
            Me.OnOverrideChanged()
        End Sub
    End Class

    Partial Public Class RowScrollRegion
        Friend Sub RegenerateVisibleRows(ByVal scrollToActiveRow As Boolean)
            Me.RegenerateVisibleRows()
        End Sub
    End Class

    Partial Public Class UltraGridRow
        Public Function GetChild(ByVal child As ChildRow, ByVal band As UltraGridBand) As UltraGridRow
            Return Me.GetChild(child, band, IncludeRowTypes.DataRowsOnly)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Stand-in for the vendor's ColumnValueListDataValue: the data value of a filter operand that is another column of the band.</summary>
    Friend Class ColumnValueListDataValue
        Friend ReadOnly column As UltraGridColumn

        Friend Sub New(ByVal column As UltraGridColumn)
            Me.column = column
        End Sub

        ''' <summary>The column's caption on one line (line breaks become spaces).</summary>
        Friend Shared Function GetCaptionAsSingleLine(ByVal column As UltraGridColumn) As String
            If column Is Nothing Then Return String.Empty
            Dim caption As String = If(column.Header IsNot Nothing AndAlso Not String.IsNullOrEmpty(column.Header.Caption), column.Header.Caption, column.Key)
            Return If(caption, String.Empty).Replace(vbCrLf, " ").Replace(vbLf, " ").Replace(vbCr, " ")
        End Function

        ''' <summary>The text a column operand is shown with: its caption in brackets.</summary>
        Friend Overloads Shared Function ToString(ByVal column As UltraGridColumn) As String
            Return "[" & GetCaptionAsSingleLine(column) & "]"
        End Function

        Public Overloads Overrides Function ToString() As String
            Return ToString(Me.column)
        End Function
    End Class

    Partial Public Class UltraGridRow
        Friend ReadOnly Property HaveChildRowsBeenCreated(ByVal band As UltraGridBand) As Boolean
            Get
                Return Me.HaveChildRowsBeenCreated
            End Get
        End Property
    End Class

    Partial Public Class SummaryValuesCollection
        Friend Sub ResolveSummaryValueAppearance(ByVal context As SummaryDisplayAreaContext, ByRef appData As AppearanceData, ByRef flags As AppearancePropFlags)
            Me.ResolveSummaryValueAppearance(appData, flags)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinDataSource

    ''' <summary>Stand-in for the vendor's UltraDataSource rows interface (UltraWinDataSource is not in the code base): the grid only tests for it.</summary>
    Public Interface IUltraDataRowsCollection
    End Interface

    ''' <summary>Stand-in for the vendor's UltraDataSource column interface: whether the column takes DBNull.</summary>
    Public Interface IUltraDataColumn
        ReadOnly Property AllowDBNull() As Boolean
    End Interface

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class CardLabelUIElement
        Private _cardLabelBorderStyle As UIElementBorderStyle
        Private _hasCardLabelBorderStyle As Boolean

        ''' <summary>The border style set for the label by the card band when its children are positioned.</summary>
        Friend Property cardLabelBorderStyle() As UIElementBorderStyle
            Get
                Return Me._cardLabelBorderStyle
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._cardLabelBorderStyle = value
                Me._hasCardLabelBorderStyle = True
            End Set
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                If Me._hasCardLabelBorderStyle Then Return Me._cardLabelBorderStyle
                Return MyBase.BorderStyle
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Stand-in for the vendor's VisibleHeader: a header shown in a column scroll region, at its origin.</summary>
    Public Class VisibleHeader
        Private ReadOnly _header As HeaderBase
        Private ReadOnly _origin As Integer

        Friend Sub New(ByVal header As HeaderBase, ByVal origin As Integer)
            Me._header = header
            Me._origin = origin
        End Sub

        Public ReadOnly Property Header() As HeaderBase
            Get
                Return Me._header
            End Get
        End Property

        Public ReadOnly Property Origin() As Integer
            Get
                Return Me._origin
            End Get
        End Property
    End Class

    ''' <summary>Stand-in for the vendor's VisibleHeadersCollection: the headers a column scroll region shows, in order.</summary>
    Public Class VisibleHeadersCollection
        Inherits Infragistics.Shared.SubObjectsCollectionBase

        Default Public ReadOnly Property Item(ByVal index As Integer) As VisibleHeader
            Get
                Return DirectCast(Me.GetItem(index), VisibleHeader)
            End Get
        End Property

        Friend Shadows Sub InternalClear()
            MyBase.InternalClear()
        End Sub

        Friend Shadows Function InternalAdd(ByVal item As VisibleHeader) As Integer
            Return MyBase.InternalAdd(item)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridRow
        ''' <summary>Raises the row's property change for a change of its cells.</summary>
        Friend Sub InternalNotifyPropChange(ByVal propId As PropertyIds, ByVal trigger As PropChangeInfo)
            Me.NotifyPropChange(propId, trigger)
        End Sub
    End Class

    Partial Public Class SpecialRowSeparatorUIElement
        Private _rows As RowsCollection

        ''' <summary>Sets the rows collection whose special rows the separator follows.</summary>
        Friend Sub Initialize(ByVal rows As RowsCollection)
            Me._rows = rows
            Me.PrimaryContext = rows
        End Sub
    End Class

    Partial Public Class RowsCollection
        ''' <summary>The scroll range of a compressed card area: one position for each visible row (card).</summary>
        Friend Function CalculateCardAreaScrollRange(ByVal heightAvailable As Integer, ByVal firstVisibleRowIndex As Integer, ByRef scrollValue As Integer) As Integer
            scrollValue = Math.Max(0, firstVisibleRowIndex)
            Return Math.Max(0, Me.VisibleRowCount - 1)
        End Function
    End Class

    Partial Public Class HeadersCollection
        Partial Public Class HeadersAccessibleObject
            ''' <summary>The element of the headers: none is tracked here.</summary>
            Friend ReadOnly Property UIElement() As UIElement
                Get
                    Return Nothing
                End Get
            End Property

            Friend Function GetAccessibleObjectFor(ByVal header As HeaderBase) As System.Windows.Forms.AccessibleObject
                If header Is Nothing Then Return Nothing
                Return New HeaderBase.HeaderAccessibleObjectBase(header, Me)
            End Function
        End Class
    End Class

    Partial Public Class HeaderBase
        Partial Public Class HeaderAccessibleObjectBase
            ''' <summary>True when the header is hidden.</summary>
            Protected ReadOnly Property HiddenResolved() As Boolean
                Get
                    Return Me.Header Is Nothing OrElse Me.Header.Hidden
                End Get
            End Property
        End Class
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class RowScrollbarUIElement
        ''' <summary>Takes the scroll info and positions the bar's parts again.</summary>
        Friend Sub Reset(ByVal scrollInfo As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo)
            Me.ScrollBarInfo = scrollInfo
            Me.DirtyChildElements()
        End Sub
    End Class

    Partial Public Class ColumnHeader
        Partial Friend Class RowFilterDropDownOwner
            Private _columnHeader As ColumnHeader

            Friend Property ColumnHeader() As ColumnHeader
                Get
                    Return Me._columnHeader
                End Get
                Set(ByVal value As ColumnHeader)
                    Me._columnHeader = value
                End Set
            End Property
        End Class
    End Class

    Partial Public Class UltraGridCell
        ''' <summary>The value list of the cell's column.</summary>
        Friend ReadOnly Property ValueListResolved() As IValueList
            Get
                Return If(Me.Column Is Nothing, Nothing, Me.Column.ValueList)
            End Get
        End Property

        ''' <summary>The header of the cell's column.</summary>
        Friend ReadOnly Property ColumnHeader() As ColumnHeader
            Get
                Return If(Me.Column Is Nothing, Nothing, Me.Column.Header)
            End Get
        End Property
    End Class

    Partial Public Class BeforeRowFilterChangedEventArgs
        Private _processMode As Object

        ''' <summary>How the rows are to be filtered again (as the vendor's ProcessMode; kept as set).</summary>
        Public Property ProcessMode() As Object
            Get
                Return Me._processMode
            End Get
            Set(ByVal value As Object)
                Me._processMode = value
            End Set
        End Property
    End Class

    Partial Public Class UltraGridCardSettings
        Protected Function ShouldSerializeAutoFit() As Boolean
            Return Me.AutoFit
        End Function
    End Class

    Partial Public Class UltraGridLayout
        ''' <summary>An invalid key in the layout's mask editor: nothing more is done (the editor refuses the key).</summary>
        Private Sub OnMaskEditControlInvalidChar(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidCharEventArgs)
        End Sub

        Private Sub OnMaskEditControlInvalidOperation(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinMaskedEdit.InvalidOperationEventArgs)
        End Sub
    End Class

    Partial Public Class UltraGridComboEditor
        ''' <summary>Throws when the editor has been disposed.</summary>
        Friend Sub VerifyNotDisposed()
            If Me.Disposed Then Throw New ObjectDisposedException(Me.GetType().Name)
        End Sub

        ''' <summary>The text shown in the editor (the text being edited, or the value's text).</summary>
        Private Function GetDisplayValue() As String
            Return If(Me.CurrentEditText, String.Empty)
        End Function
    End Class

    ''' <summary>Stand-in for the vendor's GroupByEvaluatorFactory: a column groups by its cell values (no evaluator) unless one is set.</summary>
    Friend NotInheritable Class GroupByEvaluatorFactory
        Private Sub New()
        End Sub

        Friend Shared Function CreateEvaluator(ByVal column As UltraGridColumn) As IGroupByEvaluator
            Return Nothing
        End Function
    End Class

    ''' <summary>Stand-in for the vendor's ColumnLayoutInfo: a column's row-layout settings, as RowLayoutColumnInfo holds them.</summary>
    Public Class ColumnLayoutInfo
        Inherits RowLayoutColumnInfo

        Friend Sub New(ByVal column As UltraGridColumn)
            MyBase.New(column)
        End Sub
    End Class

    ''' <summary>Stand-in for the vendor's RowLayout: a named row layout (the column settings of one arrangement) of a band.</summary>
    Public Class RowLayout
        Inherits Infragistics.Shared.KeyedSubObjectBase

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As String)
            MyBase.New(key)
        End Sub
    End Class

    Partial Public Class RowLayoutsCollection
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As RowLayout
            Get
                Return DirectCast(Me.GetItem(index), RowLayout)
            End Get
        End Property
    End Class

    ''' <summary>Stand-in for the vendor's RowLayoutPropertyDescriptor: a row layout shown as a sub property in the designer.</summary>
    Friend Class RowLayoutPropertyDescriptor
        Inherits System.ComponentModel.PropertyDescriptor

        Private ReadOnly _rowLayout As RowLayout

        Friend Sub New(ByVal rowLayout As RowLayout, ByVal name As String)
            MyBase.New(name, Nothing)
            Me._rowLayout = rowLayout
        End Sub

        Public Overrides ReadOnly Property ComponentType() As Type
            Get
                Return GetType(RowLayoutsCollection)
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType() As Type
            Get
                Return GetType(RowLayout)
            End Get
        End Property

        Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
            Return False
        End Function

        Public Overrides Function GetValue(ByVal component As Object) As Object
            Return Me._rowLayout
        End Function

        Public Overrides Sub ResetValue(ByVal component As Object)
        End Sub

        Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        End Sub

        Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>Stand-in for the vendor's column collection editor dialog: lists the columns (read only).</summary>
    Friend Class ColumnEditorDialog
        Inherits System.Windows.Forms.Form

        Friend Sub New(ByVal columns As ColumnsCollection)
            Me.Text = "Columns"
            Dim list As New System.Windows.Forms.ListBox()
            list.Dock = System.Windows.Forms.DockStyle.Fill
            If columns IsNot Nothing Then
                For Each column As UltraGridColumn In columns
                    list.Items.Add(column.Key)
                Next
            End If
            Me.Controls.Add(list)
        End Sub
    End Class

    Partial Public Class ViewStyleBase
        ''' <summary>Called when a column scroll region's header list has been made again: nothing more to do here.</summary>
        Protected Sub OnAfterHeaderListCreated(ByVal csr As ColScrollRegion)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid.Serialization

    ''' <summary>Stand-in for the vendor's grid serialization binder: types are bound by their own names.</summary>
    Public Class Binder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Return Type.GetType(typeName & ", " & assemblyName, False)
        End Function
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid.Design

    ''' <summary>Stand-in for the vendor's IGridDesignInfo: whether the grid is in design mode.</summary>
    Public Interface IGridDesignInfo
        ReadOnly Property DesignMode() As Boolean
    End Interface

End Namespace

Namespace Infragistics.Win

    Partial Public NotInheritable Class XPThemes
        Partial Public NotInheritable Class Explorer
            ''' <summary>The size of an explorer-style expansion button: themes are not drawn here, so the classic 16 x 16.</summary>
            Public Shared Function GetButtonSize(ByVal buttonType As ThemedExplorer.ExplorerButtonType, ByVal buttonState As ThemedExplorer.ExplorerButtonState, ByVal graphics As Graphics) As Size
                Return New Size(16, 16)
            End Function
        End Class
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    Partial Public Class UltraGridCell
        Implements Infragistics.Shared.IKeyedSubObject

        ''' <summary>A cell is keyed by its column's key (the cells collection looks cells up by it).</summary>
        Private Property IKeyedSubObject_Key() As String Implements Infragistics.Shared.IKeyedSubObject.Key
            Get
                Return If(Me.Column Is Nothing, Nothing, Me.Column.Key)
            End Get
            Set(ByVal value As String)
                Throw New NotSupportedException()
            End Set
        End Property

        Private Sub IKeyedSubObject_OnRemovedFromCollection(ByVal collection As Infragistics.Shared.KeyedSubObjectsCollectionBase) Implements Infragistics.Shared.IKeyedSubObject.OnRemovedFromCollection
        End Sub
    End Class

End Namespace
