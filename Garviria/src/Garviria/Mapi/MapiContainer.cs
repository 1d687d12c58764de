/*
 * Wraps a MAPI container interface and exposes its contents tables, permanent entry ids and entry
 * opening. The entry-id methods first check m_pThread.InvokeRequired. When it is true, they re-run
 * themselves on the MAPI thread through Invoke, so the native calls run on that thread. The
 * statically called overloads of MakePermanentEntryId and OpenEntry pass along the container
 * interface together with the stored Unicode flag and store support mask.
 */
using System;
using System.Reflection;

namespace Garviria.Mapi
{
    public partial class MapiContainer : MapiProp
    {
        /// <summary>
        /// The base class keeps the object as m_pIUnknown; this casts it to the container
        /// interface.
        /// </summary>
        unsafe internal IMAPIContainer m_pIMAPIContainer
        {
            get
            {
                return (IMAPIContainer)m_pIUnknown;
            }
        }

        unsafe internal MapiContainer(IMAPIContainer pIMAPIContainer, uint ulUnicodeFlag, uint ulStoreSupportMask)
            :
            base(pIMAPIContainer, ulUnicodeFlag, ulStoreSupportMask)
        {
        }

        /// <summary>
        /// The two table getters differ only in the flag they pass, false for normal contents and
        /// true for associated contents.
        /// </summary>
        public MapiTable GetContentsTable()
        {
            return InternalGetContentsTable(false);
        }

        public MapiTable GetAssociatedContentsTable()
        {
            return InternalGetContentsTable(true);
        }

        unsafe public byte[] MakePermanentEntryId(byte[] entryId)
        {
            // The code treats a zero first byte as already permanent and returns the same array
            // without changing threads. Because entryId[0] is read here, a null or empty array
            // throws.
            if (entryId[0] == 0)
            {
                return entryId;
            }

            if (m_pThread.InvokeRequired)
            {
                // The delegate points back at this method, so the call re-enters it on the MAPI
                // thread, where InvokeRequired is false.
                return (byte[])m_pThread.Invoke(new MakePermanentEntryIdDelegate(this.MakePermanentEntryId), new object[] { entryId });
            }

            return MapiContainer.MakePermanentEntryId(m_pIMAPIContainer, entryId);
        }

        unsafe public MapiObject OpenEntry(byte[] entryId, AccessFlags accessFlags)
        {
            if (m_pThread.InvokeRequired)
            {
                return (MapiObject)m_pThread.Invoke(new OpenEntryDelegate(this.OpenEntry), new object[] { entryId, accessFlags });
            }

            return MapiContainer.OpenEntry(m_pIMAPIContainer, entryId, accessFlags, m_ulUnicodeFlag, m_ulStoreSupportMask);
        }

        unsafe public MapiObject OpenEntryByRecordKey(byte[] recordKey, AccessFlags accessFlags)
        {
            if (m_pThread.InvokeRequired)
            {
                return (MapiObject)m_pThread.Invoke(new OpenEntryDelegate(this.OpenEntryByRecordKey), new object[] { recordKey, accessFlags });
            }

            // If the record key resolves to no entry id, the method returns null instead of
            // throwing.
            byte[] entryId = EntryIdFromRecordKey(recordKey);

            if (entryId == null)
            {
                return null;
            }

            return MapiContainer.OpenEntry(m_pIMAPIContainer, entryId, accessFlags, m_ulUnicodeFlag, m_ulStoreSupportMask);
        }

        //
        // Object lifetime methods
        //

        new public void __dtor()
        {
            // The finalizer is suppressed before MapiObject's Finalize is run through reflection,
            // so cleanup happens now and the garbage collector does not repeat it.
            GC.SuppressFinalize(this);
            typeof(MapiObject).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
        }

        private delegate MapiTable GetTableDelegate(bool option);
    }
}
