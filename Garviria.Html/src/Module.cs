/*
 * Native-facing layer for an embedded web browser control. It declares the platform and runtime
 * entry points the control uses, builds and frees BSTR and VARIANT values, and supplies static
 * bodies for the COM interface methods of CControlSite, CEventSink, CProtocol and
 * CComStreamOnManagedStream. Each native object keeps its managed partners in GCHandle slots,
 * stored as 32-bit ints at fixed byte offsets. Get* helpers rebuild a handle from such an int and
 * cast its Target, while SetHandler and Initialize reuse an already allocated handle by assigning
 * Target. Callbacks that reach managed code catch exceptions and hand back an HRESULT from
 * Marshal.GetHRForException; many others return a fixed code without doing anything.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using Garviria.Html;
using Tx;
internal partial class Module
{
	/// <summary>
	/// Every extern here uses PreserveSig and MethodImplOptions.Unmanaged, so each call goes
	/// straight to native code and any HRESULT or BOOL comes back as a plain int rather than as an
	/// exception. SuppressUnmanagedCodeSecurity skips the per-call security stack walk.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int GetObject(void* handle, uint size, void* buffer);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public static extern void SysFreeString(uint bstr);

	/// <summary>
	/// Takes a raw pointer, so the target int must stay at a fixed address for the whole call, for
	/// example inside native memory or a pinned buffer.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int InterlockedExchange(int* target, int value);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public static extern uint GetLastError();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CompareMemory(void* first, void* second, uint count);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern ushort* SysAllocString(ushort* text);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void OutputDebugString(ushort* message);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void VariantInit(tagVARIANT* variant);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int VariantClear(tagVARIANT* variant);

	/// <summary>
	/// The Interlocked* declarations return the resulting value, which Release and Terminate below
	/// rely on for reference counts held in native object fields.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int InterlockedDecrement(int* addend);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int InterlockedIncrement(int* addend);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void OperatorDelete(void* pointer);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int GetClientRect(HWND__* window, tagRECT* rect);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CopyRect(tagRECT* destination, tagRECT* source);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int IsChild(HWND__* parent, HWND__* window);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern HWND__* GetFocus();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int IsRectEmpty(tagRECT* rect);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void* OperatorNew(uint size);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CoDisconnectObject(IUnknown* unknown, int reserved);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CoCreateInstance(_GUID* classId, IUnknown* outer, uint context, _GUID* interfaceId, void** result);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int SetRect(tagRECT* rect, int left, int top, int right, int bottom);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int ReleaseDC(HWND__* window, HDC__* deviceContext);

	/// <summary>
	/// The three Cxx* declarations that follow, with CxxQueryExceptionSize and CxxExceptionFilter,
	/// work together around native exception objects: register, detect rethrow, then unregister
	/// with the result.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void CxxUnregisterExceptionObject(void* exceptionObject, int result);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CxxRegisterExceptionObject(void* exceptionPointers, void* storage);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CxxDetectRethrow(void* exceptionPointers);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern HBITMAP__* CreateDIBitmap(HDC__* deviceContext, tagBITMAPINFOHEADER* header, uint init, void* bits, tagBITMAPINFO* info, uint usage);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern HDC__* GetDC(HWND__* window);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public static extern int CxxQueryExceptionSize();

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int DeleteObject(void* handle);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CxxExceptionFilter(void* exceptionPointers, void* type, int adjectives, void* handler);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int GetDIBits(HDC__* deviceContext, HBITMAP__* bitmap, uint startScan, uint scanLines, void* bits, tagBITMAPINFO* info, uint usage);

	/// <summary>
	/// Both FILETIME arguments are passed by value, unlike the pointer arguments around them.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint CommitUrlCacheEntry(ushort* url, ushort* localFileName, _FILETIME expireTime, _FILETIME lastModifiedTime, uint entryType, ushort* header, uint headerSize, ushort* fileExtension, ushort* originalUrl);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint CreateUrlCacheEntry(ushort* url, uint expectedSize, ushort* fileExtension, ushort* fileName, uint reserved);

	/// <summary>
	/// The size argument is in/out: the caller passes its buffer size and reads back the size the
	/// call reports.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint GetUrlCacheEntryInfo(ushort* url, _INTERNET_CACHE_ENTRY_INFOW* entryInfo, uint* entryInfoSize);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint HttpAddRequestHeaders(void* request, ushort* headers, uint headersLength, uint modifiers);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint HttpOpenRequest(void** request, void* connection, ushort* verb, ushort* objectName, ushort* version, ushort* referrer, ushort** acceptTypes, uint flags, uint context);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint HttpQueryInfo(void* request, uint infoLevel, void* buffer, uint* bufferLength, uint* index);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint HttpSendRequest(void* request, ushort* headers, uint headersLength, void* optional, uint optionalLength);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetCloseHandle(void* handle);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetConnect(void** connection, void* session, ushort* serverName, ushort serverPort, ushort* userName, ushort* password, uint service, uint flags, uint context);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetOpen(void** session, ushort* agent, uint accessType, ushort* proxy, ushort* proxyBypass, uint flags);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetQueryOption(void* handle, uint option, void* buffer, uint* bufferLength);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetReadFile(void* file, void* buffer, uint bytesToRead, uint* bytesRead);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetSetOption(void* handle, uint option, void* buffer, uint bufferLength);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetGetCookie(ushort* url, ushort* cookieName, ushort* cookieData, uint* size);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint InternetSetCookie(ushort* url, ushort* cookieName, ushort* cookieData);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern HINSTANCE__* LoadLibrary(ushort* fileName);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern uint FormatMessage(uint flags, void* source, uint messageId, uint languageId, ushort* buffer, uint size, sbyte** arguments);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int QueryNameEx(uint format, sbyte* buffer, uint* size);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int QueryValue(uint* value, uint option);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CopyMemoryChecked(void* destination, uint destinationSize, void* source, uint count);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern ushort* FindString(ushort* text, ushort* search);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int SystemTimeToFileTime(_SYSTEMTIME* systemTime, _FILETIME* fileTime);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int QueryUrlString(ushort* first, ushort* second, ushort* buffer, uint* bufferLength);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void FreeMemory(void* pointer);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int FindMimeFromData(IBindCtx* bindContext, ushort* url, void* buffer, uint size, ushort* proposedMime, uint mimeFlags, ushort** mimeOut, uint reserved);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern void ReleaseBindInfo(_tagBINDINFO* bindInfo);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CoInternetCompareUrl(ushort* first, ushort* second, uint flags);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int CoInternetGetSession(uint mode, IInternetSession** session, uint reserved);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int SafeArrayLock(tagSAFEARRAY* array);

	[SuppressUnmanagedCodeSecurity]
	[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.Unmanaged)]
	public unsafe static extern int SafeArrayUnlock(tagSAFEARRAY* array);

	/// <summary>
	/// Throws only for negative HRESULTs, the failure range. Any other value comes back unchanged,
	/// so a success code such as 1 passes through to the caller.
	/// </summary>
	public static int CheckHResult(int result)
	{
		if (result < 0)
		{
			Marshal.ThrowExceptionForHR(result);
		}
		return result;
	}

	/// <summary>
	/// Allocates a BSTR copy of text with Marshal.StringToBSTR and writes its pointer into the
	/// first field of bstr. The same bstr pointer is returned so the call can be used inline. The
	/// string is held until DestroyBstr frees it.
	/// </summary>
	[SpecialName]
	public unsafe static CBstr* ConstructBstr(CBstr* bstr, string text)
	{
		System.IntPtr pointer = Marshal.StringToBSTR(text);
		*(void**)bstr = pointer.ToPointer();
		return bstr;
	}

	public unsafe static void DestroyBstr(CBstr* bstr)
	{
		uint value;
		// Only the first 32 bits of the slot are read. A zero value means no string is held, so
		// nothing is freed.
		value = (uint)(*(int*)bstr);
		if (value != 0)
		{
			SysFreeString(value);
		}
	}

	/// <summary>
	/// Returns the stored pointer itself, not a copy. It stays valid only until DestroyBstr frees
	/// the string.
	/// </summary>
	public unsafe static ushort* GetBstr(CBstr* bstr)
	{
		return *(ushort**)bstr;
	}

	[SpecialName]
	public unsafe static CVariant* ConstructVariant(CVariant* variant)
	{
		// VariantInit puts the memory into a valid empty state, so a later DestroyVariant can call
		// VariantClear on it safely even if nothing else is stored.
		VariantInit((tagVARIANT*)variant);
		return variant;
	}

	[SpecialName]
	public unsafe static CVariant* ConstructVariant(CVariant* variant, object value)
	{
		// The variant is initialised first so that GetNativeVariantForObject writes into
		// well-formed memory. The converted value is owned by the variant until DestroyVariant
		// clears it.
		VariantInit((tagVARIANT*)variant);
		nint pointer;
		pointer = default(nint);
		pointer = new System.IntPtr((void*)variant);
		Marshal.GetNativeVariantForObject(value, pointer);
		return variant;
	}

	/// <summary>
	/// Writes the type tag into the first short and the payload at byte offset 8 without calling
	/// VariantInit, so no earlier content is released. The width stored follows the tag. Example:
	/// type 16 with value 300 stores (sbyte)300, which is 44. Any type not listed, such as 5, falls
	/// to the default and is stored as tag 3 with the full int.
	/// </summary>
	[SpecialName]
	public unsafe static CVariant* ConstructVariant(CVariant* variant, int value, ushort type)
	{
		int variantType = type;
		switch (variantType)
		{
		// Tag 2 keeps only the low 16 bits of value: 70000 becomes 4464.
		case 2:
			*(short*)variant = 2;
			*(short*)((nint)variant + 8) = (short)value;
			break;
		case 16:
			*(short*)variant = 16;
			*(sbyte*)((nint)variant + 8) = (sbyte)value;
			break;
		case 22:
			*(short*)variant = 22;
			*(int*)((nint)variant + 8) = value;
			break;
		// Unknown types are not rejected; they silently become tag 3 with the whole int.
		default:
			*(short*)variant = 3;
			*(int*)((nint)variant + 8) = value;
			break;
		}
		return variant;
	}

	public unsafe static void DestroyVariant(CVariant* variant)
	{
		// Releases whatever the variant owns, such as a BSTR or interface set by
		// ConstructVariant(object). The memory itself is not freed here.
		VariantClear((tagVARIANT*)variant);
	}

	/// <summary>
	/// Converts the native variant back into a managed object. The variant is left untouched and
	/// still owns its contents, so DestroyVariant is still needed afterwards.
	/// </summary>
	public unsafe static object ToObject(CVariant* variant)
	{
		nint pointer;
		pointer = default(nint);
		pointer = new System.IntPtr((void*)variant);
		return Marshal.GetObjectForNativeVariant(pointer);
	}

	/// <summary>
	/// The reference count lives at byte offset 4 of the object root. The new count after the
	/// decrement is returned as uint. Example: a count of 1 returns 0, and a count already at 0
	/// returns 4294967295 because -1 is cast to uint.
	/// </summary>
	public unsafe static uint Release(CComObjectRoot* root)
	{
		return (uint)InterlockedDecrement((int*)((nint)root + 4));
	}

	/// <summary>
	/// Reports success without saving anything.
	/// </summary>
	public unsafe static int SaveObject(CControlSite* site)
	{
		return 0;
	}

	/// <summary>
	/// Returns a fixed negative code and leaves moniker unwritten, so callers must not read it
	/// afterwards. The other one-line callbacks that return -2147467263 behave the same way.
	/// </summary>
	public unsafe static int GetMoniker(CControlSite* site, uint assign, uint whichMoniker, IMoniker** moniker)
	{
		return -2147467263;
	}

	public unsafe static int GetContainer(CControlSite* site, IOleContainer** container)
	{
		return -2147467263;
	}

	/// <summary>
	/// Succeeds without doing anything; the site does not scroll or reveal itself.
	/// </summary>
	public unsafe static int ShowObject(CControlSite* site)
	{
		return 0;
	}

	public unsafe static int OnShowWindow(CControlSite* site, int show)
	{
		return -2147467263;
	}

	public unsafe static int RequestNewObjectLayout(CControlSite* site)
	{
		return -2147467263;
	}

	/// <summary>
	/// Copies the 32-bit window value stored at byte offset 28 of the site into the caller's slot.
	/// It returns 0 even when that stored value is zero.
	/// </summary>
	public unsafe static int GetWindow(CControlSite* site, HWND__** window)
	{
		*(int*)window = *(int*)((nint)site + 28);
		return 0;
	}

	public unsafe static int ContextSensitiveHelp(CControlSite* site, int enterMode)
	{
		return -2147467263;
	}

	/// <summary>
	/// Always allows in-place activation.
	/// </summary>
	public unsafe static int CanInPlaceActivate(CControlSite* site)
	{
		return 0;
	}

	/// <summary>
	/// Sets the in-place-active byte at offset 72. OnInPlaceDeactivate writes 0 to the same byte,
	/// so it tracks the latest activate or deactivate call.
	/// </summary>
	public unsafe static int OnInPlaceActivate(CControlSite* site)
	{
		*(sbyte*)((nint)site + 72) = 1;
		return 0;
	}

	/// <summary>
	/// Sets the UI-active byte at offset 73. OnUIDeactivate clears it; the undoable argument there
	/// has no effect.
	/// </summary>
	public unsafe static int OnUIActivate(CControlSite* site)
	{
		*(sbyte*)((nint)site + 73) = 1;
		return 0;
	}

	public unsafe static int Scroll(CControlSite* site, tagSIZE scrollExtent)
	{
		return -2147467263;
	}

	public unsafe static int OnUIDeactivate(CControlSite* site, int undoable)
	{
		*(sbyte*)((nint)site + 73) = 0;
		return 0;
	}

	public unsafe static int OnInPlaceDeactivate(CControlSite* site)
	{
		*(sbyte*)((nint)site + 72) = 0;
		return 0;
	}

	public unsafe static int DiscardUndoState(CControlSite* site)
	{
		return 0;
	}

	/// <summary>
	/// gj receives the site pointer moved back 12 bytes, not the pointer this callback was given.
	/// Any managed exception it throws is turned into an HRESULT instead of escaping into the
	/// native caller.
	/// </summary>
	public unsafe static int DeactivateAndUndo(CControlSite* site)
	{
		int result;
		try
		{
			gj((CControlSite*)((nint)site - 12));
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int OnControlInfoChanged(CControlSite* site)
	{
		return -2147467263;
	}

	public unsafe static int LockInPlaceActive(CControlSite* site, int lockActive)
	{
		return -2147467263;
	}

	public unsafe static int GetExtendedControl(CControlSite* site, IDispatch** control)
	{
		return -2147467263;
	}

	public unsafe static int TransformCoords(CControlSite* site, _POINTL* himetric, tagPOINTF* container, uint flags)
	{
		return -2147467263;
	}

	public unsafe static int TranslateAccelerator(CControlSite* site, tagMSG* message, uint modifiers)
	{
		return -2147467263;
	}

	/// <summary>
	/// Focus changes are accepted and ignored.
	/// </summary>
	public unsafe static int OnFocus(CControlSite* site, int gotFocus)
	{
		return 0;
	}

	public unsafe static int ShowPropertyFrame(CControlSite* site)
	{
		return -2147467263;
	}

	public unsafe static int GetTypeInfoCount(CControlSite* site, uint* count)
	{
		return -2147467263;
	}

	public unsafe static int GetTypeInfo(CControlSite* site, uint index, uint locale, ITypeInfo** typeInfo)
	{
		return -2147467263;
	}

	public unsafe static int GetIDsOfNames(CControlSite* site, _GUID* interfaceId, ushort** names, uint nameCount, uint locale, int* dispIds)
	{
		return -2147467263;
	}

	/// <summary>
	/// Answers only two dispatch IDs; every other ID returns -2147352573 with result untouched.
	/// Neither branch calls VariantInit or VariantClear on result before writing its tag at offset
	/// 0 and its value at offset 8.
	/// </summary>
	public unsafe static int Invoke(CControlSite* site, int dispId, _GUID* interfaceId, uint locale, ushort flags, tagDISPPARAMS* parameters, tagVARIANT* result, tagEXCEPINFO* exceptionInfo, uint* argumentError)
	{
		if (dispId != -5512)
		{
			if (dispId != -709)
			{
				return -2147352573;
			}
			*(short*)result = 11;
			nint boolValue = (nint)result + 8;
			int userMode = -1;
			if (*(byte*)((nint)site + 80) == 0)
			{
				userMode = ~userMode;
			}
			*(short*)boolValue = (short)userMode;
			return 0;
		}
		*(short*)result = 3;
		*(int*)((nint)result + 8) = *(int*)((nint)site + 76);
		return 0;
	}

	/// <summary>
	/// Byte offset 20 of the site holds the BrowserHostRoot whose first field is the GCHandle to
	/// the managed IBrowserHost. Every host callback below reaches managed code through GetHost on
	/// that address.
	/// </summary>
	public unsafe static int ShowContextMenu(CControlSite* site, uint menuId, tagPOINT* point, IUnknown* commandTarget, IDispatch* element)
	{
		int result;
		try
		{
			int handled;
			// The host's bool is inverted into the return value: true gives 0 and false gives 1.
			// Exceptions become an HRESULT instead.
			if (!GetHost((BrowserHostRoot*)((nint)site + 20))._ShowContextMenu(menuId, point, commandTarget, element))
			{
				handled = 1;
			}
			else
			{
				handled = 0;
			}
			result = handled;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int GetHostInfo(CControlSite* site, _DOCHOSTUIINFO* info)
	{
		int result;
		try
		{
			// Passes the native info pointer straight to the host, which fills it in place.
			// Success is 0 unless the host throws.
			GetHost((BrowserHostRoot*)((nint)site + 20))._GetHostInfo(info);
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int ShowUI(CControlSite* site, uint id, IOleInPlaceActiveObject* activeObject, IOleCommandTarget* commandTarget, IOleInPlaceFrame* frame, IOleInPlaceUIWindow* document)
	{
		int result;
		try
		{
			int handled;
			// Same mapping as ShowContextMenu: the host returning true yields 0, and false yields
			// 1.
			if (!GetHost((BrowserHostRoot*)((nint)site + 20))._ShowUI(id, activeObject, commandTarget, frame, document))
			{
				handled = 1;
			}
			else
			{
				handled = 0;
			}
			result = handled;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int HideUI(CControlSite* site)
	{
		int result;
		try
		{
			// HideUI, UpdateUI, EnableModeless and both activation callbacks forward to the host
			// and return 0 unless it throws.
			GetHost((BrowserHostRoot*)((nint)site + 20))._HideUI();
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int UpdateUI(CControlSite* site)
	{
		int result;
		try
		{
			GetHost((BrowserHostRoot*)((nint)site + 20))._UpdateUI();
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int EnableModeless(CControlSite* site, int enable)
	{
		int result;
		try
		{
			GetHost((BrowserHostRoot*)((nint)site + 20))._EnableModeless(enable);
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int OnDocWindowActivate(CControlSite* site, int activate)
	{
		int result;
		try
		{
			GetHost((BrowserHostRoot*)((nint)site + 20))._OnDocWindowActivate(activate);
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int OnFrameWindowActivate(CControlSite* site, int activate)
	{
		int result;
		try
		{
			GetHost((BrowserHostRoot*)((nint)site + 20))._OnFrameWindowActivate(activate);
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int ResizeBorder(CControlSite* site, tagRECT* border, IOleInPlaceUIWindow* window, int frameWindow)
	{
		int result;
		try
		{
			// The border rectangle and window pointer are forwarded unchanged; the host may read
			// or change them.
			GetHost((BrowserHostRoot*)((nint)site + 20))._ResizeBorder(border, window, frameWindow);
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int TranslateAccelerator(CControlSite* site, tagMSG* message, _GUID* group, uint commandId)
	{
		int result;
		try
		{
			int handled;
			// True from the host means 0 and false means 1, so a message the host did not take is
			// reported with 1.
			if (!GetHost((BrowserHostRoot*)((nint)site + 20))._TranslateAccelerator(message, group, commandId))
			{
				handled = 1;
			}
			else
			{
				handled = 0;
			}
			result = handled;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	/// <summary>
	/// A non-null path is copied with Marshal.StringToCoTaskMemAuto into COM task memory. It is not
	/// freed here, so it stays with whoever receives keyPath. A null path writes a zero pointer and
	/// returns 1, so the out slot is never left with an old value.
	/// </summary>
	public unsafe static int GetOptionKeyPath(CControlSite* site, ushort** keyPath, uint reserved)
	{
		int result;
		try
		{
			string path = GetHost((BrowserHostRoot*)((nint)site + 20))._GetOptionKeyPath();
			if (path != null)
			{
				nint allocated = Marshal.StringToCoTaskMemAuto(path);
				System.IntPtr pointer = allocated;
				*(void**)keyPath = pointer.ToPointer();
				result = 0;
			}
			else
			{
				*(int*)keyPath = 0;
				result = 1;
			}
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int GetDropTarget(CControlSite* site, IDropTarget* dropTarget, IDropTarget** replacement)
	{
		int result;
		try
		{
			// The host returns the replacement interface pointer as an int. It is written out as
			// is, and the result reports whether it was zero. Example: host returns 0, so
			// *replacement becomes 0 and the result is 1. Any nonzero value gives a result of 0.
			int target = GetHost((BrowserHostRoot*)((nint)site + 20))._GetDropTarget(dropTarget);
			*(int*)replacement = target;
			int status;
			if (target == 0)
			{
				status = 1;
			}
			else
			{
				status = 0;
			}
			result = status;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int GetExternal(CControlSite* site, IDispatch** external)
	{
		int result;
		try
		{
			// Same pattern as GetDropTarget: the dispatch pointer from the host is stored whether
			// zero or not. A zero pointer returns 1; otherwise the result is 0.
			int dispatch = GetHost((BrowserHostRoot*)((nint)site + 20))._GetExternal();
			*(int*)external = dispatch;
			int status;
			if (dispatch == 0)
			{
				status = 1;
			}
			else
			{
				status = 0;
			}
			result = status;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int TranslateUrl(CControlSite* site, uint translate, ushort* url, ushort** translatedUrl)
	{
		int result;
		try
		{
			// The URL is handed to the host as a raw pointer. A non-null translation is copied
			// into COM task memory for the caller to own, and the result is 0. Null writes a zero
			// pointer and returns 1, meaning no translation was made.
			string translated = GetHost((BrowserHostRoot*)((nint)site + 20))._TranslateUrl(url);
			if (translated != null)
			{
				nint allocated = Marshal.StringToCoTaskMemAuto(translated);
				System.IntPtr pointer = allocated;
				*(void**)translatedUrl = pointer.ToPointer();
				result = 0;
			}
			else
			{
				*(int*)translatedUrl = 0;
				result = 1;
			}
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	public unsafe static int FilterDataObject(CControlSite* site, IDataObject* dataObject, IDataObject** replacement)
	{
		int result;
		try
		{
			// A zero pointer from the host is still written to replacement and reported with 1. A
			// nonzero pointer is reported with 0.
			int filtered = GetHost((BrowserHostRoot*)((nint)site + 20))._FilterDataObject(dataObject);
			*(int*)replacement = filtered;
			int status;
			if (filtered == 0)
			{
				status = 1;
			}
			else
			{
				status = 0;
			}
			result = status;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	/// <summary>
	/// Security-manager calls that this site does not handle return the fixed code -2146697199 and
	/// leave their out parameters unwritten.
	/// </summary>
	public unsafe static int SetSecuritySite(CControlSite* site, IInternetSecurityMgrSite* securitySite)
	{
		return -2146697199;
	}

	public unsafe static int GetSecuritySite(CControlSite* site, IInternetSecurityMgrSite** securitySite)
	{
		return -2146697199;
	}

	/// <summary>
	/// Every URL is mapped to zone 2, whatever url and flags hold, and the call reports success.
	/// </summary>
	public unsafe static int MapUrlToZone(CControlSite* site, ushort* url, uint* zone, uint flags)
	{
		*(int*)zone = 2;
		return 0;
	}

	public unsafe static int GetSecurityId(CControlSite* site, ushort* url, byte* securityId, uint* securityIdSize, uint reserved)
	{
		return -2146697199;
	}

	/// <summary>
	/// Only a 4-byte policy buffer is written, and only for action 4610 or 8705, where the policy
	/// is set to 0 and 0 is returned. Any other action, or any other buffer size, returns
	/// -2146697199 without writing. Example: action 4610 with a policySize of 8 is not handled.
	/// </summary>
	public unsafe static int ProcessUrlAction(CControlSite* site, ushort* url, uint action, byte* policy, uint policySize, byte* context, uint contextSize, uint flags, uint reserved)
	{
		if (policySize == 4)
		{
			if (action == 4610)
			{
				*(int*)policy = 0;
				return 0;
			}
			if (action == 8705)
			{
				*(int*)policy = 0;
				return 0;
			}
		}
		return -2146697199;
	}

	public unsafe static int QueryCustomPolicy(CControlSite* site, ushort* url, _GUID* key, byte** policy, uint* policySize, byte* context, uint contextSize, uint reserved)
	{
		return -2146697199;
	}

	public unsafe static int SetZoneMapping(CControlSite* site, uint zone, ushort* pattern, uint flags)
	{
		return -2146697199;
	}

	public unsafe static int GetZoneMappings(CControlSite* site, uint zone, IEnumString** mappings, uint flags)
	{
		return -2146697199;
	}

	/// <summary>
	/// Returns -2147221244 for every command group, a different code from the stubs above. The
	/// command array and text are left unfilled.
	/// </summary>
	public unsafe static int QueryStatus(CControlSite* site, _GUID* group, uint commandCount, _tagOLECMD* commands, _tagOLECMDTEXT* commandText)
	{
		return -2147221244;
	}

	/// <summary>
	/// Reads the interface pointer stored at byte offset 64 of the site. No AddRef is done here, so
	/// the caller receives the stored reference and does not own one.
	/// </summary>
	public unsafe static IWebBrowser2* GetWebBrowser(CControlSite* site)
	{
		return *(IWebBrowser2**)((nint)site + 64);
	}

	/// <summary>
	/// Frees the GCHandle held in the first field of root and zeroes that field. GetHost on the
	/// same root must not be called after this, since the slot no longer holds a handle.
	/// </summary>
	public unsafe static void FreeHost(BrowserHostRoot* root)
	{
		System.Runtime.InteropServices.GCHandle handle;
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		System.Runtime.InteropServices.GCHandle target = handle;
		target.Free();
		*(int*)root = 0;
	}

	/// <summary>
	/// Rebuilds the GCHandle from the first 32-bit field and casts its target to IBrowserHost. A
	/// target of another type makes the cast throw, and in a callback that exception becomes the
	/// returned HRESULT.
	/// </summary>
	public unsafe static IBrowserHost GetHost(BrowserHostRoot* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (IBrowserHost)handle.Target;
	}

	/// <summary>
	/// The event sink exposes no type information. These three calls return a fixed negative code
	/// with their out parameters untouched.
	/// </summary>
	public unsafe static int GetTypeInfoCount(CEventSink* sink, uint* count)
	{
		return -2147467263;
	}

	public unsafe static int GetTypeInfo(CEventSink* sink, uint index, uint locale, ITypeInfo** typeInfo)
	{
		return -2147467263;
	}

	public unsafe static int GetIDsOfNames(CEventSink* sink, _GUID* interfaceId, ushort** names, uint nameCount, uint locale, int* dispIds)
	{
		return -2147467263;
	}

	/// <summary>
	/// Reuses the handle already stored at byte offset 12 of the sink and only swaps its target.
	/// The handle must therefore be allocated before this is called; the old target simply stops
	/// being referenced.
	/// </summary>
	public unsafe static void SetHandler(CEventSink* sink, IBrowserEvents handler)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)((nint)sink + 12));
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		handle.Target = handler;
	}

	/// <summary>
	/// Same read as GetHost: the first field of root is turned back into a GCHandle and its target
	/// is cast to IBrowserEvents.
	/// </summary>
	public unsafe static IBrowserEvents GetHandler(BrowserEventsRoot* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (IBrowserEvents)handle.Target;
	}

	/// <summary>
	/// Protocol data passed to Continue is accepted and ignored.
	/// </summary>
	public unsafe static int Continue(CProtocol* protocol, _tagPROTOCOLDATA* data)
	{
		return 0;
	}

	public unsafe static int Abort(CProtocol* protocol, int reason, uint options)
	{
		int result;
		try
		{
			// The protocol's handler slot is at byte offset 8. The abort reason goes to the
			// handler's __n5feceb66ffc86f38d952786c method, and the options are not used.
			GetHandler((ProtocolHandlerRoot*)((nint)protocol + 8)).__n5feceb66ffc86f38d952786c(reason);
			result = 0;
		}
		catch (System.Exception exception)
		{
			result = Marshal.GetHRForException(exception);
		}
		return result;
	}

	/// <summary>
	/// Suspend and Resume are not handled and return a fixed negative code.
	/// </summary>
	public unsafe static int Suspend(CProtocol* protocol)
	{
		return -2147467263;
	}

	public unsafe static int Resume(CProtocol* protocol)
	{
		return -2147467263;
	}

	/// <summary>
	/// Returns -2147467259, a different code from the neighbouring stubs, and never writes
	/// newPosition.
	/// </summary>
	public unsafe static int Seek(CProtocol* protocol, _LARGE_INTEGER move, uint origin, _ULARGE_INTEGER* newPosition)
	{
		return -2147467259;
	}

	/// <summary>
	/// Decrements the count at byte offset 12 of the protocol and ignores the new value. The
	/// options are not read, and the call always reports success.
	/// </summary>
	public unsafe static int Terminate(CProtocol* protocol, uint options)
	{
		InterlockedDecrement((int*)((nint)protocol + 12));
		return 0;
	}

	/// <summary>
	/// URL parsing, combining, comparing and querying are not provided by this protocol. Each
	/// returns -2146697199 and writes nothing to its buffers or length outputs.
	/// </summary>
	public unsafe static int ParseUrl(CProtocol* protocol, ushort* url, int parseAction, uint flags, ushort* result, uint resultLength, uint* resultLengthWritten, uint reserved)
	{
		return -2146697199;
	}

	public unsafe static int CombineUrl(CProtocol* protocol, ushort* baseUrl, ushort* relativeUrl, uint flags, ushort* result, uint resultLength, uint* resultLengthWritten, uint reserved)
	{
		return -2146697199;
	}

	public unsafe static int CompareUrl(CProtocol* protocol, ushort* firstUrl, ushort* secondUrl, uint flags)
	{
		return -2146697199;
	}

	public unsafe static int QueryInfo(CProtocol* protocol, ushort* url, int queryOption, uint flags, void* buffer, uint bufferSize, uint* bufferSizeWritten, uint reserved)
	{
		return -2146697199;
	}

	/// <summary>
	/// Retargets the existing GCHandle at offset 16 to the new handler, then zeroes the int at
	/// offset 20. This runs on every call, including when the handler is unchanged.
	/// </summary>
	public unsafe static void SetHandler(CProtocol* protocol, IProtocolHandler handler)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)((nint)protocol + 16));
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		handle.Target = handler;
		*(int*)((nint)protocol + 20) = 0;
	}

	/// <summary>
	/// Reads the GCHandle from the first 32-bit field of root and casts its target to
	/// IProtocolHandler; Abort uses this through the protocol's offset 8.
	/// </summary>
	public unsafe static IProtocolHandler GetHandler(ProtocolHandlerRoot* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (IProtocolHandler)handle.Target;
	}

	/// <summary>
	/// Ignores lockServer and returns 0 whether locking or unlocking.
	/// </summary>
	public unsafe static int LockServer(z* factory, int lockServer)
	{
		return 0;
	}

	/// <summary>
	/// Reads the GCHandle from the first 32-bit field of root and casts its target to
	/// IProtocolFactory.
	/// </summary>
	public unsafe static IProtocolFactory GetProtocolFactory(aa* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (IProtocolFactory)handle.Target;
	}

	/// <summary>
	/// CopyTo, Commit, Revert, both region locks and Clone are not handled for this stream. Each
	/// returns the same fixed negative code with its out parameters untouched.
	/// </summary>
	public unsafe static int CopyTo(CComStreamOnManagedStream* stream, IStream* target, _ULARGE_INTEGER count, _ULARGE_INTEGER* bytesRead, _ULARGE_INTEGER* bytesWritten)
	{
		return -2147467263;
	}

	public unsafe static int Commit(CComStreamOnManagedStream* stream, uint flags)
	{
		return -2147467263;
	}

	public unsafe static int Revert(CComStreamOnManagedStream* stream)
	{
		return -2147467263;
	}

	public unsafe static int LockRegion(CComStreamOnManagedStream* stream, _ULARGE_INTEGER offset, _ULARGE_INTEGER count, uint lockType)
	{
		return -2147467263;
	}

	public unsafe static int UnlockRegion(CComStreamOnManagedStream* stream, _ULARGE_INTEGER offset, _ULARGE_INTEGER count, uint lockType)
	{
		return -2147467263;
	}

	public unsafe static int Clone(CComStreamOnManagedStream* stream, IStream** clone)
	{
		return -2147467263;
	}

	public unsafe static void Initialize(CComStreamOnManagedStream* stream, System.IO.Stream source)
	{
		// Each call makes a fresh 4096-byte buffer and replaces whatever the handle at offset 12
		// held before.
		byte[] buffer = new byte[4096];
		buffer.Initialize();
		nint streamValue, bufferValue;
		bufferValue = default(nint);
		// The handles at offsets 12 and 16 are not allocated here, only retargeted. Both must
		// already exist when Initialize runs: offset 12 receives the buffer and offset 16 receives
		// the source stream.
		bufferValue = new System.IntPtr(*(int*)((nint)stream + 12));
		System.Runtime.InteropServices.GCHandle streamHandle;
		System.Runtime.InteropServices.GCHandle bufferHandle = (System.Runtime.InteropServices.GCHandle)bufferValue;
		bufferHandle.Target = buffer;
		streamValue = default(nint);
		streamValue = new System.IntPtr(*(int*)((nint)stream + 16));
		streamHandle = (System.Runtime.InteropServices.GCHandle)streamValue;
		streamHandle.Target = source;
	}

	/// <summary>
	/// Frees the handle in the first field and zeroes it. After this, GetBuffer and GetBufferValue
	/// on the same root have no handle to read.
	/// </summary>
	public unsafe static void FreeBuffer(al* root)
	{
		System.Runtime.InteropServices.GCHandle handle;
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		System.Runtime.InteropServices.GCHandle target = handle;
		target.Free();
		*(int*)root = 0;
	}

	/// <summary>
	/// Returns the array itself, not a copy, so writes to it are seen by every other holder of the
	/// same handle.
	/// </summary>
	public unsafe static byte[] GetBuffer(al* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (byte[])handle.Target;
	}

	/// <summary>
	/// Reads the same first-field handle as GetBuffer and returns the same array object.
	/// </summary>
	public unsafe static byte[] GetBufferValue(al* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (byte[])handle.Target;
	}

	/// <summary>
	/// Returns the managed stream held by the handle in the first field of root. The stream is
	/// neither opened, closed nor repositioned here.
	/// </summary>
	public unsafe static System.IO.Stream GetStream(am* root)
	{
		nint handleValue;
		handleValue = default(nint);
		handleValue = new System.IntPtr(*(int*)root);
		System.Runtime.InteropServices.GCHandle handle = (System.Runtime.InteropServices.GCHandle)handleValue;
		return (System.IO.Stream)handle.Target;
	}
}
