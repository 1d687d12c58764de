' Turns a category key into display text by looking it up in SR once, falling back to the key
' itself when no resource is found.
Imports System.ComponentModel

Namespace Infragistics.Win.Misc

	Friend Class LocalizedCategoryAttribute : Inherits CategoryAttribute

		Private bReplaced As Boolean = False

		Public Sub New(ByVal category As String)
			MyBase.New(category)
		End Sub


		Protected Overrides Function GetLocalizedString(ByVal value As String) As String
			' Only the first call looks up; later calls return the value unchanged.
			If Not bReplaced Then
				bReplaced = True
				Dim lookupString As String = SR.LookupResource(value)
				If lookupString IsNot Nothing Then
					Return lookupString
				End If

			End If
			Return value
		End Function

	End Class

End Namespace
