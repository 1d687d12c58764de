' Converter for UltraCalendarInfo that builds on ComponentConverter but offers no sub-properties.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class CalendarInfoConverter
        Inherits ComponentConverter

        Public Sub New()
            MyBase.New(GetType(UltraCalendarInfo))
        End Sub

        Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
            ' Returning False keeps property grids from showing an expandable list of the calendar
            ' info's properties.
            Return False
        End Function
    End Class
End Namespace
