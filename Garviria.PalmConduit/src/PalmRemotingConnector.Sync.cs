using System;
using System.Runtime.InteropServices;
using Garviria.SpPalm;

/// <summary>
/// The handheld as the binder sees it during a HotSync. Each call checks for a cancel or an
/// interrupt, then runs on the Palm thread, which alone may talk to the handheld.
/// </summary>
internal partial class PalmRemotingConnector
{
	/// <summary>
	/// The HotSync manager's progress function: shows a line of text in its dialog.
	/// </summary>
	[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
	private delegate void ProgressFunction([MarshalAs(UnmanagedType.LPStr)] string pText);

	internal unsafe PalmRemotingConnector(IntPtr pfnProgress)
	{
		m_pUnmanaged = (UnmanagedPalm*)Module.@new((uint)sizeof(UnmanagedPalm));
		m_pUnmanaged->m_pfnProgress = pfnProgress;
	}

	private static bool InvokeRequired
	{
		get { return Garviria.PalmThread.GetThread().InvokeRequired; }
	}

	private static object Invoke(Delegate pDelegate, params object[] arguments)
	{
		return Garviria.PalmThread.GetThread().Invoke(pDelegate, arguments);
	}

	/// <summary>
	/// Also stops the database opened last, so its next call throws too.
	/// </summary>
	internal void SetCancelled()
	{
		m_bCancelled = true;
		if (m_pLastOpenedDatabase != null)
			((PalmRemotingDatabase)m_pLastOpenedDatabase).SetCancelled();
	}

	internal void SetInterrupted()
	{
		m_bInterrupted = true;
		if (m_pLastOpenedDatabase != null)
			((PalmRemotingDatabase)m_pLastOpenedDatabase).SetInterrupted();
	}

	public IHandheldDatabase CreateDatabase(string databaseId, string humanReadableDatabaseName, int createVersion, string creator, bool stealthMode)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (IHandheldDatabase)Invoke(new CreateDatabaseDelegate(CreateDatabase), databaseId, humanReadableDatabaseName, createVersion, creator, stealthMode);
		PalmRemotingDatabase database = new PalmRemotingDatabase();
		database.Create(databaseId, humanReadableDatabaseName, 0, createVersion, creator, stealthMode);
		m_pLastOpenedDatabase = database;
		return database;
	}

	/// <summary>
	/// Null when the handheld has no such database.
	/// </summary>
	public IHandheldDatabase OpenDatabase(string databaseId, string humanReadableDatabaseName, bool allowWrite, bool stealthMode)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (IHandheldDatabase)Invoke(new OpenDatabaseDelegate(OpenDatabase), databaseId, humanReadableDatabaseName, allowWrite, stealthMode);
		PalmRemotingDatabase database = new PalmRemotingDatabase();
		if (!database.Open(databaseId, humanReadableDatabaseName, 0, allowWrite, stealthMode))
			return null;
		m_pLastOpenedDatabase = database;
		return database;
	}

	/// <summary>
	/// Adds a line to the HotSync log: warnings and errors as such, the rest as text.
	/// </summary>
	public unsafe void LogEvent(PalmLogEventType type, bool bAddDate, string pMessage)
	{
		if (InvokeRequired)
		{
			Invoke(new LogEventDelegate(LogEvent), type, bAddDate, pMessage);
			return;
		}
		int activity = type == PalmLogEventType.Warning ? 1 : (type == PalmLogEventType.Error || type == PalmLogEventType.SyncAborted) ? 2 : 0;
		fixed (byte* pText = System.Text.Encoding.Default.GetBytes((pMessage == null ? "" : pMessage) + "\0"))
			Module.LogAddEntry((sbyte*)pText, activity, bAddDate ? 1 : 0);
	}

	public unsafe void UpdateSyncStatusDialog(string strCaption, string strDetails)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
		{
			Invoke(new UpdateSyncStatusDialogDelegate(UpdateSyncStatusDialog), strCaption, strDetails);
			return;
		}
		if (m_pUnmanaged->m_pfnProgress != IntPtr.Zero)
		{
			// Mono hands back the caller's own delegate when the function is a managed one, so the
			// call goes through Delegate rather than a cast to ProgressFunction.
			Delegate progress = Marshal.GetDelegateForFunctionPointer(m_pUnmanaged->m_pfnProgress, typeof(ProgressFunction));
			progress.DynamicInvoke(string.IsNullOrEmpty(strDetails) ? strCaption : strCaption + ": " + strDetails);
		}
	}

	public void Dispose()
	{
		Dispose(true);
	}
}
