using System;

namespace Garviria.Mapi
{
	public sealed partial class MsgStore
	{
		/// <summary>
		/// Reads the ids of the standard folders: the root, the inbox (the receive folder), the
		/// store's own IPM folders and the ones the root folder names (calendar to drafts).
		/// </summary>
		internal MsgStore(IMsgStore pIMsgStore, uint ulUnicodeFlag, uint ulStoreSupportMask)
			: base(pIMsgStore, ulUnicodeFlag, ulStoreSupportMask)
		{
			m_idRoot = SpecialFolderId(cFolderRoot);
			m_idInbox = SpecialFolderId(cFolderInbox);
			m_idIpmSubtree = SpecialFolderId(cFolderIpmSubtree);
			m_idOutbox = SpecialFolderId(cFolderOutbox);
			m_idSent = SpecialFolderId(cFolderSent);
			m_idWastebasket = SpecialFolderId(cFolderWastebasket);

			m_idCalendar = SpecialFolderId(cFolderCalendar);
			m_idContacts = SpecialFolderId(cFolderContacts);
			m_idJournal = SpecialFolderId(cFolderJournal);
			m_idNotes = SpecialFolderId(cFolderNotes);
			m_idTasks = SpecialFolderId(cFolderTasks);
			m_idDrafts = SpecialFolderId(cFolderDrafts);
			m_bStandardFoldersRetrieved = true;
		}

		/// <summary>
		/// The id of a special folder name, read from the store (null when the store has no such
		/// folder or the name is not one of the special names).
		/// </summary>
		private byte[] SpecialFolderId(string name)
		{
			if (name.Equals(cFolderRoot))
				return FolderProp(null, MapiConst.PR_ENTRYID);
			if (name.Equals(cFolderInbox))
			{
				byte[] entryId;
				if (m_pIMsgStore.GetReceiveFolder(null, m_ulUnicodeFlag, out entryId) < 0)
					return null;
				return entryId;
			}
			if (name.Equals(cFolderIpmSubtree))
				return GetBinaryProp(m_pIMsgStore, MapiConst.PR_IPM_SUBTREE_ENTRYID);
			if (name.Equals(cFolderOutbox))
				return GetBinaryProp(m_pIMsgStore, MapiConst.PR_IPM_OUTBOX_ENTRYID);
			if (name.Equals(cFolderSent))
				return GetBinaryProp(m_pIMsgStore, MapiConst.PR_IPM_SENTMAIL_ENTRYID);
			if (name.Equals(cFolderWastebasket))
				return GetBinaryProp(m_pIMsgStore, MapiConst.PR_IPM_WASTEBASKET_ENTRYID);
			if (name.Equals(cFolderCalendar))
				return FolderProp(null, MapiConst.PR_IPM_APPOINTMENT_ENTRYID);
			if (name.Equals(cFolderContacts))
				return FolderProp(null, MapiConst.PR_IPM_CONTACT_ENTRYID);
			if (name.Equals(cFolderJournal))
				return FolderProp(null, MapiConst.PR_IPM_JOURNAL_ENTRYID);
			if (name.Equals(cFolderNotes))
				return FolderProp(null, MapiConst.PR_IPM_NOTE_ENTRYID);
			if (name.Equals(cFolderTasks))
				return FolderProp(null, MapiConst.PR_IPM_TASK_ENTRYID);
			if (name.Equals(cFolderDrafts))
				return FolderProp(null, MapiConst.PR_IPM_DRAFTS_ENTRYID);
			return null;
		}

		/// <summary>A binary property of a folder (the root folder for a null id).</summary>
		private byte[] FolderProp(byte[] folderId, uint propTag)
		{
			uint objType;
			IUnknown pUnk;
			CheckResult(m_pIMsgStore.OpenEntry(folderId, 0, out objType, out pUnk), "IMsgStore::OpenEntry");
			try
			{
				return GetBinaryProp((IMAPIProp)pUnk, propTag);
			}
			finally
			{
				pUnk.Release();
			}
		}

		/// <summary>
		/// Walks the names from the start folder (the root for null) down the folder hierarchy,
		/// matching display names without regard to case; a name starting with '@' stands for that
		/// special folder. Returns null when a name is not found.
		/// </summary>
		private byte[] InternalGetFolderId(byte[] startFolderId, string[] folderNames)
		{
			byte[] folderId = startFolderId;

			foreach (string name in folderNames)
			{
				if (name.Length == 0)
					continue;

				if (name[0] == '@')
				{
					folderId = SpecialFolderId(name);
				}
				else
				{
					uint objType;
					IUnknown pUnk;
					CheckResult(m_pIMsgStore.OpenEntry(folderId, 0, out objType, out pUnk), "IMsgStore::OpenEntry");
					try
					{
						if (objType != MapiConst.MAPI_FOLDER)
							return null;

						IMAPITable pTable;
						CheckResult(((IMAPIFolder)pUnk).GetHierarchyTable(m_ulUnicodeFlag, out pTable), "IMAPIFolder::GetHierarchyTable");
						try
						{
							folderId = (byte[])FindRowValue(pTable, MapiConst.PR_DISPLAY_NAME, name, MapiConst.PR_ENTRYID);
						}
						finally
						{
							pTable.Release();
						}
					}
					finally
					{
						pUnk.Release();
					}
				}

				if (folderId == null)
					return null;
			}

			if (folderId == null)
				folderId = FolderProp(null, MapiConst.PR_ENTRYID);
			return folderId;
		}

		internal static MapiObject OpenEntry(IMsgStore pIMsgStore, byte[] entryId, AccessFlags accessFlags, uint ulUnicodeFlag, uint ulStoreSupportMask)
		{
			uint objType;
			IUnknown pUnk;
			CheckResult(pIMsgStore.OpenEntry(entryId, (uint)accessFlags, out objType, out pUnk), "IMsgStore::OpenEntry");
			return WrapEntry(objType, pUnk, ulUnicodeFlag, ulStoreSupportMask);
		}

		internal static byte[] MakePermanentEntryId(IMsgStore pIMsgStore, byte[] entryId)
		{
			uint objType;
			IUnknown pUnk;
			CheckResult(pIMsgStore.OpenEntry(entryId, 0, out objType, out pUnk), "IMsgStore::OpenEntry");
			try
			{
				return GetBinaryProp((IMAPIProp)pUnk, MapiConst.PR_ENTRYID);
			}
			finally
			{
				pUnk.Release();
			}
		}
	}

	public sealed partial class MapiSession
	{
		internal MapiSession(IMAPISession pIMAPISession, uint ulUnicodeFlag)
			: base(pIMAPISession, ulUnicodeFlag)
		{
			m_ulUnicodeFlag_GetMsgStoresTable = ulUnicodeFlag;
		}

		/// <summary>A null or empty profile name logs on to the default profile.</summary>
		private static MapiSession InternalMapiLogonEx(string profileName, string password, LogonFlags flags)
		{
			uint ulFlags = (uint)flags | MapiConst.MAPI_EXTENDED | MapiConst.MAPI_NEW_SESSION | MapiConst.MAPI_UNICODE;
			if (String.IsNullOrEmpty(profileName))
				ulFlags |= MapiConst.MAPI_USE_DEFAULT;

			IMAPISession pSession;
			CheckResult(Mapi32.MAPILogonEx(0, profileName, password, ulFlags, out pSession), "MAPILogonEx");
			return new MapiSession(pSession, MapiConst.MAPI_UNICODE);
		}

		/// <summary>The message stores of the profile, one row each.</summary>
		public MapiTable GetMsgStoresTable()
		{
			if (m_pThread.InvokeRequired)
				return (MapiTable)m_pThread.Invoke(new GetMsgStoresTableDelegate(GetMsgStoresTable), null);

			IMAPITable pTable;
			CheckResult(m_pIMAPISession.GetMsgStoresTable(m_ulUnicodeFlag_GetMsgStoresTable, out pTable), "IMAPISession::GetMsgStoresTable");
			return new MapiTable(pTable, null, m_ulUnicodeFlag_GetMsgStoresTable);
		}

		public unsafe MsgStore OpenMsgStore(byte[] entryId, OpenMsgStoreFlags flags)
		{
			if (m_pThread.InvokeRequired)
				return (MsgStore)m_pThread.Invoke(new OpenMsgStoreDelegate(OpenMsgStore), new object[] { entryId, flags });

			IMsgStore pStore;
			CheckResult(m_pIMAPISession.OpenMsgStore(0, entryId, (uint)flags, out pStore), "IMAPISession::OpenMsgStore");

			_SPropTagArray tags;
			_SPropValue* pProps = null;
			uint cValues;
			uint ulStoreSupportMask = 0;
			tags.cValues = 1;
			tags.aulPropTag = MapiConst.PR_STORE_SUPPORT_MASK;
			try
			{
				if (pStore.GetProps(&tags, 0, &cValues, &pProps) >= 0 && pProps->ulPropTag == MapiConst.PR_STORE_SUPPORT_MASK)
					ulStoreSupportMask = pProps->Value.ul;
			}
			finally
			{
				Mapi32.MAPIFreeBuffer(pProps);
			}

			uint ulUnicodeFlag = (ulStoreSupportMask & MapiConst.STORE_UNICODE_OK) != 0 ? MapiConst.MAPI_UNICODE : 0;
			return new MsgStore(pStore, ulUnicodeFlag, ulStoreSupportMask);
		}

		/// <summary>
		/// Opens the store with that display name (ignoring case), or the default store for a null
		/// name. A name no store has throws MAPI_E_NOT_FOUND.
		/// </summary>
		public MsgStore OpenMsgStoreByName(string storeName, OpenMsgStoreFlags flags)
		{
			if (m_pThread.InvokeRequired)
				return (MsgStore)m_pThread.Invoke(new OpenMsgStoreByNameDelegate(OpenMsgStoreByName), new object[] { storeName, flags });

			IMAPITable pTable;
			CheckResult(m_pIMAPISession.GetMsgStoresTable(m_ulUnicodeFlag_GetMsgStoresTable, out pTable), "IMAPISession::GetMsgStoresTable");
			byte[] entryId;
			try
			{
				if (storeName == null)
					entryId = (byte[])FindRowValue(pTable, MapiConst.PR_DEFAULT_STORE, true, MapiConst.PR_ENTRYID);
				else
					entryId = (byte[])FindRowValue(pTable, MapiConst.PR_DISPLAY_NAME, storeName, MapiConst.PR_ENTRYID);
			}
			finally
			{
				pTable.Release();
			}

			if (entryId == null)
				throw new MapiException(String.Format("Message store '{0}' not found.", storeName == null ? "(default)" : storeName), MapiConst.MAPI_E_NOT_FOUND);
			return OpenMsgStore(entryId, flags);
		}
	}

	public sealed partial class ProfAdmin
	{
		private static ProfAdmin InternalCreate()
		{
			IProfAdmin pProfAdmin;
			CheckResult(Mapi32.MAPIAdminProfiles(0, out pProfAdmin), "MAPIAdminProfiles");
			return new ProfAdmin(pProfAdmin, 0);
		}

		/// <summary>The profiles, one row each (PR_DISPLAY_NAME, PR_DEFAULT_PROFILE).</summary>
		public MapiTable GetProfileTable()
		{
			if (m_pThread.InvokeRequired)
				return (MapiTable)m_pThread.Invoke(new GetProfileTableDelegate(GetProfileTable), null);

			IMAPITable pTable;
			CheckResult(m_pIProfAdmin.GetProfileTable(m_ulUnicodeFlag, out pTable), "IProfAdmin::GetProfileTable");
			return new MapiTable(pTable, null, m_ulUnicodeFlag);
		}
	}
}
