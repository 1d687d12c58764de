' Stand-in for the other vendor's drawing core that Infragistics' DevExpress files paint with (DevExpress.Utils.Drawing:
' GraphicsCache, the graphics a painter draws on, and GraphicsInfoArgs, a painter's arguments). Written from
' the callers in Infragistics' DevExpress folder.
Namespace DevExpress.Utils.Drawing

    ''' <summary>The graphics a painter draws on, with the brushes it made (disposed with the cache).</summary>
    Public Class GraphicsCache
        Implements IDisposable

        Private _graphics As Graphics
        Private _brushes As New Dictionary(Of Color, SolidBrush)()
        Private _fonts As New Dictionary(Of KeyValuePair(Of Font, FontStyle), Font)()

        Public Sub New(ByVal graphics As Graphics)
            _graphics = graphics
        End Sub

        Public Sub New(ByVal e As PaintEventArgs)
            Me.New(e.Graphics)
        End Sub

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return _graphics
            End Get
        End Property

        Public ReadOnly Property Paint() As DevExpress.Utils.Paint.XPaint
            Get
                Return DevExpress.Utils.Paint.XPaint.Graphics
            End Get
        End Property

        Public Function GetSolidBrush(ByVal color As Color) As Brush
            Dim brush As SolidBrush = Nothing
            If Not _brushes.TryGetValue(color, brush) Then
                brush = New SolidBrush(color)
                _brushes.Add(color, brush)
            End If
            Return brush
        End Function

        Public Sub FillRectangle(ByVal color As Color, ByVal bounds As Rectangle)
            _graphics.FillRectangle(GetSolidBrush(color), bounds)
        End Sub

        ''' <summary>The font in the given style (made once a cache, disposed with it).</summary>
        Public Function GetFont(ByVal font As Font, ByVal style As FontStyle) As Font
            If font.Style = style Then Return font
            Dim key As New KeyValuePair(Of Font, FontStyle)(font, style)
            Dim result As Font = Nothing
            If Not _fonts.TryGetValue(key, result) Then
                result = New Font(font, style)
                _fonts.Add(key, result)
            End If
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each brush As SolidBrush In _brushes.Values
                brush.Dispose()
            Next
            _brushes.Clear()
            For Each font As Font In _fonts.Values
                font.Dispose()
            Next
            _fonts.Clear()
        End Sub
    End Class

    ''' <summary>A painter's arguments: the cache it draws on and the bounds it draws in.</summary>
    Public Class GraphicsInfoArgs
        Private _cache As GraphicsCache
        Private _bounds As Rectangle

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle)
            _cache = cache
            _bounds = bounds
        End Sub

        ''' <summary>Arguments drawing on the same cache as info, in other bounds.</summary>
        Public Sub New(ByVal info As GraphicsInfoArgs, ByVal bounds As Rectangle)
            Me.New(info.Cache, bounds)
        End Sub

        Public Property Cache() As GraphicsCache
            Get
                Return _cache
            End Get
            Set(ByVal value As GraphicsCache)
                _cache = value
            End Set
        End Property

        Public Property Bounds() As Rectangle
            Get
                Return _bounds
            End Get
            Set(ByVal value As Rectangle)
                _bounds = value
            End Set
        End Property

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return _cache.Graphics
            End Get
        End Property
    End Class

End Namespace
