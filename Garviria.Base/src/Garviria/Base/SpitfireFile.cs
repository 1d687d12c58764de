/*
 * Manages one open Spitfire file: the native connector, the user database and the flags for
 * background work. The constructor starts read-only and reads a configured index delay.
 * OpenDatabase records the user database that _CreateItemRow(uint) needs to map internal ids. The
 * free-stream callback guards itself with an interlocked flag. Dispose closes the file only on its
 * first call and, in development mode, reports instances that were never disposed.
 */
using System;
using System.Collections;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Remoting;
using System.Threading;
using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
	[System.Security.SuppressUnmanagedCodeSecurityAttribute()]
	public partial class SpitfireFile : IDisposable {
		/// <summary>
		/// Each nested exception below keeps the file name in Filename and puts it in its message,
		/// so callers can tell open failures apart by type and still report which file failed.
		/// </summary>
		public class FileNotFoundException : ApplicationException
		{
			private	string		fFilename;

			public FileNotFoundException(string filename)
				: base(string.Format("The specified file ({0}) could not be found!",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class PathNotFoundException : ApplicationException
		{
			private	string		fFilename;

			public PathNotFoundException(string filename)
				: base(string.Format("The specified file ({0}) could not be found.\r\n" +
					"If this is a removeable media, removeable drive, or a network, please insert the media or drive or connect to the network.",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class FileAlreadyOpenException : ApplicationException
		{
			private	string		fFilename;

			public FileAlreadyOpenException(string filename)
				: base(string.Format("The specified file ({0}) could not be opened because it is already in use by another appliation!",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class IncorrectFileTypeException : ApplicationException
		{
			private	string		fFilename;

			public IncorrectFileTypeException(string filename)
				: base(string.Format("The specified file ({0}) could not be opened because it is not a recognized format!",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class UpgradeRequiredException : ApplicationException
		{
			private	string		fFilename							=	null;

			public UpgradeRequiredException(string filename)
				: base(string.Format("The specified file ({0}) could not be opened because it needs to be upgraded!",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class FormatTooNewException : ApplicationException
		{
			private	string		fFilename							=	null;

			public FormatTooNewException(string filename)
				: base(string.Format("The specified file ({0}) could not be opened because it was created by a more recent version of the program." +
									"  You must use that version or a newer one to open this file!",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class CredentialsRequiredException : ApplicationException
		{
			private	string		fFilename							=	null;

			public CredentialsRequiredException(string filename)
				: base(string.Format("The specified file ({0}) could not be opened because no credentials were specified.",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		public class InvalidCredentialsException : ApplicationException
		{
			private	string		fFilename							=	null;

			public InvalidCredentialsException(string filename)
				: base(string.Format("The specified file ({0}) could not be opened because an incorrect password was specified.",filename))
			{
				fFilename = filename;
			}
			public string				Filename						{	get {	return(fFilename);												}	}
		}

		private static	WxLibrary	sm_Library	= new WxLibrary();

		private	CSpitfireConnector		m_pDocumentQueueConnector;

		private	Database			m_pUserDatabase;
		private	Hashtable			m_pDatabaseHash;
		private	Hashtable			m_pIndexesCreatedTypesHash;

		/// <summary>
		/// Interlocked flags for background tasks; the constructor clears all four, and
		/// BackgroundFreeStreamCallback uses its own flag as a guard.
		/// </summary>
		private	InterlockedBool		m_bBackgroundIndexingInProgress;
		private	InterlockedBool		m_bBackgroundCommitInProgress;
		private	InterlockedBool		m_bBackgroundFlushInProgress;
		private	InterlockedBool		m_bBackgroundFreeStreamInProgress;
		private	string				m_pFilename						=	null;
		private	bool				m_bImportExport					=	false;
		private	bool				m_bReadOnly						= false;
		private	bool				m_bTransactionOpen				= false;
		private	DateTime			m_StartupDateTime;
		private	bool				m_bShutdown;
		private	Guid				m_databaseId;
		/// <summary>
		/// Set only in development mode, where Dispose(false) prints it.
		/// </summary>
		private	System.Diagnostics.StackTrace		m_pStackTrace					= null;
		/// <summary>
		/// Holds 0 until the first Dispose, then 1; it is an int so Interlocked.CompareExchange can
		/// swap it.
		/// </summary>
		private	int					m_bDisposed;
		/// <summary>
		/// Index delay in seconds, taken from the Spitfire:IndexDelaySeconds app setting or
		/// defaulting to 15.
		/// </summary>
		private	int					m_nIndexDelaySeconds;

		protected	bool				m_bLeftoverProcessed			= false;
		protected	bool				m_bLastNotifyDirty				= false;
		protected	DateTime			m_dtLastCommit					= new DateTime(1970,1,1,0,0,0);

		public SpitfireFile()
			: base()
		{
			m_bTransactionOpen = false;
			m_bDisposed = 0;

			m_pDatabaseHash = new Hashtable();
			m_pIndexesCreatedTypesHash = new Hashtable();
			m_bBackgroundIndexingInProgress.Value = false;
			m_bBackgroundCommitInProgress.Value = false;
			m_bBackgroundFlushInProgress.Value = false;
			m_bBackgroundFreeStreamInProgress.Value = false;
			// New files start read-only.
			m_bReadOnly = true;
			m_bLeftoverProcessed = false;
			m_bLastNotifyDirty = false;

			// In development mode the construction stack is kept for the not-disposed report in
			// Dispose(false); otherwise finalization is suppressed at once.
			if(SdkDiagnostics.InDevelopmentMode)
				m_pStackTrace = new System.Diagnostics.StackTrace();
			else
				GC.SuppressFinalize(this);

			{
				int		nIndexDelaySeconds;
				string	pIndexDelaySeconds;

				pIndexDelaySeconds = System.Configuration.ConfigurationSettings.AppSettings["Spitfire:IndexDelaySeconds"];

				// A missing setting means 15 seconds. A present one is parsed with the invariant
				// culture, and a non-numeric value makes int.Parse throw, which fails
				// construction.
				if(pIndexDelaySeconds == null)
					nIndexDelaySeconds = 15;
				else
					nIndexDelaySeconds = int.Parse(pIndexDelaySeconds,System.Globalization.CultureInfo.InvariantCulture);

				m_nIndexDelaySeconds = nIndexDelaySeconds;
			}
		}
		public static uint						Version2005Beta							{	get {	return(0x00030004);								}	}
		public static uint						VersionInitial2005Release				{	get {	return(0x00030005);						}	}
		/// <summary>
		/// Returns the same value as the property above it.
		/// </summary>
		public static uint						VersionLatest							{	get {	return(0x00030005);						}	}

		/// <summary>
		/// Read from the native connector, so it reflects the open file rather than these
		/// constants.
		/// </summary>
		public unsafe uint						Version									{	get {	return(Module.CSpitfireConnector_GetDataFormatVersion(m_pDocumentQueueConnector));				}	}
		/// <summary>
		/// Builds a minimal row holding only the item id and a placeholder dotted type named
		/// Unknown, both in the Self instance.
		/// </summary>
		public Row							_CreateItemRow(ItemId pItemId)
		{
			Row	pRow = new Row();

			pRow[Item.FieldItemId,ValueInstance.Self] = pItemId;
			pRow[Item.FieldDottedType,ValueInstance.Self] = new DottedType("Unknown");

			return(pRow);
		}
		/// <summary>
		/// Converts the internal id through m_pUserDatabase, so OpenDatabase must have set that
		/// first.
		/// </summary>
		public Row							_CreateItemRow(uint unItemId)
		{
			Row	pRow = new Row();

			pRow[Item.FieldItemId,ValueInstance.Self] = Module.InternalToItemId(m_pUserDatabase,unItemId);
			pRow[Item.FieldDottedType,ValueInstance.Self] = new DottedType("Unknown");

			return(pRow);
		}
		public void BackgroundFreeStreamCallback(InterlockedBool stop,ref bool pDataProcessed)
		{
			// Runs only when the file is not shut down and the flag's CompareExchange reports
			// false. The finally resets the flag even if FreeStreamIfNeeded throws. pDataProcessed
			// is only ever set, never cleared, so a caller can share it across callbacks.
			if(m_bShutdown == false && m_bBackgroundFreeStreamInProgress.CompareExchange(true,false) == false)
			{
				try {
					if(Module.FreeStreamIfNeeded() == true) pDataProcessed = true;
				} finally {
					m_bBackgroundFreeStreamInProgress.Value = false;
				}
			}
		}
		public void _RebuildFullTextIndexCallback(object state)
		{
			// state must be a RebuildFullTextIndexThreadData. Anything else throws
			// InvalidCastException here, before the try, so the window is not closed.
			RebuildFullTextIndexThreadData pData = (RebuildFullTextIndexThreadData)state;
			FullTextIndexRebuildProgress pProgress = pData.Progress;
			try
			{
				// Visible turns true before the window's handle exists; until InvokeRequired does, the reports
				// and the close would run on this thread, against a window still being shown.
				while (!pProgress.Visible || !pProgress.InvokeRequired)
				{
					Thread.Sleep(100);
				}
				// The aggregator sits between the rebuild's progress reports and the window's
				// ReportItemOperationProgress, and is given 2.0 and 95.0 as its range arguments.
				FolderIndexRebuildProgressAggregator pAggregator = new FolderIndexRebuildProgressAggregator(2.0, 95.0, new ItemOperationProgressCallback(pProgress.ReportItemOperationProgress));
				pData.DataStore.RebuildFullTextIndex(new ItemOperationProgressCallback(pAggregator.ItemOperationProgressCallback));
			}
			finally
			{
				// Closes the window whether the rebuild succeeds or throws.
				pProgress.InvokeClose();
			}
		}
		public virtual void						Dispose()								{	Dispose(true);																}
		public void								Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			// A false argument means the object was not disposed explicitly; in development mode
			// that is reported with the construction stack.
			if(!disposing)
				if(SdkDiagnostics.InDevelopmentMode)
					SdkDiagnostics.Fail(
						String.Format("SpitfireFile was not disposed, stack at construction was:\n{0}",
						m_pStackTrace.ToString()));

			// Only the call that flips m_bDisposed from 0 to 1 runs Close, so repeated or
			// concurrent Dispose calls close the file once.
			if(Interlocked.CompareExchange(ref m_bDisposed,1,0) == 0)
				Close();

			// Explicit disposal then suppresses finalization.
			if(disposing)
				GC.SuppressFinalize(this);
		}

		public Database OpenDatabase(
			string pDatabaseIdentifier,
			Database pTrashDatabase
			)
		{
			var retval = OpenDataStore(pDatabaseIdentifier, pTrashDatabase != null);
			// The first database opened becomes the user database; a later one replaces it only
			// when a trash database is supplied.
			if (m_pUserDatabase == null || pTrashDatabase != null) m_pUserDatabase = retval;
			new DataStore(retval as IDatabase, pTrashDatabase);
			return retval;
		}
	}
}
