' Stand-in for the other vendor's popup container editor that Infragistics' PopupContainerControl.vb and
' PopupContainerEditViewInfo.vb belong to (DevExpress.XtraEditors.PopupContainerEdit: an editor whose popup
' shows a PopupContainerControl; Repository.RepositoryItemPopupContainerEdit with its PopupControl;
' Popup.PopupContainerForm, the popup that hosts the control while it is open; the view info's
' RefreshDisplayText). Written from the callers in Infragistics' DevExpress folder.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors.ViewInfo

    Partial Public Class BaseEditViewInfo

        ''' <summary>Whether the display text is worked out again on each layout (not only on a new value).</summary>
        Public Overridable ReadOnly Property RefreshDisplayText() As Boolean
            Get
                Return False
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>A popup container editor's settings: the control its popup shows.</summary>
    Public Class RepositoryItemPopupContainerEdit
        Inherits RepositoryItemPopupBase
        Private _popupControl As PopupContainerControl

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "PopupContainerEdit"
            End Get
        End Property

        <DefaultValue(CType(Nothing, String))> _
        Public Property PopupControl() As PopupContainerControl
            Get
                Return _popupControl
            End Get
            Set(ByVal value As PopupContainerControl)
                If _popupControl Is value Then Return
                Dim old As PopupContainerControl = _popupControl
                _popupControl = value
                If old IsNot Nothing Then old.OwnerItem = Nothing
                If value IsNot Nothing Then value.OwnerItem = Me
                OnPropertiesChanged()
            End Set
        End Property
    End Class

End Namespace

Namespace DevExpress.XtraEditors

    ''' <summary>An editor whose popup shows its PopupContainerControl.</summary>
    Public Class PopupContainerEdit
        Inherits PopupBaseEdit

        Public Overrides ReadOnly Property EditorTypeName() As String
            Get
                Return "PopupContainerEdit"
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As RepositoryItemPopupContainerEdit
            Get
                Return TryCast(MyBase.Properties, RepositoryItemPopupContainerEdit)
            End Get
        End Property

        Protected Overrides ReadOnly Property CanShowPopup() As Boolean
            Get
                Return MyBase.CanShowPopup AndAlso Properties.PopupControl IsNot Nothing
            End Get
        End Property

        Protected Overrides Function CreatePopupForm() As PopupBaseForm
            Return New PopupContainerForm(Me)
        End Function
    End Class

End Namespace

Namespace DevExpress.XtraEditors.Popup

    ''' <summary>The popup of a popup container editor: the container control is moved into it while open
    ''' and back, hidden, when it closes.</summary>
    Public Class PopupContainerForm
        Inherits PopupBaseSizeableForm
        Private _control As PopupContainerControl
        Private _homeParent As Control

        Public Sub New(ByVal ownerEdit As PopupContainerEdit)
            MyBase.New(ownerEdit)
        End Sub

        Public Shadows ReadOnly Property OwnerEdit() As PopupContainerEdit
            Get
                Return TryCast(MyBase.OwnerEdit, PopupContainerEdit)
            End Get
        End Property

        Public Overrides Function CalcFormSize() As Size
            Dim control As PopupContainerControl = OwnerEdit.Properties.PopupControl
            Return CalcFormSize(New Size(Math.Max(control.Width, OwnerEdit.Width), control.Height))
        End Function

        Public Overrides Sub ShowPopupForm()
            _control = OwnerEdit.Properties.PopupControl
            _homeParent = _control.Parent
            _control.SetOwnerEdit(OwnerEdit)
            Controls.Add(_control)
            _control.SetVisible(True)
            MyBase.ShowPopupForm()
            PlaceControl()
        End Sub

        Public Overrides Sub HidePopupForm()
            MyBase.HidePopupForm()
            If _control Is Nothing Then Return
            _control.SetVisible(False)
            Controls.Remove(_control)
            If _homeParent IsNot Nothing Then _homeParent.Controls.Add(_control)
            _control.SetOwnerEdit(Nothing)
            _control = Nothing
        End Sub

        Private Sub PlaceControl()
            If _control Is Nothing OrElse ViewInfo Is Nothing Then Return
            ViewInfo.CalcViewInfo(Nothing, ClientRectangle)
            _control.Bounds = ViewInfo.ContentRect
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            PlaceControl()
        End Sub
    End Class

End Namespace
