/*
 * Caches information about one handheld database's records as unmanaged CRawRecordInfo pointers in
 * m_aRecords, which this connection owns and frees. _ReadAllRecordIDs must run before Catalog,
 * RecordCount or PeekRecord, because the constructor leaves m_aRecords null. _ClearRecords sets it
 * back to null. Catalog turns each cached record's attribute bits into a DatabaseRecord keyed by
 * record id. Categories are stored and returned as copies, and replacing them sets a dirty flag.
 * TranslatePalmErrorCode maps sync error codes to message text.
 */
using System;
using System.Collections;
using Garviria.SpPalm;

internal unsafe partial class PalmDatabaseConnection
{
	/// <summary>
	/// Static, so one value is shared by every connection in the process.
	/// </summary>
	private static PalmDatabaseConnection s_pCurrentlyOpenDatabase;
	private string m_pDatabaseName;
	private string m_pHumanReadableDatabaseName;
	private int m_nCardNumber;
	private bool m_bReadonly;
	/// <summary>
	/// Zero after construction; _ReOpenFixupCache copies the current value into each cached
	/// record's m_FileHandle.
	/// </summary>
	private byte m_hhDB;
	/// <summary>
	/// Null until _ReadAllRecordIDs and again after _ClearRecords; every method that reads .Length
	/// or indexes it throws NullReferenceException in those states.
	/// </summary>
	private RECORDINFO[] m_aRecords;
	private Hashtable m_pRecordIdToIndexMap;
	private Hashtable m_pCategories;
	private bool m_bCategoriesDirty;
	private bool m_bClosed;
	private bool m_bStealthMode;
	private DatabaseInfo m_Info;

	/// <summary>
	/// A new connection starts marked closed, with empty category and id maps and no record array.
	/// </summary>
	public PalmDatabaseConnection()
	{
		m_nCardNumber = 0;
		m_bReadonly = false;
		m_hhDB = 0;
		m_bCategoriesDirty = false;
		m_bClosed = true;
		m_bStealthMode = false;
		m_pRecordIdToIndexMap = new Hashtable();
		m_pCategories = new Hashtable();
	}

	/// <summary>
	/// Frees each record's byte buffer, then the record struct itself, and nulls each pointer after
	/// freeing it; afterwards the array and the id map are null, not empty.
	/// </summary>
	protected void _ClearRecords()
	{
		for (int i = 0; i < m_aRecords.Length; i++)
		{
			CRawRecordInfo* pInfo = m_aRecords[i].pInfo;
			if (null != pInfo)
			{
				// The buffer pointer lives inside the struct, so it must be freed before the
				// struct is deleted.
				if (null != pInfo->m_pBytes)
				{
					Module.DeleteArray(pInfo->m_pBytes);
					pInfo->m_pBytes = null;
					pInfo->m_TotalBytes = 0;
				}
				Module.delete(pInfo);
				m_aRecords[i].pInfo = null;
			}
		}
		m_aRecords = null;
		m_pRecordIdToIndexMap = null;
	}

	protected void _ValidateRecordCache()
	{
	}

	/// <summary>
	/// The array starts with a null pInfo in every slot, sized from _GetRecordCount;
	/// _ReadRecordInfo is left to fill them.
	/// </summary>
	protected void _ReadAllRecordIDs()
	{
		uint recordCount = _GetRecordCount();
		m_aRecords = new RECORDINFO[(int)recordCount];
		_ReadRecordInfo();
	}

	/// <summary>
	/// Stamps the current m_hhDB into every cached record so the cache refers to the handle now
	/// open; the count returned by _GetRecordCount is discarded.
	/// </summary>
	protected void _ReOpenFixupCache()
	{
		_GetRecordCount();
		for (int i = 0; i < m_aRecords.Length; i++)
		{
			CRawRecordInfo* pInfo = m_aRecords[i].pInfo;
			if (null != pInfo)
			{
				pInfo->m_FileHandle = m_hhDB;
			}
		}
		_ValidateRecordCache();
	}

	/// <summary>
	/// Dereferences every pInfo without a null check, so all slots must be filled; Hashtable.Add
	/// throws ArgumentException if two records share an id.
	/// </summary>
	public IDictionary Catalog()
	{
		Hashtable catalog = new Hashtable();
		for (int i = 0; i < m_aRecords.Length; i++)
		{
			CRawRecordInfo* pInfo = m_aRecords[i].pInfo;
			DatabaseRecord record = new DatabaseRecord();
			// A record counts as deleted if bit 0x80 is set or its size is zero. For example,
			// attributes 0x50 with a nonzero size give Dirty and Private true and Deleted and
			// Archived false.
			record.Deleted = (pInfo->m_Attribs & 0x80) != 0 || pInfo->m_RecSize == 0;
			record.Archived = (pInfo->m_Attribs & 0x08) != 0;
			record.Dirty = (pInfo->m_Attribs & 0x40) != 0;
			record.Private = (pInfo->m_Attribs & 0x10) != 0;
			record.CategoryIndex = pInfo->m_CatId;
			catalog.Add((int)pInfo->m_RecId, record);
		}
		return catalog;
	}

	/// <summary>
	/// Stores a copy, so later changes to the caller's dictionary have no effect; Hashtable's
	/// constructor throws ArgumentNullException on null.
	/// </summary>
	public void SetCategories(IDictionary pNewCategories)
	{
		m_bCategoriesDirty = true;
		m_pCategories = new Hashtable(pNewCategories);
	}

	/// <summary>
	/// Returns a copy, so callers cannot alter the stored categories through it.
	/// </summary>
	public IDictionary GetCategories()
	{
		return new Hashtable(m_pCategories);
	}

	public int RecordCount()
	{
		return m_aRecords.Length;
	}

	/// <summary>
	/// Offset is an array position, not a record id; the pointer refers to memory this connection
	/// frees in _ClearRecords.
	/// </summary>
	public CRawRecordInfo* PeekRecord(int offset)
	{
		return m_aRecords[offset].pInfo;
	}

	/// <summary>
	/// Closes through Close(false) and then suppresses finalization.
	/// </summary>
	public void Dispose()
	{
		Close(false);
		GC.SuppressFinalize(this);
	}

	public DatabaseInfo GetDatabaseInfo()
	{
		return m_Info;
	}

	/// <summary>
	/// Any code without a case here falls through to the generic "Unknown Palm Error." text.
	/// </summary>
	internal static string TranslatePalmErrorCode(int palmErrorCode)
	{
		switch (palmErrorCode)
		{
			case 0:
				return "The function call succeeded without error.";
			case 0x4001:
				return "An unknown error occurred. This error typically indicates the occurrence of an unexpected system error on the desktop, but it may indicate the desktop's failure to recognize a protocol error (the latter should not happen in practice).";
			case 0x4002:
				return "Returned by schema and extended Sync Manager functions. Indicates that the caller must allocate more memory to receive the complete response.";
			case SYNCERR_NOT_FOUND:
				return "The requested database, record, resource, etc. cannot be found.";
			case 0x4004:
				return "The attempt to open the database failed.";
			case 0x4005:
				return "The file is already open (Palm documents this error code as not begin used).";
			case 0x4006:
				return "The requested record is in use by someone else and will remain so indefinitely.";
			case 0x4007:
				return "The requested record has either been deleted or archived.";
			case 0x4009:
				return "A function attempted to write to a database that either has been opened in read-only mode or is in ROM.";
			case 0x400A:
				return "An internal error code that indicates communications have not been initialized. This error occurs when a function that requires handheld access is called outside of a HotSync operation.";
			case 0x400B:
				return "The specified object could not be created on the handheld because another object with the same name already exists. For example, a database with the same name already exists.";
			case 0x400C:
				return "The specified database is already open. The function you called requires that the database be closed.";
			case 0x400D:
				return "An read or write was attempted on a database, but the specified database is not open. This typically indicates that the input database handle is invalid.";
			case 0x400E:
				return "The requested operation is not supported for the given database type—for example, an extended database write has been attempted with a schema database handle.";
			case 0x400F:
				return "The handheld found that an invalid parameter has been passed to it that the desktop Sync Manager cannot detect—for example, a nonzero database handle does not correspond to any open database.";
			case 0x4010:
				return "An internal Desktop Link error that indicates a protocol implementation error.";
			case 0x4011:
				return "An internal error that indicates a miscommunication between the desktop and handheld. This error should not occur in practice.";
			case SYNCERR_LOCAL_BUFF_TOO_SMALL:
				return "The passed buffer is too small for the reply data.";
			case 0x4013:
				return "There is insufficient memory on the handheld to receive or complete the request.";
			case 0x4014:
				return "There is insufficient memory in the data store on the handheld to complete the request. This generally occurs when attempting to write a record or resource to a handheld database. This error is identical to SYNCERR_REMOTE_MEM.";
			case 0x4015:
				return "A generic system error on the handheld. This is returned when the the handheld error code is not mapped to an existing desktop error code.";
			case 0x4016:
				return "A memory allocation error occurred on the desktop computer—for example, when the desktop runs out of memory.";
			case 0x4017:
				return "The desktop Sync Manager found that an invalid parameter has been passed to it—for example, a database handle with a value of zero.";
			case 0x4018:
				return "A data limit has been exceeded on the handheld. For example, an extended Sync Manager function is used to write more than 64 KB of data to a classic database, or the HotSync error log size limit has been exceeded on the handheld.";
			case 0x4019:
				return "The handheld is running an unsupported version of the HotSync protocol—for example, when a function that works only with Palm OS Cobalt is called against a handheld running an earlier version of Palm OS.";
			case 0x401A:
				return "The Authorization Manager on the handheld denied access to the database, or the database cannot be unencrypted, or you cannot delete a schema database table that contains nondefault sort indexes.";
			case 0x401B:
				return "Function cannot complete without the device connected.";
			case 0x401C:
				return "The image being installed is not a valid PalmOS database.";
			case 0x401D:
				return "The directory or file path is not valid.";
			case 0x401F:
				return "A write to the desktop disk failed because the disk is full.";
			case 0x10004403:
				return "Request failed because there are too many open classic databases (only one classic database can be open at a time).";
			case SYNCERR_REMOTE_CANCEL_SYNC:
				return "The handheld detected a request to cancel the HotSync operation on the handheld.";
			case 0x10004411:
				return "The desktop Sync Manager detected a request to cancel the HotSync operation.";
			case SYNCERR_LOST_CONNECTION:
				return "The connection with the handheld was lost—for example, because the handheld was removed from the cradle during a HotSync operation.";
			default:
				return "Unknown Palm Error.";
		}
	}
}
