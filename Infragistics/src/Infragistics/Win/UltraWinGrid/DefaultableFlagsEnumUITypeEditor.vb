Imports System.Windows.Forms
Imports Infragistics.Shared


Namespace Infragistics.Win.UltraWinGrid


	' Created DefaultableFlagsEnumUITypeEditor since this is needed for
	' Report Builder

    Public Class DefaultableFlagsEnumUITypeEditor
		Inherits FlagsEnumUITypeEditor

        ''' <summary>
        ''' When adding, a Default member fully covered by bitsToCheck triggers a base call with no
        ''' bits, while other bits remove the Default bits first. The final base call always runs.
        ''' </summary>
        Protected Overrides Sub UpdateCheckBoxes(ByVal enumType As System.Type, ByVal list As System.Windows.Forms.CheckedListBox, ByVal bitsToCheck As Long, ByVal add As Boolean)
			If add Then
				' Enum.Parse throws when the enum has no Default member, and the empty Catch then
				' leaves only the plain base update.
				Try
					' If the enum defines a Default member and the passed
					' in bits to check/union includes only this member
					' then uncheck all items in the list
					Dim defaultEnumObj As Object = System.Enum.Parse(enumType, "Default", True)

					If Not defaultEnumObj Is Nothing Then
						Dim val As Long = Convert.ToInt64(defaultEnumObj)

						' A zero Default is skipped because every mask contains it, so the test
						' below would always match.
						If val <> 0 Then
							If val = (val And bitsToCheck) Then
								MyBase.UpdateCheckBoxes(enumType, list, 0, True)
							ElseIf bitsToCheck <> 0 Then
								MyBase.UpdateCheckBoxes(enumType, list, val, False)
							End If
						End If
					End If
				Catch
				End Try
			End If

			MyBase.UpdateCheckBoxes(enumType, list, bitsToCheck, add)
		End Sub


	End Class
End Namespace
