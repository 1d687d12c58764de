' Both attributes treat the text given to them as a resource key and resolve it through SR's
' uncustomized lookup, so designers show the resource text instead of the key.
Imports System.Globalization
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinTabControl

<AttributeUsage(AttributeTargets.All)> _
Friend NotInheritable Class LocalizedCategoryAttribute
    Inherits CategoryAttribute


    Public Sub New(category As String)
        MyBase.New(category)
    End Sub


    Protected Overloads Overrides Function GetLocalizedString(value As String) As String

        Return SR.GetUncustomizedString(Nothing, value)

    End Function
End Class


<AttributeUsage(AttributeTargets.All)> _
Friend NotInheritable Class LocalizedDescriptionAttribute
    Inherits DescriptionAttribute

    Private loaded As Boolean = False

    Public Sub New(description As String)
        MyBase.New(description)
    End Sub

    Public Overloads Overrides ReadOnly Property Description As String
        Get

            ' The flag limits the lookup to the first read; DescriptionValue then holds the
            ' resolved text, and a key no resource has leaves an empty string.
            If Not Me.loaded Then
                Me.loaded = True
                Me.DescriptionValue = SR.GetUncustomizedString(Nothing, MyBase.Description)
            End If

            Return MyBase.Description
        End Get
    End Property

End Class
End Namespace
