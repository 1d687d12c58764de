Imports System
Imports System.Runtime.Serialization.Formatters.Binary ' used for documentation

Namespace Infragistics.Win.UltraWinSchedule.Serialization

    ''' <summary>
    ''' Used to control which class is instantiated for deserialization. An
    ''' instance of this class should be passed to
    ''' <see cref="BinaryFormatter.Binder"/>.
    ''' </summary>
    ''' <seealso cref="Binder"/>
    ''' <seealso cref="UltraCalendarInfo.Load"/>
    ''' <seealso cref="UltraCalendarInfo.LoadFromStream"/>
    Public Class Binder
        Inherits Infragistics.Win.Serialization.Binder


        ''' <summary>
        '''   Used to control which class is instantiated for deserialization.
        ''' </summary>
        ''' <param name="assemblyName">Name of the assembly</param>
        ''' <param name="typeName">Name of the type</param>
        ''' <returns>Type of the object that should be deserialized.</returns>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Make sure that the requested type is the one that exists within the 
            ' Infragistics.Win.UltraWinSchedule assembly. We only are concerned with 
            ' when we deserialize our own objects. We simply 
            ' are making sure we deserialize into something we know.
            '
            If assemblyName Is Nothing OrElse Not assemblyName.StartsWith("Infragistics.Win.UltraWinSchedule") Then
                ' Types from other assemblies, and entries with no assembly name, go to the base
                ' binder unchanged.
                Return MyBase.BindToType(assemblyName, typeName)
            End If

            Dim retVal As Type = Nothing

            Try
                ' Any stored name with this prefix is mapped to the assembly loaded now, so data
                ' saved by another build of it resolves to the current types. The type name is
                ' kept as it is.
                assemblyName = GetType(UltraCalendarInfo).Assembly.FullName

            Catch

                ' Used only if reading the loaded assembly's name throws.
                assemblyName = "Infragistics.Win.UltraWinSchedule.v5.2"
            End Try

            ' Resolve the type within the assembly determined above.
            '
            retVal = Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))

            If retVal Is Nothing Then
                ' The base binder gets the rewritten assembly name here, not the one that was
                ' stored.
                Return MyBase.BindToType(assemblyName, typeName)
            End If

            Return retVal
        End Function

#Region "Constructor"


        ''' <summary>
        ''' Default constructor
        ''' </summary>
        Public Sub New()
        End Sub

#End Region ' Constructor

    End Class ' Binder
End Namespace
