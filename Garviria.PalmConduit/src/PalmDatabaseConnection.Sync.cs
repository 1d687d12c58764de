using System;
using System.Collections;
using System.Runtime.InteropServices;
using Garviria.SpPalm;

/// <summary>
/// A handheld database through the Sync Manager. The handheld has one database open at a time:
/// using another connection closes this one's handle, and the next use opens it again.
/// </summary>
internal unsafe partial class PalmDatabaseConnection
{
	private const byte eDbWrite = 0x40;
	private const byte eDbRead = 0x80;
	private const byte eDbShowSecret = 0x10;
	private const int SYNCERR_NOT_FOUND = 0x4003;
	private const int SYNCERR_LOCAL_BUFF_TOO_SMALL = 0x4012;
	private const int SYNCERR_REMOTE_CANCEL_SYNC = 0x10004405;
	private const int SYNCERR_LOST_CONNECTION = 0x10006410;

	/// <summary>
	/// Opens the database; false when the handheld has no such database.
	/// </summary>
	public bool Open(string databaseId, string humanReadableDatabaseName, int cardNumber, bool allowWrite, bool stealthMode)
	{
		m_pDatabaseName = databaseId;
		m_pHumanReadableDatabaseName = humanReadableDatabaseName;
		m_nCardNumber = cardNumber;
		m_bReadonly = !allowWrite;
		m_bStealthMode = stealthMode;
		CloseAllOpenDatabases();
		int result = _OpenHandle();
		if (SYNCERR_NOT_FOUND == result)
			return false;
		_Check(result);
		m_bClosed = false;
		_ReadDatabaseInfo();
		_ReadAllRecordIDs();
		return true;
	}

	/// <summary>
	/// Creates the database and leaves it open for writing.
	/// </summary>
	public void Create(string databaseId, string humanReadableDatabaseName, int cardNumber, int createVersion, string creator, bool stealthMode)
	{
		m_pDatabaseName = databaseId;
		m_pHumanReadableDatabaseName = humanReadableDatabaseName;
		m_nCardNumber = cardNumber;
		m_bReadonly = false;
		m_bStealthMode = stealthMode;
		CloseAllOpenDatabases();
		CDbCreateDB create = new CDbCreateDB();
		create.m_Creator = _FourCharacterCode(creator);
		create.m_Type = _FourCharacterCode("DATA");
		create.m_CardNo = (byte)cardNumber;
		create.m_Version = (ushort)createVersion;
		byte[] name = _Ansi(databaseId);
		for (int i = 0; i < name.Length && i < 31; i++)
			create.m_Name[i] = (sbyte)name[i];
		_Check(Module.SyncCreateDB(&create));
		m_hhDB = create.m_FileHandle;
		s_pCurrentlyOpenDatabase = this;
		m_bClosed = false;
		_ReadDatabaseInfo();
		_ReadAllRecordIDs();
	}

	/// <summary>
	/// Closes the database. At the end of a sync of a writable database, deleted and archived
	/// records are purged and the records' dirty flags cleared.
	/// </summary>
	public void Close(bool bSyncComplete)
	{
		if (m_bClosed)
			return;
		try
		{
			if (bSyncComplete && !m_bReadonly)
			{
				_Activate();
				_Check(Module.SyncPurgeDeletedRecs(m_hhDB));
				_Check(Module.SyncResetSyncFlags(m_hhDB));
			}
		}
		finally
		{
			m_bClosed = true;
			if (s_pCurrentlyOpenDatabase == this)
			{
				s_pCurrentlyOpenDatabase = null;
				Module.SyncCloseDBEx(m_hhDB, 0);
			}
			if (m_aRecords != null)
				_ClearRecords();
		}
	}

	/// <summary>
	/// Closes the handle of whichever database is open on the handheld.
	/// </summary>
	public static void CloseAllOpenDatabases()
	{
		PalmDatabaseConnection current = s_pCurrentlyOpenDatabase;
		if (current != null)
		{
			s_pCurrentlyOpenDatabase = null;
			Module.SyncCloseDBEx(current.m_hhDB, 0);
		}
	}

	public DatabaseRecord ReadRecord(int recordId)
	{
		_Activate();
		if (!m_pRecordIdToIndexMap.ContainsKey(recordId))
			_Check(SYNCERR_NOT_FOUND);
		CRawRecordInfo* pInfo = PeekRecord((int)m_pRecordIdToIndexMap[recordId]);
		DatabaseRecord record = (DatabaseRecord)Catalog()[recordId];
		record.Data = new byte[pInfo->m_RecSize];
		if (pInfo->m_RecSize > 0)
			Marshal.Copy((IntPtr)pInfo->m_pBytes, record.Data, 0, (int)pInfo->m_RecSize);
		return record;
	}

	public int AddRecord(string humanReadableName, DatabaseRecord data)
	{
		return _WriteRecord(0, data, 0);
	}

	public void UpdateRecord(int idRecord, string humanReadableName, DatabaseRecord data)
	{
		_WriteRecord(idRecord, data, 0);
	}

	/// <summary>
	/// Keeps the record's data for the desktop's archive and marks it deleted.
	/// </summary>
	public void ArchiveRecord(int idRecord, string humanReadableName)
	{
		DatabaseRecord record = ReadRecord(idRecord);
		_WriteRecord(idRecord, record, 0x88);
	}

	public void RemoveRecord(int idRecord, string humanReadableName)
	{
		_Activate();
		CRawRecordInfo info = new CRawRecordInfo();
		info.m_FileHandle = m_hhDB;
		info.m_RecId = (uint)idRecord;
		_Check(Module.SyncDeleteRec(&info));
		_RereadRecords();
	}

	public int[] GetRecordIdListInDatabaseOrder()
	{
		_Activate();
		int[] ids = new int[m_aRecords.Length];
		for (int i = 0; i < ids.Length; i++)
			ids[i] = (int)m_aRecords[i].pInfo->m_RecId;
		return ids;
	}

	/// <summary>
	/// The database's application info block; null when it has none.
	/// </summary>
	public byte[] GetApplicationInfo()
	{
		_Activate();
		CDbGenInfo info = new CDbGenInfo();
		int result = Module.SyncReadDBAppInfoBlock(m_hhDB, &info);
		if (SYNCERR_NOT_FOUND == result)
			return null;
		if (SYNCERR_LOCAL_BUFF_TOO_SMALL != result)
			_Check(result);
		byte[] bytes = new byte[info.m_BytesRead];
		fixed (byte* pBytes = bytes)
		{
			info.m_TotalBytes = (uint)bytes.Length;
			info.m_pBytes = pBytes;
			_Check(Module.SyncReadDBAppInfoBlock(m_hhDB, &info));
		}
		return bytes;
	}

	public void SetApplicationInfo(byte[] value)
	{
		_Activate();
		fixed (byte* pBytes = value)
		{
			CDbGenInfo info = new CDbGenInfo();
			info.m_TotalBytes = (uint)(value == null ? 0 : value.Length);
			info.m_pBytes = pBytes;
			_Check(Module.SyncWriteDBAppInfoBlock(m_hhDB, &info));
		}
	}

	protected uint _GetRecordCount()
	{
		ushort count;
		_Check(Module.SyncGetDBRecordCount(m_hhDB, &count));
		return count;
	}

	/// <summary>
	/// Reads each record, its data included, into the cache, and maps the ids to their places.
	/// </summary>
	protected void _ReadRecordInfo()
	{
		m_pRecordIdToIndexMap = new Hashtable();
		for (int i = 0; i < m_aRecords.Length; i++)
		{
			CRawRecordInfo* pInfo = (CRawRecordInfo*)Module.@new((uint)sizeof(CRawRecordInfo));
			*pInfo = new CRawRecordInfo();
			m_aRecords[i].pInfo = pInfo;
			pInfo->m_FileHandle = m_hhDB;
			pInfo->m_RecIndex = (ushort)i;
			int result = Module.SyncReadRecordByIndex(pInfo);
			if (SYNCERR_LOCAL_BUFF_TOO_SMALL == result)
			{
				pInfo->m_pBytes = (byte*)Module.@new(pInfo->m_RecSize);
				pInfo->m_TotalBytes = pInfo->m_RecSize;
				result = Module.SyncReadRecordByIndex(pInfo);
			}
			_Check(result);
			m_pRecordIdToIndexMap[(int)pInfo->m_RecId] = i;
		}
	}

	/// <summary>
	/// Opens this database's handle again when another database took the handheld's one.
	/// </summary>
	private void _Activate()
	{
		if (m_bClosed)
			throw new ObjectDisposedException(m_pHumanReadableDatabaseName, "The Palm database is closed.");
		if (s_pCurrentlyOpenDatabase == this)
			return;
		CloseAllOpenDatabases();
		_Check(_OpenHandle());
		_ReOpenFixupCache();
	}

	private int _OpenHandle()
	{
		byte mode = (byte)(eDbRead | (m_bReadonly ? 0 : eDbWrite) | eDbShowSecret);
		byte handle;
		int result;
		fixed (byte* pName = _Ansi(m_pDatabaseName + "\0"))
			result = Module.SyncOpenDB((sbyte*)pName, m_nCardNumber, &handle, mode);
		if (0 == result)
		{
			m_hhDB = handle;
			s_pCurrentlyOpenDatabase = this;
		}
		return result;
	}

	private void _ReadDatabaseInfo()
	{
		SyncReadOpenDbInfoParams param = new SyncReadOpenDbInfoParams();
		param.bOpenDbHandle = m_hhDB;
		SyncDatabaseInfoType info = new SyncDatabaseInfoType();
		_Check(Module.SyncReadOpenDbInfo(&param, &info));
		m_Info = new DatabaseInfo();
		m_Info.Name = new string(info.szName);
		m_Info.Creator = _FourCharacterString(info.dwCreator);
		m_Info.Type = _FourCharacterString(info.dwType);
		m_Info.Version = info.wVersion;
		m_Info.Flags = info.wDbFlags;
		m_Info.ModificationNumber = (int)info.dwModNumber;
		m_Info.CreateDate = _Date(info.createDate);
		m_Info.ModifyDate = _Date(info.modifyDate);
		m_Info.BackupDate = _Date(info.backupDate);
		m_Info.RecordCount = (int)info.dwNumRecords;
	}

	/// <summary>
	/// Writes a record (id 0 adds one) with the record's flags and category, then reads the
	/// records again; gives the record's id.
	/// </summary>
	private int _WriteRecord(int idRecord, DatabaseRecord data, byte extraAttributes)
	{
		_Activate();
		byte[] bytes = data.Data == null ? new byte[0] : data.Data;
		CRawRecordInfo info = new CRawRecordInfo();
		info.m_FileHandle = m_hhDB;
		info.m_RecId = (uint)idRecord;
		info.m_Attribs = (byte)((data.Deleted ? 0x80 : 0) | (data.Dirty ? 0x40 : 0) | (data.Private ? 0x10 : 0) | (data.Archived ? 0x08 : 0) | extraAttributes);
		info.m_CatId = (short)data.CategoryIndex;
		info.m_RecSize = (uint)bytes.Length;
		info.m_TotalBytes = (uint)bytes.Length;
		fixed (byte* pBytes = bytes)
		{
			info.m_pBytes = pBytes;
			_Check(Module.SyncWriteRec(&info));
		}
		_RereadRecords();
		return (int)info.m_RecId;
	}

	private void _RereadRecords()
	{
		_ClearRecords();
		_ReadAllRecordIDs();
	}

	/// <summary>
	/// A lost connection and a cancel on the handheld surface as their exceptions; other errors
	/// with the Sync Manager's text.
	/// </summary>
	private void _Check(int result)
	{
		if (0 == result)
			return;
		if (SYNCERR_LOST_CONNECTION == result)
			throw new PalmSynchronizationInterruptedException();
		if (SYNCERR_REMOTE_CANCEL_SYNC == result)
			throw new PalmSynchronizationCancelledByPalmUserException();
		throw new ApplicationException(string.Format("Palm error 0x{0:X} on '{1}': {2}", result, m_pHumanReadableDatabaseName, TranslatePalmErrorCode(result)));
	}

	private static byte[] _Ansi(string text)
	{
		return System.Text.Encoding.Default.GetBytes(text);
	}

	private static uint _FourCharacterCode(string code)
	{
		byte[] bytes = _Ansi((code + "    ").Substring(0, 4));
		return ((uint)bytes[0] << 24) | ((uint)bytes[1] << 16) | ((uint)bytes[2] << 8) | bytes[3];
	}

	private static string _FourCharacterString(uint code)
	{
		return new string(new char[] { (char)(code >> 24), (char)((code >> 16) & 0xFF), (char)((code >> 8) & 0xFF), (char)(code & 0xFF) });
	}

	private static DateTime _Date(long seconds)
	{
		return seconds == 0 ? DateTime.MinValue : new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(seconds).ToLocalTime();
	}
}
