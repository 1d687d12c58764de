using System;
using Garviria.SpPalm;

/// <summary>
/// The handheld database as the binder sees it. Each call checks for a cancel or an interrupt,
/// then runs on the Palm thread, which alone may talk to the handheld.
/// </summary>
internal partial class PalmRemotingDatabase
{
	internal PalmRemotingDatabase()
	{
		m_pDatabaseConnection = new PalmDatabaseConnection();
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
	/// Cancellation is checked before interruption, as the connector does.
	/// </summary>
	private void CheckCancelledOrInterrupted()
	{
		if (m_bCancelled)
			throw new PalmSynchronizationCancelledByPalmUserException();
		if (m_bInterrupted)
			throw new PalmSynchronizationInterruptedException();
		if (m_bDisposed)
			throw new ObjectDisposedException("PalmRemotingDatabase");
	}

	internal void SetCancelled()
	{
		m_bCancelled = true;
		m_pCancelOrInterruptStackTrace = Environment.StackTrace;
	}

	internal void SetInterrupted()
	{
		m_bInterrupted = true;
		m_pCancelOrInterruptStackTrace = Environment.StackTrace;
	}

	public bool Open(string databaseId, string humanReadableDatabaseName, int cardNumber, bool allowWrite, bool stealthMode)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (bool)Invoke(new OpenDelegate(Open), databaseId, humanReadableDatabaseName, cardNumber, allowWrite, stealthMode);
		return m_pDatabaseConnection.Open(databaseId, humanReadableDatabaseName, cardNumber, allowWrite, stealthMode);
	}

	public void Create(string databaseId, string humanReadableDatabaseName, int cardNumber, int createVersion, string creator, bool stealthMode)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			Invoke(new CreateDelegate(Create), databaseId, humanReadableDatabaseName, cardNumber, createVersion, creator, stealthMode);
		else
			m_pDatabaseConnection.Create(databaseId, humanReadableDatabaseName, cardNumber, createVersion, creator, stealthMode);
	}

	public int AddRecord(string humanReadableName, DatabaseRecord data)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (int)Invoke(new AddRecordDelegate(AddRecord), humanReadableName, data);
		return m_pDatabaseConnection.AddRecord(humanReadableName, data);
	}

	public void ArchiveRecord(int idRecord, string humanReadableName)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			Invoke(new ArchiveRecordDelegate(ArchiveRecord), idRecord, humanReadableName);
		else
			m_pDatabaseConnection.ArchiveRecord(idRecord, humanReadableName);
	}

	public System.Collections.IDictionary Catalog()
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (System.Collections.IDictionary)Invoke(new CatalogDelegate(Catalog));
		return m_pDatabaseConnection.Catalog();
	}

	public int[] GetRecordIdListInDatabaseOrder()
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (int[])Invoke(new GetRecordIdListInDatabaseOrderDelegate(GetRecordIdListInDatabaseOrder));
		return m_pDatabaseConnection.GetRecordIdListInDatabaseOrder();
	}

	public DatabaseRecord ReadRecord(int recordId)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			return (DatabaseRecord)Invoke(new ReadRecordDelegate(ReadRecord), recordId);
		return m_pDatabaseConnection.ReadRecord(recordId);
	}

	public void RemoveRecord(int idRecord, string humanReadableName)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			Invoke(new RemoveRecordDelegate(RemoveRecord), idRecord, humanReadableName);
		else
			m_pDatabaseConnection.RemoveRecord(idRecord, humanReadableName);
	}

	public void UpdateRecord(int idRecord, string humanReadableName, DatabaseRecord data)
	{
		CheckCancelledOrInterrupted();
		if (InvokeRequired)
			Invoke(new UpdateRecordDelegate(UpdateRecord), idRecord, humanReadableName, data);
		else
			m_pDatabaseConnection.UpdateRecord(idRecord, humanReadableName, data);
	}

	public byte[] ApplicationInfo
	{
		get
		{
			CheckCancelledOrInterrupted();
			if (InvokeRequired)
				return (byte[])Invoke(new get_ApplicationInfoDelegate(ReadApplicationInfo));
			return m_pDatabaseConnection.GetApplicationInfo();
		}
		set
		{
			CheckCancelledOrInterrupted();
			if (InvokeRequired)
				Invoke(new set_ApplicationInfoDelegate(WriteApplicationInfo), new object[] { value });
			else
				m_pDatabaseConnection.SetApplicationInfo(value);
		}
	}

	public DatabaseInfo DatabaseInfo
	{
		get
		{
			CheckCancelledOrInterrupted();
			if (InvokeRequired)
				return (DatabaseInfo)Invoke(new get_DatabaseInfoDelegate(ReadDatabaseInfo));
			return m_pDatabaseConnection.GetDatabaseInfo();
		}
	}

	private byte[] ReadApplicationInfo()
	{
		return ApplicationInfo;
	}

	private void WriteApplicationInfo(byte[] value)
	{
		ApplicationInfo = value;
	}

	private DatabaseInfo ReadDatabaseInfo()
	{
		return DatabaseInfo;
	}

	/// <summary>
	/// The binder is done with the database: unless the sync was stopped, deleted records are
	/// purged and the dirty flags cleared as it closes.
	/// </summary>
	public void Dispose()
	{
		if (m_bDisposed)
			return;
		if (InvokeRequired)
		{
			Invoke(new System.Threading.ThreadStart(Dispose));
			return;
		}
		m_bDisposed = true;
		m_pDatabaseConnection.Close(!m_bCancelled && !m_bInterrupted);
	}

	public override object InitializeLifetimeService()
	{
		return null;
	}
}
