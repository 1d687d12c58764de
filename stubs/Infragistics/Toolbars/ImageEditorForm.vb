' Stand-in for the control vendor's image editor form (Infragistics.Win.frmImageEditor), which is not in the code base:
' the text tool's toolbar (frmTextToolbar) is made for it and calls it back when its font changes. Written from that
' toolbar. The form holds an image editor (ImageEditor.vb); in text mode it shows the text toolbar, made with the
' editor's drawing font, and the toolbar's font becomes the editor's drawing font.
Imports Infragistics.Win.UltraImageEditor

Namespace Infragistics.Win

    Public Class frmImageEditor
        Inherits Form

        Private ReadOnly _imageEditor As New UltraImageEditor.UltraImageEditor()
        Private _textToolbar As frmTextToolbar

        Public Sub New()
            Me._imageEditor.Dock = DockStyle.Fill
            Me.Controls.Add(Me._imageEditor)
            AddHandler Me._imageEditor.EditModeChanged, AddressOf Me.imageEditor_EditModeChanged
        End Sub

        Public ReadOnly Property ImageEditor() As UltraImageEditor.UltraImageEditor
            Get
                Return Me._imageEditor
            End Get
        End Property

        ''' <summary>The text tool's toolbar, made with the editor's drawing font when first needed.</summary>
        Public ReadOnly Property TextToolbar() As Form
            Get
                If Me._textToolbar Is Nothing Then
                    Me._textToolbar = New frmTextToolbar(Me, Me._imageEditor.DrawingFont)
                    Me.AddOwnedForm(Me._textToolbar)
                End If
                Return Me._textToolbar
            End Get
        End Property

        ''' <summary>The text toolbar shows while the editor draws text.</summary>
        Private Sub imageEditor_EditModeChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Me._imageEditor.EditMode = ImageEditMode.DrawText Then
                Me.TextToolbar.Show()
            ElseIf Me._textToolbar IsNot Nothing Then
                Me._textToolbar.Hide()
            End If
        End Sub

        ''' <summary>Called by the text toolbar when its font changes: the editor draws text in that font.</summary>
        Friend Sub TextToolbar_OnFontChanged()
            Me._imageEditor.DrawingFont = New Font(Me._textToolbar.FontName, Me._textToolbar.FontSize, Me._textToolbar.FontStyle)
        End Sub

    End Class

End Namespace
