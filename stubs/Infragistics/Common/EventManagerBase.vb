' Stand-in for the control vendor's EventManagerBase (Infragistics.Shared), which is not in the code base.
' Written from the callers in Infragistics: per event id, whether it is enabled and how deep it is in progress.
Namespace Infragistics.Shared

    Public MustInherit Class EventManagerBase

        Private ReadOnly _disabled As Boolean()
        Private ReadOnly _inProgress As Integer()
        Private _allEventsEnabled As Boolean = True

        Protected Sub New(ByVal eventCount As Integer)
            Me._disabled = New Boolean(eventCount - 1) {}
            Me._inProgress = New Integer(eventCount - 1) {}
        End Sub

        Public Function InProgress(ByVal eventId As Integer) As Boolean
            Return Me._inProgress(eventId) > 0
        End Function

        Public Function IsEnabled(ByVal eventId As Integer) As Boolean
            Return Me._allEventsEnabled AndAlso Not Me._disabled(eventId)
        End Function

        Public Function IsEnabled(ByVal eventIds As Integer()) As Boolean
            For Each id As Integer In eventIds
                If Me._disabled(id) Then Return False
            Next
            Return Me._allEventsEnabled
        End Function

        Public Sub SetEnabled(ByVal eventId As Integer, ByVal enabled As Boolean)
            Me._disabled(eventId) = Not enabled
        End Sub

        Public Sub SetEnabled(ByVal eventIds As Integer(), ByVal enabled As Boolean)
            For Each id As Integer In eventIds
                Me._disabled(id) = Not enabled
            Next
        End Sub

        Public Property AllEventsEnabled() As Boolean
            ' A master switch over the per-event flags, which it leaves as they are.
            Get
                Return Me._allEventsEnabled
            End Get
            Set(ByVal value As Boolean)
                Me._allEventsEnabled = value
            End Set
        End Property

        Public Sub IncrementInProgress(ByVal eventId As Integer)
            Me._inProgress(eventId) += 1
        End Sub

        Public Sub DecrementInProgress(ByVal eventId As Integer)
            If Me._inProgress(eventId) > 0 Then Me._inProgress(eventId) -= 1
        End Sub
    End Class

End Namespace
