#Region "Imports"

Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel

Imports Infragistics.Win.UltraWinToolbars

#End Region             ' Imports

Namespace Infragistics.Win.UltraWinToolbars.Design

	' <summary>
	' <p class="body">UI Type Editors are called automatically when the user clicks on a property
	' that has a UI Type Editor bound to it in the property grid. The UI Type Editor can alter
	' the property value using an arbitrary UI of the Editor's choosing.</p>
	' <p class="body">The UltraToolbarsManager control uses a UI Type Editor on the OptionSets collection
	' when the "OptionSets" row is selected in the property grid. The control's editor displays 
	' a dlg that allows the user to quickly alter properties in a grid.</p>
	' </summary>
	Public NotInheritable Class OptionSetsCollectionTypeEditor
		Inherits UITypeEditor

		' ************************************************************************** 
		'                               PUBLIC METHODS
		' ************************************************************************** 

#Region "PUBLIC METHODS"

#Region "GetEditStyle"

		''' <summary>
		''' Modal style makes the property grid show an ellipsis button, which opens the dialog
		''' through EditValue.
		''' </summary>
		Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
			Return UITypeEditorEditStyle.Modal
		End Function

#End Region             ' GetEditStyle

#Region "EditValue"

		''' <summary>
		''' The dialog edits the collection in place, so the same instance is handed back to the
		''' property grid in every case.
		''' </summary>
		Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object

			' Without a context instance, a provider and the editor service, no dialog is shown
			' and the value returns unchanged.
			If (Not context Is Nothing) AndAlso (Not context.Instance Is Nothing) AndAlso (Not provider Is Nothing) Then
				Me.edSvc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

				If (Not Me.edSvc Is Nothing) Then

					' A value of any other type is returned untouched.
					Dim optionSetsCollection As OptionSetsCollection = TryCast(value, OptionSetsCollection)

					If optionSetsCollection Is Nothing Then
						Return value
					End If

					' Create an instance of the UI control (the form) and pass the collection
					' of objects to be edited by using the form's constructor.
					Me.editorForm = New OptionSetsCollectionTypeEditorForm(optionSetsCollection)

					' Display the UI control.
					Try
						Me.edSvc.ShowDialog(Me.editorForm)
					Finally
						Me.editorForm.Dispose()
						Me.editorForm = Nothing
					End Try

				End If

			End If

			' Return the collection value back to the propertygrid

			Return value

		End Function

#End Region             ' EditValue

#End Region             ' PUBLIC METHODS

		' ************************************************************************** 
		'                                     DATA MEMBERS
		' ************************************************************************** 

#Region "DATA MEMBERS"

		Private edSvc As IWindowsFormsEditorService = Nothing
		Private editorForm As OptionSetsCollectionTypeEditorForm = Nothing

#End Region             ' DATA MEMBERS

	End Class                        ' OptionSetsCollectionTypeEditor

End Namespace
