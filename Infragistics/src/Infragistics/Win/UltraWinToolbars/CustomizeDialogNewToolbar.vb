' Shows a dialog that names a new toolbar, picks where it docks and, in design mode only, whether
' it is a standard or task-pane toolbar, then adds it to the manager's Toolbars collection. Load
' proposes a name not yet in the collection and fills both combo boxes. The OK handler rejects
' duplicate names, builds the toolbar from the selections, adds it and keeps it for NewToolbar.
' Callers read NewToolbar after the dialog closes with DialogResult.OK.
#Region "Imports"

Imports System.ComponentModel

#End Region ' Imports

Namespace Infragistics.Win.UltraWinToolbars

	''' <summary>
	''' The toolbars manager-level class for showing a form that allows you to name a new toolbar.
	''' </summary>
    Partial Public Class CustomizeDialogNewToolbar
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' These values are the item indexes of coToolbarType, in the order Load adds its two
        ''' entries.
        ''' </summary>
        Private Const ToolbarTypeStandard As Integer = 0
        Private Const ToolbarTypeTaskPane As Integer = 1

        Private toolbarsManager As UltraToolbarsManager = Nothing

        ''' <summary>
        ''' Set only after Toolbars.Add succeeds, so it stays Nothing after Cancel or a failed add.
        ''' </summary>
        Private createdToolbar As UltraToolbar = Nothing

#If Not DEBUG Then
        <System.Diagnostics.DebuggerHidden()> _
        Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
#Else
        Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
#End If

			MyBase.New()

			InitializeComponent()
			InitializeDialogStrings()
            Me.toolbarsManager = toolbarsManager

            Me.MaximizeBox = True
            Me.MinimizeBox = True
            Me.ControlBox = True
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            ' The final state is a fixed dialog border with a control box but no maximize or
            ' minimize buttons.
            Me.MaximizeBox = False
            Me.MinimizeBox = False

            ' Outside design mode the type panel is hidden and coToolbarType stays at index 0, so
            ' only standard toolbars are created.
            Me.pnlToolbarType.Visible = toolbarsManager.IsDesignMode
            ' Layout runs first so that pnlButtons.Bottom reflects the panel's visibility before
            ' the form height is trimmed to it.
            Me.PerformLayout()

            Me.ClientSize = New Size(Me.ClientSize.Width, Me.pnlButtons.Bottom)
        End Sub

		Private Sub InitializeDialogStrings()
			Me.label1.Text = SR.GetString("CustomDlgNewToolBarTBName")
            Me.cmdOK.Text = SR.GetString("CustomDlgNewToolBarTBOK")
            Me.cmdCancel.Text = SR.GetString("CustomDlgNewToolBarCancel")
			Me.label2.Text = SR.GetString("CustomDlgNewToolBarLocation")
            Me.Text = SR.GetString("CustomizeNewToolbarTitle")
            Me.txtToolbarName.Text = SR.GetString("CustomDlgNewToolBarUTB")
            Me.lblToolbarType.Text = SR.GetString("CustomDlgNewToolBarTBType")
        End Sub

#Region " Code "

        Private Sub CustomizeDialogNewToolbar_Load(ByVal sender As Object, ByVal e As System.EventArgs)

            Me.Text = SR.GetString("CustomizeNewToolbarTitle")

            ' Falls back to a literal base name when the localized default is missing or blank.
            If Me.txtToolbarName.Text Is Nothing OrElse Me.txtToolbarName.Text.Trim().Length = 0 Then
                Me.txtToolbarName.Text = "UltraToolbar"
            End If

            ' If there's already a toolbar with this default name, then increment the number at the end.
            For i As Integer = 1 To 999
                If Me.toolbarsManager.Toolbars.Exists(Me.txtToolbarName.Text & i.ToString()) = False Then
                    Me.txtToolbarName.Text &= i.ToString()
                    Exit For
                End If
            Next i

            ' The OK handler casts the selected index directly to DockedPosition, so this item
            ' order must match that enum's values.
            Me.coLocation.Items.Add(SR.GetString("CustomizeLocationDockedTop"))
            Me.coLocation.Items.Add(SR.GetString("CustomizeLocationDockedBottom"))
            Me.coLocation.Items.Add(SR.GetString("CustomizeLocationDockedLeft"))
            Me.coLocation.Items.Add(SR.GetString("CustomizeLocationDockedRight"))
            Me.coLocation.Items.Add(SR.GetString("CustomizeLocationFloating"))

            Me.coLocation.SelectedIndex = 0

            Me.coToolbarType.Items.Add(SR.GetString("CustomizeToolbarTypeStandard"))
            Me.coToolbarType.Items.Add(SR.GetString("CustomizeToolbarTypeTaskPane"))

            Me.coToolbarType.SelectedIndex = 0
        End Sub

        Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Close()
        End Sub

        Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' A duplicate name only shows a warning, and the dialog stays open so the user can
            ' edit the name.
            If Me.toolbarsManager.Toolbars.Exists(Me.txtToolbarName.Text) Then
                Dim message As String = SR.GetString("CustomizeDuplicateToolbarMessage", _
                    New Object() {Me.txtToolbarName.Text})

                MessageBox.Show(Me, message, SR.GetString("CustomizeDuplicateToolbarTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' break out the creation of toolbars by types

                Dim toolbar As UltraToolbar = Nothing
                If Me.coToolbarType.SelectedIndex = CustomizeDialogNewToolbar.ToolbarTypeStandard Then
                    toolbar = New UltraToolbar(Me.txtToolbarName.Text, Me.toolbarsManager.IsDesignMode)
                ElseIf Me.coToolbarType.SelectedIndex = CustomizeDialogNewToolbar.ToolbarTypeTaskPane Then
                    toolbar = New UltraTaskPaneToolbar(Me.txtToolbarName.Text)
                End If
                toolbar.DockedPosition = CType(Me.coLocation.SelectedIndex, DockedPosition)
                toolbar.Text = Me.txtToolbarName.Text

                ' Wrap this in a try-catch block so that if this fails, the dialog stays up.
                Try
                    Me.toolbarsManager.Toolbars.Add(toolbar)
                    Me.createdToolbar = toolbar
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                Catch
                    Dim message As String = SR.GetString("CustomizeAddToolbarError", _
                        New Object() {Me.txtToolbarName.Text})

                    MessageBox.Show(Me, message, SR.GetString("CustomizeAddToolbarErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End If
        End Sub

		Private Sub txtToolbarName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

			' Only empty text disables OK, so a name made of spaces can still be submitted.
			If Me.txtToolbarName.Text.Length > 0 Then
				Me.cmdOK.Enabled = True
			Else
				Me.cmdOK.Enabled = False
			End If

        End Sub

        ''' <summary>
        ''' Returns Nothing unless the OK path added a toolbar.
        ''' </summary>
        Friend ReadOnly Property NewToolbar() As UltraToolbar
            Get
                Return Me.createdToolbar
            End Get
        End Property

#End Region ' Code

    End Class
End Namespace
