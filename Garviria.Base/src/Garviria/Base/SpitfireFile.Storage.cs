using System;
using System.Collections;
using System.Threading;
using System.Windows.Forms;
using Garviria.Data;

namespace Garviria.Base
{
	/// <summary>
	/// Opening, creating, flushing and closing the file, its data stores, and the index rebuilds, over
	/// the managed storage engine.
	/// </summary>
	public partial class SpitfireFile
	{
		/// <summary>
		/// Creates a new Spitfire file in the latest format and opens it; an existing file is not
		/// overwritten.
		/// </summary>
		public void Create(string pFilename)
		{
			CPageMgr pPageMgr = CPageMgr.Create(pFilename, VersionLatest);
			_Open(pFilename, pPageMgr, false);
		}

		public void Open(string pFilename)
		{
			Open(pFilename, false);
		}

		/// <summary>
		/// Opens a Spitfire file; throws FileNotFoundException, PathNotFoundException,
		/// IncorrectFileTypeException, FormatTooNewException, UpgradeRequiredException or
		/// FileAlreadyOpenException when it cannot.
		/// </summary>
		public void Open(string pFilename, bool bReadOnly)
		{
			CPageMgr pPageMgr = CPageMgr.Open(pFilename, bReadOnly);
			_Open(pFilename, pPageMgr, bReadOnly);
		}

		private void _Open(string pFilename, CPageMgr pPageMgr, bool bReadOnly)
		{
			m_pDocumentQueueConnector = CSpitfireConnector.New();
			m_pDocumentQueueConnector.Connect(pPageMgr, null);
			m_pFilename = pFilename;
			m_bReadOnly = bReadOnly;
			m_databaseId = pPageMgr.m_guidFile;
			m_StartupDateTime = DateTime.Now;
			m_bShutdown = false;
		}

		public string							Filename								{	get {	return(m_pFilename);								}	}
		public bool								ReadOnly								{	get {	return(m_bReadOnly);								}	}
		public Guid								DatabaseId								{	get {	return(m_databaseId);								}	}

		/// <summary>
		/// The data store of the database with this identifier in the file, made when the file does
		/// not hold it yet; one data store per identifier while the file is open.
		/// </summary>
		internal Database OpenDataStore(string pDatabaseIdentifier, bool bHasTrash)
		{
			if (m_pDocumentQueueConnector == null)
				throw new InvalidOperationException("The Spitfire file is not open.");

			SpitfireDataStore pDataStore = m_pDatabaseHash[pDatabaseIdentifier] as SpitfireDataStore;
			if (pDataStore == null)
			{
				pDataStore = new SpitfireDataStore(pDatabaseIdentifier);
				pDataStore.UnmanagedConnector().Connect(m_pDocumentQueueConnector.m_pPageMgr, pDatabaseIdentifier);
				m_pDatabaseHash[pDatabaseIdentifier] = pDataStore;
			}
			return pDataStore;
		}

		/// <summary>
		/// Writes what changed to the file; each data store reports Flushed.
		/// </summary>
		public void Flush()
		{
			if (m_pDocumentQueueConnector == null)
				return;
			m_bBackgroundFlushInProgress.Value = true;
			try
			{
				if (m_pDocumentQueueConnector.m_pPageMgr.Flush())
				{
					m_dtLastCommit = DateTime.Now;
					foreach (Database pDatabase in m_pDatabaseHash.Values)
						Module.NotifyDirtyStatusChanged(pDatabase, false);
				}
			}
			catch (System.IO.IOException pException)
			{
				// The file can no longer be written: its data stores are closed and report it.
				foreach (SpitfireDataStore pDataStore in new ArrayList(m_pDatabaseHash.Values))
					pDataStore.ReportDatabaseAbnormallyClosed(pException);
				throw;
			}
			finally
			{
				m_bBackgroundFlushInProgress.Value = false;
			}
		}

		/// <summary>
		/// Closes the data stores (waiting for their background parsing) and writes and closes the file.
		/// </summary>
		public void Close()
		{
			m_bShutdown = true;
			foreach (SpitfireDataStore pDataStore in new ArrayList(m_pDatabaseHash.Values))
				pDataStore.Dispose();
			m_pDatabaseHash.Clear();
			m_pUserDatabase = null;

			if (m_pDocumentQueueConnector != null)
			{
				CSpitfireConnector pWorkCopy = m_pDocumentQueueConnector;
				m_pDocumentQueueConnector = null;
				pWorkCopy.m_pPageMgr.Close();
				CSpitfireConnector.Delete(pWorkCopy);
			}
		}

		/// <summary>
		/// Rebuilds the full-text index of a database of this file, showing its progress window.
		/// </summary>
		public void RebuildFullTextIndex(Database pDatabase)
		{
			RebuildFullTextIndexThreadData pData = new RebuildFullTextIndexThreadData();
			pData.DataStore = (SpitfireDataStore)pDatabase;
			using (pData.Progress = new FullTextIndexRebuildProgress())
			{
				ThreadPool.QueueUserWorkItem(new WaitCallback(_RebuildFullTextIndexCallback), pData);
				pData.Progress.ShowDialog();
			}
		}

		/// <summary>
		/// Rebuilds the lookup indexes of a database of this file, showing its progress window.
		/// </summary>
		public void Reindex(Database pDatabase)
		{
			ReindexThreadData pData = new ReindexThreadData();
			pData.Connector = ((SpitfireDataStore)pDatabase).UnmanagedConnector();
			using (pData.Progress = new ReindexProgress())
			{
				ThreadPool.QueueUserWorkItem(new WaitCallback(_ReindexCallback), pData);
				pData.Progress.ShowDialog();
			}
		}

		/// <summary>
		/// Runs on a worker thread once the window shows; the window is closed even if the rebuild throws.
		/// </summary>
		public void _ReindexCallback(object state)
		{
			ReindexThreadData pData = (ReindexThreadData)state;
			ReindexProgress pProgress = pData.Progress;
			try
			{
				// Visible turns true before the window's handle exists; until InvokeRequired does, the reports
				// and the close would run on this thread, against a window still being shown.
				while (!pProgress.Visible || !pProgress.InvokeRequired)
				{
					Thread.Sleep(100);
				}
				lock (pData.Connector.m_pPageMgr.m_pLock)
				{
					pData.Connector.m_pFolder.Reindex(new ItemOperationProgressCallback(pProgress.ReportItemOperationProgress));
				}
			}
			finally
			{
				pProgress.InvokeClose();
			}
		}
	}
}
