' Implements a combo box editor whose value is picked from an item list, with incremental search
' while typing, stepping through items by keys, mouse wheel or double-click, and a drop-down list
' box. Typed characters go through ProcessChar into AutoSearchText. ProcessFindItem then searches
' the items with FindItem, sets EditValue and the caret, and may open the popup. The view info
' reads AutoSearchText as its matched string for painting. Setting EditValue compares the selected
' index before and after, raises selection events on the repository item and keeps the open popup
' in step. The item collection unwraps ComboBoxItem wrappers, caches item positions and holds back
' change notifications between BeginUpdate and EndUpdate.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Drawing
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Editors
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports DevExpress.XtraEditors.Popup

Namespace DevExpress.XtraEditors
	''' <summary>
	''' Represents the combo box editor used to edit single line values. 
	''' <seealso cref="DevExpress.XtraEditors.Repository.RepositoryItemComboBox">RepositoryItemComboBox</seealso>
	''' </summary>
	<DefaultEvent("SelectedIndexChanged")> _
	Public Class ComboBoxEdit
		Inherits PopupBaseEdit
		''' <summary>
		''' Backspace character; ProcessChar treats it as the only control character that edits the
		''' search text.
		''' </summary>
		Private Const backSpaceChar As Char = ChrW(8)
		Public Sub New()
			' Starts empty so CheckAutoSearchText and ProcessChar can read its Length and append
			' to it without a null check.
			_autoSearchText = ""
		End Sub
		<Description("Gets the class name of the current editor.")> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "ComboBoxEdit"
			End Get
		End Property

		<Category("Properties"), Description("Gets settings specific to the combo box editor."), DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
		Public Shadows ReadOnly Property Properties() As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
			Get
				' Returns Nothing if the base properties object is not a RepositoryItemComboBox;
				' members below dereference it without checking.
				Return TryCast(MyBase.Properties, RepositoryItemComboBox)
			End Get
		End Property

		Protected Overrides Sub InitializeDefaultProperties()
			MyBase.InitializeDefaultProperties()
			' Derived editors can override DefaultUseCtrlScroll, which decides whether
			' OnEditorKeyDown steps the value on plain Up/Down or only on Ctrl+Up/Down.
			Properties.UseCtrlScroll = DefaultUseCtrlScroll
		End Sub

		Protected Friend Overridable ReadOnly Property DefaultUseCtrlScroll() As Boolean
			Get
				Return False
			End Get
		End Property

		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overridable Property SelectedItem() As Object
			Get
				' The selected item is simply the edit value, which can hold a value outside the
				' list when it is assigned through EditValue directly.
				Return EditValue
			End Get
			Set(ByVal value As Object)
				' Values not found in Items are ignored silently; Nothing is always accepted and
				' clears the value.
				If Not Properties.Items.Contains(value) AndAlso Not (value Is Nothing) Then
					Return
				End If
				EditValue = value
			End Set
		End Property
		<Description("Gets or sets the index of the selected item."), Category("Appearance"), RefreshProperties(RefreshProperties.All), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Overridable Property SelectedIndex() As Integer
			Get
				' Gives -1 when the edit value is not in the list, using the collection's cached
				' IndexOf.
				Return Properties.Items.IndexOf(SelectedItem)
			End Get
			Set(ByVal value As Integer)
				' Out-of-range indexes clear the selection instead of throwing; with 3 items, both
				' 3 and -1 set Nothing.
				If value < 0 OrElse value >= Properties.Items.Count Then
					SelectedItem = Nothing
				Else
					SelectedItem = Properties.Items(value)
				End If
			End Set
		End Property
		''' <summary>
		''' Specifies the edit value of the editor.
		''' </summary>
		<Category("Data"), Description("Specifies the edit value of the editor."), RefreshProperties(RefreshProperties.All)> _
		Public Overrides Property EditValue() As Object
			Get
				Return MyBase.EditValue
			End Get
			Set(ByVal value As Object)
				' During loading the value is stored with no index comparison, search-text check
				' or events.
				If IsLoading Then
					MyBase.EditValue = value
					Return
				End If
				' The index is captured first so events fire only when the position actually
				' moves; assigning the item that is already selected raises nothing.
				Dim savedIndex As Integer = SelectedIndex
				MyBase.EditValue = value
				' Drops the incremental search text if the new display text no longer begins with
				' it.
				CheckAutoSearchText()
				If SelectedIndex <> savedIndex Then
					If IsPopupOpen Then
						' Moves the open list's highlight to the newly selected item.
						PopupForm.SelectedItemIndex = SelectedIndex
					End If
					Properties.RaiseSelectedIndexChanged(EventArgs.Empty)
					Properties.RaiseSelectedValueChanged(EventArgs.Empty)
				End If
			End Set
		End Property

		Protected Friend Shadows ReadOnly Property PopupForm() As DevExpress.XtraEditors.Popup.PopupListBoxForm
			Get
				Return TryCast(MyBase.PopupForm, PopupListBoxForm)
			End Get
		End Property

		Dim _autoSearchText As String
		''' <summary>
		''' Clears AutoSearchText when the editor lacks focus, or when the display text no longer
		''' starts with it in a lower-case comparison. A search "ap" survives with text "Apple" but
		''' is cleared with "Banana". The view's matched string is reset and the control repainted
		''' only if the search text actually changed.
		''' </summary>
		Protected Overridable Sub CheckAutoSearchText()
			Dim st As String = AutoSearchText
			If Not EditorContainsFocus Then
				AutoSearchText = ""
			End If
			If AutoSearchText.Length > 0 Then
				Dim s As String = Text.ToLower()
				Dim autoS As String = AutoSearchText.ToLower()
				If Not s.StartsWith(autoS) Then
					AutoSearchText = ""
				End If
			End If
			If st <> AutoSearchText Then
				ViewInfo.MatchedString = ""
				Invalidate()
			End If
		End Sub
		Protected Overrides ReadOnly Property CanShowPopup() As Boolean
			Get
				' No popup for read-only editors or empty lists, so the ShowPopup call made by
				' DoImmediatePopup then shows nothing.
				Return Not Properties.ReadOnly AndAlso Properties.Items.Count > 0
			End Get
		End Property
		Protected Overrides Function CreatePopupForm() As DevExpress.XtraEditors.Popup.PopupBaseForm
			Return New DevExpress.XtraEditors.Popup.PopupListBoxForm(Me)
		End Function
		Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim ee As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			If ee.Handled Then
				MyBase.OnMouseDown(ee)
				Return
			End If
			Dim hitInfo As EditHitInfo = ViewInfo.CalcHitInfo(New Point(e.X, e.Y))
			' Double-click cycling needs a left button double-click on the text box, popup closed,
			' editable, CycleOnDblClick on and the drop-down set never to show; it moves to the
			' next item with wraparound, so the last item goes to the first.
			If (e.Button = System.Windows.Forms.MouseButtons.Left) AndAlso Not IsPopupOpen AndAlso Not Properties.ReadOnly AndAlso hitInfo.HitTest = EditHitTest.MaskBox AndAlso Properties.CycleOnDblClick AndAlso (e.Clicks = 2) AndAlso (Properties.ShowDropDown = ShowDropDown.Never) Then
				MouseDownFocus()
				ScrollValue(1, True)
				SelectAll()
				ee.Handled = True
			End If
			MyBase.OnMouseDown(ee)
		End Sub
		Protected Overrides Sub OnEditorKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			MyBase.OnEditorKeyDown(e)
			If e.Handled Then
				Return
			End If
			' Arrows step only while the popup is closed; with UseCtrlScroll the Ctrl modifier is
			' required and bare arrows are left unhandled. Stepping clamps at the ends rather than
			' cycling.
			If (Not e.Handled) AndAlso (Not IsPopupOpen) Then
				Dim delta As Integer = 0
				If Properties.UseCtrlScroll Then
					If e.KeyData = (Keys.Control Or Keys.Up) Then
						delta = -1
					End If
					If e.KeyData = (Keys.Control Or Keys.Down) Then
						delta = 1
					End If
				Else
					If e.KeyData = Keys.Up Then
						delta = -1
					End If
					If e.KeyData = Keys.Down Then
						delta = 1
					End If
				End If
				If delta <> 0 Then
					e.Handled = True
					ScrollValue(delta, False)
				End If
			End If
		End Sub
		Protected Overridable Function GetItemDescription(ByVal item As Object) As String
			Return Properties.Items.GetItemDescription(item)
		End Function
		''' <summary>
		''' Returns the first index at or after startIndex whose description equals searchText, or
		''' in partial mode begins with it; -1 for null or empty text or no match. A negative
		''' startIndex counts as 0. Case-insensitive partial search "ap" matches "Apple".
		''' </summary>
		Protected Function FindItem(ByVal searchText As String, ByVal partitalSearch As Boolean, ByVal caseSensitiveSearch As Boolean, ByVal startIndex As Integer) As Integer
			If searchText Is Nothing OrElse searchText.Length = 0 Then
				Return -1
			End If
			If Not caseSensitiveSearch Then
				searchText = searchText.ToLower()
			End If
			If startIndex < 0 Then
				startIndex = 0
			End If
			For i As Integer = startIndex To Properties.Items.Count - 1
				Dim itemText As String = GetItemDescription(Properties.Items(i))
				If Not caseSensitiveSearch Then
					itemText = itemText.ToLower()
				End If
				If partitalSearch Then
					' The item text is cut to the shorter length so Substring never overruns; item
					' "a" against search "ap" compares "a" with "ap" and fails.
					If searchText = itemText.Substring(0, System.Math.Min(itemText.Length, searchText.Length)) Then
						Return i
					End If
				Else
					If searchText = itemText Then
						Return i
					End If
				End If
			Next i
			Return -1
		End Function
		Protected Friend Overridable Property AutoSearchText() As String
			Get
				Return _autoSearchText
			End Get
			Set(ByVal value As String)
				_autoSearchText = value
			End Set
		End Property
		Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
			' Focus changes revalidate the search text, and losing focus clears it.
			CheckAutoSearchText()
			MyBase.OnLostFocus(e)
		End Sub
		Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
			CheckAutoSearchText()
			MyBase.OnGotFocus(e)
		End Sub
		''' <summary>
		''' Selects all text after the layout refresh only if nothing was selected before, so an
		''' existing partial selection is kept.
		''' </summary>
		Protected Friend Overridable Sub OnPopupSelectedIndexChanged()
			Dim doSelectAll As Boolean = False
			If IsMaskBoxAvailable AndAlso SelectionLength = 0 Then
				doSelectAll = True
			End If
			LayoutChanged()
			If doSelectAll Then
				Me.SelectAll()
			End If
		End Sub

		Protected Friend Overridable ReadOnly Property RealEditValue() As Object
			Get
				' While the popup is open and set to update the value from it, the popup's pending
				' result stands in as the value.
				If IsPopupOpen AndAlso Properties.UpdateEditValueFromPopup Then
					Return PopupForm.ResultValue
				End If
				Return EditValue
			End Get
		End Property

		''' <summary>
		''' Builds the new search string from a typed key. With a text box the search string is the
		''' whole text after the key replaces the selection, within MaxLength; without one the key
		''' is appended to or removed from AutoSearchText. The key is marked handled and
		''' ProcessFindItem settles the value and caret.
		''' </summary>
		Protected Friend Overridable Sub ProcessChar(ByVal e As KeyPressEventArgs)
			If Properties.ReadOnly Then
				Return
			End If
			If (Not (MaskBox Is Nothing)) AndAlso MaskBox.IsIMEProcessing Then
				Return
			End If
			Dim charr As Char = e.KeyChar
			' Casing is applied first so matching uses the character as it would be displayed.
			If Properties.CharacterCasing <> CharacterCasing.Normal Then
				charr = (If(Properties.CharacterCasing = CharacterCasing.Lower, [Char].ToLower(e.KeyChar), [Char].ToUpper(e.KeyChar)))
			End If
			Dim c As Char = charr
			Dim newSelStart As Integer = -1
			' Control characters other than backspace, such as Enter or Escape, are left to other
			' handlers.
			If [Char].IsControl(c) AndAlso c <> backSpaceChar Then
				Return
			End If
			' Masked editors keep their own input processing, so no incremental search runs.
			If IsMaskBoxAvailable AndAlso Not Properties.MaskData.MaskType = EditMaskType.None Then
				Return
			End If
			If IsMaskBoxAvailable Then
				Dim fullString As String = Text
				If c = backSpaceChar Then
					If SelectionLength > 0 Then
						' Backspace over a selection covering the whole text empties it and puts
						' the caret at 0.
						If SelectionLength >= fullString.Length Then
							fullString = ""
							newSelStart = 0
						Else
							fullString = fullString.Remove(Math.Max(0, SelectionStart - 1), SelectionLength + 1)
							newSelStart = SelectionStart - 1
						End If
					Else
						If fullString.Length > 0 AndAlso SelectionStart > 0 Then
							fullString = fullString.Remove(SelectionStart - 1, 1)
							newSelStart = SelectionStart - 1
						End If
					End If
				Else
					If Properties.MaxLength <= 0 OrElse fullString.Length < Properties.MaxLength Then
						' The key replaces the selection: text "Apple", caret 2, selection length
						' 3 and key "x" give "Apx" with caret 3. At MaxLength the text stays as it
						' is, but the search still runs.
						fullString = fullString.Substring(0, SelectionStart) & charr.ToString() & fullString.Substring(SelectionStart + SelectionLength, fullString.Length - (SelectionStart + SelectionLength))
						newSelStart = SelectionStart + 1
					Else
						newSelStart = SelectionStart
					End If
				End If
				AutoSearchText = fullString
			Else
				If c = backSpaceChar Then
					' Without a text box, backspace drops the last character; an empty string
					' stays empty.
					AutoSearchText = AutoSearchText.Substring(0, Math.Max(0, AutoSearchText.Length - 1))
				Else
					If Properties.MaxLength <= 0 OrElse AutoSearchText.Length < Properties.MaxLength Then
						AutoSearchText &= charr.ToString()
					End If
				End If
			End If
			e.Handled = True
			ProcessFindItem(newSelStart, c)
		End Sub
		''' <summary>
		''' Searches from index 0, by prefix when AutoComplete is on and exact otherwise. On a match
		''' the item becomes the edit value unless an open popup supplies it, and the text after the
		''' caret is selected: typing "ap" to match "Apple" leaves the caret at 2 with "ple"
		''' selected. With no match a text box keeps the typed text, caret after it; otherwise the
		''' last character is dropped again.
		''' </summary>
		Protected Overridable Sub ProcessFindItem(ByVal selStart As Integer, ByVal pressedKey As Char)
			Dim newItemIndex As Integer = FindItem(AutoSearchText, Properties.AutoComplete, Properties.CaseSensitiveSearch, 0)
			If Properties.ImmediatePopup Then
				DoImmediatePopup(newItemIndex, pressedKey)
			End If
			If IsPopupOpen Then
				' A one-character search with no match still passes -1 to the popup, clearing its
				' highlight.
				If newItemIndex <> -1 OrElse (newItemIndex < 0 AndAlso AutoSearchText.Length = 1) Then
					PopupForm.SelectedItemIndex = newItemIndex
				End If
			End If

			If newItemIndex <> -1 Then
				If (Not IsPopupOpen) OrElse (Not Properties.UpdateEditValueFromPopup) Then
					EditValue = Properties.Items(newItemIndex)
				End If
				If IsMaskBoxAvailable Then
					UpdateMaskBoxDisplayText()
					SelectionStart = Math.Max(0, selStart)
					SelectionLength = Text.Length - Math.Max(0, selStart)
				End If
			Else
				If IsMaskBoxAvailable Then
					SetTextCore(AutoSearchText)
					UpdateMaskBoxDisplayText()
					SelectionStart = Math.Max(0, selStart)
					SelectionLength = 0
				Else
					If AutoSearchText.Length > 1 Then
						AutoSearchText = AutoSearchText.Substring(0, AutoSearchText.Length - 1)
					Else
						AutoSearchText = ""
					End If
				End If
			End If
			LayoutChanged()
		End Sub
		Protected Overridable Sub DoImmediatePopup(ByVal itemIndex As Integer, ByVal key As Char)
			' Backspace never opens the popup.
			If key = backSpaceChar Then
				Return
			End If
			ShowPopup()
		End Sub
		Protected Overrides Sub OnPopupFormValueChanged()
			' A popup choice is committed through EditValue, which raises the selection events if
			' the index changed.
			EditValue = PopupForm.ResultValue
			SelectAll()
		End Sub
		Protected Overrides Sub OnPopupClosed(ByVal closeMode As PopupCloseMode)
			SelectAll()
			MyBase.OnPopupClosed(closeMode)
		End Sub
		Protected Overrides Sub OnEditorKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
			MyBase.OnEditorKeyPress(e)
			' Typing reaches incremental search only while the popup is closed.
			If (Not e.Handled) AndAlso (Not IsPopupOpen) Then
				ProcessChar(e)
			End If
		End Sub
		Protected Overrides Sub OnMouseWheel(ByVal e As System.Windows.Forms.MouseEventArgs)
			Dim eN As DXMouseEventArgs = DXMouseEventArgs.GetMouseArgs(e)
			If (Not eN.Handled) AndAlso (Not Properties.ReadOnly) Then
				' Wheel down (negative delta) moves to the next item, wheel up to the previous;
				' with the popup open only the list scrolls and the value stays.
				Dim delta As Integer = (If(e.Delta < 0, 1, -1))
				If IsPopupOpen Then
					PopupForm.ListBox.TopIndex += delta
				Else
					ScrollValue(delta, False)
				End If
				eN.Handled = True
			End If
			MyBase.OnMouseWheel(eN)
		End Sub
		''' <summary>
		''' Moving past either end wraps when cycle is set and clamps otherwise. With 5 items and no
		''' selection (-1), delta 1 gives 0 and delta -1 gives -2, clamped to 0; at index 4 with
		''' cycle, delta 1 wraps to 0.
		''' </summary>
		Protected Overridable Sub ScrollValue(ByVal delta As Integer, ByVal cycle As Boolean)
			If Properties.Items.Count = 0 Then
				Return
			End If
			Dim newIndex As Integer = SelectedIndex + delta
			If newIndex >= Properties.Items.Count Then
				newIndex = (If(cycle, 0, Properties.Items.Count - 1))
			End If
			If newIndex < 0 Then
				newIndex = (If(cycle, Properties.Items.Count - 1, 0))
			End If
			SelectedIndex = newIndex
		End Sub
		<Category("Events"), Description("Occurs when changing the index of the selected value in the combo box editor.")> _
		Public Custom Event SelectedIndexChanged As EventHandler
			AddHandler(ByVal Value As EventHandler)
				' Handlers are stored on the repository item, which raises these events, so
				' subscriptions live with Properties.
				AddHandler Properties.SelectedIndexChanged, Value
			End AddHandler
			RemoveHandler(ByVal Value As EventHandler)
				RemoveHandler Properties.SelectedIndexChanged, Value
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
			End RaiseEvent
		End Event
		<Category("Events"), Description("Occurs when changing the index of the selected value in the combo box editor.")> _
		Public Custom Event SelectedValueChanged As EventHandler
			AddHandler(ByVal Value As EventHandler)
				AddHandler Properties.SelectedValueChanged, Value
			End AddHandler
			RemoveHandler(ByVal Value As EventHandler)
				RemoveHandler Properties.SelectedValueChanged, Value
			End RemoveHandler
			RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
			End RaiseEvent
		End Event
		''' <summary>
		''' Occurs when drawing a specific item in the dropdown list.
		''' </summary>
		<Category("Events"), Description("Occurs when drawing a specific item in the dropdown list.")> _
		Public Custom Event DropDownCustomDrawItem As ListBoxDrawItemEventHandler
			AddHandler(ByVal Value As ListBoxDrawItemEventHandler)
				AddHandler Properties.DropDownCustomDrawItem, Value
			End AddHandler
			RemoveHandler(ByVal Value As ListBoxDrawItemEventHandler)
				RemoveHandler Properties.DropDownCustomDrawItem, Value
			End RemoveHandler
			RaiseEvent(ByVal Sender As Object, ByVal e As ListBoxDrawItemEventArgs)
			End RaiseEvent
		End Event
	End Class

	''' <summary>
	''' Obsolete subclass hidden from the toolbox; it adds no behavior to ComboBoxEdit.
	''' </summary>
	<ToolboxItem(False), Obsolete("You should use the 'ComboBoxEdit' control instead of 'ComboBox'"), System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Design", "CA1053")> _
	Public Class ComboBox
		Inherits ComboBoxEdit
		Public Sub New()
		End Sub
	End Class
End Namespace


Namespace DevExpress.XtraEditors.ViewInfo
	Public Class ComboBoxViewInfo
		Inherits PopupBaseEditViewInfo
		Public Sub New(ByVal item As RepositoryItem)
			MyBase.New(item)
		End Sub
		Public Shadows ReadOnly Property OwnerEdit() As ComboBoxEdit
			Get
				Return TryCast(MyBase.OwnerEdit, ComboBoxEdit)
			End Get
		End Property
		''' <summary>
		''' True whenever an owning combo editor is attached.
		''' </summary>
		Public Overrides ReadOnly Property IsInvertIncrementalSearchString() As Boolean
			Get
				Return Me.OwnerEdit IsNot Nothing
			End Get
		End Property
		''' <summary>
		''' The matched string mirrors the editor's search text for painting; it is cleared when
		''' disabled or when the search is empty.
		''' </summary>
		Protected Overrides Sub UpdateFromEditor()
			MyBase.UpdateFromEditor()
			If OwnerEdit Is Nothing Then
				Return
			End If
			Dim searchText As String = OwnerEdit.AutoSearchText
			If (Not Enabled) OrElse searchText.Length = 0 Then
				Me.MatchedString = ""
			Else
				Me.MatchedString = searchText
			End If
		End Sub
		Protected Overrides Sub UpdateEditValue()
			' While the popup is open and UpdateEditValueFromPopup is set, the view shows the
			' popup's pending value instead of the editor's.
			If (Not (Me.OwnerEdit Is Nothing)) AndAlso Me.OwnerEdit.IsPopupOpen AndAlso Me.Item.UpdateEditValueFromPopup Then
				EditValue = Me.OwnerEdit.PopupForm.ResultValue
				Return
			End If
			MyBase.UpdateEditValue()
		End Sub
		Public Shadows ReadOnly Property Item() As RepositoryItemComboBox
			Get
				Return TryCast(MyBase.Item, RepositoryItemComboBox)
			End Get
		End Property

	End Class
End Namespace


Namespace DevExpress.XtraEditors.Popup
	''' <summary>
	''' List shown inside the popup form. It binds directly to the owner's items, never takes focus,
	''' and closes the popup on Enter or left-button release.
	''' </summary>
	<ToolboxItem(False)> _
	Public Class PopupListBox
		Inherits ListBoxControl
		Private fOwnerForm As PopupListBoxForm
		Public Sub New(ByVal ownerForm As PopupListBoxForm)
			Me.fOwnerForm = ownerForm
			Me.Visible = False
			Me.BorderStyle = BorderStyles.NoBorder
			' Row height is fixed at construction from the style's text height or the configured
			' override.
			Me.ItemHeight = CheckMinItemSize(ItemHeight)
			DataSource = Properties.Items
			MouseHotTrack = False
		End Sub

		Public Overridable Sub ProcessKeyDown(ByVal e As KeyEventArgs)
			' Enter closes the popup; other keys go to the list's own navigation.
			If e.KeyData = Keys.Enter Then
				OwnerEdit.ClosePopup()
			Else
				OnKeyDown(e)
			End If
		End Sub
		Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
			MyBase.OnMouseMove(e)
			' Hot tracking stays off until the first mouse move over the list, then follows
			' HotTrackDropDownItems.
			MouseHotTrack = Me.Properties.HotTrackDropDownItems
		End Sub
		Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
			MyBase.OnMouseUp(e)
			If e.Button = System.Windows.Forms.MouseButtons.Left Then
				' The clicked index is stored on the owning form before ClosePopup runs.
				OwnerForm.LastSelectedIndex = SelectedIndex
				Capture = False
				OwnerEdit.ClosePopup()
			End If
		End Sub
		''' <summary>
		''' Binding manager updates are skipped; the list reads the item collection through
		''' DataSource.
		''' </summary>
		Protected Overrides Sub UpdateBindingManager()
		End Sub
		Protected Overrides ReadOnly Property CanFocusListBox() As Boolean
			Get
				Return False
			End Get
		End Property
		Public ReadOnly Property OwnerForm() As PopupListBoxForm
			Get
				Return fOwnerForm
			End Get
		End Property
		Public ReadOnly Property OwnerEdit() As ComboBoxEdit
			Get
				If OwnerForm IsNot Nothing Then
					Return OwnerForm.OwnerEdit
				End If
				Return Nothing
			End Get
		End Property
		Public ReadOnly Property Properties() As RepositoryItemComboBox
			Get
				If OwnerEdit IsNot Nothing Then
					Return OwnerEdit.Properties
				End If
				Return Nothing
			End Get
		End Property
		Public Overrides Function GetItemText(ByVal index As Integer) As String
			Dim item As Object = GetDisplayItemValue(index)
			Dim res As String = Properties.Items.GetItemDescription(item)
			Return res
		End Function
		Public Overrides ReadOnly Property Style() As DevExpress.Utils.ViewStyle
			Get
				If Properties IsNot Nothing Then
					Return Properties.Style
				End If
				Return MyBase.Style
			End Get
		End Property
		''' <summary>
		''' Height of "Wg" in the style's font plus 3, at least 10; text 13 pixels high gives 16. A
		''' nonzero DropDownItemHeight replaces the computed value entirely.
		''' </summary>
		Protected Overrides Function CheckMinItemSize(ByVal arg As Integer) As Integer
			Dim res As Integer = 10
			Dim gInfo As New DevExpress.Utils.Drawing.GraphicsInfo()
			gInfo.AddGraphics(Nothing)
			Try
				res = Math.Max(Style.CalcTextSize(gInfo.Graphics, Style.StrFormat, "Wg", 0).ToSize().Height + 3, res)
			Finally
				gInfo.ReleaseGraphics()
			End Try
			If Properties.DropDownItemHeight <> 0 Then
				Return Properties.DropDownItemHeight
			End If
			Return res
		End Function
		Public Overridable Function CalcItemWidth(ByVal gInfo As DevExpress.Utils.Drawing.GraphicsInfo, ByVal item As Object) As Integer
			Dim itemText As String = Properties.Items.GetItemDescription(item)
			' Width is the text width plus 5 pixels of padding, so 50-pixel text gives 55.
			Dim res As Integer = 4 + Style.CalcTextSize(gInfo.Graphics, Style.StrFormat, itemText, 0).ToSize().Width + 1
			Return res
		End Function

		''' <summary>
		''' Custom-draw handlers on the repository item get the first chance; if none handles the
		''' item, the background is filled and the text drawn inset by 2 pixels horizontally and 1
		''' vertically.
		''' </summary>
		Protected Overridable Sub DrawComboItem(ByVal e As ListBoxDrawItemEventArgs)
			e.Style = Properties.Style
			Properties.RaiseDropDownCustomDrawItem(e)
			If e.Handled Then
				Return
			End If
			Dim fontBrush As Brush = DrawItemBackground(e)
			Dim bounds As Rectangle = Rectangle.Inflate(e.Bounds, -2, -1)
			Style.DrawString(e.Graphics, GetItemText(e.Index), bounds, fontBrush)
			e.Handled = True
		End Sub

		''' <summary>
		''' Base handlers run first; only items they leave unhandled reach the combo drawing.
		''' </summary>
		Protected Friend Overrides Sub RaiseDrawItem(ByVal e As ListBoxDrawItemEventArgs)
			MyBase.RaiseDrawItem(e)
			If e.Handled Then
				Return
			End If
			DrawComboItem(e)
		End Sub

		''' <summary>
		''' Selected items use the system highlight colors; the text brush returned matches the
		''' chosen background.
		''' </summary>
		Protected Overridable Function DrawItemBackground(ByVal e As ListBoxDrawItemEventArgs) As Brush
			Dim fontBrush As Brush = Style.ForeBrush
			Dim backBrush As Brush = Style.BackBrush
			If (e.State And DrawItemState.Selected) <> 0 Then
				backBrush = SystemBrushes.Highlight
				fontBrush = SystemBrushes.HighlightText
			End If
			Dim bounds As Rectangle = e.Bounds
			e.Graphics.FillRectangle(backBrush, bounds)
			Return fontBrush
		End Function
	End Class
End Namespace


Namespace DevExpress.XtraEditors.Controls
	''' <summary>
	''' Item list for the combo box. It stores unwrapped values, caches value-to-index pairs in a
	''' hashtable, and counts nested BeginUpdate calls so CollectionChanged waits until the
	''' outermost EndUpdate.
	''' </summary>
	<ListBindable(False)> _
	Public Class ComboBoxItemCollection
		Inherits CollectionBase
		Private lockUpdate As Integer
		Private fIndexes As Hashtable
		Private fProperties As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
		Public Sub New(ByVal properties As DevExpress.XtraEditors.Repository.RepositoryItemComboBox)
			Me.fProperties = properties
			Me.fIndexes = New Hashtable()
			Me.lockUpdate = 0
		End Sub
		Protected Overridable ReadOnly Property Properties() As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
			Get
				Return fProperties
			End Get
		End Property
		''' <summary>
		''' Replaces the contents with items from another collection, passed through CloneItem, and
		''' raises one Refresh at the end; Nothing leaves the collection unchanged.
		''' </summary>
		Public Overridable Sub Assign(ByVal collection As ComboBoxItemCollection)
			If collection Is Nothing Then
				Return
			End If
			BeginUpdate()
			Try
				Me.Clear()
				For i As Integer = 0 To collection.Count - 1
					Me.Add(CloneItem(collection(i)))
				Next i
			Finally
				EndUpdate()
			End Try
		End Sub
		Public Overridable Function GetItemDescription(ByVal item As Object) As String
			' Nothing and DBNull display as empty text; every other item uses ToString.
			If item Is Nothing OrElse item Is System.DBNull.Value Then
				Return ""
			End If
			Return item.ToString()
		End Function
		<Description("Gets or sets an item at the specified position.")> _
		Default Public Property Item(ByVal index As Integer) As Object
			Get
				Return Me.List(index)
			End Get
			Set(ByVal value As Object)
				' ComboBoxItem wrappers are stored as their Value, so lookups compare against the
				' inner value.
				Dim unwrappedItem As Object = ExtractItem(value)
				If Not CanAddItem(unwrappedItem) Then
					Return
				End If
				Me.List(index) = unwrappedItem
			End Set
		End Property

		Protected Overridable ReadOnly Property Indexes() As Hashtable
			Get
				Return fIndexes
			End Get
		End Property
		Protected Overridable Function CloneItem(ByVal item As Object) As Object
			Return item
		End Function
		Protected Overridable Function ExtractItem(ByVal item As Object) As Object
			If TypeOf item Is ComboBoxItem Then
				Return (TryCast(item, ComboBoxItem)).Value
			End If
			Return item
		End Function
		Public Overridable Sub BeginUpdate()
			lockUpdate += 1
		End Sub
		''' <summary>
		''' Each EndUpdate pairs with a BeginUpdate; when the count returns to zero a single Refresh
		''' event is raised.
		''' </summary>
		Public Overridable Sub EndUpdate()
			lockUpdate -= 1
			If lockUpdate = 0 Then
				RaiseCollectionChanged(New System.ComponentModel.CollectionChangeEventArgs(System.ComponentModel.CollectionChangeAction.Refresh, Nothing))
			End If
		End Sub
		Public Overridable Function Add(ByVal item As Object) As Integer
			item = ExtractItem(item)
			If Not CanAddItem(item) Then
				Return -1
			End If
			Return Me.List.Add(item)
		End Function
		Public Overridable Sub AddRange(ByVal items() As Object)
			BeginUpdate()
			Try
				For Each item As Object In items
					Add(item)
				Next item
			Finally
				EndUpdate()
			End Try
		End Sub
		Public Overridable Sub Remove(ByVal item As Object)
			Me.List.Remove(item)
		End Sub
		Public Overridable Sub Insert(ByVal index As Integer, ByVal item As Object)
			item = ExtractItem(item)
			If Not CanAddItem(item) Then
				Return
			End If
			Me.List.Insert(index, item)
		End Sub
		''' <summary>
		''' Checks the hashtable cache first, then falls back to a linear search and caches any
		''' position found; Nothing is never cached. The On*Complete overrides below keep the cache
		''' consistent with the list.
		''' </summary>
		Public Overridable Function IndexOf(ByVal item As Object) As Integer
			If item IsNot Nothing AndAlso Me.Indexes.Contains(item) Then
				Return CInt(Me.Indexes(item))
			End If
			Dim index As Integer = Me.List.IndexOf(item)
			If item IsNot Nothing AndAlso index > -1 Then
				Me.Indexes(item) = index
			End If
			Return index
		End Function
		Public Overridable Function Contains(ByVal item As Object) As Boolean
			Return IndexOf(item) <> -1
		End Function
		Protected Overridable Function CanAddItem(ByVal item As Object) As Boolean
			Return True
		End Function
		''' <summary>
		''' Replacing an item moves its cache entry from the old value to the new one.
		''' </summary>
		Protected Overrides Sub OnSetComplete(ByVal index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
			If oldValue IsNot Nothing Then
				Me.Indexes.Remove(oldValue)
			End If
			If newValue IsNot Nothing Then
				Me.Indexes(newValue) = index
			End If
			RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, newValue))
		End Sub
		Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal item As Object)
			' An append only records the new position; an insert elsewhere shifts later items, so
			' the whole cache is dropped and rebuilt lazily. Inserting at 0 into 3 items clears
			' it.
			If index <> Me.Count - 1 Then
				Me.Indexes.Clear()
			Else
				If item IsNot Nothing Then
					Me.Indexes(item) = Me.Count - 1
				End If
			End If
			RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Add, item))
		End Sub
		Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal item As Object)
			' Count has already dropped, so index equal to Count means the last item went and only
			' its entry is removed; otherwise positions shift and the cache is cleared.
			If index <> Me.Count Then
				Me.Indexes.Clear()
			ElseIf item IsNot Nothing Then
				Me.Indexes.Remove(item)
			End If
			RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Remove, item))
		End Sub
		Protected Overrides Sub OnClearComplete()
			Me.Indexes.Clear()
			RaiseCollectionChanged(New CollectionChangeEventArgs(CollectionChangeAction.Refresh, Nothing))
		End Sub
		Protected ReadOnly Property IsLockUpdate() As Boolean
			Get
				Return lockUpdate <> 0
			End Get
		End Property

		Public Event CollectionChanged As System.ComponentModel.CollectionChangeEventHandler
		Protected Overridable Sub RaiseCollectionChanged(ByVal e As System.ComponentModel.CollectionChangeEventArgs)
			' Held back while updates are locked; EndUpdate raises one Refresh instead.
			If IsLockUpdate Then
				Return
			End If
			RaiseEvent CollectionChanged(Me, e)
		End Sub
	End Class
	''' <summary>
	''' Wrapper holding a value; the item collection stores only the wrapped Value.
	''' </summary>
	Public Class ComboBoxItem
		Public Sub New()
			Me.New(Nothing)
		End Sub
		Public Sub New(ByVal val As Object)
			Me.fValue = val
		End Sub
		Private fValue As Object
		<DefaultValue(CType(Nothing, String)), DescriptionAttribute("Gets or sets the value associated with the current item."), EditorAttribute("DevExpress.Utils.Editors.UIObjectEditor, DevExpress.Utils", GetType(UITypeEditor)), _
		TypeConverter(GetType(ObjectEditorTypeConverter))> _
		Public Overridable Property Value() As Object
			Get
				Return fValue
			End Get
			Set(ByVal value As Object)
				' Reference comparison: assigning the same object again skips OnChanged, but an
				' equal, separately boxed value still triggers it.
				If Me.Value Is value Then
					Return
				End If
				fValue = value
				OnChanged()
			End Set
		End Property
		''' <summary>
		''' Empty hook that derived classes can override to react to Value changes.
		''' </summary>
		Protected Overridable Sub OnChanged()
		End Sub
	End Class
End Namespace
