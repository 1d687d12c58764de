/*
 * Wraps a MAPI message store and resolves folder paths to entry ids. GetFolderId answers single
 * special names such as "@INBOX" from cached ids. Before returning a cached id, it makes that id
 * permanent and stores the result back in the field. Every other path, including multi-part paths
 * and unrecognised special names, goes to InternalGetFolderId on the MAPI thread. OpenEntry and
 * MakePermanentEntryId move to that thread through Invoke whenever InvokeRequired is true.
 */
using System;
using System.ComponentModel;
using System.Reflection;

namespace Garviria.Mapi
{
    public sealed partial class MsgStore : MapiProp
    {
				/// <summary>
				/// ReadOnly only guides designers and property grids. The field can still be
				/// assigned, and GetFolderId compares against whatever value it holds at the time.
				/// </summary>
				[ ReadOnly( true ) ]
        public static string cFolderRoot = "@ROOT";
				[ ReadOnly( true ) ]
        public static string cFolderIpmSubtree = "@IPM_SUBTREE";
				[ ReadOnly( true ) ]
        public static string cFolderInbox = "@INBOX";
				[ ReadOnly( true ) ]
        public static string cFolderOutbox = "@OUTBOX";
				[ ReadOnly( true ) ]
        public static string cFolderSent = "@SENT";
				[ ReadOnly( true ) ]
        public static string cFolderWastebasket = "@WASTEBASKET";
				[ ReadOnly( true ) ]
        public static string cFolderCalendar = "@CALENDAR";
				[ ReadOnly( true ) ]
        public static string cFolderContacts = "@CONTACTS";
				[ ReadOnly( true ) ]
        public static string cFolderJournal = "@JOURNAL";
				[ ReadOnly( true ) ]
        public static string cFolderNotes = "@NOTES";
				[ ReadOnly( true ) ]
        public static string cFolderTasks = "@TASKS";
				[ ReadOnly( true ) ]
        public static string cFolderDrafts = "@DRAFTS";

        /// <summary>
        /// These cached ids are checked first for matching special names, and the code treats a
        /// null entry as no known folder.
        /// </summary>
        byte[] m_idRoot;
        byte[] m_idIpmSubtree;
        byte[] m_idInbox;
        byte[] m_idOutbox;
        byte[] m_idSent;
        byte[] m_idWastebasket;

        /// <summary>
        /// Until this flag is true, the calendar through drafts names are not answered from the
        /// cache and fall through to the internal lookup.
        /// </summary>
        bool m_bStandardFoldersRetrieved = false;

        byte[] m_idCalendar;
        byte[] m_idContacts;
        byte[] m_idJournal;
        byte[] m_idNotes;
        byte[] m_idTasks;
        byte[] m_idDrafts;

        unsafe internal IMsgStore m_pIMsgStore
        {
            get
            {
                return (IMsgStore)m_pIUnknown;
            }
        }

        /// <summary>
        /// Splits the path on '/'. For example, "Inbox/Sub" gives two parts and skips the
        /// special-name checks. An empty path gives a single empty part, and then folderNames[0][0]
        /// throws; a null path also throws.
        /// </summary>
        public byte[] GetFolderId(byte[] startFolderId, string path)
        {
            string[] folderNames = path.Split('/');

            // Only a single part beginning with '@' can be a special name; the comparisons use
            // exact case.
            if ((folderNames.Length == 1) && (folderNames[0][0] == '@'))
            {
                if (folderNames[0].Equals(MsgStore.cFolderRoot))
                {
                    // The root id is returned as cached, with no permanent conversion.
                    return m_idRoot;
                }

                if (folderNames[0].Equals(MsgStore.cFolderIpmSubtree))
                {
                    // A non-zero first byte is treated as a short-term id. It is converted once
                    // and stored back, so later calls skip the conversion when the stored id
                    // starts with zero.
                    if (m_idIpmSubtree != null)
                    {
                        if (m_idIpmSubtree[0] != 0)
                        {
                            m_idIpmSubtree = MakePermanentEntryId(m_idIpmSubtree);
                        }
                    }

                    return m_idIpmSubtree;
                }

                if (folderNames[0].Equals(MsgStore.cFolderInbox))
                {
                    if (m_idInbox != null)
                    {
                        if (m_idInbox[0] != 0)
                        {
                            m_idInbox = MakePermanentEntryId(m_idInbox);
                        }
                    }

                    return m_idInbox;
                }

                if (folderNames[0].Equals(MsgStore.cFolderOutbox))
                {
                    if (m_idOutbox != null)
                    {
                        if (m_idOutbox[0] != 0)
                        {
                            m_idOutbox = MakePermanentEntryId(m_idOutbox);
                        }
                    }

                    return m_idOutbox;
                }

                if (folderNames[0].Equals(MsgStore.cFolderSent))
                {
                    if (m_idSent != null)
                    {
                        if (m_idSent[0] != 0)
                        {
                            m_idSent = MakePermanentEntryId(m_idSent);
                        }
                    }

                    return m_idSent;
                }

                if (folderNames[0].Equals(MsgStore.cFolderWastebasket))
                {
                    if (m_idWastebasket != null)
                    {
                        if (m_idWastebasket[0] != 0)
                        {
                            m_idWastebasket = MakePermanentEntryId(m_idWastebasket);
                        }
                    }

                    return m_idWastebasket;
                }

                // For example, "@CALENDAR" is answered here only after the flag is set; before
                // that it reaches InternalGetFolderId like any other path.
                if (m_bStandardFoldersRetrieved)
                {
                    if (folderNames[0].Equals(MsgStore.cFolderCalendar))
                    {
                        if (m_idCalendar != null)
                        {
                            if (m_idCalendar[0] != 0)
                            {
                                m_idCalendar = MakePermanentEntryId(m_idCalendar);
                            }
                        }

                        return m_idCalendar;
                    }

                    if (folderNames[0].Equals(MsgStore.cFolderContacts))
                    {
                        if (m_idContacts != null)
                        {
                            if (m_idContacts[0] != 0)
                            {
                                m_idContacts = MakePermanentEntryId(m_idContacts);
                            }
                        }

                        return m_idContacts;
                    }

                    if (folderNames[0].Equals(MsgStore.cFolderJournal))
                    {
                        if (m_idJournal != null)
                        {
                            if (m_idJournal[0] != 0)
                            {
                                m_idJournal = MakePermanentEntryId(m_idJournal);
                            }
                        }

                        return m_idJournal;
                    }

                    if (folderNames[0].Equals(MsgStore.cFolderNotes))
                    {
                        if (m_idNotes != null)
                        {
                            if (m_idNotes[0] != 0)
                            {
                                m_idNotes = MakePermanentEntryId(m_idNotes);
                            }
                        }

                        return m_idNotes;
                    }

                    if (folderNames[0].Equals(MsgStore.cFolderTasks))
                    {
                        if (m_idTasks != null)
                        {
                            if (m_idTasks[0] != 0)
                            {
                                m_idTasks = MakePermanentEntryId(m_idTasks);
                            }
                        }

                        return m_idTasks;
                    }

                    if (folderNames[0].Equals(MsgStore.cFolderDrafts))
                    {
                        if (m_idDrafts != null)
                        {
                            if (m_idDrafts[0] != 0)
                            {
                                m_idDrafts = MakePermanentEntryId(m_idDrafts);
                            }
                        }

                        return m_idDrafts;
                    }
                }
            }

            // The already-split parts are passed on, so the internal lookup does not split the
            // path again.
            if (m_pThread.InvokeRequired)
            {
                return (byte[])m_pThread.Invoke(new InternalGetFolderIdDelegate(this.InternalGetFolderId), new object[] { startFolderId, folderNames });
            }

            return InternalGetFolderId(startFolderId, folderNames);
        }

        /// <summary>
        /// A null start folder is passed on, leaving the internal lookup to choose where to begin.
        /// </summary>
        public byte[] GetFolderId(string path)
        {
            return GetFolderId(null, path);
        }

        unsafe public MapiObject OpenEntry(byte[] entryId, AccessFlags accessFlags)
        {
            if (m_pThread.InvokeRequired)
            {
                return (MapiObject)m_pThread.Invoke(new OpenEntryDelegate(this.OpenEntry), new object[] { entryId, accessFlags });
            }

            // The store interface, Unicode flag and support mask are passed to the statically
            // called overload, which does the native open.
            return MsgStore.OpenEntry(m_pIMsgStore, entryId, accessFlags, m_ulUnicodeFlag, m_ulStoreSupportMask);
        }

        unsafe public byte[] MakePermanentEntryId(byte[] entryId)
        {
            // As in MapiContainer, a zero first byte is returned unchanged without changing
            // threads, and a null or empty array throws.
            if (entryId[0] == 0)
            {
                return entryId;
            }

            if (m_pThread.InvokeRequired)
            {
                return (byte[])m_pThread.Invoke(new MakePermanentEntryIdDelegate(this.MakePermanentEntryId), new object[] { entryId });
            }

            return MsgStore.MakePermanentEntryId(m_pIMsgStore, entryId);
        }

        //
        // Object lifetime methods
        //

        new public void __dtor()
        {
            GC.SuppressFinalize(this);
            // The finalizer is suppressed first, so MapiObject's Finalize, run here through
            // reflection, does not run again during garbage collection.
            typeof(MapiObject).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
        }

        private delegate byte[] InternalGetFolderIdDelegate(byte[] startFolderId, string[] folderNames);
    }
}
