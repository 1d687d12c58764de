/*
 * Provides the native-interop layer of a COM wrapper: P/Invoke declarations for OLE Automation,
 * COM, kernel, registry and C runtime functions, plus static helpers that work directly on raw
 * memory. Most helpers treat a holder type as a 32-bit pointer slot at offset 0: constructors zero
 * it, release helpers free what it points to and re-zero it, and assign helpers install a new
 * value, so a holder owns at most one resource at a time. Length-prefixed strings come from
 * AllocateSysString, which puts a capacity word and a length word in front of the character data;
 * AllocateStringBuffer, the string length helpers and the wide-string comparisons all depend on
 * that 8-byte header. VARIANT helpers write the type word at offset 0, zero the dword at offset 4
 * and put the value at offset 8. Heap blocks go back through delete and DeleteArray, which find
 * the block start from a header word and free it on the heap stored at offset 32 of
 * g_pWxLibProcessGlobals.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module {
    /// <summary>
    /// SuppressUnmanagedCodeSecurity on these declarations skips the runtime's per-call stack walk
    /// for unmanaged-code permission. Callers must therefore check their own arguments, because
    /// nothing is validated on the way into native code.
    /// </summary>
    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void SysFreeString(ushort* p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern ushort* SysAllocString(ushort* p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SafeArrayDestroy(tagSAFEARRAY* p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SafeArrayCopy(tagSAFEARRAY* p0, tagSAFEARRAY** p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int DisableThreadLibraryCalls(HINSTANCE__* p0);

    /// <summary>
    /// Declarations marked MethodImplOptions.Unmanaged name no library. PreserveSig hands back the
    /// raw native return value, so no exception is raised from a failing HRESULT.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int _DllMainCRTStartup(void* p0, uint p1, void* p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern void Sleep(uint p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int InterlockedExchange(int* _Target, int _Value);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern uint GetCurrentThreadId();

    [DllImport("OLE32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int CoCreateInstance(_GUID* p0, IUnknown* p1, uint p2, _GUID* p3, void** p4);

    /// <summary>
    /// The C runtime string and memory functions use Cdecl, while the Win32 and OLE imports use
    /// StdCall. The calling convention must match the export, or the stack is left unbalanced after
    /// each call.
    /// </summary>
    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint wcslen(ushort* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern ulong GetStreamSize(IStream* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern IStream* DetachStream(bu* p0);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int wcsnicmp(ushort* p0, ushort* p1, uint p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern void _com_issue_error(int p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void delete(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* LocalFree(void* p0);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint strlen(sbyte* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void DeleteArray(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern uint GetLastError();

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int MultiByteToWideChar(uint p0, uint p1, sbyte* p2, int p3, ushort* p4, int p5);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int WideCharToMultiByte(uint p0, uint p1, ushort* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public static extern double floor(double p0);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int memcmp(void* p0, void* p1, uint p2);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SafeArrayGetVartype(tagSAFEARRAY* p0, ushort* p1);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int VariantClear(tagVARIANT* p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int VariantChangeTypeEx(tagVARIANT* p0, tagVARIANT* p1, uint p2, ushort p3, ushort p4);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern ushort* SysAllocStringLen(ushort* p0, uint p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern uint GetThreadLocale();

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int VarBstrFromDate(double p0, uint p1, uint p2, ushort** p3);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern int _isnan(double p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint SysStringLen(ushort* p0);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int _vsnwprintf(ushort* p0, uint p1, ushort* p2, sbyte* p3);

    [DllImport("ADVAPI32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int RegCloseKey(HKEY__* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern HINSTANCE__* GetModuleHandleW(ushort* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int FreeLibrary(HINSTANCE__* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern HINSTANCE__* LoadLibraryExW(ushort* p0, void* p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint FormatMessageW(uint p0, void* p1, uint p2, uint p3, ushort* p4, uint p5, sbyte** p6);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern ushort* wcscat(ushort* p0, ushort* p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint GetModuleFileNameW(HINSTANCE__* p0, ushort* p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern ushort GetUserDefaultUILanguage();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern void NativeHookA();

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void EnterCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void LeaveCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* memmove(void* p0, void* p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint SearchPathW(ushort* p0, ushort* p1, ushort* p2, uint p3, ushort* p4, ushort** p5);

    [DllImport("OLE32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int CoGetClassObject(_GUID* p0, uint p1, void* p2, _GUID* p3, void** p4);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void __CxxUnregisterExceptionObject(void* p0, int p1);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int __CxxRegisterExceptionObject(void* p0, void* p1);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public static extern int __CxxQueryExceptionSize();

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int __CxxDetectRethrow(void* p0);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int __CxxExceptionFilter(void* p0, void* p1, int p2, void* p3);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern ushort* wcsrchr(ushort* p0, ushort p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int InitializeCriticalSectionAndSpinCount(_RTL_CRITICAL_SECTION* p0, uint p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void DeleteCriticalSection(_RTL_CRITICAL_SECTION* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern void NativeHookB();

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern void NativeHookC();

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int GlobalMemoryStatusEx(_MEMORYSTATUSEX* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* HeapAlloc(void* p0, uint p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int HeapFree(void* p0, uint p1, void* p2);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SysReAllocStringLen(ushort** p0, ushort* p1, uint p2);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern ushort* wcscpy(ushort* p0, ushort* p1);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public static extern void _exit(int p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int CreateErrorInfo(ICreateErrorInfo** p0);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SetErrorInfo(uint p0, IErrorInfo* p1);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int GetErrorInfo(uint p0, IErrorInfo** p1);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int _WxStructuredExceptionTranslator(_EXCEPTION_POINTERS* p0);

    [DllImport("OLE32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int IIDFromString(ushort* p0, _GUID* p1);

    [DllImport("OLE32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern uint CoAddRefServerProcess();

    [DllImport("OLE32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern uint CoReleaseServerProcess();

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SystemTimeToFileTime(_SYSTEMTIME* p0, _FILETIME* p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int FileTimeToSystemTime(_FILETIME* p0, _SYSTEMTIME* p1);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int VarDateFromStr(ushort* p0, uint p1, uint p2, double* p3);

    [DllImport("OLEAUT32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern tagSAFEARRAY* SafeArrayCreateVectorEx(ushort p0, int p1, uint p2, void* p3);

    [DllImport("ADVAPI32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int RegQueryValueExW(HKEY__* p0, ushort* p1, uint* p2, uint* p3, byte* p4, uint* p5);

    [DllImport("ADVAPI32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int RegCreateKeyExW(HKEY__* p0, ushort* p1, uint p2, ushort* p3, uint p4, uint p5, _SECURITY_ATTRIBUTES* p6, HKEY__** p7, uint* p8);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint WaitForSingleObject(void* p0, uint p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int ReleaseMutex(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* CreateMutexW(_SECURITY_ATTRIBUTES* p0, int p1, ushort* p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern uint GetCurrentProcessId();

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int CloseHandle(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void RaiseException(uint p0, uint p1, uint p2, uint* p3);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void OutputDebugStringW(ushort* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int HeapDestroy(void* p0);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int SetEnvironmentVariableW(ushort* p0, ushort* p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* HeapCreate(uint p0, uint p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int IsBadWritePtr(void* p0, uint p1);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int IsBadReadPtr(void* p0, uint p1);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint wcstoul(ushort* p0, ushort** p1, int p2);

    [DllImport("MSVCR100D.dll", CallingConvention = CallingConvention.Cdecl), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int wcsncmp(ushort* p0, ushort* p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint GetEnvironmentVariableW(ushort* p0, ushort* p1, uint p2);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern void NativeHookD();

    [DllImport("USER32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public static extern int PostThreadMessageW(uint p0, uint p1, uint p2, int p3);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint GetTimeZoneInformation(_TIME_ZONE_INFORMATION* p0);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint NativeExceptionHandler(_EXCEPTION_RECORD* p0, _Win32Exception.REGISTRATION* p1, _CONTEXT* p2, void* p3);

    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
    public static extern void InstallExceptionTranslatorCore();

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern int VirtualFree(void* p0, uint p1, uint p2);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern void* VirtualAlloc(void* p0, uint p1, uint p2, uint p3);

    [DllImport("KERNEL32.dll", CallingConvention = CallingConvention.StdCall), SuppressUnmanagedCodeSecurity]
    public unsafe static extern uint VirtualQuery(void* p0, _MEMORY_BASIC_INFORMATION* p1, uint p2);

    /// <summary>
    /// Only reason 1, the process-attach notification, triggers DisableThreadLibraryCalls, which
    /// stops per-thread attach and detach calls into this entry point. Returning 1 (TRUE) for every
    /// reason lets the load go ahead.
    /// </summary>
    public static unsafe int DllMain(void* hModule, uint ul_reason_for_call, void* lpReserved) {
        if (ul_reason_for_call == 1u) {
            DisableThreadLibraryCalls((HINSTANCE__*)hModule);
        }

        return 1;
    }

    /// <summary>
    /// Zeroes the BSTR slot so that a later destruct or assign sees an empty holder and frees
    /// nothing.
    /// </summary>
    [SpecialName]
    public static unsafe CWxBstr* CWxBstrConstruct(CWxBstr* n) {
        *(int*)n = 0;

        return n;
    }

    public static unsafe void CWxVariantDestruct(CWxVariant* n) {
        yd((tagVARIANT*)n);
    }

    /// <summary>
    /// Frees the held BSTR and clears the slot, so a second destruct on the same holder finds zero
    /// and does nothing.
    /// </summary>
    public static unsafe void CWxBstrDestruct(CWxBstr* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            SysFreeString((ushort*)num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Both AddRef helpers forward the character pointer unchanged to xp and return its result.
    /// </summary>
    public static unsafe uint AddRefAnsiString(sbyte* pstr) {
        return xp((void*)pstr);
    }

    public static unsafe uint AddRefWideString(ushort* pstr) {
        return xp((void*)pstr);
    }

    /// <summary>
    /// A non-null handle is duplicated with SysAllocString, so the holder owns its own copy and the
    /// caller keeps its original. A null handle leaves the holder empty.
    /// </summary>
    [SpecialName]
    public static unsafe CWxBstr* CWxBstrConstruct(CWxBstr* n, ushort* handle, [MarshalAs(UnmanagedType.U1)] bool bCopy) {
        int num;

        if (handle != null) {
            num = (int)SysAllocString(handle);
        } else {
            num = 0;
        }

        *(int*)n = num;

        return n;
    }

    /// <summary>
    /// Returns the held BSTR without transferring ownership; the holder still frees it on destruct.
    /// </summary>
    public static unsafe ushort* CWxBstrGet(CWxBstr* n) {
        return (ushort*)(*(int*)n);
    }

    /// <summary>
    /// Looks at the type word, and maps some types to a value with bit 16 set only when the dword
    /// at offset 4 equals a check value derived from the type word: (vt * 214013 + 2531011) XOR (vt
    /// &lt;&lt; 5). When the check fails, or for any other type, the type word is returned
    /// unchanged.
    /// </summary>
    public static unsafe uint GetVariantType(tagVARIANT* pvt) {
        int index;
        ushort vt = *(ushort*)pvt;
        ushort num = vt;

        if (*(int*)((long)pvt + 4) == ((int)num * 214013 + 2531011 ^ (int)num << 5)) {
            index = (int)vt;

            // Inside the check, types 8, 30, 72 and 4095 come back as 65544, 65566, 65608 and
            // 69631, which is each value plus 65536. For example, a type word of 8 with a matching
            // check value yields 65544.
            if (index <= 72) {
                switch (index) {
                    case 72: {
                        return 65608u;
                    }
                    case 8: {
                        return 65544u;
                    }
                }

                if (index == 30) {
                    return 65566u;
                }
            } else if (index == 4095) {
                return 69631u;
            }
        }

        return (uint)vt;
    }

    /// <summary>
    /// Joins the ToString text of every list element with ';', so [1, "x"] gives "1;x" and an empty
    /// list gives an empty BSTR. A null element makes ToString throw a NullReferenceException
    /// before any BSTR is allocated.
    /// </summary>
    public static unsafe ushort* JoinToBstr(System.Collections.ArrayList list) {
        int index;
        System.Text.StringBuilder builder = new System.Text.StringBuilder();
        index = 0;

        if (0 < list.Count) {
            do {
                if (builder.Length > 0) {
                    builder.Append(';');
                }

                builder.Append(list[index].ToString());
                index = index + 1;
            }
            while (index < list.Count);
        }

        // Marshal.StringToBSTR allocates the result with SysAllocString. The caller owns the
        // returned BSTR and must release it with SysFreeString.
        IntPtr ptr = Marshal.StringToBSTR(builder.ToString());

        return (ushort*)ptr.ToPointer();
    }

    /// <summary>
    /// Frees any current BSTR and returns the slot's address, so a callee can write a new BSTR
    /// through it as an out parameter without leaking the old one.
    /// </summary>
    public static unsafe ushort** ResetBstrAddress(i* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            SysFreeString((ushort*)num);
            *(int*)n = 0;
        }

        return (ushort**)n;
    }

    /// <summary>
    /// Hands the held pointer to xq and zeroes the slot, so the holder no longer refers to it and
    /// repeated calls do nothing.
    /// </summary>
    public static unsafe void ReleaseWideString(am* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            xq(num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Reads the stored folder pointer without adding a reference.
    /// </summary>
    public static unsafe MSOutlook.MAPIFolder* GetMapiFolder(cf* n) {
        return (MSOutlook.MAPIFolder*)(*(int*)n);
    }

    /// <summary>
    /// This two-pointer overload does nothing; the overload taking a _WXMEMINFO pointer is the one
    /// that calls HeapFree.
    /// </summary>
    public static unsafe void delete(void* __unnamed000, void* __unnamed001) {
        // No operation
    }

    /// <summary>
    /// Rounds the request up to a power-of-two capacity of at least 16 bytes. It allocates that
    /// capacity plus an 8-byte header through abf, holding the capacity at offset 0 and the string
    /// length at offset 4 (starting at 0).
    /// </summary>
    public static unsafe WxSysString.CSysString* AllocateSysString(int cbLength) {
        int index;
        WxSysString.CSysString* which;
        // Adds 2 bytes for a terminator, then counts the significant bits of (cbLength + 2) >> 4.
        // The capacity is 1 << (count + 4). For example, cbLength 10 gives 12 >> 4 = 0, count 0,
        // capacity 16; cbLength 40 gives 42 >> 4 = 2, count 2, capacity 64.
        uint nBytes = (uint)(cbLength + 2) >> 4;
        index = 0;

        if (nBytes != 0u) {
            do {
                nBytes = nBytes >> 1;
                index = index + 1;
            }
            while (nBytes != 0u);
        }

        uint num = 1u << index + 4;
        which = (WxSysString.CSysString*)abf(num + 8u, 0);

        WxSysString.CSysString* ptr = which;
        bool flag = false;

        // flag becomes true only after the header writes finish, so the finally block runs its
        // cleanup only when an exception interrupts those writes. A null result from abf skips the
        // writes and is returned as null.
        try {
            if (which != null) {
                *(int*)which = (int)num;
                *(int*)((long)which + 4) = 0;
            }

            flag = true;
        }
        finally {
            if (!flag) {
                delete((void*)ptr, (void*)which);
            }
        }

        return which;
    }

    /// <summary>
    /// Returns the address just past the 8-byte header, where the character data starts. A null
    /// allocation comes back as 8 rather than null, because the offset is added unconditionally.
    /// </summary>
    public static unsafe void* AllocateStringBuffer(int cbLength) {
        return (void*)((long)AllocateSysString(cbLength) + 8);
    }

    /// <summary>
    /// The data pointer is 8 bytes past the header, so pstr - 8 + 4 is the length word. The value
    /// is in bytes, and the wide-string helpers halve it to get characters.
    /// </summary>
    public static unsafe int SetStringLength(void* pstr, int cbLength) {
        *(int*)((long)pstr - 8 + 4) = cbLength;

        return cbLength;
    }

    /// <summary>
    /// Reads the byte length from the header word just before the data.
    /// </summary>
    public static unsafe int GetStringLength(void* pstr) {
        return *(int*)((long)pstr - 4);
    }

    public static unsafe void ReleaseAnsiString(ak* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            xq(num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Releases the previous string first, then allocates a fresh buffer of cch bytes
    /// (AllocateSysString adds room for a terminator). It stores the data pointer and passes it to
    /// AddRefAnsiString. The returned pointer is the one now held, or null if allocation gave zero.
    /// </summary>
    public static unsafe sbyte* AllocateAnsiString(ak* n, int cch) {
        int num;
        uint num2 = (uint)(*(int*)n);

        if (num2 != 0u) {
            xq(num2);
            *(int*)n = 0;
        }

        num = (int)((long)AllocateSysString(cch) + 8);
        *(int*)n = num;

        if (num != 0) {
            AddRefAnsiString((sbyte*)num);
        }

        return (sbyte*)(*(int*)n);
    }

    /// <summary>
    /// Same order as AllocateAnsiString, but the size is cch &lt;&lt; 1 bytes because each wide
    /// character takes two bytes; 10 characters request 20 bytes.
    /// </summary>
    public static unsafe ushort* AllocateWideString(am* n, int cch) {
        int num;
        uint num2 = (uint)(*(int*)n);

        if (num2 != 0u) {
            xq(num2);
            *(int*)n = 0;
        }

        num = (int)((long)AllocateSysString(cch << 1) + 8);
        *(int*)n = num;

        if (num != 0) {
            AddRefWideString((ushort*)num);
        }

        return (ushort*)(*(int*)n);
    }

    /// <summary>
    /// Mixes each UTF-16 unit into the seed with num = (num * 214013 + 2531011) XOR (num &lt;&lt;
    /// 5) XOR ch, stopping at the terminator. An empty string returns the seed unchanged. Seed 0
    /// with "A" (65) gives 2531011 XOR 65 = 2530946. The holder argument n is not read.
    /// </summary>
    public static unsafe uint HashString(af* n, ushort* pwzKey, uint unSeed) {
        uint num = unSeed;
        ushort* ptr = pwzKey;
        ushort num2 = *pwzKey;

        if (num2 != 0) {
            do {
                num = num * 214013u + 2531011u ^ num << 5 ^ (uint)*ptr;
                ptr = (ushort*)((long)ptr + 2);
            }
            while (*ptr != 0);
        }

        return num;
    }

    /// <summary>
    /// The copy is allocated before the old BSTR is freed. This keeps the call correct when handle
    /// is the holder's own current string, which would otherwise be freed before being copied.
    /// </summary>
    [SpecialName]
    public static unsafe CWxBstr* CWxBstrAssign(CWxBstr* n, ushort* handle) {
        uint num;
        int num2;

        if (handle != null) {
            num2 = (int)SysAllocString(handle);
        } else {
            num2 = 0;
        }

        num = (uint)(*(int*)n);

        if (num != 0u) {
            SysFreeString((ushort*)num);
            *(int*)n = 0;
        }

        *(int*)n = num2;

        return n;
    }

    /// <summary>
    /// Passes the held byte buffer to xq and zeroes the slot; an empty holder is left alone.
    /// </summary>
    public static unsafe void CWxBytesRelease(CWxBytes* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            xq(num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Converts a FILETIME's 100-nanosecond ticks to a day count. It subtracts an offset of 109205
    /// days' worth of ticks, multiplies by 1/864,000,000,000 ticks per day, and scales to
    /// milliseconds. Adding 0.5 and flooring rounds to the nearest millisecond before scaling back
    /// to days. A FILETIME equal to the offset plus 864,000,000,000 yields 1.0.
    /// </summary>
    public static unsafe double WxDateFromFiletime(_FILETIME* pFiletime) {
        return Module.floor(
            (*(long*)pFiletime - 94353120000000000L)
            * 1.1574074074074074E-12
            * 86400000.0
            + 0.5)
            * 1.1574074074074074E-08;
    }

    /// <summary>
    /// Sets type 1 and clears the dword at offset 4, leaving the value bytes at offset 8 untouched.
    /// </summary>
    public static unsafe void InitVariant(tagVARIANT* pv) {
        *(short*)pv = 1;
        *(int*)((long)pv + 4) = 0;
    }

    public static unsafe void InitVariant(tagVARIANT* pv, int lVal, ushort vt) {
        SetVariantFromInt32(pv, lVal, vt);
    }

    public static unsafe void InitVariant(tagVARIANT* pv, uint ulVal, ushort vt) {
        SetVariantFromUInt32(pv, ulVal, vt);
    }

    public static unsafe void InitVariant(tagVARIANT* pv, ulong ullVal, ushort vt) {
        yk(pv, ullVal, vt);
    }

    /// <summary>
    /// Stores type 11 with -1 for true and 0 for false: ~(-1) is 0, so the false branch flips the
    /// preset -1.
    /// </summary>
    public static unsafe void InitVariant(tagVARIANT* pv,
        [MarshalAs(UnmanagedType.U1)] bool bVal) {
        *(int*)((long)pv + 4) = 0;
        *(short*)pv = 11;
        long num = (long)pv + 8;
        int num2 = -1;

        if (!bVal) {
            num2 = ~num2;
        }

        *(short*)num = (short)num2;
    }

    /// <summary>
    /// A vt of 18 produces type 16402, which is 18 with bit 14 (16384) set; every other vt produces
    /// type 8. In both cases the pointer is stored as given, with no copy made here.
    /// </summary>
    public static unsafe void InitVariant(tagVARIANT* pv, ushort* bstrVal, ushort vt) {
        *(int*)((long)pv + 4) = 0;

        if (vt == 18) {
            *(short*)pv = 16402;
            *(int*)((long)pv + 8) = (int)bstrVal;
        } else {
            *(short*)pv = 8;
            *(int*)((long)pv + 8) = (int)bstrVal;
        }
    }

    /// <summary>
    /// The new string gets its own reference before the previous one is released, so assigning
    /// the string the holder already holds keeps it.
    /// </summary>
    public static unsafe am* AssignWideString(am* n, _WXSTRW* str) {
        // The new string takes its reference before the old one is released.
        if (str != null) {
            xp((void*)str);
        }

        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            xq(num);
            *(int*)n = 0;
        }

        *(int*)n = (int)str;

        return n;
    }

    /// <summary>
    /// Runs the same mixing step as HashString over exactly the 16 bytes of the GUID, one byte at a
    /// time. No terminator is involved, so zero bytes also change the hash.
    /// </summary>
    public static unsafe uint HashGuid(eq* n, _GUID* tKey, uint unSeed) {
        byte* ptr;
        uint num;
        num = unSeed;
        ptr = (byte*)tKey;
        byte* ptr2 = (byte*)((long)tKey + 16);

        if ((long)tKey != (long)ptr2) {
            do {
                num = num * 214013u + 2531011u ^ num << 5 ^ (uint)*ptr;
                ptr = (byte*)((long)ptr + 1);
            }
            while ((long)ptr != (long)ptr2);
        }

        return num;
    }

    /// <summary>
    /// The switch is on vt - 2, so case k handles type k + 2, and types with no case leave the type
    /// word as it was while offset 4 is still cleared. Narrow types truncate: with vt 17 (case 15),
    /// zVal 300 is stored as (sbyte)300 = 44. Types 20 and 21 sign-extend to 64 bits, so -1 becomes
    /// 0xFFFFFFFFFFFFFFFF.
    /// </summary>
    public static unsafe void SetVariantFromInt32(tagVARIANT* pv, int zVal, ushort vt) {
        *(int*)((long)pv + 4) = 0;

        switch (vt - 2) {
            case 0: {
                *(short*)pv = 2;
                *(short*)((long)pv + 8) = (short)zVal;
                break;
            }

            case 1: {
                *(short*)pv = 3;
                *(int*)((long)pv + 8) = zVal;
                break;
            }

            case 2: {
                *(short*)pv = 4;
                *(float*)((long)pv + 8) = (float)zVal;
                break;
            }

            case 3: {
                *(short*)pv = 5;
                *(double*)((long)pv + 8) = (double)zVal;
                break;
            }

            case 5: {
                *(short*)pv = 7;
                *(double*)((long)pv + 8) = (double)zVal;
                break;
            }

            case 8: {
                *(short*)pv = 10;
                *(int*)((long)pv + 8) = zVal;
                break;
            }

            // The boolean case writes -1 for any nonzero zVal and 0 for zero, matching
            // InitVariant's bool overload.
            case 9: {
                *(short*)pv = 11;
                long num = (long)pv + 8;
                int num2 = -1;

                if (zVal == 0) {
                    num2 = ~num2;
                }

                *(short*)num = (short)num2;
                break;
            }

            case 14: {
                *(short*)pv = 16;
                *(sbyte*)((long)pv + 8) = (sbyte)zVal;
                break;
            }

            case 15: {
                *(short*)pv = 17;
                *(sbyte*)((long)pv + 8) = (sbyte)zVal;
                break;
            }

            case 16: {
                *(short*)pv = 18;
                *(short*)((long)pv + 8) = (short)zVal;
                break;
            }

            case 17: {
                *(short*)pv = 19;
                *(int*)((long)pv + 8) = zVal;
                break;
            }

            case 18: {
                *(short*)pv = 20;
                *(long*)((long)pv + 8) = (long)zVal;
                break;
            }

            case 19: {
                *(short*)pv = 21;
                *(long*)((long)pv + 8) = (long)zVal;
                break;
            }

            case 20: {
                *(short*)pv = 22;
                *(int*)((long)pv + 8) = zVal;
                break;
            }

            case 21: {
                *(short*)pv = 23;
                *(int*)((long)pv + 8) = zVal;
                break;
            }
        }
    }

    /// <summary>
    /// Mirrors SetVariantFromInt32 case for case, but types 20 and 21 zero-extend, so 0xFFFFFFFF
    /// becomes 4294967295 rather than -1. Conversions to float and double take the unsigned value.
    /// </summary>
    public static unsafe void SetVariantFromUInt32(tagVARIANT* pv, uint zVal, ushort vt) {
        *(int*)((long)pv + 4) = 0;

        switch (vt - 2) {
            case 0: {
                *(short*)pv = 2;
                *(short*)((long)pv + 8) = (short)zVal;
                break;
            }

            case 1: {
                *(short*)pv = 3;
                *(int*)((long)pv + 8) = (int)zVal;
                break;
            }

            case 2: {
                *(short*)pv = 4;
                *(float*)((long)pv + 8) = (float)zVal;
                break;
            }

            case 3: {
                *(short*)pv = 5;
                *(double*)((long)pv + 8) = (double)zVal;
                break;
            }

            case 5: {
                *(short*)pv = 7;
                *(double*)((long)pv + 8) = (double)zVal;
                break;
            }

            case 8: {
                *(short*)pv = 10;
                *(int*)((long)pv + 8) = (int)zVal;
                break;
            }

            case 9: {
                *(short*)pv = 11;
                long num = (long)pv + 8;
                int num2 = -1;

                if (zVal == 0u) {
                    num2 = ~num2;
                }

                *(short*)num = (short)num2;
                break;
            }

            case 14: {
                *(short*)pv = 16;
                *(sbyte*)((long)pv + 8) = (sbyte)zVal;
                break;
            }

            case 15: {
                *(short*)pv = 17;
                *(sbyte*)((long)pv + 8) = (sbyte)zVal;
                break;
            }

            case 16: {
                *(short*)pv = 18;
                *(short*)((long)pv + 8) = (short)zVal;
                break;
            }

            case 17: {
                *(short*)pv = 19;
                *(int*)((long)pv + 8) = (int)zVal;
                break;
            }

            case 18: {
                *(short*)pv = 20;
                *(ulong*)((long)pv + 8) = (ulong)zVal;
                break;
            }

            case 19: {
                *(short*)pv = 21;
                *(ulong*)((long)pv + 8) = (ulong)zVal;
                break;
            }

            case 20: {
                *(short*)pv = 22;
                *(int*)((long)pv + 8) = (int)zVal;
                break;
            }

            case 21: {
                *(short*)pv = 23;
                *(int*)((long)pv + 8) = (int)zVal;
                break;
            }
        }
    }

    public static unsafe void CWxRegistryKeyDestruct(CWxRegistryKey* n) {
        ys((fd*)n);
    }

    /// <summary>
    /// Frees the global language library and nulls the handle, so a second call or another holder
    /// finds nothing to free. The argument n is not read.
    /// </summary>
    public static unsafe void UnloadLanguageDll(_LoadLanguageDLL* n) {
        if (g_hLanguageDLL != null) {
            FreeLibrary(g_hLanguageDLL);
            g_hLanguageDLL = null;
        }
    }

    public static unsafe void ReleaseRegistryKey(fd* n) {
        ys(n);
    }

    /// <summary>
    /// Compares n UTF-16 units and returns -1 or 1 at the first unit that differs, according to
    /// which is smaller. It returns 0 when all n match, including when n is 0. "abd" against "abc"
    /// with n = 3 returns 1 at the third unit.
    /// </summary>
    public static unsafe int CompareWideChars(ushort* p1, ushort* p2, int n) {
        ushort* ptr;
        ushort* ptr2;
        uint index = (uint)n;
        ptr2 = p2;
        ptr = p1;
        int num = 0;

        while (0u < index) {
            if ((int)(*ptr) != (int)(*ptr2)) {
                int num2 = -1;

                if (*ptr >= *ptr2) {
                    num2 = -num2;
                }

                num = num2;
                break;
            }

            ptr = (ushort*)((long)ptr + 2);
            ptr2 = (ushort*)((long)ptr2 + 2);
            index = index - 1u;
        }

        return num;
    }

    /// <summary>
    /// The lock's first dword holds the critical section pointer; leaving assumes the same thread
    /// entered it.
    /// </summary>
    public static unsafe void CriticalSectionUnlock(CriticalSectionLock* n) {
        LeaveCriticalSection((_RTL_CRITICAL_SECTION*)(*(int*)n));
    }

    /// <summary>
    /// Equal pointers, including two empty holders, compare as 0, and an empty holder sorts before
    /// a non-empty one. Otherwise the first string's character count drives CompareWideChars. If
    /// that count matches, the length difference decides, so "ab" against "abc" gives 2 - 3 = -1.
    /// </summary>
    public static unsafe int CompareWideStrings(am* s1, am* s2) {
        int num = *(int*)s1;
        int num5 = *(int*)s2;

        if (num == num5) {
            return 0;
        }

        if (num == 0) {
            return -1;
        }

        if (num5 == 0) {
            return 1;
        }

        int num3 = num;
        int num4 = CompareWideChars((ushort*)(*(int*)s1), (ushort*)(*(int*)s2), (int)((uint)GetStringLength((void*)num3) >> 1));

        if (num4 != 0) {
            return num4;
        }

        return GetWideStringLength(s1) - GetWideStringLength(s2);
    }

    /// <summary>
    /// Passes the held pointer to xq and zeroes the slot, so the holder is empty afterwards.
    /// </summary>
    public static unsafe void ReleaseStringHolder(fp* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            xq(num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Halves the byte length from the header to get characters; an empty holder reports 0.
    /// </summary>
    public static unsafe int GetWideStringLength(am* n) {
        uint num = (uint)(*(int*)n);
        int num2;

        if (num != 0u) {
            num2 = (int)((uint)GetStringLength((void*)num) >> 1);
        } else {
            num2 = 0;
        }

        return num2;
    }

    /// <summary>
    /// If bit 2 (value 4) of the stored pointer is set, it is cleared before freeing, so 0x1004 is
    /// freed as 0x1000. The slot is then zeroed. The gl, gn and ja overloads below do the same.
    /// </summary>
    public static unsafe void ReleaseArrayBuffer(gj* n) {
        int num;
        int num2;
        uint num3 = (uint)(*(int*)n);

        if (num3 != 0u) {
            num2 = (int)num3;
            num = num2 & 4;

            if (num != 0) {
                num2 = num2 - num;
            }

            DeleteArray((void*)num2, (_WXMEMINFO*)null);
            *(int*)n = 0;
        }
    }

    public static unsafe void ReleaseArrayBuffer(gl* n) {
        int num;
        int num2;
        uint num3 = (uint)(*(int*)n);

        if (num3 != 0u) {
            num2 = (int)num3;
            num = num2 & 4;

            if (num != 0) {
                num2 = num2 - num;
            }

            DeleteArray((void*)num2, (_WXMEMINFO*)null);
            *(int*)n = 0;
        }
    }

    public static unsafe void ReleaseArrayBuffer(gn* n) {
        int num;
        int num2;
        uint num3 = (uint)(*(int*)n);

        if (num3 != 0u) {
            num2 = (int)num3;
            num = num2 & 4;

            if (num != 0) {
                num2 = num2 - num;
            }

            DeleteArray((void*)num2, (_WXMEMINFO*)null);
            *(int*)n = 0;
        }
    }

    public static unsafe fo.CBucket* AllocateMapBucket() {
        fo.CBucket* bucket;
        fo.CBucket* which;
        fo.CBucket* ptr;
        which = (fo.CBucket*)@new(28u, (_WXMEMINFO*)null);
        bool flag = false;

        try {
            if (which != null) {
                bucket = (fo.CBucket*)((long)which + 8);
                *(int*)((long)bucket + 4) = (int)bucket;
                *(int*)bucket = (int)bucket;
                *(int*)((long)bucket + 8) = 0;
                ptr = which;
            } else {
                ptr = null;
            }

            flag = true;
        }
        finally {
            if (!flag) {
                delete((void*)which, (_WXMEMINFO*)null);
            }
        }

        return ptr;
    }

    /// <summary>
    /// Same layout as AllocateMapBucket: a self-linked empty list head 8 bytes into a 28-byte
    /// block, with a zero count.
    /// </summary>
    public static unsafe fs.CBucket* AllocateSetBucket() {
        fs.CBucket* bucket;
        fs.CBucket* which;
        fs.CBucket* ptr;
        which = (fs.CBucket*)@new(28u, (_WXMEMINFO*)null);
        bool flag = false;

        try {
            if (which != null) {
                bucket = (fs.CBucket*)((long)which + 8);
                *(int*)((long)bucket + 4) = (int)bucket;
                *(int*)bucket = (int)bucket;
                *(int*)((long)bucket + 8) = 0;
                ptr = which;
            } else {
                ptr = null;
            }

            flag = true;
        }
        finally {
            if (!flag) {
                delete((void*)which, (_WXMEMINFO*)null);
            }
        }

        return ptr;
    }

    /// <summary>
    /// The array keeps its data pointer at offset 0 and its element count at offset 8, with 4-byte
    /// slots. The insertion index is worked out before aaz runs, and the data pointer is re-read
    /// afterwards, so any change aaz makes to the buffer is used.
    /// </summary>
    public static unsafe fo.CBucket** InsertBuckets(gj* n,
        fo.CBucket** it,
        fo.CBucket** rValue,
        int nRepeat) {
        fo.CBucket** bucketPtr;
        uint num;
        fo.CBucket** bucketPtr2;
        fo.CBucket** bucketPtr3;
        int num2;
        int num3;
        num2 = (int)((long)it - *(int*)n >> 2);
        aaz(n, nRepeat + *(int*)((long)n + 8));
        num3 = *(int*)n;
        bucketPtr = (fo.CBucket**)(num2 * 4 + num3);
        // The byte count is taken with the old element count, so only the entries from the
        // insertion point to the old end move up by nRepeat slots. For example, count 5, index 2
        // and nRepeat 3 move 12 bytes from slot 2 to slot 5, fill slots 2 to 4 with *rValue, and
        // leave a count of 8.
        memmove((void*)(nRepeat * 4 + (long)bucketPtr), (void*)bucketPtr,
            (uint)(int)
            ((*(int*)((long)n + 8) << 2) - (long)bucketPtr + num3 >> 2 <<
            2));
        bucketPtr2 = bucketPtr;

        if (nRepeat > 0) {
            num = (uint)nRepeat;

            do {
                bucketPtr3 = bucketPtr2;
                bucketPtr2 = (fo.CBucket**)((long)bucketPtr2 + 4);

                if (bucketPtr3 != null) {
                    *(int*)bucketPtr3 = *(int*)rValue;
                }

                num = num - 1u;
            }
            while (num > 0u);
        }

        *(int*)((long)n + 8) = *(int*)((long)n + 8) + nRepeat;

        // Rebuilds the return pointer from the possibly updated base, so it points at the first
        // inserted slot.
        return (fo.CBucket**)(num2 * 4 + *(int*)n);
    }

    /// <summary>
    /// Same algorithm as the gj overload, using aba on a gl array.
    /// </summary>
    public static unsafe fq.CBucket** InsertBuckets(gl* n,
        fq.CBucket** it,
        fq.CBucket** rValue,
        int nRepeat) {
        fq.CBucket** bucketPtr;
        uint num;
        fq.CBucket** bucketPtr2;
        fq.CBucket** bucketPtr3;
        int num2;
        int num3;
        num2 = (int)((long)it - *(int*)n >> 2);
        aba(n, nRepeat + *(int*)((long)n + 8));
        num3 = *(int*)n;
        bucketPtr = (fq.CBucket**)(num2 * 4 + num3);
        memmove((void*)(nRepeat * 4 + (long)bucketPtr), (void*)bucketPtr,
            (uint)(int)
            ((*(int*)((long)n + 8) << 2) - (long)bucketPtr + num3 >> 2 <<
            2));
        bucketPtr2 = bucketPtr;

        if (nRepeat > 0) {
            num = (uint)nRepeat;

            do {
                bucketPtr3 = bucketPtr2;
                bucketPtr2 = (fq.CBucket**)((long)bucketPtr2 + 4);

                if (bucketPtr3 != null) {
                    *(int*)bucketPtr3 = *(int*)rValue;
                }

                num = num - 1u;
            }
            while (num > 0u);
        }

        *(int*)((long)n + 8) = *(int*)((long)n + 8) + nRepeat;

        return (fq.CBucket**)(num2 * 4 + *(int*)n);
    }

    /// <summary>
    /// Same algorithm as the gj overload, using abb on a gn array.
    /// </summary>
    public static unsafe fs.CBucket** InsertBuckets(gn* n,
        fs.CBucket** it,
        fs.CBucket** rValue,
        int nRepeat) {
        fs.CBucket** bucketPtr;
        uint num;
        fs.CBucket** bucketPtr2;
        fs.CBucket** bucketPtr3;
        int num2;
        int num3;
        num2 = (int)((long)it - *(int*)n >> 2);
        abb(n, nRepeat + *(int*)((long)n + 8));
        num3 = *(int*)n;
        bucketPtr = (fs.CBucket**)(num2 * 4 + num3);
        memmove((void*)(nRepeat * 4 + (long)bucketPtr), (void*)bucketPtr,
            (uint)(int)
            ((*(int*)((long)n + 8) << 2) - (long)bucketPtr + num3 >> 2 <<
            2));
        bucketPtr2 = bucketPtr;

        if (nRepeat > 0) {
            num = (uint)nRepeat;

            do {
                bucketPtr3 = bucketPtr2;
                bucketPtr2 = (fs.CBucket**)((long)bucketPtr2 + 4);

                if (bucketPtr3 != null) {
                    *(int*)bucketPtr3 = *(int*)rValue;
                }

                num = num - 1u;
            }
            while (num > 0u);
        }

        *(int*)((long)n + 8) = *(int*)((long)n + 8) + nRepeat;

        return (fs.CBucket**)(num2 * 4 + *(int*)n);
    }

    /// <summary>
    /// In an fo node the string pointer sits at offset 12; it is passed to xq and the field is
    /// zeroed.
    /// </summary>
    public static unsafe void ReleaseNodeString(fo.CNode* n) {
        uint num;
        fo.CNode* nodePtr = (fo.CNode*)((long)n + 12);
        num = (uint)(*(int*)nodePtr);

        if (num != 0u) {
            xq(num);
            *(int*)nodePtr = 0;
        }
    }

    /// <summary>
    /// In an fq node the string pointer sits at offset 28 (12 + 16), past the fields that come
    /// before it.
    /// </summary>
    public static unsafe void ReleaseNodeString(fq.CNode* n) {
        uint num;
        fq.CNode* nodePtr = (fq.CNode*)((long)n + 12);
        fq.CNode* nodePtr2 = (fq.CNode*)((long)nodePtr + 16);
        num = (uint)(*(int*)nodePtr2);

        if (num != 0u) {
            xq(num);
            *(int*)nodePtr2 = 0;
        }
    }

    /// <summary>
    /// Steps back 8 bytes and rounds down to an 8-byte boundary to reach the block header. The low
    /// 12 bits of the header's second dword give the distance back to the real heap block, which is
    /// freed on the heap stored at offset 32 of the process globals. For p = 0x2010 with a stored
    /// distance of 8, the header is at 0x2008 and 0x2000 is freed.
    /// </summary>
    public static unsafe void delete(void* p, _WXMEMINFO* __unnamed001) {
        _WXMEMINFO* lpMem = (_WXMEMINFO*)((long)p - 8 & -8);
        HeapFree((void*)(*(int*)((long)g_pWxLibProcessGlobals + 32)), 0u,
            (void*)((long)lpMem - (*(uint*)((long)lpMem + 4) & 4095u)));
    }

    /// <summary>
    /// Frees exactly as delete does; array and single allocations share one header layout.
    /// </summary>
    public static unsafe void DeleteArray(void* p, _WXMEMINFO* __unnamed001) {
        _WXMEMINFO* lpMem = (_WXMEMINFO*)((long)p - 8 & -8);
        HeapFree((void*)(*(int*)((long)g_pWxLibProcessGlobals + 32)), 0u,
            (void*)((long)lpMem - (*(uint*)((long)lpMem + 4) & 4095u)));
    }

    public static unsafe void CWxErrBstrDestruct(CWxErrBstr* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            SysFreeString((ushort*)num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Same as CWxErrBstrDestruct: frees the BSTR and zeroes the slot so the holder can be reused.
    /// </summary>
    public static unsafe void CWxErrBstrRelease(CWxErrBstr* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            SysFreeString((ushort*)num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Trims the BSTR to the length of the text before its first null, so a 256-character buffer
    /// holding 10 characters is reallocated to 10. It returns false only when SysReAllocStringLen
    /// fails, which leaves the old string in place; an empty holder returns true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool CWxErrBstrShrink(CWxErrBstr* n) {
        uint num2;
        uint num = (uint)(*(int*)n);

        if (num == 0u) {
            return true;
        }

        uint num3 = SysStringLen((ushort*)num) + 1u;
        num2 = wcslen((ushort*)(*(int*)n));

        if (num2 < num3 - 1u
            && 0 == SysReAllocStringLen((ushort**)n, (ushort*)(*(int*)n), num2)) {
            return false;
        }

        return true;
    }

    /// <summary>
    /// With a nonzero cchMin the size is rounded up to a multiple of 256 (300 becomes 512), and
    /// nothing happens if *cchBuf already covers it. With cchMin 0 the buffer grows to the next
    /// multiple above its current size (512 becomes 768).
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool CWxErrBstrGrow(CWxErrBstr* n, uint* cchBuf, uint cchMin) {
        ushort* num;
        uint cch;

        if (cchMin != 0u) {
            cch = ((cchMin - 1u >> 8) + 1u) * 256u;

            if (cch <= (uint)(*(int*)cchBuf)) {
                return true;
            }
        } else {
            cch = ((uint)(*(int*)cchBuf) >> 8) + 1u << 8;
        }

        // Requests cch - 1 characters because SysAllocStringLen adds room for a terminator, so the
        // buffer holds cch units in all. On failure it returns false with the old string and
        // *cchBuf unchanged.
        num = SysAllocStringLen((ushort*)0, cch - 1u);

        if (num == null) {
            return false;
        }

        uint num2 = (uint)(*(int*)n);

        // The old text is copied up to its first null before the old BSTR is freed. An empty
        // holder gets an empty, null-terminated string.
        if (num2 != 0u) {
            wcscpy(num, (ushort*)num2);
            SysFreeString((ushort*)(*(int*)n));
        } else {
            *(short*)num = 0;
        }

        *(int*)n = (int)num;
        *(int*)cchBuf = (int)cch;

        return true;
    }

    public static unsafe void PopStackFunctions(CWxErrorInfo* n, uint nPopStackFunctions) {
        // No operation
    }

    public static void _WxErrorInitialize() {
        // No operation
    }

    public static void _WxErrorTerminate() {
        // No operation
    }

    public static void _WxErrorTerminateProcess() {
        // No operation
    }

    [SpecialName]
    public static unsafe hd* ErrorInfoHolderConstruct(hd* n) {
        *(int*)n = 0;

        return n;
    }

    public static unsafe IErrorInfo* ErrorInfoHolderGet(hd* n) {
        return (IErrorInfo*)(*(int*)n);
    }

    /// <summary>
    /// Every external connection adds a server-process reference, and the new count is returned to
    /// COM.
    /// </summary>
    public static unsafe uint AddConnection(CWxExternalConnection* n,
        uint extconn,
        uint reserved) {
        return CoAddRefServerProcess();
    }

    /// <summary>
    /// Only when the server-process count reaches zero and the caller asks for last-release
    /// shutdown does it notify through WxOnZeroAppReferences. The count is returned either way.
    /// </summary>
    public static unsafe uint ReleaseConnection(CWxExternalConnection* n,
        uint extconn,
        uint reserved,
        int fLastReleaseCloses) {
        uint num = CoReleaseServerProcess();

        if (num == 0u && fLastReleaseCloses != 0) {
            WxOnZeroAppReferences();
        }

        return num;
    }

    /// <summary>
    /// Reads at most nMaxLen decimal digits, advances *ppStr past them, and writes the digit count
    /// to pnLen when pnLen is given. "42x" with a limit of 5 returns 42 with length 2 and leaves
    /// the pointer at 'x'; with a limit of 1 it returns 4. A leading non-digit returns 0 with
    /// length 0, and values beyond int range wrap.
    /// </summary>
    public static unsafe int ParseDecimal(ushort** ppStr, uint nMaxLen, uint* pnLen) {
        ushort num3;
        ushort* ptr = (ushort*)(*(int*)ppStr);
        uint num = 0u;
        int num2 = 0;
        num3 = *ptr;

        if (num3 >= 48u) {
            while (num3 <= 57u && num < nMaxLen) {
                num2 = (int)num3 + num2 * 10 - 48;
                ptr = (ushort*)((long)ptr + 2);
                num = num + 1u;
                num3 = *ptr;

                if (num3 < 48u) {
                    break;
                }
            }
        }

        *(int*)ppStr = (int)ptr;

        if (pnLen != null) {
            *(int*)pnLen = (int)num;
        }

        return num2;
    }

    /// <summary>
    /// Destroys the held SAFEARRAY and zeroes the slot; an empty holder is left alone.
    /// </summary>
    public static unsafe void CWxSafeArrayDestroy(CWxSafeArray* n) {
        uint num = (uint)(*(int*)n);

        if (num != 0u) {
            SafeArrayDestroy((tagSAFEARRAY*)num);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// Returns 1, which COM reads as S_FALSE, while kq is nonzero, and 0 (S_OK) once it is zero.
    /// </summary>
    public static int _WxDllCanUnloadNow() {
        int num;

        if (kq != 0u) {
            num = 1;
        } else {
            num = 0;
        }

        return num;
    }

    public static unsafe void CounterDestruct(b* n) {
        // No operation
    }

    /// <summary>
    /// Returns 3 once either C termination flag is set or tm is true. Otherwise it returns 1 after
    /// MarkMixedMode has set tn, or 0 if it has not.
    /// </summary>
    public static int GetModuleState() {
        if (_C_Termination_Done == 0 && _C_Exit_Done == 0 && !tm) {
            int num;

            if (!tn) {
                num = 0;
            } else {
                num = 1;
            }

            return num;
        }

        return 3;
    }

    public static void LibraryAddRef() {
        _WxLibAddRef();
    }

    public static void MarkMixedMode() {
        tn = true;
    }

    public static void LibraryRelease() {
        _WxLibRelease(true);
    }

    /// <summary>
    /// Stores the initial value as the counter's 32-bit word and returns the same pointer for
    /// chaining.
    /// </summary>
    [SpecialName]
    public static unsafe b* CounterConstruct(b* n, uint tInitialValue) {
        *(int*)n = (int)tInitialValue;

        return n;
    }

    /// <summary>
    /// Posts a message to the thread whose id is stored at offset 40 of the process globals, with
    /// the message number from offset 44 and zero parameters. The return value of
    /// PostThreadMessageW is not checked.
    /// </summary>
    public static unsafe void WxOnZeroAppReferences() {
        PostThreadMessageW((uint)(*(int*)((long)g_pWxLibProcessGlobals + 40)),
            (uint)(*(int*)((long)g_pWxLibProcessGlobals + 44)), 0u, 0);
    }

    public static void _WxDeadlockPreventTerminateProcess() {
        // No operation
    }

    public static unsafe void ReleaseArrayBuffer(ja* n) {
        int num;
        int num2;
        uint num3 = (uint)(*(int*)n);

        if (num3 != 0u) {
            num2 = (int)num3;
            num = num2 & 4;

            if (num != 0) {
                num2 = num2 - num;
            }

            DeleteArray((void*)num2, (_WXMEMINFO*)null);
            *(int*)n = 0;
        }
    }

    /// <summary>
    /// The value from ads is the upper bound for a valid day, and adt(...) % 7 is used as the
    /// weekday of a given day. A positive nWeek counts from the first of the month; zero or a
    /// negative nWeek counts back from the last day. Any result outside the month comes back as
    /// uint.MaxValue.
    /// </summary>
    public static uint GetDayOfMonth(int nYear,
        uint unOneBasedMonth,
        uint unWeekday,
        int nWeek) {
        uint month;
        uint num3;
        uint num2;

        month = ads(nYear, unOneBasedMonth);

        if (nWeek > 0) {
            // Forward case: with the first day on weekday 3, target weekday 0 and nWeek 2, (0 - 3
            // + 7) % 7 = 4, giving 7 + 4 + 1 = 12.
            num3 =
                (uint)((nWeek - 1) * 7)
                + (unWeekday
                - (uint)(adt(nYear, unOneBasedMonth, 1u) % 7u) + 7u
                ) % 7u + 1u;

            if (num3 > month) {
                return uint.MaxValue;
            }

            return num3;
        }

        // Backward case: with a bound of 31, the last day on weekday 2, target weekday 0 and nWeek
        // -1, the offset is (2 + 7 - 0) % 7 + 7 - 7 = 2, so day 29 is returned. With nWeek 0 the
        // unsigned subtraction wraps, so the check below returns uint.MaxValue.
        num2 =
            (adt(nYear, unOneBasedMonth, month) % 7u + 7u
              - unWeekday
            ) % 7u - (uint)(7 * nWeek) - 7u;

        if (num2 >= month) {
            return uint.MaxValue;
        }

        return month - num2;
    }

    /// <summary>
    /// Builds a concrete date in wYear from a rule stored in SYSTEMTIME form. The rule's wMonth and
    /// wDayOfWeek are copied; its wDay values 1 to 4 pick that week, and 5 or more picks the last.
    /// The result's wDayOfWeek is set to 65535, and an impossible day becomes 65535 through the
    /// short cast of uint.MaxValue.
    /// </summary>
    public static unsafe void ComputeTransitionDate(_SYSTEMTIME* lpDate,
        _SYSTEMTIME* lpInfo,
        ushort wYear) {
        *(ushort*)lpDate = wYear;
        *(ushort*)((long)lpDate + 2) = *(ushort*)((long)lpInfo + 2);
        *(short*)((long)lpDate + 4) = unchecked((short)65535);

        int cWeek;
        ushort num = *(ushort*)((long)lpInfo + 6);

        if (num < 5u) {
            cWeek = (int)num;
        } else {
            cWeek = -1;
        }

        *(short*)((long)lpDate + 6) = (short)GetDayOfMonth(wYear,
            *(ushort*)((long)lpDate + 2), *(ushort*)((long)lpInfo + 4), cWeek);

        *(ushort*)((long)lpDate + 8) = *(ushort*)((long)lpInfo + 8);
        *(ushort*)((long)lpDate + 10) = *(ushort*)((long)lpInfo + 10);
        *(ushort*)((long)lpDate + 12) = *(ushort*)((long)lpInfo + 12);
        *(ushort*)((long)lpDate + 14) = *(ushort*)((long)lpInfo + 14);
    }

    /// <summary>
    /// Reports success (1) without setting any heap option; none of the arguments are read.
    /// </summary>
    public static unsafe int HeapSetInformationStub(void* HeapHandle,
        int HeapInformationClass,
        void* HeapInformation,
        uint HeapInformationLength) {
        return 1;
    }

    public static void _WxInstallStructuredExceptionTranslator() {
        InstallExceptionTranslatorCore();
    }

    /// <summary>
    /// Zeroes the stream slot so the holder starts empty.
    /// </summary>
    [SpecialName]
    public static unsafe bu* StreamHolderConstruct(bu* n) {
        *(int*)n = 0;

        return n;
    }

    public static unsafe IStream* StreamHolderGet(bu* n) {
        return (IStream*)(*(int*)n);
    }

    [return: MarshalAs(UnmanagedType.U1)]
    public static unsafe bool InterfaceMapsMatch(CWxComObjectRoot* n) {
        return true;
    }

    public static unsafe WXINTERFACEMAPENTRY* FileOnMemoryGetInterfaceMap(Stm.CFileOnMemory* n) {
        return aem();
    }

    /// <summary>
    /// Moves the read/write position at offset 20 back to 0 and reports success (0).
    /// </summary>
    public static unsafe int FileOnMemoryReset(Stm.CFileOnMemory* n) {
        *(int*)((long)n + 20) = 0;

        return 0;
    }

    /// <summary>
    /// Region locking always fails with HRESULT -2147467263, a negative value, so FAILED treats it
    /// as an error. Unlocking below returns the same code.
    /// </summary>
    public static unsafe int FileOnMemoryLockRegion(Stm.CFileOnMemory* n,
        ulong ullOffset,
        ulong ullBytes,
        uint ulLockType) {
        return -2147467263;
    }

    public static unsafe int FileOnMemoryUnlockRegion(Stm.CFileOnMemory* n,
        ulong ullOffset,
        ulong ullBytes,
        uint ulLockType) {
        return -2147467263;
    }

    public static unsafe WXINTERFACEMAPENTRY* StreamOnFileGetInterfaceMap(Stm.CStreamOnFileObject* n) {
        return afk();
    }

    /// <summary>
    /// Passes the dword at offset 4 and the address of the 64-bit position at offset 32 to agl,
    /// which gets the move, origin and output pointer unchanged and supplies the result.
    /// </summary>
    public static unsafe int StreamOnFileSeek(Stm.CStreamOnFileObject* n,
        long llMove,
        uint ulOrigin,
        ulong* pullNewPosition) {
        int num = *(int*)((long)n + 4);

        return agl((ulong*)((long)n + 32), num, llMove, ulOrigin,
            pullNewPosition);
    }
}
