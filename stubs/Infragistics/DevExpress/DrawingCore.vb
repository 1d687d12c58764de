' Stand-in for the other vendor's object painting core that Infragistics' DevExpress files draw with
' (DevExpress.Utils.Drawing: ObjectState, the object info arguments a painter takes, ObjectPainter and its
' border and button painters, GraphicsInfo, the graphics a view info measures with). Elements paint plainly.
' Written from the callers in Infragistics' DevExpress folder.
Imports DevExpress.Utils

Namespace DevExpress.Utils.Drawing

    <Flags()> _
    Public Enum ObjectState
        Normal = 0
        Hot = 1
        Pressed = 2
        Disabled = 4
        Selected = 8
    End Enum

    ''' <summary>What a painter draws: where, in which state, on which cache.</summary>
    Public Class ObjectInfoArgs
        Private _cache As GraphicsCache
        Private _bounds As Rectangle
        Private _state As ObjectState

        Public Sub New()
        End Sub

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal state As ObjectState)
            _cache = cache
            _bounds = bounds
            _state = state
        End Sub

        Public Overridable Property Cache() As GraphicsCache
            Get
                Return _cache
            End Get
            Set(ByVal value As GraphicsCache)
                _cache = value
            End Set
        End Property

        Public Overridable Property Bounds() As Rectangle
            Get
                Return _bounds
            End Get
            Set(ByVal value As Rectangle)
                _bounds = value
            End Set
        End Property

        Public Overridable Property State() As ObjectState
            Get
                Return _state
            End Get
            Set(ByVal value As ObjectState)
                _state = value
            End Set
        End Property

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return If(_cache Is Nothing, Nothing, _cache.Graphics)
            End Get
        End Property

        ''' <summary>The text and image drawer.</summary>
        Public ReadOnly Property Paint() As DevExpress.Utils.Paint.XPaint
            Get
                Return DevExpress.Utils.Paint.XPaint.Graphics
            End Get
        End Property

        Public Overridable Sub Assign(ByVal info As ObjectInfoArgs)
            If info Is Nothing Then Return
            _cache = info._cache
            _bounds = info._bounds
            _state = info._state
        End Sub

        Public Overridable Sub OffsetContent(ByVal x As Integer, ByVal y As Integer)
            _bounds.Offset(x, y)
        End Sub
    End Class

    ''' <summary>Object info with the style it is drawn in and the style behind it.</summary>
    Public Class StyleObjectInfoArgs
        Inherits ObjectInfoArgs
        Private _style As ViewStyle
        Private _backStyle As ViewStyle

        Public Sub New()
        End Sub

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal style As ViewStyle, ByVal state As ObjectState)
            Me.New(cache, bounds, style, Nothing, state)
        End Sub

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal style As ViewStyle, ByVal backStyle As ViewStyle, ByVal state As ObjectState)
            MyBase.New(cache, bounds, state)
            _style = style
            _backStyle = backStyle
        End Sub

        Public Overridable Property Style() As ViewStyle
            Get
                Return _style
            End Get
            Set(ByVal value As ViewStyle)
                _style = value
            End Set
        End Property

        Public Overridable Property BackStyle() As ViewStyle
            Get
                Return _backStyle
            End Get
            Set(ByVal value As ViewStyle)
                _backStyle = value
            End Set
        End Property

        Public Overrides Sub Assign(ByVal info As ObjectInfoArgs)
            MyBase.Assign(info)
            Dim si As StyleObjectInfoArgs = TryCast(info, StyleObjectInfoArgs)
            If si Is Nothing Then Return
            _style = si._style
            _backStyle = si._backStyle
        End Sub
    End Class

    ''' <summary>Object info of a border.</summary>
    Public Class BorderObjectInfoArgs
        Inherits StyleObjectInfoArgs

        Public Sub New()
        End Sub

        Public Sub New(ByVal cache As GraphicsCache)
            MyBase.New(cache, Rectangle.Empty, Nothing, ObjectState.Normal)
        End Sub

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal style As ViewStyle)
            MyBase.New(cache, bounds, style, ObjectState.Normal)
        End Sub

        Public Sub New(ByVal cache As GraphicsCache, ByVal bounds As Rectangle, ByVal style As ViewStyle, ByVal backStyle As ViewStyle, ByVal state As ObjectState)
            MyBase.New(cache, bounds, style, backStyle, state)
        End Sub
    End Class

    ''' <summary>Measures and draws one kind of object.</summary>
    Public Class ObjectPainter

        Public Overridable Function CalcObjectBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Return e.Bounds
        End Function

        Public Overridable Function GetObjectClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return e.Bounds
        End Function

        Public Overridable Function CalcBoundsByClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return e.Bounds
        End Function

        Public Overridable Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Return Rectangle.Empty
        End Function

        Public Overridable Sub DrawObject(ByVal e As ObjectInfoArgs)
        End Sub
    End Class

    ''' <summary>Paints an object in its style's back colour.</summary>
    Public Class StyleObjectPainter
        Inherits ObjectPainter

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim si As StyleObjectInfoArgs = TryCast(e, StyleObjectInfoArgs)
            If si Is Nothing OrElse si.Style Is Nothing OrElse e.Graphics Is Nothing Then Return
            si.Style.FillRectangle(e.Graphics, e.Bounds)
        End Sub
    End Class

    ''' <summary>Draws a border of a given width around the client area.</summary>
    Public Class BorderPainter
        Inherits ObjectPainter

        Protected Overridable ReadOnly Property BorderWidth() As Integer
            Get
                Return 1
            End Get
        End Property

        Public Overrides Function GetObjectClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return Rectangle.Inflate(e.Bounds, -BorderWidth, -BorderWidth)
        End Function

        Public Overrides Function CalcBoundsByClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return Rectangle.Inflate(e.Bounds, BorderWidth, BorderWidth)
        End Function

        Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Return New Rectangle(0, 0, BorderWidth * 2, BorderWidth * 2)
        End Function

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            If BorderWidth = 0 OrElse e.Graphics Is Nothing OrElse e.Bounds.Width <= 0 OrElse e.Bounds.Height <= 0 Then Return
            Dim r As Rectangle = e.Bounds
            e.Graphics.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1)
        End Sub
    End Class

    ''' <summary>No border.</summary>
    Public Class EmptyBorderPainter
        Inherits BorderPainter

        Protected Overrides ReadOnly Property BorderWidth() As Integer
            Get
                Return 0
            End Get
        End Property
    End Class

    ''' <summary>A button's frame: raised when normal, sunken when pressed, highlighted when hot.</summary>
    Public Class ButtonObjectPainter
        Inherits BorderPainter

        Protected Overrides ReadOnly Property BorderWidth() As Integer
            Get
                Return 2
            End Get
        End Property

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            If e.Graphics Is Nothing OrElse e.Bounds.Width <= 0 OrElse e.Bounds.Height <= 0 Then Return
            Dim style As Border3DStyle = Border3DStyle.Raised
            If (e.State And ObjectState.Pressed) <> 0 Then
                style = Border3DStyle.Sunken
            ElseIf (e.State And ObjectState.Hot) <> 0 Then
                style = Border3DStyle.RaisedInner
            End If
            ControlPaint.DrawBorder3D(e.Graphics, e.Bounds, style)
        End Sub
    End Class

    Public Class FlatButtonObjectPainter
        Inherits ButtonObjectPainter
    End Class

    Public Class SimpleButtonObjectPainter
        Inherits ButtonObjectPainter
    End Class

    Public Class HotFlatButtonObjectPainter
        Inherits ButtonObjectPainter
    End Class

    Public Class UltraFlatButtonObjectPainter
        Inherits ButtonObjectPainter
    End Class

    Public Class Style3DButtonObjectPainter
        Inherits ButtonObjectPainter
    End Class

    Public Class Office2003ButtonObjectPainter
        Inherits ButtonObjectPainter
    End Class

    ''' <summary>The graphics a view info measures with: the given one, or a screen graphics made for the purpose.</summary>
    Public Class GraphicsInfo
        Private _graphics As Graphics
        Private _cache As GraphicsCache
        Private _owned As Boolean
        Private _bitmap As Bitmap
        Private _count As Integer

        Public ReadOnly Property Graphics() As Graphics
            Get
                Return _graphics
            End Get
        End Property

        Public ReadOnly Property Cache() As GraphicsCache
            Get
                Return _cache
            End Get
        End Property

        Public Function AddGraphics(ByVal g As Graphics) As Graphics
            _count += 1
            If _graphics Is Nothing Then
                If g Is Nothing Then
                    _bitmap = New Bitmap(1, 1)
                    g = Graphics.FromImage(_bitmap)
                    _owned = True
                End If
                _graphics = g
                _cache = New GraphicsCache(g)
            End If
            Return _graphics
        End Function

        Public Sub ReleaseGraphics()
            _count -= 1
            If _count > 0 Then Return
            _count = 0
            If _cache IsNot Nothing Then _cache.Dispose()
            If _owned AndAlso _graphics IsNot Nothing Then _graphics.Dispose()
            If _bitmap IsNot Nothing Then _bitmap.Dispose()
            _bitmap = Nothing
            _cache = Nothing
            _graphics = Nothing
            _owned = False
        End Sub
    End Class

End Namespace
