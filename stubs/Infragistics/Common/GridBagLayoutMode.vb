' Stand-in for the control vendor's GridBagLayoutMode (Infragistics.Win.Layout), which is not in the code base.
' Written from the callers in Infragistics: how a grid-bag layout places items that give no origin.
Namespace Infragistics.Win.Layout

    Public Enum GridBagLayoutMode
        [Default]
        LeftToRight
        Uniform
    End Enum

End Namespace
