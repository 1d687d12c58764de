/*
 * Wraps the MAPI profile administration interface. Create follows the same pattern as the session
 * logon: it takes a reference on the shared MAPI thread and runs InternalCreate there when the
 * caller is on another thread. It releases the reference in finally on every path, including when
 * the creation throws.
 */
using System;
using System.Reflection;

namespace Garviria.Mapi
{
    public sealed partial class ProfAdmin : MapiObject
    {
        unsafe internal IProfAdmin m_pIProfAdmin
        {
            get
            {
                return (IProfAdmin)m_pIUnknown;
            }
        }

        unsafe internal ProfAdmin(IProfAdmin pIProfAdmin, uint ulUnicodeFlag)
            :
            base(pIProfAdmin, ulUnicodeFlag)
        {
        }

        public static ProfAdmin Create()
        {
            // Starts as null so that finally releases only a reference that was actually taken.
            MapiThread thread = null;
            ProfAdmin proton;

            try
            {
                thread = MapiThread.GetThreadAndAddRef();

                if (thread.InvokeRequired)
                {
                    // The argument list is null because the delegate takes no parameters.
                    // Returning here still runs finally.
                    return (ProfAdmin)thread.Invoke(new CreateDelegate(ProfAdmin.InternalCreate), null);
                }

                proton = InternalCreate();
            }
            finally
            {
                if (thread != null)
                {
                    thread.Release();
                }
            }

            return proton;
        }

        //
        // Object lifetime methods
        //

        new public void __dtor()
        {
            GC.SuppressFinalize(this);
            // Suppresses the finalizer, then invokes MapiObject's Finalize through reflection, so
            // cleanup runs now and only once.
            typeof(MapiObject).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
        }

        private delegate ProfAdmin CreateDelegate();
        private delegate MapiTable GetProfileTableDelegate();
    }
}
