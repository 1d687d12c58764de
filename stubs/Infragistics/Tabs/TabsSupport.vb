' Stand-in for supporting classes of the control vendor's tab family (Infragistics.Win.UltraWinTabs,
' .UltraWinTabControl, .UltraWinTabbedMdi) that no file of the code base holds. Written from the callers in Infragistics.

Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinTabs

    ''' <summary>What lies under a point of a tab manager's area: the tab, the row area, and for a point near the
    ''' strip's ends the way a drag there scrolls and how far the point is from the end.</summary>
    Public Class TabHitTestInfo
        Private ReadOnly _point As Point
        Private ReadOnly _tab As ITabItem
        Private ReadOnly _rowAreaRect As Rectangle
        Private ReadOnly _scrollDirection As DragScrollDirection
        Private ReadOnly _distance As Integer
        Private ReadOnly _element As UIElement

        Public Sub New(ByVal point As Point, ByVal element As UIElement, ByVal tab As ITabItem, ByVal rowAreaRect As Rectangle, ByVal scrollDirection As DragScrollDirection, ByVal distance As Integer)
            Me._point = point
            Me._element = element
            Me._tab = tab
            Me._rowAreaRect = rowAreaRect
            Me._scrollDirection = scrollDirection
            Me._distance = distance
        End Sub

        Public ReadOnly Property Point() As Point
            Get
                Return Me._point
            End Get
        End Property

        ''' <summary>The deepest element under the point, or Nothing.</summary>
        Public ReadOnly Property Element() As UIElement
            Get
                Return Me._element
            End Get
        End Property

        ''' <summary>The tab under the point, or Nothing.</summary>
        Public ReadOnly Property Tab() As ITabItem
            Get
                Return Me._tab
            End Get
        End Property

        ''' <summary>The area the tab rows stand in.</summary>
        Public ReadOnly Property RowAreaRect() As Rectangle
            Get
                Return Me._rowAreaRect
            End Get
        End Property

        ''' <summary>Which way a drag at the point scrolls the tabs (None: away from the ends).</summary>
        Public ReadOnly Property ScrollDirection() As DragScrollDirection
            Get
                Return Me._scrollDirection
            End Get
        End Property

        ''' <summary>How far the point is from the end it scrolls towards.</summary>
        Public ReadOnly Property Distance() As Integer
            Get
                Return Me._distance
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabs.Design

    ''' <summary>Edits a ScrollButtonTypes value in the property grid as flags.</summary>
    Public Class ScrollButtonTypesUITypeEditor
        Inherits Infragistics.Win.Design.FlagsEnumUITypeEditor
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    ''' <summary>The tabs of a tab control in their visible order (the control's VisibleTabsCollectionWrapper keeps the
    ''' list, hidden tabs included); its count, items and index count the visible tabs only.</summary>
    Public Class VisibleTabsCollection
        Implements IEnumerable

        Private ReadOnly _tabControl As UltraTabControlBase
        Private ReadOnly _list As New ArrayList()

        Public Sub New(ByVal tabControl As UltraTabControlBase)
            Me._tabControl = tabControl
        End Sub

        Public ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return Me._tabControl
            End Get
        End Property

        Friend ReadOnly Property List() As IList
            Get
                Return Me._list
            End Get
        End Property

        ''' <summary>The tabs of the list that are visible, in order (hidden tabs keep their place in the list).</summary>
        Private Function Shown() As ArrayList
            Dim tabs As New ArrayList()
            For i As Integer = 0 To Me._list.Count - 1
                ' A bound strip's slot that no tab fills yet holds Nothing, as does the same slot
                ' of Tabs, whose indexer creates the tab.
                If Me._list(i) Is Nothing Then Me._list(i) = Me._tabControl.Tabs(i)
                Dim tab As UltraTab = CType(Me._list(i), UltraTab)
                If tab.Visible Then tabs.Add(tab)
            Next
            Return tabs
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Shown().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTab
            Get
                Return CType(Me.Shown()(index), UltraTab)
            End Get
        End Property

        Public Function IndexOf(ByVal tab As UltraTab) As Integer
            Return Me.Shown().IndexOf(tab)
        End Function

        Public Function Contains(ByVal tab As UltraTab) As Boolean
            Return Me.IndexOf(tab) >= 0
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.Shown().GetEnumerator()
        End Function

        ''' <summary>The first visible tab that is enabled.</summary>
        Public ReadOnly Property FirstSelectableTab() As UltraTab
            Get
                For Each tab As UltraTab In Me.Shown()
                    If tab.Enabled Then Return tab
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property LastSelectableTab() As UltraTab
            Get
                Dim tabs As ArrayList = Me.Shown()
                For i As Integer = tabs.Count - 1 To 0 Step -1
                    Dim tab As UltraTab = CType(tabs(i), UltraTab)
                    If tab.Enabled Then Return tab
                Next
                Return Nothing
            End Get
        End Property

        Friend Sub AddRangeInternal(ByVal tabs As ICollection)
            Me._list.AddRange(tabs)
        End Sub

        Friend Sub ClearInternal()
            Me._list.Clear()
        End Sub

        Friend Sub RemoveInternal(ByVal tab As UltraTab)
            Me._list.Remove(tab)
        End Sub
    End Class

    ''' <summary>The designer verbs of a tab control (none are offered here).</summary>
    Friend Class DesignTimeVerbsHolder
    End Class

    ''' <summary>What a tab's place in the visible order is serialized as.</summary>
    <Serializable()> _
    Public Class UltraTabVisibleOrderSerializer
        Private ReadOnly _index As Integer
        Private ReadOnly _visibleIndex As Integer

        Public Sub New(ByVal index As Integer, ByVal visibleIndex As Integer)
            Me._index = index
            Me._visibleIndex = visibleIndex
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return Me._index
            End Get
        End Property

        Public ReadOnly Property VisibleIndex() As Integer
            Get
                Return Me._visibleIndex
            End Get
        End Property
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabControl.Design

    ''' <summary>The designer of the tab controls: a parent control designer.</summary>
    Public Class UltraTabControlBaseDesigner
        Inherits System.Windows.Forms.Design.ParentControlDesigner
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinTabbedMdi

    ''' <summary>The tabbed MDI manager's event enabling and in-progress counts.</summary>
    Partial Public Class TabbedMdiEventManager
        Inherits Infragistics.Shared.EventManagerBase

        Private ReadOnly _manager As UltraTabbedMdiManager

        Public Sub New(ByVal manager As UltraTabbedMdiManager)
            MyBase.New([Enum].GetValues(GetType(TabbedMdiEventIds)).Length)
            Me._manager = manager
        End Sub

        Friend ReadOnly Property Manager() As UltraTabbedMdiManager
            Get
                Return Me._manager
            End Get
        End Property
    End Class

    ''' <summary>What the manager asks of the window that watches the MDI client.</summary>
    Friend Interface IMdiClientWindow
        Function Activate(ByVal manager As UltraTabbedMdiManager, ByVal mdiClient As MdiClient) As Boolean
        Sub BorderColorChanged()
        ReadOnly Property IsActive() As Boolean
        Sub Unsubclass()
        Sub VerifyBorderStyle()
    End Interface

    ''' <summary>What the manager asks of the window that watches the MDI parent form.</summary>
    Friend Interface IMdiParentWindow
        Function Activate(ByVal manager As UltraTabbedMdiManager, ByVal form As Form) As Boolean
        ReadOnly Property IsActive() As Boolean
        Sub Unsubclass()
    End Interface

    ''' <summary>The window settings of an MDI child form, kept while it shows as a tab and put back after.</summary>
    Friend Class MdiChildSettings
        Private ReadOnly _form As Form
        Private _initialized As Boolean
        Private _windowState As FormWindowState
        Private _controlBox As Boolean
        Private _minimizeBox As Boolean
        Private _maximizeBox As Boolean

        Public Sub New(ByVal form As Form)
            Me._form = form
        End Sub

        Public ReadOnly Property IsInitialized() As Boolean
            Get
                Return Me._initialized
            End Get
        End Property

        ''' <summary>Notes the form's settings (once).</summary>
        Public Sub Initialize()
            If Me._initialized Then Return
            Me._windowState = Me._form.WindowState
            Me._controlBox = Me._form.ControlBox
            Me._minimizeBox = Me._form.MinimizeBox
            Me._maximizeBox = Me._form.MaximizeBox
            Me._initialized = True
        End Sub

        ''' <summary>Puts the noted settings back.</summary>
        Public Sub Restore()
            If Not Me._initialized OrElse Me._form.IsDisposed Then Return
            Me._form.ControlBox = Me._controlBox
            Me._form.MinimizeBox = Me._minimizeBox
            Me._form.MaximizeBox = Me._maximizeBox
            Me._form.WindowState = Me._windowState
            Me._initialized = False
        End Sub
    End Class

End Namespace
