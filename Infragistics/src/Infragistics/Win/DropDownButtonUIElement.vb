#Region "Using directives"
Imports System.Security
Imports System.Security.Permissions
Imports Infragistics.Shared
#End Region

Namespace Infragistics.Win

#Region "DropDownButtonUIElement"
    ''' <summary>
    ''' ButtonElement for the drop down button
    ''' </summary>
    Public Class DropDownButtonUIElement
        Inherits ButtonUIElementBase

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance of the DropDownButtonUIElement
        ''' </summary>
        ''' <param name="parent">The parent element</param>
        Public Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

#End Region

        ''' <summary>
        ''' Overridden. Overriding the strip function to not draw the alpha background. This is done here because we don't want the alpha background to be disturbed while drawing the down arrow image.
        ''' </summary>
        ''' <param name="drawParams"></param>
        Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
            ' do nothing here ( bypass the strip implementation )
        End Sub

#Region "DrawPressedButton"
        ''' <summary>
        ''' Press the button for 50 MS to simulate a click
        ''' </summary>
        ''' <remarks>
        ''' <para class="body">
        ''' Call this method to simulate pressing the button. This will cause a repaint
        ''' of the element by setting the ButtonState to MouseDownAndOver and calling 
        ''' Dirty on all child elements. We sleep for 50 ms to give the user a visual
        ''' cue to what was pressed. After the sleep we reset the button state to
        ''' its current condition. The DrawPressedButton() should only be called if the button
        ''' is visible and the dropdown should not be currently dropped down.
        ''' </para>
        ''' </remarks>
        ''' <seealso cref="DropDownButtonUIElement.ResetButtonState"></seealso>
        ''' <exclude />
        Public Sub DrawPressedButton()
            ' Thread.Sleep blocks the calling thread for the full 50 ms, so no other messages are
            ' processed while the pressed look is shown.
            Me.buttonStateValue = UIElementButtonState.MouseDownAndOver

            ' tell the child elements that this element has been
            ' dirtied and force a repaint
            Me.DirtyChildElements(True)
            ' sleep for 50 ms so user can see button press
            System.Threading.Thread.Sleep(50)

            ' reset the button state
            Me.ResetButtonState()
        End Sub
#End Region

#Region "DrawFocus"
        ''' <summary>
        ''' Drawing the button's focus rectangle.
        ''' </summary>
        ''' <param name="drawParams">Contains information about how to draw this element</param>
        Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
            ' do nothing
        End Sub
#End Region

#Region "OnMouseDown"
        ''' <summary>
        ''' Called when the mouse button is pressed while over this element
        ''' </summary>
        ''' <param name="e">A MouseEventArgs that contains the event data.</param>
        ''' <param name="adjustableArea">True if the mouse cursor is currently over an adjustable area of the UIElement</param>
        ''' <param name="captureMouseForElement">The UIElement for which the mouse will be captured</param>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            ' When the button cannot be clicked, every mouse button is swallowed, including
            ' non-left ones, and the base is not called.
            If False = Me.CanClickButton Then
                Return False
            End If

            ' Only raise the click for the left button.
            '
            If e.Button <> MouseButtons.Left Then
                ' Non-left buttons skip focusing and the click event and get only the base mouse
                ' handling.
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            Dim controlElement As ControlUIElementBase = Me.ControlElement

            ' With no control there is nothing to focus, so False is returned before any click is
            ' raised.
            If controlElement Is Nothing OrElse controlElement.Control Is Nothing Then
                Return False
            End If

            If controlElement.Control.CanSelect Then
                ' It's possible that the focus event might hide the control and throw an
                ' exception due to the visibility security demand. This is an edge case
                ' but let's protect against it.
                '
                Try
                    ' Allow the control to get focus only if the control has
                    ' access to the UIPermission.
                    Dim permission As UIPermission = Nothing

                    ' Use the HasSamePublicKey method on the control's type to check.
                    '
                    If DisposableObject.HasSamePublicKey(controlElement.Control.GetType()) Then
                        ' The assert is made only for control types that share this assembly's
                        ' public key. It is reverted right after Focus, so it covers only that
                        ' call.
                        permission = New UIPermission(UIPermissionWindow.AllWindows)
                        permission.Assert()
                    End If

                    Try
                        controlElement.Control.Focus()
                    Finally
                        ' Revert the assert.
                        '
                        If permission IsNot Nothing Then
                            CodeAccessPermission.RevertAssert()
                        End If
                    End Try
                Catch
                End Try
            End If

            ' The click fires on mouse down, not mouse up, and only after the focus attempt.
            ' Handlers therefore see the control focused whenever Focus succeeded.
            Me.FireClickEvent()

            ' Raise MouseDown and MouseUp events for the drop down button.
            '
            Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
        End Function
#End Region

#Region "DrawForeground"
        ''' <summary>
        ''' DrawForeground method
        ''' </summary>
        ''' <param name="drawParams">Contains information about how to draw this element</param>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' The down arrow is sized to the whole element rectangle, using the current button
            ' state and style.
            drawParams.DrawArrowIndicator(ScrollButton.Down, _
                Me.Rect, Me.Rect.Size, Me.ButtonState, _
                Me.ButtonStyle, Me.ButtonType, True, False)
        End Sub
#End Region

#Region "DrawTheme"
        ''' <summary>
        ''' Method to paint the element using the theme.
        ''' </summary>
        ''' <param name="drawParams"></param>
        ''' <returns></returns>
        Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
            ' Themed drawing uses the combo box button part, with this element's rectangle and
            ' button state.
            Return XPThemes.ComboBox.DrawComboButton(drawParams, Me.Rect, drawParams.InvalidRect, Me.ButtonState)
        End Function
#End Region
    End Class
#End Region

#Region "EditorWithTextBaseDropDownButtonUIElement"
    ''' <summary>
    ''' An element that represents a drop down button in the EditorWithText objects
    ''' </summary>
    ''' <exclude/>
    Public Class EditorWithTextBaseDropDownButtonUIElement
        Inherits DropDownButtonUIElement

        ''' <summary>
        ''' Default width of the dropdown button.
        ''' </summary>
        Public Const defaultDropDownButtonWidth As Integer = 14
        ''' <summary>
        ''' editorElement is the parent given to the constructor. Most members reach the owner
        ''' through it and cast it to ISupportsActiveBorders.
        ''' </summary>
        Private editorElement As EmbeddableUIElementBase = Nothing
        Private isPushed As Boolean = False

        ''' <summary>
        ''' Initializes a new instance of the <see cref="EditorWithTextBaseDropDownButtonUIElement"/> class.
        ''' </summary>
        Public Sub New(ByVal parentElement As EmbeddableUIElementBase)
            MyBase.New(parentElement)
            Me.editorElement = parentElement
        End Sub

        ''' <summary>
        ''' True only when an ancestor editor element aligns its button on the left. DrawBorders
        ''' uses it to pick which vertical edge faces the text.
        ''' </summary>
        Protected Overridable ReadOnly Property AlignedLeft() As Boolean
            Get
                Dim embeddableElement As EditorWithTextAndDropDownUIElementBase = TryCast(Me.GetAncestor(GetType(EditorWithTextAndDropDownUIElementBase)), EditorWithTextAndDropDownUIElementBase)
                Return (embeddableElement IsNot Nothing AndAlso embeddableElement.ButtonAlignment = ButtonAlignment.Left)
            End Get
        End Property

        Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
            Get
                Dim displayStyleProvider As ISupportsActiveBorders = TryCast(Me.editorElement, ISupportsActiveBorders)

                ' Only the Default display style asks the owner for a style, with Button3D as the
                ' fallback when the owner declines. Every other display style draws Flat.
                If displayStyleProvider.DisplayStyle = EmbeddableElementDisplayStyle.Default Then
                    Dim resolvedStyle As UIElementButtonStyle = UIElementButtonStyle.Button3D
                    If Not editorElement.Owner.GetButtonStyle(editorElement.OwnerContext, resolvedStyle) Then
                        resolvedStyle = UIElementButtonStyle.Button3D
                    End If
                    Return resolvedStyle
                Else
                    Return UIElementButtonStyle.Flat
                End If
            End Get
        End Property

        Public Property Pushed() As Boolean
            Get
                Return Me.isPushed
            End Get
            Set(ByVal value As Boolean)
                If Me.isPushed <> value Then
                    Me.isPushed = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets a value indicating whether the button should be drawn as active.
        ''' </summary>
        Friend ReadOnly Property ShouldDrawActiveBorders() As Boolean
            Get
                Dim displayStyleProvider As ISupportsActiveBorders = TryCast(Me.editorElement, ISupportsActiveBorders)

                ' Outside the Default style, an explicit DrawAsActive decides first: False wins
                ' over True. Otherwise the button is active when the mouse is over it with hot
                ' tracking on, or when the editor is in edit mode.
                If displayStyleProvider.DisplayStyle <> EmbeddableElementDisplayStyle.Default Then
                    ' Do not draw as active if the draw as active is set to false via appearance.
                    '
                    If DefaultableBoolean.False = Me.editorElement.Owner.DrawAsActive(Me.editorElement.OwnerContext) Then
                        Return False
                    End If

                    If DefaultableBoolean.True = Me.editorElement.Owner.DrawAsActive(Me.editorElement.OwnerContext) Then
                        Return True
                    End If
                End If

                Dim hotTrackingEnabled As Boolean = Me.editorElement.Owner.IsHotTrackingEnabled(Me.editorElement.OwnerContext)

                If (displayStyleProvider.IsMouseOver AndAlso hotTrackingEnabled) OrElse Me.editorElement.Editor.IsInEditMode Then
                    Return True
                End If

                Return False
            End Get
        End Property

        Friend ReadOnly Property ButtonWidth() As Integer
            Get
                Dim displayStyle As EmbeddableElementDisplayStyle = Me.editorElement.Owner.GetDisplayStyle(Me.editorElement.OwnerContext)
                Return GetButtonWidth(displayStyle)
            End Get
        End Property

        ''' <summary>
        ''' Example: the Default style takes the system vertical scroll bar width, and any other
        ''' style takes defaultDropDownButtonWidth, 14 pixels.
        ''' </summary>
        Friend Shared Function GetButtonWidth(ByVal displayStyle As EmbeddableElementDisplayStyle) As Integer
            If displayStyle = EmbeddableElementDisplayStyle.Default Then
                Return SystemInformation.VerticalScrollBarWidth
            Else
                Return EditorWithTextBaseDropDownButtonUIElement.defaultDropDownButtonWidth
            End If
        End Function

        ''' <summary>
        ''' Implements/Overrides the VisualElement.OnMouseDown method.
        ''' </summary>
        ''' <param name="e">An instance of MouseEventArgs.</param>
        ''' <param name="adjustableArea">True if the mouse is in the border area; otherwise False.</param>
        ''' <param name="captureMouseForElement">The capturing element
        ''' </param>
        ''' <returns>True if the message should not be passed on to child elements.</returns>
        Protected Overrides Function OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim returnValue As Boolean = False

            ' fire the CancelableElementClickEventArgs event
            returnValue = Me.editorElement.RaiseMouseDownEvent(Me, e, True)

            ' A disabled editor never enters edit mode or drops down from this button.
            If Not Me.editorElement.Owner.IsEnabled(Me.editorElement.OwnerContext) Then
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If

            If e.Button = MouseButtons.Left Then
                Dim editor As EditorWithText = TryCast(Me.editorElement.Editor, EditorWithText)

                ' When the list is already dropped down, a second press does not open it again.
                If editor.IsDroppedDown Then
                    Return returnValue
                End If

                ' When there are embeddable elements and you clicked on a scrollbar,
                ' it would cause the editing of the active element to begin.
                '
                Dim alreadyInEditMode As Boolean = editor.IsInEditMode AndAlso (editorElement Is editor.ElementBeingEdited)

                ' Only enter edit mode if the element enters edit mode when it's clicked.
                '
                If Not alreadyInEditMode AndAlso Me.editorElement.Owner.EnterEditModeOnClick(Me.editorElement.OwnerContext) Then
                    editor.EnterEditMode(Me.editorElement)

                    ' It's possible that the focus was returned to us soon after our BeginEdit.
                    ' In this case, let's just verify that we are still in edit mode and that
                    ' we have focus.
                    Dim inEditMode As Boolean = editor.IsInEditMode AndAlso Me.editorElement Is editor.ElementBeingEdited

                    If inEditMode AndAlso Not editor.TextBox.Focused Then
                        ' Focus function does not check the canselect state.
                        '
                        Dim control As Control = Me.editorElement.Owner.GetControl(editorElement.OwnerContext)

                        ' Focus can fail, for example while the form is still being constructed.
                        ' Edit mode is then left, so the list is not shown without focus.
                        If control IsNot Nothing AndAlso Not control.Focus() Then
                            ' This can happen if we are being loaded during a form constructor. In that
                            ' case we need to revert the changes since we will not be able to edit
                            ' the control
                            '
                            editor.ExitEditMode(True, True)
                        End If
                    End If

                    ' If we exited edit mode as a result of failing to get focus then
                    ' we do not want to show the dropdown.
                    '
                    If Not editor.IsInEditMode OrElse editorElement IsNot editor.ElementBeingEdited Then
                        Return returnValue
                    End If
                End If

                ' The list opens only when this element is the one being edited. Returning True
                ' keeps the message from child elements.
                If editor.IsInEditMode AndAlso Me.editorElement Is editor.ElementBeingEdited Then
                    If editor.IsInEditMode Then
                        editor.DropDown()
                    End If

                    Return True
                End If

                Return returnValue
            Else
                Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
            End If
        End Function

        Protected Overrides Function OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
            ' A left-button release is raised to the owner and returns False without calling the
            ' base. Other buttons go to the base handling.
            If (e.Button And MouseButtons.Left) = MouseButtons.Left Then
                Me.editorElement.RaiseMouseUpEvent(Me, e, True)
                Return False
            End If

            Return MyBase.OnMouseUp(e)
        End Function

        ''' <summary>
        ''' Implements/Overrides the VisualElement.OnDoubleClick method.
        ''' </summary>
        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            ' The owner gets the double click before the base handling runs.
            Me.editorElement.RaiseDoubleClickEvent(Me, True)
            MyBase.OnDoubleClick(adjustableArea)
        End Sub

#Region "Vertical Borders"

        Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
            Dim displayStyleProvider As ISupportsActiveBorders = TryCast(Me.editorElement, ISupportsActiveBorders)
            Dim displayStyle As EmbeddableElementDisplayStyle = Infragistics.Win.UltraWinEditors.Utilities.GetButtonDisplayStyle(Me.editorElement)

            ' The Default style gets the base borders. Office2000 and the three flat styles then
            ' draw their own lines on top below.
            If displayStyle = EmbeddableElementDisplayStyle.Default Then
                MyBase.DrawBorders(drawParams)
            End If

            Dim lightLightPen As Pen = drawParams.GetPen(DrawCache.PenType.ControlLightLight, SystemColors.ControlLightLight)
            Dim controlPen As Pen = drawParams.GetPen(DrawCache.PenType.Control, SystemColors.Control)
            Dim darkPen As Pen = drawParams.GetPen(DrawCache.PenType.ControlDark, SystemColors.ControlDark)

            Dim isAlignedLeft As Boolean = Me.AlignedLeft

            If displayStyle = EmbeddableElementDisplayStyle.Office2000 Then
                ' Draw borders of a flat button raised in office 2000 style.
                '
                Dim rect As Rectangle = Me.Rect
                ' Lines end at Right - 1 and Bottom - 1 because those are the last pixels inside
                ' the rectangle. Example: a rect at x 0 with width 14 puts the right edge at x 13.
                If Me.isPushed = True Then
                    drawParams.Graphics.DrawLine(darkPen, rect.Left, rect.Top, rect.Right - 1, rect.Top)
                    drawParams.Graphics.DrawLine(lightLightPen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                    ' The separator pair is drawn on the edge facing the text: the right edge when
                    ' the button is aligned left, otherwise the left edge.
                    If isAlignedLeft Then
                        drawParams.Graphics.DrawLine(controlPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                        drawParams.Graphics.DrawLine(darkPen, rect.Right - 2, rect.Top, rect.Right - 2, rect.Bottom - 2)
                    Else
                        drawParams.Graphics.DrawLine(controlPen, rect.Left, rect.Top, rect.Left, rect.Bottom - 1)
                        drawParams.Graphics.DrawLine(darkPen, rect.Left + 1, rect.Top, rect.Left + 1, rect.Bottom - 2)
                    End If
                    drawParams.Graphics.DrawLine(lightLightPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                Else
                    ' A raised look reverses the pushed colours: light top and separator, dark
                    ' bottom and right edge.
                    If Me.ShouldDrawActiveBorders Then
                        drawParams.Graphics.DrawLine(lightLightPen, rect.Left, rect.Top, rect.Right - 1, rect.Top)
                        drawParams.Graphics.DrawLine(darkPen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                        If isAlignedLeft Then
                            drawParams.Graphics.DrawLine(controlPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                            drawParams.Graphics.DrawLine(lightLightPen, rect.Right - 2, rect.Top, rect.Right - 2, rect.Bottom - 2)
                        Else
                            drawParams.Graphics.DrawLine(controlPen, rect.Left, rect.Top, rect.Left, rect.Bottom - 1)
                            drawParams.Graphics.DrawLine(lightLightPen, rect.Left + 1, rect.Top, rect.Left + 1, rect.Bottom - 2)
                        End If
                        drawParams.Graphics.DrawLine(darkPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    Else
                        ' When inactive, all four edges are drawn in the back color, so the button
                        ' shows no border but keeps its size.
                        Dim flatPen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, drawParams.AppearanceData.BackColor)
                        drawParams.Graphics.DrawLine(flatPen, rect.Left, rect.Top, rect.Right - 1, rect.Top)
                        drawParams.Graphics.DrawLine(flatPen, rect.Left, rect.Top, rect.Left, rect.Bottom - 1)
                        drawParams.Graphics.DrawLine(flatPen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                        drawParams.Graphics.DrawLine(flatPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    End If
                End If
            ElseIf displayStyle = EmbeddableElementDisplayStyle.OfficeXP OrElse _
                displayStyle = EmbeddableElementDisplayStyle.Office2003 OrElse _
                displayStyle = EmbeddableElementDisplayStyle.VisualStudio2005 Then
                ' Draw borders of a flat button raised in office xp style.
                '
                Dim rect As Rectangle = Me.Rect

                ' In the flat styles an active button gets only one vertical line, on the edge
                ' facing the text. Its colour depends on the display style.
                If Me.ShouldDrawActiveBorders Then

                    Dim borderColor As Color = XPItemColor.HighlightBorder
                    If displayStyle = EmbeddableElementDisplayStyle.Office2003 Then
                        borderColor = Office2003Colors.ToolBorder
                    ElseIf displayStyle = EmbeddableElementDisplayStyle.VisualStudio2005 Then
                        borderColor = VisualStudio2005ColorTable.Colors.ToolBorder
                    End If

                    Dim activeBorderPen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, borderColor)

                    If isAlignedLeft Then
                        drawParams.Graphics.DrawLine(activeBorderPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                    Else
                        drawParams.Graphics.DrawLine(activeBorderPen, rect.Left, rect.Top, rect.Left, rect.Bottom - 1)
                    End If

                Else
                    Dim flatPen As Pen = drawParams.GetPen(DrawCache.PenType.Solid, drawParams.AppearanceData.BackColor)

                    drawParams.Graphics.DrawLine(flatPen, rect.Left, rect.Top, rect.Right - 1, rect.Top)
                    drawParams.Graphics.DrawLine(flatPen, rect.Left, rect.Top, rect.Left, rect.Bottom - 1)
                    drawParams.Graphics.DrawLine(flatPen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1)
                    drawParams.Graphics.DrawLine(flatPen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1)
                End If
            End If

        End Sub

#End Region

        ''' <summary>
        ''' DrawForeground method
        ''' </summary>
        ''' <param name="drawParams">Contains information about how to draw this element</param>
        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            ' The Office2000 arrow always uses the Button style and a fixed state,
            ' MouseDownAndOver when pushed and MouseOver otherwise, whatever the mouse is doing.
            Dim displayStyle As EmbeddableElementDisplayStyle = Me.editorElement.Owner.GetDisplayStyle(Me.editorElement.OwnerContext)
            If displayStyle = EmbeddableElementDisplayStyle.Office2000 Then
                If Me.isPushed Then
                    drawParams.DrawArrowIndicator(ScrollButton.Down, Me.Rect, Me.Rect.Size, UIElementButtonState.MouseDownAndOver, UIElementButtonStyle.Button, Me.ButtonType, True, False)
                Else
                    drawParams.DrawArrowIndicator(ScrollButton.Down, Me.Rect, Me.Rect.Size, UIElementButtonState.MouseOver, UIElementButtonStyle.Button, Me.ButtonType, True, False)
                End If
            Else
                MyBase.DrawForeground(drawParams)
            End If
        End Sub

        ''' <summary>
        ''' Sets text, image and background colors
        ''' </summary>
        ''' <param name="appearance">The appearance object to fill in values for.</param>
        ''' <param name="requestedPropFlags">Contains (or will contain) only the properties
        ''' that aren't already been resolved.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedPropFlags As AppearancePropFlags)
            ' Always check the SupportsDisplayStyle property first
            Dim displayStyle As EmbeddableElementDisplayStyle = Infragistics.Win.UltraWinEditors.Utilities.GetButtonDisplayStyle(Me.editorElement)

            ' We need to force transparency on the ThemedElementAlpha when we're drawing a themed
            ' element.
            If displayStyle <> EmbeddableElementDisplayStyle.Default Then
                ' Non-default styles force the themed alpha to transparent unless something
                ' already set it. Clearing the requested flag keeps later resolution from
                ' replacing it.
                If (requestedPropFlags And AppearancePropFlags.ThemedElementAlpha) <> 0 AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) Then
                    appearance.ThemedElementAlpha = Alpha.Transparent
                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.ThemedElementAlpha
                End If
            End If

            ' Each branch clears the flags for the properties it set, so resolution run later does
            ' not overwrite those values.
            If displayStyle = EmbeddableElementDisplayStyle.OfficeXP OrElse _
                displayStyle = EmbeddableElementDisplayStyle.Office2003 OrElse _
                displayStyle = EmbeddableElementDisplayStyle.VisualStudio2005 Then
                ' Treat the ReadOnly property like Disabled
                If Me.ShouldDrawActiveBorders OrElse _
                    Infragistics.Win.UltraWinEditors.Utilities.DrawAsActive(Me.editorElement) Then
                    ' This check runs again inside the active branch. Only the style's active or
                    ' pushed colours are set here; the inactive colours are in the ElseIf branches
                    ' below.
                    If displayStyle = EmbeddableElementDisplayStyle.OfficeXP Then
                        If Me.isPushed = False Then
                            appearance.BackColor = XPItemColor.HighlightMouseOver
                        Else
                            appearance.BackColor = XPItemColor.HighlightMouseDown
                        End If

                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
                    ElseIf displayStyle = EmbeddableElementDisplayStyle.Office2003 Then
                        If Not isPushed AndAlso Not editorElement.Editor.IsDroppedDown Then
                            appearance.BackColor = Office2003Colors.HighlightNotPressedGradientLight
                            appearance.BackColor2 = Office2003Colors.HighlightNotPressedGradientDark
                        Else
                            appearance.BackColor = Office2003Colors.HighlightMouseDownGradientDark
                            appearance.BackColor2 = Office2003Colors.HighlightMouseDownGradientLight
                        End If
                        appearance.BackGradientStyle = GradientStyle.Vertical
                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor2
                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackGradientStyle
                    ElseIf displayStyle = EmbeddableElementDisplayStyle.VisualStudio2005 Then
                        If Not Me.isPushed AndAlso Not Me.editorElement.Editor.IsDroppedDown Then
                            appearance.BackColor = VisualStudio2005ColorTable.Colors.HighlightNotPressedGradientLight
                        Else
                            appearance.BackColor = VisualStudio2005ColorTable.Colors.HighlightMouseDownGradientLight
                        End If

                        appearance.BackGradientStyle = GradientStyle.None

                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackGradientStyle
                    End If

                    ' A pushed button switches to the highlight text color when themes are
                    ' unavailable, or when the control has themes turned off. That second case
                    ' does not apply to the style that uses a pushed gradient.
                    If Me.isPushed Then
                        Dim ultraControl As UltraControlBase = TryCast(Me.Control, UltraControlBase)

                        If (displayStyle <> EmbeddableElementDisplayStyle.Office2003 AndAlso _
                            ultraControl IsNot Nothing AndAlso Not ultraControl.SupportThemes) OrElse Not XPThemes.ThemesSupported Then
                            appearance.ForeColor = SystemColors.HighlightText

                            requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.ForeColor
                        End If
                    End If
                ElseIf displayStyle = EmbeddableElementDisplayStyle.Office2003 Then
                    appearance.BackColor = Office2003Colors.ToolbarGradientLight
                    appearance.BackColor2 = Office2003Colors.ToolbarGradientDark
                    appearance.BackGradientStyle = GradientStyle.Vertical
                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor2
                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackGradientStyle
                ElseIf displayStyle = EmbeddableElementDisplayStyle.VisualStudio2005 Then
                    appearance.BackColor = VisualStudio2005ColorTable.Colors.DropDownButtonGradientLight
                    appearance.BackColor2 = VisualStudio2005ColorTable.Colors.DropDownButtonGradientDark
                    appearance.BackGradientStyle = GradientStyle.Vertical

                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor2
                    requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackGradientStyle
                Else
                    MyBase.InitAppearance(appearance, requestedPropFlags)
                End If
            Else
                ' For the Default style the parent element, not editorElement, supplies the button
                ' appearance. System colours fill whatever it left unset.
                Dim buttonStyleProvider As ISupportsActiveBorders = TryCast(Me.Parent, ISupportsActiveBorders)

                If buttonStyleProvider Is Nothing Then
                    MyBase.InitAppearance(appearance, requestedPropFlags)
                Else
                    buttonStyleProvider.ResolveButtonAppearance(appearance, requestedPropFlags)

                    If (requestedPropFlags And AppearancePropFlags.BackColor) <> 0 _
                        AndAlso appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) = False Then
                        appearance.BackColor = SystemColors.Control
                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
                    End If

                    If (requestedPropFlags And AppearancePropFlags.ForeColor) <> 0 _
                        AndAlso appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) = False Then
                        ' Disabled and read-only editors both get the dimmed ControlDark text.
                        ' Otherwise the text is ControlText.
                        Dim isDisabled As Boolean = Not editorElement.Owner.IsEnabled(editorElement.OwnerContext)
                        Dim isReadOnly As Boolean = editorElement.Owner.IsReadOnly(editorElement.OwnerContext)
                        If isDisabled OrElse isReadOnly Then
                            appearance.ForeColor = SystemColors.ControlDark
                        Else
                            appearance.ForeColor = SystemColors.ControlText
                        End If

                        requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.ForeColor
                    End If
                End If
            End If

            ' This runs last, after every colour is resolved. When the editor shows a text box for
            ' this element in edit mode, the whole appearance is made opaque.
            If Me.editorElement.IsInEditMode Then
                Dim editor As EditorWithTextAndDropDownBase = _
                    TryCast(Me.editorElement.Editor, EditorWithTextAndDropDownBase)
                ' Make sure we get the appearance of the embeddable element -- otherwise
                ' we can end up with a situation where the shared editor in which the 
                ' drop down button appears for a dropdown does too and therefore we were
                ' misidentifying the scenario.
                '
                If editor IsNot Nothing AndAlso editor.DisplaysTextBoxWhenInEditMode(Me.editorElement) Then
                    EditorWithText.MakeAppearanceOpaque(appearance)
                End If
            End If
        End Sub

    End Class
#End Region

End Namespace

Namespace Infragistics.Win.UltraWinSchedule.MonthViewMulti

#Region "CalendarDropDownButtonUIElement"
    ''' <summary>
    ''' UI Element class for dropdown buttons that display in EditorWithText based elements.
    ''' </summary>
    Public Class CalendarDropDownButtonUIElement
        Inherits EditorWithTextBaseDropDownButtonUIElement

        ''' <summary>
        ''' Initializes a new instance of the <see cref="CalendarDropDownButtonUIElement"/> class.
        ''' </summary>
        ''' <param name="parent">The parent EmbeddableUIElementBase.</param>
        Public Sub New(ByVal parent As EmbeddableUIElementBase)
            MyBase.New(parent)
        End Sub

        ''' <summary>
        ''' Adjusts the appearance to be a Transparent element if visual style is enabled.
        ''' </summary>
        ''' <param name="appearance">Appearance object to initialize with resolved appearance values.</param>
        ''' <param name="requestedProps">Appearance flags indicating which values the elements need resolved.</param>
        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim owner As UltraCalendarCombo = TryCast(Me.Control, UltraCalendarCombo)

            ' Any non-default calendar view style forces the themed alpha to transparent before
            ' the base runs. Clearing the flag means the base does not resolve it again.
            If owner IsNot Nothing AndAlso ViewStyle.Default <> owner.CalendarLook.ViewStyle AndAlso _
                0 < (requestedProps And AppearancePropFlags.ThemedElementAlpha) AndAlso _
                Not appearance.HasPropertyBeenSet(AppearancePropFlags.ThemedElementAlpha) Then
                appearance.ThemedElementAlpha = Alpha.Transparent
                requestedProps = requestedProps And Not AppearancePropFlags.ThemedElementAlpha
            End If

            MyBase.InitAppearance(appearance, requestedProps)
        End Sub
    End Class
#End Region

End Namespace
