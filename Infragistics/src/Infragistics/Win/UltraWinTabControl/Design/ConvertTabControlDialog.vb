' Converts a standard Windows Forms TabControl into the UltraTabControl given to the constructor
' while the form is being designed. The constructor climbs to the topmost ancestor of that
' UltraTabControl and lists every TabControl found beneath it. The OK handler calls DoConversion,
' which copies control-level settings inside one designer transaction and then hands each inbox
' page to ConvertTabPage. Three check boxes decide whether new tabs get keys, whether child
' controls are moved, and whether the source is destroyed. The tabControl and designerHost fields,
' set once in the constructor, are shared by every step.
#Region "Namespaces"

Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.ComponentModel.Design

#End Region

Namespace Infragistics.Win.UltraWinTabControl.Design

	Friend Class ConvertTabControlDialog
		Inherits System.Windows.Forms.Form

#Region "Constructor"

        Public Sub New(ByVal tabControl As UltraTabControl, ByVal designerHost As System.ComponentModel.Design.IDesignerHost)
            ' Both fields are kept for DoConversion: tabControl receives the converted settings
            ' and tabs, and designerHost destroys the inbox pages and control when deletion is
            ' chosen.
            Me.tabControl = tabControl
            Me.designerHost = designerHost

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Localize strings
            Me.lblTabControl.Text = SR.GetString("ConvertTabControlDlgLabelTabControl")
            Me.grpOptions.Text = SR.GetString("ConvertTabControlDlgOptions")
            Me.chkSetKeyValues.Text = SR.GetString("ConvertTabControlDlgSetKeyValues")
            Me.chkDeleteTabControl.Text = SR.GetString("ConvertTabControlDlgDeleteTabControl")
            Me.chkReparent.Text = SR.GetString("ConvertTabControlDlgReparent")
            Me.cmdCancel.Text = SR.GetString("ConvertTabControlDlgCancel")
            Me.cmdOK.Text = SR.GetString("ConvertTabControlDlgOk")
            ' The title is localized before the format step below, so its resource text can carry
            ' a placeholder for the control name.
            Me.Text = SR.GetString("ConvertTabControlDlgTitle")

            ' Load UltraTabControl Name
            Try
                ' If the localized title is not a valid format string, the FormatException is
                ' swallowed and the title stays unformatted.
                Me.Text = String.Format(Me.Text, Me.tabControl.Name)
            Catch ex As System.FormatException
            End Try

            ' Initialize TabControl Combobox
            Dim Parent As System.Windows.Forms.Control = tabControl.Parent

            ' With no parent, the search is skipped and neither branch below changes cmdOK.
            If Not (Parent Is Nothing) Then
                ' Climbing to the root lets PopulateTabControlCombo offer TabControls anywhere in
                ' the container tree, not only siblings of the UltraTabControl.
                While Not (Parent.Parent Is Nothing)
                    Parent = Parent.Parent
                End While
                PopulateTabControlCombo(Parent)

                ' Auto select the first tabcontrol we find, and don't bother disabling
                ' the dialog, the user can simply hit cancel
                If Me.cmbTabControl.Items.Count > 0 Then
                    Me.cmbTabControl.SelectedIndex = 0
                    Me.cmdOK.Enabled = True
                Else
                    ' With no TabControl found, OK is disabled so the dialog can only be
                    ' cancelled.
                    Me.cmdOK.Enabled = False
                End If
            End If
        End Sub 'New

#End Region ' Constructor

#Region "Member Variables"

        ''' <summary>
        ''' The conversion target: it receives the properties, tabs and re-parented controls, and
        ''' also supplies the site, the transaction and the design-mode check.
        ''' </summary>
        Private tabControl As UltraTabControl

        ''' <summary>
        ''' Used only to destroy the inbox TabPages and TabControl when chkDeleteTabControl is
        ''' checked.
        ''' </summary>
        Private designerHost As IDesignerHost
#End Region ' Member Variables

#Region "Implementation"

        ''' <summary>
        ''' Deleting the source is allowed only while its child controls are being moved, so
        ''' unchecking reparent clears and disables the delete option.
        ''' </summary>
        Private Sub chkReparent_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            If Not Me.chkReparent.Checked Then
                Me.chkDeleteTabControl.Checked = False
            End If

            Me.chkDeleteTabControl.Enabled = Me.chkReparent.Checked
        End Sub 'chkReparent_CheckedChanged

        Private Sub cmbTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            ' The options only mean something for a chosen control, so the group is disabled while
            ' nothing is selected.
            Me.grpOptions.Enabled = Not (Me.cmbTabControl.SelectedItem Is Nothing)
        End Sub 'cmbTabControl_SelectedIndexChanged

        ''' <summary>
        ''' The conversion runs before the result is set. DoConversion reports errors in design
        ''' mode and sets the result to Cancel, so a cancelled conversion does not close with OK.
        ''' </summary>
        Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            DoConversion()
            If Me.DialogResult <> System.Windows.Forms.DialogResult.Cancel Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
            Me.Close()
        End Sub 'cmdOK_Click

        Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)

            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub 'cmdCancel_Click

        ''' <summary>
        ''' Reuses an existing UltraTab when one matches the inbox page and creates a tab only when
        ''' none does. Every property is then copied only where the target is still empty, so a
        ''' reused tab keeps the values it already had.
        ''' </summary>
        Private Sub ConvertTabPage(ByVal inboxTabControl As System.Windows.Forms.TabControl, ByVal tabPage As System.Windows.Forms.TabPage, ByVal existingTabs() As UltraTab)

            Dim tab As UltraTab = Nothing

            ' A key equal to the page text wins. Text is compared only for tabs whose key is
            ' empty. Example: for page "General", a tab with Key "" and Text "General" is reused,
            ' but a tab with Key "Other" and Text "General" is not. existingTabs is a snapshot, so
            ' two inbox pages with the same text each get a new tab.
            For i As Integer = 0 To existingTabs.Length - 1
                If String.Equals(existingTabs(i).Key, tabPage.Text) Then
                    tab = existingTabs(i)
                    Exit For
                ElseIf existingTabs(i).Key Is Nothing OrElse existingTabs(i).Key.Length < 1 Then
                    If String.Equals(existingTabs(i).Text, tabPage.Text) Then
                        tab = existingTabs(i)
                        Exit For
                    End If
                End If
            Next i

            If tab Is Nothing Then
                ' With chkSetKeyValues checked, the page text becomes the new tab's key; otherwise
                ' the tab is added without a key.
                If Me.chkSetKeyValues.Checked Then
                    tab = Me.tabControl.Tabs.Add(tabPage.Text)
                Else
                    tab = Me.tabControl.Tabs.Add()
                End If

                tab.Text = tabPage.Text

                Dim newSize As System.Drawing.Size = tab.TabPage.Size
            End If

            ' For a reused tab whose text is empty, the page text is filled in here.
            If Not tabPage.Text Is Nothing AndAlso tabPage.Text.Length > 0 AndAlso tab.Text.Length < 1 Then
                tab.Text = tabPage.Text
            End If

            If Not tabPage.ToolTipText Is Nothing AndAlso tabPage.ToolTipText.Length > 0 AndAlso tab.ToolTipText.Length < 1 Then
                tab.ToolTipText = tabPage.ToolTipText
            End If

            If Not tabPage.Tag Is Nothing AndAlso tab.Tag Is Nothing Then
                tab.Tag = tabPage.Tag
            End If

            ' The index must fall inside the inbox ImageList's range. Example: ImageIndex 2 with
            ' three images passes, while -1 means no image. The index itself is stored as
            ' Appearance.Image; it resolves against the ImageList that DoConversion copied onto
            ' tabControl before any page is converted.
            If Not inboxTabControl.ImageList Is Nothing _
                AndAlso tabPage.ImageIndex >= 0 _
                AndAlso tabPage.ImageIndex < inboxTabControl.ImageList.Images.Count _
                AndAlso tab.Appearance.Image Is Nothing Then

                tab.Appearance.Image = tabPage.ImageIndex
            End If

            If Not tabPage.BackgroundImage Is Nothing _
                AndAlso tab.Appearance.ImageBackground Is Nothing Then

                tab.Appearance.ImageBackground = tabPage.BackgroundImage
				End If

			' Re-parent TabPage's child controls into the UltraTab.TabPage(UltraTabPageControl)
			If Me.chkReparent.Checked Then
				' Setting Parent removes the child from tabPage.Controls, so index 0 is always the
				' next remaining child and the loop ends when the collection is empty. A For Each
				' would fail because the collection changes while it is enumerated.
				While tabPage.Controls.Count > 0
					tabPage.Controls(0).Parent = tab.TabPage
				End While
			End If
		End Sub

#End Region ' Implementation

#Region "Internal Methods"

        Private Sub DoConversion()
            ' TryCast yields Nothing when nothing is selected; then no transaction is opened and
            ' nothing changes.
            Dim tabCtrl As System.Windows.Forms.TabControl = TryCast(Me.cmbTabControl.SelectedItem, System.Windows.Forms.TabControl)

            If Not tabCtrl Is Nothing Then
                ' Begin undoable action
                Dim transaction As DesignerTransaction = Me.tabControl.CreateTransaction(SR.GetString("ConvertTabControlTransaction"))

                ' All later changes belong to the transaction. The Finally block commits it unless
                ' the Catch block has already cancelled it and set it to Nothing.
                Try

                    Dim changeService As IComponentChangeService = Nothing
                    Dim site As ISite = Me.tabControl.Site
                    changeService = TryCast(site.GetService(GetType(IComponentChangeService)), IComponentChangeService)
                    If Not changeService Is Nothing Then
                        ' Each Changing/Changed pair with no member tells the designer that the
                        ' whole component is being modified, so both controls are recorded for
                        ' undo.
                        changeService.OnComponentChanging(Me.tabControl, Nothing)
                        changeService.OnComponentChanged(Me.tabControl, Nothing, Nothing, Nothing)
                        changeService.OnComponentChanging(tabCtrl, Nothing)
                        changeService.OnComponentChanged(tabCtrl, Nothing, Nothing, Nothing)
                    End If

                    ' First copy down the existing UltraTabs
                    Dim tabs(Me.tabControl.Tabs.Count - 1) As UltraTab

                    ' The array has Count elements, and zero elements when there are no tabs. It
                    ' is filled before any tab is added, so ConvertTabPage matches only against
                    ' tabs that existed beforehand.
                    If Me.tabControl.Tabs.Count > 0 Then
                        Me.tabControl.Tabs.CopyTo(tabs, 0)
                    End If

                    ' Set Flag so that default Tabs ('Tab1' and 'Tab2') are not added
                    Me.tabControl.ConvertingInboxTab = True

                    ' Copy down TabControl properties
                    Me.tabControl.Size = tabCtrl.Size
                    ' ImageList is copied before any page is converted, because ConvertTabPage
                    ' checks image indexes against it.
                    Me.tabControl.ImageList = tabCtrl.ImageList
                    Me.tabControl.Enabled = tabCtrl.Enabled
                    Me.tabControl.Visible = tabCtrl.Visible
                    Me.tabControl.HotTrack = tabCtrl.HotTrack

                    If Me.chkDeleteTabControl.Checked Then
                        ' Deletion of the TabControl is checked so Dock and Anchor properties are
                        ' transfered to the new UltraTabControl
                        Me.tabControl.Dock = tabCtrl.Dock
                        Me.tabControl.Anchor = tabCtrl.Anchor
                    End If

                    If Not tabCtrl.Tag Is Nothing AndAlso Me.tabControl.Tag Is Nothing Then
                        Me.tabControl.Tag = tabCtrl.Tag
                    End If

                    ' Set Style, TabButtonStyle properties
                    Select Case tabCtrl.Appearance
                        ' Normal maps to PropertyPage. Both button appearances map to
                        ' StateButtons, and only FlatButtons also sets a Flat button style. Any
                        ' other value leaves Style unchanged.
                        Case TabAppearance.Normal
                            tabControl.Style = UltraTabControlStyle.PropertyPage
                            Exit Select
                        Case TabAppearance.FlatButtons
                            tabControl.Style = UltraTabControlStyle.StateButtons
                            tabControl.TabButtonStyle = UIElementButtonStyle.Flat
                            Exit Select
                        Case TabAppearance.Buttons
                            tabControl.Style = UltraTabControlStyle.StateButtons
                            Exit Select
                        Case Else
                            Exit Select
                    End Select

                    ' Set TabOrientation property
                    Select Case tabCtrl.Alignment
                        ' Each alignment maps to the matching side, with tabs starting from its
                        ' top or left end.
                        Case TabAlignment.Top
                            tabControl.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
                            Exit Select
                        Case TabAlignment.Bottom
                            tabControl.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.BottomLeft
                            Exit Select
                        Case TabAlignment.Left
                            tabControl.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.LeftTop
                            Exit Select
                        Case TabAlignment.Right
                            tabControl.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.RightTop
                            Exit Select
                        Case Else
                            Exit Select
                    End Select

                    ' Set TabLayoutStyle property
                    Select Case tabCtrl.SizeMode
                        ' SizeMode and Multiline together pick one of six layouts. Example: Fixed
                        ' with Multiline gives MultiRowFixed, and Normal without it gives
                        ' SingleRowAutoSize.
                        Case TabSizeMode.Fixed
                            If tabCtrl.Multiline Then
                                Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowFixed
                            Else
                                Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowFixed
                            End If

                            Exit Select
                        Case TabSizeMode.FillToRight
                            If tabCtrl.Multiline Then
                                Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowSizeToFit
                            Else
                                Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowSizeToFit
                            End If

                            Exit Select
                        Case TabSizeMode.Normal
                            If tabCtrl.Multiline Then
                                Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.MultiRowAutoSize
                            Else
                                Me.tabControl.TabLayoutStyle = Infragistics.Win.UltraWinTabs.TabLayoutStyle.SingleRowAutoSize
                            End If

                            Exit Select
                        Case Else
                            Exit Select
                    End Select

                    ' Copy all inbox TabPages as UltraTabs and re-parent its child controls
                    If tabCtrl.TabPages.Count > 0 Then
                        ' The page size is taken from the first inbox page only.
                        Me.tabControl.TabPageSize = tabCtrl.TabPages(0).Size

                        For Each tabPage As System.Windows.Forms.TabPage In tabCtrl.TabPages
                            ' Each page is announced as changing before its children are moved, so
                            ' the move is part of the undoable unit.
                            If Not changeService Is Nothing Then
                                changeService.OnComponentChanging(tabPage, Nothing)
                                changeService.OnComponentChanged(tabPage, Nothing, Nothing, Nothing)
                            End If

                            ConvertTabPage(tabCtrl, tabPage, tabs)

                            ' Delete inbox TabPage from designer if necessary
                            If Me.chkDeleteTabControl.Checked Then
                                ' A page is destroyed only after ConvertTabPage has moved its
                                ' children; delete can be checked only while reparent is checked.
                                designerHost.DestroyComponent(tabPage)
                            End If
                        Next tabPage
                    End If

                    ' Delete inbox TabControl from designer if necessary
                    If Me.chkDeleteTabControl.Checked Then
                        Dim propName As String = tabCtrl.Name

                        ' We just need to swap the parents of the two.
                        tabControl.Parent = tabCtrl.Parent

                        ' let's force the location of the converted tab
                        tabControl.Location = tabCtrl.Location

                        ' Copy the dock and anchor properties
                        tabControl.Dock = tabCtrl.Dock
                        tabControl.Anchor = tabCtrl.Anchor

                        designerHost.DestroyComponent(tabCtrl)
                    End If
                Catch ex As System.Exception
                    ' Cancel the transaction if an exception occurred
                    If Not transaction Is Nothing Then
                        ' Cancelling rolls back the designer changes made so far. Setting the
                        ' transaction to Nothing stops the Finally block from committing it.
                        transaction.Cancel()
                        transaction = Nothing
                    End If

                    ' Outside design mode the error is rethrown; in the designer it is shown
                    ' after the cancel and the dialog result is set to Cancel.
                    If Not Me.tabControl.IsDesignMode Then
                        ' Outside design mode the exception propagates, but the Finally block
                        ' below still runs first.
                        Throw
                    End If
                    System.Windows.Forms.MessageBox.Show(Me, ex.Message, Me.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Finally
                    ' Set flag back
                    Me.tabControl.ConvertingInboxTab = False
                    ' This runs on success and failure alike. It selects the first tab, or shows
                    ' the shared controls page when no tabs exist.
                    If Me.tabControl.Tabs.Count > 0 Then
                        Me.tabControl.SelectedTab = Me.tabControl.Tabs(0)
                    Else
                        Me.tabControl.ShowSharedControlsPage()
                    End If

                    ' Commit transaction
                    If Not transaction Is Nothing Then
                        transaction.Commit()
                    End If
                End Try
            End If
        End Sub 'DoConversion

        ''' <summary>
        ''' Depth-first walk in which a parent is added before its descendants. Recursion continues
        ''' into matched TabControls, so TabControls nested inside their pages are also offered.
        ''' </summary>
        Private Sub PopulateTabControlCombo(ByVal container As System.Windows.Forms.Control)

            Dim ctrl As System.Windows.Forms.Control
            For Each ctrl In container.Controls
                ' Add a TabControl if it exists
                If TypeOf ctrl Is System.Windows.Forms.TabControl Then
                    Me.cmbTabControl.Items.Add(ctrl)
                End If

                PopulateTabControlCombo(ctrl)
            Next ctrl
        End Sub 'PopulateTabControlCombo

#End Region ' Internal Methods

        Private Sub ConvertTabControlDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub
    End Class
End Namespace
