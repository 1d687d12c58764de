// Stand-in for the MAPI subsystem's headers and mapi32.dll exports (mapidefs.h, mapix.h, mapiutil.h):
// the property, row and restriction structures, the object interfaces (as managed interfaces in place
// of COM interface pointers), and MAPIInitialize, MAPILogonEx, MAPIAdminProfiles and the MAPI buffer
// allocator. The message store behind them is the small file-backed store in MapiStore.cs.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

//
// Structures (x64 layout; every pointer is 8 bytes)
//

[StructLayout(LayoutKind.Sequential)]
internal struct _FILETIME
{
	public uint dwLowDateTime;
	public uint dwHighDateTime;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SBinary
{
	public uint cb;
	public byte* lpb;
}

/// <summary>The shape every multi-valued property shares: a count and a pointer to the values.</summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SMVArray
{
	public uint cValues;
	public void* lp;
}

[StructLayout(LayoutKind.Explicit)]
internal unsafe struct _PV
{
	[FieldOffset(0)] public short i;
	[FieldOffset(0)] public int l;
	[FieldOffset(0)] public uint ul;
	[FieldOffset(0)] public float flt;
	[FieldOffset(0)] public double dbl;
	[FieldOffset(0)] public ushort b;
	[FieldOffset(0)] public long cur;
	[FieldOffset(0)] public double at;
	[FieldOffset(0)] public _FILETIME ft;
	[FieldOffset(0)] public sbyte* lpszA;
	[FieldOffset(0)] public _SBinary bin;
	[FieldOffset(0)] public char* lpszW;
	[FieldOffset(0)] public Guid* lpguid;
	[FieldOffset(0)] public long li;
	[FieldOffset(0)] public _SMVArray MV;
	[FieldOffset(0)] public int err;
	[FieldOffset(0)] public int x;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SPropValue
{
	public uint ulPropTag;
	public uint dwAlignPad;
	public _PV Value;
}

/// <summary>A count followed by that many 4-byte property tags.</summary>
[StructLayout(LayoutKind.Sequential)]
internal struct _SPropTagArray
{
	public uint cValues;
	public uint aulPropTag;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SPropProblem
{
	public uint ulIndex;
	public uint ulPropTag;
	public int scode;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SPropProblemArray
{
	public uint cProblem;
	public _SPropProblem aProblem;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SRow
{
	public uint ulAdrEntryPad;
	public uint cValues;
	public _SPropValue* lpProps;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SRowSet
{
	public uint cRows;
	public uint ulPad;
	public _SRow aRow;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SAndRestriction
{
	public uint cRes;
	public _SRestriction* lpRes;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SNotRestriction
{
	public uint ulReserved;
	public _SRestriction* lpRes;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SContentRestriction
{
	public uint ulFuzzyLevel;
	public uint ulPropTag;
	public _SPropValue* lpProp;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct _SPropertyRestriction
{
	public uint relop;
	public uint ulPropTag;
	public _SPropValue* lpProp;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SComparePropsRestriction
{
	public uint relop;
	public uint ulPropTag1;
	public uint ulPropTag2;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SBitMaskRestriction
{
	public uint relBMR;
	public uint ulPropTag;
	public uint ulMask;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SExistRestriction
{
	public uint ulReserved1;
	public uint ulPropTag;
	public uint ulReserved2;
}

[StructLayout(LayoutKind.Explicit)]
internal struct _SRestrictionUnion
{
	[FieldOffset(0)] public _SAndRestriction resAnd;
	[FieldOffset(0)] public _SAndRestriction resOr;
	[FieldOffset(0)] public _SNotRestriction resNot;
	[FieldOffset(0)] public _SContentRestriction resContent;
	[FieldOffset(0)] public _SPropertyRestriction resProperty;
	[FieldOffset(0)] public _SComparePropsRestriction resCompareProps;
	[FieldOffset(0)] public _SBitMaskRestriction resBitMask;
	[FieldOffset(0)] public _SExistRestriction resExist;
}

[StructLayout(LayoutKind.Sequential)]
internal struct _SRestriction
{
	public uint rt;
	public uint ulPad;
	public _SRestrictionUnion res;
}

/// <summary>A named property: a property set GUID and either a number (MNID_ID) or a name (MNID_STRING).</summary>
internal class MAPINAMEID
{
	public const uint MNID_ID = 0;
	public const uint MNID_STRING = 1;

	public Guid lpguid;
	public uint ulKind;
	public int lID;
	public string lpwstrName;
}

/// <summary>Win32 module handle; mapi32 is not loaded from a file here.</summary>
internal struct HINSTANCE__
{
	public int unused;
}

//
// Interfaces (COM interface pointers become references to these)
//

internal interface IUnknown
{
	uint AddRef();
	uint Release();
}

internal unsafe interface IMAPIProp : IUnknown
{
	int GetProps(_SPropTagArray* lpPropTagArray, uint ulFlags, uint* lpcValues, _SPropValue** lppPropArray);
	int GetPropList(uint ulFlags, _SPropTagArray** lppPropTagArray);
	int SetProps(uint cValues, _SPropValue* lpPropArray, _SPropProblemArray** lppProblems);
	int DeleteProps(_SPropTagArray* lpPropTagArray, _SPropProblemArray** lppProblems);
	int SaveChanges(uint ulFlags);
	int OpenProperty(uint ulPropTag, Guid lpiid, uint ulInterfaceOptions, uint ulFlags, out object lppUnk);
	int GetIDsFromNames(MAPINAMEID[] lppPropNames, uint ulFlags, out uint[] lppPropTags);
	int GetNamesFromIDs(uint[] lpPropTags, out MAPINAMEID[] lppPropNames);
}

internal unsafe interface IMAPITable : IUnknown
{
	int SetColumns(_SPropTagArray* lpPropTagArray, uint ulFlags);
	int QueryColumns(uint ulFlags, _SPropTagArray** lpPropTagArray);
	int Restrict(_SRestriction* lpRestriction, uint ulFlags);
	int SeekRow(uint bkOrigin, int lRowCount, int* lplRowsSought);
	int GetRowCount(uint ulFlags, uint* lpulCount);
	int QueryRows(int lRowCount, uint ulFlags, _SRowSet** lppRows);
}

internal interface IMAPIContainer : IMAPIProp
{
	int GetContentsTable(uint ulFlags, out IMAPITable lppTable);
	int GetHierarchyTable(uint ulFlags, out IMAPITable lppTable);
	int OpenEntry(byte[] lpEntryID, uint ulFlags, out uint lpulObjType, out IUnknown lppUnk);
}

internal interface IMAPIFolder : IMAPIContainer
{
	int CreateMessage(uint ulFlags, out IMessage lppMessage);
	int CopyMessages(byte[][] lpMsgList, IMAPIFolder lpDestFolder, uint ulFlags);
	int DeleteMessages(byte[][] lpMsgList, uint ulFlags);
}

internal interface IMessage : IMAPIProp
{
	int GetAttachmentTable(uint ulFlags, out IMAPITable lppTable);
	int OpenAttach(uint ulAttachmentNum, uint ulFlags, out IAttach lppAttach);
	int CreateAttach(uint ulFlags, out uint lpulAttachmentNum, out IAttach lppAttach);
	int DeleteAttach(uint ulAttachmentNum, uint ulFlags);
}

internal interface IAttach : IMAPIProp
{
}

internal interface IMsgStore : IMAPIProp
{
	int OpenEntry(byte[] lpEntryID, uint ulFlags, out uint lpulObjType, out IUnknown lppUnk);
	int GetReceiveFolder(string lpszMessageClass, uint ulFlags, out byte[] lppEntryID);
	int CompareEntryIDs(byte[] lpEntryID1, byte[] lpEntryID2, uint ulFlags, out uint lpulResult);
}

internal interface IMAPISession : IUnknown
{
	int GetMsgStoresTable(uint ulFlags, out IMAPITable lppTable);
	int OpenMsgStore(uint ulUIParam, byte[] lpEntryID, uint ulFlags, out IMsgStore lppMDB);
	int CompareEntryIDs(byte[] lpEntryID1, byte[] lpEntryID2, uint ulFlags, out uint lpulResult);
	int Logoff(uint ulUIParam, uint ulFlags, uint ulReserved);
}

internal interface IProfAdmin : IUnknown
{
	int GetProfileTable(uint ulFlags, out IMAPITable lppTable);
}

//
// mapi32.dll exports
//

internal static unsafe class Mapi32
{
	public const int S_OK = 0;
	public const int MAPI_E_CALL_FAILED = unchecked((int)0x80004005);
	public const int MAPI_E_NO_SUPPORT = unchecked((int)0x80040102);
	public const int MAPI_E_NOT_FOUND = unchecked((int)0x8004010F);
	public const int MAPI_E_LOGON_FAILED = unchecked((int)0x80040111);
	public const int MAPI_E_INVALID_ENTRYID = unchecked((int)0x80040107);
	public const int MAPI_E_NO_ACCESS = unchecked((int)0x80070005);
	public const int MAPI_E_INVALID_PARAMETER = unchecked((int)0x80070057);
	public const int MAPI_E_NOT_INITIALIZED = unchecked((int)0x80040605);
	public const int MAPI_E_UNEXPECTED_TYPE = unchecked((int)0x80040302);
	public const int MAPI_E_TOO_COMPLEX = unchecked((int)0x80040117);
	public const int MAPI_E_COLLISION = unchecked((int)0x80040604);
	public const int MAPI_W_ERRORS_RETURNED = 0x00040380;

	static int sInitCount;
	static readonly object sLock = new object();

	// Each block handed out by MAPIAllocateBuffer, with the blocks later chained to it by
	// MAPIAllocateMore; MAPIFreeBuffer frees the whole chain.
	static readonly Dictionary<IntPtr, List<IntPtr>> sBuffers = new Dictionary<IntPtr, List<IntPtr>>();

	public static int MAPIInitialize(void* lpMapiInit)
	{
		lock (sLock)
		{
			sInitCount++;
		}
		return S_OK;
	}

	public static void MAPIUninitialize()
	{
		lock (sLock)
		{
			if (sInitCount > 0)
			{
				sInitCount--;
			}
		}
	}

	internal static bool IsInitialized
	{
		get
		{
			lock (sLock)
			{
				return sInitCount > 0;
			}
		}
	}

	public static int MAPIAllocateBuffer(uint cbSize, void** lppBuffer)
	{
		IntPtr block = Allocate(cbSize);
		lock (sBuffers)
		{
			sBuffers[block] = new List<IntPtr>();
		}
		*lppBuffer = (void*)block;
		return S_OK;
	}

	public static int MAPIAllocateMore(uint cbSize, void* lpObject, void** lppBuffer)
	{
		List<IntPtr> chain;
		lock (sBuffers)
		{
			if (!sBuffers.TryGetValue((IntPtr)lpObject, out chain))
			{
				return MAPI_E_INVALID_PARAMETER;
			}
			IntPtr block = Allocate(cbSize);
			chain.Add(block);
			*lppBuffer = (void*)block;
		}
		return S_OK;
	}

	public static uint MAPIFreeBuffer(void* lpBuffer)
	{
		if (lpBuffer == null)
		{
			return 0;
		}
		List<IntPtr> chain;
		lock (sBuffers)
		{
			if (!sBuffers.TryGetValue((IntPtr)lpBuffer, out chain))
			{
				return unchecked((uint)MAPI_E_INVALID_PARAMETER);
			}
			sBuffers.Remove((IntPtr)lpBuffer);
		}
		foreach (IntPtr block in chain)
		{
			Marshal.FreeHGlobal(block);
		}
		Marshal.FreeHGlobal((IntPtr)lpBuffer);
		return 0;
	}

	static IntPtr Allocate(uint cbSize)
	{
		// Zero-filled, as the store's own code relies on unset pointers being null.
		IntPtr block = Marshal.AllocHGlobal((int)Math.Max(cbSize, 1u));
		byte* p = (byte*)block;
		for (uint i = 0; i < cbSize; i++)
		{
			p[i] = 0;
		}
		return block;
	}

	/// <summary>
	/// Logs on to the named profile, or to the default profile when the name is null or empty.
	/// The password is not checked: the stand-in's profiles have none.
	/// </summary>
	public static int MAPILogonEx(uint ulUIParam, string lpszProfileName, string lpszPassword, uint flFlags, out IMAPISession lppSession)
	{
		lppSession = null;
		if (!IsInitialized)
		{
			return MAPI_E_NOT_INITIALIZED;
		}
		MapiProfile profile = MapiProfiles.Find(lpszProfileName);
		if (profile == null)
		{
			return MAPI_E_LOGON_FAILED;
		}
		lppSession = new MapiStandInSession(profile);
		return S_OK;
	}

	public static int MAPIAdminProfiles(uint ulFlags, out IProfAdmin lppProfAdmin)
	{
		lppProfAdmin = null;
		if (!IsInitialized)
		{
			return MAPI_E_NOT_INITIALIZED;
		}
		lppProfAdmin = new MapiStandInProfAdmin();
		return S_OK;
	}
}
