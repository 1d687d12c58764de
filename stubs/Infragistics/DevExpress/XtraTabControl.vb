' Stand-in for the other vendor's tab control (DevExpress.XtraTab: XtraTabControl, its page collection and the
' IXtraTab/IXtraTabPage interfaces; its view info and painter), which Infragistics' XtraTabPage.vb and
' TabDrawArgs.vb belong to. Written from those callers: the control holds the pages, shows the selected one
' below a strip of plainly painted headers and selects a page by its header.
Imports DevExpress.Utils
Imports DevExpress.XtraTab.Drawing
Imports DevExpress.XtraTab.ViewInfo

Namespace DevExpress.XtraTab

    Public Interface IXtraTab
        ReadOnly Property Images() As ImageList
    End Interface

    Public Interface IXtraTabPage
        ReadOnly Property TabControl() As IXtraTab
        Property Image() As Image
        Property ImageIndex() As Integer
        ReadOnly Property HeaderStyle() As ViewStyle
        ReadOnly Property HeaderPressedStyle() As ViewStyle
        ReadOnly Property HeaderHotTrackedStyle() As ViewStyle
        ReadOnly Property HeaderDisabledStyle() As ViewStyle
    End Interface

    Public Delegate Sub TabPageChangedEventHandler(ByVal sender As Object, ByVal e As TabPageChangedEventArgs)

    ''' <summary>The pages of a tab control, in header order.</summary>
    Partial Public Class XtraTabPageCollection
        Inherits CollectionBase

        Private _owner As XtraTabControl

        Public Sub New(ByVal owner As XtraTabControl)
            _owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As XtraTabPage
            Get
                Return CType(List(index), XtraTabPage)
            End Get
        End Property

        Public Function Add(ByVal page As XtraTabPage) As XtraTabPage
            ' A page belongs to one tab control at a time.
            If page.TabControl IsNot Nothing AndAlso page.TabControl IsNot _owner Then Return page
            List.Add(page)
            Return page
        End Function

        Public Function Add(ByVal text As String) As XtraTabPage
            Dim page As New XtraTabPage()
            page.Text = text
            Return Add(page)
        End Function

        Public Sub Remove(ByVal page As XtraTabPage)
            If List.Contains(page) Then List.Remove(page)
        End Sub

        Public Function IndexOf(ByVal page As XtraTabPage) As Integer
            Return List.IndexOf(page)
        End Function

        Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
            _owner.OnPageAdded(CType(value, XtraTabPage))
        End Sub

        Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
            _owner.OnPageRemoved(CType(value, XtraTabPage))
        End Sub
    End Class

    ''' <summary>A control of pages, one shown at a time below the pages' headers.</summary>
    Partial Public Class XtraTabControl
        Inherits Control
        Implements IXtraTab

        Private _pages As XtraTabPageCollection
        Private _selected As XtraTabPage
        Private _styles As New Dictionary(Of String, ViewStyle)()
        Private _viewInfo As BaseTabControlViewInfo
        Private _painter As New BaseTabPainter()
        Private _images As New ImageList()

        Public Event SelectedPageChanged As TabPageChangedEventHandler

        Public Sub New()
            _pages = New XtraTabPageCollection(Me)
            _viewInfo = New BaseTabControlViewInfo(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>The images the pages' image indexes pick from.</summary>
        Public ReadOnly Property Images() As ImageList Implements IXtraTab.Images
            Get
                Return _images
            End Get
        End Property

        Public ReadOnly Property TabPages() As XtraTabPageCollection
            Get
                Return _pages
            End Get
        End Property

        Public ReadOnly Property ViewInfoCore() As BaseTabControlViewInfo
            Get
                Return _viewInfo
            End Get
        End Property

        Public ReadOnly Property PainterCore() As BaseTabPainter
            Get
                Return _painter
            End Get
        End Property

        Public Property SelectedTabPage() As XtraTabPage
            Get
                Return _selected
            End Get
            Set(ByVal value As XtraTabPage)
                If value Is _selected Then Return
                If value IsNot Nothing AndAlso (_pages.IndexOf(value) < 0 OrElse Not value.PageVisible OrElse Not value.PageEnabled) Then Return
                Dim prev As XtraTabPage = _selected
                _selected = value
                LayoutChanged()
                RaiseEvent SelectedPageChanged(Me, New TabPageChangedEventArgs(prev, value))
            End Set
        End Property

        Public Property SelectedTabPageIndex() As Integer
            Get
                Return _pages.IndexOf(_selected)
            End Get
            Set(ByVal value As Integer)
                SelectedTabPage = If(value >= 0 AndAlso value < _pages.Count, _pages(value), Nothing)
            End Set
        End Property

        ''' <summary>The style of the given name, made with the control's colours the first time it is asked for.</summary>
        Public Function GetStyleByViewName(ByVal name As String) As ViewStyle
            Dim style As ViewStyle = Nothing
            If Not _styles.TryGetValue(name, style) Then
                style = New ViewStyle(name)
                style.BackColor = SystemColors.Control
                _styles.Add(name, style)
            End If
            Return style
        End Function

        Friend Sub OnPageAdded(ByVal page As XtraTabPage)
            page.SetTabControl(Me)
            Controls.Add(page)
            If _selected Is Nothing AndAlso page.PageVisible AndAlso page.PageEnabled Then SelectedTabPage = page Else LayoutChanged()
        End Sub

        Friend Sub OnPageRemoved(ByVal page As XtraTabPage)
            If page.TabControl Is Me Then page.SetTabControl(Nothing)
            Controls.Remove(page)
            If page Is _selected Then
                ' The page removed is the previous page of the one selected in its place.
                For Each p As XtraTabPage In _pages
                    If p.PageVisible AndAlso p.PageEnabled Then
                        SelectedTabPage = p
                        Exit For
                    End If
                Next
                If _selected Is page Then _selected = Nothing
            End If
            LayoutChanged()
        End Sub

        ''' <summary>Lays the headers and the selected page out again and repaints.</summary>
        Public Sub LayoutChanged()
            If _selected IsNot Nothing AndAlso Not _selected.PageVisible Then _selected = Nothing
            _viewInfo.Calc(ClientRectangle)
            For Each page As XtraTabPage In _pages
                If page Is _selected Then
                    page.Visible = True
                    page.Bounds = _viewInfo.PageClientBounds
                Else
                    page.Visible = False
                End If
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            LayoutChanged()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim page As XtraTabPage = _viewInfo.PageAt(e.Location)
            If page IsNot Nothing Then SelectedTabPage = page
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Using cache As New DevExpress.Utils.Drawing.GraphicsCache(e)
                _painter.Draw(New TabDrawArgs(cache, _viewInfo, ClientRectangle))
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTab.ViewInfo

    ''' <summary>Where a tab control's headers and page client area lie.</summary>
    Public Class BaseTabControlViewInfo
        Private _owner As XtraTabControl
        Private _headers As New List(Of KeyValuePair(Of XtraTabPage, Rectangle))()
        Private _pageClient As Rectangle
        Private _headerInfo As BaseTabHeaderViewInfo

        Public Sub New(ByVal owner As XtraTabControl)
            _owner = owner
        End Sub

        Public Sub New(ByVal tabControl As IXtraTab)
            Me.New(TryCast(tabControl, XtraTabControl))
        End Sub

        ''' <summary>The layout of the headers, when a paint style's registrator made one.</summary>
        Public Property HeaderInfo() As BaseTabHeaderViewInfo
            Get
                Return _headerInfo
            End Get
            Set(ByVal value As BaseTabHeaderViewInfo)
                _headerInfo = value
            End Set
        End Property

        ''' <summary>The page area with its frame: the page client area and the line around it.</summary>
        Public ReadOnly Property PageBounds() As Rectangle
            Get
                Return Rectangle.Inflate(_pageClient, 1, 1)
            End Get
        End Property

        Public ReadOnly Property TabControl() As XtraTabControl
            Get
                Return _owner
            End Get
        End Property

        Public ReadOnly Property HeaderBounds() As List(Of KeyValuePair(Of XtraTabPage, Rectangle))
            Get
                Return _headers
            End Get
        End Property

        Public ReadOnly Property PageClientBounds() As Rectangle
            Get
                Return _pageClient
            End Get
        End Property

        Public Sub Calc(ByVal bounds As Rectangle)
            _headers.Clear()
            Dim height As Integer = _owner.Font.Height + 8
            Dim x As Integer = bounds.Left
            For Each page As XtraTabPage In _owner.TabPages
                If Not page.PageVisible Then Continue For
                Dim width As Integer = TextRenderer.MeasureText(If(page.Text, String.Empty), _owner.Font).Width + 16
                _headers.Add(New KeyValuePair(Of XtraTabPage, Rectangle)(page, New Rectangle(x, bounds.Top, width, height)))
                x += width
            Next
            _pageClient = Rectangle.FromLTRB(bounds.Left + 1, bounds.Top + height + 1, Math.Max(bounds.Left + 1, bounds.Right - 1), Math.Max(bounds.Top + height + 1, bounds.Bottom - 1))
        End Sub

        Public Function PageAt(ByVal pt As Point) As XtraTabPage
            For Each header As KeyValuePair(Of XtraTabPage, Rectangle) In _headers
                If header.Value.Contains(pt) Then Return header.Key
            Next
            Return Nothing
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraTab.Drawing

    ''' <summary>Paints a tab control plainly: header rectangles with their captions, and the page client area.</summary>
    Public Class BaseTabPainter
        Private _tabControl As IXtraTab

        Public Sub New()
        End Sub

        Public Sub New(ByVal tabControl As IXtraTab)
            _tabControl = tabControl
        End Sub

        ''' <summary>Whether r lies in the area being painted.</summary>
        Protected Function IsNeedDrawRect(ByVal e As TabDrawArgs, ByVal r As Rectangle) As Boolean
            Return Not r.IsEmpty AndAlso e.Bounds.IntersectsWith(r)
        End Function

        ''' <summary>Takes the graphics' clip into account before native drawing (nothing to do for plain GDI+ drawing).</summary>
        Protected Overridable Sub UpdateClipRegion(ByVal g As Graphics)
        End Sub

        ''' <summary>Fills the page client area in the page style's back colour.</summary>
        Protected Overridable Sub DrawPageClient(ByVal e As TabDrawArgs)
            If Not IsNeedDrawRect(e, e.ViewInfo.PageClientBounds) Then Return
            e.Cache.FillRectangle(SystemColors.Control, e.ViewInfo.PageClientBounds)
        End Sub

        ''' <summary>Draws a page's header: its back in the header style, then its image and text.</summary>
        Protected Overridable Sub DrawHeaderPage(ByVal e As TabDrawArgs, ByVal pInfo As BaseTabPageViewInfo)
            pInfo.Style.FillRectangle(e.Graphics, pInfo.Bounds)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, pInfo.Bounds)
            DrawHeaderPageImageText(e, pInfo)
        End Sub

        ''' <summary>Draws a page header's image in its image rectangle and its caption in its text rectangle.</summary>
        Protected Overridable Sub DrawHeaderPageImageText(ByVal e As TabDrawArgs, ByVal pInfo As BaseTabPageViewInfo)
            If pInfo.Page.Image IsNot Nothing AndAlso Not pInfo.Image.IsEmpty Then e.Graphics.DrawImage(pInfo.Page.Image, pInfo.Image)
            Dim page As Control = TryCast(pInfo.Page, Control)
            If page IsNot Nothing AndAlso Not pInfo.Text.IsEmpty Then pInfo.Style.DrawString(e.Graphics, page.Text, pInfo.Text)
        End Sub

        Public Overridable Sub Draw(ByVal e As TabDrawArgs)
            Dim control As XtraTabControl = e.ViewInfo.TabControl
            e.Cache.FillRectangle(control.BackColor, e.Bounds)
            For Each header As KeyValuePair(Of XtraTabPage, Rectangle) In e.ViewInfo.HeaderBounds
                Dim page As XtraTabPage = header.Key
                Dim style As DevExpress.Utils.ViewStyle = If(Not page.PageEnabled, page.HeaderDisabledStyle, If(page Is control.SelectedTabPage, page.HeaderPressedStyle, page.HeaderStyle))
                e.Cache.FillRectangle(If(page Is control.SelectedTabPage, SystemColors.Window, style.BackColor), header.Value)
                e.Graphics.DrawRectangle(SystemPens.ControlDark, header.Value)
                TextRenderer.DrawText(e.Graphics, page.Text, control.Font, header.Value, If(page.PageEnabled, control.ForeColor, SystemColors.GrayText))
            Next
            Dim client As Rectangle = Rectangle.Inflate(e.ViewInfo.PageClientBounds, 1, 1)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, client.X, client.Y, client.Width - 1, client.Height - 1)
        End Sub

        ''' <summary>Fills a page's client area with the style's back colour.</summary>
        Public Overridable Sub DrawPageClient(ByVal e As TabDrawArgs, ByVal style As DevExpress.Utils.ViewStyle)
            e.Cache.FillRectangle(style.BackColor, e.Bounds)
        End Sub
    End Class

End Namespace
