#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports Infragistics.Win.UltraWinTabs

#End Region

Namespace Infragistics.Win.UltraWinTabbedMdi

#Region "EventArgs classes"

#Region "MdiTabEventArgs"

    ''' <summary>
    ''' Base event args for a MdiTab.
    ''' </summary>
    Public Class MdiTabEventArgs
        Inherits EventArgs

#Region "Memmbers"
        ''' <summary>
        ''' Set only by the constructor and by Initialize, so one instance can be passed for several
        ''' tabs in turn.
        ''' </summary>
        Private _tab As MdiTab = Nothing
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabEventArgs"/> class.
        ''' </summary>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> instance that identifies the tab to which this event pertains.</param>
        Public Sub New(ByVal tab As MdiTab)
            ' Nothing is not checked here; Tab returns whatever was passed, including Nothing.
            Me._tab = tab
        End Sub
#End Region

#Region "MdiTab"
        ''' <summary>
        ''' Returns a reference to the Tab to which this event pertains.
        ''' </summary>
        ''' <seealso cref="MdiTab"/>
        Public ReadOnly Property Tab() As MdiTab
            Get
                Return Me._tab
            End Get
        End Property
#End Region

#Region "Initialize"
        ' Added Initialize method so we can reuse the event args.
        ' 
        Friend Sub Initialize(ByVal tab As MdiTab)
            ' Points this instance at another tab so the same args can be raised again without a
            ' new allocation. A handler that kept the args from an earlier raise will now see the
            ' new tab.
            Me._tab = tab
        End Sub
#End Region
    End Class
#End Region

#Region "MdiTabGroupEventArgs"
    ''' <summary>
    ''' Event Args for events that deal with a <see cref="MdiTabGroup"/>.
    ''' </summary>
    Public Class MdiTabGroupEventArgs
        Inherits EventArgs

#Region "Memmbers"
        ''' <summary>
        ''' Assigned only in the constructor; TabGroup has no setter, so a handler cannot swap the
        ''' group.
        ''' </summary>
        Private _tabGroup As MdiTabGroup = Nothing
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabGroupEventArgs"/> class.
        ''' </summary>
        ''' <param name="tabGroup">The <see cref="MdiTabGroup"/> instance.</param>
        Public Sub New(ByVal tabGroup As MdiTabGroup)
            Me._tabGroup = tabGroup
        End Sub
#End Region

#Region "MdiTabGroup"
        ''' <summary>
        ''' Returns the <see cref="MdiTabGroup"/> instance to which this event pertains.
        ''' </summary>
        Public ReadOnly Property TabGroup() As MdiTabGroup
            Get
                Return Me._tabGroup
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "CancelableMdiTabEventArgs"

    ''' <summary>
    ''' Event args for event that can cancel a tab operation.
    ''' </summary>
    Public Class CancelableMdiTabEventArgs
        Inherits System.ComponentModel.CancelEventArgs

#Region "Memmbers"
        ''' <summary>
        ''' Cancellation comes from the inherited CancelEventArgs.Cancel; this class only adds the
        ''' tab it applies to.
        ''' </summary>
        Private _tab As MdiTab = Nothing
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="CancelableMdiTabEventArgs"/> class.
        ''' </summary>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> instance that identifies the tab to which this event pertains.</param>
        Public Sub New(ByVal tab As MdiTab)
            Me._tab = tab
        End Sub
#End Region

#Region "Tab"
        ''' <summary>
        ''' Returns a reference to the Tab to which this event pertains.
        ''' </summary>
        ''' <seealso cref="MdiTab"/>
        Public ReadOnly Property Tab() As MdiTab
            Get
                Return Me._tab
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "CancelableMdiTabGroupEventArgs"

    ''' <summary>
    ''' Event args that can cancel out a tab group event.
    ''' </summary>
    Public Class CancelableMdiTabGroupEventArgs
        Inherits CancelEventArgs

#Region "Memmbers"
        ''' <summary>
        ''' Assigned only in the constructor, the same as MdiTabGroupEventArgs, but this class can
        ''' also be cancelled.
        ''' </summary>
        Private _tabGroup As MdiTabGroup = Nothing
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="CancelableMdiTabGroupEventArgs"/> class.
        ''' </summary>
        ''' <param name="tabGroup">The <see cref="MdiTabGroup"/> instance.</param>
        Public Sub New(ByVal tabGroup As MdiTabGroup)
            Me._tabGroup = tabGroup
        End Sub
#End Region

#Region "TabGroup"
        ''' <summary>
        ''' Returns the <see cref="MdiTabGroup"/> instance to which this event pertains.
        ''' </summary>
        Public ReadOnly Property TabGroup() As MdiTabGroup
            Get
                Return Me._tabGroup
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "ContextMenuBaseEventArgs"

    ''' <summary>
    ''' Base event args for events that show a context menu.
    ''' </summary>
    Public MustInherit Class ContextMenuBaseEventArgs
        Inherits CancelEventArgs

        ''' <summary>
        ''' Returned by reference, so items a handler adds, removes or changes alter the menu that
        ''' is shown, not a copy of it.
        ''' </summary>
        Private _contextMenu As IGControls.IGContextMenu = Nothing

        ''' <summary>
        ''' Intializes a <see cref="ContextMenuBaseEventArgs"/>
        ''' </summary>
        ''' <param name="contextMenu">A reference to the source <see cref="IGControls.IGContextMenu"/></param>
        Protected Sub New(ByVal contextMenu As IGControls.IGContextMenu)
            Me._contextMenu = contextMenu
        End Sub

        ''' <summary>
        ''' Returns a reference to the ContextMenu that can be used to add, remove, or modify its items.
        ''' </summary>
        Public ReadOnly Property ContextMenu() As IGControls.IGContextMenu
            Get
                Return Me._contextMenu
            End Get
        End Property
    End Class

#End Region

#Region "RestoreTabEventArgs"

    ''' <summary>
    ''' Event args for the <see cref="UltraTabbedMdiManager.RestoringTab"/> and the <see cref="UltraTabbedMdiManager.InitializeTab"/> events.
    ''' </summary>
    Public Class RestoreTabEventArgs
        Inherits MdiTabEventArgs

#Region "Members"
        ''' <summary>
        ''' Fixed at construction; of the two values only Form can be changed by a handler.
        ''' </summary>
        Private _wasVisible As Boolean
        ''' <summary>
        ''' The constructor does not set this, so it stays Nothing until the caller or a handler
        ''' assigns it.
        ''' </summary>
        Private _form As System.Windows.Forms.Form = Nothing
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="RestoreTabEventArgs"/> class.
        ''' </summary>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> instance that identifies the tab that is being restored.</param>
        ''' <param name="wasVisible">A Boolean.</param>
        Public Sub New(ByVal tab As MdiTab, ByVal wasVisible As Boolean)
            MyBase.New(tab)
            Me._wasVisible = wasVisible
        End Sub
#End Region

#Region "Form"
        ''' <summary>
        ''' Returns or sets a <see cref="System.Windows.Forms.Form"/> that is associated with the <see cref="MdiTab"/> instance that identifies the tab that is being restored.
        ''' </summary>
        ''' <value>A <see cref="System.Windows.Forms.Form"/></value>
        ''' <remarks>
        ''' <b>Note:</b> When the <see cref="UltraTabbedMdiManager.RestoringTab"/> event is fired, this property will 
        ''' be set to the corresponding <see cref="System.Windows.Forms.Form"/> instance that is being restored. You can set
        ''' this property to a new Form object in order to set the value that will be assigned to
        ''' the <see cref="MdiTab.Form"/> property of the <see cref="MdiTab"/> that is passed into the event.
        ''' </remarks>
        Public Property Form() As System.Windows.Forms.Form
            Get
                Return Me._form
            End Get
            Set(ByVal value As System.Windows.Forms.Form)
                Me._form = value
            End Set
        End Property
#End Region

#Region "WasVisible"
        ''' <summary>
        ''' Returns true if the <see cref="MdiTab"/> being restored was visible to the user when 
        ''' the Layout was saved; otherwise, false.
        ''' </summary>
        ''' <value>A Boolean</value>
        Public ReadOnly Property WasVisible() As Boolean
            Get
                Return Me._wasVisible
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "MdiTabContextMenuEventArgs"

    ''' <summary>
    ''' Event args for the events that display the <see cref="MdiTab"/> Context Menus; namely the
    ''' <see cref="UltraTabbedMdiManager.ShowingMdiTabContextMenu"/>
    '''  and <see cref="UltraTabbedMdiManager.ShowingMdiSystemMenu"/> events.
    ''' </summary>
    Public Class MdiTabContextMenuEventArgs
        Inherits ContextMenuBaseEventArgs

        Private _contextMenuType As MdiTabContextMenu
        Private _tab As MdiTab = Nothing
        ''' <summary>
        ''' Kept only so GetMenuType can hand its lookup to the manager.
        ''' </summary>
        Private manager As UltraTabbedMdiManager = Nothing

        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabContextMenuEventArgs"/>class.
        ''' </summary>
        ''' <param name="manager">A reference to the <see cref="UltraTabbedMdiManager"/></param>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> that identifies The <see cref="MdiTab"/> clicked</param>
        ''' <param name="contextMenu">A reference to the ContextMenu that can be used to add, remove, or modify its items.</param>
        ''' <param name="contextMenuType">A <see cref="MdiTabContextMenu"/> that indicates which MdiTab context menu is being shown.</param>
        Public Sub New(ByVal manager As UltraTabbedMdiManager, ByVal tab As MdiTab, ByVal contextMenu As IGControls.IGContextMenu, ByVal contextMenuType As MdiTabContextMenu)
            MyBase.New(contextMenu)
            Me._tab = tab
            Me._contextMenuType = contextMenuType
            Me.manager = manager
        End Sub

        ''' <summary>
        ''' The <see cref="MdiTab"/> object identifies The clicked <see cref="MdiTab"/>
        ''' </summary>
        Public ReadOnly Property Tab() As MdiTab
            Get
                Return Me._tab
            End Get
        End Property

        ''' <summary>
        ''' A <see cref="MdiTabContextMenu"/> that indicates which MdiTab context menu is being shown.
        ''' </summary>
        Public ReadOnly Property ContextMenuType() As MdiTabContextMenu
            Get
                Return Me._contextMenuType
            End Get
        End Property

        ''' <summary>
        ''' Gets the corresponding <see cref="MdiTabMenuItems"/> enumerated constant for the specified <see cref="MenuItem"/>.
        ''' </summary>
        ''' <param name="menuItem">A reference to the <see cref="MenuItem"/> that represents the Menu option being added</param>
        ''' <returns>A <see cref="MdiTabMenuItems"/> enumerated constant for the specified <see cref="MenuItem"/></returns>
        Public Function GetMenuType(ByVal menuItem As MenuItem) As MdiTabMenuItems
            ' Relies on the manager passed to the constructor; args built with a Nothing manager
            ' throw here.
            Return Me.manager.GetMenuType(menuItem)
        End Function
    End Class

#End Region

#Region "MdiTabDragOverEventArgs"

    ''' <summary>
    ''' Event args passed to the <see cref="UltraTabbedMdiManager.MdiTabDragOver"/> event.
    ''' </summary>
    Public Class MdiTabDragOverEventArgs
        Inherits System.EventArgs

        Private _dropAction As MdiTabDropAction
        Private _orientation As Orientation
        Private _relativePosition As RelativePosition

        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabDragOverEventArgs"/> class.
        ''' </summary>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> instance that identifies the tab to which this event pertains.</param>
        ''' <param name="point">The <see cref="System.Drawing.Point"/> where the drop can occur.</param>
        ''' <param name="dropAction">Specifies the action that will occur when the user drops the tab in the specified location.</param>
        ''' <param name="tabGroup">An <see cref="MdiTabGroup"/> that will be the target of the drop.</param>
        <Obsolete("This constructor is no longer being used. Instead use the new constructor which takes a RelativePosition and Orientation.", False)>
        Public Sub New(ByVal tab As MdiTab, ByVal point As Point, ByVal dropAction As MdiTabDropAction, ByVal tabGroup As MdiTabGroup)
            ' Supplies defaults for the values the old signature lacks: RelativePosition.After,
            ' and the orientation of the target group's parent. When there is no target group it
            ' uses the manager's orientation, which is read through tab, so tab must not be
            ' Nothing in that case.
            Me.New(tab,
                point,
                dropAction,
                tabGroup,
                Infragistics.Win.RelativePosition.After,
                If(tabGroup Is Nothing, tab.Manager.Orientation, tabGroup.ParentOrientation))
        End Sub

        Private _tab As MdiTab = Nothing
        Private _point As Point = System.Drawing.Point.Empty
        ''' <summary>
        ''' A drop is allowed unless a handler sets this to False.
        ''' </summary>
        Private _allowDrop As Boolean = True
        ''' <summary>
        ''' Nothing means no handler chose a cursor for this position.
        ''' </summary>
        Private _dragCursor As Cursor = Nothing
        Private _tabGroup As MdiTabGroup = Nothing

        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabDragOverEventArgs"/> class.
        ''' </summary>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> instance that identifies the tab to which this event pertains.</param>
        ''' <param name="point">The <see cref="System.Drawing.Point"/> where the drop can occur.</param>
        ''' <param name="dropAction">Specifies the action that will occur when the user drops the tab in the specified location.</param>
        ''' <param name="tabGroup">An <see cref="MdiTabGroup"/> that will be the target of the drop.</param>
        ''' <param name="relativePosition">Indicates whether the tab will be dropped before or after the target.</param>
        ''' <param name="orientation">The orientation that applies to the drop.</param>
        Public Sub New(ByVal tab As MdiTab,
            ByVal point As Point,
            ByVal dropAction As MdiTabDropAction,
            ByVal tabGroup As MdiTabGroup,
            ByVal relativePosition As RelativePosition,
            ByVal orientation As Orientation)
            ' Nothing is validated here; tab and tabGroup are stored as given, including Nothing.
            Me._tab = tab
            Me._point = point
            Me._dropAction = dropAction
            Me._tabGroup = tabGroup

            Me._orientation = orientation
            Me._relativePosition = relativePosition
        End Sub

        ''' <summary>
        ''' Returns the <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> being dragged.
        ''' </summary>
        Public ReadOnly Property Tab() As MdiTab
            Get
                Return _tab
            End Get
        End Property

        ''' <summary>
        ''' Returns the <see cref="System.Drawing.Point"/> that indicates where the drop will occur, in screen coordinates.
        ''' </summary>
        Public ReadOnly Property Point() As Point
            Get
                Return _point
            End Get
        End Property

        ''' <summary>
        ''' Specifies whether the tab can be dropped in the specified tab group or location.
        ''' </summary>
        Public Property AllowDrop() As Boolean
            Get
                Return _allowDrop
            End Get
            Set(ByVal value As Boolean)
                _allowDrop = value
            End Set
        End Property

        ''' <summary>
        ''' Specifies the cursor displayed when the tab is being dragged.
        ''' </summary>
        Public Property DragCursor() As Cursor
            Get
                Return _dragCursor
            End Get
            Set(ByVal value As Cursor)
                _dragCursor = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a reference to the drop target.
        ''' </summary>
        Public ReadOnly Property TabGroup() As MdiTabGroup
            Get
                Return _tabGroup
            End Get
        End Property

        ''' <summary>
        ''' Returns an enumerated constant that indicates the action that will occur when the tab is dropped.
        ''' </summary>
        Public ReadOnly Property DropAction() As MdiTabDropAction
            Get
                Return _dropAction
            End Get
        End Property

        ''' <summary>
        ''' Returns a <see cref="RelativePosition"/> enumerated constant that indicates wether the tab will be
        ''' dropped before or after the specified <see cref="MdiTab"/>.
        ''' </summary>
        Public ReadOnly Property RelativePosition() As RelativePosition
            Get
                Return Me._relativePosition
            End Get
        End Property

        ''' <summary>
        ''' Returns the <see cref="System.Windows.Forms.Orientation"/> of the <see cref="UltraTabbedMdiManager"/> instance. This can be used to determine whether dropping the tab is modifying
        ''' the current orientation, or it will result in the creation of a new child <see cref="MdiTabGroup"/> whose orientation is
        ''' perpendicular to it.
        ''' </summary>
        Public ReadOnly Property Orientation() As Orientation
            Get
                Return Me._orientation
            End Get
        End Property
    End Class

#End Region

#Region "MdiTabGroupResizingEventArgs"

    ''' <summary>
    ''' Event args for the event that gets raised when the user attempts to resize a group of 
    ''' <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup"/>s via adjacent splitters.
    ''' </summary>
    Public Class MdiTabGroupResizingEventArgs
        Inherits CancelEventArgs

        Private _tabGroups As MdiTabGroupsCollection
        Private newExtents As Integer()

        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabGroupResizingEventArgs"/> class.
        ''' </summary>
        ''' <param name="tabGroups">The collection of <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup"/>s that are being resized. The user is attempting to resize these tab groups
        ''' via the Splitters that are adjacent to these tab groups. For a given splitter, the <see cref="MdiTabGroupResizingEventArgs"/> will contain the two tab groups that
        ''' it separates - the tab groups before and after it.</param>
        ''' <param name="newExtents">This is the collection of new extents of the tab groups in the first parameter that the the user is attempting to set. This array will have the
        ''' same number of elements as there are elements in the TabGroups collection and the corresponding elements of both these collection are 1-to-1 related.</param>
        Public Sub New(ByVal tabGroups As MdiTabGroupsCollection, ByVal newExtents As Integer())
            ' Both arrays must exist and have the same length, because GetNewExtent uses a
            ' position in TabGroups as the index into newExtents. For example, 2 groups with 3
            ' extents throws here.
            If newExtents Is Nothing OrElse
                tabGroups Is Nothing OrElse
                tabGroups.Count <> newExtents.Length Then
                Throw New ArgumentException(SR.GetString(Nothing, "LE_V2_Exception_0"))
            End If

            Me._tabGroups = tabGroups
            ' Stores the caller's array itself; GetNewExtents hands out copies, so handlers cannot
            ' change what GetNewExtent returns.
            Me.newExtents = newExtents
        End Sub

        ''' <summary>
        ''' Gets the collection of <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup"/>s whose extents are being modified.
        ''' </summary>
        Public ReadOnly Property TabGroups() As MdiTabGroupsCollection
            Get
                Return _tabGroups
            End Get
        End Property

        ''' <summary>
        ''' Returns the new Extent (or Width) of the specified tab group. You can cancel this event and disallow the resizing 
        ''' of the tab groups by setting <see cref="System.ComponentModel.CancelEventArgs.Cancel"/> to true.
        ''' </summary>
        ''' <param name="index">The zerobased index in the <see cref="TabGroups"/> collection of the tab group to return the extent for.</param>
        ''' <returns>The new Extent (or Width) of the specified tab group.</returns>
        Public Function GetNewExtent(ByVal index As Integer) As Integer
            ' Valid indices run from 0 to Count - 1. With 2 groups, -1 or 2 throws instead of
            ' reading past the extents.
            If index < 0 OrElse index > TabGroups.Count - 1 Then
                Throw New ArgumentOutOfRangeException(SR.GetString(Nothing, "LE_V2_Exception_1"), index, SR.GetString(Nothing, "LE_V2_Exception_2"))
            End If

            Return newExtents(index)
        End Function

        ''' <summary>
        ''' Returns the new Extent (or Width) of the specified tab group. You can cancel this event and disallow the resizing 
        ''' of the tab groups by setting <see cref="System.ComponentModel.CancelEventArgs.Cancel"/> to true.
        ''' </summary>
        ''' <param name="tabGroup">The tab group to return the Extent for.</param>
        ''' <returns>The new Extent (or Width) of the specified tab group.</returns>
        Public Function GetNewExtent(ByVal tabGroup As MdiTabGroup) As Integer
            ' Whatever IndexOf returns goes through the range check in the Integer overload.
            Dim index As Integer = TabGroups.IndexOf(tabGroup)

            Return GetNewExtent(index)
        End Function

        ''' <summary>
        ''' Returns a the collection of new extents of the tab groups in the <see cref="TabGroups"/>. This is the collection of new extents of the tab groups in the <see cref="TabGroups"/> that the the user is attempting to set. You can cancel this event and disallow the resizing 
        ''' of the tab groups by setting <see cref="System.ComponentModel.CancelEventArgs.Cancel"/> to true.
        ''' </summary>
        ''' <returns>The new Extent (or Width) of the specified tab group.</returns>
        Public Function GetNewExtents() As Integer()
            ' VB arrays are sized by upper bound, so Length - 1 gives a copy of the same length: 3
            ' extents give ext(0) to ext(2). Each call returns a new array, so callers may change
            ' it freely.
            Dim ext(Me.newExtents.Length - 1) As Integer
            Me.newExtents.CopyTo(ext, 0)
            Return ext
        End Function
    End Class

#End Region

#Region "MdiTabGroupResizedEventArgs"

    ''' <summary>
    ''' Event args for the event that gets raised when <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup"/>s at the same level are resized by the user.
    ''' </summary>
    ''' <seealso cref="UltraTabbedMdiManager.MdiTabGroupResized"/>
    Public Class MdiTabGroupResizedEventArgs
        Inherits EventArgs

        Private _tabGroups As MdiTabGroupsCollection

        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabGroupResizedEventArgs"/> class.
        ''' </summary>
        ''' <param name="tabGroups">The collection of <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup"/>s that were resized by the user.</param>
        Public Sub New(ByVal tabGroups As MdiTabGroupsCollection)
            Me._tabGroups = tabGroups
        End Sub

        ''' <summary>
        ''' Returns the collection of <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTabGroup"/>s that were resized by the user.
        ''' </summary>
        ''' <seealso cref="MdiTabGroupsCollection"/>
        Public ReadOnly Property TabGroups() As MdiTabGroupsCollection
            Get
                Return _tabGroups
            End Get
        End Property
    End Class

#End Region

#Region "MdiTabMovingEventArgs"

    ''' <summary>
    ''' Event args for the <see cref="UltraTabbedMdiManager.MdiTabMoving"/> event.
    ''' </summary>
    Public Class MdiTabMovingEventArgs
        Inherits CancelableMdiTabEventArgs

#Region "Members"
        Private _tabGroup As MdiTabGroup = Nothing
        ''' <summary>
        ''' The destination position within TabGroup; it is passed through unchecked.
        ''' </summary>
        Private newTabIndex As Integer = 0
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiTabMovingEventArgs"/> class.
        ''' </summary>
        ''' <param name="tab">The <see cref="Infragistics.Win.UltraWinTabbedMdi.MdiTab"/> instance that identifies the tab to which this event pertains.</param>
        ''' <param name="tabGroup">The destination <see cref="MdiTabGroup"/>.</param>
        ''' <param name="tabIndex">The destination tab index.</param>
        Public Sub New(ByVal tab As MdiTab, ByVal tabGroup As MdiTabGroup, ByVal tabIndex As Integer)
            MyBase.New(tab)
            Me._tabGroup = tabGroup
            Me.newTabIndex = tabIndex
        End Sub
#End Region

#Region "TabGroup"
        ''' <summary>
        ''' Returns the destination <see cref="MdiTabGroup"/>.
        ''' </summary>
        Public ReadOnly Property TabGroup() As MdiTabGroup
            Get
                Return Me._tabGroup
            End Get
        End Property
#End Region

#Region "TabIndex"
        ''' <summary>
        ''' Returns the destination tab index.
        ''' </summary>
        Public ReadOnly Property TabIndex() As Integer
            Get
                Return Me.newTabIndex
            End Get
        End Property
#End Region
    End Class
#End Region

#Region "MdiSplitterDraggingEventArgs"
    ''' <summary>
    ''' Event args for the <see cref="UltraTabbedMdiManager.MdiSplitterDragging"/> event.
    ''' </summary>
    Public Class MdiSplitterDraggingEventArgs
        Inherits CancelableMdiTabGroupEventArgs

        ''' <summary>
        ''' Initializes a new instance of the <see cref="MdiSplitterDraggingEventArgs"/> class.
        ''' </summary>
        ''' <param name="tabGroup">The <see cref="MdiTabGroup"/> being modified.</param>
        Public Sub New(ByVal tabGroup As MdiTabGroup)
            ' Adds nothing to the cancelable group args; the group given is the one whose splitter
            ' is being dragged.
            MyBase.New(tabGroup)
        End Sub
    End Class
#End Region

#End Region

#Region "Infragistics.Win.UltraWinTabs.DragDropHelper helper"

    Partial Friend Class DragDropHelper

#Region "Constants"
        ''' <summary>
        ''' Hit-test distances below -20 stop auto-scrolling. Values from -20 upward count as close
        ''' enough to a scroll arrow.
        ''' </summary>
        Private Const ScrollThreshold As Integer = -20
        ''' <summary>
        ''' InitialScrollDelay applies before the first scroll in a direction and ScrollModeDelay
        ''' between later scrolls. The activate delays are kept the same way by ResetActivateInfo.
        ''' </summary>
        Private Shared ReadOnly InitialScrollDelay As TimeSpan
        Private Shared ReadOnly ScrollModeDelay As TimeSpan
        Private Shared ReadOnly InitialActivateDelay As TimeSpan
        Private Shared ReadOnly ActivateModeDelay As TimeSpan
#End Region

#Region "Members"
        Private manager As UltraTabbedMdiManager = Nothing
        Private tabGroup As MdiTabGroup = Nothing
        ''' <summary>
        ''' DateTime.MaxValue marks "no scroll in progress". Subtracting it from the current time
        ''' gives a negative span, so no scroll fires until a real start time is recorded.
        ''' </summary>
        Private scrollStartTime As DateTime = DateTime.MaxValue
        ''' <summary>
        ''' Starts as None, as ResetScrollInfo sets it, so the first hover over an arrow only
        ''' records the start time.
        ''' </summary>
        Private scrollDirection As DragScrollDirection = DragScrollDirection.None
        Private lastScrollTime As DateTime = DateTime.MaxValue
        Private scrollDelay As TimeSpan = InitialScrollDelay
        Private dragOverTab As ITabItem = Nothing
        Private tabEnterTime As DateTime = DateTime.MaxValue
        Private activateDelay As TimeSpan = InitialActivateDelay
#End Region

#Region "Constructor"
        Friend Sub New(ByVal manager As UltraTabbedMdiManager)
            Me.manager = manager
        End Sub
#End Region

#Region "DragEnter"
        ''' <summary>
        ''' Enter and over share ProcessDragOver, so scrolling and activation also work on the first
        ''' event of a drag.
        ''' </summary>
        Friend Sub DragEnter(ByVal tabGroupControl As MdiTabGroupControl, ByVal e As DragEventArgs)
            ' Process the drag over logic.
            ' 
            Me.ProcessDragOver(tabGroupControl, e)
        End Sub
#End Region

#Region "DragDrop"
        Friend Sub DragDrop(ByVal tabGroupControl As MdiTabGroupControl, ByVal e As DragEventArgs)
            ' Drop and leave clear both timers and the cached group, so the next drag starts again
            ' with the initial delays.
            ResetScrollInfo()
            ResetActivateInfo(True)
            Me.tabGroup = Nothing
        End Sub
#End Region

#Region "DragOver"
        Friend Sub DragOver(ByVal tabGroupControl As MdiTabGroupControl, ByVal e As DragEventArgs)
            ' Process the drag over logic.
            ' 
            Me.ProcessDragOver(tabGroupControl, e)
        End Sub
#End Region

#Region "DragLeave"
        Friend Sub DragLeave(ByVal tabGroupControl As MdiTabGroupControl)
            ResetScrollInfo()
            ResetActivateInfo(True)
            Me.tabGroup = Nothing
        End Sub
#End Region

#Region "ProcessDragOver"
        ' Autoscrolls when dragged over the scroll arrows and then
        ' processes the tab activation for the tab under the mouse.
        ' 
        Private Sub ProcessDragOver(ByVal tabGroupControl As MdiTabGroupControl, ByVal e As DragEventArgs)
            ' Nothing to hit-test against; the current scroll and activate state is left as it is.
            If tabGroupControl Is Nothing Then
                Return
            End If

            ' Cache the reference to the tab group for the drop target.
            ' 
            Me.tabGroup = tabGroupControl.TabGroup
            ' A control that is disposed, disposing or has no group cannot be hit-tested. Clearing
            ' the state keeps an old timer from firing on the next drag.
            If tabGroup Is Nothing OrElse tabGroupControl.IsDisposed OrElse tabGroupControl.Disposing Then
                ResetScrollInfo()
                ResetActivateInfo(True)
                Return
            End If

            ' Get the hit information.
            ' 
            Dim clientPt As Point = New Point(e.X, e.Y)
            ' DragEventArgs.X and Y are screen coordinates; the hit test needs the control's
            ' client coordinates.
            Dim controlPoint As Point = tabGroupControl.PointToClient(clientPt)
            Dim hitInfo As TabHitTestInfo = tabGroup.TabManager.HitTest(controlPoint)

            ' If the mouse position is not over the tab items then reset the drag scroll and activate info.
            ' 
            If Not hitInfo.RowAreaRect.Contains(controlPoint) Then
                Me.ResetScrollInfo()
                Me.ResetActivateInfo(True)
                Return
            End If

            ' Scrolling runs first so activation sees the tab under the pointer after any scroll.
            ' The scroll result is not used.
            ProcessDragScroll(hitInfo)

            ProcessTabActivate(hitInfo)
        End Sub
#End Region

#Region "ProcessDragScroll"
        Private Function ProcessDragScroll(ByVal hitInfo As TabHitTestInfo) As Boolean
            ' Not over a scroll arrow, or too far from it: clear the scroll state so a later hover
            ' waits the full initial delay.
            If DragScrollDirection.None = hitInfo.ScrollDirection OrElse
                hitInfo.Distance < ScrollThreshold Then
                ResetScrollInfo()
                Return False
            End If

            Dim curTime As DateTime = DateTime.Now
            ' A new direction, including the first pass after a reset when the direction is None,
            ' only starts the clock. For example, moving from the Next arrow to the Previous arrow
            ' restarts the wait with no scroll on that pass.
            If Me.scrollDirection <> hitInfo.ScrollDirection Then
                Me.scrollDelay = InitialScrollDelay
                Me.scrollDirection = hitInfo.ScrollDirection
                Me.scrollStartTime = curTime
                Return False
            End If

            ' Check to see if enough time has elapsed. Scroll every scrollDelay time interval.
            Dim elapsed As TimeSpan = curTime.Subtract(Me.scrollStartTime)
            ' The start time moves forward after each scroll. The first scroll waits
            ' InitialScrollDelay and later ones wait ScrollModeDelay, while the pointer stays in
            ' one direction.
            If elapsed >= Me.scrollDelay Then
                ' Previous maps to Reverse; every other direction scrolls Forward.
                Dim scrollDir As ScrollType = If(DragScrollDirection.Previous = hitInfo.ScrollDirection,
                    ScrollType.Reverse, ScrollType.Forward)
                tabGroup.Scroll(scrollDir)

                Me.scrollStartTime = curTime
                Me.lastScrollTime = curTime
                Me.scrollDelay = ScrollModeDelay
                Return True
            End If

            Return False
        End Function
#End Region

#Region "ResetActivateInfo"
        ''' <summary>
        ''' With False, only the hovered tab and its enter time are cleared and the current delay is
        ''' kept. Every caller shown passes True.
        ''' </summary>
        Private Sub ResetActivateInfo(ByVal resetDelayToInitial As Boolean)
            Me.dragOverTab = Nothing
            Me.tabEnterTime = DateTime.MaxValue
            If resetDelayToInitial Then
                Me.activateDelay = InitialActivateDelay
            End If
        End Sub

#End Region

#Region "ResetScrollInfo"
        ''' <summary>
        ''' Setting the direction to None makes the next hover over any arrow count as a new
        ''' direction and wait InitialScrollDelay.
        ''' </summary>
        Private Sub ResetScrollInfo()
            Me.scrollStartTime = DateTime.MaxValue
            Me.scrollDirection = DragScrollDirection.None
            Me.lastScrollTime = DateTime.MaxValue
            Me.scrollDelay = InitialScrollDelay
        End Sub
#End Region
    End Class

#End Region

End Namespace
