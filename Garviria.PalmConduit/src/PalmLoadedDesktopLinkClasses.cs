/// <summary>
/// Delegate signatures for creating and opening handheld databases, logging events and updating the
/// sync status dialog; both database delegates return IHandheldDatabase.
/// </summary>
internal delegate Garviria.SpPalm.IHandheldDatabase	CreateDatabaseDelegate(string databaseId, string humanReadableDatabaseName, int createVersion, string creator, bool stealthMode);
internal delegate void								LogEventDelegate(Garviria.SpPalm.PalmLogEventType type, bool bAddDate, string pMessage);
internal delegate Garviria.SpPalm.IHandheldDatabase	OpenDatabaseDelegate(string databaseId, string humanReadableDatabaseName, bool allowWrite, bool stealthMode);
internal delegate void								UpdateSyncStatusDialogDelegate(string strCaption, string strDetails);
