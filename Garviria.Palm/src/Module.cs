/*
 * Binds exports of ManagedPalmInternal.dll as static extern methods and implements helpers for
 * small native-layout objects (StringA, StringW, WideBuffer, GlobalHandle, DLLShimInitialization)
 * as static functions that take a pointer to the object's storage and treat its first 4-byte slot
 * as a buffer or handle address. Each helper type has construct or allocate, accessor, and free or
 * destruct functions. Buffers are released by the matching allocator: StringA with native Free
 * after Malloc, WideBuffer and StringW with Marshal.FreeHGlobal. A GlobalHandle keeps a handle at
 * offset 0 and its locked pointer at offset 4, so Lock must come before conduit access and Release
 * unlocks before freeing. WxLibrary keeps a lock-guarded reference count so native runtime setup
 * runs on the first Initialize and teardown on the last Terminate, and
 * ExportedFunctionInitialization creates one WxLibrary from its static initializer.
 */
using System.Runtime.InteropServices;
using System.Security;

internal static partial class Module
{
    /// <summary>
    /// Every declaration in this class uses the Cdecl convention, where the caller pops the
    /// arguments, and SuppressUnmanagedCodeSecurity, which skips the runtime's permission stack
    /// walk on each call. A new binding should carry both, and its managed parameter types must
    /// match the native sizes, since the marshaller does not check them against the export.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_DllMainCRTStartup"), SuppressUnmanagedCodeSecurity]
   extern public static unsafe int _DllMainCRTStartup(void * @arg0,System.UInt32 @arg1,void * @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="Sleep"), SuppressUnmanagedCodeSecurity]
     extern public static void Sleep(System.UInt32 @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="InterlockedExchange"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int InterlockedExchange(int * @arg0,int @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="GetCurrentThreadId"), SuppressUnmanagedCodeSecurity]
     extern public static System.UInt32 GetCurrentThreadId();
    /// <summary>
    /// MarshalAs U1 reads the return as a single byte instead of the default four-byte BOOL used
    /// for bool returns. UmIsUserNameValid below is bound the same way.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="?PalmDLLShimInit@@$$YAHXZ"), SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
     extern public static bool PalmDLLShimInit();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="?PalmDLLShimDeinit@@$$YAXXZ"), SuppressUnmanagedCodeSecurity]
     extern public static void PalmDLLShimDeinit();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_free"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe void Free([In] void * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_malloc"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe void * Malloc(System.UInt32 @arg0);
    /// <summary>
    /// The parameters follow the Win32 WideCharToMultiByte shape: code page, flags, UTF-16 source,
    /// source length (-1 for a null-terminated source), byte destination, destination size (0 asks
    /// for the needed size), default character and a flag that reports its use.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="WideCharToMultiByte"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int WideCharToMultiByte([In] System.UInt32 @arg0,[In] System.UInt32 @arg1,[In] ushort * @arg2,[In] int @arg3,sbyte * @arg4,[In] int @arg5,[In] sbyte * @arg6,int * @arg7);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="wcslen"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe System.UInt32 wcslen([In] ushort * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="strlen"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe System.UInt32 strlen([In] sbyte * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmDeleteUser"), SuppressUnmanagedCodeSecurity]
     extern public static int UmDeleteUser([In] System.UInt32 @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmIsUserProfile"), SuppressUnmanagedCodeSecurity]
     extern public static int UmIsUserProfile([In] System.UInt32 @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmIsCurrentUserAdmin"), SuppressUnmanagedCodeSecurity]
     extern public static int CmIsCurrentUserAdmin();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmGetLibVersion"), SuppressUnmanagedCodeSecurity]
     extern public static System.UInt16 CmGetLibVersion();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="HsGetSyncStatus"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int HsGetSyncStatus(System.UInt32 * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="JmSynchronize"), SuppressUnmanagedCodeSecurity]
     extern public static int JmSynchronize([In] int @arg0,[In] System.UInt32 @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="HsRefreshConduitInfo"), SuppressUnmanagedCodeSecurity]
     extern public static int HsRefreshConduitInfo();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="GlobalLock"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe void * GlobalLock([In] void * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="GlobalFree"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe void * GlobalFree([In] void * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="GlobalUnlock"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int GlobalUnlock([In] void * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="wcscpy"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe ushort * wcscpy([In] ushort * @arg0,[In] ushort * @arg1);
    /// <summary>
    /// Mirrors the call above in reverse; here the destination size counts UTF-16 units, not bytes,
    /// so a WideBuffer allocated for n characters has room for n plus a terminator.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="MultiByteToWideChar"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int MultiByteToWideChar([In] System.UInt32 @arg0,[In] System.UInt32 @arg1,sbyte * @arg2,[In] int @arg3,[Out] ushort * @arg4,[In] int @arg5);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetUserName"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetUserName([In] System.UInt32 @arg0,[Out] sbyte * @arg1,short * @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetIDFromName"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetIDFromName([In] sbyte * @arg0,System.UInt32 * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmAddUser"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmAddUser([In] sbyte * @arg0,[In] int @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmIsUserNameValid"), SuppressUnmanagedCodeSecurity]
    [return: MarshalAs(UnmanagedType.U1)]
     extern public static unsafe bool UmIsUserNameValid([In] sbyte * @arg0);
    /// <summary>
    /// The int behind arg4 is marked In and Out, so the caller must set it before the call and read
    /// it afterwards, because the native side can write a new value back into it.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetString"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetString([In] System.UInt32 @arg0,[In] sbyte * @arg1,[In] sbyte * @arg2,[In] sbyte * @arg3,[In, Out] int * @arg4,[In] sbyte * @arg5);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetInteger"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetInteger([In] System.UInt32 @arg0,[In] sbyte * @arg1,[In] sbyte * @arg2,int * @arg3,[In] int @arg4);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmSetString"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmSetString([In] System.UInt32 @arg0,[In] sbyte * @arg1,[In] sbyte * @arg2,[In] sbyte * @arg3);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmSetInteger"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmSetInteger([In] System.UInt32 @arg0,[In] sbyte * @arg1,[In] sbyte * @arg2,[In] int @arg3);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmDeleteKey"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmDeleteKey([In] System.UInt32 @arg0,[In] sbyte * @arg1,sbyte * @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="NmRegister"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int NmRegister([In] sbyte * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="NmRegisterSystem"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int NmRegisterSystem([In] sbyte * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="NmUnregister"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int NmUnregister([In] sbyte * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="NmUnregisterSystem"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int NmUnregisterSystem([In] sbyte * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="PltInstallFile"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int PltInstallFile([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="PltRemoveInstallFile"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int PltRemoveInstallFile([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmConvertStringToCreatorID"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmConvertStringToCreatorID([In] sbyte * @arg0,System.UInt32 * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmConvertCreatorIDToString"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmConvertCreatorIDToString([In] System.UInt32 @arg0,[Out] sbyte * @arg1,int * @arg2);
    /// <summary>
    /// The void** parameter has the same type that GlobalHandleAddress returns, so the handle slot
    /// of a GlobalHandle can be passed here directly.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmGetConduitByCreator"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmGetConduitByCreator([In] sbyte * @arg0,void * * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmSetUserPermSyncPreferences"), SuppressUnmanagedCodeSecurity]
     extern public static int UmSetUserPermSyncPreferences([In] System.UInt32 @arg0,[In] System.UInt32 @arg1,[In] int @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetUserPermSyncPreferences"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetUserPermSyncPreferences([In] System.UInt32 @arg0,[In] System.UInt32 @arg1,int * @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetUserTempSyncPreferences"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetUserTempSyncPreferences([In] System.UInt32 @arg0,[In] System.UInt32 @arg1,int * @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmRemoveUserTempSyncPreferences"), SuppressUnmanagedCodeSecurity]
     extern public static int UmRemoveUserTempSyncPreferences([In] System.UInt32 @arg0,[In] System.UInt32 @arg1);
    /// <summary>
    /// These C++ exception helpers use the same Cdecl and permission settings as the rest.
    /// _CxxThrowException takes the thrown object and a pointer to its _s__ThrowInfo.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_CxxUnregisterExceptionObject"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe void __CxxUnregisterExceptionObject([In] void * @arg0,int @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_CxxThrowException"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe void _CxxThrowException([In] void * @arg0,[In] _s__ThrowInfo * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmRemoveConduitByCreatorID"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmRemoveConduitByCreatorID([In] sbyte * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_CxxRegisterExceptionObject"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int __CxxRegisterExceptionObject([In] void * @arg0,[In] void * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetCreatorFile"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetCreatorFile([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetCreatorRemote"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetCreatorRemote([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetCreatorDirectory"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetCreatorDirectory([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetCreatorTitle"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetCreatorTitle([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetCreatorPriority"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetCreatorPriority([In] sbyte * @arg0,[In] System.UInt32 @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetCreatorName"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetCreatorName([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmInstallCreator"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmInstallCreator([In] sbyte * @arg0,[In] int @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_CxxQueryExceptionSize"), SuppressUnmanagedCodeSecurity]
     extern public static int __CxxQueryExceptionSize();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_CxxDetectRethrow"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int __CxxDetectRethrow([In] void * @arg0);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="_CxxExceptionFilter"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int __CxxExceptionFilter([In] void * @arg0,[In] void * @arg1,[In] int @arg2,[In] void * @arg3);
    /// <summary>
    /// Unlike CmGetConduitByCreator, which takes a void**, this one takes an Out pointer to a
    /// caller-provided CmConduitType2. The caller supplies the storage instead of receiving a
    /// global handle.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmGetSystemConduitByCreator"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmGetSystemConduitByCreator([In] sbyte * @arg0,[Out] CmConduitType2 * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmRemoveSystemConduitByCreatorID"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmRemoveSystemConduitByCreatorID([In] sbyte * @arg0);
    /// <summary>
    /// UmGetUserCount returns a short, the same type as this index parameter, so a loop from 0 to
    /// the count can pass its counter straight in.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetUserID"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int UmGetUserID([In] short @arg0,System.UInt32 * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmGetUserCount"), SuppressUnmanagedCodeSecurity]
     extern public static short UmGetUserCount();
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="UmSetUserTempSyncPreferences"), SuppressUnmanagedCodeSecurity]
     extern public static int UmSetUserTempSyncPreferences([In] System.UInt32 @arg0,[In] System.UInt32 @arg1,[In] int @arg2);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetSystemCreatorFile"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetSystemCreatorFile([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetSystemCreatorRemote"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetSystemCreatorRemote([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetSystemCreatorDirectory"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetSystemCreatorDirectory([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetSystemCreatorTitle"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetSystemCreatorTitle([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetSystemCreatorPriority"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetSystemCreatorPriority([In] sbyte * @arg0,[In] System.UInt32 @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmSetSystemCreatorName"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmSetSystemCreatorName([In] sbyte * @arg0,[In] sbyte * @arg1);
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="CmInstallSystemCreator"), SuppressUnmanagedCodeSecurity]
     extern public static unsafe int CmInstallSystemCreator([In] sbyte * @arg0,[In] int @arg1);
    /// <summary>
    /// Bound to the __crt_dll_terminate export under the C# name CrtDllTerminate.
    /// </summary>
    [DllImport("ManagedPalmInternal.dll", CallingConvention = CallingConvention.Cdecl, EntryPoint="__crt_dll_terminate"), SuppressUnmanagedCodeSecurity]
     extern public static void CrtDllTerminate();
    /// <summary>
    /// Runs the native shim initialization and returns self unchanged whatever PalmDLLShimInit
    /// reports, so it can be used in a constructor-style expression. Each call should be paired
    /// with one DestructShimInitialization.
    /// </summary>
    public static unsafe DLLShimInitialization * ConstructShimInitialization(DLLShimInitialization* self)
    {
        PalmDLLShimInit();
        return self;
    }
    /// <summary>
    /// Counterpart of ConstructShimInitialization. It does not read or change the object's storage
    /// and only calls the native deinit.
    /// </summary>
    public static unsafe void DestructShimInitialization(DLLShimInitialization* self)
    {
        PalmDLLShimDeinit();
    }
    /// <summary>
    /// A StringW keeps its UTF-16 buffer address as a 32-bit int in its first four bytes. This and
    /// StringWConstBuffer both return that address, which is null when no buffer is attached.
    /// </summary>
    public static unsafe ushort * StringWBuffer(StringW* self)
    {
        return(ushort *)*(int *)self;
    }
    public static unsafe ushort * StringWConstBuffer(StringW* self)
    {
        return(ushort *)*(int *)self;
    }
    /// <summary>
    /// The buffer is released with Marshal.FreeHGlobal, so it must have come from
    /// Marshal.AllocHGlobal. Zeroing the slot afterwards makes a second call see address 0 and do
    /// nothing.
    /// </summary>
    public static unsafe void DestructStringW(StringW* self)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            System.IntPtr pointer;
            pointer = new System.IntPtr(address);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(pointer);
            *(int *)self = 0;
        }
    }
    /// <summary>
    /// Has the same effect as DestructStringA. The buffer came from the native Malloc, so it goes
    /// back through the native Free and must never be handed to FreeHGlobal.
    /// </summary>
    public static unsafe void StringAFree(StringA* self)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            Free((void *)address);
            *(int *)self = 0;
        }
    }
    /// <summary>
    /// Replaces any existing buffer instead of growing it, so old contents are lost. Freeing first
    /// keeps the earlier allocation from leaking when Allocate is called twice.
    /// </summary>
    public static unsafe void StringAAllocate(StringA* self,System.UInt32 nChars)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            Free((void *)address);
            *(int *)self = 0;
        }
        *(int *)self = (int)Malloc(nChars + 1);
    }
    /// <summary>
    /// Meant for fresh storage. Unlike StringAAllocate it does not free what the slot held before,
    /// so calling it on a live StringA drops the old buffer without releasing it.
    /// </summary>
    public static unsafe StringA * ConstructStringA(StringA* self,System.UInt32 nChars)
    {
        *(int *)self = 0;
        *(int *)self = (int)Malloc(nChars + 1);
        return self;
    }
    /// <summary>
    /// Returns the raw byte pointer stored in the first slot. StringAConstBuffer gives the same
    /// address.
    /// </summary>
    public static unsafe sbyte * StringABuffer(StringA* self)
    {
        return(sbyte *)*(int *)self;
    }
    public static unsafe sbyte * StringAConstBuffer(StringA* self)
    {
        return(sbyte *)*(int *)self;
    }
    /// <summary>
    /// Same body as StringAFree, so calling either one after the other is harmless: the second call
    /// finds 0 and returns.
    /// </summary>
    public static unsafe void DestructStringA(StringA* self)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            Free((void *)address);
            *(int *)self = 0;
        }
    }
    /// <summary>
    /// Sizes the buffer in bytes as two per UTF-16 unit plus two for a null terminator. For
    /// example, nChars = 10 gives 10 * 2 + 2 = 22 bytes. Marshal.AllocHGlobal throws
    /// OutOfMemoryException if it cannot allocate.
    /// </summary>
    public static unsafe void WideBufferAllocate(WideBuffer* self,System.UInt32 nChars)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        System.IntPtr pointer;
        // Any earlier buffer is released with FreeHGlobal before the new one is made, which
        // matches how WideBufferFree and DestructWideBuffer release it.
        if (address != 0)
        {
            pointer = new System.IntPtr(address);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(pointer);
            *(int *)self = 0;
        }
        pointer = System.Runtime.InteropServices.Marshal.AllocHGlobal((int)nChars * 2 + 2);
        *(int *)self = (int)pointer.ToPointer();
    }
    public static unsafe ushort * WideBufferPointer(WideBuffer* self)
    {
        return(ushort *)*(int *)self;
    }
    /// <summary>
    /// Clears the slot so that a later Allocate, Free or destruct sees address 0 and does not try
    /// to release whatever bytes the storage happened to hold.
    /// </summary>
    public static unsafe WideBuffer * ConstructWideBuffer(WideBuffer* self)
    {
        *(int *)self = 0;
        return self;
    }
    public static unsafe ushort * WideBufferConstPointer(WideBuffer* self)
    {
        return(ushort *)*(int *)self;
    }
    /// <summary>
    /// Same body as DestructWideBuffer. Zeroing after FreeHGlobal keeps a repeated call from
    /// freeing the same block twice.
    /// </summary>
    public static unsafe void WideBufferFree(WideBuffer* self)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            System.IntPtr pointer;
            pointer = new System.IntPtr(address);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(pointer);
            *(int *)self = 0;
        }
    }
    /// <summary>
    /// Clears the handle slot at offset 0. The locked-pointer slot at offset 4 is written by
    /// GlobalHandleLock and cleared by GlobalHandleRelease.
    /// </summary>
    public static unsafe Garviria.Palm.GlobalHandle * ConstructGlobalHandle(Garviria.Palm.GlobalHandle* self)
    {
        *(int *)self = 0;
        return self;
    }
    /// <summary>
    /// Locks the handle stored at offset 0 and keeps the resulting pointer at offset 4, where
    /// GlobalHandleConduit reads it. GlobalLock returns null on failure, which leaves 0 in that
    /// slot.
    /// </summary>
    public static unsafe void GlobalHandleLock(Garviria.Palm.GlobalHandle* self)
    {
        *(int *)((byte *)self + 4) = (int)GlobalLock((void *)*(int *)self);
    }
    /// <summary>
    /// Unlocks before freeing because a locked block is released only after its lock is dropped.
    /// Each slot is zeroed after use, so a second Release finds both at 0 and does nothing.
    /// </summary>
    public static unsafe void GlobalHandleRelease(Garviria.Palm.GlobalHandle* self)
    {
        if (*(int *)((byte *)self + 4) != 0)
        {
            GlobalUnlock((void *)*(int *)self);
            *(int *)((byte *)self + 4) = 0;
        }
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            GlobalFree((void *)address);
            *(int *)self = 0;
        }
    }
    /// <summary>
    /// Returns the locked pointer as a CmConduitType*. It is valid only between GlobalHandleLock
    /// and GlobalHandleRelease and is null before the first lock. GlobalHandleConstConduit returns
    /// the same address.
    /// </summary>
    public static unsafe CmConduitType *  GlobalHandleConduit(Garviria.Palm.GlobalHandle* self)
    {
        return(CmConduitType *)*(int *)((byte *)self + 4);
    }
    public static unsafe CmConduitType *  GlobalHandleConstConduit(Garviria.Palm.GlobalHandle* self)
    {
        return(CmConduitType *)*(int *)((byte *)self + 4);
    }
    /// <summary>
    /// Gives the address of the handle slot itself, so a native call can store a new handle there.
    /// The object must then be locked before its conduit pointer can be read.
    /// </summary>
    public static unsafe void * * GlobalHandleAddress(Garviria.Palm.GlobalHandle* self)
    {
        return(void *  *)self;
    }
    /// <summary>
    /// Same body as WideBufferFree.
    /// </summary>
    public static unsafe void DestructWideBuffer(WideBuffer* self)
    {
        System.UInt32 address = (System.UInt32)(*(int *)self);
        if (address != 0)
        {
            System.IntPtr pointer;
            pointer = new System.IntPtr(address);
            System.Runtime.InteropServices.Marshal.FreeHGlobal(pointer);
            *(int *)self = 0;
        }
    }
}

internal partial class WxLibrary
{
	/// <summary>
	/// Counts Initialize calls not yet matched by Terminate. It is read and changed only while the
	/// monitor on typeof(WxLibrary) is held.
	/// </summary>
	private static System.Int32 sm_inits = 0;

    /// <summary>
    /// Bumps the shared count and runs the native runtime initialization only for the first caller.
    /// Later callers share that setup until the count returns to 0 in Terminate.
    /// </summary>
    public static void Initialize ()
	{
		// The same Type object is locked in Terminate, so increments, decrements and the native
		// init and terminate calls never overlap across threads.
		System.Threading.Monitor.Enter (typeof (WxLibrary));

		// Post-increment yields the old count. The first call sees 0 and initializes with the
		// count becoming 1, and a second call sees 1 and skips.
		System.Int32 init = sm_inits++;

		if (init == 0)
			// Only initialize for the first time.
			Module.__crt_dll_initialize();

		System.Threading.Monitor.Exit (typeof (WxLibrary));
	}

	// Use __dtor () instead of Finalize to free unmanaged resources;
	// Otherwise, if one library is garbage-collected before another,
	// calling methods of the garbage-collected library will invoke
	// undefined behavior, probably termination!
	public void __dtor ()
	{
		// Suppresses the finalizer, so cleanup runs once and at a known time instead of in
		// collection order. The class has no finalizer of its own (C# cannot call Finalize).
		System.GC.SuppressFinalize (this);
	}

	/// <summary>
	/// Drops the count and runs the native termination only when it reaches 0. With a count of 2,
	/// the first call leaves 1 and does nothing, and the next reaches 0 and terminates. A call made
	/// while the count is already 0 leaves -1 and runs nothing.
	/// </summary>
	public static void Terminate ()
	{
		System.Threading.Monitor.Enter (typeof (WxLibrary));

		if (--sm_inits == 0)
			// Only terminate the last wrapper.
			Module.__crt_dll_terminate();

		System.Threading.Monitor.Exit (typeof (WxLibrary));
	}

    /// <summary>
    /// Each instance adds one to the shared count through Initialize. __dtor only suppresses
    /// finalization and does not change the count.
    /// </summary>
    public WxLibrary ()
	{
		Initialize ();
	}
}

/// <summary>
/// Holds one WxLibrary in a static field, so the native runtime setup happens as part of this
/// type's static initialization.
/// </summary>
internal class ExportedFunctionInitialization
{
    /// <summary>
    /// The runtime constructs this before the field is first used, and the WxLibrary constructor
    /// then calls WxLibrary.Initialize.
    /// </summary>
    private static WxLibrary sm_Library = new WxLibrary ();

    /// <summary>
    /// Has an empty body. The setup work lives in the static field initializer above, not in this
    /// method.
    /// </summary>
    public static void Initialize ()
    {
    }
}
