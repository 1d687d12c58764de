' Stand-in for the control vendor's DataBindingUtils (Infragistics.Win), which is not in the code base. Written from
' its callers in Infragistics (the schedule's data bindings, the tab strip's): the properties of a bound list's items, a
' bound value converted to a property's type, and the object that stands for a list item when items are compared.
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win

    Public NotInheritable Class DataBindingUtils

        Private Sub New()
        End Sub

        ''' <summary>Makes the descriptor of an item that has no properties of its own (the item is the value).</summary>
        Public Delegate Function ValuePropertyDescriptorCreator(ByVal type As Type, ByVal name As String) As PropertyDescriptor

        ''' <summary>The properties of the binding manager's items; for items without properties (strings, numbers)
        ''' one property made by the creator stands for the item itself.</summary>
        Public Shared Function GetItemProperties(ByVal bindingManager As BindingManagerBase, ByVal creator As ValuePropertyDescriptorCreator) As PropertyDescriptorCollection
            If bindingManager Is Nothing Then Return PropertyDescriptorCollection.Empty
            Dim props As PropertyDescriptorCollection = bindingManager.GetItemProperties()
            If props IsNot Nothing AndAlso props.Count > 0 Then Return props
            Dim itemType As Type = GetType(Object)
            If bindingManager.Count > 0 AndAlso bindingManager.Current IsNot Nothing Then itemType = bindingManager.Current.GetType()
            If creator Is Nothing Then Return PropertyDescriptorCollection.Empty
            Return New PropertyDescriptorCollection(New PropertyDescriptor() {creator(itemType, "Value")})
        End Function

        ''' <summary>The member's own name without the path of relations before it ("Orders.Date" gives "Date").</summary>
        Public Shared Function StripMember(ByVal name As String) As String
            If name Is Nothing Then Return String.Empty
            Dim i As Integer = name.LastIndexOf("."c)
            If i < 0 Then Return name
            Return name.Substring(i + 1)
        End Function

        ''' <summary>The object an item of a bound list is compared by: a data row view's row, else the item.</summary>
        Public Shared Function GetObjectForComparison(ByVal item As Object) As Object
            Dim view As System.Data.DataRowView = TryCast(item, System.Data.DataRowView)
            If view IsNot Nothing Then Return view.Row
            Return item
        End Function

        ''' <summary>A bound value converted to the type (dates and numbers through the format and culture given).
        ''' conversionLoss tells when the value could not be converted.</summary>
        Public Shared Function DataBindConvert(ByVal source As Object, ByVal destinationType As Type, ByVal culture As CultureInfo, ByVal format As String, ByVal formatProvider As IFormatProvider, ByRef conversionLoss As Boolean) As Object
            conversionLoss = False
            If source Is Nothing OrElse source Is DBNull.Value Then Return source
            If destinationType Is Nothing OrElse destinationType.IsInstanceOfType(source) Then Return source
            Dim target As Type = If(Nullable.GetUnderlyingType(destinationType), destinationType)
            Try
                If target Is GetType(String) Then
                    Dim f As IFormattable = TryCast(source, IFormattable)
                    If f IsNot Nothing AndAlso format IsNot Nothing AndAlso format.Length > 0 Then Return f.ToString(format, If(formatProvider, culture))
                    Return Convert.ToString(source, If(formatProvider, culture))
                End If
                If target Is GetType(DateTime) AndAlso TypeOf source Is String Then
                    If format IsNot Nothing AndAlso format.Length > 0 Then Return DateTime.ParseExact(CStr(source), format, If(formatProvider, culture))
                    Return DateTime.Parse(CStr(source), If(formatProvider, culture))
                End If
                If target.IsEnum Then
                    If TypeOf source Is String Then Return [Enum].Parse(target, CStr(source), True)
                    Return [Enum].ToObject(target, source)
                End If
                Dim converter As TypeConverter = TypeDescriptor.GetConverter(target)
                If converter IsNot Nothing AndAlso converter.CanConvertFrom(source.GetType()) Then Return converter.ConvertFrom(Nothing, culture, source)
                Return Convert.ChangeType(source, target, If(formatProvider, culture))
            Catch ex As Exception
                conversionLoss = True
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
