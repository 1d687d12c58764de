' Stand-in for the control vendor's IGridBagConstraint (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: the constraint a grid-bag layout item gives (origin, span, weight, anchor, fill, insets).
Namespace Infragistics.Win.Layout

    Public Interface IGridBagConstraint
        ReadOnly Property OriginX() As Integer
        ReadOnly Property OriginY() As Integer
        ReadOnly Property SpanX() As Integer
        ReadOnly Property SpanY() As Integer
        ReadOnly Property WeightX() As Single
        ReadOnly Property WeightY() As Single
        ReadOnly Property Anchor() As AnchorType
        ReadOnly Property Fill() As FillType
        ReadOnly Property Insets() As Insets
    End Interface

End Namespace
