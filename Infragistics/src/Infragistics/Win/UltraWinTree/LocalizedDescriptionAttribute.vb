' Gives designer properties a description looked up through SR.GetUncustomizedString, keyed by the
' constructor's text, on first read; the class is compiled only when Debug is not defined.
#If Not Debug Then

#Region "Imports Statements"

Imports System
Imports System.ComponentModel

#End Region

Namespace Infragistics.Win.UltraWinTree

    <AttributeUsage(AttributeTargets.All), _
    System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend NotInheritable Class LocalizedDescriptionAttribute
        Inherits DescriptionAttribute

#Region "Constructors"

        Public Sub New(ByVal description As String)
            MyBase.New(description)
        End Sub

#End Region 'Constructors

#Region "Properties/Indexers/Events"

        ''' <summary>
        ''' Set before the lookup, so the replacement runs once per instance.
        ''' </summary>
        Private loaded As Boolean = False

#Region "Description Property"

        Public Overrides ReadOnly Property Description() As String

            Get

                If Not loaded Then

                    loaded = True
                    ' MyBase.Description still returns the constructor text at this point; storing
                    ' the result in DescriptionValue makes later reads, including the next line,
                    ' return it.
                    Me.DescriptionValue = SR.GetUncustomizedString(Nothing, MyBase.Description)

                End If

                Return MyBase.Description

            End Get

        End Property 'Description

#End Region 'Description Property

#End Region 'Properties/Indexers/Events

    End Class

End Namespace

#End If
