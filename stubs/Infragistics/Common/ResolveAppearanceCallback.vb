' Stand-in for the control vendor's ResolveAppearanceCallback delegate (Infragistics.Win), not in the code base.
' Written from the callers in Infragistics (pager, scroll bar look, splitter bars).
Namespace Infragistics.Win

    Public Delegate Sub ResolveAppearanceCallback(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)

End Namespace
