' Stand-in for the other vendor's editor control core that Infragistics' DevExpress controls build on
' (DevExpress.XtraEditors: BaseControl, the control with a view info that lays it out and a painter that draws
' it; IStyleController; the Controls enums ButtonPredefines and BorderStyles; the ViewInfo bases; the Drawing
' bases: BaseControlPainter, ControlGraphicsInfoArgs, EditorButtonPainter; DevExpress.LookAndFeel). Elements
' paint plainly. Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.LookAndFeel

    Public Enum ActiveLookAndFeelStyle
        Flat = 0
        UltraFlat = 1
        Style3D = 2
        Office2003 = 3
        WindowsXP = 4
    End Enum

    Public Enum LookAndFeelStyle
        Flat = 0
        UltraFlat = 1
        Style3D = 2
        Office2003 = 3
    End Enum

    ''' <summary>The painters of one look and feel.</summary>
    Partial Public Class LookAndFeelPainters
        Private _button As ObjectPainter = New Style3DButtonObjectPainter()
        Private _progressBar As New ProgressBarObjectPainter()

        Public ReadOnly Property ProgressBar() As ProgressBarObjectPainter
            Get
                Return _progressBar
            End Get
        End Property
        Private _border As BorderPainter = New BorderPainter()

        Public ReadOnly Property Button() As ObjectPainter
            Get
                Return _button
            End Get
        End Property

        Public ReadOnly Property Border() As BorderPainter
            Get
                Return _border
            End Get
        End Property
    End Class

    ''' <summary>The look and feel controls are drawn in; Default is the application's.</summary>
    Partial Public Class UserLookAndFeel
        Private Shared _default As New UserLookAndFeel()
        Private _style As LookAndFeelStyle = LookAndFeelStyle.Style3D
        Private _painter As New LookAndFeelPainters()

        Public Event StyleChanged As EventHandler

        Public Shared ReadOnly Property [Default]() As UserLookAndFeel
            Get
                Return _default
            End Get
        End Property

        Public Property Style() As LookAndFeelStyle
            Get
                Return _style
            End Get
            Set(ByVal value As LookAndFeelStyle)
                If _style = value Then Return
                _style = value
                RaiseEvent StyleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property ActiveStyle() As ActiveLookAndFeelStyle
            Get
                Return CType([Enum].Parse(GetType(ActiveLookAndFeelStyle), _style.ToString()), ActiveLookAndFeelStyle)
            End Get
        End Property

        Public ReadOnly Property Painter() As LookAndFeelPainters
            Get
                Return _painter
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph = 0
        Ellipsis = 1
        Close = 2
        Combo = 3
        SpinUp = 4
        SpinDown = 5
        SpinLeft = 6
        SpinRight = 7
    End Enum

    Public Enum SpinStyles
        Vertical = 0
        Horizontal = 1
    End Enum

    Public Enum BorderStyles
        NoBorder = 0
        Simple = 1
        Flat = 2
        HotFlat = 3
        UltraFlat = 4
        Style3D = 5
        Office2003 = 6
        [Default] = 7
    End Enum

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>Supplies the style of the controls it is set on.</summary>
    Public Interface IStyleController
        ReadOnly Property Style() As ViewStyle
    End Interface

    ''' <summary>A control laid out by its view info and drawn by its painter.</summary>
    Public Class BaseControl
        Inherits Control

        Private _borderStyle As BorderStyles = BorderStyles.Default
        Private _styleController As IStyleController
        Private _lookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel()

        Public Sub New()
            SetStyle(ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Protected Friend Overridable ReadOnly Property Painter() As BaseControlPainter
            Get
                Return Nothing
            End Get
        End Property

        Protected Friend Overridable ReadOnly Property ViewInfo() As BaseControlViewInfo
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Property BorderStyle() As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(ByVal value As BorderStyles)
                If _borderStyle = value Then Return
                _borderStyle = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overridable Property StyleController() As IStyleController
            Get
                Return _styleController
            End Get
            Set(ByVal value As IStyleController)
                _styleController = value
                OnPropertiesChanged()
            End Set
        End Property

        Public ReadOnly Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
        End Property

        Protected Friend ReadOnly Property IsDesignMode() As Boolean
            Get
                Return DesignMode
            End Get
        End Property

        Protected Friend ReadOnly Property ShowKeyboardCuesCore() As Boolean
            Get
                Return ShowKeyboardCues
            End Get
        End Property

        Private _focusOnMouseDown As Boolean = True

        ''' <summary>Whether a mouse press focuses the control.</summary>
        <Browsable(False)> _
        Public Property FocusOnMouseDown() As Boolean
            Get
                Return _focusOnMouseDown
            End Get
            Set(ByVal value As Boolean)
                _focusOnMouseDown = value
            End Set
        End Property

        ''' <summary>The control's settings changed: lays it out again and repaints.</summary>
        Protected Friend Overridable Sub OnPropertiesChanged()
            LayoutChanged()
        End Sub

        Public Overridable Sub LayoutChanged()
            If ViewInfo IsNot Nothing Then ViewInfo.IsReady = False
            Invalidate()
        End Sub

        Protected Sub UpdateViewInfoState()
            UpdateViewInfoState(True)
        End Sub

        ''' <summary>Takes the view info's state from the mouse and focus, and repaints when it changed.</summary>
        Protected Sub UpdateViewInfoState(ByVal redraw As Boolean)
            If ViewInfo Is Nothing Then Return
            ViewInfo.MousePosition = PointToClient(Control.MousePosition)
            If ViewInfo.UpdateObjectStateCore() AndAlso redraw Then Invalidate()
        End Sub

        Protected Overridable Sub OnLostCapture()
        End Sub

        Protected Overrides Sub OnMouseCaptureChanged(ByVal e As EventArgs)
            MyBase.OnMouseCaptureChanged(e)
            If Not Capture Then OnLostCapture()
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            UpdateViewInfoState()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            LayoutChanged()
        End Sub

        ''' <summary>Lays the control out if it is not, then lets the painter draw it.</summary>
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If ViewInfo Is Nothing OrElse Painter Is Nothing Then
                MyBase.OnPaint(e)
                Return
            End If
            If Not ViewInfo.IsReady Then ViewInfo.CalcViewInfo(e.Graphics)
            Using cache As New GraphicsCache(e)
                Painter.Draw(New ControlGraphicsInfoArgs(ViewInfo, cache, ClientRectangle))
            End Using
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>Where the parts of a control lie, and the state it is drawn in.</summary>
    Public Class BaseControlViewInfo
        Private _owner As BaseControl
        Private _bounds As Rectangle
        Private _state As ObjectState = ObjectState.Normal
        Private _focused As Boolean
        Private _isReady As Boolean
        Private _mousePosition As Point = New Point(-10000, -10000)
        Private _gInfo As New GraphicsInfo()
        Private _borderPainter As BorderPainter
        Protected fFocusRect As Rectangle
        Protected fContentRect As Rectangle
        Protected fClientRect As Rectangle

        Public Sub New(ByVal owner As BaseControl)
            _owner = owner
        End Sub

        Public Overridable ReadOnly Property OwnerControl() As BaseControl
            Get
                Return _owner
            End Get
        End Property

        Protected Overridable Sub Assign(ByVal info As BaseControlViewInfo)
            _bounds = info._bounds
            _state = info._state
            _focused = info._focused
            fFocusRect = info.fFocusRect
            fContentRect = info.fContentRect
            fClientRect = info.fClientRect
        End Sub

        Public ReadOnly Property GInfo() As GraphicsInfo
            Get
                Return _gInfo
            End Get
        End Property

        Public Property IsReady() As Boolean
            Get
                Return _isReady
            End Get
            Set(ByVal value As Boolean)
                _isReady = value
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

        Public ReadOnly Property ClientRect() As Rectangle
            Get
                Return fClientRect
            End Get
        End Property

        Public ReadOnly Property ContentRect() As Rectangle
            Get
                Return fContentRect
            End Get
        End Property

        Public ReadOnly Property FocusRect() As Rectangle
            Get
                Return fFocusRect
            End Get
        End Property

        Public Property State() As ObjectState
            Get
                Return _state
            End Get
            Set(ByVal value As ObjectState)
                _state = value
            End Set
        End Property

        Public Overridable Property Focused() As Boolean
            Get
                Return _focused
            End Get
            Set(ByVal value As Boolean)
                _focused = value
            End Set
        End Property

        ''' <summary>The mouse position in the control, as last seen.</summary>
        Public Property MousePosition() As Point
            Get
                Return _mousePosition
            End Get
            Set(ByVal value As Point)
                _mousePosition = value
            End Set
        End Property

        Public ReadOnly Property BorderPainter() As BorderPainter
            Get
                Return _borderPainter
            End Get
        End Property

        Public Overridable Sub Reset()
            _bounds = Rectangle.Empty
            fFocusRect = Rectangle.Empty
            fContentRect = Rectangle.Empty
            fClientRect = Rectangle.Empty
            _isReady = False
        End Sub

        ''' <summary>Lays the control out in its client rectangle.</summary>
        Public Overridable Sub CalcViewInfo(ByVal g As Graphics)
            GInfo.AddGraphics(g)
            Try
                UpdatePainters()
                UpdateFromOwner()
                UpdateEnabledState()
                _bounds = OwnerControl.ClientRectangle
                CalcRects()
                UpdateObjectState()
                _isReady = True
            Finally
                GInfo.ReleaseGraphics()
            End Try
        End Sub

        ''' <summary>The client, focus and content rectangles inside the border.</summary>
        Protected Overridable Sub CalcRects()
            fClientRect = _borderPainter.GetObjectClientRectangle(GetBorderArgs(_bounds))
            CalcFocusRect(fClientRect)
            CalcContentRect(fClientRect)
        End Sub

        ''' <summary>The style the control is drawn in.</summary>
        Public Overridable ReadOnly Property Style() As ViewStyle
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable Function GetBorderArgs(ByVal bounds As Rectangle) As ObjectInfoArgs
            Return New BorderObjectInfoArgs(GInfo.Cache, bounds, Nothing)
        End Function

        Friend Function GetBorderArgsCore(ByVal bounds As Rectangle) As ObjectInfoArgs
            Return GetBorderArgs(bounds)
        End Function

        Protected Overridable Sub CalcFocusRect(ByVal bounds As Rectangle)
            fFocusRect = Rectangle.Inflate(bounds, -1, -1)
        End Sub

        Protected Overridable Sub CalcContentRect(ByVal bounds As Rectangle)
            fContentRect = bounds
        End Sub

        Public Overridable Function CalcBestFit(ByVal g As Graphics) As Size
            Return OwnerControl.Size
        End Function

        Protected Overridable Sub UpdatePainters()
            _borderPainter = GetBorderPainter()
        End Sub

        Protected Overridable Function GetBorderPainter() As BorderPainter
            If OwnerControl.BorderStyle = BorderStyles.NoBorder Then Return New EmptyBorderPainter()
            Return New BorderPainter()
        End Function

        Protected Overridable Sub UpdateFromOwner()
        End Sub

        Protected Overridable Sub UpdateEnabledState()
            _state = If(OwnerControl.Enabled, ObjectState.Normal, ObjectState.Disabled)
        End Sub

        ''' <summary>Takes the state from the mouse and focus; True when it changed.</summary>
        Protected Overridable Function UpdateObjectState() As Boolean
            Dim prev As ObjectState = _state
            Focused = OwnerControl.ContainsFocus
            If Not OwnerControl.Enabled Then
                _state = ObjectState.Disabled
            Else
                _state = If(_bounds.Contains(_mousePosition), ObjectState.Hot, ObjectState.Normal)
                If Focused Then _state = _state Or ObjectState.Selected
            End If
            Return prev <> _state
        End Function

        Friend Function UpdateObjectStateCore() As Boolean
            If Not _isReady Then Return True
            Return UpdateObjectState()
        End Function
    End Class

    ''' <summary>The view info of a control drawn in its own style.</summary>
    Public Class BaseStyleControlViewInfo
        Inherits BaseControlViewInfo

        Public Sub New(ByVal owner As BaseStyleControl)
            MyBase.New(owner)
            Reset()
        End Sub

        Public Overrides ReadOnly Property Style() As ViewStyle
            Get
                Dim owner As BaseStyleControl = TryCast(OwnerControl, BaseStyleControl)
                If owner Is Nothing Then Return Nothing
                Return owner.Style
            End Get
        End Property

        ''' <summary>The style the control is painted in.</summary>
        Public Overridable ReadOnly Property PaintStyle() As ViewStyle
            Get
                Return Style
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Drawing

    ''' <summary>What a control painter draws: the control's view info, on a cache, in bounds.</summary>
    Public Class ControlGraphicsInfoArgs
        Inherits GraphicsInfoArgs
        Private _viewInfo As BaseControlViewInfo

        Public Sub New(ByVal viewInfo As BaseControlViewInfo, ByVal cache As GraphicsCache, ByVal bounds As Rectangle)
            MyBase.New(cache, bounds)
            _viewInfo = viewInfo
        End Sub

        Public ReadOnly Property ViewInfo() As BaseControlViewInfo
            Get
                Return _viewInfo
            End Get
        End Property

        Public ReadOnly Property Paint() As DevExpress.Utils.Paint.XPaint
            Get
                Return DevExpress.Utils.Paint.XPaint.Graphics
            End Get
        End Property
    End Class

    ''' <summary>Draws a control: its border, then its content.</summary>
    Public Class BaseControlPainter

        Public Overridable Sub Draw(ByVal info As ControlGraphicsInfoArgs)
            DrawBorder(info)
            DrawContent(info)
        End Sub

        Protected Overridable Sub DrawBorder(ByVal info As ControlGraphicsInfoArgs)
            If info.ViewInfo.BorderPainter Is Nothing Then Return
            Dim args As ObjectInfoArgs = info.ViewInfo.GetBorderArgsCore(info.ViewInfo.Bounds)
            args.Cache = info.Cache
            info.ViewInfo.BorderPainter.DrawObject(args)
        End Sub

        Protected Overridable Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
        End Sub
    End Class

    ''' <summary>Draws an editor button: its frame by the given painter, then its caption, image or glyph.</summary>
    Public Class EditorButtonPainter
        Inherits ObjectPainter
        Private _buttonPainter As ObjectPainter

        Public Sub New(ByVal buttonPainter As ObjectPainter)
            _buttonPainter = buttonPainter
        End Sub

        Public ReadOnly Property ButtonPainter() As ObjectPainter
            Get
                Return _buttonPainter
            End Get
        End Property

        Public Overrides Function GetObjectClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return _buttonPainter.GetObjectClientRectangle(e)
        End Function

        Public Overrides Function CalcBoundsByClientRectangle(ByVal e As ObjectInfoArgs) As Rectangle
            Return _buttonPainter.CalcBoundsByClientRectangle(e)
        End Function

        ''' <summary>The size the caption and image need, inside the frame.</summary>
        Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Dim info As EditorButtonObjectInfoArgs = TryCast(e, EditorButtonObjectInfoArgs)
            Dim content As Size = New Size(12, 12)
            If info IsNot Nothing AndAlso info.Button.Kind = ButtonPredefines.Glyph Then
                Dim text As Size = TextRenderer.MeasureText(If(info.Button.Caption, String.Empty), FontOf(info))
                Dim image As Size = info.ImageSize
                content = New Size(text.Width + image.Width + info.Indent.Width * 2, Math.Max(text.Height, image.Height) + info.Indent.Height * 2)
            End If
            Dim client As New ObjectInfoArgs(e.Cache, New Rectangle(Point.Empty, content), e.State)
            Return _buttonPainter.CalcBoundsByClientRectangle(client)
        End Function

        Private Shared Function FontOf(ByVal info As EditorButtonObjectInfoArgs) As Font
            If info.Style IsNot Nothing Then Return info.Style.Font
            Return Control.DefaultFont
        End Function

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim info As EditorButtonObjectInfoArgs = TryCast(e, EditorButtonObjectInfoArgs)
            If info Is Nothing OrElse e.Graphics Is Nothing OrElse e.Bounds.Width <= 0 OrElse e.Bounds.Height <= 0 Then Return
            Dim back As Color = SystemColors.Control
            If info.Style IsNot Nothing AndAlso Not info.Style.BackColor.IsEmpty Then back = info.Style.BackColor
            Using brush As New SolidBrush(back)
                e.Graphics.FillRectangle(brush, e.Bounds)
            End Using
            _buttonPainter.DrawObject(e)
            Dim client As Rectangle = _buttonPainter.GetObjectClientRectangle(e)
            If (e.State And ObjectState.Pressed) <> 0 Then client.Offset(1, 1)
            Dim fore As Color = If((e.State And ObjectState.Disabled) <> 0, SystemColors.GrayText, SystemColors.ControlText)
            If info.Style IsNot Nothing AndAlso Not info.Style.ForeColor.IsEmpty AndAlso (e.State And ObjectState.Disabled) = 0 Then fore = info.Style.ForeColor
            Select Case info.Button.Kind
                Case ButtonPredefines.Glyph
                    Dim image As Image = info.Button.Image
                    If image Is Nothing AndAlso info.IsImageExists Then image = info.Button.ImageList.Images(info.Button.ImageIndex)
                    Dim textBounds As Rectangle = client
                    If image IsNot Nothing Then
                        Dim y As Integer = client.Y + (client.Height - image.Height) \ 2
                        e.Graphics.DrawImage(image, New Rectangle(client.X + info.Indent.Width, y, image.Width, image.Height))
                        textBounds = Rectangle.FromLTRB(client.X + info.Indent.Width + image.Width, client.Y, client.Right, client.Bottom)
                    End If
                    Dim flags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine
                    If Not info.ShowHotKeyPrefix Then flags = flags Or TextFormatFlags.HidePrefix
                    TextRenderer.DrawText(e.Graphics, info.Button.Caption, FontOf(info), textBounds, fore, flags)
                Case ButtonPredefines.Ellipsis
                    TextRenderer.DrawText(e.Graphics, "...", FontOf(info), client, fore, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
                Case ButtonPredefines.Close
                    Using pen As New Pen(fore, 2)
                        Dim r As Rectangle = Rectangle.Inflate(client, -3, -3)
                        e.Graphics.DrawLine(pen, r.Left, r.Top, r.Right, r.Bottom)
                        e.Graphics.DrawLine(pen, r.Left, r.Bottom, r.Right, r.Top)
                    End Using
                Case Else
                    DrawArrow(e.Graphics, client, info.Button.Kind, fore)
            End Select
            If info.DrawFocusRectangle Then ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.Inflate(client, -1, -1))
        End Sub

        Private Shared Sub DrawArrow(ByVal g As Graphics, ByVal r As Rectangle, ByVal kind As ButtonPredefines, ByVal color As Color)
            Dim cx As Integer = r.X + r.Width \ 2
            Dim cy As Integer = r.Y + r.Height \ 2
            Dim s As Integer = Math.Max(2, Math.Min(r.Width, r.Height) \ 4)
            Dim pts As Point()
            Select Case kind
                Case ButtonPredefines.SpinUp
                    pts = New Point() {New Point(cx - s, cy + s \ 2), New Point(cx + s, cy + s \ 2), New Point(cx, cy - s \ 2)}
                Case ButtonPredefines.SpinLeft
                    pts = New Point() {New Point(cx + s \ 2, cy - s), New Point(cx + s \ 2, cy + s), New Point(cx - s \ 2, cy)}
                Case ButtonPredefines.SpinRight
                    pts = New Point() {New Point(cx - s \ 2, cy - s), New Point(cx - s \ 2, cy + s), New Point(cx + s \ 2, cy)}
                Case Else
                    pts = New Point() {New Point(cx - s, cy - s \ 2), New Point(cx + s, cy - s \ 2), New Point(cx, cy + s \ 2)}
            End Select
            Using brush As New SolidBrush(color)
                g.FillPolygon(brush, pts)
            End Using
        End Sub
    End Class

    ''' <summary>Editor buttons in the Windows XP look: drawn as the 3D ones here.</summary>
    Public Class WindowsXPEditorButtonPainter
        Inherits EditorButtonPainter

        Public Sub New()
            MyBase.New(New Style3DButtonObjectPainter())
        End Sub
    End Class

End Namespace
