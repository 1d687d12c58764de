' Stand-in for the control vendor's tab event delegates and the event arguments that no file of the Tabs family
' holds (Infragistics.Win.UltraWinTabs, .UltraWinTabControl, .UltraWinTabbedMdi). Written from the callers in Infragistics:
' each delegate takes the arguments its event raises with; the arguments carry what the callers read.

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>Arguments of a tab manager's scroll, before it happens.</summary>
    Public Class TabScrollingEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Private ReadOnly _scrollType As ScrollType
        Private ReadOnly _scrollIncrement As Integer

        Public Sub New(ByVal scrollType As ScrollType, ByVal scrollIncrement As Integer)
            Me._scrollType = scrollType
            Me._scrollIncrement = scrollIncrement
        End Sub

        Public ReadOnly Property ScrollType() As ScrollType
            Get
                Return Me._scrollType
            End Get
        End Property

        Public ReadOnly Property ScrollIncrement() As Integer
            Get
                Return Me._scrollIncrement
            End Get
        End Property
    End Class

    ''' <summary>Arguments of a tab manager's scroll, after it happened.</summary>
    Public Class TabScrolledEventArgs
        Inherits EventArgs

        Private ReadOnly _scrollType As ScrollType
        Private ReadOnly _scrollIncrement As Integer

        Public Sub New(ByVal scrollType As ScrollType, ByVal scrollIncrement As Integer)
            Me._scrollType = scrollType
            Me._scrollIncrement = scrollIncrement
        End Sub

        Public ReadOnly Property ScrollType() As ScrollType
            Get
                Return Me._scrollType
            End Get
        End Property

        Public ReadOnly Property ScrollIncrement() As Integer
            Get
                Return Me._scrollIncrement
            End Get
        End Property
    End Class

    Public Delegate Sub TabScrollingEventHandler(ByVal sender As Object, ByVal e As TabScrollingEventArgs)
    Public Delegate Sub TabScrolledEventHandler(ByVal sender As Object, ByVal e As TabScrolledEventArgs)

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Delegate Sub ActiveTabChangedEventHandler(ByVal sender As Object, ByVal e As ActiveTabChangedEventArgs)
    Public Delegate Sub ActiveTabChangingEventHandler(ByVal sender As Object, ByVal e As ActiveTabChangingEventArgs)
    Public Delegate Sub PerformedActionEventHandler(ByVal sender As Object, ByVal e As PerformedActionEventArgs)
    Public Delegate Sub PerformingActionEventHandler(ByVal sender As Object, ByVal e As PerformingActionEventArgs)
    Public Delegate Sub SelectedTabChangedEventHandler(ByVal sender As Object, ByVal e As SelectedTabChangedEventArgs)
    Public Delegate Sub SelectedTabChangingEventHandler(ByVal sender As Object, ByVal e As SelectedTabChangingEventArgs)
    Public Delegate Sub TabDataInitializedEventHandler(ByVal sender As Object, ByVal e As TabDataInitializedEventArgs)
    Public Delegate Sub TabMovedEventHandler(ByVal sender As Object, ByVal e As TabMovedEventArgs)
    Public Delegate Sub TabMovingEventHandler(ByVal sender As Object, ByVal e As TabMovingEventArgs)
    Public Delegate Sub TabPageResizedEventHandler(ByVal sender As Object, ByVal e As TabPageResizedEventArgs)

End Namespace

Namespace Infragistics.Win.UltraWinTabbedMdi

    ''' <summary>Arguments of the StoreTab event, raised for each tab as the layout is saved.</summary>
    Public Class StoreTabEventArgs
        Inherits MdiTabEventArgs

        Public Sub New(ByVal tab As MdiTab)
            MyBase.New(tab)
        End Sub
    End Class

    ''' <summary>Arguments of the TabDropped event: the tab that was dropped.</summary>
    Public Class MdiTabDroppedEventArgs
        Inherits MdiTabEventArgs

        Public Sub New(ByVal tab As MdiTab)
            MyBase.New(tab)
        End Sub
    End Class

    ''' <summary>Arguments of the TabGroupScrolling event.</summary>
    Public Class MdiTabGroupScrollingEventArgs
        Inherits CancelableMdiTabGroupEventArgs

        Private ReadOnly _scrollType As Infragistics.Win.UltraWinTabs.ScrollType
        Private ReadOnly _scrollIncrement As Integer

        Public Sub New(ByVal tabGroup As MdiTabGroup, ByVal scrollType As Infragistics.Win.UltraWinTabs.ScrollType, ByVal scrollIncrement As Integer)
            MyBase.New(tabGroup)
            Me._scrollType = scrollType
            Me._scrollIncrement = scrollIncrement
        End Sub

        Public ReadOnly Property ScrollType() As Infragistics.Win.UltraWinTabs.ScrollType
            Get
                Return Me._scrollType
            End Get
        End Property

        Public ReadOnly Property ScrollIncrement() As Integer
            Get
                Return Me._scrollIncrement
            End Get
        End Property
    End Class

    ''' <summary>Arguments of the TabGroupScrolled event.</summary>
    Public Class MdiTabGroupScrolledEventArgs
        Inherits MdiTabGroupEventArgs

        Private ReadOnly _scrollType As Infragistics.Win.UltraWinTabs.ScrollType
        Private ReadOnly _scrollIncrement As Integer

        Public Sub New(ByVal tabGroup As MdiTabGroup, ByVal scrollType As Infragistics.Win.UltraWinTabs.ScrollType, ByVal scrollIncrement As Integer)
            MyBase.New(tabGroup)
            Me._scrollType = scrollType
            Me._scrollIncrement = scrollIncrement
        End Sub

        Public ReadOnly Property ScrollType() As Infragistics.Win.UltraWinTabs.ScrollType
            Get
                Return Me._scrollType
            End Get
        End Property

        Public ReadOnly Property ScrollIncrement() As Integer
            Get
                Return Me._scrollIncrement
            End Get
        End Property
    End Class

    Public Delegate Sub CancelableMdiTabEventHandler(ByVal sender As Object, ByVal e As CancelableMdiTabEventArgs)
    Public Delegate Sub MdiSplitterDraggingEventHandler(ByVal sender As Object, ByVal e As MdiSplitterDraggingEventArgs)
    Public Delegate Sub MdiTabContextMenuEventHandler(ByVal sender As Object, ByVal e As MdiTabContextMenuEventArgs)
    Public Delegate Sub MdiTabDragOverEventHandler(ByVal sender As Object, ByVal e As MdiTabDragOverEventArgs)
    Public Delegate Sub MdiTabDroppedEventHandler(ByVal sender As Object, ByVal e As MdiTabDroppedEventArgs)
    Public Delegate Sub MdiTabEventHandler(ByVal sender As Object, ByVal e As MdiTabEventArgs)
    Public Delegate Sub MdiTabGroupEventHandler(ByVal sender As Object, ByVal e As MdiTabGroupEventArgs)
    Public Delegate Sub MdiTabGroupResizedEventHandler(ByVal sender As Object, ByVal e As MdiTabGroupResizedEventArgs)
    Public Delegate Sub MdiTabGroupResizingEventHandler(ByVal sender As Object, ByVal e As MdiTabGroupResizingEventArgs)
    Public Delegate Sub MdiTabGroupScrolledEventHandler(ByVal sender As Object, ByVal e As MdiTabGroupScrolledEventArgs)
    Public Delegate Sub MdiTabGroupScrollingEventHandler(ByVal sender As Object, ByVal e As MdiTabGroupScrollingEventArgs)
    Public Delegate Sub MdiTabMovingEventHandler(ByVal sender As Object, ByVal e As MdiTabMovingEventArgs)
    Public Delegate Sub RestoreTabEventHandler(ByVal sender As Object, ByVal e As RestoreTabEventArgs)
    Public Delegate Sub SplitterDraggedEventHandler(ByVal sender As Object, ByVal e As SplitterDraggedEventArgs)
    Public Delegate Sub SplitterMoveEventHandler(ByVal sender As Object, ByVal e As SplitterMoveEventArgs)
    Public Delegate Sub StoreTabEventHandler(ByVal sender As Object, ByVal e As StoreTabEventArgs)

End Namespace
