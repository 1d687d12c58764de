' Stand-in for the control vendor's print preview base control and its layout (Infragistics.Win.Printing), not in
' the code base: UltraPrintPreviewControlBase (settings, current page, zoom, the page area), the metrics that lay
' the pages out and scroll them, and the page area elements. Written from UltraPrintPreviewControl,
' UltraPrintPreviewThumbnail and PreviewSettings; only the members they use. The pages are laid out in rows
' (Columns per row, or as many as fit) at the zoom and painted plainly from their recorded pictures.
Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win.UltraWinScrollBar

Namespace Infragistics.Win.Printing

    ''' <summary>The largest scroll values of the page area in each direction.</summary>
    Public Structure ScrollRange
        Public MaximumHorizontalValue As Integer
        Public MaximumVerticalValue As Integer
    End Structure

    ''' <summary>The resolution rulers measure in.</summary>
    Public Class PreviewRulerInfo
        Private _rulerUnitDpi As Single = 100.0F

        Public Property RulerUnitDpi() As Single
            Get
                Return Me._rulerUnitDpi
            End Get
            Set(ByVal value As Single)
                Me._rulerUnitDpi = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Where each page lies at the current zoom (pixels, before scrolling), the scroll bars over that area, and the
    ''' history of views (zoom and scroll position) the user can go back and forth in.
    ''' </summary>
    Public Class PreviewMetrics

        Private Const PageSpacing As Integer = 10

        Private ReadOnly _control As UltraPrintPreviewControlBase
        Private ReadOnly _vertical As ScrollBarInfo
        Private ReadOnly _horizontal As ScrollBarInfo
        Private ReadOnly _rulerInfo As New PreviewRulerInfo()
        Private _pageRects As Rectangle() = New Rectangle() {}
        Private _extent As Size
        Private _dirty As Boolean = True
        Private _verifying As Boolean
        Private _visibleZoom As Double = 1.0
        Private ReadOnly _history As New List(Of Double())()
        Private _historyIndex As Integer = -1

        Friend Sub New(ByVal control As UltraPrintPreviewControlBase)
            Me._control = control
            Me._vertical = New ScrollBarInfo(control, Orientation.Vertical, Nothing)
            Me._horizontal = New ScrollBarInfo(control, Orientation.Horizontal, Nothing)
            AddHandler Me._vertical.ValueChanged, AddressOf Me.OnScrollValueChanged
            AddHandler Me._horizontal.ValueChanged, AddressOf Me.OnScrollValueChanged
        End Sub

        Public ReadOnly Property VerticalScrollInfo() As ScrollBarInfo
            Get
                Me.Verify()
                Return Me._vertical
            End Get
        End Property

        Public ReadOnly Property HorizontalScrollInfo() As ScrollBarInfo
            Get
                Me.Verify()
                Return Me._horizontal
            End Get
        End Property

        Public ReadOnly Property RulerInfo() As PreviewRulerInfo
            Get
                Return Me._rulerInfo
            End Get
        End Property

        Public ReadOnly Property IsVerifyingMetrics() As Boolean
            Get
                Return Me._verifying
            End Get
        End Property

        ''' <summary>The zoom the pages are shown at (the fitted zoom in AutoFlow mode).</summary>
        Public ReadOnly Property VisibleZoom() As Double
            Get
                Me.Verify()
                Return Me._visibleZoom
            End Get
        End Property

        ''' <summary>The rectangle of the page at pageIndex in page area coordinates, scrolled.</summary>
        Friend Function GetPageRect(ByVal pageIndex As Integer) As Rectangle
            Me.Verify()
            If pageIndex < 0 OrElse pageIndex >= Me._pageRects.Length Then Return Rectangle.Empty
            Dim r As Rectangle = Me._pageRects(pageIndex)
            r.Offset(-Me._horizontal.Value, -Me._vertical.Value)
            Return r
        End Function

        Friend ReadOnly Property PageRectCount() As Integer
            Get
                Me.Verify()
                Return Me._pageRects.Length
            End Get
        End Property

        Friend Sub Invalidate()
            Me._dirty = True
        End Sub

        Public Sub OnPreviewPagesReset()
            Me._dirty = True
            Me._control.InvalidateElements()
        End Sub

        Public Sub OnPreviewPagesGenerated()
            Me._dirty = True
            Me._control.OnVisiblePreviewPagesChanged()
            Me._control.InvalidateElements()
        End Sub

        ''' <summary>Lays the pages out in rows at the zoom and sets the scroll ranges to what exceeds the page area.</summary>
        Friend Sub Verify()
            If Not Me._dirty OrElse Me._verifying Then Return
            Me._verifying = True
            Try
                Me._dirty = False
                Dim count As Integer = Me._control.PageCount
                Dim area As Rectangle = Me._control.PageAreaRect
                Dim dpi As Single = 96.0F
                Dim sizes(count - 1) As Size
                For i As Integer = 0 To count - 1
                    Dim page As UltraPreviewPageInfo = Me._control.GetPreviewPage(i)
                    sizes(i) = If(page Is Nothing, New Size(850, 1100), page.PageSize)
                Next

                Dim zoom As Double = Me._control.Settings.Zoom
                Dim columns As Integer = Me._control.Settings.Columns
                If Me._control.Settings.ZoomMode = ZoomMode.AutoFlow AndAlso count > 0 Then
                    ' Fit a page's height (and, with Rows set, that many rows) into the area.
                    Dim rows As Integer = Math.Max(1, Me._control.Settings.Rows)
                    Dim pageHeight As Double = sizes(0).Height * dpi / 100.0
                    If pageHeight > 0 Then zoom = Me._control.EnsureZoomIsInRange((area.Height - PageSpacing * (rows + 1)) / (pageHeight * rows))
                End If
                Me._visibleZoom = zoom

                Dim rects(count - 1) As Rectangle
                Dim x As Integer = PageSpacing
                Dim y As Integer = PageSpacing
                Dim rowHeight As Integer = 0
                Dim inRow As Integer = 0
                Dim width As Integer = 0
                For i As Integer = 0 To count - 1
                    Dim w As Integer = Math.Max(1, CInt(sizes(i).Width * dpi / 100.0 * zoom))
                    Dim h As Integer = Math.Max(1, CInt(sizes(i).Height * dpi / 100.0 * zoom))
                    Dim rowFull As Boolean = If(columns > 0, inRow >= columns, inRow > 0 AndAlso x + w + PageSpacing > area.Width)
                    If rowFull Then
                        x = PageSpacing
                        y += rowHeight + PageSpacing
                        rowHeight = 0
                        inRow = 0
                    End If
                    rects(i) = New Rectangle(x, y, w, h)
                    x += w + PageSpacing
                    width = Math.Max(width, x)
                    rowHeight = Math.Max(rowHeight, h)
                    inRow += 1
                Next
                Me._pageRects = rects
                Me._extent = New Size(width, y + rowHeight + PageSpacing)

                Dim range As ScrollRange = Me.CalculateVisibleAreaScrollRange()
                Me.SetRange(Me._vertical, range.MaximumVerticalValue, Math.Max(1, area.Height))
                Me.SetRange(Me._horizontal, range.MaximumHorizontalValue, Math.Max(1, area.Width))
            Finally
                Me._verifying = False
            End Try
        End Sub

        Private Sub SetRange(ByVal info As ScrollBarInfo, ByVal maximumValue As Integer, ByVal page As Integer)
            info.Minimum = 0
            info.LargeChange = page
            info.SmallChange = Math.Max(1, page \ 10)
            info.Maximum = maximumValue + page - 1
            If info.Value > maximumValue Then info.Value = maximumValue
        End Sub

        Public Function CalculateVisibleAreaScrollRange() As ScrollRange
            Dim area As Rectangle = Me._control.PageAreaRect
            Dim range As New ScrollRange()
            range.MaximumHorizontalValue = Math.Max(0, Me._extent.Width - area.Width)
            range.MaximumVerticalValue = Math.Max(0, Me._extent.Height - area.Height)
            Return range
        End Function

        ''' <summary>Scrolls so the page at pageIndex is in view (its top at the top when it was not).</summary>
        Public Sub EnsurePageIsInView(ByVal pageIndex As Integer)
            Me.Verify()
            If pageIndex < 0 OrElse pageIndex >= Me._pageRects.Length Then Return
            Dim r As Rectangle = Me._pageRects(pageIndex)
            Dim area As Rectangle = Me._control.PageAreaRect
            If r.Top - PageSpacing < Me._vertical.Value OrElse r.Bottom > Me._vertical.Value + area.Height Then
                Me._vertical.Value = Math.Min(Me.CalculateVisibleAreaScrollRange().MaximumVerticalValue, Math.Max(0, r.Top - PageSpacing))
            End If
            If r.Left - PageSpacing < Me._horizontal.Value OrElse r.Right > Me._horizontal.Value + area.Width Then
                Me._horizontal.Value = Math.Min(Me.CalculateVisibleAreaScrollRange().MaximumHorizontalValue, Math.Max(0, r.Left - PageSpacing))
            End If
        End Sub

        ''' <summary>The index of the first page whose bottom is below the top of the view.</summary>
        Friend Function GetFirstVisiblePageIndex() As Integer
            Me.Verify()
            For i As Integer = 0 To Me._pageRects.Length - 1
                If Me._pageRects(i).Bottom > Me._vertical.Value Then Return i
            Next
            Return Me._pageRects.Length - 1
        End Function

        Public Function ScrollToNextPage() As Boolean
            Dim index As Integer = Me.GetFirstVisiblePageIndex() + 1
            If index >= Me._pageRects.Length Then Return False
            Dim old As Integer = Me._vertical.Value
            Me._vertical.Value = Math.Min(Me.CalculateVisibleAreaScrollRange().MaximumVerticalValue, Math.Max(0, Me._pageRects(index).Top - PageSpacing))
            Return old <> Me._vertical.Value
        End Function

        Public Function ScrollToPreviousPage() As Boolean
            Dim index As Integer = Me.GetFirstVisiblePageIndex()
            If index < 0 Then Return False
            If Me._pageRects(index).Top - PageSpacing >= Me._vertical.Value AndAlso index > 0 Then index -= 1
            Dim old As Integer = Me._vertical.Value
            Me._vertical.Value = Math.Max(0, Me._pageRects(index).Top - PageSpacing)
            Return old <> Me._vertical.Value
        End Function

        Private Sub OnScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Me._verifying Then Return
            Me._control.OnScrolled()
        End Sub

#Region "View history"

        Friend Sub RecordView()
            While Me._history.Count > Me._historyIndex + 1
                Me._history.RemoveAt(Me._history.Count - 1)
            End While
            Me._history.Add(New Double() {Me._control.Settings.Zoom, Me._horizontal.Value, Me._vertical.Value})
            Me._historyIndex = Me._history.Count - 1
            Me._control.RaiseViewHistoryChanged()
        End Sub

        Public ReadOnly Property CanGoToPreviousView() As Boolean
            Get
                Return Me._historyIndex > 0
            End Get
        End Property

        Public ReadOnly Property CanGoToNextView() As Boolean
            Get
                Return Me._historyIndex >= 0 AndAlso Me._historyIndex < Me._history.Count - 1
            End Get
        End Property

        Public Sub GoToPreviousView()
            If Not Me.CanGoToPreviousView Then Return
            Me._historyIndex -= 1
            Me.ApplyView(Me._history(Me._historyIndex))
        End Sub

        Public Sub GoToNextView()
            If Not Me.CanGoToNextView Then Return
            Me._historyIndex += 1
            Me.ApplyView(Me._history(Me._historyIndex))
        End Sub

        Public Sub ResetViewHistory(ByVal keepCurrentView As Boolean)
            Me._history.Clear()
            Me._historyIndex = -1
            If keepCurrentView Then Me.RecordView() Else Me._control.RaiseViewHistoryChanged()
        End Sub

        Private Sub ApplyView(ByVal view As Double())
            Me._control.Settings.Zoom = view(0)
            Me.Verify()
            Me._horizontal.Value = CInt(Math.Min(view(1), Me.CalculateVisibleAreaScrollRange().MaximumHorizontalValue))
            Me._vertical.Value = CInt(Math.Min(view(2), Me.CalculateVisibleAreaScrollRange().MaximumVerticalValue))
            Me._control.RaiseViewHistoryChanged()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' The base of the preview control and its thumbnail: display settings, the current page, zoom within the
    ''' derived control's limits, and the page area that shows the derived control's preview pages.
    ''' </summary>
    Public MustInherit Class UltraPrintPreviewControlBase
        Inherits UltraControlBase
        Implements ISupportInitialize

        Private _settings As PreviewSettings
        Private _metrics As PreviewMetrics
        Private _controlElement As PreviewControlUIElement
        Private _currentPage As Integer = 1
        Private _initializing As Integer
        Private _subObjectHandler As SubObjectPropChangeEventHandler

        Public Event CurrentPageChanged As EventHandler
        Public Event VisiblePreviewPagesChanged As EventHandler

        Protected Sub New()
            Me.SetStyle(ControlStyles.Selectable, True)
        End Sub

#Region "What the derived controls give"

        Public MustOverride ReadOnly Property PageCount() As Integer

        Protected Friend MustOverride Function GetPreviewPage(ByVal pageIndex As Integer) As UltraPreviewPageInfo

        Protected Friend Overridable ReadOnly Property DefaultZoomIncrements() As Double()
            Get
                Return New Double() {0.25, 0.5, 0.75, 1.0, 1.5, 2.0}
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property MinimumZoom() As Double
            Get
                Return 0.05
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property MaximumZoom() As Double
            Get
                Return 10.0
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultZoom() As Double
            Get
                Return 1.0
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultZoomMode() As ZoomMode
            Get
                Return ZoomMode.Standard
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultAcceptsFocus() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property DefaultPageNumberDisplayStyle() As PageNumberDisplayStyle
            Get
                Return PageNumberDisplayStyle.None
            End Get
        End Property

        ''' <summary>The text shown in the page area when there are no pages.</summary>
        Protected Friend Overridable ReadOnly Property PageAreaMessage() As String
            Get
                Return String.Empty
            End Get
        End Property

#End Region

#Region "Settings, metrics, current page"

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Settings() As PreviewSettings
            Get
                If Me._settings Is Nothing Then
                    Me._settings = New PreviewSettings(Me)
                    AddHandler Me._settings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                End If
                Return Me._settings
            End Get
        End Property

        Friend ReadOnly Property Metrics() As PreviewMetrics
            Get
                If Me._metrics Is Nothing Then Me._metrics = New PreviewMetrics(Me)
                Return Me._metrics
            End Get
        End Property

        ''' <summary>The current page, from 1 to PageCount; setting it brings the page into view.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property CurrentPage() As Integer
            Get
                Return Math.Max(1, Math.Min(Me._currentPage, Math.Max(1, Me.PageCount)))
            End Get
            Set(ByVal value As Integer)
                value = Math.Max(1, Math.Min(value, Math.Max(1, Me.PageCount)))
                Me.Metrics.EnsurePageIsInView(value - 1)
                Me.SetCurrentPage(value)
            End Set
        End Property

        Private Sub SetCurrentPage(ByVal value As Integer)
            If Me._currentPage = value Then Return
            Me._currentPage = value
            Me.InvalidateElements()
            RaiseEvent CurrentPageChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property HasNextPage() As Boolean
            Get
                Return Me.CurrentPage < Me.PageCount
            End Get
        End Property

        Public ReadOnly Property HasPreviousPage() As Boolean
            Get
                Return Me.CurrentPage > 1 AndAlso Me.PageCount > 0
            End Get
        End Property

        ''' <summary>Called by the metrics when the view scrolls: the first page in view becomes current.</summary>
        Friend Sub OnScrolled()
            If Me.PageCount > 0 Then Me.SetCurrentPage(Me.Metrics.GetFirstVisiblePageIndex() + 1)
            Me.InvalidateElements()
            Me.OnVisiblePreviewPagesChanged()
        End Sub

        Friend Sub OnVisiblePreviewPagesChanged()
            RaiseEvent VisiblePreviewPagesChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Called when the derived control has new pages: lays them out again and starts the view history.</summary>
        Protected Friend Sub OnPreviewPagesGenerated()
            Me.Metrics.OnPreviewPagesGenerated()
            Me.Metrics.ResetViewHistory(True)
            If Me._currentPage > Me.PageCount Then Me.SetCurrentPage(Math.Max(1, Me.PageCount))
        End Sub

        Friend Sub RaiseViewHistoryChanged()
            Dim control As UltraPrintPreviewControl = TryCast(Me, UltraPrintPreviewControl)
            If control IsNot Nothing Then control.OnViewHistoryChanged(EventArgs.Empty)
        End Sub

#End Region

#Region "Zoom"

        Public ReadOnly Property MinimumZoomResolved() As Double
            Get
                Return Me.MinimumZoom
            End Get
        End Property

        Public ReadOnly Property MaximumZoomResolved() As Double
            Get
                Return Me.MaximumZoom
            End Get
        End Property

        Friend Function EnsureZoomIsInRange(ByVal zoom As Double) As Double
            Return Math.Max(Me.MinimumZoomResolved, Math.Min(Me.MaximumZoomResolved, zoom))
        End Function

        ''' <summary>Moves the zoom to the next smaller (zoomOut) or larger increment; False when it is already at the end.</summary>
        Public Function ChangeZoomUsingIncrements(ByVal zoomOut As Boolean) As Boolean
            Dim current As Double = Me.Metrics.VisibleZoom
            Dim increments As Double() = Me.DefaultZoomIncrements
            Dim target As Double = current
            If zoomOut Then
                For i As Integer = increments.Length - 1 To 0 Step -1
                    If increments(i) < current - 0.0001 Then
                        target = increments(i)
                        Exit For
                    End If
                Next
            Else
                For i As Integer = 0 To increments.Length - 1
                    If increments(i) > current + 0.0001 Then
                        target = increments(i)
                        Exit For
                    End If
                Next
            End If
            target = Me.EnsureZoomIsInRange(target)
            If target = current Then Return False
            Me.Settings.ZoomMode = ZoomMode.Standard
            Me.Settings.Zoom = target
            Me.Metrics.RecordView()
            Return True
        End Function

#End Region

#Region "Initialisation"

        <Browsable(False)> _
        Public ReadOnly Property IsInitializing() As Boolean
            Get
                Return Me._initializing > 0
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            Me._initializing += 1
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If Me._initializing > 0 Then Me._initializing -= 1
            If Me._initializing = 0 Then Me.OnEndInit()
        End Sub

        Protected Overridable Sub OnEndInit()
            Me.InvalidateElements()
        End Sub

#End Region

#Region "Appearances"

        Friend Overridable Sub ResolvePageAreaAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.Settings.HasAppearance Then Me.Settings.Appearance.MergeData(appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = SystemColors.AppWorkspace
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

        Friend Overridable Sub ResolvePageAppearance(ByVal page As UltraPreviewPageInfo, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If page IsNot Nothing AndAlso page.PageIndex + 1 = Me.CurrentPage AndAlso Me.Settings.HasCurrentPageAppearance Then
                Me.Settings.CurrentPageAppearance.MergeData(appearance, requestedProps)
            End If
            If Me.Settings.HasPageAppearance Then Me.Settings.PageAppearance.MergeData(appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appearance.BackColor = Color.White
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub

        Friend Overridable Sub ResolvePageNumberAppearance(ByVal pageNumber As Integer, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If pageNumber = Me.CurrentPage AndAlso Me.Settings.HasCurrentPageNumberAppearance Then
                Me.Settings.CurrentPageNumberAppearance.MergeData(appearance, requestedProps)
            End If
            Me.ResolveDefaultPageNumberAppearance(appearance, requestedProps)
        End Sub

        Friend Sub ResolveDefaultPageNumberAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            If Me.Settings.HasPageNumberAppearance Then Me.Settings.PageNumberAppearance.MergeData(appearance, requestedProps)
            If (requestedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appearance.ForeColor = SystemColors.ControlText
                requestedProps = requestedProps And Not AppearancePropFlags.ForeColor
            End If
        End Sub

        Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
            Get
                If Me._subObjectHandler Is Nothing Then Me._subObjectHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
                Return Me._subObjectHandler
            End Get
        End Property

        ''' <summary>A change of the settings lays the pages out again and is passed on as the control's change.</summary>
        Protected Overridable Sub OnSubObjectPropChanged(ByVal propChangeInfo As PropChangeInfo)
            If Me._settings IsNot Nothing AndAlso propChangeInfo.Source Is Me._settings Then
                If TypeOf propChangeInfo.PropId Is UltraPrintPreviewControlPropertyIds Then
                    Select Case CType(propChangeInfo.PropId, UltraPrintPreviewControlPropertyIds)
                        Case UltraPrintPreviewControlPropertyIds.AcceptsFocus
                            Me.SetStyle(ControlStyles.Selectable, Me._settings.AcceptsFocus)
                    End Select
                End If
                Me.Metrics.Invalidate()
                Me.InvalidateElements()
                Me.NotifyPropChange(UltraPrintPreviewControlPropertyIds.Zoom, propChangeInfo)
            End If
        End Sub

#End Region

#Region "Elements"

        ''' <summary>The mouse cursors of the preview's mouse actions (the system's nearest ones).</summary>
        Friend Enum CursorType
            HandOpen
            HandClosed
            SnapShot
            DynamicZoom
            ZoomIn
            ZoomOut
            ZoomNotAllowed
        End Enum

        Friend Shared Function GetCursor(ByVal type As CursorType) As Cursor
            Select Case type
                Case CursorType.HandOpen
                    Return Cursors.Hand
                Case CursorType.HandClosed
                    Return Cursors.SizeAll
                Case CursorType.SnapShot
                    Return Cursors.Cross
                Case CursorType.DynamicZoom
                    Return Cursors.SizeNS
                Case CursorType.ZoomNotAllowed
                    Return Cursors.No
            End Select
            Return Cursors.Default
        End Function

        ''' <summary>Ends a drag in progress in the control's elements.</summary>
        Friend Sub TerminateCapture()
            If Me._controlElement IsNot Nothing Then Me._controlElement.TerminateCapture()
        End Sub

        Friend Sub DirtyChildElements(ByVal invalidate As Boolean)
            If Me._controlElement IsNot Nothing Then Me._controlElement.DirtyChildElements(invalidate)
        End Sub

        Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
            Get
                If Me._controlElement Is Nothing Then Me._controlElement = New PreviewControlUIElement(Me)
                Return Me._controlElement
            End Get
        End Property

        ''' <summary>The part of the client area the pages show in (less the scroll bars that are shown).</summary>
        Friend ReadOnly Property PageAreaRect() As Rectangle
            Get
                Dim r As Rectangle = Me.ClientRectangle
                If Me.Settings.ShowVerticalScrollBar <> ScrollBarDisplayStyle.Never Then r.Width -= SystemInformation.VerticalScrollBarWidth
                If Me.Settings.ShowHorizontalScrollBar <> ScrollBarDisplayStyle.Never Then r.Height -= SystemInformation.HorizontalScrollBarHeight
                Return r
            End Get
        End Property

        ''' <summary>Lays out and repaints the pages.</summary>
        Friend Sub InvalidateElements()
            If Me._metrics IsNot Nothing Then Me._metrics.Invalidate()
            If Me._controlElement IsNot Nothing Then Me._controlElement.DirtyChildElements()
            Me.Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            Me.InvalidateElements()
        End Sub

#End Region

    End Class

    ''' <summary>The preview control's element: the page area and the two scroll bars.</summary>
    Public Class PreviewControlUIElement
        Inherits ControlUIElementBase

        Public Sub New(ByVal control As UltraPrintPreviewControlBase)
            MyBase.New(control, control)
        End Sub

        Private ReadOnly Property Preview() As UltraPrintPreviewControlBase
            Get
                Return CType(Me.Control, UltraPrintPreviewControlBase)
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim preview As UltraPrintPreviewControlBase = Me.Preview
            Dim area As Rectangle = preview.PageAreaRect
            Dim pageArea As New PreviewPageAreaUIElement(Me)
            pageArea.Rect = area
            Me.ChildElements.Add(pageArea)
            Dim metrics As PreviewMetrics = preview.Metrics
            metrics.Verify()
            If preview.Settings.ShowVerticalScrollBar <> ScrollBarDisplayStyle.Never Then
                Dim v As New ScrollBarUIElement(Me, metrics.VerticalScrollInfo)
                v.Rect = New Rectangle(area.Right, area.Top, SystemInformation.VerticalScrollBarWidth, area.Height)
                Me.ChildElements.Add(v)
            End If
            If preview.Settings.ShowHorizontalScrollBar <> ScrollBarDisplayStyle.Never Then
                Dim h As New ScrollBarUIElement(Me, metrics.HorizontalScrollInfo)
                h.Rect = New Rectangle(area.Left, area.Bottom, area.Width, SystemInformation.HorizontalScrollBarHeight)
                Me.ChildElements.Add(h)
            End If
        End Sub
    End Class

    ''' <summary>The area the pages are shown in; the mouse pans (hand) or zooms (zoom in/out) here.</summary>
    Public Class PreviewPageAreaUIElement
        Inherits UIElement

        Private _currentMouseAction As PreviewMouseAction = PreviewMouseAction.None
        Private _lastPoint As Point

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Private ReadOnly Property Preview() As UltraPrintPreviewControlBase
            Get
                Return CType(Me.Control, UltraPrintPreviewControlBase)
            End Get
        End Property

        ''' <summary>The mouse action of the drag in progress.</summary>
        Public ReadOnly Property CurrentMouseAction() As PreviewMouseAction
            Get
                Return Me._currentMouseAction
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.Preview.ResolvePageAreaAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            Dim preview As UltraPrintPreviewControlBase = Me.Preview
            Dim metrics As PreviewMetrics = preview.Metrics
            For i As Integer = 0 To metrics.PageRectCount - 1
                Dim r As Rectangle = metrics.GetPageRect(i)
                r.Offset(Me.Rect.Location)
                If Not r.IntersectsWith(Me.Rect) Then Continue For
                Dim page As New PreviewPageUIElement(Me, preview.GetPreviewPage(i), i)
                page.Rect = r
                Me.ChildElements.Add(page)
            Next
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If Me.Preview.PageCount > 0 Then Return
            Dim message As String = Me.Preview.PageAreaMessage
            If String.IsNullOrEmpty(message) Then Return
            Dim format As New StringFormat()
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            drawParams.Graphics.DrawString(message, Me.Control.Font, SystemBrushes.ControlText, RectangleF.op_Implicit(Me.Rect), format)
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            If e.Button <> MouseButtons.Left Then Return False
            Dim control As UltraPrintPreviewControl = TryCast(Me.Preview, UltraPrintPreviewControl)
            Me._currentMouseAction = If(control Is Nothing, PreviewMouseAction.None, control.MouseActionResolved)
            Me._lastPoint = New Point(e.X, e.Y)
            Select Case Me._currentMouseAction
                Case PreviewMouseAction.ZoomIn
                    Me.Preview.ChangeZoomUsingIncrements(False)
                Case PreviewMouseAction.ZoomOut
                    Me.Preview.ChangeZoomUsingIncrements(True)
            End Select
            captureMouseForElement = Me
            Return True
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            If Me._currentMouseAction <> PreviewMouseAction.Hand Then Return
            Dim metrics As PreviewMetrics = Me.Preview.Metrics
            Dim range As ScrollRange = metrics.CalculateVisibleAreaScrollRange()
            metrics.HorizontalScrollInfo.Value = Math.Max(0, Math.Min(range.MaximumHorizontalValue, metrics.HorizontalScrollInfo.Value - (e.X - Me._lastPoint.X)))
            metrics.VerticalScrollInfo.Value = Math.Max(0, Math.Min(range.MaximumVerticalValue, metrics.VerticalScrollInfo.Value - (e.Y - Me._lastPoint.Y)))
            Me._lastPoint = New Point(e.X, e.Y)
        End Sub

        Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
            Me._currentMouseAction = PreviewMouseAction.None
            Return True
        End Function

        Protected Overrides Sub OnCaptureAborted()
            Me._currentMouseAction = PreviewMouseAction.None
        End Sub
    End Class

    ''' <summary>One preview page: its recorded picture scaled into the element, with a border.</summary>
    Public Class PreviewPageUIElement
        Inherits UIElement

        Private ReadOnly _page As UltraPreviewPageInfo
        Private ReadOnly _pageIndex As Integer

        Public Sub New(ByVal parent As PreviewPageAreaUIElement, ByVal page As UltraPreviewPageInfo, ByVal pageIndex As Integer)
            MyBase.New(parent)
            Me._page = page
            Me._pageIndex = pageIndex
        End Sub

        Public ReadOnly Property Page() As UltraPreviewPageInfo
            Get
                Return Me._page
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            CType(Me.Control, UltraPrintPreviewControlBase).ResolvePageAppearance(Me._page, appearance, requestedProps)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            If Me._page IsNot Nothing AndAlso Me._page.Image IsNot Nothing Then
                drawParams.Graphics.DrawImage(Me._page.Image, Me.RectInsideBorders)
            End If
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim thumbnail As UltraPrintPreviewThumbnail = TryCast(Me.Control, UltraPrintPreviewThumbnail)
            If thumbnail IsNot Nothing AndAlso e.Button = MouseButtons.Left AndAlso thumbnail.PreviewControl IsNot Nothing Then
                ' A click on a thumbnail page makes that page the preview control's current page.
                thumbnail.PreviewControl.CurrentPage = Me._pageIndex + 1
                Return True
            End If
            Return False
        End Function
    End Class

    ''' <summary>The thumbnail's outline of the part of the preview control's pages in view.</summary>
    Public Class PreviewPageViewBoxUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property
    End Class

End Namespace
