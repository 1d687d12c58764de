' Holds the settings of a multi-line text editor: word wrap, a fixed line count, whether Tab and
' Enter are typed into the text, and which scroll bars appear. Each setter ignores unchanged
' values and otherwise calls OnPropertiesChanged. Assign copies all of these from another memo
' item inside BeginUpdate/EndUpdate. InitializeKeys and IsNeededKey decide which keys the editor
' keeps for itself instead of passing them to the container.
#Region "Using"
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Windows.Forms
#End Region

Namespace DevExpress.XtraEditors.Repository
#Region "RepositoryItemMemoEdit"
	Public Class RepositoryItemMemoEdit
		Inherits RepositoryItemTextEdit
		''' <summary>
		''' Returns the item itself, so older code that writes Properties.WordWrap still compiles
		''' but is flagged as obsolete.
		''' </summary>
		<ObsoleteAttribute("You should remove the 'Properties.' string from the call!"), Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never)> _
		Public Shadows ReadOnly Property Properties() As RepositoryItemMemoEdit
			Get
				Return Me
			End Get
		End Property
		''' <summary>
		''' These initial values match the DefaultValue attributes on the properties, so the
		''' designer does not serialize untouched settings.
		''' </summary>
		Public Sub New()
			linesCountCore = 0
			wordWrapCore = True
			acceptsTabCore = False
			acceptsReturnCore = True
			scrollBarsCore = System.Windows.Forms.ScrollBars.Vertical
		End Sub
		Protected Friend Overrides ReadOnly Property UseMaskBox() As Boolean
			Get
				Return False
			End Get
		End Property
		''' <summary>
		''' The update bracket combines the base copy and the memo fields into one change; Finally
		''' ends the update even when the early Return runs for a non-memo source.
		''' </summary>
		Public Overrides Sub Assign(ByVal item As RepositoryItem)
			Dim source As RepositoryItemMemoEdit = TryCast(item, RepositoryItemMemoEdit)
			BeginUpdate()
			Try
				' Base settings are copied from any RepositoryItem, and only the memo-specific
				' fields need a RepositoryItemMemoEdit source.
				MyBase.Assign(item)
				If source Is Nothing Then
					Return
				End If
				' Writes the backing fields directly, so the setters' per-property change
				' notifications are skipped while updating.
				acceptsReturnCore = source.AcceptsReturn
				acceptsTabCore = source.AcceptsTab
				linesCountCore = source.LinesCount
				scrollBarsCore = source.ScrollBars
				wordWrapCore = source.WordWrap
			Finally
				EndUpdate()
			End Try
		End Sub
		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "MemoEdit"
			End Get
		End Property
		<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Shadows ReadOnly Property AutoHeight() As Boolean
			Get
				Return False
			End Get
		End Property
		<DefaultValue(True), Description("Gets or sets a value specifying whether text is automatically wrapped at an editor's right margin.")> _
		Public Property WordWrap() As Boolean
			Get
				Return wordWrapCore
			End Get
			Set(ByVal value As Boolean)
				If WordWrap = value Then
					Return
				End If
				wordWrapCore = value
				OnPropertiesChanged()
			End Set
		End Property
		Private wordWrapCore As Boolean
		<Description("Gets or sets the number of lines to be displayed in a memo editor when it acts as an in-place control."), DefaultValue(0)> _
		Public Property LinesCount() As Integer
			Get
				Return linesCountCore
			End Get
			Set(ByVal value As Integer)
				' Any value below 1 is stored as 0, so -5 and 0 both become 0; the view info
				' treats 0 as sizing to the text instead of to a fixed number of lines.
				If value < 1 Then
					value = 0
				End If
				If LinesCount = value Then
					Return
				End If
				linesCountCore = value
				OnPropertiesChanged()
			End Set
		End Property
		Private linesCountCore As Integer
		<DefaultValue(False), Description("Gets or sets a value specifying whether a user can insert tab characters into text.")> _
		Public Property AcceptsTab() As Boolean
			Get
				Return acceptsTabCore
			End Get
			Set(ByVal value As Boolean)
				If AcceptsTab = value Then
					Return
				End If
				acceptsTabCore = value
				OnPropertiesChanged()
			End Set
		End Property
		Private acceptsTabCore As Boolean
		<Description("Gets or sets a value specifying whether return characters can be inserted into text."), DefaultValue(True)> _
		Public Property AcceptsReturn() As Boolean
			Get
				Return acceptsReturnCore
			End Get
			Set(ByVal value As Boolean)
				If AcceptsReturn = value Then
					Return
				End If
				acceptsReturnCore = value
				OnPropertiesChanged()
			End Set
		End Property
		Private acceptsReturnCore As Boolean
		<Description("Gets or sets a value indicating which scrollbars are displayed."), DefaultValue(System.Windows.Forms.ScrollBars.Vertical)> _
		Public Property ScrollBars() As System.Windows.Forms.ScrollBars
			Get
				Return scrollBarsCore
			End Get
			Set(ByVal value As System.Windows.Forms.ScrollBars)
				If ScrollBars = value Then
					Return
				End If
				scrollBarsCore = value
				OnPropertiesChanged()
			End Set
		End Property
		Private scrollBarsCore As System.Windows.Forms.ScrollBars
		''' <summary>
		''' The base keys are kept. While loading, no memo keys are added, because AcceptsReturn and
		''' AcceptsTab may not be set yet.
		''' </summary>
		Protected Friend Overrides Sub InitializeKeys()
			MyBase.InitializeKeys()
			If IsLoading Then
				Return
			End If
			If AcceptsReturn Then
				NeededKeys(Keys.Enter) = Keys.Enter
			End If
			If AcceptsTab Then
				NeededKeys(Keys.Tab) = Keys.Tab
			End If
			' Up and Down always stay with the editor so they move the caret between lines instead
			' of leaving the control.
			NeededKeys(Keys.Up) = Keys.Up
			NeededKeys(Keys.Down) = Keys.Down
		End Sub
		Public Overrides Function IsNeededKey(ByVal keyData As Keys) As Boolean
			' Checked before the base call, so Ctrl+Enter goes to the container even if the base
			' would claim it.
			If keyData = (Keys.Control Or Keys.Enter) Then
				Return False
			End If
			If MyBase.IsNeededKey(keyData) Then
				Return True
			End If
			' Page keys are claimed in addition to whatever the base accepts, so they scroll the
			' memo text.
			If keyData = Keys.PageUp OrElse keyData = Keys.PageDown Then
				Return True
			End If
			Return False
		End Function
	End Class
#End Region
End Namespace
