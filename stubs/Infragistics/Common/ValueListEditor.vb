' Stand-in for the control vendor's ValueListEditor (Infragistics.Win.Design), which is not in the code base.
' Written from the callers in Infragistics: the property-grid editor that picks one of the value lists of the edited object's owner.
Namespace Infragistics.Win.Design

    Public Class ValueListEditor
        Inherits System.Drawing.Design.UITypeEditor
    End Class

End Namespace
