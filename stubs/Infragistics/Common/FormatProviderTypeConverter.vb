' Stand-in for the control vendor's Infragistics.Win.FormatProviderTypeConverter, which is not in the code base.
' Written from the attributes that name it (schedule data binding's FormatProvider property): it shows a format
' provider by its culture name.
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win

    Public Class FormatProviderTypeConverter
        Inherits TypeConverter

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) Then
                Dim ci As CultureInfo = TryCast(value, CultureInfo)
                If ci IsNot Nothing Then Return ci.Name
                If value Is Nothing Then Return String.Empty
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

End Namespace
