' Stand-in for UltraWinTabs' TabItemUIElement (Infragistics/Win/UltraWinTabs/TabItemUIElement.vb, built with the Tabs
' family; App.vbproj leaves this file out then): one tab, for builds without that family. Written from the callers in
' Infragistics (the dock manager's tab areas): it draws the tab's text in its state's appearance and reports the mouse to its
' tab manager.

Namespace Infragistics.Win.UltraWinTabs

    Public Class TabItemUIElement
        Inherits UIElement

        Private ReadOnly _tabManager As TabManager

        Public Sub New(ByVal parent As UIElement, ByVal tab As ITabItem, ByVal tabManager As TabManager)
            MyBase.New(parent)
            Me._tabManager = tabManager
            Me.PrimaryContext = tab
        End Sub

        Public ReadOnly Property TabItem() As ITabItem
            Get
                Return TryCast(Me.PrimaryContext, ITabItem)
            End Get
        End Property

        Public ReadOnly Property TabManager() As TabManager
            Get
                Return Me._tabManager
            End Get
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Return UIElementBorderStyle.Solid
            End Get
        End Property

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim tab As ITabItem = Me.TabItem
            If tab IsNot Nothing Then tab.ResolveAppearance(Me._tabManager.GetTabItemState(tab), appearance, requestedProps)
            Dim provider As ITabProvider = Me._tabManager.TabProvider
            If provider IsNot Nothing Then provider.ResolveDefaultAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
        End Sub

        Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
            Dim tab As ITabItem = Me.TabItem
            If tab Is Nothing OrElse String.IsNullOrEmpty(tab.Text) Then Return
            Dim rect As Rectangle = Me.RectInsideBorders
            Dim foreColor As Color = If(drawParams.AppearanceData.ForeColor.IsEmpty, SystemColors.ControlText, drawParams.AppearanceData.ForeColor)
            Dim flags As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine
            Dim font As Font = If(Me.Control Is Nothing, SystemFonts.DefaultFont, Me.Control.Font)
            If Me._tabManager.IsVertical Then
                Dim state As Drawing2D.GraphicsState = drawParams.Graphics.Save()
                drawParams.Graphics.TranslateTransform(rect.Right, rect.Top)
                drawParams.Graphics.RotateTransform(90)
                TextRenderer.DrawText(drawParams.Graphics, tab.Text, font, New Rectangle(0, 0, rect.Height, rect.Width), foreColor, flags)
                drawParams.Graphics.Restore(state)
            Else
                TextRenderer.DrawText(drawParams.Graphics, tab.Text, font, rect, foreColor, flags)
            End If
        End Sub

        Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
            Dim tab As ITabItem = Me.TabItem
            If tab Is Nothing OrElse Not tab.Enabled Then Return False
            Me._tabManager.OnTabMouseDown(Me, tab, e)
            Return True
        End Function

        Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
            If Me.TabItem IsNot Nothing Then Me._tabManager.OnTabDoubleClick(Me, Me.TabItem)
        End Sub

        Protected Overrides Sub OnMouseEnter()
            If Me.TabItem IsNot Nothing Then Me._tabManager.OnTabMouseEnter(Me, Me.TabItem)
        End Sub

        Protected Overrides Sub OnMouseLeave()
            If Me.TabItem IsNot Nothing Then Me._tabManager.OnTabMouseLeave(Me.TabItem)
            Me.Invalidate()
        End Sub
    End Class

End Namespace
