' Stand-in for the control vendor's RegexUITypeEditor (Infragistics.Win.Design), which is not in the code base.
' Written from the callers in Infragistics: the property-grid editor of a regular expression.
Namespace Infragistics.Win.Design

    Public Class RegexUITypeEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

End Namespace
