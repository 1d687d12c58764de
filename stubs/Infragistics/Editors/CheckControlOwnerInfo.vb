' Stand-in for the control vendor's CheckControlOwnerInfo, UltraCheckControlUIElement and UltraCheckEditorDesigner
' (Infragistics.Win.UltraWinEditors), which are not in the code base. The owner through which an UltraCheckEditor's
' CheckEditor reads the control (its check state as the value, its appearance, enabled state), the control's main
' element (the check editor's element filling it) and its designer. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public Class CheckControlOwnerInfo
        Inherits EmbeddableEditorOwnerBase

        Private ReadOnly _control As UltraCheckEditor

        Public Sub New(ByVal control As UltraCheckEditor)
            Me._control = control
        End Sub

        ''' <summary>The control's check state as a value: True, False, or DBNull for indeterminate.</summary>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Select Case Me._control.CheckState
                Case CheckState.Checked
                    Return True
                Case CheckState.Unchecked
                    Return False
            End Select
            Return DBNull.Value
        End Function

        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            Return GetType(Boolean)
        End Function

        Public Overrides Function GetControl(ByVal ownerContext As Object) As Control
            Return Me._control
        End Function

        Public Overrides Function GetEditor(ByVal ownerContext As Object) As EmbeddableEditorBase
            Return Me._control.CheckEditor
        End Function

        Public Overrides Function IsEnabled(ByVal ownerContext As Object) As Boolean
            Return Me._control.Enabled
        End Function

        Public Overrides ReadOnly Property DesignMode() As Boolean
            Get
                Return Me._control.IsDesignMode
            End Get
        End Property

        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            Return Me._control.Focused
        End Function

        Public Overrides Function ShowHotkeyPrefix(ByVal ownerContext As Object) As Boolean
            Return Me._control.UseMnemonics
        End Function

        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean
            Me._control.ResolveAppearance(appearance, requestedProps)
            Return True
        End Function

        Public Overrides Function GetEditorElement(ByVal ownerContext As Object) As EmbeddableUIElementBase
            Dim main As UIElement = CType(Me._control, IUltraControlElement).MainUIElement
            If main Is Nothing Then Return Nothing
            Return TryCast(main.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)
        End Function

        Public Overrides Sub AccessibilityNotifyClients(ByVal ownerContext As Object, ByVal eventId As AccessibleEvents)
            Me._control.OnEditorAccessibleEventOccurred(eventId)
        End Sub
    End Class

    ''' <summary>The main element of an UltraCheckEditor: the check editor's element, in edit mode.</summary>
    Public Class UltraCheckControlUIElement
        Inherits ControlUIElementBase

        Public Sub New(ByVal control As UltraCheckEditor)
            MyBase.New(control, control)
        End Sub

        Private ReadOnly Property CheckControl() As UltraCheckEditor
            Get
                Return DirectCast(Me.Control, UltraCheckEditor)
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim old As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            Dim control As UltraCheckEditor = Me.CheckControl
            Dim previous As EmbeddableUIElementBase = TryCast(UIElement.ExtractExistingElement(old, GetType(CheckEditorUIElement), True), EmbeddableUIElementBase)
            Dim created As Boolean = previous Is Nothing
            Dim element As EmbeddableUIElementBase = control.CheckEditor.GetEmbeddableElement(Me, control.OwnerInfo, control, True, True, False, previous)
            element.Rect = Me.RectInsideBorders
            Me.ChildElements.Add(element)
            If created OrElse element IsNot previous Then control.HookIntoEditorMouseEvents(element)
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Me.CheckControl.ResolveAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub
    End Class

    ''' <summary>The designer of the UltraCheckEditor.</summary>
    Public Class UltraCheckEditorDesigner
        Inherits UltraControlDesigner
    End Class

End Namespace
