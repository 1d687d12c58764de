using System;
using System.Reflection;
using System.Threading;

namespace Garviria.Mapi
{
	internal partial class MapiThread
	{
		/// <summary>
		/// The one MAPI thread of the process, made by the first caller and shared (counted) by
		/// every MAPI object after it. A thread whose MAPI start failed throws here.
		/// </summary>
		internal static MapiThread GetThreadAndAddRef()
		{
			MapiThread thread;

			lock (typeof(MapiThread))
			{
				thread = sThreadInstance;
				if (thread != null)
				{
					Interlocked.Increment(ref thread.fRefCount);
				}
				else
				{
					thread = new MapiThread();
					sThreadInstance = thread;
				}
			}

			try
			{
				thread.Invoke(new VoidDelegate(thread.CheckInitialized), null);
			}
			catch
			{
				thread.Release();
				throw;
			}
			return thread;
		}

		private void CheckInitialized()
		{
			if (!fMapiInitialized)
			{
				throw new MapiException(FormatMapiInitializationError("MAPIInitialize failed."), 0x80004005);
			}
		}

		/// <summary>
		/// Starts MAPI on this thread, then runs each delegate handed over by Invoke until Shutdown
		/// sets the exit flag; MAPI is stopped on the way out.
		/// </summary>
		private unsafe void ThreadMain()
		{
			// The thread serves callers; it does not keep the process alive by itself.
			Thread.CurrentThread.IsBackground = true;

			fMapiInitialized = Mapi32.MAPIInitialize(null) >= 0;
			try
			{
				while (!fExitThread)
				{
					fInvokeBegin.WaitOne();

					try
					{
						fInvokeResult = fInvokeDelegate.DynamicInvoke(fInvokeArguments);
					}
					catch (TargetInvocationException e)
					{
						fInvokeException = e.InnerException;
					}
					catch (Exception e)
					{
						fInvokeException = e;
					}
					fInvokeEnd.Set();
				}
			}
			finally
			{
				if (fMapiInitialized)
				{
					fMapiInitialized = false;
					Mapi32.MAPIUninitialize();
				}
			}
		}
	}

	public partial class MapiException
	{
		/// <summary>
		/// The message followed by the HRESULT and, for the MAPI errors, its name; for example
		/// "IMAPITable::QueryRows failed. (0x8004010F MAPI_E_NOT_FOUND)".
		/// </summary>
		internal static string FormatErrorMessage(string message, uint hResult)
		{
			string name;

			switch (hResult)
			{
				case 0x80004005: name = "MAPI_E_CALL_FAILED"; break;
				case 0x80040102: name = "MAPI_E_NO_SUPPORT"; break;
				case 0x80040107: name = "MAPI_E_INVALID_ENTRYID"; break;
				case 0x8004010F: name = "MAPI_E_NOT_FOUND"; break;
				case 0x80040111: name = "MAPI_E_LOGON_FAILED"; break;
				case 0x80040117: name = "MAPI_E_TOO_COMPLEX"; break;
				case 0x80040302: name = "MAPI_E_UNEXPECTED_TYPE"; break;
				case 0x80040604: name = "MAPI_E_COLLISION"; break;
				case 0x80040605: name = "MAPI_E_NOT_INITIALIZED"; break;
				case 0x80070005: name = "MAPI_E_NO_ACCESS"; break;
				case 0x80070057: name = "MAPI_E_INVALID_PARAMETER"; break;
				case 0x8007000E: name = "MAPI_E_NOT_ENOUGH_MEMORY"; break;
				default: name = null; break;
			}

			if (name == null)
				return String.Format("{0} (0x{1:X8})", message, hResult);
			return String.Format("{0} (0x{1:X8} {2})", message, hResult, name);
		}
	}

	public partial class MapiObject
	{
		private delegate uint ReleaseDelegate();

		/// <summary>
		/// Made on the MAPI thread by the Internal methods; holds a reference on the thread for as
		/// long as it holds the interface.
		/// </summary>
		internal MapiObject(IUnknown pIUnknown, uint ulUnicodeFlag)
		{
			m_pThread = MapiThread.GetThreadAndAddRef();
			m_pIUnknown = pIUnknown;
			m_ulUnicodeFlag = ulUnicodeFlag;
		}

		~MapiObject()
		{
			ReleaseObject();
		}

		public void Dispose()
		{
			GC.SuppressFinalize(this);
			ReleaseObject();
		}

		public void __dtor()
		{
			Dispose();
		}

		/// <summary>
		/// Releases the interface on the MAPI thread, then this object's hold on the thread. A second
		/// call does nothing.
		/// </summary>
		private void ReleaseObject()
		{
			IUnknown pIUnknown = m_pIUnknown;
			MapiThread thread = m_pThread;

			m_pIUnknown = null;
			m_pThread = null;
			if (thread == null)
				return;

			try
			{
				if (pIUnknown != null)
				{
					if (thread.InvokeRequired)
						thread.Invoke(new ReleaseDelegate(pIUnknown.Release), null);
					else
						pIUnknown.Release();
				}
			}
			finally
			{
				thread.Release();
			}
		}

		/// <summary>
		/// Throws a MapiException for a failed HRESULT; warnings and S_OK pass.
		/// </summary>
		internal static void CheckResult(int hr, string operation)
		{
			if (hr < 0)
				throw new MapiException(operation + " failed.", (uint)hr);
		}
	}
}
