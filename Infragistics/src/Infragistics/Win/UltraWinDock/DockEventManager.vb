Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinDock

    ''' <summary>
    ''' EventManager for the UltraDockManager.
    ''' </summary>
    Public Class DockEventManager
        Inherits Infragistics.Shared.EventManagerBase

#Region "Private Vars"

        Private manager As UltraDockManager

#End Region

        Public Sub New(ByVal manager As UltraDockManager)
            ' The base keeps one slot per DockManagerEventIds value. Every id is passed as an
            ' Int32 index, so ids must stay within that count.
            MyBase.New([Enum].GetValues(GetType(DockManagerEventIds)).Length)

            If manager Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_V2_Exception_29"))
            End If

            Me.manager = manager
        End Sub    ' New

        ''' <summary>
        ''' The UltraDockManager owns this EventManager.
        ''' </summary>
        Public ReadOnly Property DockManager() As UltraDockManager
            Get
                Return manager
            End Get
        End Property

        ''' <summary>
        ''' Returns true if the event is in progress. 
        ''' </summary>
        ''' <param name="eventid">The event.</param>
        ''' <returns>True if the event is in progress.</returns>
        Public Overloads Function InProgress(ByVal eventid As DockManagerEventIds) As Boolean
            Return ( _
                MyBase.InProgress(CType(eventid, Int32)) _
                )
        End Function

        ''' <summary>
        ''' Returns true if the event is enabled. 
        ''' </summary>
        ''' <param name="eventid">The event.</param>
        ''' <returns>True if the event is enabled.</returns>
        Public Overloads Function IsEnabled(ByVal eventid As DockManagerEventIds) As Boolean
            Return MyBase.IsEnabled(CType(eventid, Int32))
        End Function

        ''' <summary>
        ''' Sets the enabled property of the event.
        ''' </summary>
        ''' <param name="eventid">The event.</param>
        ''' <param name="enabled">True to enable the event.</param>
        Public Overloads Sub SetEnabled(ByVal eventid As DockManagerEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CType(eventid, Int32), enabled)
        End Sub

        ''' <summary>
        ''' Returns whether all the events in an EventGroup are enabled or disabled.  If the
        ''' events are mismatched then the return value is false.
        ''' </summary>
        Public Overloads Function IsEnabled(ByVal group As DockManagerEventGroups) As Boolean
            ' AllEvents uses the base's all-events flag rather than the two index lists. Events in
            ' neither list still count toward AllEvents.
            Select Case group
                Case DockManagerEventGroups.AllEvents
                    Return Me.AllEventsEnabled
                Case DockManagerEventGroups.BeforeEvents
                    Return MyBase.IsEnabled(Me.BeforeEventIndexes)
                Case DockManagerEventGroups.AfterEvents
                    Return MyBase.IsEnabled(Me.AfterEventIndexes)
            End Select

            ' A group value not handled above reports False.
            Return False
        End Function

        ''' <summary>
        ''' A group value not handled below is ignored without error.
        ''' </summary>
        Public Overloads Sub SetEnabled(ByVal group As DockManagerEventGroups, ByVal enabled As Boolean)
            Select Case group
                Case DockManagerEventGroups.AllEvents
                    Me.AllEventsEnabled = enabled
                Case DockManagerEventGroups.BeforeEvents
                    MyBase.SetEnabled(Me.BeforeEventIndexes, enabled)
                Case DockManagerEventGroups.AfterEvents
                    MyBase.SetEnabled(Me.AfterEventIndexes, enabled)
            End Select
        End Sub

        ''' <summary>
        ''' These are raw slot indexes, not values read from the enum, so they must be edited by
        ''' hand whenever DockManagerEventIds changes. The array is Shared and built once; all
        ''' instances see the same array, and callers must not modify it.
        ''' </summary>
        Protected ReadOnly Property AfterEventIndexes() As Integer()
            Get
                If m_afterEventIndexes Is Nothing Then
                    m_afterEventIndexes = New Integer() {2, 3, 4, 14, 16}
                End If

                Return m_afterEventIndexes
            End Get
        End Property

        ''' <summary>
        ''' Same rules as AfterEventIndexes. The two lists share no index, so switching one group
        ''' never affects the other.
        ''' </summary>
        Protected ReadOnly Property BeforeEventIndexes() As Integer()
            Get
                If m_beforeEventIndexes Is Nothing Then
                    m_beforeEventIndexes = New Integer() {5, 6, 7, 12, 13, 15}
                End If

                Return m_beforeEventIndexes
            End Get
        End Property

        ' ------------------------------------------------------------
        ' Methods.
        ' ------------------------------------------------------------
        Friend Overloads Sub IncrementInProgress(ByVal eventid As DockManagerEventIds)
            ' Every increment must be matched by a DecrementInProgress, including on exception
            ' paths. Otherwise InProgress stays True for that event.
            MyBase.IncrementInProgress(CInt(eventid))
        End Sub

        Friend Overloads Sub DecrementInProgress(ByVal eventid As DockManagerEventIds)
            MyBase.DecrementInProgress(CInt(eventid))
        End Sub

        ''' <summary>
        ''' Only the enabled flag is checked, not InProgress, so an event can be raised again while
        ''' its own handler is still running.
        ''' </summary>
        Friend Function CanFireEvent(ByVal eventid As DockManagerEventIds) As Boolean
            Return IsEnabled(eventid)
        End Function

        Private Shared m_beforeEventIndexes As Integer() = Nothing
        Private Shared m_afterEventIndexes As Integer() = Nothing

    End Class    ' DockEventManager 

End Namespace
