/// <summary>
/// Reference-counts the native CRT setup. The first Initialize calls __crt_dll_initialize, and
/// Terminate calls __crt_dll_terminate when the count returns to zero. Every constructor call
/// counts as one Initialize.
/// </summary>
internal class WxLibrary {
    private static int sm_inits;
    public static void Initialize() {
        System.Threading.Monitor.Enter(typeof(WxLibrary));
        int previousInits;
        // Post-increment returns the old count, so only the step from zero to one initializes.
        previousInits = (WxLibrary.sm_inits)++;
        if (0 == previousInits) {
            Module.__crt_dll_initialize();
        }
        System.Threading.Monitor.Exit(typeof(WxLibrary));
    }
    public static void Terminate() {
        System.Threading.Monitor.Enter(typeof(WxLibrary));
        WxLibrary.sm_inits--;
        if (0 == WxLibrary.sm_inits) {
            Module.__crt_dll_terminate();
        }
        System.Threading.Monitor.Exit(typeof(WxLibrary));
    }
    public WxLibrary() {
        WxLibrary.Initialize();
    }
    static WxLibrary() {
        WxLibrary.sm_inits = 0;
    }
}
