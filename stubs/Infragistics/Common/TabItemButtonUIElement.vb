' Stand-in for UltraWinTabs' TabItemButtonUIElement (in Infragistics/Win/UltraWinTabs/TabInfo.vb, built with the Tabs
' family; App.vbproj leaves this file out then): a tab drawn as a button (state button tab styles), for builds
' without that family. Written from the callers in Infragistics: a tab element like TabItemUIElement.

Namespace Infragistics.Win.UltraWinTabs

    Public Class TabItemButtonUIElement
        Inherits TabItemUIElement

        Public Sub New(ByVal parent As UIElement, ByVal tab As ITabItem, ByVal tabManager As TabManager)
            MyBase.New(parent, tab, tabManager)
        End Sub

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Raised
            End Get
        End Property
    End Class

End Namespace
