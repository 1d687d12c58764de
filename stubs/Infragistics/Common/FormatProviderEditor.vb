' Stand-in for the control vendor's Infragistics.Win.FormatProviderEditor, which is not in the code base. Written
' from the attributes that name it: no drop down, the provider is set in code.
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace Infragistics.Win

    Public Class FormatProviderEditor
        Inherits UITypeEditor

        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            Return UITypeEditorEditStyle.None
        End Function

    End Class

End Namespace
