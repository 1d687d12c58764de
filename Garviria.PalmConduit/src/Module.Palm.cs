using System;
using System.Runtime.InteropServices;
using System.Security;

/// <summary>
/// The native structures of the conduit: the Sync Manager's record, database and user blocks and
/// the HotSync manager's sync properties (laid out as the Sync Manager stand-in in
/// stubs/HotSyncManager declares them), and the conduit's own holders, which Module's helpers
/// read as 32-bit slots.
/// </summary>
[StructLayout(LayoutKind.Sequential)]
internal unsafe struct CRawRecordInfo
{
	public byte m_FileHandle;
	public uint m_RecId;
	public ushort m_RecIndex;
	public byte m_Attribs;
	public short m_CatId;
	public int m_ConduitId;
	public uint m_RecSize;
	public uint m_TotalBytes;
	public byte* m_pBytes;
	public uint m_dwReserved;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct CDbGenInfo
{
	public uint m_TotalBytes;
	public uint m_BytesRead;
	public byte* m_pBytes;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct CDbCreateDB
{
	public byte m_FileHandle;
	public uint m_Creator;
	public uint m_Type;
	public int m_Flags;
	public byte m_CardNo;
	public ushort m_Version;
	public fixed sbyte m_Name[32];
}

[StructLayout(LayoutKind.Sequential)]
internal struct SyncReadOpenDbInfoParams
{
	public byte bOpenDbHandle;
	public uint dwReserved;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct SyncDatabaseInfoType
{
	public uint dwCreator;
	public uint dwType;
	public ushort wVersion;
	public ushort wDbFlags;
	public uint dwModNumber;
	public long createDate;
	public long modifyDate;
	public long backupDate;
	public uint dwNumRecords;
	public fixed sbyte szName[32];
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct CUserIDInfo
{
	public fixed sbyte m_pName[128];
	public uint m_UserId;
}

/// <summary>
/// What the HotSync manager tells the conduit about the HotSync it runs: the kind of sync, the
/// user, the conduit's creator and card, and its desktop data (folder and file).
/// </summary>
[StructLayout(LayoutKind.Sequential)]
public unsafe struct CSyncProperties
{
	public int m_SyncType;
	public uint m_Creator;
	public ushort m_CardNo;
	public int m_FirstDevice;
	public fixed sbyte m_UserName[128];
	public fixed sbyte m_LocalName[260];
	public fixed sbyte m_PathName[260];
}

/// <summary>
/// The connector's native part: the HotSync manager's progress function.
/// </summary>
internal struct UnmanagedPalm
{
	public IntPtr m_pfnProgress;
}

internal struct StringW { public int m_pString; }
internal struct StringA { public int m_pString; }
internal struct WideCharBuffer { public int m_pBuffer; }
internal struct CWxLibrary { public byte m_Unused; }
internal struct DLLShimInitialization { public byte m_Unused; }
internal struct StringRoot { public int m_Handle; }
internal struct ServiceConnectionRoot { public int m_Handle; }
internal struct GoBinderRoot { public int m_Handle; }
internal struct DisposableRoot { public int m_Handle; }
internal struct Disposer { public DisposableRoot m_Root; }
internal struct NativeBytePointer { public int m_pBytes; }

/// <summary>
/// Three handle slots: the database path, the connection to the binder, the binder.
/// </summary>
internal struct GoBinderWrapper
{
	public StringRoot m_Path;
	public ServiceConnectionRoot m_Connection;
	public GoBinderRoot m_Binder;
}

static partial class Module
{
	/// <summary>
	/// Frees a record's bytes (from @new).
	/// </summary>
	[DllImport("libc", EntryPoint = "free"), SuppressUnmanagedCodeSecurity]
	public static unsafe extern void DeleteArray(byte* p0);

	/// <summary>
	/// Replaces the narrow string's text with the wide text, converted to the ANSI code page.
	/// </summary>
	public static unsafe void StringA_AssignWide(StringA* t, ushort* pwzString)
	{
		byte[] text = System.Text.Encoding.Default.GetBytes(new string((char*)pwzString));
		StringA_Allocate(t, (uint)text.Length);
		sbyte* pText = StringA_GetString(t);
		Marshal.Copy(text, 0, (IntPtr)pText, text.Length);
		pText[text.Length] = 0;
	}
}

static partial class Module
{
	/// <summary>
	/// The user's settings for the binder: the managed settings the installer keeps for the user,
	/// and, when asked, who the user is, the conduit's creator and the user's permanent and
	/// next-HotSync-only sync actions for it.
	/// </summary>
	public static unsafe System.Collections.IDictionary GetUserSettings(uint dwUserId, uint dwCreatorId, uint dwCardNumber, bool bFirstDeviceSync, bool bFirstDeviceDesktopSync, bool bGetUserInfo)
	{
		System.Collections.Hashtable pSettings = new System.Collections.Hashtable(Garviria.Palm.Installer.GetManagedUserSettings((int)dwUserId));
		if (bGetUserInfo)
		{
			pSettings[Garviria.PlugIn.Ipc.UserNameSetting] = Garviria.Palm.Desktop.NameOfUser((int)dwUserId);
			pSettings[Garviria.PlugIn.Ipc.UserIdSetting] = (int)dwUserId;
			pSettings[Garviria.PlugIn.Ipc.ConduitCreatorIdSetting] = Garviria.Palm.Conduits.CreatorString((int)dwCreatorId);
			int action;
			if (UmGetUserPermSyncPreferences(dwUserId, dwCreatorId, &action) >= 0)
				pSettings[Garviria.PlugIn.Ipc.PermanentSyncSetting] = action;
			if (UmGetUserTempSyncPreferences(dwUserId, dwCreatorId, &action) >= 0)
				pSettings[Garviria.PlugIn.Ipc.TemporarySyncSetting] = action;
		}
		return pSettings;
	}

	[DllImport("UserData.dll"), SuppressUnmanagedCodeSecurity]
	public static unsafe extern int UmGetUserTempSyncPreferences(uint p0, uint p1, int* p2);
}
