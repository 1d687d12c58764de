Option Strict On
Imports System.Windows.Forms


Namespace Infragistics.Win.UltraWinToolbars

    Partial Friend Class CustomizeDialogLoadSave

        ''' <summary>
        ''' Set once in the constructor; all loads and saves act on this manager.
        ''' </summary>
        Private toolbarsManager As UltraToolbarsManager = Nothing

        ''' <summary>
        ''' The designer sets English captions; this constructor replaces them with localized
        ''' strings. The action button starts with the load caption because opLoad is checked by
        ''' default.
        ''' </summary>
        Friend Sub New(ByVal toolbarsManager As UltraToolbarsManager)
            MyBase.New()

            Me.InitializeComponent()
            Me.toolbarsManager = toolbarsManager

            ' set the form caption
            Me.Text = SR.GetString("CustomizeLoadSaveTitle")

            ' set the caption for the groupboxes/radio buttons
            Me.grpOption.Text = SR.GetString("CustomizeLoadSaveOptionLiteral")
            Me.opLoad.Text = SR.GetString("CustomizeLoadSaveOption_Load")
            Me.opSave.Text = SR.GetString("CustomizeLoadSaveOption_Save")
            Me.grpFormat.Text = SR.GetString("CustomizeLoadSaveFormatLiteral")
            Me.opBinary.Text = SR.GetString("CustomizeLoadSaveFormat_Binary")
            Me.opXml.Text = SR.GetString("CustomizeLoadSaveFormat_Xml")

            ' set the captions for the buttons
            Me.cmdLoadSave.Text = SR.GetString("CustomizeLoadSaveOption_Load")
            Me.cmdClose.Text = SR.GetString("CustomizeLoadSaveCloseButton")

            ' set the filename caption
            Me.lblFilename.Text = SR.GetString("CustomizeLoadSaveFilenameLiteral")

            ' set the form style
            Me.MaximizeBox = True
            Me.MinimizeBox = True
            ' The designer hides the control box; this turns it back on while minimize and
            ' maximize end up off, leaving only the close box.
            Me.ControlBox = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
        End Sub

        Private Sub opLoad_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.cmdLoadSave.Text = SR.GetString("CustomizeLoadSaveOption_Load")
            ' Switching the radio buttons fires CheckedChanged on both, and the enabled rule
            ' depends on load versus save, so both handlers re-run it.
            Me.SetLoadSaveButtonEnabledStatus()
        End Sub

        Private Sub opSave_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.cmdLoadSave.Text = SR.GetString("CustomizeLoadSaveOption_Save")
            Me.SetLoadSaveButtonEnabledStatus()
        End Sub

        ''' <summary>
        ''' In load mode every keystroke re-runs File.Exists on the typed path.
        ''' </summary>
        Private Sub txtFilename_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.SetLoadSaveButtonEnabledStatus()
        End Sub

        '' Code to get filenames
        Private Sub cmdGetFilename_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The filter follows the format selected at the time of browsing; changing the format
            ' afterwards does not change the chosen file name.
            If Me.opSave.Checked Then
                'SaveFileDialog1
                Dim saveFileDialog1 As New SaveFileDialog

                ' set the dialog title
                saveFileDialog1.Title = SR.GetString("CustomizeLoadSave_SelectSaveFileDialogTitle")

                ' set the file filter
                If Me.opBinary.Checked = True Then
                    saveFileDialog1.Filter = SR.GetString("CustomizeLoadSave_BinaryFilter")
                Else
                    saveFileDialog1.Filter = SR.GetString("CustomizeLoadSave_XMLFilter")
                End If

                ' turn on prompting to overwrite
                saveFileDialog1.OverwritePrompt = True

                ' turn on default of extension
                saveFileDialog1.AddExtension = True
                saveFileDialog1.DefaultExt = ".dat"

                ' display the dialog
                saveFileDialog1.ShowDialog(Me)

                ' process the returned value if they didn't cancel
                If saveFileDialog1.FileName <> String.Empty Then
                    ' show it in the textbox control
                    Me.txtFilename.Text = saveFileDialog1.FileName
                End If

                ' dispose of the dialog
                saveFileDialog1.Dispose()
            Else
                'OpenFileDialog1
                Dim openFileDialog1 As New OpenFileDialog

                openFileDialog1.Title = SR.GetString("CustomizeLoadSave_SelectLoadFileDialogTitle")

                ' set the file filter
                If Me.opBinary.Checked = True Then
                    openFileDialog1.Filter = SR.GetString("CustomizeLoadSave_BinaryFilter")
                Else
                    openFileDialog1.Filter = SR.GetString("CustomizeLoadSave_XMLFilter")
                End If

                ' turn off default of extension
                openFileDialog1.AddExtension = False
                ' Browsing for a load only returns existing files, which matches the enabled rule
                ' for loading.
                openFileDialog1.CheckFileExists = True
                openFileDialog1.RestoreDirectory = False

                ' display the dialog
                openFileDialog1.ShowDialog(Me)

                ' process the returned value if they didn't cancel
                If openFileDialog1.FileName <> String.Empty Then
                    ' show it in the textbox control
                    Me.txtFilename.Text = openFileDialog1.FileName
                End If

                ' dispose of the dialog
                openFileDialog1.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Loads or Saves the specified UltraToolbarsManager
        ''' </summary>
        '** Handle both load and save
        Private Sub cmdLoadSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            If Me.opSave.Checked Then
                ' FileMode.Create truncates an existing file before SaveAsBinary or SaveAsXml
                ' runs, so the file's earlier contents are gone even if the save then fails.
                Dim fs As System.IO.FileStream = Nothing
                Try
                    fs = New System.IO.FileStream(Me.txtFilename.Text, System.IO.FileMode.Create)
                Catch
                    ' fs stays Nothing and the save error is shown below
                End Try
                If Not fs Is Nothing Then
                    ' reset the stream
                    fs.Seek(0, System.IO.SeekOrigin.Begin)

                    ' try to do the serialization
                    Try
                        If Me.opBinary.Checked Then
                            toolbarsManager.SaveAsBinary(fs, True)
                        Else
                            toolbarsManager.SaveAsXml(fs, True)
                        End If

                        ' indicate that the operation was successful
                        MessageBox.Show(Me, SR.GetString("CustomizeLoadSave_SaveSuccessful"), SR.GetString("CustomizeLoadSave_SaveSuccessfulTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)

                        ' make sure the stream is closed
                        fs.Close()

                        ' The dialog closes only after a successful save; on failure it stays open
                        ' so the user can change the name or format and retry.
                        Me.Close()

                    Catch
                        ' indicate that something bad happened
                        MessageBox.Show(Me, SR.GetString("CustomizeLoadSave_SaveError"), SR.GetString("CustomizeLoadSave_SaveErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        ' make sure the stream is closed
                        fs.Close()
                    End Try
                Else
                    ' indicate that something bad happened
                    MessageBox.Show(Me, SR.GetString("CustomizeLoadSave_SaveError"), SR.GetString("CustomizeLoadSave_SaveErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Else                ' loading
                ' physically load the file
                Dim fs As System.IO.FileStream = Nothing
                Try
                    fs = New System.IO.FileStream(Me.txtFilename.Text, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Catch
                    ' fs stays Nothing and the load error is shown below
                End Try
                If Not fs Is Nothing Then
                    fs.Seek(0, System.IO.SeekOrigin.Begin)
                    Try
                        If Me.opBinary.Checked Then
                            toolbarsManager.LoadFromBinary(fs)
                        Else
                            toolbarsManager.LoadFromXml(fs)
                        End If

                        ' indicate that the operation was successful
                        MessageBox.Show(Me, SR.GetString("CustomizeLoadSave_LoadSuccessful"), SR.GetString("CustomizeLoadSave_LoadSuccessfulTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information)

                        ' The stream is closed before the form closes, so the file is released by
                        ' the time the dialog returns.
                        fs.Close()

                        ' The dialog closes only after a successful load; on failure it stays open
                        ' for another attempt.
                        Me.Close()

                    Catch
                        ' indicate there was some problem reading in the data
                        MessageBox.Show(Me, SR.GetString("CustomizeLoadSave_LoadError"), SR.GetString("CustomizeLoadSave_LoadErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                        fs.Close()
                    End Try
                Else
                    ' indicate there was some problem reading in the data
                    MessageBox.Show(Me, SR.GetString("CustomizeLoadSave_LoadError"), SR.GetString("CustomizeLoadSave_LoadErrorTitle"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

        End Sub

        ''' <summary>
        ''' cmdClose is also the form's CancelButton, so Escape reaches this handler too.
        ''' </summary>
        Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            Me.Close()
        End Sub

        Private Sub SetLoadSaveButtonEnabledStatus()
            Dim enabled As Boolean = (Me.txtFilename.Text <> String.Empty)

            ' Loading also needs the file to exist, while saving only needs a non-empty name; the
            ' button is enabled only when that rule holds.
            If enabled AndAlso Me.opLoad.Checked Then
                enabled = System.IO.File.Exists(Me.txtFilename.Text)
            End If

            Me.cmdLoadSave.Enabled = enabled
        End Sub

    End Class

End Namespace
