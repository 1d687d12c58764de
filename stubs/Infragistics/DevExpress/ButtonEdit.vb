' Stand-in for the other vendor's button editor that Infragistics' ButtonEditPainter, the spin, popup and BLOB editors
' build on (DevExpress.XtraEditors.ButtonEdit: a text editor with editor buttons at its sides;
' Repository.RepositoryItemButtonEdit with its Buttons and TextEditStyle; ViewInfo.ButtonEditViewInfo, the
' buttons' layout and hot/pressed states; ViewInfo.BlobBaseEditViewInfo and Repository.RepositoryItemBlobBaseEdit
' for the BLOB editors' glyph; Controls.TextEditStyles). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Controls

    Public Enum TextEditStyles
        Standard = 0
        DisableTextEditor = 1
        HideTextEditor = 2
    End Enum

    Public Class ButtonPressedEventArgs
        Inherits EventArgs
        Private _button As EditorButton

        Public Sub New(ByVal button As EditorButton)
            _button = button
        End Sub

        Public ReadOnly Property Button() As EditorButton
            Get
                Return _button
            End Get
        End Property
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

End Namespace

Namespace DevExpress.XtraEditors.ViewInfo

    Partial Public Class EditHitInfo
        Private _hitObject As Object

        ''' <summary>What was hit (an editor button's info args for a button).</summary>
        Public Property HitObject() As Object
            Get
                Return _hitObject
            End Get
            Set(ByVal value As Object)
                _hitObject = value
            End Set
        End Property
    End Class

    ''' <summary>A button editor's layout: its buttons at the sides, the text area between, their states.</summary>
    Public Class ButtonEditViewInfo
        Inherits TextEditViewInfo
        Private _left As New EditorButtonObjectCollection()
        Private _right As New EditorButtonObjectCollection()
        Private _hotInfo As EditHitInfo = EditHitInfo.Empty
        Private _pressedInfo As EditHitInfo = EditHitInfo.Empty
        Private _buttonPainter As EditorButtonPainter

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows ReadOnly Property Item() As RepositoryItemButtonEdit
            Get
                Return TryCast(MyBase.Item, RepositoryItemButtonEdit)
            End Get
        End Property

        Public ReadOnly Property LeftButtons() As EditorButtonObjectCollection
            Get
                Return _left
            End Get
        End Property

        Public ReadOnly Property RightButtons() As EditorButtonObjectCollection
            Get
                Return _right
            End Get
        End Property

        Public ReadOnly Property EditorButtonPainter() As EditorButtonPainter
            Get
                If _buttonPainter Is Nothing Then _buttonPainter = EditorButtonHelper.GetPainter(Item.ButtonsStyle, LookAndFeel)
                Return _buttonPainter
            End Get
        End Property

        Public Property HotInfo() As EditHitInfo
            Get
                Return _hotInfo
            End Get
            Set(ByVal value As EditHitInfo)
                _hotInfo = If(value, EditHitInfo.Empty)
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

        Protected Overridable ReadOnly Property IsAutoHotSingleButton() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub UpdatePainters()
            MyBase.UpdatePainters()
            _buttonPainter = EditorButtonHelper.GetPainter(Item.ButtonsStyle, LookAndFeel)
        End Sub

        Protected Overridable Function CreateButtonInfo(ByVal button As EditorButton, ByVal index As Integer) As EditorButtonObjectInfoArgs
            Return New EditorButtonObjectInfoArgs(button, PaintStyle)
        End Function

        Public Overridable Function GetButtonPainter(ByVal e As EditorButtonObjectInfoArgs) As ObjectPainter
            Return EditorButtonPainter
        End Function

        ''' <summary>The buttons at the sides (their width: the button's own, or the height of the area),
        ''' and the text area between them.</summary>
        Protected Overrides Sub CalcContentRect(ByVal bounds As Rectangle)
            _left.Clear()
            _right.Clear()
            Dim area As Rectangle = bounds
            If Item.TextEditStyle = TextEditStyles.HideTextEditor Then
                ' The buttons fill the whole editor.
            End If
            For i As Integer = 0 To Item.Buttons.Count - 1
                Dim button As EditorButton = Item.Buttons(i)
                If Not button.Visible Then Continue For
                Dim info As EditorButtonObjectInfoArgs = CreateButtonInfo(button, i)
                Dim width As Integer = If(button.Width > 0, button.Width, Math.Max(16, Math.Min(area.Height, 18)))
                If info.IsCustomWidth AndAlso button.Width <= 0 Then
                    GInfo.AddGraphics(Nothing)
                    Try
                        info.Cache = GInfo.Cache
                        width = Math.Max(width, GetButtonPainter(info).CalcObjectMinBounds(info).Width)
                        info.Cache = Nothing
                    Finally
                        GInfo.ReleaseGraphics()
                    End Try
                End If
                If button.IsLeft Then
                    info.Bounds = New Rectangle(area.Left, area.Top, width, area.Height)
                    area = Rectangle.FromLTRB(area.Left + width, area.Top, area.Right, area.Bottom)
                    _left.Add(info)
                Else
                    info.Bounds = New Rectangle(area.Right - width, area.Top, width, area.Height)
                    area = Rectangle.FromLTRB(area.Left, area.Top, area.Right - width, area.Bottom)
                    _right.Add(info)
                End If
                GetButtonPainter(info).CalcObjectBounds(info)
            Next
            MyBase.CalcContentRect(area)
            If Item.TextEditStyle = TextEditStyles.HideTextEditor Then fMaskBoxRect = Rectangle.Empty
            UpdateButtonStates()
        End Sub

        Public Overridable Function ButtonInfoByPoint(ByVal p As Point) As EditorButtonObjectInfoArgs
            Dim info As EditorButtonObjectInfoArgs = _left(p)
            If info Is Nothing Then info = _right(p)
            Return info
        End Function

        Public Overrides Function CalcHitInfo(ByVal p As Point) As EditHitInfo
            Dim button As EditorButtonObjectInfoArgs = ButtonInfoByPoint(p)
            If button Is Nothing Then Return MyBase.CalcHitInfo(p)
            Dim info As New EditHitInfo(True, p)
            info.SetHitTest(EditHitTest.Button)
            info.HitObject = button
            Return info
        End Function

        Protected Overridable Function IsHotEdit(ByVal hitInfo As EditHitInfo) As Boolean
            Return hitInfo.IsInEdit
        End Function

        ''' <summary>Sets the state of one button from the hot and pressed hits; True when it changed.</summary>
        Protected Overridable Function CalcButtonState(ByVal info As EditorButtonObjectInfoArgs, ByVal index As Integer) As Boolean
            Dim prev As ObjectState = info.State
            If Not info.Button.Enabled OrElse State = ObjectState.Disabled Then
                info.State = ObjectState.Disabled
            ElseIf _pressedInfo.HitTest = EditHitTest.Button AndAlso _pressedInfo.HitObject Is info Then
                info.State = If(_hotInfo.HitObject Is info, ObjectState.Pressed Or ObjectState.Hot, ObjectState.Pressed)
            ElseIf _hotInfo.HitObject Is info Then
                info.State = ObjectState.Hot
            Else
                info.State = ObjectState.Normal
            End If
            Return prev <> info.State
        End Function

        Private Function UpdateButtonStates() As Boolean
            Dim changed As Boolean = False
            Dim index As Integer = 0
            For Each info As EditorButtonObjectInfoArgs In _left
                changed = CalcButtonState(info, index) OrElse changed
                index += 1
            Next
            For Each info As EditorButtonObjectInfoArgs In _right
                changed = CalcButtonState(info, index) OrElse changed
                index += 1
            Next
            Return changed
        End Function

        Protected Overrides Function UpdateObjectState() As Boolean
            Dim changed As Boolean = MyBase.UpdateObjectState()
            _hotInfo = If(Bounds.Contains(MousePosition), CalcHitInfo(MousePosition), EditHitInfo.Empty)
            Return UpdateButtonStates() OrElse changed
        End Function
    End Class

    ''' <summary>The view info of a BLOB editor: its glyph image in the text area.</summary>
    Public Class BlobBaseEditViewInfo
        Inherits ButtonEditViewInfo

        Public Sub New(ByVal item As RepositoryItem)
            MyBase.New(item)
        End Sub

        Public Shadows ReadOnly Property Item() As RepositoryItemBlobBaseEdit
            Get
                Return TryCast(MyBase.Item, RepositoryItemBlobBaseEdit)
            End Get
        End Property

        Public Overridable ReadOnly Property Images() As Object
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property ImageIndex() As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overridable ReadOnly Property ImageSize() As Size
            Get
                Return Size.Empty
            End Get
        End Property

        Public Overridable ReadOnly Property IsExistImage() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>A button editor's settings: its buttons, their style, and whether text may be typed.</summary>
    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItemTextEdit
        Private _buttons As New EditorButtonCollection()
        Private _buttonsStyle As BorderStyles = BorderStyles.Default
        Protected fTextEditStyle As TextEditStyles = TextEditStyles.Standard

        Public Event ButtonClick As ButtonPressedEventHandler
        Public Event ButtonPressed As ButtonPressedEventHandler

        Public Sub New()
            AddHandler _buttons.CollectionChanged, Sub(s, e) OnPropertiesChanged()
            CreateDefaultButton()
        End Sub

        ''' <summary>Adds the editor's own button (an ellipsis button for the plain button editor).</summary>
        Protected Overridable Sub CreateDefaultButton()
            _buttons.Add(New EditorButton())
        End Sub

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ButtonEdit"
            End Get
        End Property

        <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public ReadOnly Property Buttons() As EditorButtonCollection
            Get
                Return _buttons
            End Get
        End Property

        Public Property ButtonsStyle() As BorderStyles
            Get
                Return _buttonsStyle
            End Get
            Set(ByVal value As BorderStyles)
                If _buttonsStyle = value Then Return
                _buttonsStyle = value
                OnPropertiesChanged()
            End Set
        End Property

        Public Overridable Property TextEditStyle() As TextEditStyles
            Get
                Return fTextEditStyle
            End Get
            Set(ByVal value As TextEditStyles)
                If fTextEditStyle = value Then Return
                fTextEditStyle = value
                OnPropertiesChanged()
            End Set
        End Property

        Protected Friend Overrides ReadOnly Property UseMaskBox() As Boolean
            Get
                Return fTextEditStyle = TextEditStyles.Standard
            End Get
        End Property

        Public Overrides Sub Assign(ByVal item As RepositoryItem)
            BeginUpdate()
            Try
                MyBase.Assign(item)
                Dim source As RepositoryItemButtonEdit = TryCast(item, RepositoryItemButtonEdit)
                If source Is Nothing Then Return
                _buttons.Assign(source._buttons)
                _buttonsStyle = source._buttonsStyle
                fTextEditStyle = source.fTextEditStyle
            Finally
                EndUpdate()
            End Try
        End Sub

        Protected Friend Overridable Sub RaiseButtonPressed(ByVal e As ButtonPressedEventArgs)
            RaiseEvent ButtonPressed(OwnerEdit, e)
        End Sub

        Protected Friend Overridable Sub RaiseButtonClick(ByVal e As ButtonPressedEventArgs)
            RaiseEvent ButtonClick(OwnerEdit, e)
        End Sub
    End Class

    ''' <summary>A BLOB editor's settings: whether its glyph shows.</summary>
    Public Class RepositoryItemBlobBaseEdit
        Inherits RepositoryItemPopupBase
        Private _showIcon As Boolean = True

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "BlobBaseEdit"
            End Get
        End Property

        <DefaultValue(True)> _
        Public Property ShowIcon() As Boolean
            Get
                Return _showIcon
            End Get
            Set(ByVal value As Boolean)
                If _showIcon = value Then Return
                _showIcon = value
                OnPropertiesChanged()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>A text editor with buttons; pressing one raises ButtonPressed, releasing it over it ButtonClick.</summary>
    Public Class ButtonEdit
        Inherits TextEdit

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "ButtonEdit"
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemButtonEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemButtonEdit)
            End Get
        End Property

        Protected Friend Shadows ReadOnly Property ViewInfo() As ButtonEditViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, ButtonEditViewInfo)
            End Get
        End Property

        Public Custom Event ButtonClick As ButtonPressedEventHandler
            AddHandler(ByVal value As ButtonPressedEventHandler)
                AddHandler Properties.ButtonClick, value
            End AddHandler
            RemoveHandler(ByVal value As ButtonPressedEventHandler)
                RemoveHandler Properties.ButtonClick, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)
            End RaiseEvent
        End Event

        Public Custom Event ButtonPressed As ButtonPressedEventHandler
            AddHandler(ByVal value As ButtonPressedEventHandler)
                AddHandler Properties.ButtonPressed, value
            End AddHandler
            RemoveHandler(ByVal value As ButtonPressedEventHandler)
                RemoveHandler Properties.ButtonPressed, value
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)
            End RaiseEvent
        End Event

        ''' <summary>A button was pressed: its ButtonPressed.</summary>
        Protected Overridable Sub OnPressButton(ByVal info As EditorButtonObjectInfoArgs)
            Properties.RaiseButtonPressed(New ButtonPressedEventArgs(info.Button))
        End Sub

        ''' <summary>A button was clicked: its ButtonClick.</summary>
        Protected Overridable Sub OnClickButton(ByVal info As EditorButtonObjectInfoArgs)
            Properties.RaiseButtonClick(New ButtonPressedEventArgs(info.Button))
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If e.Button <> MouseButtons.Left Then Return
            If Not ViewInfo.IsReady Then ViewInfo.CalcViewInfo(Nothing)
            Dim hit As EditHitInfo = ViewInfo.CalcHitInfo(e.Location)
            If hit.HitTest <> EditHitTest.Button Then Return
            Dim info As EditorButtonObjectInfoArgs = CType(hit.HitObject, EditorButtonObjectInfoArgs)
            If Not info.Button.Enabled Then Return
            ViewInfo.PressedInfo = hit
            UpdateViewInfoState()
            OnPressButton(info)
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim pressed As EditHitInfo = ViewInfo.PressedInfo
            ViewInfo.PressedInfo = EditHitInfo.Empty
            UpdateViewInfoState()
            If pressed.HitTest <> EditHitTest.Button OrElse e.Button <> MouseButtons.Left Then Return
            Dim info As EditorButtonObjectInfoArgs = ViewInfo.ButtonInfoByPoint(e.Location)
            If info Is pressed.HitObject Then OnClickButton(info)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            UpdateViewInfoState()
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>A popup editor's settings (the popup's own settings are its editors').</summary>
    Public Class RepositoryItemPopupBase
        Inherits RepositoryItemButtonEdit

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "PopupBaseEdit"
            End Get
        End Property

        Protected Overrides Sub CreateDefaultButton()
            Buttons.Add(New EditorButton(ButtonPredefines.Combo))
        End Sub
    End Class

End Namespace
