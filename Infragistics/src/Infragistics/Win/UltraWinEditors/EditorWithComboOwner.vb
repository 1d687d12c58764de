Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Windows.Forms

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>
    ''' UltraComboEditor Owner class
    ''' </summary>
    Public Class EditorWithComboOwner
        Inherits TextEditorControlOwnerBase

        Private control As UltraComboEditor = Nothing
        Private embeddableEditor As EditorWithCombo = Nothing

        ''' <summary>
        ''' A null control is rejected with ArgumentException. The editor is read once here, so this
        ''' owner keeps using the instance the control had at construction.
        ''' </summary>
        Public Sub New(ByVal control As UltraComboEditor)
            MyBase.New(control)

            If control Is Nothing Then
                Throw New ArgumentException(SR.GetString("LE_V2_Exception_3"))
            End If

            Me.control = control
            Me.embeddableEditor = control.EditorWithCombo

        End Sub

#Region "EmbeddableEditorOwnerBase Overrides"
        Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
            Return GetType(Object)
        End Function

        Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
            Return Me.control.Value
        End Function

        ''' <summary>
        ''' Each area goes to the matching resolver on the control. Areas not listed, and Custom
        ''' areas other than "SelectedText", return False so the caller falls back to its own
        ''' resolution.
        ''' </summary>
        Public Overloads Overrides Function ResolveAppearance(ByVal ownerContext As Object, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal area As EmbeddableEditorArea, ByVal hotTracking As Boolean, ByVal customArea As String) As Boolean

            Dim resolveSuccess As Boolean = False


            ' Before we would simply call ResolveAppearance() to resolve the default appearance.
            ' This resulted in the text appearance being used for the EmbeddableEditorArea.Text
            ' and the button appearance being used for EmbeddableEditorArea.NullText. Since the
            ' editor only allows one value to be selected in the dropdown list, editorWithCombo
            ' display the unselected items in the dropdown using the ValueLists appearances.
            ' Since drawing of the items while the droplist in dropped down is done by EditorWithCombo
            ' it will attempt to resolve appearance/draw itself by using Area.Items for non-selected
            ' items and area Area.ActiveItems for selected items in the dropdown. In the downdrop 
            ' by the editor, only the selected text is drawn and the nulltext. So before (6.3 and 6.21)
            ' what was happening is that the button appearance would be resolved for the NullText and the
            ' in the dropdown when EditorWithCombo drew the selected text/item that was found to be active
            ' via comparing the ItemIndex of the items in the valueList to the SelectedIndex of the editorWithCombo
            ' Active appearance would be used for the Items not in the dropdownlist. This recent change is
            ' needed to fix bug NAS 2004 vol1 977FB in which we want the NullText and items to override on the 
            ' button appearance when the editor is not dropped down.
            '

            If area = EmbeddableEditorArea.NullText Then

                ' The extra True argument keeps NullText on the control's own appearance path
                ' rather than the button's.
                Me.control.ResolveAppearance(appearance, requestedProps, True)
                resolveSuccess = True

            ElseIf area = EmbeddableEditorArea.Button Then

                Me.control.ResolveButtonAppearance(appearance, requestedProps)
                resolveSuccess = True

            ElseIf area = EmbeddableEditorArea.DropDown Then

                Me.control.ResolveItemAppearance(appearance, requestedProps)
                resolveSuccess = True

            ElseIf area = EmbeddableEditorArea.Default OrElse area = EmbeddableEditorArea.Text Then

                Me.control.ResolveAppearance(appearance, requestedProps)

                resolveSuccess = True

            Else

                ' Only the "SelectedText" custom area is handled. Its result comes from the
                ' control, so it can still be False.
                If area = EmbeddableEditorArea.Custom AndAlso customArea.Equals("SelectedText") Then
                    resolveSuccess = Me.control.ResolveSelectedTextAppearance(appearance, requestedProps)
                End If

            End If

            Return resolveSuccess

        End Function


        Public Overrides Function ShouldDrawFocus(ByVal ownerContext As Object) As Boolean

            ' A focus rectangle is drawn only in DropDownList style, where the text can't be typed
            ' in. The control must also be focused and the list closed.
            Return (Me.control.DropDownStyle = DropDownStyle.DropDownList) AndAlso Not Me.embeddableEditor.IsDroppedDown AndAlso Me.control.Focused

        End Function

        Public Overrides Function MustSelectFromList(ByVal ownerContext As Object) As Boolean

            Return (Me.control.DropDownStyle = DropDownStyle.DropDownList)

        End Function

        Public Overrides Function GetButtonStyle(ByVal ownerContext As Object, ByRef buttonStyle As UIElementButtonStyle) As Boolean
            buttonStyle = Me.control.ButtonStyleResolved
            Return True
        End Function

        ''' <summary>
        ''' The checks run in order and the first match wins. Design mode always shows as active,
        ''' then a disabled control never does. With AlwaysInEditMode and a non-standard display
        ''' style, the result follows focus or hover. Off the active form, a non-standard style is
        ''' inactive. Default leaves the decision to the display style.
        ''' </summary>
        Public Overrides Function DrawAsActive(ByVal ownerContext As Object) As DefaultableBoolean

            If Me.DesignMode Then
                Return DefaultableBoolean.True
            End If

            ' BR21449
            ' When disabled, the editor should not show the button as active
            If Not Me.control.Enabled Then
                Return DefaultableBoolean.False
            End If

            If Me.control.AlwaysInEditMode AndAlso Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard Then
                If Me.control.ContainsFocus Then
                    Return DefaultableBoolean.True
                End If

                ' If no UI element exists yet, the active-form check below decides.
                Dim uiElement As UltraComboEditorUIElement = Me.control.UIElement

                If uiElement IsNot Nothing Then
                    If uiElement.IsMouseOverElement Then
                        Return DefaultableBoolean.True
                    Else
                        Return DefaultableBoolean.False
                    End If
                End If
            End If

            If Me.control.DisplayStyle <> EmbeddableElementDisplayStyle.Standard AndAlso _
            Not Infragistics.Win.Utilities.IsControlOnActiveForm(control) Then

                Return DefaultableBoolean.False

            End If

            Return DefaultableBoolean.Default
        End Function

        Public Overrides Function GetEditorContext(ByVal ownerContext As Object) As Object
            ' The cached selected index is handed to the editor as its context, so the editor
            ' doesn't query the control for it again.
            Return Me.control.cachedSelectedIndex
        End Function

        Public Overrides Function GetValueList(ByVal ownerContext As Object) As Infragistics.Win.IValueList
            Return Me.control.ValueList
        End Function

        Public Overrides Function GetAutoEdit(ByVal ownerContext As Object) As Boolean
            Return Me.control.AutoComplete
        End Function

        Public Overrides Function IsKeyMapped(ByVal keyData As System.Windows.Forms.Keys, ByVal element As EmbeddableUIElementBase) As Boolean

            ' Tab and Shift+Tab are always claimed. Every other key defers to the control's
            ' input-key test.
            Select Case keyData
                Case Keys.Tab, Keys.Shift Or Keys.Tab
                    Return True
                Case Else
                    Return Me.control.InternalIsInputKey(keyData)
            End Select

        End Function

#End Region

    End Class
End Namespace
