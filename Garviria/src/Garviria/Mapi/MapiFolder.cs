/*
 * Adds message creation and deletion to a container that wraps a MAPI folder. Normal and
 * associated messages come from the same internal creator and differ only in the MAPI_ASSOCIATED
 * flag. Deleting by record key follows the container's thread rule: the method re-invokes itself
 * on the MAPI thread when InvokeRequired is true, then resolves the key and deletes the message.
 */
using System;
using System.Xml.XPath;
using System.Reflection;

namespace Garviria.Mapi
{
    public sealed partial class MapiFolder : MapiContainer
    {
        private const uint MAPI_ASSOCIATED = 0x00000040;

        unsafe internal IMAPIFolder m_pIMAPIFolder
        {
            get
            {
                return (IMAPIFolder)m_pIUnknown;
            }
        }

        unsafe internal MapiFolder(IMAPIFolder pIMAPIFolder, uint ulUnicodeFlag, uint ulStoreSupportMask)
            :
            base(pIMAPIFolder, ulUnicodeFlag, ulStoreSupportMask)
        {
        }

        public Message CreateMessage()
        {
            return InternalCreateMessage(0);
        }

        public Message CreateAssociatedMessage()
        {
            return InternalCreateMessage(MAPI_ASSOCIATED);
        }

        public void DeleteMessageByRecordKey(byte[] recordKey)
        {
            if (m_pThread.InvokeRequired)
            {
                m_pThread.Invoke(new DeleteMessageDelegate(this.DeleteMessageByRecordKey), new object[] { recordKey });
                // The return stops the caller's thread from also running the deletion after the
                // MAPI thread has done it.
                return;
            }

            byte[] entryId = EntryIdFromRecordKey(recordKey);

            // A record key that resolves to no entry id is ignored, with no error.
            if (entryId != null)
            {
                DeleteMessage(entryId);
            }
        }

        //
        // Object lifetime methods
        //

        new public void __dtor()
        {
            GC.SuppressFinalize(this);
            // Same lifetime cleanup as the container: the finalizer is suppressed, then
            // MapiObject's Finalize runs once now.
            typeof(MapiObject).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
        }

        private delegate void CopyMessageDelegate(byte[] idMessage, MapiFolder destination, bool move);
        private delegate Message CreateMessageDelegate(uint flags);
        private delegate void DeleteMessageDelegate(byte[] idMessage);
    }
}
