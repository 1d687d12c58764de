/*
 * Declares native entry points and implements pointer-based helpers that model small native
 * objects, each held in a 32-bit slot at the pointer's address. StringA, WideCharBuffer and
 * NativeBytePointer slots hold the address of native memory, or zero when nothing is held.
 * StringRoot, ServiceConnectionRoot, GoBinderRoot and DisposableRoot slots hold a GCHandle, which
 * keeps a managed object reachable from native memory. Construct sets a slot up,
 * Assign/GetValue/Access read or replace its content, and Free/Destroy release it and zero the
 * slot. GoBinderWrapper places three root slots at offsets 0, 4 and 8: the database path, the
 * service connection and the cached binder. Open fills the first two, GetBinder reconnects when
 * needed and caches the binder, and Close releases both.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using Garviria.PlugIn;
using Garviria.SpPalm;

#pragma warning disable 1591

// -- Module Definition --
static partial class Module
{
	#region External Method Wrappers
	/// <summary>
	/// MethodImplOptions.Unmanaged marks each declaration as natively implemented. PreserveSig
	/// passes the native return value back unchanged. SuppressUnmanagedCodeSecurity skips the
	/// per-call permission stack walk. Entries carrying a DllImport attribute bind to the named
	/// library.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern uint wcslen(ushort* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern sbyte* strcpy(sbyte* p0, sbyte* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern uint strlen(sbyte* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void* AllocateMemory(uint p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void FreeMemory(void* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int _DllMainCRTStartup(void* p0, uint p1, void* p2);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void Sleep(uint p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int InterlockedExchange(int* p0, int p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern uint GetCurrentThreadId();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void OutputDebugStringA(sbyte* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int WideCharToMultiByte(uint p0, uint p1, ushort* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void __CxxUnregisterExceptionObject(void* p0, int p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int __CxxRegisterExceptionObject(void* p0, void* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static extern int isspace(int p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern sbyte* GetCommandLineA();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int __CxxQueryExceptionSize();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int __CxxDetectRethrow(void* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern byte* _mbsstr(byte* p0, byte* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int _mbsicmp(byte* p0, byte* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void* memset(void* p0, int p1, uint p2);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int CmConvertStringToCreatorID(sbyte* p0, uint* p1);

	/// <summary>
	/// The Sync20.dll, UserData.dll and HSLog20.dll imports pass results through pointer arguments
	/// and return an int status, which callers have to check themselves.
	/// </summary>
	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncUnRegisterConduit(uint p0);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncRegisterConduit(uint* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void HotSyncInitDllInit();

	/// <summary>
	/// The native function returns a one-byte boolean, so U1 marshaling is needed to read only that
	/// byte.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe extern bool PalmDLLShimInit();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void NativeStub1();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void PalmDLLShimDeinit();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int MultiByteToWideChar(uint p0, uint p1, sbyte* p2, int p3, ushort* p4, int p5);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern sbyte* strncpy(sbyte* p0, sbyte* p1, uint p2);

	[DllImport("UserData.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int UmGetUserPermSyncPreferences(uint p0, uint p1, int* p2);

	[DllImport("HSLog20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int LogAddEntry(sbyte* p0, int p1, int p2);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern uint GetLastError();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int GetExitCodeThread(void* p0, uint* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern uint WaitForSingleObject(void* p0, uint p1);

	[DllImport("UserData.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int UmGetIDFromName(sbyte* p0, uint* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void NativeStub2();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void NativeStub3();

	[DllImport("libc", EntryPoint = "free")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void delete(void* p0);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncGetDBRecordCount(byte p0, ushort* p1);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncReadOpenDbInfo(SyncReadOpenDbInfoParams* p0, SyncDatabaseInfoType* p1);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncReadRecordByIndex(CRawRecordInfo* p0);

	/// <summary>
	/// Returns null when the C runtime cannot satisfy the request; the size is in bytes.
	/// </summary>
	[DllImport("libc", EntryPoint = "malloc")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void* @new(uint p0);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncOpenDB(sbyte* p0, int p1, byte* p2, byte p3);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncCreateDB(CDbCreateDB* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncDeleteDB(sbyte* p0, int p1);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncCloseDBEx(byte p0, byte p1);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncResetSyncFlags(byte p0);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncPurgeDeletedRecs(byte p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncReadRecordById(CRawRecordInfo* p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void* memcpy(void* p0, void* p1, uint p2);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncDeleteRec(CRawRecordInfo* p0);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncWriteRec(CRawRecordInfo* p0);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncWriteDBAppInfoBlock(byte p0, CDbGenInfo* p1);

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncReadDBAppInfoBlock(byte p0, CDbGenInfo* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void NativeStub4();

	[DllImport("Sync20.dll")]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncYieldCycles(ushort p0);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern uint GetTickCount();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern void NativeStub5();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	public static unsafe extern int SyncReadUserID(CUserIDInfo* p0);
	#endregion

	#region Wrapper Methods
	#region Class StringW
	/// <summary>
	/// A StringW shares the WideCharBuffer layout, so the cast reads the same first slot: the
	/// address of the UTF-16 buffer, or null if none was allocated.
	/// </summary>
	public static unsafe ushort* StringW_GetString(StringW* t)
	{
		return WideCharBuffer_GetString((WideCharBuffer*)t);
	}

	/// <summary>
	/// Releases the buffer through WideCharBuffer_Free, so the slot reads zero afterwards.
	/// </summary>
	public static unsafe void StringW_Destroy(StringW* t)
	{
		WideCharBuffer_Destroy((WideCharBuffer*)t);
	}
	#endregion

	#region Class StringA
	public static unsafe void StringA_Free(StringA* t)
	{
		// Zero means nothing is allocated. Clearing the slot after freeing makes a second call
		// harmless and lets StringA_Allocate call this unconditionally.
		if ((*(int*)t != 0))
		{
			FreeMemory((void*)*(int*)t);
			*(int*)t = 0;
		}
	}

	/// <summary>
	/// Any existing block is released first, so reallocating never keeps two blocks for one slot.
	/// The slot must already be zero or hold an AllocateMemory address.
	/// </summary>
	public static unsafe void StringA_Allocate(StringA* t, uint nChars)
	{
		StringA_Free(t);
		int hGlobal;
		// One byte more than nChars holds the terminating NUL. For example, strlen of "abc" is 3,
		// so 4 bytes are requested.
		hGlobal = (int)AllocateMemory((nChars + 1));
		*(int*)t = hGlobal;
	}

	/// <summary>
	/// Returns the stored address without transferring ownership; it is null if nothing was
	/// allocated.
	/// </summary>
	public static unsafe sbyte* StringA_GetString(StringA* t)
	{
		return (sbyte*)*(int*)t;
	}

	public static unsafe void StringA_Destroy(StringA* t)
	{
		StringA_Free(t);
	}
	#endregion

	#region Class StringW
	/// <summary>
	/// Memory comes from Marshal.AllocHGlobal, which throws OutOfMemoryException rather than
	/// returning zero. For that reason it is released with Marshal.FreeHGlobal, unlike StringA,
	/// which uses AllocateMemory and FreeMemory.
	/// </summary>
	public static unsafe void WideCharBuffer_Allocate(WideCharBuffer* t, uint nChars)
	{
		WideCharBuffer_Free(t);
		IntPtr hGlobal;
		// Two bytes per UTF-16 unit plus a two-byte terminator. For example, nChars 5 gives (5 +
		// 1) * 2 = 12 bytes.
		hGlobal = System.Runtime.InteropServices.Marshal.AllocHGlobal((((int)(nChars) + 1) * 2));
		*(int*)t = (int)hGlobal.ToPointer();
	}

	/// <summary>
	/// Returns the same stored address as WideCharBuffer_GetString; the caller fills at most nChars
	/// units plus the terminator.
	/// </summary>
	public static unsafe ushort* WideCharBuffer_GetBuffer(WideCharBuffer* t)
	{
		return (ushort*)*(int*)t;
	}

	/// <summary>
	/// The slot is zeroed so that the Free call inside the first Allocate finds nothing to release.
	/// Without this, leftover bytes would be passed to FreeHGlobal as an address.
	/// </summary>
	[SpecialName]
	public static unsafe WideCharBuffer* WideCharBuffer_Construct(WideCharBuffer* t)
	{
		*(int*)t = 0;
		return t;
	}

	public static unsafe ushort* WideCharBuffer_GetString(WideCharBuffer* t)
	{
		return (ushort*)*(int*)t;
	}

	public static unsafe void WideCharBuffer_Destroy(WideCharBuffer* t)
	{
		WideCharBuffer_Free(t);
	}

	public static unsafe void WideCharBuffer_Free(WideCharBuffer* t)
	{
		// The zero check and reset make repeated frees, and Free followed by Destroy, harmless.
		if ((*(int*)t != 0))
		{
			IntPtr hGlobal;
			hGlobal = new IntPtr(*(int*)t);
			System.Runtime.InteropServices.Marshal.FreeHGlobal(hGlobal);
			*(int*)t = 0;
		}
	}
	#endregion

	/// <summary>
	/// Maps the text-generic search onto the multibyte _mbsstr by reinterpreting the pointers as
	/// bytes. It returns a pointer into _s1 at the first match, or null when _s2 does not occur.
	/// </summary>
	public static unsafe sbyte* _tcsstr(sbyte* _s1, sbyte* _s2)
	{
		return ((sbyte*)_mbsstr(((byte*)_s1), ((byte*)_s2)));
	}

	/// <summary>
	/// Case-insensitive multibyte comparison returning negative, zero or positive, in the same way
	/// as strcmp.
	/// </summary>
	public static unsafe int _tcsicmp(sbyte* _s1, sbyte* _s2)
	{
		return _mbsicmp(((byte*)_s1), ((byte*)_s2));
	}

	#region Class CWxLibrary
	/// <summary>
	/// Construction only ensures exported-function initialization has run; this helper keeps no
	/// state in the object itself.
	/// </summary>
	[SpecialName]
	public static unsafe CWxLibrary* CWxLibrary_Construct(CWxLibrary* t)
	{
		ExportedFunctionInitialization.Initialize();
		return t;
	}

	public static unsafe void CWxLibrary_Destroy(CWxLibrary* t)
	{
	}
	#endregion

	#region Class DLLShimInitialization
	/// <summary>
	/// PalmDLLShimInit runs on construction and PalmDLLShimDeinit on destruction, so the object's
	/// lifetime brackets the shim's initialized period.
	/// </summary>
	[SpecialName]
	public static unsafe DLLShimInitialization* DLLShimInitialization_Construct(DLLShimInitialization* t)
	{
		PalmDLLShimInit();
		return t;
	}

	public static unsafe void DLLShimInitialization_Destroy(DLLShimInitialization* t)
	{
		PalmDLLShimDeinit();
	}
	#endregion

	#region Class StringA
	/// <summary>
	/// The slot is zeroed before StringA_Allocate, whose internal Free would otherwise release
	/// whatever bytes were there. pszString must be non-null and NUL-terminated.
	/// </summary>
	[SpecialName]
	public static unsafe StringA* StringA_Construct(StringA* t, sbyte* pszString)
	{
		*(int*)t = 0;
		uint nLen;
		nLen = strlen(pszString);
		// Allocates strlen + 1 bytes, so the strcpy below, terminator included, fits exactly.
		StringA_Allocate(t, nLen);
		strcpy((sbyte*)*(int*)t, pszString);
		return t;
	}

	/// <summary>
	/// The slot is zeroed first for the same reason as the narrow overload; the conversion from
	/// UTF-16 is done by StringA_AssignWide.
	/// </summary>
	[SpecialName]
	public static unsafe StringA* StringA_Construct(StringA* t, ushort* pwzString)
	{
		*(int*)t = 0;
		StringA_AssignWide(t, pwzString);
		return t;
	}
	#endregion

	#region Class GoBinderWrapper
	/// <summary>
	/// The root slots at offsets 0 and 4 must already be constructed, because Assign reads an
	/// existing GCHandle out of each.
	/// </summary>
	public static unsafe void GoBinderWrapper_Open(GoBinderWrapper* t, string pDatabasePath)
	{
		string text;
		text = null;
		// Every GoBinderWrapper entry except Close starts with this call, so initialization
		// precedes any use of the IPC service.
		ExportedFunctionInitialization.Initialize();
		StringRoot_Assign((StringRoot*)t, pDatabasePath);
		// Wraps the path in double quotes before connecting. For example, C:\data\db becomes
		// "C:\data\db" with the quotes included.
		text = string.Format("\"{0}\"", pDatabasePath);
		// The connection object is stored in the GCHandle at offset 4, which keeps it alive while
		// only native memory refers to it.
		ServiceConnectionRoot_Assign((ServiceConnectionRoot*)((byte*)t + 4), IpcServiceManager.ConnectToRemoteService(PalmIpc.Value, text));
	}

	/// <summary>
	/// Returns true only when a connection object exists and reports Connected. Because &amp;&amp;
	/// stops early, a null connection yields false without reading Connected.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool GoBinderWrapper_IsConnected(GoBinderWrapper* t)
	{
		ExportedFunctionInitialization.Initialize();
		int connected;
		if (((ServiceConnectionRoot_Access((ServiceConnectionRoot*)((byte*)t + 4)) != null)
		  && ServiceConnectionRoot_GetValue((ServiceConnectionRoot*)((byte*)t + 4)).Connected))
		{
			connected = 1;
		}
		else
		{
			connected = 0;
		}
		return (0 != connected);
	}

	/// <summary>
	/// Returns the binder cached at offset 8, creating the cache from the connection's
	/// ServiceInterface on first use. The cast throws InvalidCastException if that interface is not
	/// an IGoBinder.
	/// </summary>
	public static unsafe IGoBinder GoBinderWrapper_GetBinder(GoBinderWrapper* t)
	{
		ExportedFunctionInitialization.Initialize();
		// Open must have stored a connection object first; otherwise the assertion reports failure
		// through the trace listeners.
		Trace.Assert((0 != ((ServiceConnectionRoot_Access((ServiceConnectionRoot*)((byte*)t + 4)) != null)? 1 : 0)));
		if (!GoBinderWrapper_IsConnected(t))
		{
			// Reconnects using the path stored at offset 0, and the new connection replaces the
			// old target in the same handle.
			ServiceConnectionRoot_Assign((ServiceConnectionRoot*)((byte*)t + 4), IpcServiceManager.ConnectToRemoteService(PalmIpc.Value, StringRoot_GetValue((StringRoot*)t)));
		}
		// The binder slot is filled only while empty, so later calls return the same binder
		// object.
		if ((GoBinderRoot_GetValue((GoBinderRoot*)((byte*)t + 8)) == null))
		{
			GoBinderRoot_Assign((GoBinderRoot*)((byte*)t + 8), ((IGoBinder)(ServiceConnectionRoot_Access((ServiceConnectionRoot*)((byte*)t + 4)).ServiceInterface)));
		}
		return GoBinderRoot_GetValue((GoBinderRoot*)((byte*)t + 8));
	}

	/// <summary>
	/// The binder came from the connection's ServiceInterface, so it is disconnected before the
	/// connection is disposed. Each slot is set to null, which makes a second Close a no-op. The
	/// GCHandles themselves stay allocated until the Destroy functions run.
	/// </summary>
	public static unsafe void GoBinderWrapper_Close(GoBinderWrapper* t)
	{
		if ((GoBinderRoot_GetValue((GoBinderRoot*)((byte*)t + 8)) != null))
		{
			GoBinderRoot_Access((GoBinderRoot*)((byte*)t + 8)).Disconnect();
			GoBinderRoot_Assign((GoBinderRoot*)((byte*)t + 8), null);
		}
		if ((ServiceConnectionRoot_Access((ServiceConnectionRoot*)((byte*)t + 4)) != null))
		{
			ServiceConnectionRoot_Access((ServiceConnectionRoot*)((byte*)t + 4)).Dispose();
			ServiceConnectionRoot_Assign((ServiceConnectionRoot*)((byte*)t + 4), null);
		}
	}

	/// <summary>
	/// A Normal GCHandle with a null target is allocated and its IntPtr form is stored in the slot.
	/// Every Construct needs exactly one matching Destroy, or the handle is never freed.
	/// </summary>
	[SpecialName]
	public static unsafe StringRoot* StringRoot_Construct(StringRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		normal = GCHandle.Alloc(null);
		hGlobal = GCHandle.ToIntPtr(normal);
		*(int*)t = hGlobal.ToInt32();
		return t;
	}

	/// <summary>
	/// Frees the handle and zeroes the slot. A second Destroy would pass zero to
	/// GCHandle.FromIntPtr, which throws InvalidOperationException.
	/// </summary>
	public static unsafe void StringRoot_Destroy(StringRoot* t)
	{
		GCHandle normal;
		IntPtr hGlobal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Free();
		*(int*)t = 0;
	}

	/// <summary>
	/// Retargets the existing handle instead of allocating a new one, so repeated assignment
	/// allocates nothing. The previous target becomes collectable once nothing else refers to it.
	/// </summary>
	public static unsafe StringRoot* StringRoot_Assign(StringRoot* self, string t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)self);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Target = t;
		return self;
	}

	/// <summary>
	/// Returns null until something has been assigned.
	/// </summary>
	public static unsafe string StringRoot_GetValue(StringRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (string)normal.Target;
	}

	/// <summary>
	/// Same handle scheme as StringRoot, with the target typed as ClientSideServiceConnection.
	/// </summary>
	[SpecialName]
	public static unsafe ServiceConnectionRoot* ServiceConnectionRoot_Construct(ServiceConnectionRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		normal = GCHandle.Alloc(null);
		hGlobal = GCHandle.ToIntPtr(normal);
		*(int*)t = hGlobal.ToInt32();
		return t;
	}

	public static unsafe void ServiceConnectionRoot_Destroy(ServiceConnectionRoot* t)
	{
		GCHandle normal;
		IntPtr hGlobal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Free();
		*(int*)t = 0;
	}

	public static unsafe ServiceConnectionRoot* ServiceConnectionRoot_Assign(ServiceConnectionRoot* self, ClientSideServiceConnection t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)self);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Target = t;
		return self;
	}

	public static unsafe ClientSideServiceConnection ServiceConnectionRoot_GetValue(ServiceConnectionRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (ClientSideServiceConnection)normal.Target;
	}

	/// <summary>
	/// Reads the same target as ServiceConnectionRoot_GetValue; the two are interchangeable.
	/// </summary>
	public static unsafe ClientSideServiceConnection ServiceConnectionRoot_Access(ServiceConnectionRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (ClientSideServiceConnection)normal.Target;
	}

	/// <summary>
	/// Same handle scheme as StringRoot, with the target typed as IGoBinder.
	/// GoBinderWrapper_GetBinder treats a null target as "not yet cached."
	/// </summary>
	[SpecialName]
	public static unsafe GoBinderRoot* GoBinderRoot_Construct(GoBinderRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		normal = GCHandle.Alloc(null);
		hGlobal = GCHandle.ToIntPtr(normal);
		*(int*)t = hGlobal.ToInt32();
		return t;
	}

	public static unsafe void GoBinderRoot_Destroy(GoBinderRoot* t)
	{
		GCHandle normal;
		IntPtr hGlobal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Free();
		*(int*)t = 0;
	}

	public static unsafe GoBinderRoot* GoBinderRoot_Assign(GoBinderRoot* self, IGoBinder t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)self);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Target = t;
		return self;
	}

	public static unsafe IGoBinder GoBinderRoot_GetValue(GoBinderRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (IGoBinder)normal.Target;
	}

	/// <summary>
	/// Reads the same target as GoBinderRoot_GetValue.
	/// </summary>
	public static unsafe IGoBinder GoBinderRoot_Access(GoBinderRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (IGoBinder)normal.Target;
	}
	#endregion

	#region Class Disposer
	/// <summary>
	/// Unlike the other roots, the handle is created already targeting pDisposable, so the object
	/// is kept alive from construction on.
	/// </summary>
	[SpecialName]
	public static unsafe Disposer* Disposer_Construct(Disposer* t, IDisposable pDisposable)
	{
		DisposableRoot_Construct((DisposableRoot*)t, pDisposable);
		return t;
	}

	/// <summary>
	/// Delegates entirely to PalmDatabaseConnection.CloseAllOpenDatabases.
	/// </summary>
	public static void CloseAllOpenDatabases()
	{
		PalmDatabaseConnection.CloseAllOpenDatabases();
	}
	#endregion

	#region Class NativeBytePointer
	/// <summary>
	/// Takes ownership of pType. Destroy releases it with FreeMemory, so the block must come from
	/// the matching allocator, such as AllocateMemory.
	/// </summary>
	[SpecialName]
	public static unsafe NativeBytePointer* NativeBytePointer_Construct(NativeBytePointer* t, byte* pType)
	{
		*(int*)t = (int)pType;
		return t;
	}

	/// <summary>
	/// Hands ownership back to the caller and zeroes the slot, so a later Destroy leaves the
	/// returned block alone.
	/// </summary>
	public static unsafe byte* NativeBytePointer_Detach(NativeBytePointer* t)
	{
		byte* buffer;
		buffer = (byte*)*(int*)t;
		*(int*)t = 0;
		return buffer;
	}

	/// <summary>
	/// Returns the held address while ownership stays with this object.
	/// </summary>
	public static unsafe byte* NativeBytePointer_Get(NativeBytePointer* t)
	{
		return (byte*)*(int*)t;
	}

	public static unsafe void NativeBytePointer_Destroy(NativeBytePointer* t)
	{
		NativeBytePointer_Free(t);
	}
	#endregion

	#region Class DisposableRoot
	[SpecialName]
	public static unsafe DisposableRoot* DisposableRoot_Construct(DisposableRoot* self, IDisposable t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		// GCHandle.Alloc with a target keeps that object reachable until DisposableRoot_Destroy
		// frees the handle.
		normal = GCHandle.Alloc(t);
		hGlobal = GCHandle.ToIntPtr(normal);
		*(int*)self = hGlobal.ToInt32();
		return self;
	}

	public static unsafe void DisposableRoot_Destroy(DisposableRoot* t)
	{
		GCHandle normal;
		IntPtr hGlobal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Free();
		*(int*)t = 0;
	}

	public static unsafe DisposableRoot* DisposableRoot_Assign(DisposableRoot* self, IDisposable t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)self);
		normal = GCHandle.FromIntPtr(hGlobal);
		normal.Target = t;
		return self;
	}

	public static unsafe IDisposable DisposableRoot_GetValue(DisposableRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (IDisposable)normal.Target;
	}

	/// <summary>
	/// Reads the same target as DisposableRoot_GetValue.
	/// </summary>
	public static unsafe IDisposable DisposableRoot_Access(DisposableRoot* t)
	{
		IntPtr hGlobal;
		GCHandle normal;
		hGlobal = new IntPtr(*(int*)t);
		normal = GCHandle.FromIntPtr(hGlobal);
		return (IDisposable)normal.Target;
	}
	#endregion

	#region Class NativeBytePointer
	public static unsafe void NativeBytePointer_Free(NativeBytePointer* t)
	{
		// A zero slot means nothing is owned, including after Detach. Resetting to zero prevents a
		// second release of the same block.
		if ((*(int*)t != 0))
		{
			FreeMemory((void*)*(int*)t);
			*(int*)t = 0;
		}
	}
	#endregion

	/// <summary>
	/// Waits on the handle's OS handle and returns true only for a zero result, meaning the object
	/// was signaled; a timeout or failure yields false. A timeout of -1 becomes 4294967295 after
	/// the uint cast, which WaitForSingleObject treats as an unlimited wait.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	public static unsafe bool WaitForHandle(WaitHandle waitHandle, int millisecondsTimeout)
	{
		IntPtr handle;
		handle = waitHandle.Handle;
		return (0u == WaitForSingleObject(((void*)(handle)), ((uint)(millisecondsTimeout))));
	}
	/// <summary>
	/// Copies UTF-16 units up to the first NUL into a new managed string; a null pointer produces
	/// an empty string.
	/// </summary>
	public static unsafe string ManageString(ushort* pwzString)
	{
		return new string(((char*)pwzString));
	}
	/// <summary>
	/// Strips nine reserved Ipc keys from the dictionary. IDictionary.Remove leaves the dictionary
	/// unchanged for keys it does not hold, so absent settings cause no error.
	/// </summary>
	public static void RemoveSystemSettings(IDictionary pSettings)
	{
		pSettings.Remove(Ipc.UserNameSetting);
		pSettings.Remove(Ipc.UserIdSetting);
		pSettings.Remove(Ipc.ConduitCreatorIdSetting);
		pSettings.Remove(Ipc.PermanentSyncSetting);
		pSettings.Remove(Ipc.TemporarySyncSetting);
		pSettings.Remove(Ipc.UserPasswordSetting);
		pSettings.Remove(Ipc.LastSyncCompletionTimeSetting);
		pSettings.Remove(Ipc.LastSyncCompletionPcIdSetting);
		pSettings.Remove(Ipc.ViewerIdSetting);
	}
	#endregion
}
#pragma warning restore 1591
