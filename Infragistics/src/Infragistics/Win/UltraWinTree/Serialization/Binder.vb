Imports System.Reflection

Namespace Infragistics.Win.UltraWinTree.Serialization
    ''' <summary>
    ''' Strictly for back-compatibility (see <see cref="Serialization.Binder.BindToType(System.String, System.String)"/>.
    ''' </summary>
    Public Class Binder
        Inherits Infragistics.Win.Serialization.Binder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As System.Type
            ' we only need to map something if this is a version 2002 object
            If Nothing Is assemblyName OrElse Not assemblyName.StartsWith("Infragistics.Win.UltraWinTree") Then
                Return MyBase.BindToType(assemblyName, typeName)
            End If

            ' this is a serialized object from a previous version
            Dim mappedType As Type = Nothing
            Try
                ' Rebinds to the currently loaded tree assembly. If that lookup throws, the fixed
                ' name below is used instead.
                assemblyName = GetType(UltraTree).Assembly.FullName
            Catch
                assemblyName = "Infragistics.Win.UltraWinTree.v5.2"
            End Try
            Dim qualifiedName As String = String.Format("{0}, {1}", typeName, assemblyName)
            mappedType = Type.GetType(qualifiedName)
            If Nothing Is mappedType Then
                ' the class in question does not exist
                Return MyBase.BindToType(assemblyName, typeName)
            End If
            Return mappedType
        End Function

    End Class
End Namespace
