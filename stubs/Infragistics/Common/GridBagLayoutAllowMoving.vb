' Stand-in for the control vendor's GridBagLayoutAllowMoving (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: whether items of a grid-bag layout may be moved.
Namespace Infragistics.Win.Layout

    Public Enum GridBagLayoutAllowMoving
        [Default]
        None
        AllowAll
        AllowOriginXChange
        AllowOriginYChange
    End Enum

End Namespace
