' Stand-in for the control vendor's design-time editors and converters of the editors family that are not in the
' code base (UltraWinEditors: KeyCodeUIEditor, KeyCodeTypeConverter, MRUListUIEditor, MRUListTypeConverter;
' UltraWinMaskedEdit: MaskUITypeEditor, MaskTypeConverter, CharTypeConverter). Only the property grid uses them:
' plain editors and converters. Written from the callers in Infragistics.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Globalization

Namespace Infragistics.Win.UltraWinEditors

    ''' <summary>Edits a Keys value as text in the property grid.</summary>
    Public Class KeyCodeUIEditor
        Inherits UITypeEditor
    End Class

    Public Class KeyCodeTypeConverter
        Inherits KeysConverter
    End Class

    ''' <summary>Edits a most-recently-used list in the property grid (as its items' text).</summary>
    Public Class MRUListUIEditor
        Inherits UITypeEditor
    End Class

    Public Class MRUListTypeConverter
        Inherits ArrayConverter
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit

    ''' <summary>Edits an input mask as text in the property grid.</summary>
    Public Class MaskUITypeEditor
        Inherits UITypeEditor
    End Class

    Public Class MaskTypeConverter
        Inherits StringConverter
    End Class

    ''' <summary>Shows a character (a prompt or pad character) as text and reads its first character back.</summary>
    Public Class CharTypeConverter
        Inherits TypeConverter

        Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
            Return sourceType Is GetType(String) OrElse MyBase.CanConvertFrom(context, sourceType)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim text As String = TryCast(value, String)
            If text IsNot Nothing Then
                If text.Length = 0 Then Return ControlChars.NullChar
                Return text(0)
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is Char Then
                Dim c As Char = DirectCast(value, Char)
                If c = ControlChars.NullChar Then Return String.Empty
                Return c.ToString()
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class

End Namespace
