/*
 * Wraps a MAPI session and provides logon and opening of the default message store. MapiLogonEx
 * takes a reference on the shared MAPI thread for the duration of the call. It runs the logon on
 * that thread when the caller is on a different one, and releases the reference in finally even if
 * the logon throws.
 */
using System;
using System.Reflection;

namespace Garviria.Mapi
{
    public sealed partial class MapiSession : MapiObject
    {
        uint m_ulUnicodeFlag_GetMsgStoresTable;

        unsafe internal IMAPISession m_pIMAPISession
        {
            get
            {
                return (IMAPISession)m_pIUnknown;
            }
        }

        public static MapiSession MapiLogonEx(string profileName, string password, LogonFlags flags)
        {
            MapiSession session;
            // Starts as null so that finally can tell whether GetThreadAndAddRef succeeded before
            // calling Release.
            MapiThread thread = null;

            try
            {
                thread = MapiThread.GetThreadAndAddRef();

                if (thread.InvokeRequired)
                {
                    // Returning from inside try still runs finally, so the reference is released
                    // on this path as well.
                    return (MapiSession)thread.Invoke(new MapiLogonExDelegate(MapiSession.InternalMapiLogonEx),
                        new object[] { profileName, password, flags });
                }

                session = InternalMapiLogonEx(profileName, password, flags);
            }
            finally
            {
                if (thread != null)
                {
                    thread.Release();
                }
            }

            return session;
        }

        public MsgStore OpenDefaultMsgStore(OpenMsgStoreFlags flags)
        {
            return OpenMsgStoreByName(null, flags);
        }

        //
        // Object lifetime methods
        //

        new public void __dtor()
        {
            GC.SuppressFinalize(this);
            // Suppresses the finalizer, then runs MapiObject's Finalize through reflection so
            // cleanup happens once and immediately.
            typeof(MapiObject).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
        }

        private delegate MapiTable GetMsgStoresTableDelegate();
        private delegate MapiSession MapiLogonExDelegate(string profileName, string password, LogonFlags flags);
        private delegate MsgStore OpenMsgStoreByNameDelegate(string storeName, OpenMsgStoreFlags flags);
        private delegate MsgStore OpenMsgStoreDelegate(byte[] entryId, OpenMsgStoreFlags flags);
    }
}
