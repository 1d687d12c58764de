' Stand-in part of the control vendor's XPItemColor (Infragistics.Win; the rest is stubs/Infragistics/ColorTablesAndParts.vb)
' and the same colours under Infragistics.Shared, where some callers look for them: the Windows XP menu highlight
' colours. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public NotInheritable Class XPItemColor

        Public Shared ReadOnly Property HighlightBorder() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property

        Public Shared ReadOnly Property MenuDroppedBackColor() As Color
            Get
                Return Color.FromArgb(246, 246, 246)
            End Get
        End Property

        Public Shared ReadOnly Property MenuDroppedBorder() As Color
            Get
                Return Color.FromArgb(102, 102, 102)
            End Get
        End Property

        Public Shared ReadOnly Property MenuIconArea() As Color
            Get
                Return Color.FromArgb(219, 216, 209)
            End Get
        End Property

        Public Shared ReadOnly Property ToolSeparator() As Color
            Get
                Return Color.FromArgb(166, 166, 166)
            End Get
        End Property

        ''' <summary>The color of a hue (degrees), luminance and saturation (0 to 1), in the order of the name (H, L, S).</summary>
        Public Shared Function ColorFromHLS(ByVal hue As Single, ByVal luminance As Single, ByVal saturation As Single) As Color
            Dim h As Double = (hue Mod 360.0F) / 360.0
            Dim s As Double = Math.Max(0, Math.Min(1, saturation))
            Dim l As Double = Math.Max(0, Math.Min(1, luminance))
            If s = 0 Then
                Dim v As Integer = CInt(l * 255)
                Return Color.FromArgb(v, v, v)
            End If
            Dim q As Double = If(l < 0.5, l * (1 + s), l + s - l * s)
            Dim p As Double = 2 * l - q
            Return Color.FromArgb(CInt(HueToRgb(p, q, h + 1 / 3.0) * 255), CInt(HueToRgb(p, q, h) * 255), CInt(HueToRgb(p, q, h - 1 / 3.0) * 255))
        End Function

        Private Shared Function HueToRgb(ByVal p As Double, ByVal q As Double, ByVal t As Double) As Double
            If t < 0 Then t += 1
            If t > 1 Then t -= 1
            If t < 1 / 6.0 Then Return p + (q - p) * 6 * t
            If t < 0.5 Then Return q
            If t < 2 / 3.0 Then Return p + (q - p) * (2 / 3.0 - t) * 6
            Return p
        End Function
    End Class

End Namespace

Namespace Infragistics.Shared

    Public NotInheritable Class XPItemColor
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property HighlightBorder() As Color
            Get
                Return Infragistics.Win.XPItemColor.HighlightBorder
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseOver() As Color
            Get
                Return Infragistics.Win.XPItemColor.HighlightMouseOver
            End Get
        End Property

        Public Shared ReadOnly Property HighlightMouseDown() As Color
            Get
                Return Infragistics.Win.XPItemColor.HighlightMouseDown
            End Get
        End Property

        Public Shared ReadOnly Property MenuDroppedBackColor() As Color
            Get
                Return Infragistics.Win.XPItemColor.MenuDroppedBackColor
            End Get
        End Property

        Public Shared ReadOnly Property MenuDroppedBorder() As Color
            Get
                Return Infragistics.Win.XPItemColor.MenuDroppedBorder
            End Get
        End Property

        Public Shared ReadOnly Property MenuIconArea() As Color
            Get
                Return Infragistics.Win.XPItemColor.MenuIconArea
            End Get
        End Property

        Public Shared ReadOnly Property ToolSeparator() As Color
            Get
                Return Infragistics.Win.XPItemColor.ToolSeparator
            End Get
        End Property

        Public Shared Function ColorFromHLS(ByVal hue As Single, ByVal luminance As Single, ByVal saturation As Single) As Color
            Return Infragistics.Win.XPItemColor.ColorFromHLS(hue, luminance, saturation)
        End Function
    End Class

End Namespace
