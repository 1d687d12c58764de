' Stand-in parts of the control vendor's core classes (see stubs/Infragistics/*.vb) that the tree, scroll bar,
' progress bar, printing and pager families call and the core stand-ins do not hold yet. Written from those
' callers; only the members they use.
Imports System.Drawing.Imaging

Namespace Infragistics.Shared

    Partial Public Class PropChangeInfo

    End Class

End Namespace

Namespace Infragistics.Win

    Partial Public Class AppearanceHolder

        ''' <summary>Takes the appearance of source (shared when it lives in the collection, else a copy).</summary>
        Public Sub InitializeFrom(ByVal source As AppearanceHolder)
            If source Is Nothing OrElse Not source.HasAppearance Then
                Me.Reset()
                Return
            End If
            Me.Collection = source.Collection
            Dim copy As AppearanceHolder = source.Clone()
            Me.Appearance = copy.RootAppearance
        End Sub
    End Class

    Partial Public NotInheritable Class Utilities

    End Class

    Partial Public MustInherit Class UIElement

        ''' <summary>The accessible object of this element, or of the nearest ancestor that has one.</summary>
        Public ReadOnly Property AccessibilityInstanceResolved() As AccessibleObject
            Get
                Dim element As UIElement = Me
                While element IsNot Nothing
                    If element.IsAccessibleElement Then Return element.AccessibilityInstance
                    element = element.Parent
                End While
                Return Nothing
            End Get
        End Property

        ''' <summary>The accessible object of the sibling element before or after this one.</summary>
        Public Overridable Function Navigate(ByVal navdir As AccessibleNavigation) As AccessibleObject
            If Me.Parent Is Nothing Then Return Nothing
            Dim siblings As UIElementsCollection = Me.Parent.ChildElements
            Dim index As Integer = siblings.IndexOf(Me)
            Select Case navdir
                Case AccessibleNavigation.Next, AccessibleNavigation.Right, AccessibleNavigation.Down
                    If index >= 0 AndAlso index + 1 < siblings.Count Then Return siblings(index + 1).AccessibilityInstance
                Case AccessibleNavigation.Previous, AccessibleNavigation.Left, AccessibleNavigation.Up
                    If index > 0 Then Return siblings(index - 1).AccessibilityInstance
                Case AccessibleNavigation.FirstChild
                    If Me.ChildElements.Count > 0 Then Return Me.ChildElements(0).AccessibilityInstance
                Case AccessibleNavigation.LastChild
                    If Me.ChildElements.Count > 0 Then Return Me.ChildElements(Me.ChildElements.Count - 1).AccessibilityInstance
            End Select
            Return Nothing
        End Function
    End Class

    Partial Public NotInheritable Class DrawUtility

        Private Shared Function IsFlatMode(ByVal element As UIElement) As Boolean
            If element Is Nothing Then Return False
            Dim control As UltraControlBase = TryCast(element.Control, UltraControlBase)
            Return control IsNot Nothing AndAlso control.FlatMode
        End Function

        ''' <summary>A colour much lighter than color (ControlPaint's LightLight).</summary>
        Public Shared Function LightLight(ByVal color As Color) As Color
            Return ControlPaint.LightLight(color)
        End Function

        ''' <summary>The colour as printed in the given colour mode: unchanged, grey or black and white.</summary>
        Public Shared Function AdjustColor(ByVal color As Color, ByVal mode As Infragistics.Win.ColorRenderMode, ByVal isBackColor As Boolean) As Color
            If color.IsEmpty Then Return color
            Select Case mode
                Case Infragistics.Win.ColorRenderMode.GrayScale
                    Dim level As Integer = CInt(color.R * 0.3 + color.G * 0.59 + color.B * 0.11)
                    Return System.Drawing.Color.FromArgb(color.A, level, level, level)
                Case Infragistics.Win.ColorRenderMode.Monochrome
                    Dim level As Integer = CInt(color.R * 0.3 + color.G * 0.59 + color.B * 0.11)
                    If isBackColor Then Return If(level < 64, System.Drawing.Color.Black, System.Drawing.Color.White)
                    Return If(level > 192, System.Drawing.Color.White, System.Drawing.Color.Black)
            End Select
            Return color
        End Function

        Private Shared Function AdjustAppearance(ByVal appearance As AppearanceData, ByVal mode As Infragistics.Win.ColorRenderMode) As AppearanceData
            appearance.BackColor = AdjustColor(appearance.BackColor, mode, True)
            appearance.BackColor2 = AdjustColor(appearance.BackColor2, mode, True)
            appearance.ForeColor = AdjustColor(appearance.ForeColor, mode, False)
            appearance.BorderColor = AdjustColor(appearance.BorderColor, mode, False)
            Return appearance
        End Function

        Public Shared Sub DrawBackColor(ByVal control As Control, ByVal graphics As Graphics, ByVal appearance As AppearanceData, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal enabled As Boolean, ByVal alphaBlendMode As AlphaBlendMode, ByVal colorMode As Infragistics.Win.ColorRenderMode)
            DrawBackColor(control, graphics, AdjustAppearance(appearance, colorMode), rect, invalidRect, enabled, alphaBlendMode)
        End Sub

        Public Shared Sub DrawBorders(ByVal graphics As Graphics, ByVal style As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal appearance As AppearanceData, ByVal alphaBlendMode As AlphaBlendMode, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal colorMode As Infragistics.Win.ColorRenderMode)
            DrawBorders(graphics, style, sides, AdjustColor(appearance.BorderColor, colorMode, False), rect)
        End Sub

        ''' <summary>Draws the appearance's background image in rect, stretched or tiled as its style asks.</summary>
        Public Shared Sub DrawImageBackground(ByVal graphics As Graphics, ByVal appearance As AppearanceData, ByVal alphaBlendMode As AlphaBlendMode, ByVal rect As Rectangle, ByVal imageAttributes As ImageAttributes, ByVal positioningRect As Rectangle, ByVal clipRect As Object, ByVal colorMode As Infragistics.Win.ColorRenderMode)
            Dim image As Image = appearance.ImageBackground
            If image Is Nothing OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            If appearance.ImageBackgroundStyle = ImageBackgroundStyle.Tiled Then
                Using brush As New TextureBrush(image)
                    brush.TranslateTransform(positioningRect.X, positioningRect.Y)
                    graphics.FillRectangle(brush, rect)
                End Using
            Else
                graphics.DrawImage(image, rect)
            End If
        End Sub
    End Class

End Namespace
