Namespace Infragistics.Win.UltraWinEditors
    ''' <summary>
    ''' Decimal data type-specific editor owner for the numeric editor controls.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">For a general overview of embeddable editors please see the 'Introduction to Editors' topic.</p>
    ''' <p class="body">The provided object is an implementation of the abstract type which can be used for a 
    ''' decimal data type-specific editor object.</p> 
    ''' <seealso cref="EmbeddableEditorBase"/>
    ''' <seealso cref="DecimalEditorOwner"/>
    ''' <seealso cref="CurrencyEditorOwner"/>
    ''' <seealso cref="NumericEditorOwnerBase"/>
    ''' <seealso cref="UltraNumericEditorBase"/>
    ''' <seealso cref="UltraDecimalEditor"/>
    ''' <seealso cref="UltraCurrencyEditor"/>
    ''' </remarks>
    Public Class NumericEditorOwnerBase
        Inherits EditorButtonControlBase.EditorButtonOwnerInfo

        ''' <summary>
        ''' Owner that answers the embedded editor's queries by forwarding them to the hosting
        ''' numeric control.
        ''' </summary>
        Protected control As UltraNumericEditorBase = Nothing
        Protected embeddableEditor As EditorWithMask = Nothing

        Public Sub New(ByVal control As UltraNumericEditorBase)
            MyBase.New(control)
            ' The check follows the base call because VB requires MyBase.New to be the first
            ' statement.
            If control Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Me.control = control
            ' The editor instance is captured once, at construction.
            Me.embeddableEditor = control.EditorWithMask
        End Sub

        ''' <summary>
        ''' Abstract property for getting the Type of the underlying data value. 
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            ' Matches the boxed Decimal value and limits supplied by the control.
            Return GetType(Decimal)
        End Function

        ''' <summary>
        ''' Abstract property for getting the format string used to format data for display. 
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Sub GetFormatInfo(ByVal ownerContext As Object, ByRef format As String, ByRef provider As System.IFormatProvider)
            format = Me.control.FormatString
            provider = Me.control.FormatProvider
        End Sub

        ''' <summary>
        ''' Abstract property for getting the the underlying data value.
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            ' For the currency control this is ValueObject, so an empty value reaches the editor
            ' as Nothing. IsNullable returning True matches that.
            Return Me.control.InternalValue
        End Function

        ''' <summary>
        ''' Abstract property for determining whether null values are allowed. 
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Retrieves the appearance for a requested area of the editor
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        ''' <param name="appearance">An 'out' parameter that should be set to the resolved appearance</param>
        ''' <param name="requestedProps">The flags indicating which appearance values are being requested</param>
        ''' <param name="area">The area of the editor for which an appearance is being requested</param>
        ''' <param name="hotTracking">The flag which denotes whether the return appearance should reflect the editor being in a hot tracking state</param>
        ''' <param name="customArea">The customArea for which an appearance is being requested. This parameter is only used for area of type <b>Custom</b></param> 
        Public Overrides Function ResolveAppearance(ByVal ownerContext As Object, _
            ByRef appearance As AppearanceData, _
            ByRef requestedProps As AppearancePropFlags, _
            ByVal area As EmbeddableEditorArea, _
            ByVal hotTracking As Boolean, _
            ByVal customArea As String) As Boolean

            Dim resolved As Boolean = False

            ' Only the button, editor and text areas are resolved from the control. Any other area
            ' returns False and leaves appearance untouched.
            If area = EmbeddableEditorArea.Button Then
                Me.control.ResolveButtonAppearance(appearance, requestedProps)
                resolved = True
            ElseIf area = EmbeddableEditorArea.Editor OrElse area = EmbeddableEditorArea.Text Then
                Me.control.ResolveAppearance(appearance, requestedProps)
                resolved = True
            End If

            Return resolved
        End Function

        ''' <summary>
        ''' Abstract property for determining whether the editor should draw a focus rectangle around its contents. 
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean
            ' The owner never asks for a focus rectangle.
            Return False
        End Function

        ''' <summary>
        ''' Abstract property for getting the maximum allowable value. This includes values assigned to the underlying data value as well as values entered by the user for given edit session.
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetMaxValue(ByVal ownerContext As Object) As Object
            ' Boxed Decimal limits from the control, applied to assigned values and to input typed
            ' during an edit session.
            Return Me.control.InternalMaxValue
        End Function

        ''' <summary>
        ''' Abstract property for getting the minimum allowable value. This includes values assigned to the underlying data value as well as values entered by the user for given edit session.
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetMinValue(ByVal ownerContext As Object) As Object
            Return Me.control.InternalMinValue
        End Function

        ''' <summary>
        ''' Abstract property for determining if the data value can be modified by the end-user.
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function IsReadOnly(ByVal ownerContext As Object) As Boolean
            Return Me.control.ReadOnly
        End Function

        ''' <summary>
        ''' Abstract property for getting the character used as a placeholder when using a mask.
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        ''' <param name="promptChar">The prompt character which is used as a placeholder when using a mask</param>
        Public Overrides Function GetPromptChar(ByVal ownerContext As Object, ByRef promptChar As Char) As Boolean
            ' Returning True tells the editor a prompt character was supplied.
            promptChar = Me.control.PromptChar
            Return True
        End Function

        ''' <summary>
        ''' Abstract property for getting the DisplayStyle for the editor
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetDisplayStyle(ByVal ownerContext As Object) As EmbeddableElementDisplayStyle
            Return Me.control.DisplayStyle
        End Function

        ''' <summary>
        ''' Abstract property for getting the ButtonStyle for the editor button
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        ''' <param name="buttonStyle">The button style of the editor button</param>
        Public Overrides Function GetButtonStyle(ByVal ownerContext As Object, ByRef buttonStyle As UIElementButtonStyle) As Boolean
            buttonStyle = Me.control.ButtonStyleResolved
            Return True
        End Function

        ''' <summary>
        ''' Abstract property for getting the BorderStyle for the editor
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        ''' <param name="borderStyle">The border style of the editor</param>
        Public Overrides Function GetBorderStyle(ByVal ownerContext As Object, ByRef borderStyle As UIElementBorderStyle) As Boolean
            borderStyle = Me.control.BorderStyleResolved
            Return True
        End Function

        ''' <summary>
        ''' Abstract property for determining if the element should be considered active for purposes of appearance resolution.
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean
            ' Order matters: design mode or focus wins over a disabled state, and a disabled
            ' control never draws active.
            If Me.DesignMode OrElse Me.control.Focused Then
                Return DefaultableBoolean.True
            ElseIf Not Me.control.Enabled Then
                Return DefaultableBoolean.False
            ElseIf Me.control.AlwaysInEditMode AndAlso _
                EmbeddableElementDisplayStyle.Standard <> Me.control.DisplayStyle Then

                If Me.control.ContainsFocus Then
                    Return DefaultableBoolean.True
                Else
                    Dim mainElement As UltraNumericEditorUIElement = Me.control.UIElement

                    ' With no main element the check falls through to the active-form test below.
                    If Not mainElement Is Nothing Then
                        If mainElement.IsMouseOverElement Then
                            Return DefaultableBoolean.True
                        Else
                            ' Normally, if control is not focused, don't draw it
                            ' in an active state
                            '
                            Return DefaultableBoolean.False
                        End If
                    End If
                End If
            End If

            TextEditorControlBase.GetParentForm(Me.control)

            ' Non-standard display styles never draw active when the control is not on the active
            ' form.
            If EmbeddableElementDisplayStyle.Standard <> Me.control.DisplayStyle AndAlso _
                    Not Utilities.IsControlOnActiveForm(Me.control) Then
                Return DefaultableBoolean.False
            End If

            ' Default leaves the active-state decision to the editor's own resolution.
            Return DefaultableBoolean.Default
        End Function

        ''' <summary>
        ''' Retrieves the information necessary for the mask implementation
        ''' </summary>
        Public Overrides Function GetMaskInfo(ByVal ownerContext As Object, ByRef mask As String, ByRef dataMode As UltraWinMaskedEdit.MaskMode, ByRef displayMode As UltraWinMaskedEdit.MaskMode, ByRef clipMode As UltraWinMaskedEdit.MaskMode) As Boolean
            ' The control's mask settings are passed through unchanged, and True signals that mask
            ' information is available.
            mask = Me.control.MaskInput
            dataMode = Me.control.MaskDataMode
            displayMode = Me.control.MaskDisplayMode
            clipMode = Me.control.MaskClipMode

            Return True
        End Function

        Public Overrides Sub OnEnterEditor(ByVal editor As EmbeddableEditorBase)
            ' Runs only when not already editing. If no EditorWithMaskEmbeddableUIElement
            ' descendant is found, edit mode is not entered, but the elements are still rebuilt.
            If Not Me.control.Editor.IsInEditMode Then

                ' Enter editing mode on the input areas and set the value.
                '
                Dim textEmbeddableUIElement As EditorWithMaskEmbeddableUIElement = TryCast(Me.control.UIElement.GetDescendant(GetType(EditorWithMaskEmbeddableUIElement)), EditorWithMaskEmbeddableUIElement)
                If Not textEmbeddableUIElement Is Nothing Then
                    Me.control.Editor.EnterEditMode(textEmbeddableUIElement)

                End If

                Me.control.UIElement.DirtyChildElements(True)
            End If
        End Sub

        Public Overrides Sub OnLeaveEditor(ByVal editor As EmbeddableEditorBase)
            ' With AlwaysInEditMode the edit session deliberately survives leaving the control.
            If Not Me.control.Editor.IsInEditMode OrElse Me.control.AlwaysInEditMode Then Return

            Me.control.Editor.ExitEditMode(True, True)
            ' Rebuilds the child elements so the control switches back to its non-editing display.
            Me.control.UIElement.DirtyChildElements(True)
        End Sub


        ''' <summary>
        ''' Determines whether the owner is interested in the key being pressed
        ''' </summary>
        ''' <param name="keyData">The Keys pressed</param>
        ''' <param name="element">The UIElement that received the key press</param>
        ''' <returns>A boolean indicating whether the key is mapped</returns>
        Public Overrides Function IsKeyMapped(ByVal keyData As Keys, ByVal element As EmbeddableUIElementBase) As Boolean
            ' The owner claims no keys.
            Return False
        End Function

        ''' <summary>
        ''' Gets the ImageList to be used while typing into the edit area of the editor
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetImageList(ByVal ownerContext As Object) As ImageList
            Return Me.control.ImageList
        End Function

        ''' <summary>
        ''' Gets the Color representing the 24bit Alpha RGB color that will be used as the transparent color in an ImageList displayed in the 
        ''' edit area of the editor. This property is ignored if there is no ImageList specified in the control's ImageList property. 
        ''' </summary>
        ''' <param name="ownerContext">The context object that was provided by the owner</param>
        Public Overrides Function GetImageTransparentColor(ByVal ownerContext As Object) As Color
            Return Me.control.ImageTransparentColor
        End Function

    End Class

    ''' <summary>
    ''' Currency data type-specific editor owner for the Currency editor.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">For a general overview of embeddable editors please see the 'Introduction to Editors' topic.</p>
    ''' <p class="body">The provided object is an implementation of the abstract type which can be used for a 
    ''' currency data type-specific editor object.</p> 
    ''' <seealso cref="EmbeddableEditorBase"/>
    ''' <seealso cref="CurrencyEditorOwner"/>
    ''' <seealso cref="DecimalEditorOwner"/>
    ''' <seealso cref="NumericEditorOwnerBase"/>
    ''' <seealso cref="UltraNumericEditorBase"/>
    ''' <seealso cref="UltraDecimalEditor"/>
    ''' <seealso cref="UltraCurrencyEditor"/>
    ''' </remarks>
    Public Class CurrencyEditorOwner
        Inherits NumericEditorOwnerBase
        ''' <summary>
        ''' Specializes the data type to Decimal; every other query is handled by
        ''' NumericEditorOwnerBase.
        ''' </summary>
        Public Sub New(ByVal control As UltraCurrencyEditor)
            MyBase.New(control)
            If control Is Nothing Then Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))

            Me.control = control
        End Sub

        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            ' Matches UltraCurrencyEditor's IEditType.EditType.
            Return GetType(Decimal)
        End Function

        Public Overrides Function GetImageList(ByVal ownerContext As Object) As ImageList
            Return Me.control.ImageList
        End Function

        Public Overrides Function IsNullable(ByVal ownerContext As Object) As Boolean
            Return True
        End Function

    End Class
End Namespace
