' Stand-in for the dock manager's LocalizedUltraPropertyPageAttribute (Infragistics.Win.UltraWinDock), which is not
' in the code base; written like the tabbed MDI manager's own one (UltraWinTabbedMdi/LocalizedAttributes.vb). The
' dock manager ships no string resources: the caption stays the key it is given.

Namespace Infragistics.Win.UltraWinDock

    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)> _
    Friend NotInheritable Class LocalizedUltraPropertyPageAttribute
        Inherits Infragistics.Shared.UltraPropertyPageAttribute

        Public Sub New(ByVal tabCaption As String, ByVal ultraPropControlType As Type)
            MyBase.New(tabCaption, ultraPropControlType)
        End Sub
    End Class

End Namespace
