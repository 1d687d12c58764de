' Stand-in for the other vendor's text editor that Infragistics' RepositoryItemTextEdit, TextEditViewInfo and
' TextEditPainter belong to (DevExpress.XtraEditors.TextEdit: an editor whose text is typed into a MaskBox
' child laid over its content area), with the view info and repository item members they build on
' (incremental search, tool tips, key filters), ToolTipControlInfo, EditHitTest and XPaint's multi-colour
' text. Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Paint
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.Utils

    ''' <summary>What a tool tip shows for an object.</summary>
    Public Class ToolTipControlInfo
        Private _object As Object
        Private _text As String

        Public Sub New(ByVal obj As Object, ByVal text As String)
            _object = obj
            _text = text
        End Sub

        Public ReadOnly Property [Object]() As Object
            Get
                Return _object
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return _text
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.Utils.Paint

    ''' <summary>A part of a text with its own fore and back brushes.</summary>
    Public Class CharacterRangeWithFormat
        Public First As Integer
        Public Length As Integer
        Public ForeBrush As Brush
        Public BackBrush As Brush

        Public Sub New(ByVal first As Integer, ByVal length As Integer, ByVal foreBrush As Brush, ByVal backBrush As Brush)
            Me.First = first
            Me.Length = length
            Me.ForeBrush = foreBrush
            Me.BackBrush = backBrush
        End Sub
    End Class

    ''' <summary>A text drawn in parts of different colours.</summary>
    Public Class MultiColorDrawStringParams
        Public Font As Font
        Public Text As String
        Public Bounds As Rectangle
        Public BackBrush As Brush
        Public Format As StringFormat
        Public Ranges As CharacterRangeWithFormat()
    End Class

    Partial Public Class XPaint

        ''' <summary>Draws the image of an image list (or an image) at an index into bounds.</summary>
        Public Sub DrawImage(ByVal info As DevExpress.Utils.Drawing.GraphicsInfoArgs, ByVal images As Object, ByVal index As Integer, ByVal bounds As Rectangle, ByVal enabled As Boolean)
            Dim image As Image = TryCast(images, Image)
            Dim list As ImageList = TryCast(images, ImageList)
            If list IsNot Nothing AndAlso index >= 0 AndAlso index < list.Images.Count Then image = list.Images(index)
            If image Is Nothing Then Return
            DrawImage(info.Graphics, image, bounds, New Rectangle(Point.Empty, image.Size), enabled)
        End Sub

        ''' <summary>The size of a text in a font, wrapped at maxWidth (0: no wrapping).</summary>
        Public Function CalcTextSize(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal format As StringFormat, ByVal maxWidth As Integer) As SizeF
            If maxWidth > 0 Then Return g.MeasureString(text, font, maxWidth, format)
            Return g.MeasureString(text, font, New PointF(0, 0), format)
        End Function

        Public Sub FillRectangle(ByVal g As Graphics, ByVal brush As Brush, ByVal bounds As Rectangle)
            g.FillRectangle(brush, bounds)
        End Sub

        ''' <summary>Draws each range of the text after the previous one, on its own back brush.</summary>
        Public Sub MultiColorDrawString(ByVal g As Graphics, ByVal p As MultiColorDrawStringParams)
            g.FillRectangle(p.BackBrush, p.Bounds)
            Dim x As Single = p.Bounds.X
            For Each range As CharacterRangeWithFormat In p.Ranges
                If range.Length <= 0 OrElse range.First >= p.Text.Length Then Continue For
                Dim part As String = p.Text.Substring(range.First, Math.Min(range.Length, p.Text.Length - range.First))
                Dim width As Single = g.MeasureString(part, p.Font, New PointF(0, 0), StringFormat.GenericTypographic).Width
                Dim r As New RectangleF(x, p.Bounds.Y, width, p.Bounds.Height)
                g.FillRectangle(range.BackBrush, r)
                g.DrawString(part, p.Font, range.ForeBrush, r, StringFormat.GenericTypographic)
                x += width
            Next
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    Public Enum EditHitTest
        None = 0
        MaskBox = 1
        Button = 2
    End Enum

    Partial Public Class EditHitInfo
        Private _hitTest As EditHitTest = EditHitTest.None

        Public ReadOnly Property HitTest() As EditHitTest
            Get
                Return _hitTest
            End Get
        End Property

        Public Sub SetHitTest(ByVal hitTest As EditHitTest)
            _hitTest = hitTest
        End Sub
    End Class

    Partial Public Class BaseEditViewInfo
        Private Shared _showFieldBindings As Boolean
        Private _matchedString As String = String.Empty
        Protected toolTipInfoCalculated As Boolean
        Private _showTextToolTip As Boolean

        ''' <summary>Whether editors show their data binding instead of their text (design time).</summary>
        Public Shared Property ShowFieldBindings() As Boolean
            Get
                Return _showFieldBindings
            End Get
            Set(ByVal value As Boolean)
                _showFieldBindings = value
            End Set
        End Property

        ''' <summary>The editor's first data binding as text ("Source.Member"), or "".</summary>
        Public Function GetDataBindingText() As String
            If OwnerEdit Is Nothing OrElse OwnerEdit.DataBindings.Count = 0 Then Return String.Empty
            Dim b As Binding = OwnerEdit.DataBindings(0)
            Return b.BindingMemberInfo.BindingMember
        End Function

        Public Overridable ReadOnly Property IsSupportIncrementalSearch() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The start of the text typed so far in an incremental search.</summary>
        Public Property MatchedString() As String
            Get
                Return _matchedString
            End Get
            Set(ByVal value As String)
                _matchedString = If(value, String.Empty)
            End Set
        End Property

        Public Overridable ReadOnly Property IsInvertIncrementalSearchString() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property ShowTextToolTip() As Boolean
            Get
                Return _showTextToolTip
            End Get
            Set(ByVal value As Boolean)
                _showTextToolTip = value
            End Set
        End Property

        ''' <summary>The text shown for the edit value.</summary>
        Protected Overridable Function GetDisplayText() As String
            Return Item.GetDisplayText(Format, fEditValue)
        End Function

        ''' <summary>The text's size in the paint style's font.</summary>
        Public ReadOnly Property TextSize() As Size
            Get
                Return CalcTextSizeCore(Nothing, If(DisplayText.Length > 0, DisplayText, "Wg"), 0)
            End Get
        End Property

        Protected Function CalcTextSizeCore(ByVal g As Graphics, ByVal text As String, ByVal maxWidth As Integer) As Size
            g = GInfo.AddGraphics(g)
            Try
                Dim s As SizeF = PaintStyle.CalcTextSize(g, If(text, String.Empty), maxWidth)
                Return New Size(CInt(Math.Ceiling(s.Width)), CInt(Math.Ceiling(s.Height)))
            Finally
                GInfo.ReleaseGraphics()
            End Try
        End Function

        ''' <summary>The least height that shows a line of text inside the border.</summary>
        Protected Overridable Function CalcMinHeightCore(ByVal g As Graphics) As Integer
            Dim text As Size = CalcTextSizeCore(g, If(String.IsNullOrEmpty(fDisplayText), "Wg", fDisplayText), 0)
            Return BorderPainter.CalcBoundsByClientRectangle(New BorderObjectInfoArgs(Nothing, New Rectangle(0, 0, text.Width, text.Height), Nothing)).Height
        End Function

        Public Function CalcMinHeight(ByVal g As Graphics) As Integer
            If BorderPainter Is Nothing Then UpdatePainters()
            Return CalcMinHeightCore(g)
        End Function

        Protected Overridable Function CalcTextToolTipInfo(ByVal point As Point) As ToolTipControlInfo
            Return Nothing
        End Function

        Public Function GetToolTipInfo(ByVal point As Point) As ToolTipControlInfo
            If Not toolTipInfoCalculated Then CalcShowHint()
            If Not ShowTextToolTip Then Return Nothing
            Return CalcTextToolTipInfo(point)
        End Function

        Protected Overridable Sub CalcShowHint()
            toolTipInfoCalculated = True
            _showTextToolTip = False
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Partial Public Class RepositoryItem
        Private _neededKeys As New Hashtable()

        ''' <summary>The keys the editor takes for itself (not passed on as dialog keys).</summary>
        Protected ReadOnly Property NeededKeys() As Hashtable
            Get
                Return _neededKeys
            End Get
        End Property

        Public Overridable Function IsNeededKey(ByVal keyData As Keys) As Boolean
            If _neededKeys.ContainsKey(keyData) Then Return True
            Return _neededKeys.ContainsKey(keyData And Keys.KeyCode) AndAlso (keyData And (Keys.Control Or Keys.Alt)) = Keys.None
        End Function

        Protected Friend Overridable Function IsNeededChar(ByVal ch As Char) As Boolean
            Return False
        End Function

        Protected Friend Overridable Sub InitializeKeys()
            _neededKeys.Clear()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>A single-line text editor: the text is typed into a MaskBox laid over the content area.</summary>
    <DefaultBindingProperty("EditValue")> _
    Public Class TextEdit
        Inherits BaseEdit
        Private _maskBox As MaskBox
        Private _lockMaskBox As Integer

        Public Sub New()
            SetStyle(ControlStyles.Selectable, True)
            Properties.InitializeKeys()
        End Sub

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "TextEdit"
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemTextEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemTextEdit)
            End Get
        End Property

        Protected Friend Shadows ReadOnly Property ViewInfo() As TextEditViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, TextEditViewInfo)
            End Get
        End Property

        ''' <summary>The box the text is typed into (Nothing until the editor is shown, or when it takes no typing).</summary>
        <Browsable(False)> _
        Public ReadOnly Property MaskBox() As MaskBox
            Get
                Return _maskBox
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsMaskBoxAvailable() As Boolean
            Get
                Return _maskBox IsNot Nothing AndAlso _maskBox.Visible
            End Get
        End Property

        ''' <summary>Whether the editor takes typed text (a popup editor may show its value only).</summary>
        Protected Overridable ReadOnly Property IsMaskBoxNeeded() As Boolean
            Get
                Return Properties.UseMaskBox
            End Get
        End Property

        Protected Overridable Function CreateMaskBox() As MaskBox
            Return New MaskBox()
        End Function

        Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
            MyBase.OnHandleCreated(e)
            UpdateMaskBox()
        End Sub

        ''' <summary>Creates, places and fills the mask box after a layout.</summary>
        Protected Sub UpdateMaskBox()
            If Not IsMaskBoxNeeded Then
                If _maskBox IsNot Nothing Then _maskBox.Visible = False
                Return
            End If
            If _maskBox Is Nothing Then
                _maskBox = CreateMaskBox()
                AddHandler _maskBox.EditValueChanged, AddressOf OnMaskBox_ValueChanged
                AddHandler _maskBox.KeyDown, AddressOf OnMaskBox_KeyDown
                AddHandler _maskBox.KeyPress, AddressOf OnMaskBox_KeyPress
                AddHandler _maskBox.KeyUp, AddressOf OnMaskBox_KeyUp
                Controls.Add(_maskBox)
            End If
            _maskBox.Assign(Properties.MaskData)
            _maskBox.ReadOnly = Properties.IsNowReadOnly
            _maskBox.PasswordChar = Properties.PasswordChar
            _maskBox.CharacterCasing = Properties.CharacterCasing
            _maskBox.MaxLength = Properties.MaxLength
            _maskBox.HideSelection = Properties.HideSelection
            _maskBox.BackColor = If(Properties.Style.BackColor.IsEmpty, SystemColors.Window, Properties.Style.BackColor)
            _maskBox.ForeColor = If(Properties.Style.ForeColor.IsEmpty, SystemColors.WindowText, Properties.Style.ForeColor)
            _maskBox.Font = Properties.Style.Font
            If Not ViewInfo.IsReady Then ViewInfo.CalcViewInfo(Nothing)
            _maskBox.Bounds = ViewInfo.MaskBoxRect
            _maskBox.Visible = True
            UpdateMaskBoxDisplayText()
        End Sub

        ''' <summary>Shows the edit value's text in the mask box.</summary>
        Protected Overridable Sub UpdateMaskBoxDisplayText()
            If _maskBox Is Nothing Then Return
            _lockMaskBox += 1
            Try
                _maskBox.EditValue = If(ViewInfo.DisplayText, String.Empty)
            Finally
                _lockMaskBox -= 1
            End Try
        End Sub

        ''' <summary>The text typed into the mask box becomes the edit value (as text until validated).</summary>
        Private Sub OnMaskBox_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If _lockMaskBox <> 0 Then Return
            _lockMaskBox += 1
            Try
                IsModified = True
                EditValue = _maskBox.EditValue
            Finally
                _lockMaskBox -= 1
            End Try
        End Sub

        ''' <summary>Turns a typed value into the edit value (the text itself for a text editor).</summary>
        Protected Overridable Sub ParseEditorValue()
        End Sub

        ''' <summary>On leaving, a typed value is parsed into the edit value.</summary>
        Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
            If IsModified Then
                ParseEditorValue()
                IsModified = False
                UpdateMaskBoxDisplayText()
            End If
            MyBase.OnValidating(e)
        End Sub

        Private Sub OnMaskBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            OnKeyDown(e)
        End Sub

        Private Sub OnMaskBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            OnKeyPress(e)
        End Sub

        Private Sub OnMaskBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        Protected Overrides Sub OnEditValueChanged()
            MyBase.OnEditValueChanged()
            If _lockMaskBox = 0 Then UpdateMaskBoxDisplayText()
        End Sub

        Protected Friend Overrides Sub OnPropertiesChanged()
            MyBase.OnPropertiesChanged()
            If IsHandleCreated Then UpdateMaskBox()
        End Sub

        ''' <summary>Shows the display text again (it may follow more than the edit value, e.g. an open popup).</summary>
        Protected Friend Sub RefreshDisplayText()
            If ViewInfo Is Nothing Then Return
            ViewInfo.CalcViewInfo(Nothing)
            UpdateMaskBoxDisplayText()
            Invalidate()
        End Sub

        Protected Friend Overridable Sub OnTextEditPropertiesChanged()
            OnPropertiesChanged()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            If IsHandleCreated Then
                ViewInfo.CalcViewInfo(Nothing)
                UpdateMaskBox()
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            If IsMaskBoxAvailable Then _maskBox.Focus()
        End Sub

        <Browsable(False)> _
        Public Property SelectionStart() As Integer
            Get
                Return If(_maskBox Is Nothing, 0, _maskBox.SelectionStart)
            End Get
            Set(ByVal value As Integer)
                If _maskBox IsNot Nothing Then _maskBox.SelectionStart = value
            End Set
        End Property

        <Browsable(False)> _
        Public Property SelectionLength() As Integer
            Get
                Return If(_maskBox Is Nothing, 0, _maskBox.SelectionLength)
            End Get
            Set(ByVal value As Integer)
                If _maskBox IsNot Nothing Then _maskBox.SelectionLength = value
            End Set
        End Property

        ''' <summary>Puts text in as the edit value (typed text that matched no item).</summary>
        Protected Sub SetTextCore(ByVal text As String)
            EditValue = text
        End Sub

        Public Sub SelectAll()
            If _maskBox IsNot Nothing Then _maskBox.SelectAll()
        End Sub

    End Class

    Partial Public Class BaseEdit

        ''' <summary>Whether text starts with the given start (case as given).</summary>
        Public Shared Function StringStartsWidth(ByVal text As String, ByVal start As String) As Boolean
            Return text IsNot Nothing AndAlso start IsNot Nothing AndAlso text.StartsWith(start, StringComparison.CurrentCulture)
        End Function
    End Class

End Namespace
