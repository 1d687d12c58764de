/*
 * Reference-counts uses shared by the wrapper classes, calling Module.__crt_dll_initialize on the
 * first Initialize and Module.__crt_dll_terminate when Terminate brings the count back to zero.
 */
using System.Runtime.CompilerServices;
using System.Threading;

internal class WxLibrary
{
        // FIELDS /////////////////////////////////////////////////////////////////

        private static int sm_inits;

        // CONSTRUCTORS ///////////////////////////////////////////////////////////
        static WxLibrary()
        {
                sm_inits = 0;
        }

        public WxLibrary()
        {
                Initialize();
        }

        // METHODS ////////////////////////////////////////////////////////////////
#pragma warning disable 414
        public static void Initialize()
        {
                // Both methods lock on the WxLibrary type so the count and the one-time calls stay
                // consistent across threads.
                Monitor.Enter(typeof(WxLibrary));
                // Post-increment gives the old count, so only the call taking it from 0 to 1
                // initializes.
                int n = sm_inits++;
                if (n == 0)
                {
#pragma warning disable 169
                        Module.__crt_dll_initialize();
                }
                Monitor.Exit(typeof(WxLibrary));
        }

        public static void Terminate()
        {
                Monitor.Enter(typeof(WxLibrary));
                --sm_inits;
                if (sm_inits == 0)
                {
#pragma warning disable 169
                        Module.__crt_dll_terminate();
                }
                Monitor.Exit(typeof(WxLibrary));
        }
#pragma warning restore 169
}
