' Shows the option sets of one collection in a sorted list box and lets the user edit the selected
' set in a property grid, add sets and remove them. The constructor fills the list and selects the
' first entry. That selection raises SelectedIndexChanged, which binds the grid and moves the
' key-change listener to the chosen set. A key edit made in the grid comes back through
' OnOptionSetPropChanged and rebuilds the list, so entry text and sort order follow the new key.
' The New and Remove buttons change the collection first and then update the list to match.
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinToolbars

	Partial Friend Class OptionSetsCollectionTypeEditorForm

		Friend Sub New(ByVal optionSetsCollection As OptionSetsCollection)


			'
			' Required for Windows Form Designer support
			'
			InitializeComponent()
			Me.cmdClose.Text = SR.GetString("OptionSetTypeEditorDlgClose")
			Me.cmdNew.Text = SR.GetString("OptionSetTypeEditorDlgNew")
			Me.Text = SR.GetString("OptionSetTypeEditorDlgManage")
			Me.cmdRemove.Text = SR.GetString("OptionSetTypeEditorDlgRemove")

			Me.optionSetsCollection = optionSetsCollection

			' Nothing is passed, so no entry is picked during the load; the first sorted entry is
			' selected just below when the list is not empty.
			Me.LoadOptionSets(Nothing)

			If Me.liOptionSets.Items.Count > 0 Then
				Me.liOptionSets.SelectedIndex = 0
			End If
		End Sub

		Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.EventArgs)

			Dim addOptionSetsForm As New OptionSetsCollectionTypeEditorForm2(Me.optionSetsCollection)

			addOptionSetsForm.ShowDialog(Me)

			If addOptionSetsForm.DialogResult = DialogResult.OK Then
				' The set just added is taken to be the collection's last item; passing it lets
				' the rebuilt, sorted list select it wherever it lands.
				Me.LoadOptionSets(Me.optionSetsCollection(Me.optionSetsCollection.Count - 1))
			End If

			addOptionSetsForm.Dispose()
		End Sub

		''' <summary>
		''' The old set's handler is unhooked before the new one is hooked, so key edits reload the
		''' list only for the set currently shown.
		''' </summary>
		Private Sub liOptionSets_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
			If Not Me.currentOptionSet Is Nothing Then
				RemoveHandler Me.currentOptionSet.SubObjectPropChanged, AddressOf Me.OnOptionSetPropChanged
			End If

			Me.currentOptionSet = Me.SelectedOptionSet

			If Not Me.currentOptionSet Is Nothing Then
				AddHandler Me.currentOptionSet.SubObjectPropChanged, AddressOf Me.OnOptionSetPropChanged
			End If

			Me.propertyGrid1.SelectedObject = Me.currentOptionSet
			' Remove is disabled when nothing is selected and for inherited sets, which can still
			' be viewed in the grid.
			Me.cmdRemove.Enabled = Not Me.currentOptionSet Is Nothing AndAlso Not Me.currentOptionSet.Inherited
		End Sub

		Private ReadOnly Property SelectedOptionSet() As OptionSet
			Get
				Dim entry As OptionSetListEntry = Nothing
				If Me.liOptionSets.SelectedIndex > -1 Then
					entry = TryCast(Me.liOptionSets.SelectedItem, OptionSetListEntry)
				End If

				If entry Is Nothing Then
					Return Nothing
				End If

				Return entry.OptionSet
			End Get
		End Property

		Private Sub OnOptionSetPropChanged(ByVal propChange As Infragistics.Shared.PropChangeInfo)
			' Only a key change needs a reload, because each entry's text and its sort position
			' come from the key.
			If TypeOf propChange.PropId Is SubObjectBase.NotifyId Then
				Dim notifyId As SubObjectBase.NotifyId = CType(propChange.PropId, SubObjectBase.NotifyId)
				If notifyId = SubObjectBase.NotifyId.Key Then
					Me.LoadOptionSets(Me.SelectedOptionSet)
				End If
			End If
		End Sub

		Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Dim selectedOptionSet As OptionSet = Me.SelectedOptionSet

			If selectedOptionSet Is Nothing Then
				Return
			End If

			Dim message As String = SR.GetString("OptionSetEditorConfirmDelete", selectedOptionSet.Key)

			Dim result As System.Windows.Forms.DialogResult = MessageBox.Show(Me, message, SR.GetString("OptionSetEditorConfirmDeleteTitle"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question _
				)

			If (result <> DialogResult.OK) Then
				Return
			End If

			Me.optionSetsCollection.Remove(selectedOptionSet)
			Dim index As Integer = Me.liOptionSets.SelectedIndex

			Me.liOptionSets.Items.RemoveAt(Me.liOptionSets.SelectedIndex)

			' Example with five entries, removing index 2: four remain, and since 3 is not above 4
			' the next entry, now at index 2, is selected. Removing the last entry selects the new
			' last one instead, and an emptied list keeps no selection.
			If Not (index + 1 > Me.liOptionSets.Items.Count) Then
				Me.liOptionSets.SelectedIndex = index
				Return
			End If

			If Me.liOptionSets.Items.Count > 0 Then
				Me.liOptionSets.SelectedIndex = Me.liOptionSets.Items.Count - 1
			End If
		End Sub

		Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			Close()
		End Sub

		Private Sub LoadOptionSets(ByVal selectedOptionSet As OptionSet)
			' This guard stops a second rebuild from starting while one is already running.
			If Me.loadingList Then
				Return
			End If

			Me.loadingList = True
			Dim entryToSelect As OptionSetListEntry = Nothing

			Try

				Me.liOptionSets.BeginUpdate()
				Me.liOptionSets.Items.Clear()
				' Sorting stays off while the list fills and is turned on once afterward, so all
				' entries are ordered by key in one pass.
				Me.liOptionSets.Sorted = False

				For Each optionSet As OptionSet In Me.optionSetsCollection
					Dim entry As New OptionSetListEntry(optionSet)
					Me.liOptionSets.Items.Add(entry)

					If optionSet Is selectedOptionSet Then
						entryToSelect = entry
					End If
				Next

				Me.liOptionSets.Sorted = True

				If Not (entryToSelect Is Nothing) Then
					Me.liOptionSets.SelectedItem = entryToSelect
				End If

			Finally
				' A failure in EndUpdate is ignored so that loadingList is always reset; otherwise
				' every later reload would return early.
				Try
					Me.liOptionSets.EndUpdate()
				Catch
				End Try

				Me.loadingList = False
			End Try

		End Sub


		''' <summary>
		''' Each entry wraps an OptionSet so the list box shows its key and a selected entry leads
		''' back to the set.
		''' </summary>
		Private Class OptionSetListEntry

			Friend Sub New(ByVal optionSet As OptionSet)

				Me._optionSet = optionSet
			End Sub

			Friend ReadOnly Property OptionSet() As OptionSet
				Get
					Return Me._optionSet
				End Get
			End Property


			Public Overrides Function ToString() As String
				Return Me._optionSet.Key
			End Function


			Private _optionSet As OptionSet
		End Class


		Private optionSetsCollection As OptionSetsCollection = Nothing
		Private loadingList As Boolean = False
		''' <summary>
		''' This is the set whose SubObjectPropChanged event is currently hooked, so it can be
		''' unhooked when the selection changes.
		''' </summary>
		Private currentOptionSet As OptionSet = Nothing
	End Class
End Namespace
