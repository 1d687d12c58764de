/*
 * Marshals MAPI calls onto one dedicated thread and supplies the MAPI wrapper pieces that use it.
 * MapiThread starts a thread named MAPI when it is constructed. Invoke runs a delegate inline when
 * already on that thread; otherwise it hands the delegate over through shared fields, guarded by a
 * mutex and two auto-reset events, and waits for the reply. Release counts references down and
 * stops the thread at zero. MapiObject and its subclasses route Invoke and InvokeRequired through
 * their MapiThread and cast one shared COM reference to their interface, while BinHex converts
 * byte buffers to and from uppercase hexadecimal text.
 */
namespace Garviria.Mapi {
	using System;
	using System.Configuration.Assemblies;
	using System.Resources;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Runtime.Remoting.Contexts;
	using System.Runtime.Remoting.Metadata;
	using System.Security;
	using System.Security.Permissions;
	using System.Text;
	using System.Threading;
	using System.Xml.Serialization;
	using Garviria.Data;

	internal partial class MapiThread {
		/// <summary>
		/// True on any thread other than the one the constructor started.
		/// </summary>
		internal bool InvokeRequired {
			get {
				return Thread.CurrentThread != fThread;
			}
		}

		/// <summary>
		/// Runs the delegate on the MAPI thread and returns its result, or rethrows the exception
		/// it left. On the MAPI thread itself the delegate runs inline, because going through the
		/// handoff would make that thread wait for a request only it can serve.
		/// </summary>
		internal object Invoke(Delegate @delegate, object [] arguments) {
			if (Thread.CurrentThread == fThread) {
				return @delegate.DynamicInvoke(arguments);
			}

			object result = null;
			Exception exception = null;
			
			// The mutex lets one caller at a time use the shared fInvoke fields. 240000 ms is four
			// minutes; on timeout the caller throws before touching any field, and no release is
			// needed because the mutex was never acquired.
			if (!fInvokeMutex.WaitOne(240000, false)) {
				throw new ApplicationException("Timeout waiting for MapiThread!");
			}

			try {
				// The delegate and arguments are stored before fInvokeBegin is set, so they are in
				// place when the event is signaled.
				fInvokeDelegate = @delegate;
				fInvokeArguments = arguments;
				fInvokeBegin.Set();
				// A second four-minute wait covers the delegate's run. A timeout throws here, and
				// the finally block still clears the fields and releases the mutex.
				if (!fInvokeEnd.WaitOne(240000, false)) {
					throw new ApplicationException("Timeout waiting for MapiThread invocation to end!");
				}
				// The result and exception are copied to locals before the finally block clears
				// the shared fields.
				result = fInvokeResult;
				exception = fInvokeException;
			} finally {
				fInvokeDelegate = null;			
				fInvokeArguments = null;
				fInvokeResult = null;
				fInvokeException = null;
				fInvokeMutex.ReleaseMutex();
			}
			// The exception is rethrown only after the mutex is released, so a failing call does
			// not hold up later callers.
			if (exception != null) {
				throw exception;
			}
			return result;
		}

		/// <summary>
		/// Decrements the count atomically and returns the new value. At zero it clears the static
		/// instance and runs Shutdown on the MAPI thread, through Invoke when called from another
		/// thread. It then waits one second for the thread and aborts it otherwise, and drops the
		/// thread and every handoff field.
		/// </summary>
		internal int Release() {
			int rc = Interlocked.Decrement(ref fRefCount);
			if (rc == 0) {
				sThreadInstance = null;
				try {
					if (InvokeRequired) {
						Invoke(new VoidDelegate(Shutdown), null);
					} else {
						Shutdown();
					}
				} finally {
					// This runs in finally, so the join and abort happen even when the Shutdown
					// invocation throws or times out.
					if (!fThread.Join(1000)) {
						fThread.Abort();
					}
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
			return rc;
		}

		private delegate void VoidDelegate();

		/// <summary>
		/// Appends a fixed hint about checking the MAPI installation and configuration to the given
		/// message, on new lines.
		/// </summary>
		internal static string FormatMapiInitializationError(string basicMessage) {
			return basicMessage + "\r\nMicrosoft Outlook may not be installed or MAPI configuration may be incorrect.\r\nTry 'FixMAPI.exe' or view Microsoft KnowledgeBase articles KB288836 and KB228457";
		}

		/// <summary>
		/// The creator holds the first reference. Both events start unsignaled, so neither wait
		/// completes until Invoke sets fInvokeBegin.
		/// </summary>
		private MapiThread() {
			fRefCount = 1;
			fInvokeMutex = new Mutex();
			fInvokeBegin = new AutoResetEvent(false);
			fInvokeEnd = new AutoResetEvent(false);
			fThread = new Thread(new ThreadStart(ThreadMain));
			fThread.Name = "MAPI";
			fThread.Start();
		}

		/// <summary>
		/// Only raises the exit flag. Release calls it on the MAPI thread and then joins that
		/// thread.
		/// </summary>
		private void Shutdown() {
			fExitThread = true;
		}

		/// <summary>
		/// Number of holders; Release tears the thread down when it reaches zero.
		/// </summary>
		private int fRefCount;
		private static MapiThread sThreadInstance = null;
		private Thread fThread;
		private bool fExitThread = false;

		/// <summary>
		/// The mutex admits one caller, fInvokeBegin announces a request and fInvokeEnd its
		/// completion; the four fields below carry the request and the reply between threads.
		/// </summary>
		private Mutex fInvokeMutex;
		private AutoResetEvent fInvokeBegin;
		private AutoResetEvent fInvokeEnd;
		private Delegate fInvokeDelegate;
		private object [ ] fInvokeArguments;
		private object fInvokeResult;
		private Exception fInvokeException;

		private unsafe HINSTANCE__ * m_hModuleMapi32 = null;
		private bool fMapiInitialized = false;
	}

	/// <summary>
	/// Represents an error that occured within a MAPI component. 
	/// </summary>
	public partial class MapiException: COMException {
		/// <summary>
		/// Creates a new MAPI-specific exception for the specified message and HRESULT.
		/// </summary>
		/// <param name="message">
		/// The message to associate with the exception.
		/// </param>
		/// <param name="hResult">
		/// The HRESULT of the error represented by this exception.
		/// </param>
		public MapiException(string message, uint hResult): base(FormatErrorMessage(message, hResult), 
		  (int)hResult) {
		}

		/// <summary>
		/// Constructing WxLibrary here increments its shared count when this type is initialized,
		/// so the native runtime is set up for the exception's message formatting.
		/// </summary>
		private static WxLibrary sm_Library = new WxLibrary();
	}

	/// <summary>
	/// Converts between binary buffers and hexadecimal strings.
	/// </summary>
	public class BinHex {
		/// <summary>
		/// Writes ToBinaryLength(hexString) bytes to pb, which must have room for them; a null
		/// string writes nothing. An odd-length string is padded with a trailing zero digit, so
		/// "ABC" becomes the bytes 0xAB and 0xC0.
		/// </summary>
		internal static unsafe void ToBinary (string hexString, byte * pb) {
			if (hexString != null) {
				if ((hexString.Length & 1) != 0) {
					hexString += "0";
				}
				uint index, cb = ToBinaryLength(hexString);
				ushort c1, c2;
				byte b1, b2;
				for (index = 0; index < cb; index++) {
					c1 = hexString[(int)index * 2];
					c2 = hexString[(int)index * 2 + 1];
					// Characters below 'A' (65) keep their low four bits, so '0'..'9' give 0..9.
					// Others subtract 55 and keep four bits, so 'A' gives 10, and 'a' (97-55=42,
					// low bits 10) also gives 10.
					if (c1 < 65) {
						b1 = (byte) (c1 & 0x0f);
					} else {
						b1 = (byte) ((c1 - 55) & 0x0f);
					}
					if (c2 < 65) {
						b2 = (byte) (c2 & 0x0f);
					} else {
						b2 = (byte) ((c2 - 55) & 0x0f);
					}
					pb[index] = (byte) ((b1 << 4) | b2);
				}
			}
		}

		/// <summary>
		/// Returns two uppercase hex digits per byte, high nibble first. A null pointer returns
		/// null when cb is zero and throws otherwise.
		/// </summary>
		internal static unsafe string ToString (uint cb, byte * pb) {
			if (pb == null) {
				if (cb != 0) {
					throw new NullReferenceException("BinHex::ToString binary pointer is null but length is not zero!");
				}
				return null;
			}
			uint index;
			StringBuilder sb = new StringBuilder((int) cb * 2);
			int c1, c2;
			byte b, bLow, bHigh;
			// Setting Length up front fills the builder, so characters can be stored by index.
			sb.Length = (int)cb * 2;
			for (index = 0; index < cb; index++) {
				b = pb[index];
				bHigh = (byte) (b >> 4);
				bLow = (byte) (b & 0x0f);
				// Nibbles 10..15 add 55 to land on 'A'..'F' and 0..9 add 48 for '0'..'9', so the
				// byte 0x3F becomes "3F".
				if (bHigh > 9) {
					c1 = bHigh + 55;
				} else {
					c1 = bHigh + 48;
				}
				sb[(int)index * 2] = (char) c1;

				if (bLow > 9) {
					c2 = bLow + 55;
				} else {
					c2 = bLow + 48;
				}
				sb[(int)index * 2 + 1] = (char) c2;
			}
			return sb.ToString();
		}

		/// <summary>
		/// Rounds up: a 3-character string needs 2 bytes, and null needs 0.
		/// </summary>
		internal static uint ToBinaryLength (string hexString) {
			if (hexString == null) {
				return 0;
			}
			return (uint) ((hexString.Length + 1) >> 1);
		}
	}

	/// <summary>
	/// The base class for all MAPI object wrappers.  
	/// </summary>
	public partial class MapiObject: System.IDisposable {
		/// <summary>
		/// As in MapiException, creating this instance during type initialization counts one more
		/// WxLibrary holder.
		/// </summary>
		private static WxLibrary sm_Library = new WxLibrary();

		/// <summary>
		/// The thread that all of this object's MAPI calls are marshaled to; InvokeRequired and
		/// Invoke defer to it.
		/// </summary>
		internal MapiThread m_pThread;
		/// <summary>
		/// The single COM reference; subclasses expose it as their specific interface by casting.
		/// </summary>
		internal unsafe IUnknown m_pIUnknown = null;	

		internal uint	m_ulUnicodeFlag;

		public bool InvokeRequired {
			get {
				return m_pThread.InvokeRequired;
			}
		}

		/// <summary>
		/// The params array is passed unchanged as the delegate's argument list.
		/// </summary>
		public object Invoke(Delegate @delegate, params object [] arguments) {
			return m_pThread.Invoke(@delegate, arguments);
		}

		internal delegate bool CompareEntryIDsDelegate(byte [] entryId1, byte [] entryId2);
		internal delegate byte [] MakePermanentEntryIdDelegate(byte [] entryId);
		internal delegate MapiObject OpenEntryDelegate(byte [] entryId, AccessFlags accessFlags);

		internal delegate void VoidDelegate();
	}

	public partial class MapiProp: MapiObject {
		/// <summary>
		/// A view of the shared IUnknown field as IMAPIProp, valid only while the wrapped object
		/// implements that interface.
		/// </summary>
		internal unsafe IMAPIProp m_pIMAPIProp {
			get {
				return (IMAPIProp) m_pIUnknown;
			}
		}

		private delegate ColumnMap GetPropListDelegate();
		private delegate Row GetPropsDelegate(ColumnMap fieldList);
		private delegate void SaveChangesDelegate(SaveChangesFlags flags);
		private delegate void UpdatePropsDelegate(Row row, SaveChangesFlags saveChangesFlags);
		private delegate object OpenPropertyDelegate(FieldId fieldId, Type type, uint ulInterfaceOptions, AccessFlags flags);

		internal uint m_ulStoreSupportMask;
	}

	public sealed partial class Attachment: MapiProp {
		public int AttachNum {
			get {
				return m_nAttachNum;
			}
		}

		private int m_nAttachNum;

		private delegate Message OpenAttachedMessageDelegate(AccessFlags accessFlags);
	}

	public sealed partial class MapiTable: MapiObject {
		/// <summary>
		/// Casts the same shared field, so a table wrapper must hold an IMAPITable.
		/// </summary>
		internal unsafe IMAPITable m_pIMAPITable {
			get {
				return (IMAPITable) m_pIUnknown;
			}
		}

		unsafe IMAPIProp m_pIMAPIPropOwner;

		private delegate RowCollection QueryDelegate(SqlQuery query, object [ ] arguments);
	}

	public sealed partial class Message: MapiProp {
		/// <summary>
		/// Casts the same shared field, so a message wrapper must hold an IMessage.
		/// </summary>
		internal unsafe IMessage m_pIMessage {
			get {
				return (IMessage) m_pIUnknown;
			}
		}

		/// <summary>
		/// Stores the interface and flags in the base class and keeps the bAttachedMessage flag
		/// locally.
		/// </summary>
		internal unsafe Message(IMessage pIMessage, uint ulUnicodeFlag, uint ulStoreSupportMask, bool bAttachedMessage): base(pIMessage, ulUnicodeFlag, ulStoreSupportMask) {
			m_bAttachedMessage = bAttachedMessage;
		}

		private delegate int AttachmentNumberFromRecordKeyDelegate(byte [ ] entryId);
		private delegate Attachment CreateAttachmentDelegate();
		private delegate void DeleteAttachmentByRecordKeyDelegate(byte [ ] entryId);
		private delegate void DeleteAttachmentDelegate(int attachNum);
		private delegate MapiTable GetAttachmentTableDelegate();
		private delegate Attachment OpenAttachmentByRecordKeyDelegate(byte [ ] entryId, AccessFlags accessFlags);
		private delegate Attachment OpenAttachmentDelegate(int attachNum, AccessFlags accessFlags);

		private bool m_bAttachedMessage;
	}

	/// <summary>
	/// This class captures some type information for MAPI types.
	/// </summary>
	public class SpecialTypes {
		/// <summary>
		/// Provides type field information for Ragged Array of Binary MAPI types.
		/// </summary>
		public static Type TypeOfRaggedArrayOfBinary = Array.CreateInstance(typeof(byte[]), 1).GetType();
	}
}
