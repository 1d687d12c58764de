' A form that lists a toolbars manager's option sets with their AllowAllUp flags and lets the user
' add one, remove one or pick one. The constructor sets the localized captions, keeps the manager,
' and fills the list view, selecting the row whose key matches the set passed in. Adding and
' removing change the manager's OptionSets collection first and then apply the same change to the
' list view, so the two stay in step. After the form is closed, the caller reads
' SelectedOptionSet. The form closes through the close button, through Enter when there is no name
' to add, or on a left mouse release in the list.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace Infragistics.Win.UltraWinToolbars

#Region "internal class OptionSetTypeEditorForm"
    Partial Friend Class OptionSetTypeEditorForm

#Region "Private Vars"

        ''' <summary>
        ''' This is the manager whose OptionSets collection is read and changed; it is set once in
        ''' the constructor.
        ''' </summary>
        Private toolbarsManager As UltraToolbarsManager = Nothing
#End Region

#Region "Constructors"

        ''' <summary>
        ''' InitializeComponent must run first because it creates the controls whose Text is set
        ''' next; an empty existingOptionSet leaves every row unselected.
        ''' </summary>
        Friend Sub New(ByVal ultraToolbarsManager As UltraToolbarsManager, ByVal existingOptionSet As String)
            '
            ' Required for Windows Form Designer support
            '
            InitializeComponent()

            cmdNew.Text = SR.GetString("OptionSetTypeEditFrmAddNew")
            cmdClose.Text = SR.GetString("OptionSetTypeEditFrmClose")
            colName.Text = SR.GetString("OptionSetTypeEditFrmNameColHeader")
            AllowAllUp.Text = SR.GetString("OptionSetTypeEditFrmAllowAllUpNoSpace")
            chAllowAllUp.Text = SR.GetString("OptionSetTypeEditFrmAllowAllUp")
            label1.Text = SR.GetString("OptionSetTypeEditFrmName")
            cmdEnter.Text = SR.GetString("OptionSetTypeEditFrmEnter")

            Me.toolbarsManager = ultraToolbarsManager
            LoadOptionSets(existingOptionSet)
        End Sub


#End Region

#Region "Internal Properties"
        ''' <summary>
        ''' Returns the text of the first selected row, which is the option set's key as written by
        ''' LoadOptionSets and AddOptionSet, or an empty string when no row is selected.
        ''' </summary>
        Friend ReadOnly Property SelectedOptionSet() As String
            Get
                If Me.lvOptionSets.SelectedIndices.Count < 1 Then Return String.Empty
                Return Me.lvOptionSets.Items(lvOptionSets.SelectedIndices(0)).Text
            End Get
        End Property
#End Region

#Region " Private Methods "

        Private Sub AddOptionSet()
            Dim errMsg As String = Nothing

            ' An empty name is rejected with a warning, and focus returns to the name box so the
            ' user can type one; nothing is added.
            If txtName.Text = String.Empty OrElse txtName.Text = "" Then
                errMsg = SR.GetString("OptionSetEditorNameError")

                MessageBox.Show(Me, errMsg, SR.GetString("OptionSetEditorNameErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtName.Focus()
                Return
            End If

            ' A duplicate key is rejected before Add is called; for example, typing the name of a
            ' listed set shows the "exists" message with that name filled in.
            If toolbarsManager.OptionSets.Exists(txtName.Text) Then
                errMsg = SR.GetString("OptionSetEditorNameExistsError", New Object() {txtName.Text})
                MessageBox.Show(Me, errMsg, SR.GetString("OptionSetEditorNameExistsErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtName.Focus()
                Return
            End If

            'Add new optionset 
            Try

                ' Any exception from Add is reported as an error, and the list view is left
                ' unchanged.
                toolbarsManager.OptionSets.Add(chAllowAllUp.Checked, txtName.Text)

            Catch
                errMsg = SR.GetString("OptionSetEditorAddError")
                MessageBox.Show(Me, errMsg, SR.GetString("OptionSetEditorAddErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtName.Focus()
                Return
            End Try

            ' The row is added only after Add succeeds. Its second column holds AllowAllUp as
            ' "True" or "False", the same format LoadOptionSets uses.
            Dim lvw As ListViewItem = lvOptionSets.Items.Add(txtName.Text)

            lvw.SubItems.Add(chAllowAllUp.Checked.ToString())

            ' Selecting the new row makes it the value SelectedOptionSet returns if the form
            ' closes now. Clearing the name then disables the add controls through
            ' txtName_TextChanged.
            lvw.Selected = True
            lvOptionSets.EnsureVisible(lvw.Index)

            txtName.Text = ""
        End Sub


        ''' <summary>
        ''' Subtracts amount from each colour channel, clamping at 0 and keeping alpha; for example,
        ''' (200,10,100) darkened by 20 gives (180,0,80).
        ''' </summary>
        Private Function DarkenColor(ByVal source As Color, ByVal amount As Integer) As Color
            Return Color.FromArgb(source.A, Math.Max(source.R - amount, 0), Math.Max(source.G - amount, 0), Math.Max(source.B - amount, 0))
        End Function

        Private Sub RemoveOptionSet()
            ' Removal needs exactly one selected row, which is the same rule contextMenu1_Popup
            ' uses.
            If lvOptionSets.SelectedItems.Count <> 1 Then
                Return
            End If
            'Confirm before removing the option set
            Dim errMsg As String = SR.GetString("OptionSetEditorConfirmDelete", New Object() {lvOptionSets.SelectedItems(0).Text})
            Dim ret As DialogResult = MessageBox.Show(Me, errMsg, SR.GetString("OptionSetEditorConfirmDeleteTitle"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

            If ret = DialogResult.OK Then
                ' The option set is found in the manager by the row's text key and removed there
                ' before its row is removed.
                toolbarsManager.OptionSets.Remove(toolbarsManager.OptionSets(lvOptionSets.SelectedItems(0).Text))

                ' The index is saved before the row goes so the next selection can follow it. With
                ' rows A,B,C, removing B (index 1) leaves 2 rows; since 1+1<=2, C, now at index 1,
                ' is selected. Removing C (index 2) instead selects the last row, B. Removing the
                ' only row selects nothing.
                Dim index As Integer = lvOptionSets.SelectedIndices(0)

                lvOptionSets.Items.RemoveAt(lvOptionSets.SelectedIndices(0))

                If index + 1 <= lvOptionSets.Items.Count Then

                    lvOptionSets.Items(index).Selected = True
                Else
                    If lvOptionSets.Items.Count > 0 Then
                        lvOptionSets.Items(lvOptionSets.Items.Count - 1).Selected = True
                    End If
                End If

            End If
        End Sub


        Private Sub LoadOptionSets(ByVal existingOptionSet As String)
            ' BeginUpdate stops redrawing during the fill. EndUpdate sits in Finally so painting
            ' resumes even if the fill throws, and its own exception is ignored.
            Me.lvOptionSets.BeginUpdate()
            Try
                For Each os As OptionSet In toolbarsManager.OptionSets
                    'populate optionSet listview
                    Dim lvw As ListViewItem = lvOptionSets.Items.Add(os.Key)
                    lvw.SubItems.Add(os.AllowAllUp.ToString)
                    ' Only a non-empty key equal to the set's key selects that row.
                    If existingOptionSet <> String.Empty AndAlso existingOptionSet = os.Key Then
                        lvw.Selected = True
                    End If
                Next os
                'Apply Ascending Sort to Option Set and Allow All listview contents 
                lvOptionSets.Sorting = SortOrder.Ascending
                ' Ascending sort by item text orders the rows by key.
                lvOptionSets.Sort()
            Finally
                Try
                    lvOptionSets.EndUpdate()
                Catch
                End Try
            End Try
        End Sub


#End Region

#Region "Private Events"

#Region "cmdClose_Click(System.Object sender, System.EventArgs e)"

        Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Close()
        End Sub

#End Region

#Region "OptionSetTypeEditorForm_Load(Object sender, System.EventArgs e)"


        Private Sub OptionSetTypeEditorForm_Load(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The AllowAllUp column takes whatever client width the name column leaves.
            Me.lvOptionSets.Columns(1).Width = Me.lvOptionSets.ClientRectangle.Width - Me.lvOptionSets.Columns(0).Width
            ' The add panel is drawn 20 units darker per channel than its default background.
            Me.pnlAddNew.BackColor = DarkenColor(Me.pnlAddNew.BackColor, 20)
            ' With no option sets to pick, focus goes to the name box so adding is the first step.
            If Me.lvOptionSets.Items.Count < 1 Then Me.txtName.Focus()

            Me.mnuRemoveOptionSet.Text = SR.GetString("RemoveOptionSetContextMenuItem")
        End Sub

#End Region

#Region "cmdNew_Click(Object sender, System.EventArgs e)"

        Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.AddOptionSet()
        End Sub

#End Region

        Private Sub lvOptionSets_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' A left-button release closes the form and commits the current selection.
            If e.Button = MouseButtons.Left Then Me.Close()
        End Sub

        Private Sub cmdEnter_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            'if user hits enter and txtName has focus add optionset.
            If Me.txtName.Focused OrElse Me.chAllowAllUp.Focused OrElse Me.cmdNew.Focused Then
                If Me.txtName.Text.ToString.Length > 0 Then
                    Me.AddOptionSet()
                    Exit Sub
                End If
            End If
            'if enter is hit and txtName is empty close 
            Me.Close()
        End Sub

        Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The AllowAllUp box and the add button are enabled only when a name has been typed.
            Dim hasName As Boolean = (Me.txtName.Text.ToString.Length > 0)
            Me.chAllowAllUp.Enabled = hasName
            Me.cmdNew.Enabled = hasName
        End Sub

        Private Sub contextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The remove item is enabled only for a single selected row, matching the guard in
            ' RemoveOptionSet.
            Me.mnuRemoveOptionSet.Enabled = (Me.lvOptionSets.SelectedItems.Count = 1)
        End Sub

        Private Sub mnuRemoveOptionSet_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.RemoveOptionSet()
        End Sub

        Private Sub lvOptionSets_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            ' The Delete key takes the same confirmed removal path as the context menu.
            If e.KeyCode = Keys.Delete Then
                Me.RemoveOptionSet()
            End If
        End Sub

#End Region

    End Class

#End Region ' public class OptionSetTypeEditorForm


End Namespace  'Infragistics.Win.UltraWinToolbars
