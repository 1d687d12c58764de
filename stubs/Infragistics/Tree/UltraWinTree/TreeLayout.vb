' Stand-in for the control vendor's grid-bag layout drag and resize support (Infragistics.Win.Layout) and the tree's
' column set layout manager, written from UltraWinTree's callers (UltraTree's drag manager and element, UltraTreeNodeLayoutInfo.vb, the
' cell and header elements); only the members they use. Compiled with the Tree family.
Imports Infragistics.Shared

Namespace Infragistics.Win.Layout

    Partial Public Class LayoutPositionInfo
        Public OriginX As Integer
        Public OriginY As Integer
        Public SpanX As Integer
        Public SpanY As Integer

        Public Sub New(ByVal originX As Integer, ByVal originY As Integer, ByVal spanX As Integer, ByVal spanY As Integer)
            Me.OriginX = originX
            Me.OriginY = originY
            Me.SpanX = spanX
            Me.SpanY = spanY
        End Sub
    End Class

    ''' <summary>What a grid-bag drag strategy asks of the one dragging.</summary>
    Public Interface IGridBagLayoutDragManager
        Function GetLayoutItemElementsFromPoint(ByVal point As Point) As UIElement()
        Function GetResolvedGCs() As Hashtable
        Sub SetResolvedGCs(ByVal resolvedGCs As Hashtable)
        ReadOnly Property ItemBeingDragged() As Object
        Function GetVisibleLayoutItems() As IEnumerable
    End Interface

    Partial Public Class GridBagLayoutDragStrategy
        Private ReadOnly _manager As Object
        Private _dragging As Boolean

        Public Sub New(ByVal manager As Object)
            Me._manager = manager
        End Sub

        Public ReadOnly Property GridBagLayoutDragManager() As IGridBagLayoutDragManager
            Get
                Return TryCast(Me._manager, IGridBagLayoutDragManager)
            End Get
        End Property

        Public Function DragStart(ByVal elements As UIElement(), ByVal mouseOffset As Point) As Boolean
            Me._dragging = elements IsNot Nothing AndAlso elements.Length > 0
            Return Me._dragging
        End Function

        Public Sub DragMove(ByVal clientPos As Point)
        End Sub

        Public Function DragEnd(ByVal clientPos As Point) As Boolean
            Dim wasDragging As Boolean = Me._dragging
            Me._dragging = False
            Return wasDragging
        End Function

        Public Function DragSpanStart(ByVal isDragSpanHorizontal As Boolean, ByVal dragItemsHaveVisibleHeaders As Boolean, ByVal isOnHeader As Boolean, ByVal a As Boolean, ByVal dragItemsHaveVisibleLabels As Boolean) As Boolean
            Me._dragging = True
            Return True
        End Function

        Public Sub DragSpanMove(ByVal clientPos As Point, ByVal dragElement As UIElement, ByVal headerDragItem As Object, ByVal columnDragItem As Object)
        End Sub

        Public Sub DragSpanEnd(ByVal clientPos As Point, ByVal dragElement As UIElement, ByVal headerDragItem As Object, ByVal columnDragItem As Object)
            Me._dragging = False
        End Sub

        Public Sub HideDropIndicator()
        End Sub

        ''' <summary>Leaves the resolved positions as they are: items stand where their layout infos put them.</summary>
        Public Sub EnsureItemDoesntOverlap(ByVal item As Object, ByVal visibleItems As IEnumerable, ByVal resolvedGCs As Hashtable, ByVal right As Boolean, ByVal below As Boolean, ByVal belowFirst As Boolean)
        End Sub
    End Class

    Public Interface IAdjustableLayoutItem
        Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Point, ByVal isHeader As Boolean) As Boolean
        Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point, ByVal isHeader As Boolean) As Boolean
        Sub ApplyAdjustment(ByVal delta As Point, ByVal element As UIElement)
        Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams, ByVal element As UIElement, ByVal resizeDirection As LayoutItemResizeDirection)
        Function CanStartAdjustment(ByVal e As MouseEventArgs, ByVal allowSpanResize As Boolean, ByVal orientation As Orientation, ByVal element As UIElement) As Boolean
        Sub OnNewDeltaX(ByVal newDeltaX As Integer, ByVal element As UIElement)
        Sub OnNewDeltaY(ByVal newDeltaY As Integer, ByVal element As UIElement)
        Function GetAdjustableCursor(ByVal point As Point, ByVal allowSpanResize As Boolean, ByVal resizeDirection As LayoutItemResizeDirection) As Cursor
        Sub OnElementAdjustmentAborted()
    End Interface

End Namespace

Namespace Infragistics.Win.UltraWinTree

    ''' <summary>A layout item of a column being dragged: its header's or its cell's.</summary>
    Public MustInherit Class LayoutItemBase
        Private ReadOnly _column As UltraTreeNodeColumn

        Protected Sub New(ByVal column As UltraTreeNodeColumn)
            Me._column = column
        End Sub

        Public ReadOnly Property OwningColumn() As UltraTreeNodeColumn
            Get
                Return Me._column
            End Get
        End Property
    End Class

    Public Class HeaderLayoutItem
        Inherits LayoutItemBase

        Public Sub New(ByVal column As UltraTreeNodeColumn)
            MyBase.New(column)
        End Sub
    End Class

    Public Class CellLayoutItem
        Inherits LayoutItemBase

        Public Sub New(ByVal column As UltraTreeNodeColumn)
            MyBase.New(column)
        End Sub
    End Class

    ''' <summary>Lays out a column set's columns side by side by their layout infos.</summary>
    Public Class ColumnSetLayoutManager
        Private ReadOnly _columnSet As UltraTreeColumnSet

        Public Sub New(ByVal columnSet As UltraTreeColumnSet)
            Me._columnSet = columnSet
        End Sub

        ''' <summary>The width the column gets when columns fit the tree's width: an even share of it.</summary>
        Friend Function GetColumnAutoFitWidth(ByVal column As UltraTreeNodeColumn, ByVal includeLabel As Boolean) As Integer
            Dim tree As UltraTree = Me._columnSet.Control
            Dim count As Integer = Math.Max(1, Me._columnSet.VisibleColumns.Count)
            If tree Is Nothing Then Return 0
            Return tree.ClientSize.Width \ count
        End Function

        Friend Sub VerifyNodeLayoutPositionInfo()
        End Sub

        ''' <summary>The header area's size: the visible columns' header widths side by side, the tallest height.</summary>
        Friend ReadOnly Property HeaderAreaSize() As Size
            Get
                Dim width As Integer = 0
                Dim height As Integer = 0
                For Each column As UltraTreeNodeColumn In Me._columnSet.VisibleColumns
                    Dim size As Size = column.Metrics.HeaderMetrics.DefaultHeaderSize
                    width += size.Width
                    height = Math.Max(height, size.Height)
                Next
                Return New Size(width, height)
            End Get
        End Property
    End Class

    Partial Public Class UltraTreeColumnSet
        Private _layoutManager As ColumnSetLayoutManager

        Friend ReadOnly Property LayoutManager() As ColumnSetLayoutManager
            Get
                If Me._layoutManager Is Nothing Then Me._layoutManager = New ColumnSetLayoutManager(Me)
                Return Me._layoutManager
            End Get
        End Property
    End Class

    ''' <summary>The tree-wide column settings resolved.</summary>
    Friend Class ColumnSettingsSettingsResolved
        Private ReadOnly _settings As UltraTreeColumnSettings

        Friend Sub New(ByVal settings As UltraTreeColumnSettings)
            Me._settings = settings
        End Sub

        Friend ReadOnly Property AutoFitColumns() As Boolean
            Get
                Return Me._settings.AutoFitColumns = Infragistics.Win.UltraWinTree.AutoFitColumns.ResizeAllColumns
            End Get
        End Property

        Friend ReadOnly Property HasSeparateHeaderAreaInOutlookExpressViewStyle() As Boolean
            Get
                Return Me._settings.OutlookExpressDisplayColumnSet IsNot Nothing
            End Get
        End Property
    End Class

    Public Enum AutoFitColumns
        [Default]
        None
        ResizeAllColumns
    End Enum

    Partial Public Class UltraTreeColumnSettings
        Private _settingsResolved As ColumnSettingsSettingsResolved
        Private _columnSets As ColumnSetsCollection
        Private _autoFitColumns As AutoFitColumns
        Private _outlookExpressDisplayColumnSet As UltraTreeColumnSet

        Friend ReadOnly Property SettingsResolved() As ColumnSettingsSettingsResolved
            Get
                If Me._settingsResolved Is Nothing Then Me._settingsResolved = New ColumnSettingsSettingsResolved(Me)
                Return Me._settingsResolved
            End Get
        End Property

        Public Property AutoFitColumns() As AutoFitColumns
            Get
                Return Me._autoFitColumns
            End Get
            Set(ByVal value As AutoFitColumns)
                Me._autoFitColumns = value
                Me.NotifyPropChange("AutoFitColumns")
            End Set
        End Property

        Public Property OutlookExpressDisplayColumnSet() As UltraTreeColumnSet
            Get
                Return Me._outlookExpressDisplayColumnSet
            End Get
            Set(ByVal value As UltraTreeColumnSet)
                Me._outlookExpressDisplayColumnSet = value
                Me.NotifyPropChange("OutlookExpressDisplayColumnSet")
            End Set
        End Property

        ''' <summary>The column sets defined for the tree.</summary>
        Public ReadOnly Property ColumnSets() As ColumnSetsCollection
            Get
                If Me._columnSets Is Nothing Then
                    Me._columnSets = New ColumnSetsCollection(Me._control)
                    AddHandler Me._columnSets.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._columnSets
            End Get
        End Property

        Public ReadOnly Property HasColumnSets() As Boolean
            Get
                Return Me._columnSets IsNot Nothing AndAlso Me._columnSets.Count > 0
            End Get
        End Property
    End Class

    Partial Public Class UltraTreeNodeColumn
        Friend Sub PerformAutoResize(ByVal autoSizeMode As ColumnAutoSizeMode)
            Me.PerformAutoResize()
        End Sub
    End Class

    Partial Public Class Override
        Friend Sub ResetImageSize()
            Me.ImageSize = New Size(-1, -1)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Shared

    Partial Public MustInherit Class SubObjectBase

        ''' <summary>Writes the Tag under the given name.</summary>
        Protected Sub SerializeTag(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal name As String)
            If Me.ShouldSerializeTag() Then info.AddValue(name, Me.tagValue)
        End Sub

        ''' <summary>Reads the Tag written under the given name.</summary>
        Protected Sub DeserializeTag(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal name As String)
            Me.tagValue = info.GetValue(name, GetType(Object))
        End Sub

    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTree

    Partial Public Class UltraTreeNodeColumn
        Implements Infragistics.Win.Layout.IAdjustableLayoutItem

        ''' <summary>Whether the column's header (isHeader) or cells may be resized in the direction.</summary>
        Private Function AllowsSizing(ByVal isHeader As Boolean, ByVal horizontal As Boolean) As Boolean
            Dim sizing As LayoutSizing = If(isHeader, Me.SettingsResolved.AllowLabelSizing, Me.SettingsResolved.AllowCellSizing)
            If sizing = LayoutSizing.Both Then Return True
            Return sizing = If(horizontal, LayoutSizing.Horizontal, LayoutSizing.Vertical)
        End Function

        Private Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As Point, ByVal isHeader As Boolean) As Boolean Implements Infragistics.Win.Layout.IAdjustableLayoutItem.SupportsLeftRightAdjustmentsFromPoint
            Return Me.AllowsSizing(isHeader, True)
        End Function

        Private Function SupportsUpDownAdjustmentsFromPoint(ByVal point As Point, ByVal isHeader As Boolean) As Boolean Implements Infragistics.Win.Layout.IAdjustableLayoutItem.SupportsUpDownAdjustmentsFromPoint
            Return Me.AllowsSizing(isHeader, False)
        End Function

        ''' <summary>Resizes the header's (label) or the cell's preferred size by the dragged distance.</summary>
        Private Sub ApplyAdjustment(ByVal delta As Point, ByVal element As UIElement) Implements Infragistics.Win.Layout.IAdjustableLayoutItem.ApplyAdjustment
            Dim newSize As New Size(Math.Max(HeaderMetrics.minimumColumnWidth, element.Rect.Width + delta.X), Math.Max(1, element.Rect.Height + delta.Y))
            If TypeOf element Is UltraTreeNodeColumnHeaderUIElement Then
                Me.LayoutInfo.PreferredLabelSize = newSize
            Else
                Me.LayoutInfo.PreferredCellSize = newSize
            End If
        End Sub

        Private Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams, ByVal element As UIElement, ByVal resizeDirection As Infragistics.Win.Layout.LayoutItemResizeDirection) Implements Infragistics.Win.Layout.IAdjustableLayoutItem.GetAdjustmentRange
        End Sub

        Private Function CanStartAdjustment(ByVal e As MouseEventArgs, ByVal allowSpanResize As Boolean, ByVal orientation As Orientation, ByVal element As UIElement) As Boolean Implements Infragistics.Win.Layout.IAdjustableLayoutItem.CanStartAdjustment
            Return e.Button = MouseButtons.Left
        End Function

        Private Sub OnNewDeltaX(ByVal newDeltaX As Integer, ByVal element As UIElement) Implements Infragistics.Win.Layout.IAdjustableLayoutItem.OnNewDeltaX
        End Sub

        Private Sub OnNewDeltaY(ByVal newDeltaY As Integer, ByVal element As UIElement) Implements Infragistics.Win.Layout.IAdjustableLayoutItem.OnNewDeltaY
        End Sub

        Private Function GetAdjustableCursor(ByVal point As Point, ByVal allowSpanResize As Boolean, ByVal resizeDirection As Infragistics.Win.Layout.LayoutItemResizeDirection) As Cursor Implements Infragistics.Win.Layout.IAdjustableLayoutItem.GetAdjustableCursor
            Select Case resizeDirection
                Case Infragistics.Win.Layout.LayoutItemResizeDirection.UpDown, Infragistics.Win.Layout.LayoutItemResizeDirection.VerticalOnly, Infragistics.Win.Layout.LayoutItemResizeDirection.Vertical
                    Return Cursors.HSplit
                Case Infragistics.Win.Layout.LayoutItemResizeDirection.Both, Infragistics.Win.Layout.LayoutItemResizeDirection.All, Infragistics.Win.Layout.LayoutItemResizeDirection.Diagnonal
                    Return Cursors.SizeNWSE
                Case Else
                    Return Cursors.VSplit
            End Select
        End Function

        Private Sub OnElementAdjustmentAborted() Implements Infragistics.Win.Layout.IAdjustableLayoutItem.OnElementAdjustmentAborted
        End Sub

    End Class

    Partial Friend Class UltraTreeNodeColumnDragManager
        Implements Infragistics.Win.Layout.IGridBagLayoutDragManager

        Private _resolvedGCs As Hashtable

        ''' <summary>The elements under the point (in the tree's client coordinates), the innermost first.</summary>
        Private Function GetLayoutItemElementsFromPoint(ByVal point As Point) As UIElement() Implements Infragistics.Win.Layout.IGridBagLayoutDragManager.GetLayoutItemElementsFromPoint
            Dim tree As UltraTree = Me.Control
            If tree Is Nothing OrElse tree.UIElement Is Nothing Then Return New UIElement() {}
            Dim element As UIElement = tree.UIElement.ElementFromPoint(point)
            If element Is Nothing Then Return New UIElement() {}
            Return New UIElement() {element}
        End Function

        Private Function GetResolvedGCs() As Hashtable Implements Infragistics.Win.Layout.IGridBagLayoutDragManager.GetResolvedGCs
            If Me._resolvedGCs Is Nothing Then Me._resolvedGCs = New Hashtable()
            Return Me._resolvedGCs
        End Function

        Private Sub SetResolvedGCs(ByVal resolvedGCs As Hashtable) Implements Infragistics.Win.Layout.IGridBagLayoutDragManager.SetResolvedGCs
            Me._resolvedGCs = resolvedGCs
        End Sub

        Private ReadOnly Property ItemBeingDragged() As Object Implements Infragistics.Win.Layout.IGridBagLayoutDragManager.ItemBeingDragged
            Get
                Return Me._column
            End Get
        End Property

        Private Function GetVisibleLayoutItems() As IEnumerable Implements Infragistics.Win.Layout.IGridBagLayoutDragManager.GetVisibleLayoutItems
            If Me._column.ColumnSet Is Nothing Then Return New Object() {}
            Return Me._column.ColumnSet.VisibleColumns
        End Function

    End Class

End Namespace
