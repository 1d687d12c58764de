' Stand-in for the control vendor's pager content area element (Infragistics.Win.Pager), not in the code base.
' Written from PagerUIElement, its only caller: the area between the scroll buttons where the paged control shows.
Namespace Infragistics.Win.Pager

    Public Class PagerContentAreaUIElement
        Inherits UIElement

        Public Sub New(ByVal parent As PagerUIElement)
            MyBase.New(parent)
        End Sub
    End Class

End Namespace
