Imports System
Imports System.Resources
Namespace Infragistics.Win.UltraWinGrid
'	/// <summary>
'	/// Helper class used to return a string for the ToString
'	/// method. This can be used to return localized strings
'	/// in the property grid list.
'	/// </summary>
'	/// <remarks>Couldn't use System.CLR.LocalizableString
'	/// since all it does is look up the string in the *application's* resx files</remarks>
	Friend Class LocalizedResourceGetter 
	
		''' <summary>
		''' Resource key handed to SR.GetString, fixed once in the constructor.
		''' </summary>
		Friend resourceName As String = Nothing
		Friend Sub New(ByVal resourceName As String)
			Me.resourceName = resourceName
		End Sub 'New
	
		''' <summary>
		''' Looks the string up on each call rather than caching text at construction.
		''' </summary>
		Public Overrides Function ToString() As String 
		
			Return SR.GetString(resourceName)
		End Function 'ToString
	End Class 'LocalizedResourceGetter
End Namespace 'Infragistics.Win.UltraWinGrid
