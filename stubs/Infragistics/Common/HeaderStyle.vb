' Stand-in for the control vendor's HeaderStyle (Infragistics.Win), which is not in the code base: how headers are
' drawn. Written from the grid's callers in Infragistics (the tree's stand-ins hold the same enum for a build of the whole tree).
Namespace Infragistics.Win

    Public Enum HeaderStyle
        [Default]
        Standard
        WindowsXPCommand
        XPThemed
    End Enum

End Namespace
