#Region "Using Statements"

Imports System.ComponentModel
Imports System.Drawing.Text

Imports Infragistics.Win.UltraImageEditor

#End Region

Namespace Infragistics.Win

    ''' <summary>
    ''' A toolbar-like window that's used to hold the text fontstyle tool properties when a TextObject is being edited.
    ''' </summary>
    Partial Friend Class frmTextToolbar

#Region "Private Variables"

        Private owningImageEditorForm As frmImageEditor = Nothing
        ''' <summary>
        ''' Nothing for an enum is zero, which is FontStyle.Regular, so the toolbar starts with no
        ''' style bits set.
        ''' </summary>
        Private currentFontStyle As FontStyle = Nothing
        ''' <summary>
        ''' Face shown until InitializeFromFont selects the font passed to the constructor.
        ''' </summary>
        Private currentFontName As String = "Microsoft Sans Serif"
        ''' <summary>
        ''' Last size text that parsed as a number; invalid input in cboFontSize is reverted to this
        ''' value.
        ''' </summary>
        Private lastFontSize As String = "8"
        ''' <summary>
        ''' While True, control changes made by the code itself do not call back into the owning
        ''' form.
        ''' </summary>
        Private suspendNotifications As Boolean = False

#End Region ' Private Variables

#Region "Constructors"

        ''' <summary>
        ''' Creates a new Text Toolbar with a reference to the owning ImageEditorForm.
        ''' </summary>
        ''' <param name="imageEditorForm">A reference to the frmImageEditor instance that holds this toolbar.</param>
        ''' <param name="initialFont">A Font to initialize the toolbar with.</param>
        Friend Sub New(ByVal imageEditorForm As frmImageEditor, ByVal initialFont As Font)
            ' Both arguments are checked before any control is created or handler attached.
            If imageEditorForm Is Nothing Then
                Throw New Exception("Must provide an frmImageEditor instance to frmTextToolbar constructor.")
            End If
            If initialFont Is Nothing Then
                Throw New Exception("Must provide a Font to frmTextToolbar constructor.")
            End If

            Me.owningImageEditorForm = imageEditorForm

            '//// Required for Windows Form Designer
            Me.InitializeComponent()

            Me.Text = SR.GetString("frmTextToolbar_Text")

#Region "Set Appearances and Attach Event Handlers"

            ' Tag holds each style button's pressed state as a Boolean; cmdFontStyle_Click ignores
            ' a button whose Tag is Nothing.
            Me.cmdBold.Tag = False
            Me.cmdItalic.Tag = False
            Me.cmdUnderline.Tag = False
            Me.cmdStrikeout.Tag = False
            ' These handlers are attached before the allControls_ValueChanged ones, and handlers
            ' run in the order they were added, so currentFontStyle and currentFontName are
            ' updated before the owner is told of the change.
            AddHandler Me.cmdBold.Click, New EventHandler(AddressOf Me.cmdFontStyle_Click)
            AddHandler Me.cmdItalic.Click, New EventHandler(AddressOf Me.cmdFontStyle_Click)
            AddHandler Me.cmdUnderline.Click, New EventHandler(AddressOf Me.cmdFontStyle_Click)
            AddHandler Me.cmdStrikeout.Click, New EventHandler(AddressOf Me.cmdFontStyle_Click)
            AddHandler Me.cboFontNames.SelectedIndexChanged, New EventHandler(AddressOf Me.cboFontNames_SelectedIndexChanged)
            AddHandler Me.cboFontSize.KeyDown, New System.Windows.Forms.KeyEventHandler(AddressOf Me.cboFontSize_KeyDown)
            AddHandler Me.cboFontSize.Validating, New CancelEventHandler(AddressOf Me.cboFontSize_Validating)

            Me.toolTip1.SetToolTip(cmdBold, SR.GetString("frmTextToolbar_cmdBold_ToolTipText"))
            Me.toolTip1.SetToolTip(cmdItalic, SR.GetString("frmTextToolbar_cmdItalic_ToolTipText"))
            Me.toolTip1.SetToolTip(cmdUnderline, SR.GetString("frmTextToolbar_cmdUnderline_ToolTipText"))
            Me.toolTip1.SetToolTip(cmdStrikeout, SR.GetString("frmTextToolbar_cmdStrikeout_ToolTipText"))
#End Region ' Set Appearances and Attach Event Handlers

            ' The lists are filled before the notifying handlers are attached, so selecting the
            ' default face here raises no callback to the owner.
            Me.PopulateFontNamesDropdown()
            Me.PopulateFontSizeDropdown()

            AddHandler Me.cboFontNames.SelectedIndexChanged, New System.EventHandler(AddressOf Me.allControls_ValueChanged)
            AddHandler Me.cboFontSize.TextChanged, New System.EventHandler(AddressOf Me.allControls_ValueChanged)
            AddHandler Me.cmdBold.Click, New System.EventHandler(AddressOf Me.allControls_ValueChanged)
            AddHandler Me.cmdItalic.Click, New System.EventHandler(AddressOf Me.allControls_ValueChanged)
            AddHandler Me.cmdUnderline.Click, New System.EventHandler(AddressOf Me.allControls_ValueChanged)
            AddHandler Me.cmdStrikeout.Click, New System.EventHandler(AddressOf Me.allControls_ValueChanged)

            ' Runs last, once every handler is attached; it sets suspendNotifications so the owner
            ' is not called during construction.
            Me.InitializeFromFont(initialFont)
        End Sub

#End Region ' Constructors

#Region "Methods"

        ''' <summary>
        ''' Event handler for clicks (toggled) on the Font Style buttons.
        ''' </summary>
        ''' <param name="sender">Indirect reference to the Font Style button.</param>
        ''' <param name="e"></param>
        Private Sub cmdFontStyle_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Only the four style buttons are wired here; any other sender, or a button with no
            ' Tag, is ignored.
            Dim b As Button = TryCast(sender, Button)
            If Not b Is Nothing AndAlso Not b.Tag Is Nothing Then
                Dim value As Boolean = CType(b.Tag, Boolean)
                value = Not value

                ' A Button has no checked state, so the darker back colour is what shows the style
                ' as pressed.
                If value Then
                    b.BackColor = SystemColors.ControlDark
                Else
                    b.BackColor = SystemColors.Control
                End If

                ' Or sets a style bit and And Not clears it; e.g. Bold Or Italic (3) with Bold
                ' cleared leaves Italic (2).
                If value Then
                    If b Is cmdBold Then
                        Me.currentFontStyle = Me.currentFontStyle Or FontStyle.Bold
                    ElseIf b Is cmdItalic Then
                        Me.currentFontStyle = Me.currentFontStyle Or FontStyle.Italic
                    ElseIf b Is cmdUnderline Then
                        Me.currentFontStyle = Me.currentFontStyle Or FontStyle.Underline
                    ElseIf b Is cmdStrikeout Then
                        Me.currentFontStyle = Me.currentFontStyle Or FontStyle.Strikeout
                    End If
                Else
                    If b Is cmdBold Then
                        Me.currentFontStyle = Me.currentFontStyle And (Not FontStyle.Bold)
                    ElseIf b Is cmdItalic Then
                        Me.currentFontStyle = Me.currentFontStyle And (Not FontStyle.Italic)
                    ElseIf b Is cmdUnderline Then
                        Me.currentFontStyle = Me.currentFontStyle And (Not FontStyle.Underline)
                    ElseIf b Is cmdStrikeout Then
                        Me.currentFontStyle = Me.currentFontStyle And (Not FontStyle.Strikeout)
                    End If
                End If

                ' Tag and back colour are kept in step, so the next click toggles from the state
                ' just shown.
                b.Tag = value
            End If
        End Sub

        ''' <summary>
        ''' Event handler for changes to the cboFontNames.SelectedIndex property.
        ''' </summary>
        ''' <param name="sender">The ComboBox that was changed.</param>
        ''' <param name="e"></param>
        Private Sub cboFontNames_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not Me.cboFontNames.SelectedItem Is Nothing Then
                Me.currentFontName = TryCast(Me.cboFontNames.SelectedItem, String)
                ' Disables the style buttons the new face cannot render.
                Me.VerifyFontStyle(Me.currentFontName)
            End If
        End Sub

        ''' <summary>
        ''' Event handler that marks presses of the Delete key as handled.
        ''' </summary>
        ''' <param name="sender">The ComboBox that has the KeyDown.</param>
        ''' <param name="e"></param>
        Private Sub cboFontSize_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
            If e.KeyData = System.Windows.Forms.Keys.Delete Then
                e.Handled = True
            End If
        End Sub

        ''' <summary>
        ''' If the content of the cboFontSize combobox doesn't successfully parse to a number, then return the
        ''' cboFontSize control to its last valid value and display a MessageBox indicating the reason why.
        ''' </summary>
        ''' <param name="sender">The ComboBox to be validated.</param>
        ''' <param name="e"></param>
        Private Sub cboFontSize_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            ' Zero and negative sizes are rejected here along with text that does not parse.
            Try
                If Double.Parse(Me.cboFontSize.Text) <= 0 Then
                    Throw New FormatException()
                End If
                ' lastFontSize changes only when the text parses to a size above zero.
                Me.lastFontSize = Me.cboFontSize.Text
            Catch
                ' Cancel keeps the focus in cboFontSize until it holds a number.
                e.Cancel = True
                Me.cboFontSize.Text = Me.lastFontSize
                Me.cboFontSize.SelectAll()
                MessageBox.Show(Me, SR.GetString("frmTextToolbar_InvalidFontSizeError_Message"), SR.GetString("frmTextToolbar_InvalidFontSizeError_Title"))
            End Try
        End Sub

        ''' <summary>
        ''' Changes in both the FontName and FontSize will piggyback onto this function.
        ''' </summary>
        Private Sub allControls_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Only the size box is checked here; style clicks and face changes go straight to the
            ' notification.
            Dim cbo As ComboBox = TryCast(sender, ComboBox)
            If Not cbo Is Nothing AndAlso cbo Is Me.cboFontSize Then
                Try
                    Dim newSize As Single = Single.Parse(Me.cboFontSize.Text)
                    ' Sizes such as "0" or "-2" are not reported while typing;
                    ' cboFontSize_Validating rejects them when the box loses focus.
                    If newSize <= 0 Then
                        ' Returning skips the owner notification for the rejected text.
                        Return
                    End If
                Catch
                    Return
                End Try
            End If

            ' InitializeFromFont sets the flag so that filling the controls from a font is not
            ' reported as a user edit.
            If Not Me.suspendNotifications Then
                Me.owningImageEditorForm.TextToolbar_OnFontChanged()
            End If
        End Sub

        ''' <summary>
        ''' Get: Gets the current FontStyle of the TextToolbar.
        ''' </summary>
        Public ReadOnly Property FontStyle() As FontStyle
            Get
                ' This getter can change state: when the chosen combination is unavailable it
                ' replaces currentFontStyle and may show a button as pressed.
                Using fontFamily As New FontFamily(Me.currentFontName)
                ' Falls back to Regular when the face allows it; otherwise to the first single
                ' style it supports, in the order Bold, Italic, Underline, Strikeout. If none is
                ' available, the style is returned unchanged.
                If Not fontFamily.IsStyleAvailable(Me.currentFontStyle) Then
                    Dim allowsRegular As Boolean = fontFamily.IsStyleAvailable(FontStyle.Regular)
                    Dim allowsBold As Boolean = fontFamily.IsStyleAvailable(FontStyle.Bold)
                    Dim allowsItalic As Boolean = fontFamily.IsStyleAvailable(FontStyle.Italic)
                    Dim allowsUnderline As Boolean = fontFamily.IsStyleAvailable(FontStyle.Underline)
                    Dim allowsStrikeout As Boolean = fontFamily.IsStyleAvailable(FontStyle.Strikeout)

                    ' Every button is released, and the style fallen back to is pressed again below.
                    Me.cmdBold.BackColor = SystemColors.Control
                    Me.cmdBold.Tag = False
                    Me.cmdItalic.BackColor = SystemColors.Control
                    Me.cmdItalic.Tag = False
                    Me.cmdUnderline.BackColor = SystemColors.Control
                    Me.cmdUnderline.Tag = False
                    Me.cmdStrikeout.BackColor = SystemColors.Control
                    Me.cmdStrikeout.Tag = False

                    If Not allowsRegular Then
                        If allowsBold Then
                            Me.currentFontStyle = FontStyle.Bold
                            Me.cmdBold.BackColor = SystemColors.ControlDark
                            Me.cmdBold.Tag = True
                        ElseIf allowsItalic Then
                            Me.currentFontStyle = FontStyle.Italic
                            Me.cmdItalic.BackColor = SystemColors.ControlDark
                            Me.cmdItalic.Tag = True
                        ElseIf allowsUnderline Then
                            Me.currentFontStyle = FontStyle.Underline
                            Me.cmdUnderline.BackColor = SystemColors.ControlDark
                            Me.cmdUnderline.Tag = True
                        ElseIf allowsStrikeout Then
                            Me.currentFontStyle = FontStyle.Strikeout
                            Me.cmdStrikeout.BackColor = SystemColors.ControlDark
                            Me.cmdStrikeout.Tag = True
                        End If
                    Else
                        Me.currentFontStyle = FontStyle.Regular
                    End If
                End If
                End Using

                Return Me.currentFontStyle
            End Get
        End Property

        ''' <summary>
        ''' Gets the current font name.
        ''' </summary>
        Public ReadOnly Property FontName() As String
            Get
                Return Me.currentFontName
            End Get
        End Property

        ''' <summary>
        ''' Gets the current font size.
        ''' </summary>
        Public ReadOnly Property FontSize() As Single
            Get
                ' Text that does not parse gives 8; this getter does not check that the size is
                ' positive.
                Dim value As Single = 8
                Try
                    value = Single.Parse(Me.cboFontSize.Text)
                Catch
                    value = 8
                End Try

                Return value
            End Get
        End Property

        ''' <summary>
        ''' Initializes the TextToolbar given the provided initial Font
        ''' </summary>
        ''' <param name="font">The initial font.</param>
        Friend Sub InitializeFromFont(ByVal font As Font)
            ' The flag is set inside Try so that Finally clears it even if a setter throws.
            Try
                Me.suspendNotifications = True

                ' cboFontNames is a DropDownList, so setting Text selects the matching installed
                ' face and runs cboFontNames_SelectedIndexChanged, which calls VerifyFontStyle.
                Me.cboFontNames.Text = font.Name
                Me.cboFontSize.Text = font.Size.ToString
                ' currentFontStyle is taken from the font as given; VerifyFontStyle changes only
                ' the buttons, not this field.
                Me.currentFontStyle = font.Style

                ' Buttons are only pressed here, never released.
                If (font.Style And FontStyle.Bold) = FontStyle.Bold Then
                    Me.cmdBold.BackColor = SystemColors.ControlDark
                    Me.cmdBold.Tag = True
                End If
                If (font.Style And FontStyle.Italic) = FontStyle.Italic Then
                    Me.cmdItalic.BackColor = SystemColors.ControlDark
                    Me.cmdItalic.Tag = True
                End If
                If (font.Style And FontStyle.Underline) = FontStyle.Underline Then
                    Me.cmdUnderline.BackColor = SystemColors.ControlDark
                    Me.cmdUnderline.Tag = True
                End If
                If (font.Style And FontStyle.Strikeout) = FontStyle.Strikeout Then
                    Me.cmdStrikeout.BackColor = SystemColors.ControlDark
                    Me.cmdStrikeout.Tag = True
                End If

            Finally
                Me.suspendNotifications = False
            End Try
        End Sub

        ''' <summary>
        ''' Populates the cboFontNames combobox with all the fonts installed on the system.
        ''' </summary>
        Private Sub PopulateFontNamesDropdown()
            Me.cboFontNames.Items.Clear()
            Dim fontsCollection As New InstalledFontCollection()
            Dim numFonts As Integer = fontsCollection.Families.GetLength(0)
            Dim fontNames As New ArrayList(numFonts)
            For i As Integer = 0 To numFonts - 1 Step 1
                ' Entries that are not a FontFamily are skipped.
                Dim fontFamily As System.Drawing.FontFamily = TryCast(fontsCollection.Families.GetValue(i), FontFamily)
                If Not fontFamily Is Nothing Then
                    fontNames.Add(fontFamily.Name)
                End If
            Next
            ' Names are sorted so the drop-down lists faces alphabetically.
            fontNames.Sort()
            Me.cboFontNames.Items.AddRange(fontNames.ToArray)
            ' Selects the default face if it is installed. The notifying handler is not attached
            ' yet, so this does not call the owner.
            Me.cboFontNames.Text = Me.currentFontName
        End Sub

        ''' <summary>
        ''' Populates the cboFontSize combobox with some popular font-sizes.
        ''' </summary>
        Private Sub PopulateFontSizeDropdown()
            Me.cboFontSize.Items.Clear()
            ' Sizes are stored as strings so a picked item goes through the same Single.Parse path
            ' as typed text.
            Me.cboFontSize.Items.AddRange(New String() {"8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "26", "28", "36", "48", "72"})
        End Sub

        ''' <summary>
        ''' Enable/Disable each FontStyle button based on whether the FontStyle is Allowed by the current typeface.
        ''' Then, strip out any of the styles that aren't allowed.
        ''' </summary>
        Private Sub VerifyFontStyle(ByVal fontName As String)
            'As each font is chosen, we need to enable/disable the relevant Font Style buttons (respecting the FontFamily property), 
            'and then disable any button that cannot be used for the given font.
            Dim fontFamily As FontFamily = Nothing
            ' A face the system cannot resolve leaves the buttons as they were.
            Try
                fontFamily = New FontFamily(fontName)
            Catch
                Return
            End Try

            ' Each style is tested on its own, so a face can allow Bold and Italic separately but
            ' not their combination; the FontStyle getter handles combinations.
            Me.cmdBold.Enabled = fontFamily.IsStyleAvailable(FontStyle.Bold)
            Me.cmdItalic.Enabled = fontFamily.IsStyleAvailable(FontStyle.Italic)
            Me.cmdUnderline.Enabled = fontFamily.IsStyleAvailable(FontStyle.Underline)
            Me.cmdStrikeout.Enabled = fontFamily.IsStyleAvailable(FontStyle.Strikeout)
            fontFamily.Dispose()

            'Based on the Enabled property, we can strip out any FontStyles that aren't allowed by the currently selected font.
            For i As Integer = 0 To Me.Controls.Count - 1
                ' Every Button on the form that is now disabled is shown as released.
                ' currentFontStyle keeps its bits; the FontStyle getter falls back when the
                ' combination is unavailable.
                Dim b As Button = TryCast(Me.Controls(i), Button)
                If Not b Is Nothing Then
                    If Not b.Enabled Then
                        b.Tag = False
                        b.BackColor = SystemColors.Control
                    End If
                End If
            Next i

        End Sub

#End Region ' Methods

    End Class

End Namespace
