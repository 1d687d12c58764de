' Gives designer properties a category whose text comes from SR.GetUncustomizedString, keyed by
' the constructor's string; the class is compiled only when Debug is not defined.
#If Not Debug Then

#Region "Imports Statements"

Imports System
Imports System.ComponentModel

#End Region

Namespace Infragistics.Win.UltraWinTree

    <AttributeUsage(AttributeTargets.All), _
    System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend NotInheritable Class LocalizedCategoryAttribute
        Inherits CategoryAttribute

#Region "Constructors"

        Public Sub New(ByVal category As String)
            MyBase.New(category)
        End Sub

#End Region 'Constructors

#Region "GetLocalizedString Method"

		''' <summary>
		''' The base Category property calls this on first read; a Nothing result keeps the raw key
		''' as the category.
		''' </summary>
		Protected Overrides Function GetLocalizedString(ByVal value As String) As String
            Return SR.GetUncustomizedString(Nothing, value)
		End Function 'GetLocalizedString

#End Region 'GetLocalizedString Method

    End Class

End Namespace

#End If
