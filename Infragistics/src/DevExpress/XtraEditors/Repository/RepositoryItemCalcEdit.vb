' Holds the settings of a calculator editor: whether the dropdown shows a close button and how
' many fraction digits values are rounded to. While the popup is closed, or no owner editor
' exists, GetDisplayText rounds decimal values to Precision. While the popup is open, it shows the
' calculator's own text instead. Assign copies both settings inside one BeginUpdate/EndUpdate
' batch.
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Popup

Namespace DevExpress.XtraEditors.Repository
	Public Class RepositoryItemCalcEdit
		Inherits RepositoryItemPopupBase

		#Region "ShowCloseButton"
		Private _showCloseButton As Boolean = False
		<DefaultValue(False), Description("Gets or sets the value indicating whether the close button should be displayed in the dropdown window.")> _
		Public Property ShowCloseButton() As Boolean
			Get
				Return _showCloseButton
			End Get
			Set(ByVal value As Boolean)
				If ShowCloseButton = value Then
					Return
				End If
				_showCloseButton = value
				OnPropertiesChanged()
			End Set
		End Property
		#End Region

		#Region "Precision"
		Private _precision As Integer = 6
		<DefaultValue(6), Description("Gets or sets the maximum number of digits displayed to the right of the decimal point.")> _
		Public Property Precision() As Integer
			Get
				Return _precision
			End Get
			Set(ByVal value As Integer)
				' Values outside 2 to 28 are ignored without error and the previous precision
				' stays. 28 is also the largest digit count Decimal.Round accepts.
				If value < 2 OrElse value > 28 Then
					Return
				End If
				_precision = value
				OnPropertiesChanged()
			End Set
		End Property
		#End Region

		Public Overrides Sub Assign(ByVal item As RepositoryItem)
			Dim source As RepositoryItemCalcEdit = TryCast(item, RepositoryItemCalcEdit)
			BeginUpdate()
			Try
				MyBase.Assign(item)
				' A Return inside Try still reaches Finally, so EndUpdate runs. A source that is
				' not a calculator item copies only the base settings.
				If source Is Nothing Then
					Return
				End If
				' The fields are written directly, so the setters' range check and per-property
				' notifications are skipped. The update batch covers the change instead.
				_precision = source.Precision
				_showCloseButton = source.ShowCloseButton
			Finally
				EndUpdate()
			End Try
		End Sub

		Protected Friend Overrides ReadOnly Property AllowInputOnOpenPopup() As Boolean
			Get
				Return False
			End Get
		End Property

		<Browsable(False), Obsolete("You should remove the 'Properties.' string from the call!"), EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
		Public Shadows ReadOnly Property Properties() As RepositoryItemCalcEdit
			Get
				' Returns the item itself, so code calling Properties.X on the item still
				' compiles.
				Return Me
			End Get
		End Property
		<Browsable(False)> _
		Public Shadows ReadOnly Property OwnerEdit() As CalcEdit
			Get
				Return TryCast(MyBase.OwnerEdit, CalcEdit)
			End Get
		End Property
		<Browsable(False)> _
		Public Overrides ReadOnly Property EditorTypeName() As String
			Get
				Return "CalcEdit"
			End Get
		End Property
		<Browsable(False)> _
		Public Overrides ReadOnly Property DefaultAlignment() As HorzAlignment
			Get
				Return HorzAlignment.Far
			End Get
		End Property

		Protected Friend Overrides Function GetDisplayText(ByVal format As FormatInfo, ByVal editValue As Object) As String
			If OwnerEdit Is Nothing Then
				If TypeOf editValue Is Decimal Then
					Return MyBase.GetDisplayText(format, CheckMaxFractionLength(CType(editValue, Decimal)))
				End If
				Return MyBase.GetDisplayText(format, editValue)
			End If

			If Not OwnerEdit.IsPopupOpen Then
				If TypeOf editValue Is Decimal Then
					Return MyBase.GetDisplayText(format, CheckMaxFractionLength(CType(editValue, Decimal)))
				End If
				Return MyBase.GetDisplayText(format, editValue)
			End If
			' In the error status, the calculator's text is shown unchanged.
			If OwnerEdit.PopupForm.Status = CalcStatus.Error Then
				Return OwnerEdit.PopupForm.DisplayText
			End If
			' While the popup is open, a number without a fraction part gets the decimal separator
			' appended. For example, "12" shows as 12 followed by the separator.
			If OwnerEdit.PopupForm.DisplayText.IndexOf(CalcEdit.DecimalSeparator) = -1 Then
				Return OwnerEdit.PopupForm.DisplayText & CalcEdit.DecimalSeparator
			End If
			Return OwnerEdit.PopupForm.DisplayText
		End Function


		Protected Friend Overridable Function CheckMaxFractionLength(ByVal num As Decimal) As Decimal
			' With Precision 6, 1.23456789 becomes 1.234568. Decimal.Round rounds exact halves to
			' the even digit.
			Return [Decimal].Round(num, Precision)
		End Function

		Protected Overrides Sub InitializePopupKeys()
			MyBase.InitializePopupKeys()
			' Registers Enter and Ctrl+Enter as keys the popup needs, each mapped to itself.
			NeededKeys(Keys.Enter) = Keys.Enter
			NeededKeys(Keys.Enter Or Keys.Control) = Keys.Enter Or Keys.Control
		End Sub
	End Class
End Namespace
