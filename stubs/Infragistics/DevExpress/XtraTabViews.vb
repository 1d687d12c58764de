' Stand-in for the other vendor's tab control paint styles (DevExpress.XtraTab: the header location, the header
' view info and its page args, the paint style registrator, the XP tab control view info and its painters, and
' the XP theme test of DevExpress.Utils.WXPaint). Written from Infragistics' XtraTab files that build on them
' (PaintStyleCollection, WindowsXPViewInfoRegistrator, TabHeaderViewInfo, WindowsXPTabPainter).
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraTab.Drawing
Imports DevExpress.XtraTab.ViewInfo

Namespace DevExpress.XtraTab

    ''' <summary>The side of the control the headers lie on.</summary>
    Public Enum TabHeaderLocation
        Left = 0
        Top = 1
        Right = 2
        Bottom = 3
    End Enum

End Namespace

Namespace DevExpress.Utils.Drawing

    ''' <summary>The side an XP tab page header is drawn for.</summary>
    Public Enum XPTabPageLocation
        Left = 0
        Top = 1
        Right = 2
        Bottom = 3
    End Enum

    ''' <summary>What the XP header painter draws: a header's bounds, state and style, and the side it faces.</summary>
    Public Class XPTabPageObjectInfoArgs
        Inherits StyleObjectInfoArgs
        Private _location As XPTabPageLocation

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal style As ViewStyle, ByVal state As ObjectState, ByVal location As XPTabPageLocation)
            MyBase.New(cache, bounds, style, state)
            _location = location
        End Sub

        Public Property Location() As XPTabPageLocation
            Get
                Return _location
            End Get
            Set(ByVal value As XPTabPageLocation)
                _location = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraTab.ViewInfo

    ''' <summary>The layout of a tab control's header strip: where it lies and the page headers in it.</summary>
    Public Class BaseTabHeaderViewInfo
        Private _viewInfo As BaseTabControlViewInfo
        Private _headerLocation As TabHeaderLocation = TabHeaderLocation.Top

        Public Sub New(ByVal viewInfo As BaseTabControlViewInfo)
            _viewInfo = viewInfo
        End Sub

        Public ReadOnly Property ViewInfo() As BaseTabControlViewInfo
            Get
                Return _viewInfo
            End Get
        End Property

        Public Property HeaderLocation() As TabHeaderLocation
            Get
                Return _headerLocation
            End Get
            Set(ByVal value As TabHeaderLocation)
                _headerLocation = value
            End Set
        End Property

        Public ReadOnly Property IsSideLocation() As Boolean
            Get
                Return _headerLocation = TabHeaderLocation.Left OrElse _headerLocation = TabHeaderLocation.Right
            End Get
        End Property

        Protected Overridable Function CreatePage(ByVal page As IXtraTabPage) As BaseTabPageViewInfo
            Return New BaseTabPageViewInfo(page)
        End Function

        Protected Overridable Function CalcBorderSideSize() As Integer
            Return 0
        End Function
    End Class

    ''' <summary>The XP style's layout: the plain layout, with the painters of the XP page header and page client.</summary>
    Public Class WindowsXPTabControlViewInfo
        Inherits BaseTabControlViewInfo
        Private _tabPagePainter As New XPTabPagePainter()
        Private _tabPageClientPainter As New XPTabPageClientPainter()

        Public Sub New(ByVal tabControl As IXtraTab)
            MyBase.New(tabControl)
        End Sub

        Public ReadOnly Property TabPagePainter() As ObjectPainter
            Get
                Return _tabPagePainter
            End Get
        End Property

        Public ReadOnly Property TabPageClientPainter() As ObjectPainter
            Get
                Return _tabPageClientPainter
            End Get
        End Property
    End Class

    ''' <summary>Draws an XP page header: its back in its style, lighter when selected, framed but for the page side.</summary>
    Public Class XPTabPagePainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim info As XPTabPageObjectInfoArgs = TryCast(e, XPTabPageObjectInfoArgs)
            If info Is Nothing OrElse e.Graphics Is Nothing Then Return
            If (e.State And ObjectState.Selected) <> 0 OrElse info.Style Is Nothing Then
                e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            Else
                info.Style.FillRectangle(e.Graphics, e.Bounds)
            End If
            e.Graphics.DrawRectangle(SystemPens.ControlDark, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1)
        End Sub
    End Class

    ''' <summary>Draws an XP page client area: window colour in a dark frame.</summary>
    Public Class XPTabPageClientPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            If e.Graphics Is Nothing Then Return
            e.Graphics.FillRectangle(SystemBrushes.Window, e.Bounds)
            e.Graphics.DrawRectangle(SystemPens.ControlDark, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraTab.Registrator

    ''' <summary>A tab paint style ("Standard"): makes the painter, view info and header view info that go together.</summary>
    Public Class BaseViewInfoRegistrator

        Public Overridable ReadOnly Property ViewName() As String
            Get
                Return "Standard"
            End Get
        End Property

        Public Overridable ReadOnly Property CanUse() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overridable Function CreatePainter(ByVal tabControl As IXtraTab) As BaseTabPainter
            Return New BaseTabPainter(tabControl)
        End Function

        Public Overridable Function CreateViewInfo(ByVal tabControl As IXtraTab) As BaseTabControlViewInfo
            Return New BaseTabControlViewInfo(tabControl)
        End Function

        Public Overridable Function CreateHeaderViewInfo(ByVal viewInfo As BaseTabControlViewInfo) As BaseTabHeaderViewInfo
            Return New BaseTabHeaderViewInfo(viewInfo)
        End Function
    End Class

End Namespace

Namespace DevExpress.Utils.WXPaint

    ''' <summary>The XP theme painter: says whether visual styles are on.</summary>
    Public Class WXPPainter
        Private Shared _default As New WXPPainter()

        Public Shared ReadOnly Property [Default]() As WXPPainter
            Get
                Return _default
            End Get
        End Property

        Public ReadOnly Property ThemesEnabled() As Boolean
            Get
                Return System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported
            End Get
        End Property
    End Class

End Namespace
