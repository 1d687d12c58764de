Imports System
Imports System.ComponentModel
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinSchedule
	
	''' <summary>
	''' An object used to enable/disable all events and/or groups of events of the <see cref="UltraMonthViewMulti"/> control.
	''' </summary>
	''' <seealso cref="UltraMonthViewMulti"/>
	''' <seealso cref="UltraMonthViewMulti.EventManager"/>
	''' <seealso cref="EventManagerBase"/>
	''' <seealso cref="MonthViewMultiEventIds"/>
	''' <seealso cref="MonthViewMultiEventGroups"/>
	Public Class MonthViewMultiEventManager
		Inherits EventManagerBase
		''' <summary>
		''' The base is sized with one slot per MonthViewMultiEventIds member, so a new enum member
		''' widens the table on its own, but the before and after index arrays below are fixed lists
		''' that must be kept in step by hand.
		''' </summary>
		Public Sub New(ByVal owningControl As UltraMonthViewMulti)
			MyBase.New(System.Enum.GetValues(GetType(MonthViewMultiEventIds)).Length)
			Me.owningMonthViewMulti = owningControl
		End Sub

		''' <summary>
		''' Returns the <see cref="UltraMonthViewMulti"/> instance associated with this <see cref="MonthViewMultiEventManager"/>.
		''' </summary>
		<Browsable(False)> _
		Public ReadOnly Property MonthViewMulti() As UltraMonthViewMulti
			Get
				Return Me.owningMonthViewMulti
			End Get
		End Property


#Region "Overloads"

		''' <summary>
		''' Determines if the specified <see cref="MonthViewMultiEventIds"/> is current processing in this <see cref="MonthViewMultiEventManager"/>.
		''' </summary>
		''' <param name="eventid">The <see cref="MonthViewMultiEventIds"/> of the event that is being checked.</param>
		''' <returns>True if the event is curently being processed; otherwise, false.</returns>
        Public Overloads Function InProgress(ByVal eventid As MonthViewMultiEventIds) As Boolean
            ' The id is passed on as its integer value. With the base sized by the member count,
            ' ids are expected to run from zero with no gaps.
            Return MyBase.InProgress(CType(eventid, Integer))
        End Function

		''' <summary>
		''' Determines if the specified <see cref="MonthViewMultiEventIds"/> is enabled in this <see cref="MonthViewMultiEventManager"/>.
		''' </summary>
		''' <param name="eventid">The <see cref="MonthViewMultiEventIds"/> of the event that is being checked.</param>
		''' <returns>True if the event is not disabled; otherwise, false.</returns>
        Public Overloads Function IsEnabled(ByVal eventid As MonthViewMultiEventIds) As Boolean
            Return MyBase.IsEnabled(CType(eventid, Integer))
        End Function

		''' <summary>
		''' Sets the enabled state of a single <see cref="MonthViewMultiEventIds">event</see>.
		''' </summary>
		''' <param name="eventid">The <see cref="MonthViewMultiEventIds"/> of the event that is being checked.</param>
		''' <param name="enabled">True if the event is to be enabled; false if it is to be disabled.</param>
        Public Overloads Sub SetEnabled(ByVal eventid As MonthViewMultiEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CType(eventid, Integer), enabled)
        End Sub

#Region "Before And After events"

		''' <summary>
		''' Determines if the specified <see cref="MonthViewMultiEventGroups"/> is enabled.
		''' </summary>
		''' <param name="group">One of the MonthViewMultiEventGroups.
		''' </param>
		''' <returns>True if all events in the specified group are enabled.</returns>
        Public Overloads Function IsEnabled(ByVal group As MonthViewMultiEventGroups) As Boolean
            ' AllEvents reports only the global switch. Before and after groups are true only when
            ' every id in their list is enabled. Any other group value reports False.
            Select Case group
                Case MonthViewMultiEventGroups.AllEvents
                    Return Me.AllEventsEnabled
				Case MonthViewMultiEventGroups.BeforeEvents
					Return MyBase.IsEnabled(Me.BeforeEventIndexes)
				Case MonthViewMultiEventGroups.AfterEvents
					Return MyBase.IsEnabled(Me.AfterEventIndexes)
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Sets the enabled state of a group of <see cref="MonthViewMultiEventGroups">events</see>.
		''' </summary>
		''' <param name="group">One of the <see cref="MonthViewMultiEventGroups"/>. </param>
		''' <param name="enabled">A value of True if the group of events are to be enabled; else, False to disable.</param>
        Public Overloads Sub SetEnabled(ByVal group As MonthViewMultiEventGroups, ByVal enabled As Boolean)
            ' A group value not listed here is ignored without error.
            Select Case group
                Case MonthViewMultiEventGroups.AllEvents
                    Me.AllEventsEnabled = enabled
                Case MonthViewMultiEventGroups.BeforeEvents
					MyBase.SetEnabled(Me.BeforeEventIndexes, enabled)
				Case MonthViewMultiEventGroups.AfterEvents
					MyBase.SetEnabled(Me.AfterEventIndexes, enabled)
            End Select
        End Sub

        Protected ReadOnly Property AfterEventIndexes() As Integer()
            Get
                ' The array is built on first access and shared by all instances. Concurrent first
                ' calls may each build one, but the contents are identical.
                If Nothing Is MonthViewMultiEventManager.afterEventIndexArray Then
                    ' Fixed positions of the after events. These must be edited whenever
                    ' MonthViewMultiEventIds changes.
                    MonthViewMultiEventManager.afterEventIndexArray = New Integer() {7, 5, 2, 3, 9}
                End If

                Return MonthViewMultiEventManager.afterEventIndexArray
            End Get
        End Property

		Protected ReadOnly Property BeforeEventIndexes() As Integer()
			Get
				If Nothing Is MonthViewMultiEventManager.beforeEventIndexArray Then
                    ' Fixed positions of the before events. These must be edited whenever
                    ' MonthViewMultiEventIds changes.
                    MonthViewMultiEventManager.beforeEventIndexArray = New Integer() {6, 0, 4, 1, 8}
				End If

                Return MonthViewMultiEventManager.beforeEventIndexArray
			End Get
		End Property
#End Region

#Region "EventManagerBase Members"

		''' <summary>
		''' InProgress stays true until the count is decremented again, so each increment must be
		''' paired with a decrement, including when a handler throws.
		''' </summary>
		Friend Overloads Sub IncrementInProgress(ByVal eventid As MonthViewMultiEventIds)
			MyBase.IncrementInProgress(CType(eventid, Integer))
		End Sub

		Friend Overloads Sub DecrementInProgress(ByVal eventid As MonthViewMultiEventIds)
			MyBase.DecrementInProgress(CType(eventid, Integer))
		End Sub

		''' <summary>
		''' Only the enabled state is checked here. An event already in progress is not blocked from
		''' being raised again.
		''' </summary>
		Public Overloads Function CanFireEvent(ByVal eventid As MonthViewMultiEventIds) As Boolean
			Return Me.IsEnabled(eventid)
		End Function
#End Region

#End Region

		' Member declarations...
		Private Shared beforeEventIndexArray() As Integer = Nothing
		Private Shared afterEventIndexArray() As Integer = Nothing

		Private owningMonthViewMulti As UltraMonthViewMulti = Nothing
	End Class
End Namespace
