using System;
using System.Runtime.InteropServices;
using System.Threading;

/// <summary>
/// The conduit's entry points, which the HotSync manager calls: its name and version, and
/// OpenConduit for a HotSync.
/// </summary>
public static class Conduit
{
	private const int eDoNothing = 6;
	private const int SYNCERR_REMOTE_CANCEL_SYNC = 0x10004405;
	private const int SYNCERR_LOST_CONNECTION = 0x10006410;
	private const string ConduitName = "Garviria";

	public static uint GetConduitVersion()
	{
		return 0x00000100;
	}

	/// <summary>
	/// Copies the conduit's name into the buffer; the length is the buffer's on the way in and
	/// the name's on the way out.
	/// </summary>
	public static unsafe int GetConduitName(IntPtr pszName, IntPtr pwMaxLen)
	{
		ushort* pLength = (ushort*)pwMaxLen;
		if (*pLength <= ConduitName.Length)
			return -1;
		byte[] name = System.Text.Encoding.Default.GetBytes(ConduitName + "\0");
		Marshal.Copy(name, 0, pszName, name.Length);
		*pLength = (ushort)ConduitName.Length;
		return 0;
	}

	/// <summary>
	/// Runs a HotSync: the binder synchronises with the handheld while this thread serves the
	/// handheld's calls and watches for a cancel on the handheld or a lost connection. Gives 0, or
	/// the Sync Manager's code for a cancelled or interrupted HotSync, or -1 for another failure,
	/// which is written to the HotSync log.
	/// </summary>
	public static unsafe int OpenConduit(IntPtr pfnProgress, IntPtr pSyncProperties)
	{
		ExportedFunctionInitialization.Initialize();
		CSyncProperties* pProps = (CSyncProperties*)pSyncProperties;
		if (eDoNothing == pProps->m_SyncType)
		{
			Log(ConduitName + ": nothing to do", 0);
			return 0;
		}

		uint hConduit;
		int nResult = Module.SyncRegisterConduit(&hConduit);
		if (0 != nResult)
			return nResult;

		Garviria.PalmThread pThread = new Garviria.PalmThread();
		Synchronizer pSynchronizer = null;
		try
		{
			pSynchronizer = new Synchronizer(pProps, pfnProgress);
			Thread pWorker = new Thread(new ThreadStart(pSynchronizer.Run));
			pWorker.Start();
			pThread.ThreadMain(delegate
			{
				int nYield = Module.SyncYieldCycles(1);
				if (SYNCERR_REMOTE_CANCEL_SYNC == nYield)
					pSynchronizer.SetCancelled();
				else if (SYNCERR_LOST_CONNECTION == nYield)
					pSynchronizer.SetInterrupted();
			});
			pWorker.Join();
		}
		catch (Exception e)
		{
			pThread.NoThreadMain();
			Log(ConduitName + ": " + e.Message, 2);
			return -1;
		}
		finally
		{
			Module.CloseAllOpenDatabases();
			if (pSynchronizer != null)
				pSynchronizer.Dispose();
			Module.SyncUnRegisterConduit(hConduit);
		}

		if (pSynchronizer.Failed())
		{
			Exception e = pSynchronizer.Exception();
			Log(ConduitName + ": " + e.Message, 2);
			if (e is Garviria.SpPalm.PalmSynchronizationCancelledByPalmUserException)
				return SYNCERR_REMOTE_CANCEL_SYNC;
			if (e is Garviria.SpPalm.PalmSynchronizationInterruptedException)
				return SYNCERR_LOST_CONNECTION;
			return -1;
		}
		Log(ConduitName + ": OK", 0);
		return 0;
	}

	private static unsafe void Log(string pText, int activity)
	{
		fixed (byte* pBytes = System.Text.Encoding.Default.GetBytes(pText + "\0"))
			Module.LogAddEntry((sbyte*)pBytes, activity, 1);
	}
}
