' A modal dialog that reads a name and an AllowAllUp choice and adds a new option set to the given
' collection. OK first checks that the name is not empty, then that it is not already a key in the
' collection, and only then adds the set. DialogResult is set to OK only after a successful add,
' and the calling form relies on this to reload its list.
Namespace Infragistics.Win.UltraWinToolbars

	Partial Friend Class OptionSetsCollectionTypeEditorForm2

		Friend Sub New(ByVal optionSetsCollection As OptionSetsCollection)
			InitializeComponent()
			Me.chAllowAllUp.Text = SR.GetString("OptionSetTypeEditorDlg2AllowAllUp")
			Me.label1.Text = SR.GetString("OptionSetTypeEditorDlg2Name")
			Me.cmdOK.Text = SR.GetString("OptionSetTypeEditorDlg2Ok")
			Me.cmdCancel.Text = SR.GetString("OptionSetTypeEditorDlg2Cancel")
			Me.Text = SR.GetString("OptionSetTypeEditorDlg2New")
			Me.optionSetsCollection = optionSetsCollection
		End Sub

		Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Close()
		End Sub

		Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			' Both checks test for empty text, so a name made only of spaces passes.
			If Me.txtName.Text = String.Empty OrElse txtName.Text = "" Then
				Dim message As String = SR.GetString("OptionSetEditorNameError")

				MessageBox.Show( _
					Me, message, SR.GetString("OptionSetEditorNameErrorTitle"), _
					MessageBoxButtons.OK, MessageBoxIcon.Warning _
				)

				txtName.Focus()
				Return

			End If

			' Testing for the key first lets the user see a message that names the duplicate; Add
			' is wrapped below in case it still fails.
			If Me.optionSetsCollection.Exists(txtName.Text) Then

				Dim message As String = SR.GetString("OptionSetEditorNameExistsError", Me.txtName.Text)

				MessageBox.Show(Me, message, SR.GetString("OptionSetEditorNameExistsErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

				Me.txtName.Focus()

				Return

			End If

			Try

				Me.optionSetsCollection.Add(Me.chAllowAllUp.Checked, Me.txtName.Text)

			Catch
				Dim message As String = SR.GetString("OptionSetEditorAddError")
				MessageBox.Show(Me, message, SR.GetString("OptionSetEditorAddErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
				txtName.Focus()
				Return

			End Try


			' Cancel and the window's close button never reach this line, so the caller sees OK
			' only when a set was actually added.
			DialogResult = DialogResult.OK
			Close()
		End Sub

		Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			' OK stays disabled while the name box is empty.
			cmdOK.Enabled = (Me.txtName.Text.Length > 0)
		End Sub

#Region "Data Members"

		Private optionSetsCollection As OptionSetsCollection = Nothing

#End Region             ' Data Members
	End Class
End Namespace
