' Stand-in for the control vendor's GridBagLayoutAllowSpanSizing (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: whether the spans of grid-bag layout items may be sized.
Namespace Infragistics.Win.Layout

    Public Enum GridBagLayoutAllowSpanSizing
        [Default]
        None
        AllowAll
        AllowSpanXChange
        AllowSpanYChange
    End Enum

End Namespace
