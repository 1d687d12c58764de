' Stand-in for the control vendor's IToolTipItem (Infragistics.Win), which is not in the code base.
' Written from the callers in Infragistics: an item that says what its tool tip shows.
Namespace Infragistics.Win

    Public Interface IToolTipItem
        Function GetToolTipInfo(ByVal mousePosition As Point, ByVal element As UIElement, ByVal previousToolTipElement As UIElement, ByVal toolTipInfoDefault As ToolTipInfo) As ToolTipInfo
    End Interface

End Namespace
