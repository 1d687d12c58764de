' Tracks, per calendar combo event, whether it is enabled and whether it is in progress, by
' converting CalendarComboEventIds values to the integer slots of the shared event-manager base.
' The base is sized to the number of values in that enum, so each id must convert to an index
' inside that range. Group queries and updates map AllEvents to the base's all-events switch and
' the before and after groups to fixed index lists. Only code in the same assembly can change
' in-progress counts, while any caller can query them.
#Region " using statements "


Imports System.ComponentModel

#End Region ' using statements

Namespace Infragistics.Win.UltraWinSchedule

#Region " CalendarComboEventManager Class "

    Public Class CalendarComboEventManager

        Inherits Infragistics.Shared.EventManagerBase

#Region " Private Vars "

        Private owningControl As UltraCalendarCombo = Nothing

#End Region

#Region " Constructor "

        Public Sub New(ByVal owningControl As UltraCalendarCombo)
            ' The base is built before the null check, so a Nothing owner throws
            ' ArgumentNullException only after the base constructor has run.
            MyBase.New(System.Enum.GetValues(GetType(UltraWinSchedule.CalendarComboEventIds)).Length)

            If owningControl Is Nothing Then
                Throw New System.ArgumentNullException()
            End If

            Me.owningControl = owningControl
        End Sub

#End Region

#Region " Properties "

        <BrowsableAttribute(False)> _
        Public ReadOnly Property CalendarCombo() As UltraCalendarCombo
            Get
                Return Me.owningControl
            End Get
        End Property

#End Region

#Region " Methods "

#Region " InProgress "

        Public Function InProgress(ByVal eventid As UltraWinSchedule.CalendarComboEventIds) As Boolean
            Return MyBase.InProgress(CInt(eventid))
        End Function

#End Region

#Region " IncrementInProgress "
        Friend Sub IncrementInProgress(ByVal eventid As UltraWinSchedule.CalendarComboEventIds)
            MyBase.IncrementInProgress(CInt(eventid))
        End Sub
#End Region

#Region " DecrementInProgress "
        Friend Sub DecrementInProgress(ByVal eventid As UltraWinSchedule.CalendarComboEventIds)
            MyBase.DecrementInProgress(CInt(eventid))
        End Sub
#End Region

#Region " IsEnabled "

        Public Function IsEnabled(ByVal eventid As UltraWinSchedule.CalendarComboEventIds) As Boolean
            Return MyBase.IsEnabled(CInt(eventid))
        End Function

#End Region

#Region " SetEnabled "

        Public Sub SetEnabled(ByVal eventid As UltraWinSchedule.CalendarComboEventIds, ByVal enabled As Boolean)
            MyBase.SetEnabled(CInt(eventid), enabled)
        End Sub

#End Region

#Region " IsEnabled (group) "
        ''' <summary>
        ''' Any group value other than the three handled reads as False.
        ''' </summary>
        Public Function IsEnabled(ByVal group As UltraWinSchedule.CalendarComboEventGroups) As Boolean

            Dim eventGroups As UltraWinSchedule.CalendarComboEventGroups = group

            Select Case eventGroups
                Case UltraWinSchedule.CalendarComboEventGroups.AllEvents
                    Return Me.AllEventsEnabled
                Case UltraWinSchedule.CalendarComboEventGroups.BeforeEvents
                    Return MyBase.IsEnabled(Me.BeforeEventIndexes)
                Case UltraWinSchedule.CalendarComboEventGroups.AfterEvents
                    Return MyBase.IsEnabled(Me.AfterEventIndexes)
                Case Else
                    Return False
            End Select
        End Function
#End Region ' IsEnabled (group)

#Region " SetEnabled (group) "
        ''' <summary>
        ''' Any group value other than the three handled is ignored and changes nothing.
        ''' </summary>
        Public Sub SetEnabled(ByVal group As UltraWinSchedule.CalendarComboEventGroups, ByVal enabled As Boolean)

            Dim eventGroups As UltraWinSchedule.CalendarComboEventGroups = group

            Select Case eventGroups
                Case UltraWinSchedule.CalendarComboEventGroups.AllEvents
                    Me.AllEventsEnabled = enabled
                Case UltraWinSchedule.CalendarComboEventGroups.BeforeEvents
                    MyBase.SetEnabled(Me.BeforeEventIndexes, enabled)
                Case UltraWinSchedule.CalendarComboEventGroups.AfterEvents
                    MyBase.SetEnabled(Me.AfterEventIndexes, enabled)
            End Select
        End Sub
#End Region ' SetEnabled (group)

        ''' <summary>
        ''' Forwards to the single-id IsEnabled.
        ''' </summary>
        Public Function CanFireEvent(ByVal eventid As UltraWinSchedule.CalendarComboEventIds) As Boolean
            Return Me.IsEnabled(eventid)
        End Function

#End Region

#Region " Protected Methods "

#Region " AfterEventIndexes "
        ''' <summary>
        ''' Built on first access into a Shared field, so every manager instance receives the same
        ''' array, returned by reference.
        ''' </summary>
        Protected ReadOnly Property AfterEventIndexes() As Integer()

            Get
                If afterIndexes Is Nothing Then
                    afterIndexes = New Integer() {1, 2, 9, 6, 7, 13, 12, 11, 15}
                End If

                Return afterIndexes
            End Get
        End Property
#End Region ' AfterEventIndexes

#Region " BeforeEventIndexes "
        Protected ReadOnly Property BeforeEventIndexes() As Integer()

            Get
                If beforeIndexes Is Nothing Then
                    beforeIndexes = New Integer() {0, 5, 8, 4, 10, 14}
                End If

                Return beforeIndexes
            End Get
        End Property
#End Region ' BeforeEventIndexes

#End Region

#Region " Private Methods "

#Region " Variables "

        ''' <summary>
        ''' Shared caches behind the index properties; Nothing until first read.
        ''' </summary>
        Private Shared beforeIndexes As Integer() = Nothing
        Private Shared afterIndexes As Integer() = Nothing
#End Region ' Variables

#End Region

    End Class

#End Region

End Namespace
