' Stand-in for the control vendor's TabGroupUIElement (Infragistics.Win.UltraWinTabs), which is not in the code base:
' the element that shows a tab manager's strip. Written from the callers in Infragistics (the dock manager's tab areas); it
' holds one TabRowUIElement with the tabs.

Namespace Infragistics.Win.UltraWinTabs

    Public Class TabGroupUIElement
        Inherits UIElement

        Private ReadOnly _tabManager As TabManager
        Private _row As TabRowUIElement

        Public Sub New(ByVal parent As UIElement, ByVal tabManager As TabManager)
            MyBase.New(parent)
            Me._tabManager = tabManager
            Me.PrimaryContext = tabManager
        End Sub

        Public ReadOnly Property TabManager() As TabManager
            Get
                Return Me._tabManager
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Me.ChildElements.Clear()
            If Me._row Is Nothing Then Me._row = New TabRowUIElement(Me, Me._tabManager)
            Me._row.Rect = Me.Rect
            Me.ChildElements.Add(Me._row)
            Me._row.DirtyChildElements(False)
        End Sub

        Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
            Dim provider As ITabProvider = Me._tabManager.TabProvider
            If provider IsNot Nothing Then provider.ResolveClientAreaAppearance(appearance, requestedProps)
            MyBase.InitAppearance(appearance, requestedProps)
            ' Where the appearance gives no back colour, the strip takes its control's (the control paints no background).
            If (requestedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Me.Control IsNot Nothing Then
                appearance.BackColor = Me.Control.BackColor
                requestedProps = requestedProps And Not AppearancePropFlags.BackColor
            End If
        End Sub
    End Class

End Namespace
