' Holds the active provider of user-interface strings for the editors, kept in one shared field
' and started with a resource-based localizer. Assigning Active replaces that provider and raises
' ActiveChanged so listeners can refresh their captions. The base class returns built-in English
' text for each StringId. EditResLocalizer overrides the lookup to read keyed strings from a
' ResourceManager, and reports the current UI culture as its language.
Imports System
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Controls
	<ToolboxItem(False)> _
	Public Class Localizer
		Public Shared Event ActiveChanged As EventHandler

		''' <summary>
		''' Initialized once per AppDomain, so Active is never Nothing, even before any assignment.
		''' </summary>
		Private Shared activeCore As Localizer = CreateDefaultLocalizer()


		<Browsable(False)> _
		Public Shared Property Active() As Localizer
			Get
				Return activeCore
			End Get
			Set(ByVal value As Localizer)
				' Assigning Nothing restores a new default localizer instead of leaving the field
				' empty, so callers such as the navigator text can always call
				' Active.GetLocalizedString without a null check.
				If value Is Nothing Then
					activeCore = CreateDefaultLocalizer()
				Else
					activeCore = value
				End If
				' Raised on every assignment, including Nothing and a re-assignment of the same
				' instance.
				RaiseActiveChanged()
			End Set
		End Property

		''' <summary>
		''' Public so code that changes a localizer's strings in place can notify listeners without
		''' replacing Active; the current Active instance is passed as the sender.
		''' </summary>
		Public Shared Sub RaiseActiveChanged()
			RaiseEvent ActiveChanged(Active, EventArgs.Empty)
		End Sub

		Public Shared Function CreateDefaultLocalizer() As Localizer
			Return New EditResLocalizer()
		End Function

		<Description("Gets a value indicating which language is currently used for the editors' interface.")> _
		Public Overridable ReadOnly Property Language() As String
			Get
				Return "English"
			End Get
		End Property

		''' <summary>
		''' Each id maps to a fixed English string; StringId.None and any id not listed here both
		''' return an empty string.
		''' </summary>
		Public Overridable Function GetLocalizedString(ByVal id As StringId) As String
			Select Case id
				Case StringId.None
					Return ""
				Case StringId.CaptionError
					Return "Error"
				Case StringId.InvalidValueText
					Return "Invalid Value"
				Case StringId.CheckChecked
					Return "Checked"
				Case StringId.CheckUnchecked
					Return "Unchecked"
				Case StringId.CheckIndeterminate
					Return "Indeterminate"
				Case StringId.DateEditToday
					Return "Today"
				Case StringId.DateEditClear
					Return "Clear"
				' The ampersand marks the following letter as the Windows Forms keyboard access
				' key, so the button shows "OK" with O underlined.
				Case StringId.OK
					Return "&OK"
				Case StringId.Cancel
					Return "&Cancel"
				Case StringId.NavigatorFirstButtonHint
					Return "First"
				Case StringId.NavigatorPreviousButtonHint
					Return "Previous"
				Case StringId.NavigatorPreviousPageButtonHint
					Return "Previous Page"
				Case StringId.NavigatorNextButtonHint
					Return "Next"
				Case StringId.NavigatorNextPageButtonHint
					Return "Next Page"
				Case StringId.NavigatorLastButtonHint
					Return "Last"
				Case StringId.NavigatorAppendButtonHint
					Return "Append"
				Case StringId.NavigatorRemoveButtonHint
					Return "Delete"
				Case StringId.NavigatorEditButtonHint
					Return "Edit"
				Case StringId.NavigatorEndEditButtonHint
					Return "End Edit"
				Case StringId.NavigatorCancelEditButtonHint
					Return "Cancel Edit"
				' A composite format used with String.Format: {0} is the current record and {1}
				' the record count, so 4 and 10 give "Record 4 of 10".
				Case StringId.NavigatorTextStringFormat
					Return "Record {0} of {1}"
				Case StringId.PictureEditMenuCut
					Return "Cut"
				Case StringId.PictureEditMenuCopy
					Return "Copy"
				Case StringId.PictureEditMenuPaste
					Return "Paste"
				Case StringId.PictureEditMenuDelete
					Return "Delete"
				Case StringId.PictureEditMenuLoad
					Return "Load"
				Case StringId.PictureEditMenuSave
					Return "Save"
				' Standard file-dialog filter syntax: each pair separated by "|" is a display name
				' followed by its semicolon-separated wildcard patterns.
				Case StringId.PictureEditOpenFileFilter
					Return "Bitmap Files (*.bmp)|*.bmp|Graphics Interchange Format (*.gif)|*.gif|JPEG File Interchange Format (*.jpg;*.jpeg)|*.jpg;*.jpeg|Icon Files (*.ico)|*.ico|All Picture Files |*.bmp;*.gif;*.jpg;*.jpeg;*.ico;*.png;*.tif|All Files |*.*"
				Case StringId.PictureEditSaveFileFilter
					Return "Bitmap Files (*.bmp)|*.bmp|Graphics Interchange Format (*.gif)|*.gif|JPEG File Interchange Format (*.jpg)|*.jpg"
				Case StringId.PictureEditOpenFileTitle
					Return "Open"
				Case StringId.PictureEditSaveFileTitle
					Return "Save As"
				Case StringId.PictureEditOpenFileError
					Return "Wrong picture format"
				Case StringId.PictureEditOpenFileErrorCaption
					Return "Open error"
				Case StringId.LookUpEditValueIsNull
					Return "[EditValue is null]"
				Case StringId.LookUpInvalidEditValueType
					Return "Invalid LookUpEdit EditValue type."
				' Worded for a three-button Yes/No/Cancel prompt; the explanation lines map each
				' button to its effect on the masked value.
				Case StringId.MaskBoxValidateError
					Return "The entered value is incomplete.  Do you want to correct it?" & vbCrLf & vbCrLf & "Yes - return to the editor and correct the value." & vbCrLf & "No - leave the value as is." & vbCrLf & "Cancel - reset to the previous value." & vbCrLf & ""
				Case StringId.UnknownPictureFormat
					Return "Unknown picture format"
				Case StringId.DataEmpty
					Return "Data empty"
				Case StringId.NotValidArrayLength
					Return "Not valid array length."
				Case StringId.ImagePopupEmpty
					Return "(Empty)"
				Case StringId.ImagePopupPicture
					Return "(Picture)"
				Case StringId.ColorTabCustom
					Return "Custom"
				Case StringId.ColorTabWeb
					Return "Web"
				Case StringId.ColorTabSystem
					Return "System"
				Case StringId.CalcButtonMC
					Return "MC"
				Case StringId.CalcButtonMR
					Return "MR"
				Case StringId.CalcButtonMS
					Return "MS"
				Case StringId.CalcButtonMx
					Return "M+"
				Case StringId.CalcButtonSqrt
					Return "sqrt"
				Case StringId.CalcButtonBack
					Return "Back"
				Case StringId.CalcButtonCE
					Return "CE"
				Case StringId.CalcButtonC
					Return "C"
				Case StringId.CalcError
					Return "Calculation Error"

				Case Else
					Return ""
			End Select
		End Function


	End Class

	#Region "EditResLocalizer"
	Public Class EditResLocalizer
		Inherits Localizer
		''' <summary>
		''' Calls an Overridable method from the constructor; in a subclass override, that
		''' subclass's own field initializers have not run yet.
		''' </summary>
		Public Sub New()
			CreateResourceManager()
		End Sub

		''' <summary>
		''' This initializer runs before the constructor body, so it does not overwrite the manager
		''' created in New.
		''' </summary>
		Private managerCore As System.Resources.ResourceManager = Nothing
		Protected Overridable Sub CreateResourceManager()
			' Releases the previous manager's cached resource sets when the manager is recreated.
			If managerCore IsNot Nothing Then
				managerCore.ReleaseAllResources()
			End If
			managerCore = New System.Resources.ResourceManager("DevExpress.XtraEditors.XtraEditors.LocalizationRes", Me.GetType().Assembly)
		End Sub
		Protected Overridable ReadOnly Property Manager() As System.Resources.ResourceManager
			Get
				Return managerCore
			End Get
		End Property
		Public Overrides ReadOnly Property Language() As String
			Get
				Return System.Globalization.CultureInfo.CurrentUICulture.Name
			End Get
		End Property
		''' <summary>
		''' Builds the key "StringId." plus the enum member name, so CaptionError looks up
		''' "StringId.CaptionError"; a key missing from the resources yields an empty string rather
		''' than Nothing.
		''' </summary>
		Public Overrides Function GetLocalizedString(ByVal id As StringId) As String
			If id = StringId.None Then
				Return ""
			End If
			Dim key As String = "StringId." & id.ToString()
			Dim str As String = Manager.GetString(key)
			If str Is Nothing Then
				str = ""
			End If
			Return str
		End Function
	End Class
	#End Region
End Namespace
