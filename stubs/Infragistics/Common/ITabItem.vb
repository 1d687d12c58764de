' Stand-in for the control vendor's ITabItem (Infragistics.Win.UltraWinTabs), which is not in the code base: one
' tab as a tab manager sees it. Written from the implementers in Infragistics (the dock manager's panes).

Namespace Infragistics.Win.UltraWinTabs

    Public Interface ITabItem
        ReadOnly Property AccessibilityObject() As System.Windows.Forms.AccessibleObject
        ReadOnly Property AllowMoving() As Boolean
        ReadOnly Property DrawString() As IDrawString
        ReadOnly Property Enabled() As Boolean
        ReadOnly Property FixedWidth() As Integer
        ReadOnly Property HotTrack() As Boolean
        ReadOnly Property ImageSize() As System.Drawing.Size
        ReadOnly Property Index() As Integer
        Sub ResolveAppearance(ByVal state As TabState, ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Property Tag() As Object
        ReadOnly Property Text() As String
        ReadOnly Property ToolTipText() As String
        ReadOnly Property Visible() As Boolean
    End Interface

End Namespace
