' Stand-in for the control vendor's TabRowUIElement (Infragistics.Win.UltraWinTabs), which is not in the code base:
' one row of tabs, laid out one after the other from the first displayed tab along the strip (down it when the tabs
' stand on the left or right). Written from the callers in Infragistics (the dock manager's tab areas).

Namespace Infragistics.Win.UltraWinTabs

    Public Class TabRowUIElement
        Inherits UIElement

        Private ReadOnly _tabManager As TabManager

        Public Sub New(ByVal parent As UIElement, ByVal tabManager As TabManager)
            MyBase.New(parent)
            Me._tabManager = tabManager
        End Sub

        Public ReadOnly Property TabManager() As TabManager
            Get
                Return Me._tabManager
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.ChildElements
            Me.childElementsCollection = Nothing
            Dim provider As ITabProvider = Me._tabManager.TabProvider
            Dim font As Font = If(provider Is Nothing, Nothing, provider.CreateMetricsFont())
            Dim vertical As Boolean = Me._tabManager.IsVertical
            Dim rect As Rectangle = Me.Rect
            Dim position As Integer = If(vertical, rect.Y, rect.X) + 2
            Dim limit As Integer = If(vertical, rect.Bottom, rect.Right)
            Dim tabs As ArrayList = Me._tabManager.VisibleTabs
            Dim first As Integer = Math.Max(0, tabs.IndexOf(Me._tabManager.FirstDisplayedTabItem))
            Dim available As Integer = limit - position
            Dim total As Integer = 0
            For i As Integer = first To tabs.Count - 1
                total += Me._tabManager.MeasureTab(CType(tabs(i), ITabItem), font)
            Next
            For i As Integer = first To tabs.Count - 1
                If position >= limit Then Exit For
                Dim tab As ITabItem = CType(tabs(i), ITabItem)
                Dim length As Integer = Me._tabManager.MeasureTab(tab, font)
                ' Compressed strips share the room out in proportion when the tabs do not fit.
                If total > available AndAlso total > 0 AndAlso provider IsNot Nothing AndAlso provider.TabLayoutStyle = TabLayoutStyle.SingleRowCompressed Then
                    length = Math.Max(8, CInt(CLng(length) * available \ total))
                End If
                Dim element As TabItemUIElement = TryCast(UIElement.ExtractExistingElement(oldElements, GetType(TabItemUIElement), True, tab), TabItemUIElement)
                If element Is Nothing Then element = New TabItemUIElement(Me, tab, Me._tabManager)
                element.Rect = If(vertical, New Rectangle(rect.X, position, rect.Width, Math.Min(length, limit - position)), New Rectangle(position, rect.Y, Math.Min(length, limit - position), rect.Height))
                Me.ChildElements.Add(element)
                position += length
            Next
            If font IsNot Nothing Then font.Dispose()
        End Sub
    End Class

End Namespace
