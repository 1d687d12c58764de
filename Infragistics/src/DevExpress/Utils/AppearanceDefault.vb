' Holds a default set of visual values (foreground, background, second background and border
' colors, a font and a linear gradient direction) as plain mutable fields behind get/set
' properties. Every constructor chains down to the parameterless one, which calls Clear. Each
' overload then fills in its own field as the chain unwinds, so values passed in are not wiped by
' the reset. Color.Empty and a Nothing font mark values left unset, and nothing here validates
' what is assigned.
Imports System.Drawing.Drawing2D

Namespace DevExpress.Utils
    Public Class AppearanceDefault
        ''' <summary>
        ''' Color is a structure, so these fields hold values; after Clear, Color.Empty (IsEmpty
        ''' True) tells an unassigned color apart from an explicit one such as Color.Black.
        ''' </summary>
        Private _foreColor As Color, _backColor As Color, _backColor2 As Color, _borderColor As Color
        Private _font As Font
        Private _gradientMode As LinearGradientMode

        Public Sub New(ByVal backColor As Color)
            Me.New()
            Me._backColor = backColor
        End Sub
        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color)
            Me.New(backColor)
            Me._foreColor = foreColor
        End Sub
        ''' <summary>
        ''' Overload resolution picks this one over the borderColor overload below only by the third
        ''' argument's type, Font versus Color.
        ''' </summary>
        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color, ByVal font As Font)
            Me.New(foreColor, backColor)
            Me._font = font
        End Sub
        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color, ByVal borderColor As Color)
            Me.New(foreColor, backColor)
            Me._borderColor = borderColor
        End Sub
        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color, ByVal borderColor As Color, ByVal font As Font)
            Me.New(foreColor, backColor, borderColor)
            Me._font = font
        End Sub
        ''' <summary>
        ''' Takes the same first three arguments as the font overload above; the fourth argument's
        ''' type decides which one runs. For example, New(a, b, c, d, f) runs New() and Clear first,
        ''' then sets back, fore, border, backColor2 and finally font, in that order.
        ''' </summary>
        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color, ByVal borderColor As Color, ByVal backColor2 As Color)
            Me.New(foreColor, backColor, borderColor)
            Me._backColor2 = backColor2
        End Sub
        Public Sub New(ByVal foreColor As Color, ByVal backColor As Color, ByVal borderColor As Color, ByVal backColor2 As Color, ByVal font As Font)
            Me.New(foreColor, backColor, borderColor, backColor2)
            Me._font = font
        End Sub
        Public Sub New()
            Me.Clear()
        End Sub
        ''' <summary>
        ''' Restores the unset state: empty colors, no font and a Horizontal gradient. It is
        ''' Overridable and is also reached from every constructor, so a derived override runs
        ''' during construction.
        ''' </summary>
        Public Overridable Sub Clear()
            _borderColor = Color.Empty
            _backColor2 = Color.Empty
            _backColor = Color.Empty
            _foreColor = Color.Empty
            _font = Nothing
            _gradientMode = LinearGradientMode.Horizontal
        End Sub
        Public Property ForeColor() As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
            End Set
        End Property
        Public Property BackColor() As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
            End Set
        End Property
        Public Property BackColor2() As Color
            Get
                Return _backColor2
            End Get
            Set(ByVal value As Color)
                _backColor2 = value
            End Set
        End Property
        Public Property BorderColor() As Color
            Get
                Return _borderColor
            End Get
            Set(ByVal value As Color)
                _borderColor = value
            End Set
        End Property
        Public Property Font() As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
            End Set
        End Property
        Public Property GradientMode() As LinearGradientMode
            Get
                Return _gradientMode
            End Get
            Set(ByVal value As LinearGradientMode)
                _gradientMode = value
            End Set
        End Property
    End Class
End Namespace
