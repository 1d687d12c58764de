' Stand-in for the control vendor's SubObjectDisposed notification (Infragistics.Shared), not in the code base:
' the delegate and the SubObjectBase event that tells owners a sub-object was disposed. Written from the
' callers in Infragistics (scroll bar info, dock panes).
Namespace Infragistics.Shared

    Public Delegate Sub SubObjectDisposedEventHandler(ByVal subObject As SubObjectBase)

    Partial Public MustInherit Class SubObjectBase

        Private _disposedListeners As SubObjectDisposedEventHandler
        Public Custom Event SubObjectDisposed As SubObjectDisposedEventHandler
            AddHandler(ByVal value As SubObjectDisposedEventHandler)
                Me._disposedListeners = CType([Delegate].Combine(Me._disposedListeners, value), SubObjectDisposedEventHandler)
            End AddHandler
            RemoveHandler(ByVal value As SubObjectDisposedEventHandler)
                Me._disposedListeners = CType([Delegate].Remove(Me._disposedListeners, value), SubObjectDisposedEventHandler)
            End RemoveHandler
            RaiseEvent(ByVal subObject As SubObjectBase)
                If Me._disposedListeners IsNot Nothing Then Me._disposedListeners(subObject)
            End RaiseEvent
        End Event

        Friend Sub RaiseSubObjectDisposed()
            Dim listeners As SubObjectDisposedEventHandler = Me._disposedListeners
            Me._disposedListeners = Nothing
            If listeners IsNot Nothing Then listeners(Me)
        End Sub
    End Class

End Namespace
