#Region "Namesapces"

Imports System.Resources
Imports System.ComponentModel
Imports Infragistics.Shared

#End Region

Namespace Infragistics.Win.UltraWinTabControl

	''' <summary>
	''' Provides specialized access to the events exposed by a UltraTabControl control.
	''' </summary>
	''' <remarks>
	''' <p class="body">
	''' An instance of this type is available via the <see cref="UltraTabControlBase.Events"/> property, an access to
	''' a UltraTabControl control's events.
	''' </p>
    ''' <seealso cref="UltraTabControlBase.Events"/>
	''' <seealso cref="UltraTabControlEventId"/>
	''' <seealso cref="UltraTabControlEventGroup"/>
	''' <seealso cref="EventManagerBase"/>
	''' </remarks>
	''' <example>
	''' <para class="body">
	''' The following example demonstrates the use of the UltraTabControlEventManager class. This example does the following:
	'''		<list type="bullet">
	'''			<item>
	'''				<description class="body">
	'''				Disables the <see cref="UltraTabControlBase.ActiveTabChanged">ActiveTabChanged</see> event so that the code in the
	'''				<see cref="UltraTabControlBase.ActiveTabChanged">ActiveTabChanged</see> event won't fire when a new tab is activated
	'''				via the <see cref="UltraTab.Selected">UltraTab.Selected</see> method.
	'''				</description>
	'''			</item>
	'''			<item>
	'''				<description class="body">
	'''				Selects the <see cref="UltraTabControlBase.Tabs">Tab</see> with a key of <b>Tab4</b>.
	'''				</description>
	'''			</item>
	'''			<item>
	'''				<description class="body">
	'''				Re-enables the <see cref="UltraTabControlBase.ActiveTabChanged">ActiveTabChanged</see> event.
	'''				</description>
	'''			</item>
	'''			<item>
	'''				<description class="body">
	'''				Selects the <see cref="UltraTabControlBase.Tabs">Tab</see> with a key of <b>Tab1</b> which will fire
	'''				the <see cref="UltraTabControlBase.ActiveTabChanged">ActiveTabChanged</see> event.
	'''				</description>
	'''			</item>
	'''		</list>
	''' </para>
	''' <code>
	''' Private Sub Form1_Load( sender as object, e as EventArgs ) Handles MyBase.Load
	'''    ' disable the ActiveTabChanged event
	'''    Me.UltraTabControl1.Events.SetEnabled( UltraTabControlEventId.ActiveTabChanged, false )
	'''	  
	'''    ' select the 'Tab4' tab
	'''    Me.UltraTabControl1.Tabs( "Tab4" ).Selected = true
	'''
	'''    ' Re-enable the ActiveTabChanged event
	'''    Me.UltraTabControl1.Events.SetEnabled( UltraTabControlEventId.ActiveTabChanged, true )
	'''	  
	'''    ' Select the 'Tab1' tab which will cause the ActiveTabChanged event to fire.
	'''    Me.UltraTabControl1.Tabs( "Tab1" ).Selected = true
	''' End Sub
	''' 
	''' Private Sub UltraTabControl1_ActiveTabChanged( sender as Object, e as ActiveTabChangedEventArgs ) Handles UltraTabControl1.ActiveTabChanged
	'''		' Insert code here.
	''' End Sub
	''' </code>
	''' </example>
	Public Class UltraTabControlEventManager
		Inherits EventManagerBase

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new <see cref="UltraTabControlEventManager"/> instance.
        ''' </summary>
        ''' <param name="tabControl">The owner control</param>
        Public Sub New(ByVal tabControl As UltraTabControlBase)
            MyBase.New(14)

            ' The owning control is kept for friend code through TabControl; this class never
            ' reads it itself.
            Me._tabControl = tabControl
        End Sub

#End Region

#Region "Private Member Variables"

		Private _tabControl As UltraTabControlBase

#End Region ' Private Member Variables

#Region "Internal Properties"

        Friend ReadOnly Property TabControl() As UltraTabControlBase
            Get
                Return _tabControl
            End Get
        End Property

#End Region ' Internal Properties

#Region "Public Methods"

        ''' <summary>
        ''' Returns whether the specified event is currently being used.
        ''' </summary>
        ''' <param name="eventid">Identifies the event</param>
        ''' <returns>True if the event is being used.</returns>
        ''' <remarks>
        ''' For events that nest or recurse, this method can be called from the event handler to determine when the event is reentrant. 
        ''' It returns true if the number of times the event handler is entered is higher than the number of times the event handler is exited.
        ''' </remarks>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overloads Function InProgress(ByVal eventid As UltraTabControlEventId) As Boolean
            ' Every typed overload passes the enum's integer value. Each UltraTabControlEventId
            ' value is therefore also the index of that event's slot in the base state, and
            ' renumbering the enum changes which slot each event uses.
            Return MyBase.InProgress(CInt(eventid))
        End Function


        ''' <summary>
        ''' Checks whether the specified event is enabled.
        ''' </summary>
        ''' <param name="eventid">Identifies the event</param>
        ''' <returns>True if the event is enabled.</returns>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overloads Function IsEnabled(ByVal eventid As UltraTabControlEventId) As Boolean
            Return MyBase.IsEnabled(CInt(eventid))
        End Function


        ''' <summary>
        ''' Enables or disables this event from firing.
        ''' </summary>
        ''' <param name="eventid">Identifies the event</param>
        ''' <param name="enabled">Enable or disable</param>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overloads Sub SetEnabled(ByVal eventid As UltraTabControlEventId, ByVal enabled As Boolean)
            ' CanFireEvent reads this per-event state. The in-progress counters are kept by
            ' separate calls and are not touched here.
            MyBase.SetEnabled(CInt(eventid), enabled)
        End Sub

        ''' <summary>
        ''' Checks whether the group of events is entirely enabled.
        ''' </summary>
        ''' <param name="group">Identifies the group</param>
        ''' <returns>True if the group of events is entirely enabled.</returns>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overloads Function IsEnabled(ByVal group As UltraTabControlEventGroup) As Boolean
            Select Case group
                Case UltraTabControlEventGroup.AllEvents
                    ' AllEvents reads a single master flag, while Before and After report True
                    ' only if every index in their list is enabled.
                    Return Me.AllEventsEnabled

                Case UltraTabControlEventGroup.BeforeEvents
                    Return MyBase.IsEnabled(Me.BeforeEventIndexes)

                Case UltraTabControlEventGroup.AfterEvents
                    Return MyBase.IsEnabled(Me.AfterEventIndexes)

                Case Else
                    ' An unhandled group asserts in debug builds and falls through to return
                    ' False.
                    Debug.Assert(False, "Group not handled!")
            End Select

            Return False
        End Function


        ''' <summary>
        ''' Enables or disables the group of events.
        ''' </summary>
        ''' <param name="group">Identifies the group</param>
        ''' <param name="enabled">Enable or disable</param>
        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Public Overloads Sub SetEnabled(ByVal group As UltraTabControlEventGroup, ByVal enabled As Boolean)
            Select Case group
                Case UltraTabControlEventGroup.AllEvents
                    ' AllEvents goes through the AllEventsEnabled property, while the other groups
                    ' go through their index lists.
                    Me.AllEventsEnabled = enabled
                    Exit Select

                Case UltraTabControlEventGroup.BeforeEvents
                    MyBase.SetEnabled(Me.BeforeEventIndexes, enabled)
                    Exit Select

                Case UltraTabControlEventGroup.AfterEvents
                    MyBase.SetEnabled(Me.AfterEventIndexes, enabled)
                    Exit Select

                Case Else
                    ' An unhandled group asserts in debug builds and otherwise changes nothing.
                    Debug.Assert(False, "Group not handled!")
            End Select
        End Sub

#End Region ' Public Methods

#Region "Private Properties"

        ''' <summary>
        ''' The array is built on first use and kept in a Shared field, so one array serves every
        ''' manager. Changing its contents would change group behaviour for all controls.
        ''' </summary>
        Private ReadOnly Property AfterEventIndexes() As Integer()
            Get
                If _afterEventIndexes Is Nothing Then
                    ' Entries are event indexes in the same space as CInt(eventid). This list and
                    ' the Before list {12, 2, 5, 8, 10} share no index, and together they cover 2
                    ' through 13. Indexes 0 and 1 are in neither list, so the Before and After
                    ' groups never enable or disable them.
                    _afterEventIndexes = New Integer() {13, 3, 4, 6, 7, 9, 11}
                End If

                Return _afterEventIndexes
            End Get
        End Property

        Private ReadOnly Property BeforeEventIndexes() As Integer()
            Get
                If _beforeEventIndexes Is Nothing Then

                    ' Any new entry must stay out of the After list, or the two groups would
                    ' overlap.
                    _beforeEventIndexes = New Integer() {12, 2, 5, 8, 10}
                End If

                Return _beforeEventIndexes
            End Get
        End Property

#End Region ' Private Properties

#Region "Internal Methods"

        ''' <summary>
        ''' Keeps track of event firings.
        ''' </summary>
        ''' <param name="eventid">Identifies the event</param>
        ''' <remarks>Increments the "InProgress" flag for the given event.</remarks>
        Friend Sub IncrementInProgress(ByVal eventid As UltraTabControlEventId)
            ' Every increment needs a matching DecrementInProgress for the same id. InProgress
            ' reports True while increments outnumber decrements.
            MyBase.IncrementInProgress(CInt(eventid))
        End Sub

        ''' <summary>
        ''' Keeps track of event firings.
        ''' </summary>
        ''' <param name="eventid">Identifies the event</param>
        ''' <remarks>Decrements the "InProgress" flag for the given event.</remarks>
        Friend Sub DecrementInProgress(ByVal eventid As UltraTabControlEventId)
            MyBase.DecrementInProgress(CInt(eventid))
        End Sub

        ''' <summary>
        ''' Checks if the firing of this event is enabled.
        ''' </summary>
        ''' <param name="eventid">Identifies the event</param>
        Friend Function CanFireEvent(ByVal eventid As UltraTabControlEventId) As Boolean
            ' This reads the single-event state through the typed IsEnabled overload, not any
            ' group.
            Return Me.IsEnabled(eventid)
        End Function

#End Region ' Internal Methods

        ''' <summary>
        ''' These are shared by all instances and created on first use by the property getters.
        ''' </summary>
        Private Shared _beforeEventIndexes As Integer() = Nothing

        Private Shared _afterEventIndexes As Integer() = Nothing

    End Class ' UltraTabControlEventManager

#Region "CancelableTabEventArgs"

    ''' <summary>
    ''' Event arguments implementation for cancelable events that indicate a UltraTab Closing action (where the UltraTab may be cancelled by setting the Cancel flag to true).
    ''' </summary>
    Public Class CancelableTabEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        ''' <summary>
        ''' Creates a new instance of CancelableTabEventArgs
        ''' </summary>
        ''' <param name="tab">UltraTab</param>
        Public Sub New(ByVal tab As UltraTab)
            ' There is no null check, so Tab returns whatever was passed. Cancel starts False from
            ' CancelEventArgs and is the only value a handler can change.
            Me._tab = tab
        End Sub

        ''' <summary>
        ''' Returns the UltraTab.
        ''' </summary>
        Public ReadOnly Property Tab() As UltraTab
            Get
                Return _tab
            End Get
        End Property

        Private _tab As UltraTab
    End Class

#End Region ' CancelableTabEventArgs

#Region "TabEventArgs"

    ''' <summary>
    ''' Event arguments implementation for events that indicate a UltraTab action.
    ''' </summary>
    Public Class TabEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' Creates a new instance of TabEventArgs
        ''' </summary>
        ''' <param name="tab">UltraTab</param>
        Public Sub New(ByVal tab As UltraTab)
            ' The tab is fixed at construction; derived arguments add their own read-only values
            ' on top.
            Me._tab = tab
        End Sub

        ''' <summary>
        ''' Returns the UltraTab.
        ''' </summary>
        Public ReadOnly Property Tab() As UltraTab
            Get
                Return _tab
            End Get
        End Property

        Private _tab As UltraTab
    End Class

#End Region ' TabEventArgs

#Region "ActiveTabChangedEventArgs"

    ''' <summary>
    ''' Event arguments for ActiveTabChanged event
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.ActiveTabChanged"/>
    Public Class ActiveTabChangedEventArgs
        Inherits TabEventArgs

        ''' <summary>
        ''' Creates a new instance of ActiveTabChangedEventArgs
        ''' </summary>
        ''' <param name="tab">The new active UltraTab.</param>
        ''' <param name="previousActiveTab">The previous active UltraTab.</param>
        Public Sub New(ByVal tab As UltraTab, ByVal previousActiveTab As UltraTab)
            MyBase.New(tab)
            ' The previous tab is stored as passed, Nothing included.
            Me._previousActiveTab = previousActiveTab
        End Sub

        ''' <summary>
        ''' The previous active UltraTab.
        ''' </summary>
        Public ReadOnly Property PreviousActiveTab() As UltraTab
            Get
                Return _previousActiveTab
            End Get
        End Property

        Private _previousActiveTab As UltraTab
    End Class

#End Region ' ActiveTabChangedEventArgs

#Region "ActiveTabChangingEventArgs"

    ''' <summary>
    ''' Event arguments implementation for ActiveTabChanging event.
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.ActiveTabChanging"/>
    Public Class ActiveTabChangingEventArgs
        Inherits CancelableTabEventArgs

        ''' <summary>
        ''' Creates a new instance of ActiveTabChangingEventArgs
        ''' </summary>
        ''' <param name="tab">The UltraTab that is about to become active.</param>
        Public Sub New(ByVal tab As UltraTab)
            ' This adds nothing to CancelableTabEventArgs; the type only tells handlers which
            ' event raised it.
            MyBase.New(tab)
        End Sub

    End Class

#End Region ' ActiveTabChangingEventArgs

#Region "PerformingActionEventArgs"

    ''' <summary>
    ''' Event arguments implementation for PerformingAction event.
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.PerformAction"/>
    Public Class PerformingActionEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        ''' <summary>
        ''' Creates a new instance of PerformingActionEventArgs
        ''' </summary>
        ''' <param name="action">The action will be performed</param>
        ''' <seealso cref="UltraTabControlBase.PerformAction"/>
        Public Sub New(ByVal action As UltraTabControlAction)
            ' Action is read-only, so a handler can cancel the action through Cancel but cannot
            ' swap it for another.
            Me._action = action
        End Sub

        ''' <summary>
        ''' The action being performed.
        ''' </summary>
        Public ReadOnly Property Action() As UltraTabControlAction
            Get
                Return _action
            End Get
        End Property

        Private _action As UltraTabControlAction
    End Class

#End Region ' PerformingActionEventArgs

#Region "PerformedActionEventArgs"

    ''' <summary>
    ''' Event arguments implementation for PerformedAction event.
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.PerformedAction"/>
    Public Class PerformedActionEventArgs
        Inherits System.EventArgs
        ''' <summary>
        ''' Creates a new instance of PerformedActionEventArgs
        ''' </summary>
        ''' <param name="action">The action that was performed</param>
        ''' <seealso cref="UltraTabControlBase.PerformedAction"/>
        Public Sub New(ByVal action As UltraTabControlAction)
            ' Unlike PerformingActionEventArgs, this derives from EventArgs, so there is nothing
            ' to cancel once the action has been performed.
            Me._action = action
        End Sub

        ''' <summary>
        ''' The action that was performed.
        ''' </summary>
        Public ReadOnly Property Action() As UltraTabControlAction
            Get
                Return _action
            End Get
        End Property

        Private _action As UltraTabControlAction
    End Class

#End Region ' PerformedActionEventArgs

#Region "SelectedTabChangedEventArgs"

    ''' <summary>
    ''' Event arguments for SelectedTabChanged event
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.SelectedTabChanged"/>
    Public Class SelectedTabChangedEventArgs
        Inherits TabEventArgs
        ''' <summary>
        ''' Creates a new instance of SelectedTabChangedEventArgs
        ''' </summary>
        ''' <param name="tab">The new selected UltraTab.</param>
        ''' <param name="previousSelectedTab">The previous selected UltraTab.</param>
        Public Sub New(ByVal tab As UltraTab, ByVal previousSelectedTab As UltraTab)
            MyBase.New(tab)
            ' The previous tab is stored as passed, Nothing included.
            Me._previousSelectedTab = previousSelectedTab
        End Sub

        ''' <summary>
        ''' The previous selected UltraTab.
        ''' </summary>
        Public ReadOnly Property PreviousSelectedTab() As UltraTab
            Get
                Return _previousSelectedTab
            End Get
        End Property

        Private _previousSelectedTab As UltraTab
    End Class

#End Region ' SelectedTabChangedEventArgs

#Region "SelectedTabChangingEventArgs"

    ''' <summary>
    ''' Event arguments implementation for SelectedTabChanging event.
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.SelectedTabChanging"/>
    Public Class SelectedTabChangingEventArgs
        Inherits CancelableTabEventArgs
        ''' <summary>
        ''' Creates a new instance of SelectedTabChangingEventArgs
        ''' </summary>
        ''' <param name="tab">The UltraTab that is about to become selected.</param>
        Public Sub New(ByVal tab As UltraTab)
            ' This adds nothing to CancelableTabEventArgs; the type only tells handlers which
            ' event raised it.
            MyBase.New(tab)
        End Sub

    End Class

#End Region ' SelectedTabChangingEventArgs

#Region "TabDataInitializedEventArgs"

    ''' <summary>
    ''' Event arguments for TabDataInitialized event
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.TabDataInitialized"/>
    ''' <seealso cref="UltraTab.InitializeData"/>
    Public Class TabDataInitializedEventArgs
        Inherits TabEventArgs

        ''' <summary>
        ''' Creates a new instance of TabDataInitializedEventArgs
        ''' </summary>
        ''' <param name="tab">The UltraTab.</param>
        ''' <param name="reinitialized">Flag that indicates whether its reintialization.</param>
        Public Sub New(ByVal tab As UltraTab, ByVal reinitialized As Boolean)
            MyBase.New(tab)
            ' Reinitialized lets a handler tell a repeat initialization of the same tab from the
            ' first one.
            Me._reinitialized = reinitialized
        End Sub

        ''' <summary>
        ''' Indicates whether the event is due to reintialization.
        ''' </summary>
        Public ReadOnly Property Reinitialized() As Boolean
            Get
                Return _reinitialized
            End Get
        End Property

        Private _reinitialized As Boolean
    End Class

#End Region ' TabDataInitializedEventArgs

#Region "TabMovedEventArgs"

    ''' <summary>
    ''' Event arguments for the TabMoved event
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.TabMoved"/>
    Public Class TabMovedEventArgs
        Inherits TabEventArgs

        ''' <summary>
        ''' Creates a new instance of TabMovedEventArgs
        ''' </summary>
        ''' <param name="tab">The moved UltraTab</param>
        ''' <param name="relativeTab">The relative UltraTab the tab was moved next to.</param>
        ''' <param name="relativePosition">The position of the moved UltraTab relative to the relativeTab.</param>
        Public Sub New(ByVal tab As UltraTab, ByVal relativeTab As UltraTab, ByVal relativePosition As RelativePosition)
            MyBase.New(tab)
            Me._relativeTab = relativeTab
            ' Together these describe where the tab ended up: beside RelativeTab, on the side
            ' given by RelativePosition.
            Me._relativePosition = relativePosition
        End Sub

        ''' <summary>
        ''' The relative UltraTab the tab was moved next to.
        ''' </summary>
        Public ReadOnly Property RelativeTab() As UltraTab
            Get
                Return _relativeTab
            End Get
        End Property

        ''' <summary>
        ''' The position of the moved UltraTab relative to the relativeTab.
        ''' </summary>
        Public ReadOnly Property RelativePosition() As RelativePosition
            Get
                Return _relativePosition
            End Get
        End Property

        Private _relativeTab As UltraTab
        Private _relativePosition As RelativePosition
    End Class

#End Region ' TabMovedEventArgs

#Region "TabMovingEventArgs"

    ''' <summary>
    ''' Event arguments for the TabMoving event
    ''' </summary>
    ''' <seealso cref="UltraTabControlBase.TabMoving"/>
    Public Class TabMovingEventArgs
        Inherits CancelableTabEventArgs

        ''' <summary>
        ''' Creates a new instance of TabMovingEventArgs
        ''' </summary>
        ''' <param name="tab">The moving UltraTab.</param>
        ''' <param name="relativeTab">The relative UltraTab the tab will move next to.</param>
        ''' <param name="relativePosition">The position of the moving UltraTab relative to the relativeTab.</param>
        Public Sub New(ByVal tab As UltraTab, _
                       ByVal relativeTab As UltraTab, _
                       ByVal relativePosition As RelativePosition)


            MyBase.New(tab)
            Me._relativeTab = relativeTab
            ' Both targets are read-only, so a TabMoving handler can cancel the move but cannot
            ' redirect it to another tab or side.
            Me._relativePosition = relativePosition
        End Sub


        ''' <summary>
        ''' The relative UltraTab the tab will move next to.
        ''' </summary>
        Public ReadOnly Property RelativeTab() As UltraTab
            Get
                Return _relativeTab
            End Get
        End Property

        ''' <summary>
        ''' The position of the moving UltraTab relative to the relativeTab.
        ''' </summary>
        Public ReadOnly Property RelativePosition() As RelativePosition
            Get
                Return _relativePosition
            End Get
        End Property

        Private _relativeTab As UltraTab
        Private _relativePosition As RelativePosition
    End Class

#End Region ' TabMovingEventArgs

#Region "TabPageResizedEventArgs"

    ''' <summary>
    ''' Event arguments for the TabPageResized event
    ''' </summary>
    Public Class TabPageResizedEventArgs
        Inherits System.EventArgs

        ''' <summary>
        ''' Creates a new instance of TabPageResizedEventArgs
        ''' </summary>
        ''' <param name="tabPage">The owner UltraTabPage.</param>
        Public Sub New(ByVal tabPage As UltraTabPageControl)
            ' This carries the page control rather than an UltraTab, which is why it does not
            ' derive from TabEventArgs.
            Me._tabPage = tabPage
        End Sub


        ''' <summary>
        ''' The owner UltraTabPage.
        ''' </summary>
        Public ReadOnly Property TabPage() As UltraTabPageControl
            Get
                Return _tabPage
            End Get
        End Property

        Private _tabPage As UltraTabPageControl
    End Class

#End Region ' TabPageResizedEventArgs

End Namespace ' Infragistics.Win.UltraWinTabControl
