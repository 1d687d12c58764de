' Stand-in for the other vendor's check editor support that Infragistics' CheckEdit.vb, the checked list box and the
' radio group build on (DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit, the check editor's settings
' and its value/state rules; its view info and painter; CheckObjectInfoArgs and CheckObjectPainter, a check
' mark with its caption; the query events; EditHitInfo; DXMouseEventArgs; InplaceType). Elements paint
' plainly. Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.Utils

    ''' <summary>Mouse arguments a handler can mark as handled.</summary>
    Public Class DXMouseEventArgs
        Inherits MouseEventArgs
        Private _handled As Boolean

        Public Sub New(ByVal button As MouseButtons, ByVal clicks As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delta As Integer)
            MyBase.New(button, clicks, x, y, delta)
        End Sub

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property

        ''' <summary>The arguments as DXMouseEventArgs (the same object when they already are).</summary>
        Public Shared Function GetMouseArgs(ByVal e As MouseEventArgs) As DXMouseEventArgs
            Dim dx As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
            If dx IsNot Nothing Then Return dx
            Return New DXMouseEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Controls

    ''' <summary>Where an editor stands: on its own or inside a container such as a grid.</summary>
    Public Enum InplaceType
        Standalone = 0
        Grid = 1
        Bars = 2
    End Enum

    Public Enum CheckStyles
        Standard = 0
        Radio = 1
    End Enum

    Public Class QueryCheckStateByValueEventArgs
        Inherits EventArgs
        Private _value As Object
        Private _checkState As CheckState = CheckState.Unchecked
        Private _handled As Boolean

        Public Sub New(ByVal value As Object)
            _value = value
        End Sub

        Public ReadOnly Property Value() As Object
            Get
                Return _value
            End Get
        End Property

        Public Property CheckState() As CheckState
            Get
                Return _checkState
            End Get
            Set(ByVal value As CheckState)
                _checkState = value
            End Set
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub QueryCheckStateByValueEventHandler(ByVal sender As Object, ByVal e As QueryCheckStateByValueEventArgs)

    Public Class QueryValueByCheckStateEventArgs
        Inherits EventArgs
        Private _checkState As CheckState
        Private _value As Object
        Private _handled As Boolean

        Public Sub New(ByVal checkState As CheckState)
            _checkState = checkState
        End Sub

        Public ReadOnly Property CheckState() As CheckState
            Get
                Return _checkState
            End Get
        End Property

        Public Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                _value = value
            End Set
        End Property

        Public Property Handled() As Boolean
            Get
                Return _handled
            End Get
            Set(ByVal value As Boolean)
                _handled = value
            End Set
        End Property
    End Class

    Public Delegate Sub QueryValueByCheckStateEventHandler(ByVal sender As Object, ByVal e As QueryValueByCheckStateEventArgs)

End Namespace

Namespace DevExpress.Utils.Drawing

    ''' <summary>Lays out and draws a check mark (a box, or a circle for radio style) beside its caption.</summary>
    Public Class CheckObjectPainter
        Inherits ObjectPainter
        Public Const GlyphSize As Integer = 13

        Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Dim info As CheckObjectInfoArgs = TryCast(e, CheckObjectInfoArgs)
            Dim width As Integer = GlyphSize
            Dim height As Integer = GlyphSize
            If info IsNot Nothing AndAlso info.Caption.Length > 0 Then
                Dim text As Size = TextRenderer.MeasureText(info.Caption, FontOf(info))
                width += 4 + text.Width
                height = Math.Max(height, text.Height)
            End If
            Return New Rectangle(0, 0, width, height)
        End Function

        Public Overrides Function CalcObjectBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Dim info As CheckObjectInfoArgs = TryCast(e, CheckObjectInfoArgs)
            If info Is Nothing Then Return e.Bounds
            Dim r As Rectangle = e.Bounds
            Dim y As Integer = r.Y + (r.Height - GlyphSize) \ 2
            Select Case info.GlyphAlignment
                Case HorzAlignment.Center
                    info.GlyphRect = New Rectangle(r.X + (r.Width - GlyphSize) \ 2, y, GlyphSize, GlyphSize)
                    info.CaptionRect = Rectangle.Empty
                Case HorzAlignment.Far
                    info.GlyphRect = New Rectangle(r.Right - GlyphSize, y, GlyphSize, GlyphSize)
                    info.CaptionRect = Rectangle.FromLTRB(r.X, r.Y, Math.Max(r.X, info.GlyphRect.X - 4), r.Bottom)
                Case Else
                    info.GlyphRect = New Rectangle(r.X, y, GlyphSize, GlyphSize)
                    info.CaptionRect = Rectangle.FromLTRB(Math.Min(r.Right, r.X + GlyphSize + 4), r.Y, r.Right, r.Bottom)
            End Select
            Return e.Bounds
        End Function

        Private Shared Function FontOf(ByVal info As CheckObjectInfoArgs) As Font
            If info.Style IsNot Nothing Then Return info.Style.Font
            Return Control.DefaultFont
        End Function

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            Dim info As CheckObjectInfoArgs = TryCast(e, CheckObjectInfoArgs)
            If info Is Nothing OrElse e.Graphics Is Nothing Then Return
            If info.GlyphRect.IsEmpty Then CalcObjectBounds(e)
            Dim state As ButtonState = ButtonState.Normal
            If (e.State And ObjectState.Pressed) <> 0 Then state = state Or ButtonState.Pushed
            If (e.State And ObjectState.Disabled) <> 0 Then state = state Or ButtonState.Inactive
            If info.CheckStyle = CheckStyles.Radio Then
                If info.CheckState <> CheckState.Unchecked Then state = state Or ButtonState.Checked
                ControlPaint.DrawRadioButton(e.Graphics, info.GlyphRect, state)
            ElseIf info.CheckState = CheckState.Indeterminate Then
                ControlPaint.DrawMixedCheckBox(e.Graphics, info.GlyphRect, state Or ButtonState.Checked)
            Else
                If info.CheckState = CheckState.Checked Then state = state Or ButtonState.Checked
                ControlPaint.DrawCheckBox(e.Graphics, info.GlyphRect, state)
            End If
            If info.Caption.Length > 0 AndAlso Not info.CaptionRect.IsEmpty Then
                Dim fore As Color = If((e.State And ObjectState.Disabled) <> 0, SystemColors.GrayText, SystemColors.ControlText)
                If info.Style IsNot Nothing AndAlso Not info.Style.ForeColor.IsEmpty AndAlso (e.State And ObjectState.Disabled) = 0 Then fore = info.Style.ForeColor
                TextRenderer.DrawText(e.Graphics, info.Caption, FontOf(info), info.CaptionRect, fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.SingleLine)
            End If
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Drawing

    ''' <summary>The check mark painter of a look and feel.</summary>
    Public NotInheritable Class CheckPainterHelper
        Private Sub New()
        End Sub

        Public Shared Function GetPainter(ByVal lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel) As CheckObjectPainter
            Return New CheckObjectPainter()
        End Function
    End Class

    ''' <summary>Draws a check editor's check mark and caption.</summary>
    Public Class CheckEditPainter
        Inherits BaseEditPainter

        Protected Overrides Sub DrawContent(ByVal info As ControlGraphicsInfoArgs)
            Dim vi As CheckEditViewInfo = TryCast(info.ViewInfo, CheckEditViewInfo)
            If vi Is Nothing Then Return
            vi.CheckInfo.Cache = info.Cache
            vi.CheckPainter.DrawObject(vi.CheckInfo)
            vi.CheckInfo.Cache = Nothing
            If vi.Focused AndAlso Not vi.CheckInfo.CaptionRect.IsEmpty Then ControlPaint.DrawFocusRectangle(info.Graphics, vi.CheckInfo.CaptionRect)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    ''' <summary>A check mark: its state, style, caption and where the glyph stands.</summary>
    Public Class CheckObjectInfoArgs
        Inherits StyleObjectInfoArgs
        Private _checkState As CheckState = CheckState.Unchecked
        Private _checkStyle As CheckStyles = CheckStyles.Standard
        Private _glyphAlignment As HorzAlignment = HorzAlignment.Near
        Private _caption As String = String.Empty
        Private _lookAndFeel As DevExpress.LookAndFeel.UserLookAndFeel
        Private _glyphRect As Rectangle
        Private _captionRect As Rectangle

        Public Sub New(ByVal style As ViewStyle)
            MyBase.New(Nothing, Rectangle.Empty, style, ObjectState.Normal)
        End Sub

        Public Property CheckState() As CheckState
            Get
                Return _checkState
            End Get
            Set(ByVal value As CheckState)
                _checkState = value
            End Set
        End Property

        Public Property CheckStyle() As CheckStyles
            Get
                Return _checkStyle
            End Get
            Set(ByVal value As CheckStyles)
                _checkStyle = value
            End Set
        End Property

        Public Property GlyphAlignment() As HorzAlignment
            Get
                Return _glyphAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                _glyphAlignment = value
            End Set
        End Property

        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = If(value, String.Empty)
            End Set
        End Property

        Public Property LookAndFeel() As DevExpress.LookAndFeel.UserLookAndFeel
            Get
                Return _lookAndFeel
            End Get
            Set(ByVal value As DevExpress.LookAndFeel.UserLookAndFeel)
                _lookAndFeel = value
            End Set
        End Property

        Public Property GlyphRect() As Rectangle
            Get
                Return _glyphRect
            End Get
            Set(ByVal value As Rectangle)
                _glyphRect = value
            End Set
        End Property

        Public Property CaptionRect() As Rectangle
            Get
                Return _captionRect
            End Get
            Set(ByVal value As Rectangle)
                _captionRect = value
            End Set
        End Property
    End Class

    ''' <summary>What a point of an editor hits: the editor's content or nothing.</summary>
    Partial Public Class EditHitInfo
        Public Shared ReadOnly Empty As New EditHitInfo(False, Point.Empty)
        Private _inEdit As Boolean
        Private _hitPoint As Point

        Public Sub New(ByVal inEdit As Boolean, ByVal hitPoint As Point)
            _inEdit = inEdit
            _hitPoint = hitPoint
        End Sub

        Public ReadOnly Property IsInEdit() As Boolean
            Get
                Return _inEdit
            End Get
        End Property

        Public ReadOnly Property HitPoint() As Point
            Get
                Return _hitPoint
            End Get
        End Property
    End Class

    ''' <summary>The check editor's layout: its check mark and caption, pressed while the mouse or space holds it.</summary>
    Public Class CheckEditViewInfo
        Inherits BaseEditViewInfo
        Private _checkInfo As CheckObjectInfoArgs
        Private _checkPainter As New CheckObjectPainter()
        Private _checkPressed As Boolean
        Private _pressedInfo As EditHitInfo = EditHitInfo.Empty

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows ReadOnly Property Item() As RepositoryItemCheckEdit
            Get
                Return TryCast(MyBase.Item, RepositoryItemCheckEdit)
            End Get
        End Property

        Public ReadOnly Property CheckInfo() As CheckObjectInfoArgs
            Get
                Return _checkInfo
            End Get
        End Property

        Public ReadOnly Property CheckPainter() As CheckObjectPainter
            Get
                Return _checkPainter
            End Get
        End Property

        Public Property CheckPressed() As Boolean
            Get
                Return _checkPressed
            End Get
            Set(ByVal value As Boolean)
                _checkPressed = value
            End Set
        End Property

        Public Property PressedInfo() As EditHitInfo
            Get
                Return _pressedInfo
            End Get
            Set(ByVal value As EditHitInfo)
                _pressedInfo = If(value, EditHitInfo.Empty)
            End Set
        End Property

        Public Overrides Sub Reset()
            MyBase.Reset()
            _checkInfo = New CheckObjectInfoArgs(PaintStyle)
        End Sub

        Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
            MyBase.CalcContentRect(bounds)
            _checkInfo.Style = PaintStyle
            _checkInfo.Bounds = ContentRect
            _checkInfo.Caption = Item.Caption
            _checkInfo.CheckStyle = If(Item.IsRadioButton, CheckStyles.Radio, CheckStyles.Standard)
            _checkInfo.GlyphAlignment = Item.GlyphAlignment
            _checkInfo.CheckState = Item.GetStateByValue(EditValue)
            _checkPainter.CalcObjectBounds(_checkInfo)
        End Sub

        Protected Overrides Function UpdateObjectState() As Boolean
            Dim changed As Boolean = MyBase.UpdateObjectState()
            Dim prev As ObjectState = _checkInfo.State
            _checkInfo.State = State And Not ObjectState.Selected
            If (_checkPressed OrElse _pressedInfo.IsInEdit) AndAlso (State And ObjectState.Disabled) = 0 Then _checkInfo.State = _checkInfo.State Or ObjectState.Pressed
            If OwnerEdit IsNot Nothing Then _checkInfo.CheckState = Item.GetStateByValue(OwnerEdit.EditValue)
            Return changed OrElse prev <> _checkInfo.State
        End Function

        Public Overrides Function CalcBestFit(ByVal g As Graphics) As Size
            Dim info As New CheckObjectInfoArgs(PaintStyle)
            info.Caption = Item.Caption
            Return _checkPainter.CalcObjectMinBounds(info).Size + New Size(4, 4)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>The check editor's settings: its caption, the values that stand for each check state, radio grouping.</summary>
    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem
        Private _caption As String = "Check"
        Private _valueChecked As Object = True
        Private _valueUnchecked As Object = False
        Private _valueGrayed As Object = Nothing
        Private _allowGrayed As Boolean
        Private _radioGroupIndex As Integer = -1
        Private _glyphAlignment As HorzAlignment = HorzAlignment.Near

        Public Event CheckedChanged As EventHandler
        Public Event CheckStateChanged As EventHandler
        Public Event QueryCheckStateByValue As QueryCheckStateByValueEventHandler
        Public Event QueryValueByCheckState As QueryValueByCheckStateEventHandler

        Public Sub New()
            BorderStyle = BorderStyles.NoBorder
        End Sub

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "CheckEdit"
            End Get
        End Property

        Public Property Caption() As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then value = String.Empty
                If _caption = value Then Return
                _caption = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueChecked() As Object
            Get
                Return _valueChecked
            End Get
            Set(ByVal value As Object)
                _valueChecked = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueUnchecked() As Object
            Get
                Return _valueUnchecked
            End Get
            Set(ByVal value As Object)
                _valueUnchecked = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property ValueGrayed() As Object
            Get
                Return _valueGrayed
            End Get
            Set(ByVal value As Object)
                _valueGrayed = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Property AllowGrayed() As Boolean
            Get
                Return _allowGrayed
            End Get
            Set(ByVal value As Boolean)
                If _allowGrayed = value Then Return
                _allowGrayed = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>The group of radio-style editors this one belongs to; -1: a plain check box.</summary>
        Public Property RadioGroupIndex() As Integer
            Get
                Return _radioGroupIndex
            End Get
            Set(ByVal value As Integer)
                If _radioGroupIndex = value Then Return
                _radioGroupIndex = value
                OnPropertiesChanged()
            End Set
        End Property

        Public ReadOnly Property IsRadioButton() As Boolean
            Get
                Return _radioGroupIndex >= 0
            End Get
        End Property

        Public Property GlyphAlignment() As HorzAlignment
            Get
                Return _glyphAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                If _glyphAlignment = value Then Return
                _glyphAlignment = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            BeginUpdate()
            Try
                MyBase.Assign(item)
                Dim source As RepositoryItemCheckEdit = TryCast(item, RepositoryItemCheckEdit)
                If source Is Nothing Then Return
                _caption = source._caption
                _valueChecked = source._valueChecked
                _valueUnchecked = source._valueUnchecked
                _valueGrayed = source._valueGrayed
                _allowGrayed = source._allowGrayed
                _radioGroupIndex = source._radioGroupIndex
                _glyphAlignment = source._glyphAlignment
            Finally
                EndUpdate()
            End Try
        End Sub

        ''' <summary>The check state a value stands for: the checked, unchecked or grayed value, or what a
        ''' QueryCheckStateByValue handler says; any other value is grayed when AllowGrayed, else unchecked.</summary>
        Public Function GetStateByValue(ByVal value As Object) As CheckState
            Dim e As New QueryCheckStateByValueEventArgs(value)
            RaiseEvent QueryCheckStateByValue(Me, e)
            If e.Handled Then Return e.CheckState
            If Object.Equals(value, _valueChecked) Then Return CheckState.Checked
            If Object.Equals(value, _valueUnchecked) Then Return CheckState.Unchecked
            If _allowGrayed Then Return CheckState.Indeterminate
            Return CheckState.Unchecked
        End Function

        ''' <summary>The value that stands for a check state, or what a QueryValueByCheckState handler says.</summary>
        Public Function GetValueByState(ByVal state As CheckState) As Object
            Dim e As New QueryValueByCheckStateEventArgs(state)
            RaiseEvent QueryValueByCheckState(Me, e)
            If e.Handled Then Return e.Value
            Select Case state
                Case CheckState.Checked
                    Return _valueChecked
                Case CheckState.Indeterminate
                    Return _valueGrayed
                Case Else
                    Return _valueUnchecked
            End Select
        End Function

        Protected Friend Overrides Function GetDisplayText(ByVal format As FormatInfo, ByVal editValue As Object) As String
            Return _caption
        End Function

        Protected Friend Sub RaiseCheckedChanged(ByVal e As EventArgs)
            RaiseEvent CheckedChanged(OwnerEdit, e)
        End Sub

        Protected Friend Sub RaiseCheckStateChanged(ByVal e As EventArgs)
            RaiseEvent CheckStateChanged(OwnerEdit, e)
        End Sub
    End Class

End Namespace
