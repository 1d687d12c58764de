' Stand-in for the other vendor's popup editor core that Infragistics' ComboBoxEdit, MRUEdit, CalcEdit, DateEdit,
' ColorEdit, the BLOB editors and the popup forms (PopupBaseSizeableForm.vb, PopupBaseFormPainter.vb) build on
' (DevExpress.XtraEditors.PopupBaseEdit: a button editor whose button opens a popup window below it;
' Popup.PopupBaseForm, the popup window, and CustomBlobPopupForm, a sizeable popup with OK/Cancel buttons;
' Popup.PopupListBoxForm, the combo box's list; the popup settings of RepositoryItemPopupBase; the popup border,
' size grip and close-mode enums and painters). Windows and elements paint plainly. Written from the callers in
' Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Drawing
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Controls

    Public Enum PopupCloseMode
        Normal = 0
        Cancel = 1
        Immediate = 2
        ButtonClick = 3
    End Enum

    Public Enum PopupBorderStyles
        [Default] = 0
        NoBorder = 1
        Flat = 2
        Style3D = 3
        Simple = 4
    End Enum

    Public Enum ShowDropDown
        Never = 0
        SingleClick = 1
        DoubleClick = 2
    End Enum

    Public Class CloseUpEventArgs
        Inherits EventArgs
        Private _value As Object
        Private _accept As Boolean

        Public Sub New(ByVal value As Object, ByVal accept As Boolean)
            _value = value
            _accept = accept
        End Sub

        Public Property Value() As Object
            Get
                Return _value
            End Get
            Set(ByVal value As Object)
                _value = value
            End Set
        End Property

        Public Property AcceptValue() As Boolean
            Get
                Return _accept
            End Get
            Set(ByVal value As Boolean)
                _accept = value
            End Set
        End Property
    End Class

    Public Delegate Sub CloseUpEventHandler(ByVal sender As Object, ByVal e As CloseUpEventArgs)

End Namespace

Namespace DevExpress.Utils.Drawing

    Public Enum SizeGripPosition
        RightBottom = 0
        LeftBottom = 1
        RightTop = 2
        LeftTop = 3
    End Enum

    ''' <summary>A size grip: where it sits.</summary>
    Public Class SizeGripObjectInfoArgs
        Inherits StyleObjectInfoArgs
        Private _position As SizeGripPosition = SizeGripPosition.RightBottom

        Public Property GripPosition() As SizeGripPosition
            Get
                Return _position
            End Get
            Set(ByVal value As SizeGripPosition)
                _position = value
            End Set
        End Property
    End Class

    ''' <summary>Draws a size grip as the system does, and gives the cursor for sizing from it.</summary>
    Public Class SizeGripObjectPainter
        Inherits ObjectPainter

        Public Overrides Function CalcObjectMinBounds(ByVal e As ObjectInfoArgs) As Rectangle
            Return New Rectangle(0, 0, 12, 12)
        End Function

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            If e.Graphics Is Nothing OrElse e.Bounds.Width <= 0 Then Return
            ControlPaint.DrawSizeGrip(e.Graphics, SystemColors.Control, e.Bounds)
        End Sub

        Public Function CalcGripCursor(ByVal position As SizeGripPosition) As Cursor
            If position = SizeGripPosition.RightBottom OrElse position = SizeGripPosition.LeftTop Then Return Cursors.SizeNWSE
            Return Cursors.SizeNESW
        End Function
    End Class

    Public Class SimpleBorderPainter
        Inherits BorderPainter
    End Class

    Public Class HotFlatBorderPainter
        Inherits BorderPainter
    End Class

    ''' <summary>A raised two-pixel 3D border.</summary>
    Public Class Border3DRaisedPainter
        Inherits BorderPainter

        Protected Overrides ReadOnly Property BorderWidth() As Integer
            Get
                Return 2
            End Get
        End Property

        Public Overrides Sub DrawObject(ByVal e As ObjectInfoArgs)
            If e.Graphics Is Nothing OrElse e.Bounds.Width <= 0 Then Return
            ControlPaint.DrawBorder3D(e.Graphics, e.Bounds, Border3DStyle.Raised)
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Partial Public Class LookAndFeelPainters
        Private _sizeGrip As New SizeGripObjectPainter()

        Public ReadOnly Property SizeGrip() As SizeGripObjectPainter
            Get
                Return _sizeGrip
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    Partial Public Class RepositoryItemPopupBase
        Private _popupBorderStyle As PopupBorderStyles = PopupBorderStyles.Default
        Private _styleBorder As New ViewStyle("PopupBorder")
        Private _closeOnOuterMouseClick As Boolean = True

        Public Event QueryPopUp As CancelEventHandler
        Public Event Popup As EventHandler
        Public Event CloseUp As CloseUpEventHandler
        Public Event Closed As EventHandler

        Public Property PopupBorderStyle() As PopupBorderStyles
            Get
                Return _popupBorderStyle
            End Get
            Set(ByVal value As PopupBorderStyles)
                _popupBorderStyle = value
                OnPropertiesChanged()
            End Set
        End Property

        ''' <summary>The style of the popup window's border (its background takes the editor's Style).</summary>
        Public ReadOnly Property StyleBorder() As ViewStyle
            Get
                If _styleBorder.BackColor.IsEmpty Then _styleBorder.BackColor = SystemColors.Window
                If _styleBorder.ForeColor.IsEmpty Then _styleBorder.ForeColor = SystemColors.WindowText
                Return _styleBorder
            End Get
        End Property

        Public Property CloseOnOuterMouseClick() As Boolean
            Get
                Return _closeOnOuterMouseClick
            End Get
            Set(ByVal value As Boolean)
                _closeOnOuterMouseClick = value
            End Set
        End Property

        ''' <summary>Whether the editor takes typing while its popup is open.</summary>
        Protected Friend Overridable ReadOnly Property AllowInputOnOpenPopup() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Adds the keys that open and close the popup.</summary>
        Protected Overridable Sub InitializePopupKeys()
            NeededKeys(Keys.F4) = Keys.F4
            NeededKeys(Keys.Alt Or Keys.Down) = Keys.Alt Or Keys.Down
            NeededKeys(Keys.Escape) = Keys.Escape
        End Sub

        Protected Friend Overrides Sub InitializeKeys()
            MyBase.InitializeKeys()
            InitializePopupKeys()
        End Sub

        Protected Friend Function RaiseQueryPopUp() As Boolean
            Dim e As New CancelEventArgs()
            RaiseEvent QueryPopUp(OwnerEdit, e)
            Return Not e.Cancel
        End Function

        Protected Friend Sub RaisePopup()
            RaiseEvent Popup(OwnerEdit, EventArgs.Empty)
        End Sub

        Protected Friend Sub RaiseCloseUp(ByVal e As CloseUpEventArgs)
            RaiseEvent CloseUp(OwnerEdit, e)
        End Sub

        Protected Friend Sub RaiseClosed()
            RaiseEvent Closed(OwnerEdit, EventArgs.Empty)
        End Sub
    End Class

    Partial Public Class RepositoryItemBlobBaseEdit
        Private _popupSizeable As Boolean = True
        Private _popupStartSize As Size = Size.Empty

        <DefaultValue(True)> _
        Public Property PopupSizeable() As Boolean
            Get
                Return _popupSizeable
            End Get
            Set(ByVal value As Boolean)
                _popupSizeable = value
            End Set
        End Property

        Public Property PopupStartSize() As Size
            Get
                Return _popupStartSize
            End Get
            Set(ByVal value As Size)
                _popupStartSize = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>A button editor whose (combo) button opens a popup window below it; closing the popup with
    ''' a choice puts the popup's value into the editor.</summary>
    Public Class PopupBaseEdit
        Inherits ButtonEdit
        Private _popupForm As PopupBaseForm
        Private _isPopupOpen As Boolean

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "PopupBaseEdit"
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemPopupBase
            Get
                Return TryCast(MyBase.Properties, RepositoryItemPopupBase)
            End Get
        End Property

        Protected Friend Shadows ReadOnly Property ViewInfo() As PopupBaseEditViewInfo
            Get
                Return TryCast(MyBase.ViewInfo, PopupBaseEditViewInfo)
            End Get
        End Property

        <Browsable(False)> _
        Public ReadOnly Property IsPopupOpen() As Boolean
            Get
                Return _isPopupOpen
            End Get
        End Property

        Protected Friend ReadOnly Property PopupForm() As PopupBaseForm
            Get
                Return _popupForm
            End Get
        End Property

        Protected Overridable Function CreatePopupForm() As PopupBaseForm
            Return Nothing
        End Function

        Protected Overridable ReadOnly Property CanShowPopup() As Boolean
            Get
                Return Not Properties.ReadOnly
            End Get
        End Property

        ''' <summary>Whether the text cursor is hidden while the popup is open (the popup takes the typing).</summary>
        Protected Overridable ReadOnly Property IsNeedHideCursorOnPopup() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>Whether Tab leaves the editor while the popup is open.</summary>
        Protected Friend Overridable ReadOnly Property AllowPopupTabOut() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>Opens the popup below the editor (unless it cannot show, or QueryPopUp refuses).</summary>
        Public Overridable Sub ShowPopup()
            If _isPopupOpen OrElse Not CanShowPopup Then Return
            If Not Properties.RaiseQueryPopUp() Then Return
            If _popupForm Is Nothing Then _popupForm = CreatePopupForm()
            If _popupForm Is Nothing Then Return
            _isPopupOpen = True
            _popupForm.ShowPopupForm()
            Properties.RaisePopup()
            LayoutChanged()
        End Sub

        ''' <summary>Closes the popup, taking its value.</summary>
        Public Sub ClosePopup()
            ClosePopup(PopupCloseMode.Normal)
        End Sub

        ''' <summary>Closes the popup, leaving the value as it was.</summary>
        Public Sub CancelPopup()
            ClosePopup(PopupCloseMode.Cancel)
        End Sub

        Protected Overridable Sub ClosePopup(ByVal closeMode As PopupCloseMode)
            If Not _isPopupOpen Then Return
            _isPopupOpen = False
            _popupForm.HidePopupForm()
            Dim accept As Boolean = closeMode <> PopupCloseMode.Cancel
            Dim e As New CloseUpEventArgs(_popupForm.ResultValue, accept)
            Properties.RaiseCloseUp(e)
            If e.AcceptValue Then OnPopupFormValueChanged()
            OnPopupClosed(closeMode)
            Properties.RaiseClosed()
            LayoutChanged()
        End Sub

        ''' <summary>The popup was closed with a choice: its value becomes the edit value.</summary>
        Protected Overridable Sub OnPopupFormValueChanged()
            EditValue = _popupForm.ResultValue
        End Sub

        Protected Overridable Sub OnPopupClosed(ByVal closeMode As PopupCloseMode)
        End Sub

        Protected Overridable Sub MouseDownFocus()
            If CanFocus AndAlso Not EditorContainsFocus Then Focus()
        End Sub

        ''' <summary>The combo button opens or closes the popup.</summary>
        Protected Overrides Sub OnPressButton(ByVal info As EditorButtonObjectInfoArgs)
            MyBase.OnPressButton(info)
            If info.Button.Kind <> ButtonPredefines.Combo Then Return
            If _isPopupOpen Then
                ClosePopup(PopupCloseMode.ButtonClick)
            Else
                ShowPopup()
            End If
        End Sub

        Protected Overrides Sub OnEditorKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnEditorKeyDown(e)
            If e.Handled Then Return
            If _isPopupOpen Then
                ' The popup takes the keys first; Enter, Alt+Up and F4 then close it with its value.
                If e.KeyCode = Keys.Escape Then
                    CancelPopup()
                    e.Handled = True
                    Return
                End If
                _popupForm.ProcessKeyDown(e)
                If Not e.Handled AndAlso _isPopupOpen AndAlso (e.KeyCode = Keys.Enter OrElse e.KeyData = (Keys.Alt Or Keys.Up) OrElse e.KeyCode = Keys.F4) Then
                    ClosePopup()
                    e.Handled = True
                End If
            ElseIf e.KeyData = (Keys.Alt Or Keys.Down) OrElse e.KeyCode = Keys.F4 Then
                ShowPopup()
                e.Handled = True
            End If
        End Sub

        ''' <summary>While the popup is open and the editor takes no typing, the popup takes the characters.</summary>
        Protected Overrides Sub OnEditorKeyPress(ByVal e As KeyPressEventArgs)
            If _isPopupOpen AndAlso Not Properties.AllowInputOnOpenPopup Then
                _popupForm.ProcessKeyPress(e)
                e.Handled = True
                Return
            End If
            MyBase.OnEditorKeyPress(e)
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            If _isPopupOpen AndAlso Not _popupForm.ContainsFocus AndAlso Not ContainsFocus Then ClosePopup(PopupCloseMode.Immediate)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso _popupForm IsNot Nothing Then
                _popupForm.Dispose()
                _popupForm = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Popup

    Public Enum BlobCloseButtonStyle
        None = 0
        Caption = 1
        Glyph = 2
    End Enum

    ''' <summary>A popup editor's popup window: borderless, shown below the editor, drawn by its view info
    ''' and painter.</summary>
    <ToolboxItem(False)> _
    Partial Public Class PopupBaseForm
        Inherits Form
        Private _ownerEdit As PopupBaseEdit
        Private _viewInfo As PopupBaseFormViewInfo
        Private _painter As PopupBaseFormPainter

        Public Sub New(ByVal ownerEdit As PopupBaseEdit)
            _ownerEdit = ownerEdit
            FormBorderStyle = FormBorderStyle.None
            ShowInTaskbar = False
            StartPosition = FormStartPosition.Manual
            ControlBox = False
            KeyPreview = True
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            _painter = CreatePainter()
            _viewInfo = CreateViewInfo()
        End Sub

        Public ReadOnly Property OwnerEdit() As PopupBaseEdit
            Get
                Return _ownerEdit
            End Get
        End Property

        Public ReadOnly Property Properties() As RepositoryItemPopupBase
            Get
                Return _ownerEdit.Properties
            End Get
        End Property

        Protected Overridable Function CreatePainter() As PopupBaseFormPainter
            Return New PopupBaseFormPainter()
        End Function

        Protected Overridable Function CreateViewInfo() As PopupBaseFormViewInfo
            Return New PopupBaseFormViewInfo(Me)
        End Function

        Protected ReadOnly Property ViewInfo() As PopupBaseFormViewInfo
            Get
                Return _viewInfo
            End Get
        End Property

        Protected ReadOnly Property Painter() As PopupBaseFormPainter
            Get
                Return _painter
            End Get
        End Property

        ''' <summary>The value chosen in the popup.</summary>
        Public Overridable ReadOnly Property ResultValue() As Object
            Get
                Return _ownerEdit.EditValue
            End Get
        End Property

        Public Overridable Function CalcFormSize() As Size
            Return CalcFormSize(New Size(Math.Max(100, _ownerEdit.Width), 100))
        End Function

        ''' <summary>The window's size for a content size (the border added).</summary>
        Public Overridable Function CalcFormSize(ByVal contentSize As Size) As Size
            Return _viewInfo.CalcSizeByContentSize(contentSize)
        End Function

        ''' <summary>Sizes the window and shows it below the editor (above when there is no room below).</summary>
        Public Overridable Sub ShowPopupForm()
            Dim size As Size = CalcFormSize()
            Dim editorTop As Point = _ownerEdit.PointToScreen(Point.Empty)
            Dim screen As Rectangle = System.Windows.Forms.Screen.FromControl(_ownerEdit).WorkingArea
            Dim y As Integer = editorTop.Y + _ownerEdit.Height
            If y + size.Height > screen.Bottom AndAlso editorTop.Y - size.Height >= screen.Top Then y = editorTop.Y - size.Height
            Bounds = New Rectangle(editorTop.X, y, size.Width, size.Height)
            Dim ownerForm As Form = _ownerEdit.FindForm()
            If ownerForm IsNot Nothing AndAlso Owner Is Nothing Then Owner = ownerForm
            Show()
            _ownerEdit.Focus()
        End Sub

        Public Overridable Sub HidePopupForm()
            Hide()
        End Sub

        Public Overridable Sub ProcessKeyDown(ByVal e As KeyEventArgs)
        End Sub

        Public Overridable Sub ProcessKeyPress(ByVal e As KeyPressEventArgs)
        End Sub

        Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            _viewInfo.CalcViewInfo(e.Graphics, ClientRectangle)
            Using cache As New GraphicsCache(e)
                _painter.Draw(New PopupFormGraphicsInfoArgs(_viewInfo, cache, ClientRectangle))
            End Using
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            LayoutChanged()
        End Sub

        ''' <summary>Lays the window's content out again.</summary>
        Public Overridable Sub LayoutChanged()
            Invalidate()
        End Sub
    End Class

    ''' <summary>A sizeable popup with an OK button (and a close button) under its content.</summary>
    Public Class CustomBlobPopupForm
        Inherits PopupBaseSizeableForm
        Protected fShowOkButton As Boolean
        Protected fCloseButtonStyle As BlobCloseButtonStyle = BlobCloseButtonStyle.Glyph
        Private _okButton As New Button()
        Private _closeButton As New Button()

        Public Sub New(ByVal ownerEdit As PopupBaseEdit)
            MyBase.New(ownerEdit)
            SetupButtons()
            _okButton.Text = Localizer.Active.GetLocalizedString(StringId.OK)
            _closeButton.Text = If(fCloseButtonStyle = BlobCloseButtonStyle.Caption, Localizer.Active.GetLocalizedString(StringId.Cancel), "x")
            _okButton.Visible = fShowOkButton
            _closeButton.Visible = fCloseButtonStyle <> BlobCloseButtonStyle.None
            AddHandler _okButton.Click, Sub(s, e) OwnerEdit.ClosePopup()
            AddHandler _closeButton.Click, Sub(s, e) OwnerEdit.CancelPopup()
            Controls.Add(_okButton)
            Controls.Add(_closeButton)
        End Sub

        Protected Overridable Sub SetupButtons()
        End Sub

        Protected ReadOnly Property OkButton() As Button
            Get
                Return _okButton
            End Get
        End Property

        Protected ReadOnly Property CloseButton() As Button
            Get
                Return _closeButton
            End Get
        End Property

        Protected Overridable ReadOnly Property DefaultBlobFormSize() As Size
            Get
                Return New Size(200, 150)
            End Get
        End Property

        Public Overrides Function CalcFormSize() As Size
            Dim size As Size = DefaultBlobFormSize
            If size.IsEmpty Then size = New Size(200, 150)
            Return CalcFormSize(New Size(Math.Max(size.Width, OwnerEdit.Width), size.Height))
        End Function

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim h As Integer = 22
            Dim x As Integer = 4
            For Each b As Button In New Button() {_okButton, _closeButton}
                If Not b.Visible Then Continue For
                Dim w As Integer = If(b Is _closeButton AndAlso fCloseButtonStyle = BlobCloseButtonStyle.Glyph, h, 60)
                b.Bounds = New Rectangle(x, ClientSize.Height - h - 3, w, h)
                x += w + 4
            Next
        End Sub
    End Class

    ''' <summary>The combo box's popup: its item list, sized to DropDownRows items.</summary>
    Public Class PopupListBoxForm
        Inherits PopupBaseSizeableForm
        Private _listBox As PopupListBox
        Private _lastSelectedIndex As Integer = -1

        Public Sub New(ByVal ownerEdit As ComboBoxEdit)
            MyBase.New(ownerEdit)
            _listBox = CreateListBox()
            AddHandler _listBox.SelectedIndexChanged, Sub(s, e) OwnerEdit.OnPopupSelectedIndexChanged()
            Controls.Add(_listBox)
        End Sub

        Protected Overridable Function CreateListBox() As PopupListBox
            Return New PopupListBox(Me)
        End Function

        Public Shadows ReadOnly Property OwnerEdit() As ComboBoxEdit
            Get
                Return TryCast(MyBase.OwnerEdit, ComboBoxEdit)
            End Get
        End Property

        Public ReadOnly Property ListBox() As PopupListBox
            Get
                Return _listBox
            End Get
        End Property

        ''' <summary>The index chosen with the mouse (-1: none yet).</summary>
        Public Property LastSelectedIndex() As Integer
            Get
                Return _lastSelectedIndex
            End Get
            Set(ByVal value As Integer)
                _lastSelectedIndex = value
            End Set
        End Property

        Public Property SelectedItemIndex() As Integer
            Get
                Return _listBox.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                _listBox.SelectedIndex = value
            End Set
        End Property

        Public Overrides ReadOnly Property ResultValue() As Object
            Get
                Dim index As Integer = _listBox.SelectedIndex
                If index < 0 OrElse index >= OwnerEdit.Properties.Items.Count Then Return OwnerEdit.EditValue
                Return OwnerEdit.Properties.Items(index)
            End Get
        End Property

        Public Overrides Function CalcFormSize() As Size
            Dim rows As Integer = Math.Max(1, Math.Min(OwnerEdit.Properties.DropDownRows, OwnerEdit.Properties.Items.Count))
            Return CalcFormSize(New Size(OwnerEdit.Width, rows * _listBox.ItemHeight + 2))
        End Function

        Public Overrides Sub ShowPopupForm()
            _lastSelectedIndex = -1
            _listBox.Visible = True
            _listBox.LayoutChanged()
            _listBox.SelectedIndex = OwnerEdit.SelectedIndex
            MyBase.ShowPopupForm()
        End Sub

        Public Overrides Sub ProcessKeyDown(ByVal e As KeyEventArgs)
            _listBox.ProcessKeyDown(e)
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            If _listBox IsNot Nothing AndAlso ViewInfo IsNot Nothing Then
                ViewInfo.CalcViewInfo(Nothing, ClientRectangle)
                _listBox.Bounds = ViewInfo.ContentRect
            End If
        End Sub
    End Class

End Namespace
