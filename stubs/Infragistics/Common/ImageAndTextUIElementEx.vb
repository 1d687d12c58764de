' Stand-in part of the control vendor's ImageAndTextUIElementEx (Infragistics.Win; the rest is the code base's
' ImageAndTextUIElementEx.vb and stubs/Infragistics/ColorTablesAndParts.vb): a border its owner sets on it (a pressed or
' checked menu image). Written from the callers in Infragistics.
Namespace Infragistics.Win

    Partial Public Class ImageAndTextUIElementEx

        Private _borderStyleSet As UIElementBorderStyle = UIElementBorderStyle.Default

        ''' <summary>The border its owner set (Default: none of its own).</summary>
        Public Overridable Shadows Property BorderStyle() As UIElementBorderStyle
            Get
                Return Me._borderStyleSet
            End Get
            Set(ByVal value As UIElementBorderStyle)
                Me._borderStyleSet = value
            End Set
        End Property

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            Select Case Me._borderStyleSet
                Case UIElementBorderStyle.Default, UIElementBorderStyle.None
                    MyBase.DrawBorders(drawParams)
                Case Else
                    Dim rect As Rectangle = Me.Rect
                    rect.Width -= 1
                    rect.Height -= 1
                    Using pen As New Pen(If(Me._borderStyleSet = UIElementBorderStyle.InsetSoft, SystemColors.ControlDark, SystemColors.Highlight))
                        drawParams.Graphics.DrawRectangle(pen, rect)
                    End Using
            End Select
        End Sub
    End Class

End Namespace
