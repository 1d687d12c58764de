' Stand-in part of the control vendor's ButtonUIElementBase (Infragistics.Win; the rest is stubs/Infragistics/Elements.vb):
' the hook for a button's default appearance, which InitAppearance resolves after the button's own appearance.
' Written from the callers in Infragistics (the dock manager's caption buttons).
Namespace Infragistics.Win

    Partial Public MustInherit Class ButtonUIElementBase
        ''' <summary>The button's defaults, resolved after its own appearance and before the parent chain.</summary>
        Protected Overridable Sub InitializeDefaultAppearance(ByRef appearanceData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        End Sub
    End Class

End Namespace
