/*
 * Remotable IHandheldDatabase object, marshalled by reference, built over a
 * PalmDatabaseConnection. The private delegate types each match one database operation, including
 * the application-info and database-info accessors in get_/set_ form. They have the shape a
 * PalmThread.Invoke call takes. The object also carries disposed, cancelled and interrupted flags
 * plus a stored text value.
 */
using System;

internal partial class PalmRemotingDatabase : MarshalByRefObject, Garviria.SpPalm.IHandheldDatabase
{
    private delegate int AddRecordDelegate(string humanReadableName, Garviria.SpPalm.DatabaseRecord data);
    private delegate void ArchiveRecordDelegate(int idRecord, string humanReadableName);
    private delegate System.Collections.IDictionary CatalogDelegate();
    private delegate void CreateDelegate(string databaseId, string humanReadableDatabaseName, int cardNumber, int createVersion, string creator, bool stealthMode);
    private delegate int[] GetRecordIdListInDatabaseOrderDelegate();
    private delegate bool OpenDelegate(string databaseId, string humanReadableDatabaseName, int cardNumber, bool allowWrite, bool stealthMode);
    private delegate Garviria.SpPalm.DatabaseRecord ReadRecordDelegate(int recordId);
    private delegate void RemoveRecordDelegate(int idRecord, string humanReadableName);
    private delegate void UpdateRecordDelegate(int idRecord, string humanReadableName, Garviria.SpPalm.DatabaseRecord data);
    private delegate byte[] get_ApplicationInfoDelegate();
    private delegate Garviria.SpPalm.DatabaseInfo get_DatabaseInfoDelegate();
    private delegate void set_ApplicationInfoDelegate(byte[] value);

	/// <summary>
	/// The underlying connection whose cached records and categories this wrapper works on.
	/// </summary>
	private PalmDatabaseConnection m_pDatabaseConnection;
	private bool m_bDisposed;
	private bool m_bCancelled;
	private bool m_bInterrupted;
	private string m_pCancelOrInterruptStackTrace;
}
