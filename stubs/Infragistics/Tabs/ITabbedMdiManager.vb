' Stand-in part of the control vendor's ITabbedMdiManager (Infragistics.Win.UltraWinTabs; the rest is in
' stubs/Infragistics/Common/ITabbedMdiManager.vb): what the tabbed MDI manager's own parts ask of it. Written from
' the implementer in Infragistics (UltraTabbedMdiManager).

Namespace Infragistics.Win.UltraWinTabs

    Partial Public Interface ITabbedMdiManager
        ReadOnly Property ActiveTabGroup() As Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup
        ReadOnly Property AllowSelectedTabActivation() As Boolean
        ReadOnly Property CommonMdiClientExtent() As Integer
        ReadOnly Property IsDesignMode() As Boolean
        ReadOnly Property IsDisposing() As Boolean
        ReadOnly Property IsInitializing() As Boolean
        ReadOnly Property MdiParent() As Form
        ReadOnly Property MSColors() As MicrosoftColorTable
        ReadOnly Property PreviousActiveTabGroup() As Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup
    End Interface

End Namespace
