Imports System
Imports System.Runtime.Serialization
Imports System.Reflection

Namespace Infragistics.Win.Serialization

	''' <summary>
	''' Used to ensure that types serialized out of Version 1 can be resolved to their corresponding types in Version 2.
	''' </summary>
	Public Class Binder : Inherits Infragistics.Shared.Serialization.Binder

		''' <summary>
		''' "Unclassed" binding deserializer.
		''' </summary>
		''' <remarks>
		''' <seealso cref="M:System.Runtime.Serialization.Formatter.Binder"/>
		''' </remarks>
		Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type

			' Names outside this library family, and a null name, go to the base binder unchanged.
			If   assemblyName Is Nothing OrElse Not assemblyName.StartsWith("Infragistics.Win") Then
				Return MyBase.BindToType(assemblyName, typeName)
			End If

			Dim type As Type = Nothing
			Dim savedAssemblyName As String = assemblyName

			Try
				' The saved assembly name, whatever version it carries, is replaced with the one
				' loaded now, so types saved by an older version resolve to current ones.
				assemblyName = GetType(Infragistics.Win.Appearance).Assembly.FullName
			Catch
				' Used only if the loaded assembly's name cannot be read.
				assemblyName = "Infragistics.Win.v5.2"
			End Try

			type = System.Type.[GetType](String.Format("{0}, {1}", typeName, assemblyName))
			If type Is Nothing Then
				' The base binder receives the saved assembly name, not the rewritten one.
				Return MyBase.BindToType(savedAssemblyName, typeName)
			Else
				Return type
			End If
		End Function

	End Class

End Namespace
