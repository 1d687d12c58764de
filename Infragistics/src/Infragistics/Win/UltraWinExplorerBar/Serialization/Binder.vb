#Region "Imports"	'Names space imported for this file

Imports System
Imports System.Security

Imports Infragistics.Win.Serialization
#End Region

Namespace Infragistics.Win.UltraWinExplorerBar.Serialization
	''' <summary>
	''' Class used to change the serialization behavior so that we can use the previous 4.2 or previous binary file format for serialization and extend it
    ''' to serialize the new Multi-Band properties in 5.1. 
	''' </summary>
	Public Class Binder
		Inherits Infragistics.Win.Serialization.Binder

		''' <summary>
		''' Overridden. Called during deserialization when type information must be discovered. The information collected during deserialization determines what type the system will attempt to create during object graph reconstruction. 
		''' </summary>
		''' <returns>The previously serialized asseembly.</returns>
		''' <param name="assemblyName">The name of the previously serialized assembly.</param>
		''' <param name="typeName">The previously serialized type.</param>
		Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type

            ' Don't default. Otherwise attempt to load a previous version will 
            ' effectively fail because of the actual version references at 
            ' design-time.
            '
            If assemblyName Is Nothing OrElse assemblyName.StartsWith( "Infragistics.Win.UltraWinExplorerBar" ) = False Then
                ' A null name, or any assembly other than the explorer bar's, goes to the base
                ' binder unchanged. Only explorer bar types are rebound here.
                Return MyBase.BindToType(assemblyName, typeName)
            End If

			Dim t As Type = Nothing
            ' The version recorded in the stream is replaced by the full name of the assembly
            ' loaded now, so layouts saved by earlier versions resolve to current types. If
            ' reading that name raises SecurityException, a fixed name is used instead.
            Try
                ' We can default to the version from this assembly now.
                '
                assemblyName = GetType(UltraExplorerBar).Assembly.FullName
            Catch ex As SecurityException
                ' Specify the assembly name explictly in case localized assemblies are being used, in which
                ' case the version number would be different. 
                assemblyName = "Infragistics.Win.UltraWinExplorerBar.v5.2"

            End Try

			t = System.Type.GetType(String.Format("{0}, {1}", _
				typeName, assemblyName))

            ' The base binder receives the rewritten assembly name, not the one read from the
            ' stream.
            If (t Is Nothing) Then
                ' IF for some reason, the type is not in the current version of the explorer bar dll
                ' we will try to load it from the previous version or an unknown version...
                Return MyBase.BindToType(assemblyName, typeName)
            End If

            Return t

        End Function

    End Class
End Namespace
