' Holds a spin editor's settings: which editor button acts as the spin button, whether that button
' is laid out vertically or horizontally, and whether the Up and Down arrow keys need Ctrl to
' change the value. Each setter returns early when the value is unchanged and otherwise raises
' OnPropertiesChanged so that owners refresh. UseCtrlIncrement also rebuilds the key map through
' InitializeKeys before it notifies. Assign copies the three fields inside a BeginUpdate/EndUpdate
' pair, so the base copy and these fields are reported as one change.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Drawing
Imports Microsoft.Win32
Imports DevExpress.XtraEditors.Popup
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Win
Imports DevExpress.Utils.Design
Imports DevExpress.XtraEditors.ViewInfo

Namespace DevExpress.XtraEditors.Repository

	''' <summary>
	''' Base class for a repository item representing a spinner with buttons.
	''' </summary>
	<ToolboxItem(False)> _
	Public Class RepositoryItemBaseSpinEdit
		Inherits RepositoryItemButtonEdit

		''' <summary>
		''' These defaults match the DefaultValue attributes below: the first button, vertical
		''' layout, and Ctrl required for the arrow keys.
		''' </summary>
		Public Sub New()
			_spinButtonIndex = 0
			_useCtrlIncrement = True
			_spinStyle = SpinStyles.Vertical
		End Sub

		''' <summary>
		''' Returns the item itself, so calls written as item.Properties.X still compile; it is
		''' hidden from the property grid and from serialization.
		''' </summary>
		<Browsable(False), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Obsolete("You should remove the 'Properties.' string from the call!")> _
		Public ReadOnly Property Properties() As RepositoryItemBaseSpinEdit
			Get
				Return Me
			End Get
		End Property

		''' <summary>
		''' EndUpdate sits in Finally so the update count is balanced even when the base copy
		''' throws. When the source is not a spin item, only the base settings are copied.
		''' </summary>
		Public Overrides Sub Assign(ByVal item As RepositoryItem)
			Dim source As RepositoryItemBaseSpinEdit = TryCast(item, RepositoryItemBaseSpinEdit)
			BeginUpdate()
			Try
				MyBase.Assign(item)
				If source Is Nothing Then
					Return
				End If
				Me._spinButtonIndex = source.SpinButtonIndex
				Me._spinStyle = source.SpinStyle
				Me._useCtrlIncrement = source.UseCtrlIncrement
			Finally
				EndUpdate()
			End Try
		End Sub

		Private _spinButtonIndex As Integer
		Private _useCtrlIncrement As Boolean
		Private _spinStyle As SpinStyles

		''' <summary>
		''' Gets or sets the spin button's orientation.
		''' </summary>
		<DefaultValue(SpinStyles.Vertical), Description("Gets or sets the spin button's orientation.")> _
		Public Property SpinStyle() As SpinStyles
			Get
				Return Me._spinStyle
			End Get
			Set(ByVal value As SpinStyles)
				If Me.SpinStyle = value Then
					Return
				End If
				Me._spinStyle = value
				Me.OnPropertiesChanged()
			End Set
		End Property

		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "BaseSpinEdit"
			End Get
		End Property

		''' <summary>
		''' Gets or sets a value specifying which editor button is the spin button used to increment or decrement the edited value.
		''' </summary>
		<DefaultValue(0), Description("Gets or sets a value specifying which editor button is the spin button used to increment or decrement the edited value.")> _
		Public Overridable Property SpinButtonIndex() As Integer
			Get
				Return Me._spinButtonIndex
			End Get
			Set(ByVal value As Integer)
				' While loading, the clamp is skipped because Buttons may not be filled yet.
				' Otherwise the index is capped at the last button: with 2 buttons, 5 becomes 1.
				' With no buttons, Count - 1 is -1, and the next check raises it to 0.
				If Not IsLoading AndAlso value >= Buttons.Count Then
					value = Buttons.Count - 1
				End If
				If value < 0 Then
					value = 0
				End If
				If Me.SpinButtonIndex = value Then
					Return
				End If
				Me._spinButtonIndex = value
				Me.OnPropertiesChanged()
			End Set
		End Property

		''' <summary>
		''' Designer serialization hook. With no owner, the value is written only when it is False,
		''' because the field's default is True. With an owner, it is written only when it differs
		''' from the owner's DefaultUseCtrlIncrement. The DirectCast requires the owner to be a
		''' BaseSpinEdit.
		''' </summary>
		Private Function ShouldSerializeUseCtrlIncrement() As Boolean
			Return If(Me.OwnerEdit Is Nothing, (Not Me.UseCtrlIncrement), (Not (Me.UseCtrlIncrement = DirectCast(Me.OwnerEdit, BaseSpinEdit).DefaultUseCtrlIncrement)))
		End Function

		''' <summary>
		''' Gets or sets a value specifying how keyboard keys are used to change the editor's value.
		''' </summary>
		<Description("Gets or sets a value specifying how keyboard keys are used to change the editor's value.")> _
		Public Overridable Property UseCtrlIncrement() As Boolean
			Get
				Return Me._useCtrlIncrement
			End Get
			Set(ByVal value As Boolean)
				If Me.UseCtrlIncrement = value Then
					Return
				End If
				Me._useCtrlIncrement = value
				InitializeKeys()
				Me.OnPropertiesChanged()
			End Set
		End Property

		''' <summary>
		''' For example, with UseCtrlIncrement True this returns the combined flags Keys.Control Or
		''' Keys.Up, so a plain Up press does not count.
		''' </summary>
		Protected Friend Overridable ReadOnly Property IncrementKey() As Keys
			Get
				If Not Me.UseCtrlIncrement Then
					Return Keys.Up
				End If
				Return Keys.Control Or Keys.Up
			End Get
		End Property

		Protected Friend Overridable ReadOnly Property DecrementKey() As Keys
			Get
				If Not Me.UseCtrlIncrement Then
					Return Keys.Down
				End If
				Return Keys.Control Or Keys.Down
			End Get
		End Property

		''' <summary>
		''' Runs the base registration first, then adds the current increment and decrement keys to
		''' NeededKeys, keyed by their own value. While loading, these two keys are not added.
		''' </summary>
		Protected Friend Overrides Sub InitializeKeys()
			MyBase.InitializeKeys()
			If IsLoading Then
				Return
			End If
			NeededKeys(Me.IncrementKey) = Me.IncrementKey
			NeededKeys(Me.DecrementKey) = Me.DecrementKey
		End Sub

	End Class
End Namespace
