' Stand-in for the control vendor's schedule design-time classes (the day view designer, the logical day and time
' zone offset type converters and editors, the sub-object array editor), which are not in the code base. Written
' from the attributes in UltraWinSchedule that name them: plain converters and editors over the built-in ones.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Globalization

Namespace Infragistics.Win.UltraWinSchedule

    Public Class UltraDayViewDesigner
        Inherits UltraControlDesigner
    End Class

    ''' <summary>Shows a TimeSpan offset or duration as hours and minutes ("h:mm") and reads it back.</summary>
    Public Class LogicalDayOffsetTypeConverter
        Inherits TimeSpanConverter

        Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is TimeSpan Then
                Dim span As TimeSpan = CType(value, TimeSpan)
                Return String.Format("{0}:{1:00}", CInt(Math.Floor(span.TotalHours)), Math.Abs(span.Minutes))
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

        Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
            Dim text As String = TryCast(value, String)
            If text IsNot Nothing AndAlso text.IndexOf(":"c) > 0 AndAlso text.Split(":"c).Length = 2 Then
                Dim parts As String() = text.Split(":"c)
                Return New TimeSpan(Integer.Parse(parts(0).Trim(), culture), Integer.Parse(parts(1).Trim(), culture), 0)
            End If
            Return MyBase.ConvertFrom(context, culture, value)
        End Function
    End Class

    Public Class LogicalDayDurationTypeConverter
        Inherits LogicalDayOffsetTypeConverter
    End Class

    Public Class TimeZoneUtcOffsetTypeConverter
        Inherits LogicalDayOffsetTypeConverter
    End Class

    ''' <summary>No drop down editor: the value is typed in the property grid.</summary>
    Public Class LogicalDayOffsetTypeEditor
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.None
        End Function
    End Class

    Public Class LogicalDayDurationTypeEditor
        Inherits LogicalDayOffsetTypeEditor
    End Class

    Public Class TimeZoneUtcOffsetTypeEditor
        Inherits LogicalDayOffsetTypeEditor
    End Class

    Public Class SubObjectArrayEditorNone
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.None
        End Function
    End Class

End Namespace
