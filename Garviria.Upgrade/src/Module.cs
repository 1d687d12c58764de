/*
 * Declares, in one static class, the native entry points that the rest of the program calls from
 * managed code: Win32 kernel, user and GDI calls, OLE Automation string, variant and safe-array
 * helpers, GDI+ flat functions, C runtime string and math routines, zlib inflation, CryptoAPI
 * hashing, registry access, and a set of Wx-prefixed and short-named routines that work on the
 * program's own native types. None of the declarations has a body or a DllImport attribute; each
 * is bound as an unmanaged implementation, and callers pass raw pointers, so the memory behind
 * every pointer must stay valid and in place for the length of the call. The class keeps no state
 * of its own. What ties the members together is pairing: things obtained from one declaration are
 * released through a partner here, such as SysAllocString and SysFreeString, GdipAlloc and
 * GdipFree, GetDC and ReleaseDC, SafeArrayLock and SafeArrayUnlock, or inflateInit_ and
 * inflateEnd, and those pairs must be called in that order.
 */
using System.Security;
using System.Runtime.InteropServices;
using Microsoft.VisualC;
using System.Runtime.CompilerServices;

internal static unsafe partial class Module
{
	/// <summary>
	/// Every declaration in the class carries the same two attributes:
	/// SuppressUnmanagedCodeSecurity skips the runtime's permission stack walk on each call, and
	/// PreserveSig keeps the signature as written, so an HRESULT or status code comes back as a
	/// plain int to be checked by the caller instead of being turned into an exception. Strings
	/// cross as ushort pointers holding null-terminated UTF-16; a null return here means allocation
	/// failed or the input was null.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* SysAllocString(ushort* arg1);

	/// <summary>
	/// The copy written to the second argument is a new, independent array that the caller owns and
	/// must free with SafeArrayDestroy; the source is left as it was. A failing HRESULT leaves no
	/// array to free.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SafeArrayCopy(tagSAFEARRAY* arg1, tagSAFEARRAY** arg2);

	/// <summary>
	/// Passing null is allowed and does nothing, so callers can free a string field without testing
	/// it first; the pointer must have come from one of the SysAlloc functions, never from a
	/// literal or the C heap.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void SysFreeString(ushort* arg1);

	/// <summary>
	/// Destroy fails with a non-zero HRESULT while the array's lock count is above zero, so every
	/// SafeArrayLock must be matched by SafeArrayUnlock before this call.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SafeArrayDestroy(tagSAFEARRAY* arg1);

	/// <summary>
	/// Two overloads of this name exist, one over uint and one over void pointers; C# picks between
	/// them from the argument types, so a cast on the first argument changes which native routine
	/// runs.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint WxInterlockedAdd(uint* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint _WxInterlockedAdd32(uint* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void knd();

	/// <summary>
	/// Compares the first arg3 bytes and returns a negative, zero or positive int; only the sign
	/// carries meaning, so callers must test against zero rather than against -1 or 1.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int memcmp(void* arg1, void* arg2, uint arg3);

	/// <summary>
	/// Takes the same pointer that was handed to __CxxRegisterExceptionObject, together with an
	/// int; calls to the two must stay paired and in that order for each exception object.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void __CxxUnregisterExceptionObject(void* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int __CxxRegisterExceptionObject(void* arg1, void* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int __CxxQueryExceptionSize();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int __CxxDetectRethrow(void* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int __CxxExceptionFilter(void* arg1, void* arg2, int arg3, void* arg4);

	/// <summary>
	/// Returns null on success and hands back the original pointer on failure, the reverse of most
	/// functions here; memory that FormatMessageW allocates for its caller is released through this
	/// call.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* LocalFree(void* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void delete(void* arg1);

	/// <summary>
	/// Counts UTF-16 code units up to, but not including, the terminating zero, so the result is
	/// one less than the buffer space the string needs: a buffer holding "abc" and its terminator
	/// needs 4 units while this returns 3.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint wcslen(ushort* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void jux(void* arg1);

	/// <summary>
	/// Fills the structure with the current time in UTC, unlike GetLocalTime further down, which
	/// applies the machine's time zone; code mixing the two must convert through the time zone
	/// functions before comparing.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void GetSystemTime(_SYSTEMTIME* arg1);

	/// <summary>
	/// Source and destination may be the same variant for an in-place change; the destination is
	/// cleared before the converted value is written, so it must already hold a valid or
	/// initialised variant.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VariantChangeType(tagVARIANT* arg1, tagVARIANT* arg2, ushort arg3, ushort arg4);

	/// <summary>
	/// Sets the type to VT_EMPTY without freeing anything, so it belongs only on fresh,
	/// uninitialised storage; calling it on a variant that owns a BSTR or interface leaks it, which
	/// is what VariantClear is for.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void VariantInit(tagVARIANT* arg1);

	/// <summary>
	/// Rounds toward negative infinity, so negative values move away from zero: floor(-2.5) is -3
	/// while ceil(-2.5) below is -2.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern double floor(double arg1);

	/// <summary>
	/// A FILETIME counts 100-nanosecond intervals since the start of the year 1601 in UTC; the call
	/// returns zero when a field of the input structure is out of range, such as month 13.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SystemTimeToFileTime(_SYSTEMTIME* arg1, _FILETIME* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern double ceil(double arg1);

	/// <summary>
	/// Reports the calling thread's last error code, so it must be read right after the failing
	/// call; any intervening Win32 call, including one made by the runtime, may overwrite it.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint GetLastError();

	/// <summary>
	/// Returns 0, 1 or 2 for unknown, standard or daylight time and 0xFFFFFFFF on failure; the
	/// structure it fills is the input that WxSystemTimeToTzSpecificLocalTime and
	/// WxTzSpecificLocalTimeToSystemTime take.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetTimeZoneInformation(_TIME_ZONE_INFORMATION* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CoCreateGuid(_GUID* arg1);

	/// <summary>
	/// SpecialName marks this entry as a special member for tools and compilers; it takes a
	/// CWxSingleLock pointer, a CWxWaitObject pointer and a uint, and returns a pointer of the
	/// CWxSingleLock type it was given.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe CWxSingleLock* kne(CWxSingleLock* arg1, CWxWaitObject* arg2, uint arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void knf(CWxSingleLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kng(CWxSingleLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int WxSystemTimeToTzSpecificLocalTime(_TIME_ZONE_INFORMATION* arg1, _SYSTEMTIME* arg2, _SYSTEMTIME* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int FileTimeToSystemTime(_FILETIME* arg1, _SYSTEMTIME* arg2);

	/// <summary>
	/// Returns non-zero only for a NaN; an infinity gives zero here, so a full range check pairs
	/// this with _finite further down.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int _isnan(double arg1);

	/// <summary>
	/// An OLE Automation date counts days from midnight at the end of 1899, with the time of day as
	/// the fraction: noon one day later is 1.5. Milliseconds in the input are not carried into the
	/// result, and a zero return means the structure held an invalid date.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SystemTimeToVariantTime(_SYSTEMTIME* arg1, double* arg2);

	/// <summary>
	/// Returns a pointer into the first argument at the first match, null when there is none, and
	/// the first argument itself when the second is empty.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* wcsstr(ushort* arg1, ushort* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int WxTzSpecificLocalTimeToSystemTime(_TIME_ZONE_INFORMATION* arg1, _SYSTEMTIME* arg2, _SYSTEMTIME* arg3);

	/// <summary>
	/// Compares at most arg3 code units, stopping early at a terminator, so a length of 3 makes
	/// "abcX" and "abcY" compare equal.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int wcsncmp(ushort* arg1, ushort* arg2, uint arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int wcsicmp(ushort* arg1, ushort* arg2);

	/// <summary>
	/// Returns the length of the leading run of the first string that contains none of the
	/// characters in the second: for "ab;c" with set ";" the result is 2, and with no match it
	/// equals wcslen of the first string.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint wcscspn(ushort* arg1, ushort* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int wcsnicmp(ushort* arg1, ushort* arg2, uint arg3);

	/// <summary>
	/// The narrow counterpart of wcslen: sbyte pointers carry byte strings, and the count is in
	/// bytes, not characters.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint strlen(sbyte* arg1);

	/// <summary>
	/// Clears the destination before copying, so the destination must already be initialised; a
	/// BSTR in the source is duplicated and an interface pointer gains a reference, leaving both
	/// variants independently owned.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VariantCopy(tagVARIANT* arg1, tagVARIANT* arg2);

	/// <summary>
	/// Releases whatever the variant owns, a BSTR, an interface reference or a safe array, and
	/// resets it to VT_EMPTY; each variant filled by VariantCopy or VariantChangeType needs one
	/// call here.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VariantClear(tagVARIANT* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void knh(CWxCriticalSection* arg1);

	/// <summary>
	/// The U1 marshaling on the return means the native routine hands back a one-byte bool; without
	/// it the runtime would read a four-byte Win32 BOOL, so this attribute must stay in step with
	/// the native side.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool kni(CWxWaitObject* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool knj(CWxCriticalSection* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void knk(CWxCriticalSection* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool knl(CWxCriticalSection* arg1);

	/// <summary>
	/// Returns the same kind of numeric id as GetCurrentThreadId further down; ids can be reused
	/// after a thread ends, so they are only unique among threads alive at the same moment.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint WxGetCurrentThreadId();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe CWxCriticalSection* knm(CWxCriticalSection* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe CWxWaitObject* knn(CWxWaitObject* arg1);

	/// <summary>
	/// Unlike a plain copy, the source and destination ranges may overlap, and the count is in
	/// bytes, so copying n UTF-16 characters needs 2 times n.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* memmove(void* arg1, void* arg2, uint arg3);

	/// <summary>
	/// Writes at most arg2 characters; when the formatted text does not fit, the result is negative
	/// and the buffer may be left without a terminating zero, so callers must terminate it
	/// themselves in that case. The last argument carries the variable argument list.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int _vsnwprintf(ushort* arg1, uint arg2, ushort* arg3, sbyte* arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kno();

	/// <summary>
	/// Frees memory from GdipAlloc only; the two form a pair separate from the C heap, HeapFree and
	/// LocalFree.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void GdipFree(void* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* GdipAlloc(uint arg1);

	/// <summary>
	/// The third argument is the CLSID of an encoder, found by walking the list that
	/// GdipGetImageEncoders returns; all Gdip functions return a status where 0 means success.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipSaveImageToStream(Gdiplus.GpImage* arg1, IStream* arg2, _GUID* arg3, Gdiplus.EncoderParameters* arg4);

	/// <summary>
	/// The third argument is the stride in bytes between rows and must be a multiple of 4: 32 bits
	/// per pixel at width 10 gives 40, while 24 bits per pixel at width 10 gives 30, rounded up to
	/// 32. A null data pointer makes GDI+ allocate the pixels itself.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipCreateBitmapFromScan0(int arg1, int arg2, int arg3, int arg4, byte* arg5, Gdiplus.GpBitmap** arg6);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipDisposeImage(Gdiplus.GpImage* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipCloneImage(Gdiplus.GpImage* arg1, Gdiplus.GpImage** arg2);

	/// <summary>
	/// Reports both the number of encoders and the total size in bytes; the buffer passed to
	/// GdipGetImageEncoders must be that byte size, not count times the struct size, because the
	/// name strings are packed after the array.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipGetImageEncodersSize(uint* arg1, uint* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipGetImageEncoders(uint arg1, uint arg2, Gdiplus.ImageCodecInfo* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetFileAttributesExW(ushort* arg1, int arg2, void* arg3);

	/// <summary>
	/// Returns the length written without the terminator, and when the buffer is too small returns
	/// the size needed including the terminator instead, so a result greater than or equal to arg1
	/// means a retry with a larger buffer.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetTempPathW(uint arg1, ushort* arg2);

	/// <summary>
	/// Takes the same window handle that was passed to GetDC; each GetDC needs one ReleaseDC, and
	/// any font selected into the device context should be restored before the release.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int ReleaseDC(HWND__* arg1, HDC__* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe HDC__* GetDC(HWND__* arg1);

	/// <summary>
	/// Computes arg1 times arg2 over arg3 using a 64-bit intermediate and rounds to the nearest
	/// integer, so MulDiv(12, 96, 72) gives 16 and MulDiv(10, 96, 72) gives 13; it returns -1 on
	/// overflow or when arg3 is zero.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int MulDiv(int arg1, int arg2, int arg3);

	/// <summary>
	/// The loaded image may keep reading from the stream after this returns, so the stream has to
	/// outlive the image; the ICM variant below does the same load with color management applied.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipLoadImageFromStream(IStream* arg1, Gdiplus.GpImage** arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipLoadImageFromStreamICM(IStream* arg1, Gdiplus.GpImage** arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipGetImageWidth(Gdiplus.GpImage* arg1, uint* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipGetImageHeight(Gdiplus.GpImage* arg1, uint* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipGetImageHorizontalResolution(Gdiplus.GpImage* arg1, float* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GdipGetImageVerticalResolution(Gdiplus.GpImage* arg1, float* arg2);

	/// <summary>
	/// Searching for the zero character succeeds and returns a pointer to the terminator, which
	/// gives the end of the string.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* wcschr(ushort* arg1, ushort arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void knp();

	/// <summary>
	/// Same one-byte return convention as the other U1 declarations; the second argument is a
	/// managed bool passed by value to the native routine.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool knq(CWxInterlockedBOOL* arg1, bool arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint knr(ga* arg1, uint arg2);

	/// <summary>
	/// Like the Win32 exchange functions, this stores the new value and returns the one that was
	/// there before, so a caller can tell whether it was the one that changed the flag.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint WxInterlockedExchange(uint* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint _WxInterlockedExchange32(uint* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe CWxInterlockedBOOL* kns(CWxInterlockedBOOL* arg1, bool arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void knt(CWxInterlockedBOOL* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void knu(fy* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe ga* knv(ga* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void knw(ga* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe fy* knx(fy* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kny(gc* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe gc* knz(gc* arg1, int arg2);

	/// <summary>
	/// Takes two pointers of the same type plus a UTF-16 string and returns a pointer of that type,
	/// letting a call's result be passed straight into the next call.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe an* kty(an* arg1, an* arg2, ushort* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koa();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kob();

	/// <summary>
	/// Creates a one-dimensional array of arg3 elements of the given variant type whose first index
	/// is arg2; with lower bound 0 and count 5 the valid indexes are 0 to 4. A null return means
	/// creation failed.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe tagSAFEARRAY* SafeArrayCreateVectorEx(ushort arg1, int arg2, uint arg3, void* arg4);

	/// <summary>
	/// Each lock raises a per-array count and keeps the data pointer stable; locks nest, so three
	/// locks need three unlocks before SafeArrayDestroy can succeed.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SafeArrayLock(tagSAFEARRAY* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SafeArrayUnlock(tagSAFEARRAY* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koc();

	/// <summary>
	/// The second argument is the reason code: 1 when a process attaches, 0 when it detaches, 2 and
	/// 3 for thread attach and detach. A zero result during process attach makes the load fail.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int _DllMainCRTStartup(void* arg1, uint arg2, void* arg3);

	/// <summary>
	/// Returns the value held before the exchange; InterlockedIncrement and InterlockedDecrement
	/// below return the value after, so code comparing results must not mix up the two conventions.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int InterlockedExchange(int* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint GetCurrentThreadId();

	/// <summary>
	/// Returns the id of the button pressed, or zero when the box could not be shown; it blocks the
	/// calling thread until the user answers.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int MessageBoxW(HWND__* arg1, ushort* arg2, ushort* arg3, uint arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int wcscmp(ushort* arg1, ushort* arg2);

	/// <summary>
	/// Returns 0 both for the text "0" and for text with no leading digits, so this cannot tell an
	/// invalid number from zero; wcstol with an end pointer can.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int _wtoi(ushort* arg1);

	/// <summary>
	/// The first argument is the class id and the fourth the interface id; on success the interface
	/// pointer is written to the fifth argument with one reference the caller owns.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CoCreateInstance(_GUID* arg1, IUnknown* arg2, uint arg3, _GUID* arg4, void** arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kod();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koe();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kof();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kog();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koh();

	/// <summary>
	/// Fonts added with the private flag are visible only to this process; RemoveFontResourceExW
	/// must be called with the same file name and flags or the font stays registered.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int AddFontResourceExW(ushort* arg1, uint arg2, void* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int RemoveFontResourceExW(ushort* arg1, uint arg2, void* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CreateDirectoryW(ushort* arg1, _SECURITY_ATTRIBUTES* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int DeleteFileW(ushort* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koi();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koj();

	/// <summary>
	/// Returns the incremented value atomically, so a reference count that starts at 1 returns 2
	/// here; InterlockedDecrement returning 0 means the last reference is gone.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int InterlockedIncrement(int* arg1);

	/// <summary>
	/// Raises an error from the failing HRESULT and does not return to the caller, so code after
	/// this call on the same path does not run.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _com_issue_error(int arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* kok(sbyte* arg1);

	/// <summary>
	/// The length is in bytes, not characters, and a terminator is added after them; the narrow
	/// text is copied as raw bytes into the string's storage.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* SysAllocStringByteLen(sbyte* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int InterlockedDecrement(int* arg1);

	/// <summary>
	/// Returns the stored length in characters, which may count embedded zeros that wcslen would
	/// stop at; a null pointer gives 0.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint SysStringLen(ushort* arg1);

	/// <summary>
	/// The @ prefix lets a C# keyword serve as a method name; blocks obtained here are released
	/// through delete above.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* @new(uint arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kol();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kom();

	/// <summary>
	/// The returned font handle belongs to the caller and must be freed with DeleteObject, but only
	/// after it has been selected out of any device context.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe HFONT__* CreateFontIndirectW(tagLOGFONTW* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* wcscpy(ushort* arg1, ushort* arg2);

	/// <summary>
	/// With the vertical pixels-per-inch index the result feeds MulDiv: at 96 dots per inch a 12
	/// point height becomes MulDiv(12, 96, 72) which is 16 pixels.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetDeviceCaps(HDC__* arg1, int arg2);

	/// <summary>
	/// Copies at most arg3 characters and adds no terminator when the source is that long or
	/// longer; when shorter, the rest of the destination is filled with zeros.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* wcsncpy(ushort* arg1, ushort* arg2, uint arg3);

	/// <summary>
	/// An empty source rectangle is ignored, so uniting with an empty rectangle returns the other
	/// one; the result is zero-filled when both are empty.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int UnionRect(tagRECT* arg1, tagRECT* arg2, tagRECT* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CopyRect(tagRECT* arg1, tagRECT* arg2);

	/// <summary>
	/// Counts milliseconds since system start in 32 bits, so it wraps after about 49.7 days;
	/// unsigned subtraction still gives the right elapsed time across a wrap, since 5 minus
	/// 0xFFFFFFFB is 10 in uint arithmetic.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint GetTickCount();

	/// <summary>
	/// A rectangle counts as empty when right is not greater than left or bottom is not greater
	/// than top, so a rectangle of width zero is empty even with positive height.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int IsRectEmpty(tagRECT* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int DeleteObject(void* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetTextMetricsW(HDC__* arg1, tagTEXTMETRICW* arg2);

	/// <summary>
	/// The third argument is a count of characters, not bytes, and the size written uses the font
	/// currently selected into the device context.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetTextExtentPointW(HDC__* arg1, ushort* arg2, int arg3, tagSIZE* arg4);

	/// <summary>
	/// Returns the object that was previously selected; storing and reselecting it before the
	/// device context is released or the new object is deleted keeps the context in its original
	/// state.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* SelectObject(HDC__* arg1, void* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SetRect(tagRECT* arg1, int arg2, int arg3, int arg4, int arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SetRectEmpty(tagRECT* arg1);

	/// <summary>
	/// Each handle opened or created through RegCreateKeyExW needs one call here; the result is a
	/// Win32 error code, not a value to read through GetLastError.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int RegCloseKey(HKEY__* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kon();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koo();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kop();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void koq();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kor();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kos();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kot();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kou();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kov();

	/// <summary>
	/// Find handles are closed here and never with CloseHandle; the search must be closed even when
	/// FindNextFileW ends it by returning zero.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int FindClose(void* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int FindNextFileW(void* arg1, _WIN32_FIND_DATAW* arg2);

	/// <summary>
	/// Trims the buffer in place at the last backslash, so a buffer holding a file path is left
	/// holding its folder; the buffer is assumed to hold up to 260 characters, the same limit
	/// PathAppendW works within.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int PathRemoveFileSpecW(ushort* arg1);

	/// <summary>
	/// Returns the invalid handle value of all bits set, not null, when nothing matches, so the
	/// check must compare against that value before FindNextFileW or FindClose is called.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* FindFirstFileW(ushort* arg1, _WIN32_FIND_DATAW* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int PathAppendW(ushort* arg1, ushort* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SetCurrentDirectoryW(ushort* arg1);

	/// <summary>
	/// Returns the number of characters written without the terminator, or the size needed
	/// including it when the buffer is too short.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetCurrentDirectoryW(uint arg1, ushort* arg2);

	/// <summary>
	/// A null module handle names the running executable; when the buffer is too small the path is
	/// truncated and the result equals arg3, which is the signal to retry with a larger buffer.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetModuleFileNameW(HINSTANCE__* arg1, ushort* arg2, uint arg3);

	/// <summary>
	/// Writes the overlap into the first argument and returns zero, with an empty rectangle, when
	/// the two do not overlap.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int IntersectRect(tagRECT* arg1, tagRECT* arg2, tagRECT* arg3);

	/// <summary>
	/// The left and top edges count as inside while the right and bottom edges do not: the point
	/// (10, 5) is outside a rectangle from (0, 0) to (10, 10).
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int PtInRect(tagRECT* arg1, tagPOINT arg2);

	/// <summary>
	/// The range from arg2 to arg3 is inclusive, so the buffer needs arg3 minus arg2 plus one ints:
	/// 'A' to 'Z' fills 26 entries.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetCharWidth32W(HDC__* arg1, uint arg2, uint arg3, int* arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int OffsetRect(tagRECT* arg1, int arg2, int arg3);

	/// <summary>
	/// The second argument, when not null, receives the position where parsing stopped; if it
	/// equals the input, no number was read and the result is 0.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe double wcstod(ushort* arg1, ushort** arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint GetThreadLocale();

	/// <summary>
	/// Passing zero as the buffer size makes the call return the number of characters needed,
	/// terminator included, so one call sizes the buffer and a second fills it; GetTimeFormatW
	/// below works the same way.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetDateFormatW(uint arg1, uint arg2, _SYSTEMTIME* arg3, ushort* arg4, ushort* arg5, int arg6);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetTimeFormatW(uint arg1, uint arg2, _SYSTEMTIME* arg3, ushort* arg4, ushort* arg5, int arg6);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kow();

	/// <summary>
	/// A base of 0 reads a 0x prefix as hexadecimal and a leading 0 as octal, so "010" gives 8 with
	/// base 0 but 10 with base 10.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int wcstol(ushort* arg1, ushort** arg2, int arg3);

	/// <summary>
	/// Lower-cases the buffer in place and returns the same pointer, so the input must be writable
	/// memory.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* CharLowerW(ushort* arg1);

	/// <summary>
	/// A source length of -1 means the input is zero-terminated and the count then includes the
	/// terminator, so "abc" gives 4; an output size of 0 returns the needed size without writing,
	/// and the same rules apply to WideCharToMultiByte below.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int MultiByteToWideChar(uint arg1, uint arg2, sbyte* arg3, int arg4, ushort* arg5, int arg6);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int WideCharToMultiByte(uint arg1, uint arg2, ushort* arg3, int arg4, sbyte* arg5, int arg6, sbyte* arg7, int* arg8);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SafeArrayGetVartype(tagSAFEARRAY* arg1, ushort* arg2);

	/// <summary>
	/// Adds a locale id as the third argument, so number and date text is parsed and formatted with
	/// that locale instead of the thread's default.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VariantChangeTypeEx(tagVARIANT* arg1, tagVARIANT* arg2, uint arg3, ushort arg4, ushort arg5);

	/// <summary>
	/// With a null source the string is allocated with the given length and left for the caller to
	/// fill; the terminator is always placed after arg2 characters.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* SysAllocStringLen(ushort* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VarBstrFromDate(double arg1, uint arg2, uint arg3, ushort** arg4);

	/// <summary>
	/// Expects the braced text form of an identifier and fails with a non-zero HRESULT on text
	/// without braces or with bad hex digits.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int IIDFromString(ushort* arg1, _GUID* arg2);

	/// <summary>
	/// Raises a per-process server count and returns the new value; CoReleaseServerProcess lowers
	/// it, and a result of 0 there means the last reference is gone, so the two must be called in
	/// matched pairs.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint CoAddRefServerProcess();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern uint CoReleaseServerProcess();

	/// <summary>
	/// Replaces the string behind the first argument with a copy of arg3 characters from arg2 and
	/// updates that pointer; the old string must have come from the SysAlloc family.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SysReAllocStringLen(ushort** arg1, ushort* arg2, uint arg3);

	/// <summary>
	/// Ends the process at once with the given exit code, without running registered exit handlers
	/// or flushing C runtime buffers.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _exit(int arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int kox();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxErrorInitialize();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxErrorTerminate();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxErrorTerminateProcess();

	/// <summary>
	/// When the allocate-buffer flag is used, the fifth argument actually receives a pointer to
	/// memory the call allocates, which the caller frees with LocalFree; the result is the
	/// character count, with zero meaning failure.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint FormatMessageW(uint arg1, void* arg2, uint arg3, uint arg4, ushort* arg5, uint arg6, sbyte** arg7);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* WxGetCurrentModuleDescription();

	/// <summary>
	/// The object returned is filled through its setters and then handed to SetErrorInfo, which
	/// stores it for the current thread; GetErrorInfo reads that object back and clears it, so it
	/// can be read only once.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CreateErrorInfo(ICreateErrorInfo** arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SetErrorInfo(uint arg1, IErrorInfo* arg2);

	/// <summary>
	/// Throws a C++ exception described by the second argument and never returns to the caller.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void _CxxThrowException(void* arg1, _s__ThrowInfo* arg2);

	/// <summary>
	/// Returns S_FALSE and a null pointer when no error object is set for the thread, so a success
	/// code alone does not mean an object was returned.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetErrorInfo(uint arg1, IErrorInfo** arg2);

	/// <summary>
	/// Returns all bits set, 0xFFFFFFFF, when the path does not exist or cannot be read, so that
	/// value must be tested before the result is used as flags.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetFileAttributesW(ushort* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int _WxStructuredExceptionTranslator(_EXCEPTION_POINTERS* arg1);

	/// <summary>
	/// The length field of the structure must be set to the structure's size before the call, or
	/// the call fails and fills nothing.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GlobalMemoryStatusEx(_MEMORYSTATUSEX* arg1);

	/// <summary>
	/// Memory from a given heap must be freed with HeapFree on that same heap, passing the same
	/// heap handle as the first argument.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* HeapAlloc(void* arg1, uint arg2, uint arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int HeapFree(void* arg1, uint arg2, void* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* WxInterlockedExchange(void** arg1, void* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void koz(CriticalSectionLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpa(abn.CBucket** arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpb(abq.CBucket** arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpc(abt.CBucket** arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpd(abz* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpe(acb* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpf(acd* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpg(abo* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CNode* kph(abn.CNode* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CBucket* kpi();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpj(abz* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpk(acb* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abt.CBucket* kpl();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpm(acd* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CBucket** kpn(abz* arg1, abn.CBucket** arg2, abn.CBucket** arg3, int arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abq.CBucket** kpo(acb* arg1, abq.CBucket** arg2, abq.CBucket** arg3, int arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abt.CBucket** kpp(acd* arg1, abt.CBucket** arg2, abt.CBucket** arg3, int arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpq(abn.CNode* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpr(abu* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kps(abz* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abq.CNode* kpt(abq* arg1, _GUID* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpu(acb* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abt.CNode* kpv(abt* arg1, abt.CNode* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abt.CNode* kpw(abt* arg1, _GUID* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpx(acd* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpy(abq.CNode* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kpz(abt.CNode* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CNode* kqa(abo* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqb(abn* arg1, uint arg2, abv* arg3, aq* arg4, bl* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CNode* kqc(abn* arg1, abn.CNode* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CNode* kqd(abn* arg1, an* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqe(abq* arg1, uint arg2, abw* arg3, aar* arg4, aa* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqf(abt* arg1, uint arg2, abx* arg3, aar* arg4, aa* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqg(CCoClassRegistrar* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe abn* kqh(abn* arg1, uint arg2, abv* arg3, aq* arg4, bl* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe abq* kqi(abq* arg1, uint arg2, abw* arg3, aar* arg4, aa* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe abt* kqj(abt* arg1, uint arg2, abx* arg3, aar* arg4, aa* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.CNode* kqk(abn* arg1, abn.CNode* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abt.CNode* kql(abu* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqm(abn* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abq.CNode* kqn(abq* arg1, abq.CNode* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abt.CNode* kqo(abt* arg1, abt.CNode* arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool kqp(CCoClassRegistrar* arg1, an* arg2, _GUID* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool kqq(CCoClassRegistrar* arg1, sr* arg2, _GUID* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[return: MarshalAs(UnmanagedType.U1)]
	public static extern unsafe bool kqr(CCoClassRegistrar* arg1, sr* arg2, _GUID* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe abn.Iterator* kqs(abn* arg1, abn.Iterator* arg2, abn.Iterator* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqt(abn* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqw(abq* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqx(abt* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kqy(CCoClassRegistrar* arg1, _GUID* arg2, sr* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe sr* kqz(CCoClassRegistrar* arg1, sr* arg2, _GUID* arg3, ushort* arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe abm* kra(abm* arg1, uint arg2, aq* arg3, bl* arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krb(abm* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krc(abq* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krd(abt* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint kre(CCoClassRegistrar* arg1, bool arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krf(abp* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krg(abs* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe CCoClassRegistrar* krh(CCoClassRegistrar* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kri(CCoClassRegistrar* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krj();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krk();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krl();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krm();

	/// <summary>
	/// A critical section must go through InitializeCriticalSection before its first use and
	/// DeleteCriticalSection after its last; it is re-entrant, so a thread that enters it twice
	/// must leave it twice before another thread gets in.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void EnterCriticalSection(_RTL_CRITICAL_SECTION* arg1);

	/// <summary>
	/// Returns non-zero when the section was entered without waiting, and zero at once when another
	/// thread holds it; only a non-zero result needs a matching LeaveCriticalSection.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int TryEnterCriticalSection(_RTL_CRITICAL_SECTION* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void LeaveCriticalSection(_RTL_CRITICAL_SECTION* arg1);

	/// <summary>
	/// The third argument counts entries in the array passed as the fourth, at most 15; a
	/// first-argument flag of 1 makes the exception non-continuable.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void RaiseException(uint arg1, uint arg2, uint arg3, uint* arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int _wtol(ushort* arg1);

	/// <summary>
	/// The second argument is the locale used to parse the text and the result is an OLE Automation
	/// date, as with SystemTimeToVariantTime above.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VarDateFromStr(ushort* arg1, uint arg2, uint arg3, double* arg4);

	/// <summary>
	/// Handles here are carried as 32-bit uint values; the hash must be destroyed before the
	/// context it was created in is released.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int CryptDestroyHash(uint arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int CryptReleaseContext(uint arg1, uint arg2);

	/// <summary>
	/// Order of use: acquire a context here, create a hash with CryptCreateHash, feed data with one
	/// or more CryptHashData calls, read the value with CryptGetHashParam, then destroy the hash
	/// and release the context.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CryptAcquireContextW(uint* arg1, ushort* arg2, ushort* arg3, uint arg4, uint arg5);

	/// <summary>
	/// Passing a null buffer writes the needed size to the fourth argument, so a first call sizes
	/// the buffer and a second reads the hash value; after the value is read, further CryptHashData
	/// calls fail.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CryptGetHashParam(uint arg1, uint arg2, byte* arg3, uint* arg4, uint arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CryptHashData(uint arg1, byte* arg2, uint arg3, uint arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CryptCreateHash(uint arg1, uint arg2, uint arg3, uint arg4, uint* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krn();

	/// <summary>
	/// Returns a Win32 error code directly; a too-small buffer gives ERROR_MORE_DATA with the
	/// needed size in bytes, and string data read back may lack a terminating zero, so the byte
	/// count must be used.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int RegQueryValueExW(HKEY__* arg1, ushort* arg2, uint* arg3, uint* arg4, byte* arg5, uint* arg6);

	/// <summary>
	/// Opens the key when it exists and creates it otherwise; the last argument reports which
	/// happened, and the handle written to the eighth argument must be closed with RegCloseKey.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int RegCreateKeyExW(HKEY__* arg1, ushort* arg2, uint arg3, ushort* arg4, uint arg5, uint arg6, _SECURITY_ATTRIBUTES* arg7, HKEY__** arg8, uint* arg9);

	/// <summary>
	/// The handle returned does not raise the module's load count, so it must never be passed to
	/// FreeLibrary; only handles from LoadLibraryExW are released that way.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe HINSTANCE__* GetModuleHandleW(ushort* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int FreeLibrary(HINSTANCE__* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe HINSTANCE__* LoadLibraryExW(ushort* arg1, void* arg2, uint arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int iswspace(ushort arg1);

	/// <summary>
	/// Appends with no bounds check, so the destination must have room for both strings plus one
	/// terminator.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* wcscat(ushort* arg1, ushort* arg2);

	/// <summary>
	/// The result is a language id whose low 10 bits hold the primary language and the upper 6 the
	/// sub-language: 0x0409 splits into primary 0x09 and sub-language 0x01.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern ushort GetUserDefaultUILanguage();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void kro();

	/// <summary>
	/// Fails, returning zero, when the target thread has not yet created a message queue, so a
	/// message posted right after a thread starts can be lost.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int PostThreadMessageW(uint arg1, uint arg2, uint arg3, int arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krp();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krq(_CWxLibLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krr(_CWxLibLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krs(CWxLibInitializationLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe ushort* WxGetCurrentModuleFilename();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krt();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SpecialName]
	public static extern unsafe fx* kru(fx* arg1, uint arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krv();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krw(_CWxLibLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void krx(CWxLibTerminationLock* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void kry(CWxLibInitializationLock* arg1);

	/// <summary>
	/// The bool argument is passed through to the native routine unchanged; calls here are meant to
	/// balance _WxLibAddRef below, one release for each add.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxLibRelease(bool arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void krz();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxLibAddRef();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksa();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksb();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksc();

	/// <summary>
	/// Must run once before any Enter, TryEnter or Leave on the same structure, and
	/// DeleteCriticalSection must not run while any thread still holds or waits on it.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void InitializeCriticalSection(_RTL_CRITICAL_SECTION* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void DeleteCriticalSection(_RTL_CRITICAL_SECTION* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void ksd(_SYSTEMTIME* arg1, _SYSTEMTIME* arg2, ushort arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int kse(_TIME_ZONE_INFORMATION* arg1, _SYSTEMTIME* arg2, _SYSTEMTIME* arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int ksf(void* arg1, int arg2, void* arg3, uint arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxInitializeWinVersionCompat();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint ksg(_EXCEPTION_RECORD* arg1, Garviria.ExceptionWin32.REGISTRATION* arg2, _CONTEXT* arg3, void* arg4);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksh();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void _WxInstallStructuredExceptionTranslator();

	/// <summary>
	/// Reverses SystemTimeToVariantTime: 1.5 becomes noon on the day after the date's zero point; a
	/// zero result means the double was out of the supported range.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VariantTimeToSystemTime(double arg1, _SYSTEMTIME* arg2);

	/// <summary>
	/// Returns non-zero only when the value is neither infinite nor NaN, so it covers both cases
	/// that _isnan alone would miss.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int _finite(double arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void GetLocalTime(_SYSTEMTIME* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksi();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksj();

	/// <summary>
	/// When releasing, the size must be 0 and the address must be the base that VirtualAlloc
	/// returned; a partial range can only be decommitted, not released.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int VirtualFree(void* arg1, uint arg2, uint arg3);

	/// <summary>
	/// Returns the number of bytes written into the structure, and zero when the address lies
	/// outside the process's address space.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint VirtualQuery(void* arg1, _MEMORY_BASIC_INFORMATION* arg2, uint arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* VirtualAlloc(void* arg1, uint arg2, uint arg3, uint arg4);

	/// <summary>
	/// With a third argument of zero, the call creates an empty file under a unique name and the
	/// caller must delete it; with a non-zero value it only builds the name. The output buffer must
	/// hold 260 characters.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetTempFileNameW(ushort* arg1, ushort* arg2, uint arg3, ushort* arg4);

	/// <summary>
	/// Returns a pointer to the calling thread's errno, so reading through it after a C runtime
	/// call such as wcstol shows that thread's error, not another's.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int* _errno();

	/// <summary>
	/// Consumes input from the stream's next-in and available-in fields and writes to the output
	/// fields; a result of 1 means the end of the compressed data was reached, and 0 means progress
	/// was made and another call is needed.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int inflate(z_stream_s* arg1, int arg2);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int inflateEnd(z_stream_s* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* CoTaskMemAlloc(uint arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern int _close(int arg1);

	/// <summary>
	/// The second and third arguments carry the library version text and the size of the stream
	/// structure so the library can reject a mismatched layout; the allocation fields must be set,
	/// null for defaults, before this call, and inflateEnd must follow once decoding ends.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int inflateInit_(z_stream_s* arg1, sbyte* arg2, int arg3);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern void ksk();

	/// <summary>
	/// Returns the invalid handle value of all bits set on failure, not null; a valid handle is
	/// closed with CloseHandle once reads, writes and locks on it are done.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* CreateFileW(ushort* arg1, uint arg2, uint arg3, _SECURITY_ATTRIBUTES* arg4, uint arg5, uint arg6, void* arg7);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int CloseHandle(void* arg1);

	/// <summary>
	/// A non-zero result with zero bytes read means end of file; the fourth argument reports how
	/// many bytes actually arrived, which may be fewer than asked for.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int ReadFile(void* arg1, void* arg2, uint arg3, uint* arg4, _OVERLAPPED* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int WriteFile(void* arg1, void* arg2, uint arg3, uint* arg4, _OVERLAPPED* arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int FlushFileBuffers(void* arg1);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int SetEndOfFile(void* arg1);

	/// <summary>
	/// The high 32 bits of the offset go through the third argument; since 0xFFFFFFFF is also a
	/// valid low half, that result is only a failure when GetLastError is non-zero afterwards.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint SetFilePointer(void* arg1, int arg2, int* arg3, uint arg4);

	/// <summary>
	/// The offset and the length are each split into low and high 32-bit halves; UnlockFile must
	/// name exactly the same region, since a locked range cannot be unlocked in pieces.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int LockFile(void* arg1, uint arg2, uint arg3, uint arg4, uint arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int UnlockFile(void* arg1, uint arg2, uint arg3, uint arg4, uint arg5);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int GetFileInformationByHandle(void* arg1, _BY_HANDLE_FILE_INFORMATION* arg2);

	/// <summary>
	/// Returns the low 32 bits and writes the high bits through the second argument: a file of 5
	/// GiB returns 0x40000000 with 1 as the high part.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe uint GetFileSize(void* arg1, uint* arg2);

	/// <summary>
	/// The source process and target process arguments are commonly the value from
	/// GetCurrentProcess below; the new handle written to the fourth argument must be closed on its
	/// own with CloseHandle.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe int DuplicateHandle(void* arg1, void* arg2, void* arg3, void** arg4, uint arg5, int arg6, uint arg7);

	/// <summary>
	/// Returns a pseudo-handle that always refers to the calling process; it needs no CloseHandle
	/// and is only meaningful inside this process.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	public static extern unsafe void* GetCurrentProcess();
}
