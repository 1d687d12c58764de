' Stand-in for the control vendor's drawing and platform helpers (Infragistics.Win: DrawUtility, DrawCache,
' XPThemes, Office2003ColorTable, NativeWindowMethods, DropDownManager, ImageRegion, Margins, the designer
' editors), which are not in the code base. Written from the callers in Infragistics. Plain GDI+ drawing; the theme
' renderer is not to be had (XPThemes reports no themes and draws nothing, so callers fall back to plain
' drawing); Win32-only calls (window styles, common controls, sounds) do nothing where Mono has no counterpart.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Infragistics.Win

    Partial Public NotInheritable Class DrawCache
        Private Sub New()
        End Sub

        Public Enum PenType
            Solid
            Control
            ControlDark
            ControlDarkDark
            ControlLight
            ControlLightLight
            Dotted
            Dark
            LightLight
            Dashed
        End Enum

        Private Shared ReadOnly _pens As New Dictionary(Of String, Pen)()

        Friend Shared Function GetPen(ByVal penType As PenType, ByVal color As Color) As Pen
            Dim key As String = penType.ToString() & color.ToArgb().ToString()
            Dim p As Pen = Nothing
            SyncLock _pens
                If Not _pens.TryGetValue(key, p) Then
                    p = New Pen(color)
                    If penType = PenType.Dotted Then p.DashStyle = DashStyle.Dot
                    If penType = PenType.Dashed Then p.DashStyle = DashStyle.Dash
                    _pens(key) = p
                End If
            End SyncLock
            Return p
        End Function

        ''' <summary>A pressed button shifts its image by one pixel right and down.</summary>
        Public Shared Function GetButtonImageOffset(ByVal state As UIElementButtonState, ByVal style As UIElementButtonStyle, ByVal buttonType As UIElementButtonType) As Size
            If (state And UIElementButtonState.MouseDownAndOver) = UIElementButtonState.MouseDownAndOver OrElse (state And UIElementButtonState.StateButtonDown) <> 0 Then
                Return New Size(1, 1)
            End If
            Return Size.Empty
        End Function

        Public Shared Function GetButtonTextOffset(ByVal state As UIElementButtonState, ByVal style As UIElementButtonStyle, ByVal buttonType As UIElementButtonType) As Size
            Return GetButtonImageOffset(state, style, buttonType)
        End Function
    End Class

    Partial Public NotInheritable Class DrawUtility
        Private Sub New()
        End Sub

        Public Shared Function CalculateBorderWidths(ByVal style As UIElementBorderStyle) As UIElementBorderWidths
            Return CalculateBorderWidths(style, Border3DSide.All, Nothing)
        End Function

        Public Shared Function CalculateBorderWidths(ByVal style As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal element As UIElement) As UIElementBorderWidths
            Dim w As Integer
            Select Case style
                Case UIElementBorderStyle.None, UIElementBorderStyle.Default
                    w = 0
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised, UIElementBorderStyle.Etched
                    w = 2
                Case Else
                    w = 1
            End Select
            Return New UIElementBorderWidths(If((sides And Border3DSide.Left) <> 0, w, 0), If((sides And Border3DSide.Top) <> 0, w, 0), If((sides And Border3DSide.Right) <> 0, w, 0), If((sides And Border3DSide.Bottom) <> 0, w, 0))
        End Function

        Public Shared Function CalculateButtonBorderWidths(ByVal style As UIElementButtonStyle, ByVal state As UIElementButtonState) As UIElementBorderWidths
            Return CalculateButtonBorderWidths(style, state, Border3DSide.All, Nothing, False)
        End Function

        Public Shared Function CalculateButtonBorderWidths(ByVal style As UIElementButtonStyle, ByVal state As UIElementButtonState, ByVal sides As Border3DSide, ByVal element As UIElement, ByVal themed As Boolean) As UIElementBorderWidths
            Dim w As Integer = If(style = UIElementButtonStyle.Borderless OrElse style = UIElementButtonStyle.FlatBorderless, 0, 2)
            Return New UIElementBorderWidths(w, w, w, w)
        End Function

        Public Shared Sub AdjustHAlign(ByVal align As HAlign, ByRef rect As Rectangle, ByVal workRect As Rectangle)
            Select Case align
                Case HAlign.Center
                    rect.X = workRect.X + (workRect.Width - rect.Width) \ 2
                Case HAlign.Right
                    rect.X = workRect.Right - rect.Width
                Case Else
                    rect.X = workRect.X
            End Select
        End Sub

        Public Shared Sub AdjustVAlign(ByVal align As VAlign, ByRef rect As Rectangle, ByVal workRect As Rectangle)
            Select Case align
                Case VAlign.Middle
                    rect.Y = workRect.Y + (workRect.Height - rect.Height) \ 2
                Case VAlign.Bottom
                    rect.Y = workRect.Bottom - rect.Height
                Case Else
                    rect.Y = workRect.Y
            End Select
        End Sub

        ''' <summary>Fills rect with the appearance's back colour, or a two-colour gradient when BackColor2 and a gradient are set.</summary>
        Public Shared Sub DrawBackColor(ByVal control As Control, ByVal graphics As Graphics, ByVal appearance As AppearanceData, ByVal rect As Rectangle, ByVal invalidRect As Rectangle, ByVal enabled As Boolean, ByVal alphaBlendMode As AlphaBlendMode)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim back As Color = appearance.GetBackColor(enabled)
            If back.IsEmpty OrElse back.A = 0 Then Return
            Dim back2 As Color = If(Not enabled AndAlso Not appearance.BackColorDisabled2.IsEmpty, appearance.BackColorDisabled2, appearance.BackColor2)
            Dim g As GradientStyle = appearance.BackGradientStyle
            If Not back2.IsEmpty AndAlso (g = GradientStyle.Vertical OrElse g = GradientStyle.Horizontal OrElse g = GradientStyle.BackwardDiagonal OrElse g = GradientStyle.ForwardDiagonal) Then
                Dim mode As LinearGradientMode = LinearGradientMode.Vertical
                If g = GradientStyle.Horizontal Then mode = LinearGradientMode.Horizontal
                If g = GradientStyle.BackwardDiagonal Then mode = LinearGradientMode.BackwardDiagonal
                If g = GradientStyle.ForwardDiagonal Then mode = LinearGradientMode.ForwardDiagonal
                Using b As New LinearGradientBrush(rect, back, back2, mode)
                    graphics.FillRectangle(b, rect)
                End Using
            Else
                Using b As New SolidBrush(back)
                    graphics.FillRectangle(b, rect)
                End Using
            End If
        End Sub

        Public Shared Sub DrawBorders(ByVal graphics As Graphics, ByVal style As UIElementBorderStyle, ByVal sides As Border3DSide, ByVal color As Color, ByVal rect As Rectangle)
            If rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Select Case style
                Case UIElementBorderStyle.None, UIElementBorderStyle.Default
                    Return
                Case UIElementBorderStyle.Inset, UIElementBorderStyle.InsetSoft
                    ControlPaint.DrawBorder3D(graphics, rect, If(style = UIElementBorderStyle.Inset, Border3DStyle.Sunken, Border3DStyle.SunkenOuter), sides)
                Case UIElementBorderStyle.Raised, UIElementBorderStyle.RaisedSoft
                    ControlPaint.DrawBorder3D(graphics, rect, If(style = UIElementBorderStyle.Raised, Border3DStyle.Raised, Border3DStyle.RaisedInner), sides)
                Case UIElementBorderStyle.Etched
                    ControlPaint.DrawBorder3D(graphics, rect, Border3DStyle.Etched, sides)
                Case Else
                    Dim c As Color = If(color.IsEmpty, SystemColors.ControlDark, color)
                    Using p As New Pen(c)
                        If style = UIElementBorderStyle.Dotted Then p.DashStyle = DashStyle.Dot
                        If style = UIElementBorderStyle.Dashed Then p.DashStyle = DashStyle.Dash
                        If (sides And Border3DSide.Left) <> 0 Then graphics.DrawLine(p, rect.Left, rect.Top, rect.Left, rect.Bottom - 1)
                        If (sides And Border3DSide.Top) <> 0 Then graphics.DrawLine(p, rect.Left, rect.Top, rect.Right - 1, rect.Top)
                        If (sides And Border3DSide.Right) <> 0 Then graphics.DrawLine(p, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                        If (sides And Border3DSide.Bottom) <> 0 Then graphics.DrawLine(p, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                    End Using
            End Select
        End Sub

        Friend Shared Sub DrawArrow(ByVal graphics As Graphics, ByVal direction As ScrollButton, ByVal rect As Rectangle, ByVal color As Color)
            Dim s As Integer = Math.Max(2, Math.Min(rect.Width, rect.Height) \ 3)
            Dim cx As Integer = rect.X + rect.Width \ 2
            Dim cy As Integer = rect.Y + rect.Height \ 2
            Dim pts As Point()
            Select Case direction
                Case ScrollButton.Up
                    pts = New Point() {New Point(cx - s, cy + s \ 2), New Point(cx + s, cy + s \ 2), New Point(cx, cy - s \ 2)}
                Case ScrollButton.Left
                    pts = New Point() {New Point(cx + s \ 2, cy - s), New Point(cx + s \ 2, cy + s), New Point(cx - s \ 2, cy)}
                Case ScrollButton.Right
                    pts = New Point() {New Point(cx - s \ 2, cy - s), New Point(cx - s \ 2, cy + s), New Point(cx + s \ 2, cy)}
                Case Else
                    pts = New Point() {New Point(cx - s, cy - s \ 2), New Point(cx + s, cy - s \ 2), New Point(cx, cy + s \ 2)}
            End Select
            Using b As New SolidBrush(If(color.IsEmpty, SystemColors.ControlText, color))
                graphics.FillPolygon(b, pts)
            End Using
        End Sub

        ''' <summary>Draws text in rect with the appearance's fore colour, font and alignment.</summary>
        Friend Shared Sub DrawText(ByRef drawParams As UIElementDrawParams, ByVal text As String, ByVal rect As Rectangle, ByVal multiLine As Boolean, ByVal wrap As Boolean, ByVal vertical As Boolean, ByVal hotkeyPrefix As System.Drawing.Text.HotkeyPrefix, ByVal enabled As Boolean)
            If String.IsNullOrEmpty(text) OrElse rect.Width <= 0 OrElse rect.Height <= 0 Then Return
            Dim data As AppearanceData = drawParams.AppearanceData
            Dim baseFont As Font = If(drawParams.ControlElement IsNot Nothing AndAlso drawParams.ControlElement.Control IsNot Nothing, drawParams.ControlElement.Control.Font, Control.DefaultFont)
            Dim font As Font = data.CreateFont(baseFont)
            Using sf As New StringFormat()
                sf.HotkeyPrefix = hotkeyPrefix
                If Not (multiLine OrElse wrap) Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
                If vertical Then sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.DirectionVertical
                sf.Trimming = StringTrimming.EllipsisCharacter
                sf.Alignment = If(data.TextHAlign = HAlign.Center, StringAlignment.Center, If(data.TextHAlign = HAlign.Right, StringAlignment.Far, StringAlignment.Near))
                sf.LineAlignment = If(data.TextVAlign = VAlign.Top, StringAlignment.Near, If(data.TextVAlign = VAlign.Bottom, StringAlignment.Far, StringAlignment.Center))
                Using b As New SolidBrush(data.GetForeColor(enabled))
                    drawParams.Graphics.DrawString(text, If(font, baseFont), b, rect, sf)
                End Using
            End Using
            If font IsNot Nothing Then font.Dispose()
        End Sub

        Public Shared Function MeasureString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font) As SizeF
            Return graphics.MeasureString(text, font)
        End Function

        Public Shared Sub DrawString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal brush As Brush, ByVal x As Single, ByVal y As Single)
            graphics.DrawString(text, font, brush, x, y)
        End Sub

        Public Shared Function MeasureString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal origin As PointF, ByVal format As StringFormat) As SizeF
            Return graphics.MeasureString(text, font, origin, format)
        End Function

        Public Shared Function MeasureString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal layoutArea As SizeF, ByVal format As StringFormat) As SizeF
            Return graphics.MeasureString(text, font, layoutArea, format)
        End Function

        Public Shared Function MeasureString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal width As Integer, ByVal format As StringFormat) As SizeF
            Return graphics.MeasureString(text, font, width, format)
        End Function

        Public Shared Sub DrawString(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font, ByVal brush As Brush, ByVal rect As RectangleF, ByVal format As StringFormat)
            graphics.DrawString(text, font, brush, rect, format)
        End Sub

        Public Shared Function CreateDisabledImage(ByVal image As Image, ByVal backColor As Color, ByVal attributes As ImageAttributes) As Image
            Dim bmp As New Bitmap(image.Width, image.Height)
            Using g As Graphics = Graphics.FromImage(bmp)
                ControlPaint.DrawImageDisabled(g, image, 0, 0, If(backColor.IsEmpty, SystemColors.Control, backColor))
            End Using
            Return bmp
        End Function

        Public Shared Function CreateShadowImage(ByVal image As Image, ByVal backColor As Color, ByVal attributes As ImageAttributes) As Image
            Return CreateDisabledImage(image, backColor, attributes)
        End Function

        Private Shared _cachingDepth As Integer

        Public Shared Sub BeginGraphicsCaching()
            _cachingDepth += 1
        End Sub

        Public Shared Sub EndGraphicsCaching()
            _cachingDepth = Math.Max(0, _cachingDepth - 1)
        End Sub

        Public Shared Function GetCachedGraphics(ByVal control As Control) As Graphics
            If control IsNot Nothing AndAlso control.IsHandleCreated Then Return control.CreateGraphics()
            Return Graphics.FromImage(New Bitmap(1, 1))
        End Function

        Public Shared Sub ReleaseCachedGraphics(ByVal graphics As Graphics)
            If graphics IsNot Nothing Then graphics.Dispose()
        End Sub

        ''' <summary>Scrolls a control's contents: here by invalidating the scrolled area (no bit blit).</summary>
        Public Shared Function ScrollControl(ByVal control As Control, ByVal xAmount As Integer, ByVal yAmount As Integer, ByVal scrollRect As Rectangle, ByVal clipRect As Rectangle, ByRef updateRect As Rectangle, ByVal eraseBackground As Boolean, ByVal invalidate As Boolean, ByVal scrollChildren As Boolean, ByVal smoothScrollAmount As Integer) As Boolean
            updateRect = scrollRect
            If scrollChildren Then
                For Each child As Control In control.Controls
                    child.Location = New Point(child.Left + xAmount, child.Top + yAmount)
                Next
            End If
            If invalidate Then control.Invalidate(scrollRect)
            Return True
        End Function
    End Class

    ''' <summary>Visual styles: not available here, so every theme draw returns False and the caller draws plainly.</summary>
    Partial Public NotInheritable Class XPThemes
        Private Sub New()
        End Sub

        Public Shared Event ThemeChanged As EventHandler

        Public Shared ReadOnly Property ThemesSupported() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property IsThemeActive() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property IsAppThemed() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property AppControlsThemeThemed() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Shared ReadOnly Property CurrentThemeName() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Shared ReadOnly Property CurrentThemeFileName() As String
            Get
                Return String.Empty
            End Get
        End Property

        Public Shared ReadOnly Property IsMicrosoftThemeFile() As Boolean
            Get
                Return False
            End Get
        End Property

        Public NotInheritable Class Button
            Public Shared Function DrawPushButton(ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal state As UIElementButtonState, ByVal isDefault As Boolean) As Boolean
                Return False
            End Function

            Public Shared ReadOnly Property GroupBoxBorderColor() As Color
                Get
                    Return SystemColors.ControlDark
                End Get
            End Property

            Public Shared ReadOnly Property GroupBoxTextColor() As Color
                Get
                    Return SystemColors.ControlText
                End Get
            End Property
        End Class

        Public NotInheritable Class ComboBox
            Public Shared Function DrawComboButton(ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal state As UIElementButtonState) As Boolean
                Return False
            End Function
        End Class

        Partial Public NotInheritable Class Explorer
            Public Shared Function DrawButton(ByVal buttonType As Object, ByVal state As Object, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function
        End Class

        Public NotInheritable Class ScrollBar
            Public Shared Function DrawScrollButton(ByVal buttonType As ScrollButton, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal state As UIElementButtonState) As Boolean
                Return False
            End Function

            Public Shared Function DrawScrollThumb(ByVal orientation As Orientation, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle, ByVal state As UIElementButtonState, ByVal hot As Boolean) As Boolean
                Return False
            End Function
        End Class

        Public NotInheritable Class ToolBar
            Public Shared Function DrawToolbarButton(ByVal a As Boolean, ByVal b As Boolean, ByVal state As UIElementButtonState, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function
        End Class

        Public NotInheritable Class TreeView
            Public Shared Function DrawBackground(ByVal a As Boolean, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function

            Public Shared Function DrawExpansionIndicator(ByVal expanded As Boolean, ByRef drawParams As UIElementDrawParams, ByVal rect As Rectangle, ByVal clipRect As Rectangle) As Boolean
                Return False
            End Function
        End Class
    End Class

    ''' <summary>A MicrosoftColorTable of system colours: the base of the looks' colour tables, which override the colours they know.</summary>
    Public Class SystemColorsTable
        Inherits MicrosoftColorTable

        Public Overrides ReadOnly Property AddRemoveHighlight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property AddRemoveOpenHighlight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property DockAreaGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property DockAreaGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property FloatingControlContainerToolbar() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property FloatingToolbarCaption() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property FloatingToolbarCaptionText() As Color
            Get
                Return SystemColors.ControlText
            End Get
        End Property
        Public Overrides ReadOnly Property GrabHandleDarkSquare() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightMouseDownGradientLight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightMouseDownGradientDark() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightNotPressedGradientLight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightNotPressedGradientDark() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightNotPressedTaskPaneNavigationAreaButton() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightPopupMenuItem() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightPressedGradientLight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightPressedGradientDark() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightPressedTaskPaneNavigationAreaButton() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightQuickCustomizeFloating() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightQuickCustomizeGradientLight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightQuickCustomizeGradientDark() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightTaskPaneScrollButton() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property HighlightTaskPaneScrollButtonBorder() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property MainMenuBarGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property MainMenuBarGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property MenuExpandButtonGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property MenuExpandButtonGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property MenuIconAreaGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property MenuIconAreaGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property MenuIconAreaExpandedGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property MenuIconAreaExpandedGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property MenuItemCheckmark() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property MenuItemCheckmarkHighlight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property MenuDroppedBackColor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneBorder() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneCurrentGroupHeaderForecolor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneCurrentGroupHeaderGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneCurrentGroupHeaderGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneGroupHeaderGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneGroupHeaderGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneGroupHeaderForecolor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneHotGroupHeaderGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneHotGroupHeaderGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneHotGroupHeaderForecolor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneHotOverflowButtonGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneHotOverflowButtonGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneItemAreaBackcolor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneOverflowButtonBackcolor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPanePressedGroupHeaderGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPanePressedGroupHeaderGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPanePressedGroupHeaderForecolor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPanePressedOverflowButtonGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPanePressedOverflowButtonGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSelectedGroupHeaderGradientLight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSelectedGroupHeaderGradientDark() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSelectedGroupHeaderForecolor() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSelectedOverflowButtonGradientLight() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSelectedOverflowButtonGradientDark() As Color
            Get
                Return SystemColors.Highlight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSplitterGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSplitterGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSplitterDarkSquare() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSplitterLightSquare() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneSplitterMiddleSquare() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneLabelItemGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneLabelItemGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property OutlookNavPaneItemWithNoImageForeColor() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property PopupMenuBorder() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property PopupMenuToolOpenGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property PopupMenuToolOpenGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property PressedGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property PressedGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property QuickCustomizeGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property QuickCustomizeGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property QuickCustomizeOpenGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property QuickCustomizeOpenGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property QuickCustomizeOpenFloating() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property SeparatorLight() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property SeparatorDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneActiveCaptionLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneActiveCaptionDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneBorder() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneContentArea() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneNavigationArea() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneNavigationToolSeparatorDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneNavigationToolSeparatorLight() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneScrollButton() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property TaskPaneScrollButtonBorder() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property TearawayStrip() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarCornerShadowDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarCornerShadowLight() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarCornerShadowMedium() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarGradientLight() As Color
            Get
                Return SystemColors.ControlLightLight
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarGradientDark() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property ToolbarUnderline() As Color
            Get
                Return SystemColors.Control
            End Get
        End Property
        Public Overrides ReadOnly Property ToolBorder() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
        Public Overrides ReadOnly Property ToolBorderMouseDown() As Color
            Get
                Return SystemColors.ControlDark
            End Get
        End Property
    End Class

    ''' <summary>The Office 2003 colours the group box draws with.</summary>
    Public NotInheritable Class Office2003ColorTable
        Private Sub New()
        End Sub

        Private Shared _colors As Office2003Colors

        ''' <summary>The colour table (a MicrosoftColorTable) of this look.</summary>
        Public Shared ReadOnly Property Colors() As Office2003Colors
            Get
                If _colors Is Nothing Then _colors = New Office2003Colors()
                Return _colors
            End Get
        End Property

        Public NotInheritable Class Office2003Colors
            Inherits SystemColorsTable
            Public Overrides ReadOnly Property MainMenuBarGradientDark() As Color
                Get
                    Return Color.FromArgb(158, 190, 245)
                End Get
            End Property

            Public Overrides ReadOnly Property OutlookNavPaneBorder() As Color
                Get
                    Return Color.FromArgb(0, 45, 150)
                End Get
            End Property

            Public Overrides ReadOnly Property OutlookNavPaneLabelItemGradientDark() As Color
                Get
                    Return Color.FromArgb(123, 164, 224)
                End Get
            End Property

            Public Overrides ReadOnly Property OutlookNavPaneLabelItemGradientLight() As Color
                Get
                    Return Color.FromArgb(227, 239, 255)
                End Get
            End Property
        End Class
    End Class

    ''' <summary>Win32 calls of the core. Under Mono there is no Win32: each does nothing and returns a neutral value.</summary>
    Partial Friend NotInheritable Class NativeWindowMethods
        Private Sub New()
        End Sub

        Friend Const [TRUE] As Integer = 1
        Friend Const [FALSE] As Integer = 0
        Friend Const GWL_STYLE As Integer = -16
        Friend Const GWL_EXSTYLE As Integer = -20
        Friend Const WM_USER As Integer = &H400
        Friend Const WM_NOTIFY As Integer = &H4E
        Friend Const WM_COMMAND As Integer = &H111
        Friend Const WM_NCHITTEST As Integer = &H84
        Friend Const WM_PARENTNOTIFY As Integer = &H210
        Friend Const WM_PARENT_REFLECT As Integer = &H2000
        Friend Const WS_BORDER As Integer = &H800000
        Friend Const WS_EX_CLIENTEDGE As Integer = &H200
        Friend Const ACS_CENTER As Integer = 1
        Friend Const ACS_TRANSPARENT As Integer = 2
        Friend Const ACS_AUTOPLAY As Integer = 4
        Friend Const ACS_TIMER As Integer = 8
        Friend Const ACM_OPEN As Integer = WM_USER + 100
        Friend Const ACM_PLAY As Integer = WM_USER + 101
        Friend Const ACN_START As Integer = 1
        Friend Const ACN_STOP As Integer = 2
        Friend Const ANIMATE_CLASS As String = "SysAnimate32"
        Friend Const LOAD_LIBRARY_AS_DATAFILE As Integer = 2

        <Flags()> _
        Friend Enum WindowStyle
            WS_OVERLAPPED = &H0
            WS_BORDER = &H800000
            WS_VSCROLL = &H200000
            WS_HSCROLL = &H100000
        End Enum

        <StructLayout(LayoutKind.Sequential)> _
        Friend Structure NMHDR
            Public hwndFrom As IntPtr
            Public idFrom As IntPtr
            Public code As Integer
        End Structure

        Friend Structure INITCommonControls
            Public dwSize As Integer
            Public dwICC As Integer

            Public Sub New(ByVal classes As Infragistics.Win.Misc.CommonControls.CommonControlClasses)
                Me.dwSize = 8
                Me.dwICC = CInt(classes)
            End Sub
        End Structure

        Friend Shared Function InitCommonControlsEx(ByVal init As INITCommonControls) As Boolean
            Return True
        End Function

        Friend Shared Function GetWindowLong(ByVal hWnd As IntPtr, ByVal index As Integer) As Integer
            Return 0
        End Function

        Friend Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal index As Integer, ByVal value As Integer) As Integer
            Return 0
        End Function

        Friend Shared Function GetWindowStyle(ByVal hWnd As IntPtr) As WindowStyle
            Return 0
        End Function

        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As String) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As Integer) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function SendMessageApi(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function RedrawWindowApi(ByVal hWnd As IntPtr, ByVal rect As IntPtr, ByVal region As IntPtr, ByVal flags As UInteger) As Boolean
            Return True
        End Function

        Friend Shared Function LoadLibraryEx(ByVal name As String, ByVal reserved As Integer, ByVal flags As Integer) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function FreeLibrary(ByVal hModule As IntPtr) As Boolean
            Return True
        End Function

        Friend Shared Function PlaySoundW(ByVal sound As String, ByVal hModule As IntPtr, ByVal flags As Integer) As Boolean
            Return False
        End Function

        Friend Shared Sub MakeTopMost(ByVal form As Form, ByVal topMost As Boolean, ByVal activate As Boolean)
            form.TopMost = topMost
        End Sub

        Friend Const HT_CLIENT As Integer = 1

        Friend Shared Function CreateCompatibleDC(ByVal hdc As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function CreateCompatibleBitmap(ByVal hdc As IntPtr, ByVal width As Integer, ByVal height As Integer) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function SelectObject(ByVal hdc As IntPtr, ByVal obj As IntPtr) As IntPtr
            Return IntPtr.Zero
        End Function

        Friend Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
            Return True
        End Function

        Friend Shared Function DeleteObject(ByVal obj As IntPtr) As Boolean
            Return True
        End Function

        Friend Shared Function AlphaBlend(ByVal hdcDest As IntPtr, ByVal xDest As Integer, ByVal yDest As Integer, ByVal wDest As Integer, ByVal hDest As Integer, ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal wSrc As Integer, ByVal hSrc As Integer, ByVal blend As Object) As Boolean
            Return False
        End Function

        Friend Shared Function PlaySoundW(ByVal sound As System.Text.StringBuilder, ByVal hModule As IntPtr, ByVal flags As Integer) As Boolean
            Return False
        End Function

        Friend Shared Function LoWord(ByVal value As Integer) As Integer
            Return value And &HFFFF
        End Function

        Friend Shared Function HiWord(ByVal value As Integer) As Integer
            Return (value >> 16) And &HFFFF
        End Function

        Friend Shared Function MakeLong(ByVal low As Integer, ByVal high As Integer) As Integer
            Return (high << 16) Or (low And &HFFFF)
        End Function
    End Class

    ''' <summary>Shows a control as a drop-down in a borderless top-level window, leaving the keyboard with the control
    ''' that had it, and closes it when the window is deactivated.</summary>
    Partial Public NotInheritable Class DropDownManager
        Private Sub New()
        End Sub

        Private Class DropDownForm
            Inherits Form
            Friend Owner2 As Control
            Friend Hosted As Control
            Friend CloseUp As EventHandler
            Friend Closing2 As Boolean
            Friend GivingBackKeyboard As Boolean

            Public Sub New()
                Me.FormBorderStyle = FormBorderStyle.None
                Me.ShowInTaskbar = False
                Me.StartPosition = FormStartPosition.Manual
            End Sub

            Protected Overrides Sub OnDeactivate(ByVal e As EventArgs)
                MyBase.OnDeactivate(e)
                If DropDownManager.IsAutoCloseUpSuspended OrElse Me.GivingBackKeyboard Then Return
                DropDownManager.CloseDropDown(Me.Owner2)
            End Sub
        End Class

        Private Shared ReadOnly _open As New Dictionary(Of Control, DropDownForm)()

        Public Shared Function DropDown(ByVal owner As Control, ByVal control As Control, ByVal notUsed As Object, ByVal closeUpHandler As EventHandler, ByVal exclusionRect As Rectangle, ByVal size As Size, ByVal location As Point, ByVal alignRight As Boolean, ByVal a As Boolean, ByVal b As Boolean, ByVal c As Boolean, ByVal position As DropDownPosition, ByVal d As Boolean) As Boolean
            If owner Is Nothing OrElse control Is Nothing Then Return False
            CloseDropDown(owner)
            Dim f As New DropDownForm()
            f.Owner2 = owner
            f.Hosted = control
            f.CloseUp = closeUpHandler
            f.ClientSize = size
            Dim x As Integer = If(alignRight, location.X - size.Width, location.X)
            Dim y As Integer = location.Y
            If position = DropDownPosition.AboveExclusionRect AndAlso Not exclusionRect.IsEmpty Then y = exclusionRect.Top - size.Height
            f.Location = New Point(x, y)
            ' At the popup's size from the start: a control docked again after a close keeps the size undocking gave it.
            control.Size = size
            control.Dock = DockStyle.Fill
            control.Visible = True
            f.Controls.Add(control)
            _open(owner) = f
            ' A drop-down takes the mouse only: the control that had the keyboard has it again once the popup shows, so
            ' an open list's keys reach its owner.
            Dim keyboard As Control = KeyboardControl(owner)
            f.Show(owner.FindForm())
            If keyboard IsNot Nothing Then
                f.GivingBackKeyboard = True
                keyboard.Focus()
                f.GivingBackKeyboard = False
            End If
            Return True
        End Function

        ''' <summary>The innermost active control of the owner's form.</summary>
        Friend Shared Function ActiveControlIn(ByVal owner As Control) As Control
            Dim active As Control = owner.FindForm()
            While TypeOf active Is ContainerControl AndAlso DirectCast(active, ContainerControl).ActiveControl IsNot Nothing
                active = DirectCast(active, ContainerControl).ActiveControl
            End While
            Return active
        End Function

        ''' <summary>The control that has the keyboard in the owner's form (its innermost active control), or Nothing.</summary>
        Friend Shared Function KeyboardControl(ByVal owner As Control) As Control
            Dim keyboard As Control = ActiveControlIn(owner)
            Return If(keyboard IsNot Nothing AndAlso keyboard.Focused, keyboard, Nothing)
        End Function

        Public Shared Function IsDroppedDown(ByVal owner As Control) As Boolean
            Return owner IsNot Nothing AndAlso _open.ContainsKey(owner)
        End Function

        Public Shared Sub CloseDropDown(ByVal owner As Control)
            Dim f As DropDownForm = Nothing
            If owner Is Nothing OrElse Not _open.TryGetValue(owner, f) OrElse f.Closing2 Then Return
            f.Closing2 = True
            _open.Remove(owner)
            f.Controls.Remove(f.Hosted)
            f.Hosted.Dock = DockStyle.None
            f.Close()
            f.Dispose()
            If f.CloseUp IsNot Nothing Then f.CloseUp(owner, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A window region made from an image's non-transparent pixels, scaled to a size.</summary>
    Public Class ImageRegion
        Implements IDisposable

        Private _shapeImage As Image
        Private _shapeSize As Size
        Private _region As Region

        Public Event RegionCreated As EventHandler
        Public Event RegionDestroyed As EventHandler

        Public Sub New(ByVal shapeImage As Image, ByVal shapeSize As Size)
            Me._shapeImage = shapeImage
            Me._shapeSize = shapeSize
        End Sub

        Public Property ShapeImage() As Image
            Get
                Return Me._shapeImage
            End Get
            Set(ByVal value As Image)
                Me._shapeImage = value
                Me.DestroyRegion()
            End Set
        End Property

        Public Property ShapeSize() As Size
            Get
                Return Me._shapeSize
            End Get
            Set(ByVal value As Size)
                If value <> Me._shapeSize Then
                    Me._shapeSize = value
                    Me.DestroyRegion()
                End If
            End Set
        End Property

        Public ReadOnly Property Region() As Region
            Get
                If Me._region Is Nothing AndAlso Me._shapeImage IsNot Nothing AndAlso Me._shapeSize.Width > 0 AndAlso Me._shapeSize.Height > 0 Then
                    Using bmp As New Bitmap(Me._shapeImage, Me._shapeSize)
                        Dim path As New GraphicsPath()
                        For y As Integer = 0 To bmp.Height - 1
                            Dim start As Integer = -1
                            For x As Integer = 0 To bmp.Width
                                Dim opaque As Boolean = x < bmp.Width AndAlso bmp.GetPixel(x, y).A > 0
                                If opaque AndAlso start < 0 Then start = x
                                If Not opaque AndAlso start >= 0 Then
                                    path.AddRectangle(New Rectangle(start, y, x - start, 1))
                                    start = -1
                                End If
                            Next
                        Next
                        Me._region = New Region(path)
                    End Using
                    RaiseEvent RegionCreated(Me, EventArgs.Empty)
                End If
                Return Me._region
            End Get
        End Property

        Private Sub DestroyRegion()
            If Me._region Is Nothing Then Return
            Me._region.Dispose()
            Me._region = Nothing
            RaiseEvent RegionDestroyed(Me, EventArgs.Empty)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.DestroyRegion()
        End Sub
    End Class

    ''' <summary>Four margins, with change notification.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))> _
    Partial Public Class Margins
        Inherits Infragistics.Shared.SubObjectBase

        Private _left, _top, _right, _bottom As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer, ByVal notify As Boolean)
            Me._left = left
            Me._top = top
            Me._right = right
            Me._bottom = bottom
        End Sub

        <DefaultValue(0)> _
        Public Property Left() As Integer
            Get
                Return Me._left
            End Get
            Set(ByVal value As Integer)
                If value <> Me._left Then Me._left = value : Me.NotifyPropChange("Left")
            End Set
        End Property

        <DefaultValue(0)> _
        Public Property Top() As Integer
            Get
                Return Me._top
            End Get
            Set(ByVal value As Integer)
                If value <> Me._top Then Me._top = value : Me.NotifyPropChange("Top")
            End Set
        End Property

        <DefaultValue(0)> _
        Public Property Right() As Integer
            Get
                Return Me._right
            End Get
            Set(ByVal value As Integer)
                If value <> Me._right Then Me._right = value : Me.NotifyPropChange("Right")
            End Set
        End Property

        <DefaultValue(0)> _
        Public Property Bottom() As Integer
            Get
                Return Me._bottom
            End Get
            Set(ByVal value As Integer)
                If value <> Me._bottom Then Me._bottom = value : Me.NotifyPropChange("Bottom")
            End Set
        End Property

        ''' <summary>The rectangle shrunk by the margins (grown when inflate is True).</summary>
        Public Function AdjustRect(ByVal rect As Rectangle, ByVal inflate As Boolean) As Rectangle
            Dim s As Integer = If(inflate, -1, 1)
            Return New Rectangle(rect.X + s * Me._left, rect.Y + s * Me._top, rect.Width - s * (Me._left + Me._right), rect.Height - s * (Me._top + Me._bottom))
        End Function

        Public Function ShouldSerialize() As Boolean
            Return Me._left <> 0 OrElse Me._top <> 0 OrElse Me._right <> 0 OrElse Me._bottom <> 0
        End Function

        Public Sub Reset()
            Me.Left = 0
            Me.Top = 0
            Me.Right = 0
            Me.Bottom = 0
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.Design

    ''' <summary>Designer editors named in attributes (design time only: they edit nothing here).</summary>
    Public Class MultiLineTextEditor
        Inherits UITypeEditor
    End Class

    Public Class GradientStyleEditor
        Inherits UITypeEditor
    End Class

    Public Class BackHatchStyleEditor
        Inherits UITypeEditor
    End Class

    Public Class AppearanceImageEditor
        Inherits UITypeEditor
    End Class

    Public Class AlphaLevelEditor
        Inherits UITypeEditor
    End Class

    ''' <summary>A list box for drop-down editors.</summary>
    Partial Public Class DropDownListBox
        Inherits ListBox

        Private _clicked As Boolean

        Public Sub New(ByVal items As Object(), ByVal appearance As Object)
            If items IsNot Nothing Then Me.Items.AddRange(items)
        End Sub

        Public ReadOnly Property WasItemClicked() As Boolean
            Get
                Return Me._clicked
            End Get
        End Property

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            Me._clicked = Me.IndexFromPoint(e.Location) >= 0
            MyBase.OnMouseUp(e)
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.Misc.CommonControls

    Public Enum AnimationType
        AviFile
        AviResource
        SearchFolder
        SearchFile
        SearchComputer
        FileMove
        FileCopy
        FileDelete
        RecycleBinEmpty
        FileDeleteNow
    End Enum

    <Flags()> _
    Public Enum CommonControlClasses
        AnimateClass = &H80
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinScrollBar

    ''' <summary>The scroll bar element (the scroll bar family's own, not in the code base yet); the core asks only its type.</summary>
    Partial Public Class ScrollBarUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub
    End Class

End Namespace
