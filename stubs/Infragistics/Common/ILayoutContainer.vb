' Stand-in for the control vendor's ILayoutContainer (Infragistics.Win.Layout), which is not in the code base. Written
' from the callers in Infragistics: the area a layout manager lays its items out in, which puts each item where it is laid out.
Namespace Infragistics.Win.Layout

    Public Interface ILayoutContainer
        Function GetBounds(ByVal containerContext As Object) As Rectangle
        Sub PositionItem(ByVal item As ILayoutItem, ByVal itemBounds As Rectangle, ByVal containerContext As Object)
    End Interface

End Namespace
