/*
 * Runs delegates on one designated thread, fThread, and hands calls from other threads over to it.
 * A caller on fThread runs the delegate directly. Any other caller takes fInvokeMutex, puts the
 * delegate and arguments in the shared fields, and signals fInvokeBegin. It then waits on
 * fInvokeEnd and reads fInvokeResult and fInvokeException back. Because the shared fields hold
 * only one call at a time, the mutex must be held from publishing until the fields are cleared.
 * sThreadInstance records the single live instance.
 */
using System;
using System.Threading;
using System.Diagnostics;

namespace Garviria
{
    internal partial class PalmThread
    {
        private static PalmThread sThreadInstance = null;

        private Thread fThread;

        private bool fExitThread;
        private Mutex fInvokeMutex;
        private AutoResetEvent fInvokeBegin;
        private AutoResetEvent fInvokeEnd;
        private Delegate fInvokeDelegate;
        private object[] fInvokeArguments;
        private object fInvokeResult;
        private System.Exception fInvokeException;

        internal PalmThread()
        {
            fInvokeMutex = new Mutex();
            fInvokeBegin = new AutoResetEvent(false);
            fInvokeEnd = new AutoResetEvent(false);
            //... there should never be more than _one_ PalmThread instance...
            fExitThread = false;

            // A second construction while an instance is registered trips this assert in debug
            // builds and then replaces the registered instance.
            Debug.Assert(sThreadInstance == null);
            sThreadInstance = this;
        }

        /// <summary>
        /// After this runs, fThread is null, so InvokeRequired is true for every caller and Invoke
        /// never takes the direct path.
        /// </summary>
        internal void NoThreadMain()
        {
            fExitThread = true;
            fThread = null;
            sThreadInstance = null;
        }

        internal void Exit()
        {
            fExitThread = true;
        }

        internal delegate void VoidDelegate();

        internal bool InvokeRequired
        {
            get
            {
                // Compares against fThread, which may be null; then every thread counts as
                // foreign.
                if (System.Threading.Thread.CurrentThread != fThread)
                    return true;
                else
                    return false;
            }
        }

        internal object Invoke(Delegate @delegate, object[] arguments)
        {
            Exception exception = null;
            object result = null;

            // Runs inline on the owning thread, because signalling fInvokeBegin and then waiting
            // on fInvokeEnd from that same thread would stall until the timeout.
            if (System.Threading.Thread.CurrentThread == fThread)
                return @delegate.DynamicInvoke(arguments);

            else
            {
                result = null;
                exception = null;

                // Waits up to 60 000 ms for any other caller's hand-off to finish before touching
                // the shared fields.
                if (!fInvokeMutex.WaitOne(60*1000, false))
                {
                    throw new ApplicationException("Timeout waiting for PalmThread!");
                }
                try
                {
                    fInvokeDelegate = @delegate;
                    fInvokeArguments = arguments;

                    fInvokeBegin.Set();
                    // The 60-second wait covers only this call's execution; on timeout the finally
                    // block still clears the fields and frees the mutex.
                    if (!fInvokeEnd.WaitOne(60*1000, false))
                    {
                        throw new ApplicationException("Timeout waiting for PalmThread invocation to end!");
                    }

                    result = fInvokeResult;
                    exception = fInvokeException;
                }
                finally
                {
                    // Clearing here, inside finally, keeps a timed-out or failed call from leaking
                    // its arguments or result into the next caller's hand-off.
                    fInvokeDelegate = null;
                    fInvokeArguments = null;
                    fInvokeResult = null;
                    fInvokeException = null;
                    fInvokeMutex.ReleaseMutex();
                }

                // An exception raised by the delegate on the other thread is rethrown here, on the
                // calling thread.
                if (null != exception)
                    throw exception;

                return result;
            }
        }
    }
}
