/*
 * Counts initializations of the native runtime. The first Initialize runs
 * Module.__crt_dll_initialize, and the Terminate that brings the count back to zero runs
 * Module.__crt_dll_terminate, both while holding a lock on the type.
 */
using System.Runtime.CompilerServices;
using System.Threading;

internal class WxLibrary
{
    static int sm_inits;

    public static void Initialize() {
        Monitor.Enter(typeof(WxLibrary));
        if (sm_inits++ == 0) {
            Module.__crt_dll_initialize();
        }
        Monitor.Exit(typeof(WxLibrary));
    }

    public static void Terminate() {
        Monitor.Enter(typeof(WxLibrary));
        if (--sm_inits == 0) {
            Module.__crt_dll_terminate();
        }
        Monitor.Exit(typeof(WxLibrary));
    }

    public WxLibrary() { Initialize(); }
}
