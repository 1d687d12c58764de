// Stand-in for the MAPI subsystem (part 4): the objects MAPI hands out - session, profile admin,
// message store, folders, messages, attachments, tables and property streams - implementing the
// interfaces of MapiDefs.cs over the file-backed store of MapiStore.cs.
using System;
using System.Collections.Generic;
using System.IO;

internal abstract class MapiStandInUnknown : IUnknown
{
	int fRefs = 1;

	public uint AddRef()
	{
		return (uint)System.Threading.Interlocked.Increment(ref fRefs);
	}

	public uint Release()
	{
		int refs = System.Threading.Interlocked.Decrement(ref fRefs);
		if (refs == 0)
		{
			OnFinalRelease();
		}
		return (uint)Math.Max(refs, 0);
	}

	protected virtual void OnFinalRelease()
	{
	}

	/// <summary>Runs a provider call, turning its error into the HRESULT MAPI returns.</summary>
	protected static int Call(Action action)
	{
		try
		{
			action();
			return Mapi32.S_OK;
		}
		catch (MapiStandInException e)
		{
			return e.HResult2;
		}
	}
}

/// <summary>IMAPIProp over a property bag; named properties resolve through the bag's store.</summary>
internal abstract unsafe class MapiStandInProp : MapiStandInUnknown, IMAPIProp
{
	public static readonly Guid IID_IStream = new Guid("0000000C-0000-0000-C000-000000000046");
	public static readonly Guid IID_IMessage = new Guid("00020307-0000-0000-C000-000000000046");

	protected MapiPropBag fBag;
	protected MapiStoreData fStore;
	protected bool fWritable;

	protected MapiStandInProp(MapiPropBag bag, MapiStoreData store, bool writable)
	{
		fBag = bag;
		fStore = store;
		fWritable = writable;
	}

	public int GetProps(_SPropTagArray* lpPropTagArray, uint ulFlags, uint* lpcValues, _SPropValue** lppPropArray)
	{
		List<uint> tags = lpPropTagArray == null
			? MapiPropMarshal.AllTags(fBag, ulFlags)
			: new List<uint>(MapiPropMarshal.TagsFromNative(lpPropTagArray));
		*lpcValues = (uint)tags.Count;
		*lppPropArray = MapiPropMarshal.PropsToNative(fBag, tags, ulFlags);
		for (int i = 0; i < tags.Count; i++)
		{
			if (MapiTags.Type((*lppPropArray)[i].ulPropTag) == MapiTags.PT_ERROR)
			{
				return Mapi32.MAPI_W_ERRORS_RETURNED;
			}
		}
		return Mapi32.S_OK;
	}

	public int GetPropList(uint ulFlags, _SPropTagArray** lppPropTagArray)
	{
		*lppPropTagArray = MapiPropMarshal.TagsToNative(MapiPropMarshal.AllTags(fBag, ulFlags));
		return Mapi32.S_OK;
	}

	/// <summary>Computed properties (ids, counts) cannot be set and come back as problems.</summary>
	public int SetProps(uint cValues, _SPropValue* lpPropArray, _SPropProblemArray** lppProblems)
	{
		if (!fWritable)
		{
			return Mapi32.MAPI_E_NO_ACCESS;
		}
		List<uint> problems = new List<uint>();
		for (uint i = 0; i < cValues; i++)
		{
			uint tag = lpPropArray[i].ulPropTag;
			ushort id = MapiTags.Id(tag);
			if (MapiTags.Type(tag) == MapiTags.PT_ERROR)
			{
				continue;
			}
			if (IsComputed(id))
			{
				problems.Add(i);
				continue;
			}
			fBag.Props[id] = MapiPropMarshal.FromNative(lpPropArray + i);
		}
		if (lppProblems != null)
		{
			*lppProblems = null;
			if (problems.Count > 0)
			{
				void* root;
				Mapi32.MAPIAllocateBuffer((uint)(8 + sizeof(_SPropProblem) * problems.Count), &root);
				_SPropProblemArray* array = (_SPropProblemArray*)root;
				array->cProblem = (uint)problems.Count;
				_SPropProblem* problem = &array->aProblem;
				for (int i = 0; i < problems.Count; i++)
				{
					problem[i].ulIndex = problems[i];
					problem[i].ulPropTag = lpPropArray[problems[i]].ulPropTag;
					problem[i].scode = Mapi32.MAPI_E_NO_ACCESS;
				}
				*lppProblems = array;
			}
		}
		return Mapi32.S_OK;
	}

	bool IsComputed(ushort id)
	{
		MapiPropEntry stored;
		if (fBag.Props.TryGetValue(id, out stored)) return false;
		return fBag.GetProp(id) != null;
	}

	public int DeleteProps(_SPropTagArray* lpPropTagArray, _SPropProblemArray** lppProblems)
	{
		if (!fWritable) return Mapi32.MAPI_E_NO_ACCESS;
		foreach (uint tag in MapiPropMarshal.TagsFromNative(lpPropTagArray))
		{
			fBag.Props.Remove(MapiTags.Id(tag));
		}
		if (lppProblems != null) *lppProblems = null;
		return Mapi32.S_OK;
	}

	public int SaveChanges(uint ulFlags)
	{
		if (!fWritable) return Mapi32.MAPI_E_NO_ACCESS;
		return Call(Commit);
	}

	protected abstract void Commit();

	public virtual int OpenProperty(uint ulPropTag, Guid lpiid, uint ulInterfaceOptions, uint ulFlags, out object lppUnk)
	{
		lppUnk = null;
		if (lpiid != IID_IStream || MapiTags.Type(ulPropTag) != MapiTags.PT_BINARY)
		{
			return Mapi32.MAPI_E_NO_SUPPORT;
		}
		MapiPropEntry entry = fBag.GetProp(MapiTags.Id(ulPropTag));
		if (entry == null && (ulFlags & MapiTags.MAPI_CREATE) == 0)
		{
			return Mapi32.MAPI_E_NOT_FOUND;
		}
		bool write = (ulFlags & (MapiTags.MAPI_CREATE | MapiTags.MAPI_MODIFY)) != 0;
		if (write && !fWritable) return Mapi32.MAPI_E_NO_ACCESS;
		lppUnk = new MapiStandInStream(fBag, ulPropTag, entry == null || (ulFlags & MapiTags.MAPI_CREATE) != 0 ? new byte[0] : (byte[])entry.Value, write);
		return Mapi32.S_OK;
	}

	public int GetIDsFromNames(MAPINAMEID[] lppPropNames, uint ulFlags, out uint[] lppPropTags)
	{
		lppPropTags = new uint[lppPropNames.Length];
		int hr = Mapi32.S_OK;
		for (int i = 0; i < lppPropNames.Length; i++)
		{
			ushort id = fStore == null ? (ushort)0 : fStore.NamedId(lppPropNames[i], (ulFlags & MapiTags.MAPI_CREATE) != 0);
			if (id == 0)
			{
				lppPropTags[i] = MapiTags.PT_ERROR;
				hr = Mapi32.MAPI_W_ERRORS_RETURNED;
			}
			else
			{
				lppPropTags[i] = MapiTags.Tag(id, MapiTags.PT_UNSPECIFIED);
			}
		}
		return hr;
	}

	public int GetNamesFromIDs(uint[] lpPropTags, out MAPINAMEID[] lppPropNames)
	{
		lppPropNames = new MAPINAMEID[lpPropTags.Length];
		for (int i = 0; i < lpPropTags.Length; i++)
		{
			lppPropNames[i] = fStore == null ? null : fStore.NameFromId(MapiTags.Id(lpPropTags[i]));
		}
		return Mapi32.S_OK;
	}
}

/// <summary>A binary property opened as a stream; what is written is set on the object at Commit or Close.</summary>
internal sealed class MapiStandInStream : MemoryStream
{
	MapiPropBag fBag;
	uint fTag;
	bool fWrite;

	public MapiStandInStream(MapiPropBag bag, uint tag, byte[] data, bool write)
	{
		fBag = bag;
		fTag = tag;
		fWrite = write;
		Write(data, 0, data.Length);
		Position = 0;
	}

	public override bool CanWrite { get { return fWrite && base.CanWrite; } }

	public void Commit()
	{
		if (fWrite) fBag.Set(fTag, ToArray());
	}

	protected override void Dispose(bool disposing)
	{
		if (disposing && CanRead) Commit();
		base.Dispose(disposing);
	}
}

internal sealed class MapiStandInTable : MapiStandInUnknown, IMAPITable
{
	Func<IList<IMapiPropSource>> fRows;
	List<uint> fColumns;
	MapiRestriction fRestriction;
	int fPosition;

	public MapiStandInTable(Func<IList<IMapiPropSource>> rows, params uint[] defaultColumns)
	{
		fRows = rows;
		fColumns = new List<uint>(defaultColumns);
	}

	List<IMapiPropSource> View()
	{
		List<IMapiPropSource> view = new List<IMapiPropSource>();
		foreach (IMapiPropSource row in fRows())
		{
			if (fRestriction == null || fRestriction.Matches(row)) view.Add(row);
		}
		return view;
	}

	public unsafe int SetColumns(_SPropTagArray* lpPropTagArray, uint ulFlags)
	{
		fColumns = new List<uint>(MapiPropMarshal.TagsFromNative(lpPropTagArray));
		return Mapi32.S_OK;
	}

	public unsafe int QueryColumns(uint ulFlags, _SPropTagArray** lpPropTagArray)
	{
		*lpPropTagArray = MapiPropMarshal.TagsToNative(fColumns);
		return Mapi32.S_OK;
	}

	public unsafe int Restrict(_SRestriction* lpRestriction, uint ulFlags)
	{
		MapiRestriction restriction = null;
		int hr = Call(delegate { restriction = lpRestriction == null ? null : MapiRestriction.FromNative(lpRestriction); });
		if (hr == Mapi32.S_OK)
		{
			fRestriction = restriction;
			fPosition = 0;
		}
		return hr;
	}

	public unsafe int SeekRow(uint bkOrigin, int lRowCount, int* lplRowsSought)
	{
		int count = View().Count;
		int start = bkOrigin == 0 ? 0 : bkOrigin == 2 ? count : fPosition;
		int target = Math.Max(0, Math.Min(count, start + lRowCount));
		if (lplRowsSought != null) *lplRowsSought = target - start;
		fPosition = target;
		return Mapi32.S_OK;
	}

	public unsafe int GetRowCount(uint ulFlags, uint* lpulCount)
	{
		*lpulCount = (uint)View().Count;
		return Mapi32.S_OK;
	}

	public unsafe int QueryRows(int lRowCount, uint ulFlags, _SRowSet** lppRows)
	{
		List<IMapiPropSource> view = View();
		int count = Math.Max(0, Math.Min(lRowCount, view.Count - fPosition));
		List<IMapiPropSource> rows = view.GetRange(Math.Min(fPosition, view.Count), count);
		fPosition += count;
		*lppRows = MapiPropMarshal.RowsToNative(rows, fColumns, MapiTags.MAPI_UNICODE);
		return Mapi32.S_OK;
	}
}

/// <summary>Folders and the store are not transacted: SaveChanges writes the store file.</summary>
internal sealed class MapiStandInFolder : MapiStandInProp, IMAPIFolder
{
	MapiFolderData fFolder;

	public MapiStandInFolder(MapiFolderData folder, bool writable) : base(folder, folder.Store, writable)
	{
		fFolder = folder;
		fStore.AddRef();
	}

	protected override void OnFinalRelease()
	{
		fStore.Release();
	}

	protected override void Commit()
	{
		fStore.Save();
	}

	public int GetContentsTable(uint ulFlags, out IMAPITable lppTable)
	{
		bool associated = (ulFlags & MapiTags.MAPI_ASSOCIATED) != 0;
		lppTable = new MapiStandInTable(delegate
		{
			return new List<IMapiPropSource>((associated ? fFolder.Associated : fFolder.Messages).ToArray());
		}, MapiTags.PR_ENTRYID, MapiTags.PR_RECORD_KEY, MapiTags.PR_MESSAGE_CLASS);
		return Mapi32.S_OK;
	}

	public int GetHierarchyTable(uint ulFlags, out IMAPITable lppTable)
	{
		lppTable = new MapiStandInTable(delegate
		{
			return new List<IMapiPropSource>(fFolder.Folders.ToArray());
		}, MapiTags.PR_ENTRYID, MapiTags.PR_DISPLAY_NAME);
		return Mapi32.S_OK;
	}

	public int OpenEntry(byte[] lpEntryID, uint ulFlags, out uint lpulObjType, out IUnknown lppUnk)
	{
		return MapiStandInMsgStore.OpenEntry(fStore, lpEntryID, ulFlags, out lpulObjType, out lppUnk);
	}

	public int CreateMessage(uint ulFlags, out IMessage lppMessage)
	{
		MapiMessageData message = new MapiMessageData();
		message.Store = fStore;
		message.Folder = fFolder;
		message.IsAssociated = (ulFlags & MapiTags.MAPI_ASSOCIATED) != 0;
		message.Set(MapiTags.PR_MESSAGE_CLASS, "IPM.Note");
		message.Set(MapiTags.PR_CREATION_TIME, DateTime.UtcNow.ToFileTimeUtc());
		lppMessage = new MapiStandInMessage(message, null, true);
		return Mapi32.S_OK;
	}

	List<MapiMessageData> Resolve(byte[][] ids)
	{
		List<MapiMessageData> messages = new List<MapiMessageData>();
		foreach (byte[] id in ids)
		{
			MapiMessageData message = fStore.Lookup(id) as MapiMessageData;
			if (message == null || message.Folder != fFolder) throw new MapiStandInException(Mapi32.MAPI_E_NOT_FOUND);
			messages.Add(message);
		}
		return messages;
	}

	public int CopyMessages(byte[][] lpMsgList, IMAPIFolder lpDestFolder, uint ulFlags)
	{
		return Call(delegate
		{
			MapiFolderData destination = ((MapiStandInFolder)lpDestFolder).fFolder;
			foreach (MapiMessageData message in Resolve(lpMsgList))
			{
				MapiMessageData copy = message.Duplicate(destination);
				(copy.IsAssociated ? destination.Associated : destination.Messages).Add(copy);
				destination.Store.Index(copy);
				if ((ulFlags & MapiTags.MESSAGE_MOVE) != 0)
				{
					Remove(message);
				}
			}
			fStore.Save();
			if (destination.Store != fStore) destination.Store.Save();
		});
	}

	void Remove(MapiMessageData message)
	{
		(message.IsAssociated ? fFolder.Associated : fFolder.Messages).Remove(message);
		fStore.Unindex(message);
	}

	public int DeleteMessages(byte[][] lpMsgList, uint ulFlags)
	{
		return Call(delegate
		{
			foreach (MapiMessageData message in Resolve(lpMsgList)) Remove(message);
			fStore.Save();
		});
	}
}

/// <summary>
/// A message works on a copy of the stored one; SaveChanges puts the copy in its folder (or, for an
/// embedded message, in its attachment).
/// </summary>
internal sealed class MapiStandInMessage : MapiStandInProp, IMessage
{
	MapiMessageData fMessage;
	MapiAttachData fOwner;

	public MapiStandInMessage(MapiMessageData message, MapiAttachData owner, bool writable)
		: base(message.Clone(), message.Store, writable)
	{
		fMessage = (MapiMessageData)fBag;
		fOwner = owner;
		fStore.AddRef();
	}

	protected override void OnFinalRelease()
	{
		fStore.Release();
	}

	protected override void Commit()
	{
		fMessage.Set(MapiTags.PR_LAST_MODIFICATION_TIME, DateTime.UtcNow.ToFileTimeUtc());
		MapiMessageData saved = fMessage.Clone();
		if (fOwner != null)
		{
			fOwner.Embedded = saved;
			return;
		}
		List<MapiMessageData> list = saved.IsAssociated ? saved.Folder.Associated : saved.Folder.Messages;
		int index = list.FindIndex(delegate(MapiMessageData m) { return m.Id == saved.Id; });
		if (index >= 0) list[index] = saved; else list.Add(saved);
		fStore.Index(saved);
		fStore.Save();
	}

	public int GetAttachmentTable(uint ulFlags, out IMAPITable lppTable)
	{
		lppTable = new MapiStandInTable(delegate
		{
			return new List<IMapiPropSource>(fMessage.Attachments.ToArray());
		}, MapiTags.PR_ATTACH_NUM, MapiTags.PR_RECORD_KEY);
		return Mapi32.S_OK;
	}

	public int OpenAttach(uint ulAttachmentNum, uint ulFlags, out IAttach lppAttach)
	{
		lppAttach = null;
		MapiAttachData attach = fMessage.Attachments.Find(delegate(MapiAttachData a) { return a.Num == ulAttachmentNum; });
		if (attach == null) return Mapi32.MAPI_E_NOT_FOUND;
		lppAttach = new MapiStandInAttach(attach, fMessage, fWritable && (ulFlags & MapiTags.MAPI_MODIFY) != 0);
		return Mapi32.S_OK;
	}

	public int CreateAttach(uint ulFlags, out uint lpulAttachmentNum, out IAttach lppAttach)
	{
		lppAttach = null;
		lpulAttachmentNum = 0;
		if (!fWritable) return Mapi32.MAPI_E_NO_ACCESS;
		MapiAttachData attach = new MapiAttachData();
		attach.Store = fStore;
		attach.Num = fMessage.NextAttachNum++;
		lpulAttachmentNum = (uint)attach.Num;
		lppAttach = new MapiStandInAttach(attach, fMessage, true);
		return Mapi32.S_OK;
	}

	public int DeleteAttach(uint ulAttachmentNum, uint ulFlags)
	{
		if (!fWritable) return Mapi32.MAPI_E_NO_ACCESS;
		int removed = fMessage.Attachments.RemoveAll(delegate(MapiAttachData a) { return a.Num == ulAttachmentNum; });
		return removed == 0 ? Mapi32.MAPI_E_NOT_FOUND : Mapi32.S_OK;
	}
}

/// <summary>An attachment works on a copy; SaveChanges puts it in the open message's copy.</summary>
internal sealed class MapiStandInAttach : MapiStandInProp, IAttach
{
	MapiAttachData fAttach;
	MapiMessageData fMessage;

	public MapiStandInAttach(MapiAttachData attach, MapiMessageData message, bool writable)
		: base(attach.Clone(), attach.Store, writable)
	{
		fAttach = (MapiAttachData)fBag;
		fMessage = message;
	}

	protected override void Commit()
	{
		MapiAttachData saved = fAttach.Clone();
		int index = fMessage.Attachments.FindIndex(delegate(MapiAttachData a) { return a.Num == saved.Num; });
		if (index >= 0) fMessage.Attachments[index] = saved; else fMessage.Attachments.Add(saved);
	}

	/// <summary>PR_ATTACH_DATA_OBJ opened as IMessage gives the embedded message (made on MAPI_CREATE).</summary>
	public override int OpenProperty(uint ulPropTag, Guid lpiid, uint ulInterfaceOptions, uint ulFlags, out object lppUnk)
	{
		if (MapiTags.Id(ulPropTag) != MapiTags.Id(MapiTags.PR_ATTACH_DATA_OBJ) || lpiid != IID_IMessage)
		{
			return base.OpenProperty(ulPropTag, lpiid, ulInterfaceOptions, ulFlags, out lppUnk);
		}
		lppUnk = null;
		if (fAttach.Embedded == null)
		{
			if ((ulFlags & MapiTags.MAPI_CREATE) == 0) return Mapi32.MAPI_E_NOT_FOUND;
			if (!fWritable) return Mapi32.MAPI_E_NO_ACCESS;
			fAttach.Embedded = new MapiMessageData();
			fAttach.Embedded.Store = fStore;
			fAttach.Set(MapiTags.PR_ATTACH_METHOD, 5);
		}
		lppUnk = new MapiStandInMessage(fAttach.Embedded, fAttach, fWritable && (ulFlags & (MapiTags.MAPI_MODIFY | MapiTags.MAPI_CREATE)) != 0);
		return Mapi32.S_OK;
	}
}

internal sealed class MapiStandInMsgStore : MapiStandInProp, IMsgStore
{
	public MapiStandInMsgStore(MapiStoreData store, bool writable) : base(store.StoreProps, store, writable)
	{
	}

	protected override void OnFinalRelease()
	{
		fStore.Release();
	}

	protected override void Commit()
	{
		fStore.Save();
	}

	/// <summary>A null entry id opens the root folder.</summary>
	public static int OpenEntry(MapiStoreData store, byte[] lpEntryID, uint ulFlags, out uint lpulObjType, out IUnknown lppUnk)
	{
		lppUnk = null;
		lpulObjType = 0;
		MapiObjectData data = lpEntryID == null ? store.Root : store.Lookup(lpEntryID);
		if (data == null)
		{
			return lpEntryID != null && lpEntryID.Length != 36 ? Mapi32.MAPI_E_INVALID_ENTRYID : Mapi32.MAPI_E_NOT_FOUND;
		}
		bool writable = (ulFlags & (MapiTags.MAPI_MODIFY | 0x10)) != 0;
		lpulObjType = data.ObjectType;
		if (data is MapiFolderData)
		{
			lppUnk = new MapiStandInFolder((MapiFolderData)data, writable);
		}
		else
		{
			lppUnk = new MapiStandInMessage((MapiMessageData)data, null, writable);
		}
		return Mapi32.S_OK;
	}

	public int OpenEntry(byte[] lpEntryID, uint ulFlags, out uint lpulObjType, out IUnknown lppUnk)
	{
		return OpenEntry(fStore, lpEntryID, ulFlags, out lpulObjType, out lppUnk);
	}

	/// <summary>Every message class is received in the Inbox; the id given out is the short-term form.</summary>
	public int GetReceiveFolder(string lpszMessageClass, uint ulFlags, out byte[] lppEntryID)
	{
		lppEntryID = fStore.MakeEntryId(fStore.Inbox.Id, true);
		return Mapi32.S_OK;
	}

	public int CompareEntryIDs(byte[] lpEntryID1, byte[] lpEntryID2, uint ulFlags, out uint lpulResult)
	{
		MapiObjectData a = fStore.Lookup(lpEntryID1), b = fStore.Lookup(lpEntryID2);
		lpulResult = (uint)(a != null && a == b ? 1 : 0);
		return Mapi32.S_OK;
	}
}

internal sealed class MapiStandInSession : MapiStandInUnknown, IMAPISession
{
	MapiProfile fProfile;

	public MapiStandInSession(MapiProfile profile)
	{
		fProfile = profile;
	}

	static MapiPropBag StoreRow(MapiStoreInfo info)
	{
		MapiPropBag row = new MapiPropBag();
		byte[] entryId = new byte[20];
		Array.Copy(info.Id.ToByteArray(), 0, entryId, 4, 16);
		row.Set(MapiTags.PR_ENTRYID, entryId);
		row.Set(MapiTags.PR_RECORD_KEY, info.Id.ToByteArray());
		row.Set(MapiTags.PR_INSTANCE_KEY, info.Id.ToByteArray());
		row.Set(MapiTags.PR_DISPLAY_NAME, info.DisplayName);
		row.Set(MapiTags.PR_PROVIDER_DISPLAY, "Personal Folders (stand-in)");
		row.Set(MapiTags.PR_DEFAULT_STORE, info.IsDefault);
		row.Set(MapiTags.PR_RESOURCE_FLAGS, info.IsDefault ? 1 : 0);
		row.Set(MapiTags.PR_MDB_PROVIDER, new Guid("4154494D-3E2C-11D0-B6D7-0000F8753F42").ToByteArray());
		row.Set(MapiTags.PR_OBJECT_TYPE, 1);
		return row;
	}

	public int GetMsgStoresTable(uint ulFlags, out IMAPITable lppTable)
	{
		lppTable = new MapiStandInTable(delegate
		{
			List<IMapiPropSource> rows = new List<IMapiPropSource>();
			foreach (MapiStoreInfo info in fProfile.Stores) rows.Add(StoreRow(info));
			return rows;
		}, MapiTags.PR_ENTRYID, MapiTags.PR_DISPLAY_NAME, MapiTags.PR_DEFAULT_STORE);
		return Mapi32.S_OK;
	}

	public int OpenMsgStore(uint ulUIParam, byte[] lpEntryID, uint ulFlags, out IMsgStore lppMDB)
	{
		lppMDB = null;
		if (lpEntryID == null || lpEntryID.Length != 20) return Mapi32.MAPI_E_INVALID_ENTRYID;
		byte[] guid = new byte[16];
		Array.Copy(lpEntryID, 4, guid, 0, 16);
		MapiStoreInfo info = fProfile.Stores.Find(delegate(MapiStoreInfo s) { return s.Id == new Guid(guid); });
		if (info == null) return Mapi32.MAPI_E_NOT_FOUND;
		lppMDB = new MapiStandInMsgStore(MapiStoreData.Open(info), (ulFlags & (0x4 | 0x10)) != 0);
		return Mapi32.S_OK;
	}

	public int CompareEntryIDs(byte[] lpEntryID1, byte[] lpEntryID2, uint ulFlags, out uint lpulResult)
	{
		// Long- and short-term forms of one id compare equal: the flag bytes are not compared.
		bool equal = lpEntryID1 != null && lpEntryID2 != null && lpEntryID1.Length == lpEntryID2.Length;
		for (int i = 4; equal && i < lpEntryID1.Length; i++) equal = lpEntryID1[i] == lpEntryID2[i];
		lpulResult = (uint)(equal ? 1 : 0);
		return Mapi32.S_OK;
	}

	public int Logoff(uint ulUIParam, uint ulFlags, uint ulReserved)
	{
		return Mapi32.S_OK;
	}
}

internal sealed class MapiStandInProfAdmin : MapiStandInUnknown, IProfAdmin
{
	public int GetProfileTable(uint ulFlags, out IMAPITable lppTable)
	{
		lppTable = new MapiStandInTable(delegate
		{
			List<IMapiPropSource> rows = new List<IMapiPropSource>();
			foreach (MapiProfile profile in MapiProfiles.Load())
			{
				MapiPropBag row = new MapiPropBag();
				row.Set(MapiTags.PR_DISPLAY_NAME, profile.Name);
				row.Set(MapiTags.PR_DEFAULT_PROFILE, profile.IsDefault);
				rows.Add(row);
			}
			return rows;
		}, MapiTags.PR_DISPLAY_NAME, MapiTags.PR_DEFAULT_PROFILE);
		return Mapi32.S_OK;
	}
}
