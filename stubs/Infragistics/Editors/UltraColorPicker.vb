' Stand-in for the control vendor's UltraColorPicker (Infragistics.Win.UltraWinEditors), which is not in the code
' base (its owner is in Infragistics' ColorPickerControlOwnerInfo.vb). A drop-down text editor whose value is a colour:
' the text is the colour's name, and text that names a colour sets it. Written from the callers in Infragistics.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinEditors

    Public Class UltraColorPicker
        Inherits EditorWithTextDropDownControlBase

        Private _color As Color = Color.Empty

        Public Sub New()
            MyBase.New()
        End Sub

        <Bindable(True)> _
        Public Property Color() As Color
            Get
                Return Me._color
            End Get
            Set(ByVal value As Color)
                If value = Me._color Then Return
                Me._color = value
                MyBase.Text = If(value.IsEmpty, String.Empty, value.Name)
            End Set
        End Property

        Protected Overrides Sub OnValueChanged(ByVal sender As Object, ByVal args As EventArgs)
            MyBase.OnValueChanged(sender, args)
            Dim c As Color = Color.FromName(Me.Text)
            If c.IsKnownColor OrElse Me.Text.Length = 0 Then Me._color = If(Me.Text.Length = 0, Color.Empty, c)
        End Sub

        Protected Overrides Function CreateEditorWithText() As EditorWithText
            Return New EditorWithText()
        End Function

        Protected Overrides Function CreateEditorWithText(ByVal owner As EmbeddableEditorOwnerBase) As EditorWithText
            Return New EditorWithText(owner)
        End Function

        Protected Overrides Function CreateOwner() As EmbeddableEditorOwnerBase
            Return New ColorPickerControlOwnerInfo(Me)
        End Function
    End Class

End Namespace
