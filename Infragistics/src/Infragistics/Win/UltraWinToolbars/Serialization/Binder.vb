' Redirects serialized type names from any assembly whose name starts with
' "Infragistics.Win.UltraWinToolbars" to the assembly that holds UltraToolbarsManager. The type
' can then resolve whatever assembly name was stored. All other assemblies, and a null name, go
' straight to the base binder.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel.Design.Serialization

Imports Infragistics.Win

Imports Infragistics.Win.UltraWinToolbars

#End Region

Namespace Infragistics.Win.UltraWinToolbars.Serialization


	Public Class Binder
        Inherits Infragistics.Win.Serialization.Binder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
            ' A null name cannot be prefix-checked, so the base binder handles it.
            If assemblyName Is Nothing Then
                Return MyBase.BindToType(assemblyName, typeName)
            ElseIf Not assemblyName.StartsWith("Infragistics.Win.UltraWinToolbars") Then
                Return MyBase.BindToType(assemblyName, typeName)
            End If

            Dim returnType As Type = Nothing



            ' Swaps in the full name of the loaded toolbars assembly; if that fails, a fixed name
            ' is used instead.
            Try
                assemblyName = GetType(UltraToolbarsManager).Assembly.FullName
            Catch
                assemblyName = "Infragistics.Win.UltraWinToolbars.v5.2"
            End Try

            ' Builds an assembly-qualified name such as "TypeName, AssemblyFullName". If no type
            ' is found, the base binder tries again with the rewritten assembly name.
            returnType = Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))
            If returnType Is Nothing Then
                Return MyBase.BindToType(assemblyName, typeName)
            End If
            Return returnType

        End Function

        Public Sub New()
        End Sub
    End Class

End Namespace
