' Redirects deserialization lookups for types from any tab control assembly to the tab control
' assembly loaded now, and leaves every other assembly to the base binder.
Imports System

Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinTabs
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Infragistics.Win.UltraWinTabControl.Serialization

	''' <summary>
	''' Custom serialization binder for the tab control suite.
	''' </summary>
	Public Class Binder
		Inherits Infragistics.Win.Serialization.Binder
		''' <summary>
		''' The prefix test matches the assembly name whatever suffix follows it, so each such name
		''' is rebound.
		''' </summary>
		Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
			If (assemblyName Is Nothing) OrElse _
				(Not assemblyName.StartsWith("Infragistics.Win.UltraWinTabControl")) Then
				Return MyBase.BindToType(assemblyName, typeName)
			End If

			Dim bindedType As Type = Nothing
			Try
				assemblyName = GetType(UltraTabControlBase).Assembly.FullName
			Catch
				assemblyName = "Infragistics.Win.UltraWinTabControl.v5.2"
				If Me Is Nothing Then
					Throw
				End If
			End Try

			bindedType = Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))
			' If the type is not found there, the base binder tries again with the rewritten
			' assembly name.
			If bindedType Is Nothing Then
				Return MyBase.BindToType(assemblyName, typeName)
			End If
			Return bindedType
		End Function
	End Class
End Namespace
