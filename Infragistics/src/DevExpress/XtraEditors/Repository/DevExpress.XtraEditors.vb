' Holds a text editor's settings (casing, maximum length, password character, selection hiding,
' Enter-key validation and mask data) and calls OnPropertiesChanged only when a value really
' changes. Mask edits reach the same notification through the AfterChange handler wired in the
' constructor, gated by UseMaskBox. Key handling decides what the owning TextEdit consumes: arrow
' keys are released at the text edges or when all text is selected, and a fixed set of typing keys
' is added to NeededKeys once loading is over.
Imports System
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.ComponentModel.Design
Imports DevExpress.XtraEditors.Repository
Namespace DevExpress.XtraEditors.Repository
	Public Class RepositoryItemTextEdit
		Inherits RepositoryItem
		Protected fValidateOnEnterKey As Boolean
		Private _hideSelection As Boolean
		Protected fCharacterCasing As CharacterCasing
		Protected fMaxLength As Integer
		Protected fPasswordChar As Char
		Protected fMaskData As DevExpress.XtraEditors.Controls.MaskData
		''' <summary>
		''' Returns the item itself, so item.Properties.X reaches the same settings; the attributes
		''' hide it from the designer and serializer and mark it obsolete.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("You should remove the 'Properties.' string from the call!")> _
		Public ReadOnly Property Properties() As RepositoryItemTextEdit
			Get
				Return Me
			End Get
		End Property
		''' <summary>
		''' Defaults here match the DefaultValue attributes on the matching properties. The MaskData
		''' object is created and subscribed once, so every later mask edit goes through
		''' OnMaskDataChanged.
		''' </summary>
		Public Sub New()
			Me.fValidateOnEnterKey = False
			Me._hideSelection = True
			Me.fPasswordChar = Chr(0)
			Me.fMaxLength = 0
			Me.fCharacterCasing = CharacterCasing.Normal
			Me.fMaskData = New DevExpress.XtraEditors.Controls.MaskData()
			AddHandler fMaskData.AfterChange, AddressOf Me.OnMaskDataChanged
		End Sub
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			MyBase.Dispose(disposing)
		End Sub
		''' <summary>
		''' Fields are written directly, not through the setters, so no per-property notification
		''' fires; BeginUpdate and EndUpdate batch the whole copy. The Finally block closes the
		''' update even on the early return.
		''' </summary>
		Public Overrides Sub Assign(ByVal item As RepositoryItem)
			BeginUpdate()
			Try
				MyBase.Assign(item)
				Dim source As RepositoryItemTextEdit = TryCast(item, RepositoryItemTextEdit)
				' A source of another RepositoryItem type copies only the base settings.
				If source Is Nothing Then
					Return
				End If
				Me.fValidateOnEnterKey = source.ValidateOnEnterKey
				Me.fCharacterCasing = source.CharacterCasing
				Me._hideSelection = source.HideSelection
				Me.fMaxLength = source.MaxLength
				Me.fPasswordChar = source.PasswordChar
				' The mask is copied into this item's own MaskData rather than shared, which keeps
				' the AfterChange handler attached to the object this item owns.
				Me.MaskData.Assign(source.MaskData)
			Finally
				EndUpdate()
			End Try
		End Sub
		''' <summary>
		''' Subclasses can return False to stop mask edits from raising OnPropertiesChanged.
		''' </summary>
		Protected Friend Overridable ReadOnly Property UseMaskBox() As Boolean
			Get
				Return True
			End Get
		End Property
		<Description("Provides access to the object containing the editor's mask settings."), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
		Public Overridable ReadOnly Property MaskData() As DevExpress.XtraEditors.Controls.MaskData
			Get
				Return Me.fMaskData
			End Get
		End Property
		<DefaultValue(True), Description("Gets or sets whether the selection is hidden when moving focus to another control.")> _
		Public Overridable Property HideSelection() As Boolean
			Get
				Return Me._hideSelection
			End Get
			Set(ByVal value As Boolean)
				' Equal values return early, so assigning the current value raises no change
				' notification; every setter below follows the same pattern.
				If Me.HideSelection = value Then
					Return
				End If
				Me._hideSelection = value
				OnPropertiesChanged()
			End Set
		End Property
		<Description("Gets or sets whether to invoke the RepositoryItem.Validating event when pressing the ENTER key."), DefaultValue(False)> _
		Public Overridable Property ValidateOnEnterKey() As Boolean
			Get
				Return Me.fValidateOnEnterKey
			End Get
			Set(ByVal value As Boolean)
				If Me.ValidateOnEnterKey = value Then
					Return
				End If
				Me.fValidateOnEnterKey = value
				OnPropertiesChanged()
			End Set
		End Property
		<DefaultValue(CharacterCasing.Normal), Description("Gets or sets the character casing applied to the editor's content.")> _
		Public Overridable Property CharacterCasing() As CharacterCasing
			Get
				Return Me.fCharacterCasing
			End Get
			Set(ByVal value As CharacterCasing)
				If Me.CharacterCasing = value Then
					Return
				End If
				Me.fCharacterCasing = value
				OnPropertiesChanged()
			End Set
		End Property
		<Description("Gets or sets the maximum number of characters an end-user can enter into the editor."), DefaultValue(0)> _
		Public Overridable Property MaxLength() As Integer
			Get
				Return Me.fMaxLength
			End Get
			Set(ByVal value As Integer)
				If Me.MaxLength = value Then
					Return
				End If
				Me.fMaxLength = value
				OnPropertiesChanged()
			End Set
		End Property
		<Description("Gets or sets the password character displayed instead of actual characters."), DefaultValue(Chr(0))> _
		Public Overridable Property PasswordChar() As Char
			Get
				Return Me.fPasswordChar
			End Get
			Set(ByVal value As Char)
				If Me.PasswordChar = value Then
					Return
				End If
				Me.fPasswordChar = value
				OnPropertiesChanged()
			End Set
		End Property
		''' <summary>
		''' Returns Nothing when the owner is not a TextEdit, which is why callers check it first.
		''' </summary>
		<Browsable(False)> _
		Public Shadows ReadOnly Property OwnerEdit() As TextEdit
			Get
				Return TryCast(MyBase.OwnerEdit, TextEdit)
			End Get
		End Property
		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "TextEdit"
			End Get
		End Property
		''' <summary>
		''' Besides the base handling, the owning TextEdit is told to refresh its text settings.
		''' </summary>
		Protected Overrides Sub OnEnabledChanged()
			MyBase.OnEnabledChanged()
			If Not OwnerEdit Is Nothing Then
				OwnerEdit.OnTextEditPropertiesChanged()
			End If
		End Sub
		Protected Overridable Sub OnMaskDataChanged(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangeEventArgs)
			If UseMaskBox Then
				OnPropertiesChanged()
			End If
		End Sub
		Protected Friend Overridable ReadOnly Property AllowValidateOnEnterKey() As Boolean
			Get
				Return True
			End Get
		End Property
		Protected Friend Overridable ReadOnly Property IsNowReadOnly() As Boolean
			Get
				Return Me.ReadOnly
			End Get
		End Property
		''' <summary>
		''' Extra keys are only considered when an owning TextEdit has its mask box available.
		''' </summary>
		Protected Overridable ReadOnly Property AllowCheckExtraKeys() As Boolean
			Get
				Return Not OwnerEdit Is Nothing AndAlso OwnerEdit.IsMaskBoxAvailable
			End Get
		End Property
		''' <summary>
		''' Returning False lets the key go to the container. Example: with text "abc", no selection
		''' and the caret at 0, Left returns False, and so does Right at 3. With all three
		''' characters selected, either arrow returns False. keyData is compared whole here, so
		''' Shift+Left skips this block.
		''' </summary>
		Public Overrides Function IsNeededKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
			If AllowCheckExtraKeys Then
				If keyData = Keys.Left OrElse keyData = Keys.Right Then
					If OwnerEdit.SelectionLength = OwnerEdit.Text.Length Then
						Return False
					End If
					If keyData = Keys.Left AndAlso OwnerEdit.SelectionStart = 0 AndAlso OwnerEdit.SelectionLength = 0 Then
						Return False
					End If
					If keyData = Keys.Right AndAlso OwnerEdit.SelectionStart = OwnerEdit.Text.Length AndAlso OwnerEdit.SelectionLength = 0 Then
						Return False
					End If
				End If
			End If
			' Modifier bits are stripped so that, for example, Shift+Home matches Home in navKeys.
			Dim key As Keys = keyData And Keys.KeyCode
			If MyBase.IsNeededKey(keyData) Then
				Return True
			End If
			If Not AllowCheckExtraKeys Then
				Return False
			End If
			If Array.IndexOf(navKeys, key) <> -1 Then
				Return True
			End If
			Return False
		End Function
		''' <summary>
		''' Navigation keys the editor claims once the boundary checks above have passed.
		''' </summary>
		Private Shared navKeys As Keys() = {Keys.Left, Keys.Right, Keys.Home, Keys.End}
		Protected Friend Overrides Function IsNeededChar(ByVal ch As Char) As Boolean
			Dim res As Boolean = MyBase.IsNeededChar(ch)
			If res Then
				Return True
			End If
			' Chr(8) is backspace and codes above 31 are non-control characters: 'a' (97) passes,
			' Tab (9) does not.
			If IsNeededTextKeys AndAlso (ch = Chr(8) OrElse ch > Chr(31)) Then
				Return True
			End If
			Return res
		End Function
		''' <summary>
		''' Each key is stored with itself as the value in NeededKeys.
		''' </summary>
		Protected Sub UpdateTextKeys()
			Dim textKeys As Keys() = New Keys() {Keys.F2, Keys.A, Keys.Add, Keys.B, Keys.Back, Keys.C, Keys.Clear, Keys.D, Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9, Keys.Decimal, Keys.Delete, Keys.Divide, Keys.E, Keys.End, Keys.F, Keys.F20, Keys.G, Keys.H, Keys.Home, Keys.I, Keys.Insert, Keys.J, Keys.K, Keys.L, Keys.Left, Keys.M, Keys.Multiply, Keys.N, Keys.NumPad0, Keys.NumPad1, Keys.NumPad2, Keys.NumPad3, Keys.NumPad4, Keys.NumPad5, Keys.NumPad6, Keys.NumPad7, Keys.NumPad8, Keys.NumPad9, Keys.O, Keys.OemBackslash, Keys.OemCloseBrackets, Keys.Oemcomma, Keys.OemMinus, Keys.OemOpenBrackets, Keys.OemPeriod, Keys.OemPipe, Keys.Oemplus, Keys.OemQuestion, Keys.OemQuotes, Keys.OemSemicolon, Keys.Oemtilde, Keys.P, Keys.Q, Keys.R, Keys.Right, Keys.S, Keys.Space, Keys.Subtract, Keys.T, Keys.U, Keys.V, Keys.W, Keys.X, Keys.Y, Keys.Z}
			For Each key As Keys In textKeys
				NeededKeys(key) = key
			Next key
		End Sub
		Protected Friend Overrides Sub InitializeKeys()
			MyBase.InitializeKeys()
			' While IsLoading is set, only the base keys are set up.
			If IsLoading Then
				Return
			End If
			If IsNeededTextKeys Then
				UpdateTextKeys()
			End If
		End Sub
		''' <summary>
		''' True when there is no owner yet or when the owner has a mask box.
		''' </summary>
		Protected Overridable ReadOnly Property IsNeededTextKeys() As Boolean
			Get
				Return OwnerEdit Is Nothing OrElse Not OwnerEdit.MaskBox Is Nothing
			End Get
		End Property
	End Class
End Namespace
