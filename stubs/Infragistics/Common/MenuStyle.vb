' Stand-in for the control vendor's MenuStyle (Infragistics.Win.IGControls), which is not in the code base.
' Written from the callers in Infragistics: the looks an IGContextMenu paints its items with.
Namespace Infragistics.Win.IGControls

    Public Enum MenuStyle
        [Default]
        Office2000
        OfficeXP
        Office2003
        VisualStudio2005
    End Enum

End Namespace
