Imports System.ComponentModel

Namespace Infragistics.Win.Misc

	''' <summary>
	''' <see cref="CategoryAttribute"/> class that calls the <see cref="Infragistics.Win.Misc.SR.GetString(String)"/> method to retrieve the localized string for the category.
	''' </summary>
	<AttributeUsageAttribute(AttributeTargets.Assembly Or AttributeTargets.Module Or AttributeTargets.Class _
	        Or AttributeTargets.Struct Or AttributeTargets.Enum Or AttributeTargets.Constructor Or AttributeTargets.Method _
	        Or AttributeTargets.Property Or AttributeTargets.Field Or AttributeTargets.Event Or AttributeTargets.Interface _
	        Or AttributeTargets.Parameter Or AttributeTargets.Delegate Or AttributeTargets.ReturnValue, _
	        AllowMultiple:=False, Inherited:=True)> _
	Friend NotInheritable Class LocalizedCategoryAttribute
		Inherits CategoryAttribute

		' This is the base classes constructor.  This constructor is very helpful for
		' allowing a user to make a case specific attribute if they need to.
		'
		Public Sub New( category As String )
			' The category passed here is a resource key. CategoryAttribute converts it through
			' GetLocalizedString when Category is first read.
			MyBase.New( category )
		End Sub

		' Override the GetLocalizedString and use the SR class to retrieve the string
		' from the satellite assembly.
		'
		Protected Overrides Function GetLocalizedString( value As String ) As String
			' Uses the uncustomized lookup, so property grid categories ignore ResourceCustomizer
			' overrides. A Nothing culture leaves the choice of culture to ResourceManager.
			Return SR.GetUncustomizedString(Nothing, value)
		End Function
	End Class
End Namespace
