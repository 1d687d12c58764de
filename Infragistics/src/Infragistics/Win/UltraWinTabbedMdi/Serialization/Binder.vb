' Redirects deserialization type lookups for assemblies whose name starts with
' "Infragistics.Win.UltraWinTabbedMdi" to the assembly that contains UltraTabbedMdiManager. The
' type is built from "typeName, assemblyName"; the base binder handles other assemblies and any
' type that cannot be resolved.
Namespace Infragistics.Win.UltraWinTabbedMdi.Serialization

    Public Class Binder
        Inherits Infragistics.Win.Serialization.Binder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If assemblyName Is Nothing OrElse Not assemblyName.StartsWith("Infragistics.Win.UltraWinTabbedMdi") Then
                Return MyBase.BindToType(assemblyName, typeName)
            End If

            Dim boundType As Type = Nothing
            Try
                ' If reading the loaded assembly's name raises a SecurityException, a fixed
                ' assembly name is used instead.
                assemblyName = GetType(UltraTabbedMdiManager).Assembly.FullName
            Catch ex As System.Security.SecurityException
                assemblyName = "Infragistics.Win.UltraWinTabbedMdi.v5.2"
            End Try

            Dim format As String = "{0}, {1}"
            Dim args(1) As Object
            args(0) = typeName
            args(1) = assemblyName
            boundType = Type.GetType(String.Format(Nothing, format, args))
            If boundType Is Nothing Then
                Return MyBase.BindToType(assemblyName, typeName)
            End If
            Return boundType
        End Function

        Public Sub New()
        End Sub
    End Class

End Namespace
