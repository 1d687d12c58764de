Imports System
Imports System.Runtime.Serialization
Imports System.Reflection

Namespace Infragistics.Win.UltraWinDock.Serialization

	''' <summary>
	''' Used to ensure that types serialized out of Version 1 can be resolved to their corresponding types in Version 2.
	''' </summary>
	Public Class Binder : Inherits Infragistics.Win.Serialization.Binder

		''' <summary>
		''' "Unclassed" binding deserializer.
		''' </summary>
		''' <remarks>
		''' <seealso cref="M:System.Runtime.Serialization.Formatter.Binder"/>
		''' </remarks>
		Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type

			' Only UltraWinDock names are redirected here; other names, including other
			' Infragistics.Win ones, go through the base binder's own redirection.
			If assemblyName Is Nothing OrElse Not assemblyName.StartsWith("Infragistics.Win.UltraWinDock") Then

				Return MyBase.BindToType(assemblyName, typeName)
			End If

			Dim type As Type = Nothing
			Try
				' Rewrites the name to the loaded UltraWinDock assembly, so types saved by an
				' older version resolve in the current one.
				assemblyName = GetType(Infragistics.Win.UltraWinDock.UltraDockManager).Assembly.FullName
			Catch
				' Used only if the loaded assembly's name cannot be read.
				assemblyName = "Infragistics.Win.UltraWinDock.v5.2"
			End Try

			type = System.Type.[GetType](String.Format("{0}, {1}", typeName, assemblyName))

			If type Is Nothing Then
				' see if we can resolve with the base
				'
				Return MyBase.BindToType(assemblyName, typeName)
			Else
				Return type
			End If
		End Function ' BindToType

	End Class

End Namespace
