' Stand-in for the control vendor's IUltraComponent (Infragistics.Win), which is not in the code base: whether a
' component tells the designer about its changes. Written from the callers in Infragistics.
Namespace Infragistics.Win

    Public Interface IUltraComponent
        Property DesignerChangeNotificationsEnabled() As Boolean
    End Interface

End Namespace
