internal partial class WxLibrary {
    /// <summary>
    /// Counts outstanding Initialize calls; it is read and changed only while holding the lock on
    /// the WxLibrary type.
    /// </summary>
    private static int sm_inits = 0;

    public static void Initialize() {
        System.Threading.Monitor.Enter(typeof(WxLibrary));
        // Post-increment means only the call that moves the count from 0 to 1 initializes.
        if (sm_inits++ == 0) {
            Module.__crt_dll_initialize();
        }
        System.Threading.Monitor.Exit(typeof(WxLibrary));
    }

    public static void Terminate() {
        System.Threading.Monitor.Enter(typeof(WxLibrary));
        // Cleanup runs only when the count returns to 0, so each Terminate must match an earlier
        // Initialize.
        if (--(sm_inits) == 0) {
            Module.__crt_dll_terminate();
        }
        System.Threading.Monitor.Exit(typeof(WxLibrary));
    }

    public WxLibrary() {
        Initialize();
    }

    public void __dtor() {
        // The finalizer is suppressed here, so this explicit call is what releases the
        // constructor's Initialize.
        System.GC.SuppressFinalize(this);
        Terminate();
    }
}
