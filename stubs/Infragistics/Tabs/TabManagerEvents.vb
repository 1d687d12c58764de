' Stand-in part of the control vendor's TabManager (Infragistics.Win.UltraWinTabs; the rest is in
' stubs/Infragistics/Common/TabManager.vb): the events the tab controls and tab groups of the Tabs family listen to,
' with their arguments. Written from the callers in Infragistics (UltraTabControlBase, MdiTabGroup).

Namespace Infragistics.Win.UltraWinTabs

    Partial Public MustInherit Class TabManager

        Public Class SelectedTabItemChangingEventArgs
            Inherits System.ComponentModel.CancelEventArgs

            Private ReadOnly _tabItem As ITabItem

            Public Sub New(ByVal tabItem As ITabItem)
                Me._tabItem = tabItem
            End Sub

            ''' <summary>The tab about to be selected.</summary>
            Public ReadOnly Property TabItem() As ITabItem
                Get
                    Return Me._tabItem
                End Get
            End Property
        End Class

        Public Class SelectedTabItemChangedEventArgs
            Inherits EventArgs

            Private ReadOnly _tabItem As ITabItem
            Private ReadOnly _previous As ITabItem

            Public Sub New(ByVal tabItem As ITabItem, ByVal previousSelectedTabItem As ITabItem)
                Me._tabItem = tabItem
                Me._previous = previousSelectedTabItem
            End Sub

            Public ReadOnly Property TabItem() As ITabItem
                Get
                    Return Me._tabItem
                End Get
            End Property

            Public ReadOnly Property PreviousSelectedTabItem() As ITabItem
                Get
                    Return Me._previous
                End Get
            End Property
        End Class

        Public Class TabItemMovingEventArgs
            Inherits System.ComponentModel.CancelEventArgs

            Private ReadOnly _tabItem As ITabItem
            Private ReadOnly _relativeTab As ITabItem
            Private ReadOnly _relativePosition As RelativePosition

            Public Sub New(ByVal tabItem As ITabItem, ByVal relativeTab As ITabItem, ByVal relativePosition As RelativePosition)
                Me._tabItem = tabItem
                Me._relativeTab = relativeTab
                Me._relativePosition = relativePosition
            End Sub

            Public ReadOnly Property TabItem() As ITabItem
                Get
                    Return Me._tabItem
                End Get
            End Property

            Public ReadOnly Property RelativeTab() As ITabItem
                Get
                    Return Me._relativeTab
                End Get
            End Property

            Public ReadOnly Property RelativePosition() As RelativePosition
                Get
                    Return Me._relativePosition
                End Get
            End Property
        End Class

        Public Class TabItemMovedEventArgs
            Inherits EventArgs

            Private ReadOnly _tabItem As ITabItem
            Private ReadOnly _relativeTab As ITabItem
            Private ReadOnly _relativePosition As RelativePosition

            Public Sub New(ByVal tabItem As ITabItem, ByVal relativeTab As ITabItem, ByVal relativePosition As RelativePosition)
                Me._tabItem = tabItem
                Me._relativeTab = relativeTab
                Me._relativePosition = relativePosition
            End Sub

            Public ReadOnly Property TabItem() As ITabItem
                Get
                    Return Me._tabItem
                End Get
            End Property

            Public ReadOnly Property RelativeTab() As ITabItem
                Get
                    Return Me._relativeTab
                End Get
            End Property

            Public ReadOnly Property RelativePosition() As RelativePosition
                Get
                    Return Me._relativePosition
                End Get
            End Property
        End Class

        Private Sub SelectingTabItem(ByVal tab As ITabItem, ByRef cancel As Boolean)
            Dim args As New SelectedTabItemChangingEventArgs(tab)
            RaiseEvent SelectedTabItemChanging(Me, args)
            cancel = args.Cancel
        End Sub

        Private Sub SelectedTabItemSet(ByVal previous As ITabItem)
            RaiseEvent SelectedTabItemChanged(Me, New SelectedTabItemChangedEventArgs(Me.SelectedTabItem, previous))
        End Sub

        Public Event SelectedTabItemChanging As EventHandler(Of SelectedTabItemChangingEventArgs)
        Public Event SelectedTabItemChanged As EventHandler(Of SelectedTabItemChangedEventArgs)
        Public Event TabItemMoving As EventHandler(Of TabItemMovingEventArgs)
        Public Event TabItemMoved As EventHandler(Of TabItemMovedEventArgs)
        Public Event TabScrolling As TabScrollingEventHandler
        Public Event TabScrolled As TabScrolledEventHandler

    End Class

End Namespace
