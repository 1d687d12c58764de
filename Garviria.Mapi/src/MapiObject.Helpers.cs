using System;

namespace Garviria.Mapi
{
	public partial class MapiObject
	{
		/// <summary>One binary property of an object, or null when the object does not have it.</summary>
		internal static unsafe byte[] GetBinaryProp(IMAPIProp pIMAPIProp, uint propTag)
		{
			_SPropTagArray tags;
			_SPropValue* pProps = null;
			uint cValues;

			tags.cValues = 1;
			tags.aulPropTag = propTag;
			try
			{
				CheckResult(pIMAPIProp.GetProps(&tags, 0, &cValues, &pProps), "IMAPIProp::GetProps");
				if ((pProps->ulPropTag & 0xFFFF) != MapiConst.PT_BINARY)
					return null;
				return (byte[])FieldMap.PropValueToObject(pProps);
			}
			finally
			{
				Mapi32.MAPIFreeBuffer(pProps);
			}
		}

		/// <summary>
		/// Looks through a table for the first row whose matchTag property equals the value (strings
		/// ignoring case) and returns that row's resultTag property, or null when no row matches.
		/// </summary>
		internal static unsafe object FindRowValue(IMAPITable pIMAPITable, uint matchTag, object matchValue, uint resultTag)
		{
			CMhBuffer buffer = new CMhBuffer();
			_SRowSet* pRows = null;
			try
			{
				_SPropTagArray* pColumns = (_SPropTagArray*)buffer.Allocate(8);
				pColumns->cValues = 1;
				pColumns->aulPropTag = resultTag;
				CheckResult(pIMAPITable.SetColumns(pColumns, 0), "IMAPITable::SetColumns");

				_SRestriction* pRestriction = (_SRestriction*)buffer.Allocate((uint)sizeof(_SRestriction));
				_SPropValue* pValue = (_SPropValue*)buffer.Allocate((uint)sizeof(_SPropValue));
				FieldMap.ObjectToSPropValue(matchTag, matchValue, pValue, &buffer);
				if (matchValue is string)
				{
					pRestriction->rt = MapiSqlTranslator.RES_CONTENT;
					pRestriction->res.resContent.ulFuzzyLevel = MapiSqlTranslator.FL_FULLSTRING | MapiSqlTranslator.FL_IGNORECASE;
					pRestriction->res.resContent.ulPropTag = matchTag;
					pRestriction->res.resContent.lpProp = pValue;
				}
				else
				{
					pRestriction->rt = MapiSqlTranslator.RES_PROPERTY;
					pRestriction->res.resProperty.relop = MapiSqlTranslator.RELOP_EQ;
					pRestriction->res.resProperty.ulPropTag = matchTag;
					pRestriction->res.resProperty.lpProp = pValue;
				}
				CheckResult(pIMAPITable.Restrict(pRestriction, 0), "IMAPITable::Restrict");
				CheckResult(pIMAPITable.QueryRows(1, 0, &pRows), "IMAPITable::QueryRows");
				if (pRows->cRows == 0 || (pRows->aRow.lpProps->ulPropTag & 0xFFFF) == MapiConst.PT_ERROR)
					return null;
				return FieldMap.PropValueToObject(pRows->aRow.lpProps);
			}
			finally
			{
				if (pRows != null)
				{
					_SRow* pRow = &pRows->aRow;
					for (uint i = 0; i < pRows->cRows; i++)
						Mapi32.MAPIFreeBuffer(pRow[i].lpProps);
					Mapi32.MAPIFreeBuffer(pRows);
				}
				buffer.Free();
			}
		}

		/// <summary>Wraps an opened entry by its object type.</summary>
		internal static MapiObject WrapEntry(uint objType, IUnknown pUnk, uint ulUnicodeFlag, uint ulStoreSupportMask)
		{
			switch (objType)
			{
				case MapiConst.MAPI_FOLDER:
					return new MapiFolder((IMAPIFolder)pUnk, ulUnicodeFlag, ulStoreSupportMask);
				case MapiConst.MAPI_MESSAGE:
					return new Message((IMessage)pUnk, ulUnicodeFlag, ulStoreSupportMask, false);
			}
			pUnk.Release();
			throw new MapiException(String.Format("Objects of type {0} are not supported.", (ObjectType)objType), 0x80040102);
		}
	}

	public partial class MapiContainer
	{
		internal MapiTable InternalGetContentsTable(bool associated)
		{
			if (m_pThread.InvokeRequired)
				return (MapiTable)m_pThread.Invoke(new GetTableDelegate(InternalGetContentsTable), new object[] { associated });

			IMAPITable pTable;
			CheckResult(m_pIMAPIContainer.GetContentsTable((associated ? MapiConst.MAPI_ASSOCIATED : 0) | m_ulUnicodeFlag, out pTable), "IMAPIContainer::GetContentsTable");
			return new MapiTable(pTable, m_pIMAPIProp, m_ulUnicodeFlag);
		}

		/// <summary>The entry id of the contents row with the record key, or null.</summary>
		public byte[] EntryIdFromRecordKey(byte[] recordKey)
		{
			if (m_pThread.InvokeRequired)
				return (byte[])m_pThread.Invoke(new MakePermanentEntryIdDelegate(EntryIdFromRecordKey), new object[] { recordKey });

			IMAPITable pTable;
			CheckResult(m_pIMAPIContainer.GetContentsTable(m_ulUnicodeFlag, out pTable), "IMAPIContainer::GetContentsTable");
			try
			{
				return (byte[])FindRowValue(pTable, MapiConst.PR_RECORD_KEY, recordKey, MapiConst.PR_ENTRYID);
			}
			finally
			{
				pTable.Release();
			}
		}

		internal static MapiObject OpenEntry(IMAPIContainer pIMAPIContainer, byte[] entryId, AccessFlags accessFlags, uint ulUnicodeFlag, uint ulStoreSupportMask)
		{
			uint objType;
			IUnknown pUnk;
			CheckResult(pIMAPIContainer.OpenEntry(entryId, (uint)accessFlags, out objType, out pUnk), "IMAPIContainer::OpenEntry");
			return WrapEntry(objType, pUnk, ulUnicodeFlag, ulStoreSupportMask);
		}

		/// <summary>The long-term entry id: the PR_ENTRYID of the opened entry.</summary>
		internal static byte[] MakePermanentEntryId(IMAPIContainer pIMAPIContainer, byte[] entryId)
		{
			uint objType;
			IUnknown pUnk;
			CheckResult(pIMAPIContainer.OpenEntry(entryId, 0, out objType, out pUnk), "IMAPIContainer::OpenEntry");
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

	public partial class MapiFolder
	{
		internal Message InternalCreateMessage(uint flags)
		{
			if (m_pThread.InvokeRequired)
				return (Message)m_pThread.Invoke(new CreateMessageDelegate(InternalCreateMessage), new object[] { flags });

			IMessage pMessage;
			CheckResult(m_pIMAPIFolder.CreateMessage(flags, out pMessage), "IMAPIFolder::CreateMessage");
			return new Message(pMessage, m_ulUnicodeFlag, m_ulStoreSupportMask, false);
		}

		public void DeleteMessage(byte[] idMessage)
		{
			if (m_pThread.InvokeRequired)
			{
				m_pThread.Invoke(new DeleteMessageDelegate(DeleteMessage), new object[] { idMessage });
				return;
			}

			CheckResult(m_pIMAPIFolder.DeleteMessages(new byte[][] { idMessage }, 0), "IMAPIFolder::DeleteMessages");
		}

		/// <summary>Copies the message into the destination folder, or moves it there.</summary>
		public void CopyMessage(byte[] idMessage, MapiFolder destination, bool move)
		{
			if (m_pThread.InvokeRequired)
			{
				m_pThread.Invoke(new CopyMessageDelegate(CopyMessage), new object[] { idMessage, destination, move });
				return;
			}

			CheckResult(m_pIMAPIFolder.CopyMessages(new byte[][] { idMessage }, destination.m_pIMAPIFolder, move ? MapiConst.MESSAGE_MOVE : 0), "IMAPIFolder::CopyMessages");
		}
	}
}
