' Stand-in for the control vendor's ISupportsActiveBorders interface (Infragistics.Win), which is not in the code
' base. Written from the callers in Infragistics' DropDownButtonUIElement.vb: an editor element that tells its drop-down
' button the display style, whether the mouse is over it, and the button's appearance.
Namespace Infragistics.Win

    Public Interface ISupportsActiveBorders
        ReadOnly Property DisplayStyle() As EmbeddableElementDisplayStyle
        ReadOnly Property IsMouseOver() As Boolean
        Sub ResolveButtonAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
    End Interface

End Namespace
