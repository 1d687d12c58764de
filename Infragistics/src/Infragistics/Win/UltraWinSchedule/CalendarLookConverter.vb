' Type converter for UltraCalendarLook that keeps the ComponentConverter behavior but reports no
' supported properties, so a property grid shows no expandable sub-properties.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinSchedule
    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public Class CalendarLookConverter
        Inherits ComponentConverter
        Public Sub New()
            MyBase.New(GetType(UltraCalendarLook))
        End Sub 'New
        Public Overrides Function GetPropertiesSupported( _
            ByVal context As ITypeDescriptorContext) As Boolean
            Return False
        End Function
    End Class
End Namespace
