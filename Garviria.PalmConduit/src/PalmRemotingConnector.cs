internal partial class PalmRemotingConnector : System.MarshalByRefObject, Garviria.SpPalm.IHandheld {
    private Garviria.SpPalm.IHandheldDatabase m_pLastOpenedDatabase;
    private unsafe UnmanagedPalm* m_pUnmanaged;
    private bool m_bInterrupted;
    private bool m_bCancelled;
    /// <summary>
    /// Cancellation is checked first, so when both flags are set the cancelled-by-user exception is
    /// the one thrown.
    /// </summary>
    private void CheckCancelledOrInterrupted() {
        if (this.m_bCancelled) {
            throw new Garviria.SpPalm.PalmSynchronizationCancelledByPalmUserException();
        }
        if (this.m_bInterrupted) {
            throw new Garviria.SpPalm.PalmSynchronizationInterruptedException();
        }
    }
    /// <summary>
    /// Nulling the pointer after deleting it makes repeat calls harmless; finalization is
    /// suppressed only when disposing is true.
    /// </summary>
    internal unsafe void Dispose(bool disposing) {
        if (null != this.m_pUnmanaged) {
            Module.delete(m_pUnmanaged);
            this.m_pUnmanaged = null;
        }
        if (disposing) {
            System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// A null lease gives this remoted object an unlimited lifetime, so remoting never disconnects
    /// it for being idle.
    /// </summary>
    public override object InitializeLifetimeService() {
        return null;
    }
}
