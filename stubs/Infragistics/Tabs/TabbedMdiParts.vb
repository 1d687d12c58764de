' Members of the tabbed MDI manager's classes (Infragistics.Win.UltraWinTabbedMdi) that their files call but
' no file holds: the drag helper's tab activation and delays, the splitter element's drag start, the manager's tab
' group extent allocation and ShouldSerialize methods, the event manager's CanFireEvent, the windows that watch the
' MDI client and parent, and the core helpers the family's own Utilities class is asked for. Written from the callers
' in Infragistics (UltraWinTabbedMdi); partial parts of the classes beside the stand-ins of the Tabs family.

Imports System.ComponentModel
Imports Infragistics.Win.UltraWinTabs

Namespace Infragistics.Win.UltraWinTabbedMdi

    Partial Friend Class DragDropHelper

        Shared Sub New()
            InitialScrollDelay = TimeSpan.FromMilliseconds(500)
            ScrollModeDelay = TimeSpan.FromMilliseconds(150)
            InitialActivateDelay = TimeSpan.FromMilliseconds(700)
            ActivateModeDelay = TimeSpan.FromMilliseconds(300)
        End Sub

        ''' <summary>While a drag hovers over a tab long enough, that tab is activated; later tabs in the same drag
        ''' activate after the shorter delay.</summary>
        Private Sub ProcessTabActivate(ByVal hitInfo As TabHitTestInfo)
            Dim tab As ITabItem = hitInfo.Tab
            If tab Is Nothing Then
                Me.ResetActivateInfo(False)
                Return
            End If
            If tab IsNot Me.dragOverTab Then
                Me.dragOverTab = tab
                Me.tabEnterTime = DateTime.Now
                Return
            End If
            If DateTime.Now - Me.tabEnterTime < Me.activateDelay Then Return
            Dim mdiTab As MdiTab = TryCast(tab, MdiTab)
            If mdiTab IsNot Nothing Then mdiTab.Activate()
            Me.ResetActivateInfo(False)
            Me.activateDelay = ActivateModeDelay
        End Sub
    End Class

    Partial Public Class SplitterControlUIElement

        ''' <summary>Starts dragging the splitter from the client point, unless a SplitterDragging handler cancels.</summary>
        Private Function InitiateDrag(ByVal clientPt As Point, ByVal fromKeyboard As Boolean) As Boolean
            If Me.dragging OrElse Me.SplitterControl Is Nothing Then Return False
            Dim args As New CancelEventArgs()
            Me.SplitterControl.InvokeEvent(SplitterBarEventIds.SplitterDragging, args)
            If args.Cancel Then Return False
            Me.dragging = True
            Me.offset = clientPt
            Me.startPoint = Me.Control.PointToScreen(clientPt)
            Me.lastPoint = Point.Empty
            Me.HookMessageFilter()
            Me.ProcessDragPoint(clientPt)
            Return True
        End Function
    End Class

    Partial Public Class UltraTabbedMdiManager

        ''' <summary>The keys of the manager's events in its event list, and the default image size.</summary>
        Shared Sub New()
            ImageSizeDefault = New Size(16, 16)
            EventInitializeContextMenu = New Object()
            EventInitializeTab = New Object()
            EventInitializeTabGroup = New Object()
            EventRestoreTab = New Object()
            EventTabClosing = New Object()
            EventTabClosed = New Object()
            EventTabDragging = New Object()
            EventTabDragOver = New Object()
            EventTabDropped = New Object()
            EventTabGroupResizing = New Object()
            EventTabGroupResized = New Object()
            EventTabGroupScrolling = New Object()
            EventTabGroupScrolled = New Object()
            EventTabSelecting = New Object()
            EventTabSelected = New Object()
            EventTabDisplaying = New Object()
            EventTabDisplayed = New Object()
            EventSplitterDragging = New Object()
            EventSplitterDragged = New Object()
            EventTabMoving = New Object()
            EventTabMoved = New Object()
            EventStoreTab = New Object()
            EventTabActivated = New Object()
        End Sub

        ''' <summary>Shares the available extent out among the tab groups (less their splitters), the last taking
        ''' what the division leaves.</summary>
        Private Sub InitializeTabGroupExtentsHelper(ByVal extentInfos As TabGroupExtentInfoCollection, ByVal tabGroups As MdiTabGroupsCollection, ByVal availableExtent As Integer, ByVal commonExtent As Integer)
            Dim count As Integer = tabGroups.Count
            If count = 0 Then Return
            Dim room As Integer = Math.Max(0, availableExtent - (count - 1) * Me.SplitterWidth)
            Dim share As Integer = room \ count
            For i As Integer = 0 To count - 1
                extentInfos.Add(tabGroups(i), If(i = count - 1, room - share * (count - 1), share))
            Next
        End Sub

        Protected Function ShouldSerializeAllowMaximize() As Boolean
            Return Me._allowMaximize <> AllowMaximizeDefault
        End Function

        Protected Function ShouldSerializeIsActiveTabGroupMaximized() As Boolean
            Return Me._isActiveTabGroupMaximized <> IsActiveTabGroupMaximizedDefault
        End Function

        Protected Function ShouldSerializeUseMnemonics() As Boolean
            Return Me._useMnemonics <> UseMnemonicsDefault
        End Function
    End Class

    Partial Public Class TabbedMdiEventManager
        ''' <summary>True when the event is enabled and not already being raised.</summary>
        Public Function CanFireEvent(ByVal eventId As TabbedMdiEventIds) As Boolean
            Return Me.IsEnabled(eventId) AndAlso Not Me.InProgress(eventId)
        End Function
    End Class

    Partial Friend Class Utilities
        Friend Shared Sub AddMessageFilter(ByVal filter As IMessageFilter)
            Infragistics.Win.Utilities.AddMessageFilter(filter)
        End Sub

        Friend Shared Sub RemoveMessageFilter(ByVal filter As IMessageFilter)
            Infragistics.Win.Utilities.RemoveMessageFilter(filter)
        End Sub

        Friend Shared Function GetInheritanceAttribute(ByVal component As IComponent) As InheritanceAttribute
            Return Infragistics.Win.Utilities.GetInheritanceAttribute(component)
        End Function
    End Class

    ''' <summary>Watches the MDI client window for the manager: its border follows the manager's border style.</summary>
    Friend Class MdiClientSubclasser
        Inherits NativeWindow
        Implements IMdiClientWindow

        Private _manager As UltraTabbedMdiManager
        Private _mdiClient As MdiClient

        Public Sub New(ByVal manager As UltraTabbedMdiManager)
            Me._manager = manager
        End Sub

        Public Shadows Sub AssignHandle(ByVal handle As IntPtr)
            MyBase.AssignHandle(handle)
            Me._mdiClient = TryCast(Control.FromHandle(handle), MdiClient)
        End Sub

        Public Function Activate(ByVal manager As UltraTabbedMdiManager, ByVal mdiClient As MdiClient) As Boolean Implements IMdiClientWindow.Activate
            If Me.Handle <> IntPtr.Zero OrElse mdiClient Is Nothing OrElse Not mdiClient.IsHandleCreated Then Return Me.Handle = If(mdiClient Is Nothing, IntPtr.Zero, mdiClient.Handle)
            Me._manager = manager
            Me.AssignHandle(mdiClient.Handle)
            Return True
        End Function

        Public Sub BorderColorChanged() Implements IMdiClientWindow.BorderColorChanged
            If Me._mdiClient IsNot Nothing Then Me._mdiClient.Invalidate()
        End Sub

        Public ReadOnly Property IsActive() As Boolean Implements IMdiClientWindow.IsActive
            Get
                Return Me.Handle <> IntPtr.Zero
            End Get
        End Property

        Public Sub Unsubclass() Implements IMdiClientWindow.Unsubclass
            If Me.Handle <> IntPtr.Zero Then Me.ReleaseHandle()
            Me._mdiClient = Nothing
        End Sub

        Public Sub VerifyBorderStyle() Implements IMdiClientWindow.VerifyBorderStyle
            If Me._mdiClient IsNot Nothing Then Me._mdiClient.Invalidate()
        End Sub
    End Class

    ''' <summary>Watches the MDI parent form for the manager.</summary>
    Friend Class MdiParentSubclasser
        Inherits NativeWindow
        Implements IMdiParentWindow

        Private _manager As UltraTabbedMdiManager

        Public Sub New(ByVal manager As UltraTabbedMdiManager)
            Me._manager = manager
        End Sub

        Public Function Activate(ByVal manager As UltraTabbedMdiManager, ByVal form As Form) As Boolean Implements IMdiParentWindow.Activate
            If Me.Handle <> IntPtr.Zero OrElse form Is Nothing OrElse Not form.IsHandleCreated Then Return Me.Handle = If(form Is Nothing, IntPtr.Zero, form.Handle)
            Me._manager = manager
            Me.AssignHandle(form.Handle)
            Return True
        End Function

        Public ReadOnly Property IsActive() As Boolean Implements IMdiParentWindow.IsActive
            Get
                Return Me.Handle <> IntPtr.Zero
            End Get
        End Property

        Public Sub Unsubclass() Implements IMdiParentWindow.Unsubclass
            If Me.Handle <> IntPtr.Zero Then Me.ReleaseHandle()
        End Sub
    End Class

End Namespace
