' Stand-in for the control vendor's schedule interfaces (Infragistics.Win.UltraWinSchedule), which are not in the
' code base. Written from the classes in UltraWinSchedule that implement them.

Namespace Infragistics.Win.UltraWinSchedule

    Public Interface IEditableActivity
        ReadOnly Property ActivityType As ActivityTypeEnum
        Property EditModeControl As UltraScheduleControlBase
        Property EditorContext As Object
        ReadOnly Property IsInEditMode As Boolean
        ReadOnly Property IsReadOnly As Boolean
        Sub ResolveAppearance(ByVal infoProvider As IEmbeddableEditorOwner, ByRef resolvedAppearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
    End Interface

    Public Interface IDataBoundItem
        Function CloneItem() As Object
        Function DirtyItem(ByVal checkValidity As Boolean) As Boolean
        Property ListIndex() As Integer
        Property ListObject() As Object
    End Interface

    Public Interface IEmbeddableEditorOwner
        Sub EnterEditModeOnActivity(ByVal activity As IEditableActivity, ByVal embeddableElement As Infragistics.Win.EmbeddableUIElementBase)
        Function ExitEditMode(ByVal applyChanges As Boolean) As Boolean
        Function GetActivityText(ByVal activity As IEditableActivity) As String
        Function GetEditor(ByVal activity As IEditableActivity) As Infragistics.Win.EmbeddableEditorBase
        Function IsActivityInEditMode(ByVal activity As IEditableActivity) As Boolean
        Function IsActivityMultiline(ByVal activity As IEditableActivity) As Boolean
        ReadOnly Property IsInEditMode() As Boolean
        Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Sub OnActivityDoubleClick(ByVal activity As IEditableActivity)
        Function OnEditorBeforeEnterEditMode(ByVal editor As Infragistics.Win.EmbeddableEditorBase, ByVal activity As IEditableActivity) As Boolean
        Sub ResolveEditAppearance(ByVal activity As IEditableActivity, ByVal isInEditMode As Boolean, ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)
        Function WrapActivityText(ByVal activity As IEditableActivity) As Boolean
    End Interface

    Public Interface ISilentTextBoxOwner
        Sub OnKeyDown(ByVal e As KeyEventArgs)
        Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        Sub OnKeyUp(ByVal e As KeyEventArgs)
        Function ShouldProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
    End Interface

End Namespace
