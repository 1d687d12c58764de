using System;
using System.Reflection;
using System.Threading;

namespace Garviria
{
    internal partial class PalmThread
    {
        /// <summary>
        /// The one PalmThread, or null when none runs.
        /// </summary>
        internal static PalmThread GetThread()
        {
            return sThreadInstance;
        }

        /// <summary>
        /// Makes the calling thread the worker until Exit: it runs each delegate handed over by
        /// Invoke, and calls idle between them (and before the first), about ten times a second.
        /// </summary>
        internal void ThreadMain(VoidDelegate idle)
        {
            fThread = Thread.CurrentThread;
            try
            {
                while (!fExitThread)
                {
                    if (idle != null)
                        idle();
                    if (!fInvokeBegin.WaitOne(100, false))
                        continue;
                    try
                    {
                        fInvokeResult = fInvokeDelegate.DynamicInvoke(fInvokeArguments);
                    }
                    catch (TargetInvocationException e)
                    {
                        fInvokeException = e.InnerException;
                    }
                    catch (Exception e)
                    {
                        fInvokeException = e;
                    }
                    fInvokeEnd.Set();
                }
            }
            finally
            {
                fThread = null;
                sThreadInstance = null;
            }
        }
    }
}
