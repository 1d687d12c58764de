' Provides the top-level UI element of an UltraComboEditor. It hosts one editor element that fills
' the area inside the borders, and it tracks in mouseOver whether the mouse is over the element.
' PositionChildElements reuses the previous editor element when there is one, and it hooks the
' control's mouse events only when no earlier editor element was found. Mouse enter and leave
' update mouseOver, which ShouldDisplayDropdown and IsMouseOverElement read. Under the
' OnMouseEnter button style or AlwaysInEditMode they also rebuild the children. Mouse down and up
' skip the base handling while the control's BypassMouseHandling is set.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices


Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' UI element for UltraComboEditor
    ''' </summary>
    ''' 
    Public Class UltraComboEditorUIElement
        Inherits Infragistics.Win.ControlUIElementBase

        Private mouseOver As Boolean = False

        Public Sub New(ByVal ultraComboEditor As UltraComboEditor)
            MyBase.New(ultraComboEditor, ultraComboEditor)
        End Sub

        Protected Overrides Sub PositionChildElements()

            Dim ultraComboEditor As UltraComboEditor = TryCast(Me.Control, UltraComboEditor)

            ' The old children are kept before the collection is cleared so the existing editor
            ' element can be pulled out and handed to GetEmbeddableElement for reuse.
            Dim oldChildElements As UIElementsCollection = childElementsCollection

            If Not childElementsCollection Is Nothing Then
                Me.childElementsCollection = Nothing
            End If

            Dim oldEditor As EditorWithComboUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(EditorWithComboUIElement), True), EditorWithComboUIElement)

            ' Only a layout pass that found no previous editor element hooks mouse events, so
            ' repeated layouts do not hook again.
            Dim hookEvent As Boolean = (oldEditor Is Nothing)

            Dim editor As EditorWithComboUIElement = TryCast(ultraComboEditor.EditorWithCombo.GetEmbeddableElement(Me, ultraComboEditor.Owner, ultraComboEditor, True, False, True, oldEditor), EditorWithComboUIElement)

            ' The editor element always takes the full rectangle inside the borders.
            editor.Rect = Me.RectInsideBorders

            Me.ChildElements.Add(editor)

            If hookEvent Then
                ultraComboEditor.HookIntoEditorMouseEvents(editor)
            End If

        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As Infragistics.Win.AppearanceData, ByRef requestedProps As Infragistics.Win.AppearancePropFlags)

            Dim ultraComboEditor As UltraComboEditor = Me.Control

            ultraComboEditor.ResolveAppearance(appearance, requestedProps)
        End Sub

        '/// <summary>
        '/// Fields denoting what top borders should be drawn on the control.
        '/// This should be a combination of the values of the BorderSides enumeration OR'd 
        '/// together
        '/// </summary>
        Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
            Get
                ' All four sides plus Middle are returned, so every border side is requested for
                ' drawing.
                Return Border3DSide.Bottom Or Border3DSide.Right Or Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Middle
            End Get
        End Property

        Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean

            Dim ultraComboEditor As UltraComboEditor = Me.Control
            ' While BypassMouseHandling is set, this returns True without calling the base, so the
            ' base mouse-down processing is skipped; OnMouseUp below does the same for mouse-up.
            If ultraComboEditor IsNot Nothing AndAlso ultraComboEditor.BypassMouseHandling Then
                Return True
            End If

            Return MyBase.OnPreMouseDown(msgInfo)
        End Function


        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

            Dim ultraComboEditor As UltraComboEditor = Me.Control
            If ultraComboEditor IsNot Nothing AndAlso ultraComboEditor.BypassMouseHandling Then
                Return True
            End If

            Return MyBase.OnMouseUp(e)
        End Function

        ''' <summary>
        ''' Children are rebuilt under the OnMouseEnter style to show or hide the button, and under
        ''' AlwaysInEditMode so the active look follows hover.
        ''' </summary>
        Protected Overrides Sub OnMouseEnter()
            Me.mouseOver = True
            Dim textEditor As UltraComboEditor = TryCast(Me.Control, UltraComboEditor)

            If textEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse _
                textEditor.AlwaysInEditMode = True Then
                ' Dirtying the children with True forces a fresh layout, so the button visibility
                ' and the active look are worked out again against the new mouseOver value.
                Me.DirtyChildElements(True)
            End If

            MyBase.OnMouseEnter()
        End Sub

        Protected Overrides Sub OnMouseLeave()
            ' The flag is cleared before the rebuild, so the relayout already sees the mouse as
            ' gone.
            Me.mouseOver = False

            Dim textEditor As UltraComboEditor = TryCast(Me.Control, UltraComboEditor)
            If textEditor.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter OrElse _
                textEditor.AlwaysInEditMode = True Then
                Me.DirtyChildElements(True)
            End If

            MyBase.OnMouseLeave()
        End Sub


        ''' <summary>
        ''' Styles are checked in order: design time first, then Always, then Never, then
        ''' OnMouseEnter. For example, at run time with OnMouseEnter, the mouse outside and the
        ''' editor not in edit mode, the result is False.
        ''' </summary>
        Friend ReadOnly Property ShouldDisplayDropdown() As Boolean
            Get
                ' This is primarily here to support OnMouseEnter button display style
                '
                Dim ctrl As UltraComboEditor = TryCast(Me.Control, UltraComboEditor)

                ' BR04545
                ' Always display the drop down button at design-time. 
                If ctrl.IsDesignMode AndAlso _
                    ctrl.DropDownButtonDisplayStyle <> ButtonDisplayStyle.Never Then
                    Return True
                End If

                If ctrl.DropDownButtonDisplayStyle = ButtonDisplayStyle.Always Then
                    Return True
                End If

                If ctrl.DropDownButtonDisplayStyle = ButtonDisplayStyle.Never Then
                    Return False
                End If

                If ctrl.DropDownButtonDisplayStyle = ButtonDisplayStyle.OnMouseEnter Then

                    Dim embeddableEditorWithComboUIElement As EditorWithComboUIElement = TryCast(Me.GetDescendant(GetType(EditorWithComboUIElement)), EditorWithComboUIElement)

                    If Not embeddableEditorWithComboUIElement Is Nothing Then
                        ' With an editor element present, the button stays visible while the
                        ' editor is in edit mode even after the mouse leaves; without one, focus
                        ' inside the control takes the place of edit mode.
                        Return Me.mouseOver OrElse embeddableEditorWithComboUIElement.Editor.IsInEditMode
                    Else
                        Return Me.mouseOver OrElse Me.Control.ContainsFocus
                    End If

                End If

                Debug.Assert(False, "Unknown DropDownButtonDisplayStyle setting in UltraComboEditorUIElement.ShouldDisplayDropdown")
                ' Any other style value falls back to showing the button once the debug assertion
                ' has fired.
                Return True

            End Get
        End Property

        Friend ReadOnly Property IsMouseOverElement() As Boolean


            Get

                ' The embedded element's hot-tracking state takes precedence, and the local
                ' mouseOver flag is used only when no embeddable descendant exists yet.
                If Me.EmbeddableElement IsNot Nothing Then

                    Return Me.EmbeddableElement.IsHotTracking

                Else

                    Return Me.mouseOver

                End If

            End Get

        End Property

        Friend ReadOnly Property EmbeddableElement() As EmbeddableUIElementBase

            Get

                ' Returns Nothing when no embeddable descendant has been created;
                ' IsMouseOverElement handles that case.
                Return TryCast(Me.GetDescendant(GetType(EmbeddableUIElementBase)), EmbeddableUIElementBase)

            End Get

        End Property

    End Class


End Namespace
