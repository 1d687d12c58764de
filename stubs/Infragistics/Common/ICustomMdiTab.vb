' Stand-in for the control vendor's ICustomMdiTab (Infragistics.Win.UltraWinTabs), which is not in the code base:
' what a tabbed MDI manager asks a form's tab for. Written from the implementer in Infragistics (the dock manager's MDI
' child form).

Namespace Infragistics.Win.UltraWinTabs

    Public Interface ICustomMdiTab
        ReadOnly Property AllowClose() As Boolean
        Sub Close()
        ReadOnly Property HasTabImage() As Boolean
        ReadOnly Property HotTrack() As DefaultableBoolean
        ReadOnly Property ImageList() As System.Windows.Forms.ImageList
        ReadOnly Property ImageTransparentColor() As System.Drawing.Color
        Sub InitializeMenu(ByVal menu As System.Windows.Forms.ContextMenu)
        Property IsMdiTab() As Boolean
        Sub ResolveAppearance(ByVal tabState As TabState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ReadOnly Property TabWidth() As Integer
        ReadOnly Property Text() As String
        ReadOnly Property ToolTip() As String
        ReadOnly Property UniqueId() As Object
    End Interface

End Namespace
