/*
 * Wraps native MAPI interface pointers in managed classes and runs their calls on one dedicated
 * thread. Module declares Windows, OLE Automation and C runtime imports, plus small helpers that
 * read, free or clear the first 32-bit field of holder structs for BSTRs, restrictions and
 * objects. MapiThread starts a thread named MAPI, and its Invoke hands a delegate and arguments to
 * that thread through shared fields guarded by a mutex, waiting on two auto-reset events and
 * rethrowing any captured exception on the caller. MapiObject and its subclasses keep one
 * interface pointer in m_pIUnknown, cast it to the interface each needs, and forward Invoke to
 * their MapiThread. WxLibrary counts C runtime initializations so only the first start and the
 * last stop reach the runtime, and BinHex converts between bytes and uppercase hex text.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

using Garviria.Data;
using Garviria.Mapi;

// ReSharper disable BuiltInTypeReferenceStyle

internal unsafe partial class Module
{
    /// <summary>
    /// Each import uses ExactSpelling, so the runtime binds to the exact export name and adds no A
    /// or W suffix. SuppressUnmanagedCodeSecurity skips the unmanaged-code permission stack walk on
    /// every call. SetLastError is false throughout, so Marshal.GetLastWin32Error does not report
    /// failures from these calls.
    /// </summary>
    [DllImport("OleAut32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern ushort* SysAllocStringByteLen(sbyte* p0, uint p1);

    /// <summary>
    /// Imports from msvcrt.dll use Cdecl, the C runtime's convention, while the Kernel32 and
    /// OleAut32 imports use Winapi.
    /// </summary>
    [DllImport("msvcrt.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Cdecl, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern int _DllMainCRTStartup(void* p0, uint p1, void* p2);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern void Sleep(uint p0);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern int InterlockedExchange(int* p0, int p1);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern uint GetCurrentThreadId();

    [DllImport("OleAut32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern void SysFreeString(ushort* p0);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern int WideCharToMultiByte(uint p0, uint p1, ushort* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern void* LocalFree(void* p0);

    /// <summary>
    /// The W suffix is written out because ExactSpelling stops the runtime from choosing the wide
    /// entry point itself.
    /// </summary>
    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern uint FormatMessageW(uint p0, void* p1, uint p2, uint p3, ushort* p4, uint p5, sbyte** p6);

    [DllImport("OleAut32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern ushort* SysAllocStringLen(ushort* p0, uint p1);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern int MultiByteToWideChar(uint p0, uint p1, sbyte* p2, int p3, ushort* p4, int p5);

    [DllImport("msvcrt.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Cdecl, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern int memcmp(void* p0, void* p1, uint p2);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern uint jq(ushort* p0, HINSTANCE__** p1);

    /// <summary>
    /// Returns 0 when the object is signaled within the timeout; WaitOne and MapiThread.Invoke both
    /// test for that zero.
    /// </summary>
    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern uint WaitForSingleObject(void* p0, uint p1);

    [DllImport("Kernel32.dll", ExactSpelling = true, BestFitMapping = false, ThrowOnUnmappableChar = true, PreserveSig = true, CallingConvention = CallingConvention.Winapi, SetLastError = false), SuppressUnmanagedCodeSecurity]
    public static extern int FreeLibrary(HINSTANCE__* p0);

    /// <summary>
    /// Treats the holder's first 32-bit field as the BSTR pointer; a zero field means there is no
    /// string, so nothing is freed. The field keeps its old value after the free.
    /// </summary>
    public static void FreeBstr(CMhBstr* holder)
    {
        uint bstr;

        bstr = (uint)*(int*)holder;
        if (bstr != 0)
        {
            SysFreeString((ushort*)bstr);
        }

        return;
    }
    /// <summary>
    /// Copies the sixteen bytes from Guid.ToByteArray, whose first three fields are little-endian
    /// as in the native GUID layout, into the block hp returns for buffer, then hands that block
    /// back as a _GUID pointer.
    /// </summary>
    public static _GUID* AllocGuid(CMhBuffer* buffer, Guid guid)
    {
        _GUID* result;
        byte[] bytes;
        IntPtr target;

        result = (_GUID*)hp(buffer, 0x10);
        bytes = guid.ToByteArray();
        target = default(IntPtr);
        target = new IntPtr((void*)result);
        Marshal.Copy(bytes, 0, target, 0x10);
        return result;
    }
    /// <summary>
    /// Passes the stored pointer to ig and then zeroes the holder, so a second call finds zero and
    /// does nothing.
    /// </summary>
    public static void ReleaseObject(d* holder)
    {
        uint pointer;

        pointer = (uint)*(int*)holder;
        if (pointer != 0)
        {
            ig(pointer);
            *(int*)holder = 0;
        }

        return;
    }
    /// <summary>
    /// Frees any BSTR already in the holder before storing the new one from Marshal.StringToBSTR,
    /// so reassigning does not leave the old string allocated. Returns the same holder so calls can
    /// be chained.
    /// </summary>
    public static CMhBstr* AssignBstr(CMhBstr* holder, string @string)
    {
        uint bstr;
        IntPtr newBstr;

        bstr = (uint)*(int*)holder;
        if (bstr != 0)
        {
            SysFreeString((ushort*)bstr);
        }

        newBstr = Marshal.StringToBSTR(@string);
        *(int*)holder = (int)newBstr;
        return holder;
    }

    /// <summary>
    /// Same rule as FreeBstr for the CMhBstrA holder: a nonzero first field is passed to
    /// SysFreeString.
    /// </summary>
    public static void FreeBstrA(CMhBstrA* holder)
    {
        uint bstr;

        bstr = (uint)*(int*)holder;
        if (bstr != 0)
        {
            SysFreeString((ushort*)bstr);
        }

        return;
    }

    /// <summary>
    /// Zeroes the holder so it starts with no restriction, and returns it for chaining.
    /// </summary>
    public static bi* InitRestrictionHolder(bi* holder)
    {
        *(int*)holder = 0;
        return holder;
    }
    /// <summary>
    /// Returns the stored restriction pointer and clears the holder, so a later GetRestriction or
    /// DetachRestriction yields null and the caller alone holds the pointer.
    /// </summary>
    public static _SRestriction* DetachRestriction(bi* holder)
    {
        int restriction = *(int*)holder;

        *(int*)holder = 0;
        return (_SRestriction*)restriction;
    }
    /// <summary>
    /// Reads the pointer without clearing it, unlike DetachRestriction.
    /// </summary>
    public static _SRestriction* GetRestriction(bi* holder)
    {
        return (_SRestriction*)*(int*)holder;
    }
    /// <summary>
    /// Only a result of 0 from WaitForSingleObject counts as success; a timeout or a failure
    /// returns false. A timeout of -1 becomes 0xFFFFFFFF after the cast, which the native call
    /// treats as an infinite wait.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    public static bool WaitOne(System.Threading.WaitHandle waitHandle, int millisecondsTimeout)
    {
        IntPtr handle = waitHandle.Handle;
        return WaitForSingleObject((void*)handle, (uint)millisecondsTimeout) == 0;
    }
}

namespace Garviria.Mapi
{
    unsafe partial class MapiThread
    {
        /// <summary>
        /// Starts at 1 for the creating owner; Release shuts the thread down when the count reaches
        /// 0.
        /// </summary>
        int fRefCount;

        /// <summary>
        /// Set by Shutdown, which touches no other field.
        /// </summary>
        bool fExitThread;

        /// <summary>
        /// The mutex lets one caller at a time use the single set of fInvoke fields below. Invoke
        /// sets fInvokeBegin once the request fields are filled and waits for fInvokeEnd before
        /// reading fInvokeResult and fInvokeException.
        /// </summary>
        System.Threading.Mutex fInvokeMutex;
        System.Threading.AutoResetEvent fInvokeBegin;
        System.Threading.AutoResetEvent fInvokeEnd;
        Delegate fInvokeDelegate;
        object[] fInvokeArguments;
        object fInvokeResult;
        Exception fInvokeException;

        HINSTANCE__* m_hModuleMapi32;
        bool fMapiInitialized;

        System.Threading.Thread fThread;

        /// <summary>
        /// Appends a fixed troubleshooting hint to the given message after a CRLF.
        /// </summary>
        internal static string FormatMapiInitializationError(string basicMessage)
        {
            return basicMessage + "\r\nMicrosoft Outlook may not be installed or MAPI configuration may be incorrect.\r\nTry 'FixMAPI.exe' or view Microsoft KnowledgeBase articles KB288836 and KB228457";
        }

        /// <summary>
        /// The thread starts inside the constructor, so every sync object is created before Start.
        /// The constructor is private, so instances are made only inside this class.
        /// </summary>
        private MapiThread()
        {
            fRefCount = 1;
            fInvokeMutex = new System.Threading.Mutex();
            fInvokeBegin = new System.Threading.AutoResetEvent(false);
            fInvokeEnd = new System.Threading.AutoResetEvent(false);
            fThread = new System.Threading.Thread(ThreadMain);
            fThread.Name = "MAPI";
            fThread.Start();
        }

        /// <summary>
        /// Release runs this through Invoke when called from another thread, so the flag is written
        /// on the MAPI thread itself.
        /// </summary>
        void Shutdown()
        {
            fExitThread = true;
        }

        internal bool InvokeRequired
        {
            get {
                // True on every thread except the one this instance started.
                return (System.Threading.Thread.CurrentThread != fThread);
            }
        }

        /// <summary>
        /// Calls made on the MAPI thread run directly; otherwise they would wait on a mutex held by
        /// the very caller being served. Other callers wait up to 4 * 60 * 1000 = 240000 ms (four
        /// minutes) for the mutex, publish the delegate and arguments, signal fInvokeBegin and wait
        /// the same time for fInvokeEnd.
        /// </summary>
        internal object Invoke(Delegate @delegate, object[] arguments)
        {
            if (System.Threading.Thread.CurrentThread == fThread)
                return @delegate.DynamicInvoke(arguments);

            Exception exception;
            object result = null;
            exception = null;
            IntPtr hm = fInvokeMutex.Handle;
            if (0 != Module.WaitForSingleObject((void*)hm, 4 * 60 * 1000))
                throw new ApplicationException("Timeout waiting for MapiThread!");
            try
            {
                // Both fields are filled before the Set, so the request is complete when the event
                // fires.
                fInvokeDelegate = @delegate;
                fInvokeArguments = arguments;
                fInvokeBegin.Set();
                if (!Module.WaitOne(fInvokeEnd, 4 * 60 * 1000))
                    throw new ApplicationException("Timeout waiting for MapiThread invocation to end!");

                // Read before the finally block clears the shared fields.
                result = fInvokeResult;
                exception = fInvokeException;
            }
            finally
            {
                // Clearing runs even after a timeout, so the next caller never sees a stale
                // delegate, arguments or result.
                fInvokeDelegate = null;
                fInvokeArguments = null;
                fInvokeResult = null;
                fInvokeException = null;

                fInvokeMutex.ReleaseMutex();
            }

            // The exception captured for the request is rethrown on the calling thread only after
            // the mutex is released, so other callers are not held up by it.
            if (exception != null)
                throw exception;
            return result;
        }
        internal int Release()
        {
            int r;

            // Interlocked.Decrement keeps concurrent releases from losing a count; only the call
            // that takes it from 1 to 0 tears the thread down.
            r = System.Threading.Interlocked.Decrement(ref fRefCount);
            if (r == 0)
            {
                // Cleared first so the static no longer refers to this instance while it shuts
                // down.
                sThreadInstance = null;
                try
                {
                    if (InvokeRequired)
                    {
                        Invoke(new VoidDelegate(Shutdown), null);
                    }
                    else
                    {
                        Shutdown();
                    }
                }
                finally
                {
                    // The thread gets one second to exit after the flag is set; if Join returns
                    // false, Abort is called, and then every field is dropped.
                    if (!fThread.Join(1000))
                        fThread.Abort();

                    fInvokeException = null;
                    fInvokeResult = null;
                    fInvokeArguments = null;
                    fInvokeDelegate = null;
                    fInvokeEnd = null;
                    fInvokeBegin = null;
                    fInvokeMutex = null;

                    fThread = null;
                }
            }
            return r;
        }

        private delegate void VoidDelegate();

        /// <summary>
        /// Static slot for the shared instance; Release sets it to null when the count reaches
        /// zero.
        /// </summary>
        static MapiThread sThreadInstance = null;

		/// <summary>
		/// Static int fields shared by every MapiThread, each starting at zero.
		/// </summary>
		static int ms_pMAPIInitialize = 0;
		static int ms_pMAPIUninitialize = 0;
		static int ms_pMAPILogonEx = 0;
		static int ms_pMAPIAdminProfiles = 0;
		static int ms_pMAPIAllocateBuffer = 0;
		static int ms_pMAPIAllocateMore = 0;
		static int ms_pMAPIFreeBuffer = 0;
		static int ms_pWrapCompressedRTFStream = 0;
		static int ms_pRTFSync = 0;
	};

    public partial class MapiException : System.Runtime.InteropServices.COMException
    {
        /// <summary>
        /// Building this static instance runs WxLibrary.Initialize once for the class, adding one
        /// to its count.
        /// </summary>
        static WxLibrary sm_Library = new WxLibrary();

        /// <summary>
        /// hResult is cast to int for COMException's HRESULT, so 0x80004005 becomes -2147467259;
        /// FormatErrorMessage builds the text from both values.
        /// </summary>
        public MapiException(string message, uint hResult)
            : base(FormatErrorMessage(message, hResult), (int)hResult)
        {
        }
    }

    public unsafe class BinHex
    {
        /// <summary>
        /// A null string writes nothing. pb must have room for ToBinaryLength bytes.
        /// </summary>
        internal static void ToBinary(string hexString, byte* pb)
        {
            if (hexString != null)
            {
                // Odd-length input gets a '0' appended, so "ABC" is read as AB C0 and yields two
                // bytes.
                if ((hexString.Length & 1) != 0)
                    hexString = hexString + '0';

                uint i;
                uint bl = ToBinaryLength(hexString);
                for (i = 0; i < bl; i++)
                {
                    char hi = hexString[(int) i*2];
                    // hi - 7 & 15 binds as (hi - 7) & 15. Characters below 'A' keep their low four
                    // bits, so '0' to '9' give 0 to 9; others lose 7 first, so 'A' (0x41) becomes
                    // 0x3A and masks to 10, and 'a' (0x61) becomes 0x5A, also 10. No character is
                    // rejected; any other input maps to whatever its masked bits give.
                    byte chi = (byte)(hi < 'A' ? hi & 15 : hi - 7 & 15);
                    char lo = hexString[(int)i * 2 + 1];
                    byte clo = (byte)(lo < 'A' ? lo & 15 : lo - 7 & 15);

                    *(pb + i) = (byte)((chi << 4) + clo);
                }
            }
        }

        /// <summary>
        /// A null pointer with cb 0 gives null, while a non-null pointer with cb 0 gives an empty
        /// string.
        /// </summary>
        internal static string ToString(uint cb, byte* pb)
        {
            if (pb == null)
            {
                if (cb != 0)
                    throw new NullReferenceException("BinHex::ToString binary pointer is null but length is not zero!");
                return null;
            }

            uint i;
            uint sl = cb * 2;
            StringBuilder sb = new StringBuilder((int)sl);
            // Setting Length fills the builder with 2 * cb characters up front, so each pair can
            // be written by index.
            sb.Length = (int)sl;
            for (i = 0; i < cb; i++)
            {
                byte b = *(pb + i);
                byte hi = (byte)(b >> 4);
                byte lo = (byte)(b & 15);

                // Nibbles map to uppercase digits: byte 0x3C gives hi 3 -> '3' and lo 12 -> 'A' +
                // 2 = 'C', so "3C".
                char chi = (char) (hi <= 9 ? '0' + hi : 'A' + hi - 10);
                char clo = (char) (lo <= 9 ? '0' + lo : 'A' + lo - 10);

                sb[(int)(i*2)] = chi;
                sb[(int)(i*2+1)] = clo;
            }

            return sb.ToString();
        }

        /// <summary>
        /// Rounds up: length 5 gives (5 + 1) &gt;&gt; 1 = 3, matching the padded string ToBinary
        /// decodes; null gives 0.
        /// </summary>
        internal static uint ToBinaryLength(string hexString)
        {
            if (hexString == null)
                return 0;

            return (uint)((hexString.Length + 1) >> 1);
        }
    }

    public unsafe partial class MapiObject : IDisposable
    {
        /// <summary>
        /// As with MapiException, this static instance adds one to WxLibrary's count when the
        /// class's statics initialize.
        /// </summary>
        static WxLibrary sm_Library = new WxLibrary();

        /// <summary>
        /// The thread that InvokeRequired and Invoke forward to.
        /// </summary>
        internal MapiThread m_pThread;
        /// <summary>
        /// The only stored interface pointer; subclasses reinterpret it as the interface they need
        /// instead of storing their own.
        /// </summary>
        internal IUnknown* m_pIUnknown;
        internal uint m_ulUnicodeFlag;

        internal delegate void VoidDelegate();
        public bool InvokeRequired
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get {
                return m_pThread.InvokeRequired;
            }
        }
        /// <summary>
        /// params lets callers list arguments directly; they arrive as one array, which
        /// DynamicInvoke spreads over the delegate's parameters.
        /// </summary>
        public object Invoke(Delegate @delegate, params object[] arguments)
        {
            return m_pThread.Invoke(@delegate, arguments);
        }
        internal delegate bool CompareEntryIDsDelegate(byte[] __unnamed000, byte[] __unnamed001);
        internal delegate byte[] MakePermanentEntryIdDelegate(byte[] __unnamed000);
        internal delegate MapiObject OpenEntryDelegate(byte[] __unnamed000, AccessFlags accessFlags);

        /// <summary>
        /// Runs Finalize now after telling the GC not to finalize this object later, so the GC does
        /// not repeat that cleanup.
        /// </summary>
        public void __dtor()
        {
            GC.SuppressFinalize(this);
            Finalize();
        }
    }

    public unsafe partial class MapiProp : MapiObject
    {
        internal uint m_ulStoreSupportMask;

        /// <summary>
        /// A cast of the same m_pIUnknown, not a separate reference.
        /// </summary>
        internal IMAPIProp* m_pIMAPIProp
        {
            get { return (IMAPIProp*)m_pIUnknown; }
        }

        /// <summary>
        /// Delegates of these types can be handed to Invoke to run the matching call on the MAPI
        /// thread.
        /// </summary>
        private delegate ColumnMap GetPropListDelegate();
        private delegate Row GetPropsDelegate(ColumnMap fieldList);
        private delegate object OpenPropertyDelegate(FieldId fieldId, Type type, uint ulInterfaceOptions, AccessFlags flags);
        private delegate void SaveChangesDelegate(SaveChangesFlags flags);
        private delegate void UpdatePropsDelegate(Row row, SaveChangesFlags saveChangesFlags);

        /// <summary>
        /// Same pattern as MapiObject.__dtor; new hides the base method rather than overriding it.
        /// </summary>
        public new void __dtor()
        {
            GC.SuppressFinalize(this);
            Finalize();
        }
    }

    public sealed unsafe partial class Attachment : MapiProp
    {
        int m_nAttachNum;

        /// <summary>
        /// Read-only view of m_nAttachNum; no setter is declared.
        /// </summary>
        public int AttachNum
        {
            get { return m_nAttachNum; }
        }

        private delegate Message OpenAttachedMessageDelegate(AccessFlags accessFlags);

        public new void __dtor()
        {
            GC.SuppressFinalize(this);
            Finalize();
        }
    }

    public sealed unsafe partial class MapiTable : MapiObject
    {
        /// <summary>
        /// Kept apart from m_pIUnknown, which holds the table itself.
        /// </summary>
        IMAPIProp* m_pIMAPIPropOwner;

        internal IMAPITable* m_pIMAPITable
        {
            get { return (IMAPITable*) m_pIUnknown; }
        }

        private delegate RowCollection QueryDelegate(SqlQuery query, object[] __unnamed001);

        public new void __dtor()
        {
            GC.SuppressFinalize(this);
            Finalize();
        }
    }

    public sealed unsafe partial class Message : MapiProp
    {
        bool m_bAttachedMessage;

        internal IMessage* m_pIMessage
        {
            get { return (IMessage*)m_pIUnknown; }
        }

        /// <summary>
        /// Passes the message pointer to the MapiProp base as an IMAPIProp, so m_pIMessage and
        /// m_pIMAPIProp later read back the same pointer.
        /// </summary>
        internal Message(IMessage* pIMessage, uint ulUnicodeFlag, uint ulStoreSupportMask, [MarshalAs(UnmanagedType.U1)] bool bAttachedMessage)
            : base((IMAPIProp*)pIMessage, ulUnicodeFlag, ulStoreSupportMask)
        {
            m_bAttachedMessage = bAttachedMessage;
        }

        private delegate int AttachmentNumberFromRecordKeyDelegate(byte[] __unnamed000);
        private delegate Attachment CreateAttachmentDelegate();
        private delegate void DeleteAttachmentByRecordKeyDelegate(byte[] __unnamed000);
        private delegate void DeleteAttachmentDelegate(int attachNum);
        private delegate MapiTable GetAttachmentTableDelegate();
        private delegate Attachment OpenAttachmentByRecordKeyDelegate(byte[] __unnamed000, AccessFlags accessFlags);
        private delegate Attachment OpenAttachmentDelegate(int attachNum, AccessFlags accessFlags);

        public new void __dtor()
        {
            GC.SuppressFinalize(this);
            Finalize();
        }
    }

}

internal partial class WxLibrary
{
    /// <summary>
    /// Counts Initialize calls not yet matched by Terminate; read and changed only under the
    /// Monitor lock on typeof(WxLibrary).
    /// </summary>
    static int sm_inits;

    public static void Initialize()
    {
        Monitor.Enter(typeof(WxLibrary));

        // Post-increment tests the old value, so only the call moving the count from 0 to 1 starts
        // the runtime.
        if (sm_inits++ == 0)
            Module.__crt_dll_initialize();

        Monitor.Exit(typeof(WxLibrary));
    }
    public static void Terminate()
    {
        Monitor.Enter(typeof(WxLibrary));

        // Pre-decrement tests the new value, so only the call bringing the count back to 0 stops
        // it; two Initialize calls need two Terminate calls.
        if (--sm_inits == 0)
            Module.__crt_dll_terminate();

        Monitor.Exit(typeof(WxLibrary));
    }

    /// <summary>CRT Initialization</summary>
    public WxLibrary()
    {
        // Each instance adds one to the count; this constructor never calls Terminate.
        Initialize();
    }
    /// <summary>
    /// Same finalize-now pattern as the MapiObject classes.
    /// </summary>
    public void __dtor()
    {
        GC.SuppressFinalize(this);
        Finalize();
    }
}

namespace Garviria.Mapi
{
    public class SpecialTypes
    {
        /// <summary>
        /// Holds typeof(byte[][]), the jagged array of byte arrays, obtained by creating a
        /// one-element array of byte[] and taking its type.
        /// </summary>
        public static Type TypeOfRaggedArrayOfBinary;

        /// <summary>
        /// Runs once before the first use of SpecialTypes, so the field is set by the time anyone
        /// reads it.
        /// </summary>
        static SpecialTypes()
        {
            TypeOfRaggedArrayOfBinary = Array.CreateInstance(typeof(byte[]), 1).GetType();
        }
    }
}
