/*
 * Holds read-only streams on an item's term-indexed blob fields open for the parser's lifetime and
 * brackets its work in a page-manager transaction. The constructor opens the streams for the add
 * and remove value instances. Start opens the transaction and queues the parser on the data store.
 * Dispose ends the transaction and closes the streams, and does so once only.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Collections;
using System.Threading;
using Garviria.PlugIn;
using Garviria.Data;

namespace Garviria.Base
{
	internal class TermIndexParser : IDisposable {
		private	StackTrace		m_pStackTrace				= null;
		private	int				m_bDisposed					= 0;
		private	bool			m_bTransactionStarted		= false;
		private	uint			m_unItemId					= 0;
		private	Row				m_pRow						= null;
		private	ValueInstance	m_addValueInstance			= ValueInstance.Published;
		private	ValueInstance	m_removeValueInstance		= ValueInstance.Published;
		private	SpitfireDataStore		m_pDataStore				= null;
		private	unsafe CPageMgr*			m_pPageFile					= null;
		private	ArrayList		m_pList						= null;
		private	Stream			m_pAddDocumentStream		= null;
		private	Stream			m_pRemoveDocumentStream		= null;
		private void OpenStreamsToPreventRemoval(ValueInstance instance)
		{
			TermIndexInformation[]	p;
			int						i;

			// Looks up the term indexes for the row's dotted type in that instance; each indexed
			// field holding a Blob adds one open stream to m_pList.
			p = TermIndexTracker.TermIndexesForDottedType((DottedType)m_pRow[Item.FieldDottedType,instance]);
			for(i = 0;i < p.Length;i++)
			{
				FieldId			pFieldId;
				Blob			pTextBlob;
				Stream			pStream;

				pFieldId = p[i].FieldId;
				pTextBlob = m_pRow[pFieldId,instance] as Blob;
				// IsAssignableFrom accepts a Blob field type or any base type of Blob, and the
				// as-cast further requires the stored value to be a Blob.
				if(pFieldId.FieldType.IsAssignableFrom(typeof(Blob)) && pTextBlob != null) {
					pStream = pTextBlob.Open(BlobAccess.ReadOnly,FileShare.Read);
					m_pList.Add(pStream);
				}
			}
		}
		private void _Start(uint unItemId)
		{
			// uint.MaxValue means no new id, so the constructor's id stays.
			if(unItemId != uint.MaxValue) m_unItemId = unItemId;
		}
		public unsafe TermIndexParser(uint unItemId,Row pRow,ValueInstance addValueInstance,ValueInstance removeValueInstance,SpitfireDataStore pDataStore,CPageMgr* pPageFile)
		{
			m_bTransactionStarted = false;
			m_unItemId = unItemId;
			m_pRow = pRow.Clone();
			m_addValueInstance = addValueInstance;
			m_removeValueInstance = removeValueInstance;
			m_pPageFile = pPageFile;
			m_pDataStore = pDataStore;
			m_pList = new ArrayList();

			// Row.NoDocument marks an instance with nothing to read, so no streams are opened for
			// it.
			if(m_addValueInstance != Row.NoDocument) OpenStreamsToPreventRemoval(m_addValueInstance);
			if(m_removeValueInstance != Row.NoDocument) OpenStreamsToPreventRemoval(m_removeValueInstance);

			m_bDisposed = 0;
			m_pStackTrace = null;
			if(SdkDiagnostics.InDevelopmentMode)
				m_pStackTrace = new StackTrace();
			else
				GC.SuppressFinalize(this);
		}
		public unsafe void Start(uint unItemId)
		{
			_Start(unItemId);

			// The transaction opens before the parser is queued, and the flag tells Dispose it
			// must end the transaction.
			Module.CPageMgr__BeginTransaction(m_pPageFile);
			m_bTransactionStarted = true;

			m_pDataStore._QueueTermIndexParser(this);
		}
		public void Start()
		{
			Start(uint.MaxValue);
		}
		public virtual void Dispose()
		{
			Dispose(true);
		}
		public unsafe void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)] bool disposing)
		{
			if(!disposing)
				if(SdkDiagnostics.InDevelopmentMode)
					SdkDiagnostics.Fail(String.Format("TermIndexParser was not disposed, stack at construction was:\n{0}",m_pStackTrace.ToString()));

			// The interlocked swap lets only the first Dispose release resources; later or
			// concurrent calls skip straight to finalizer suppression.
			if(Interlocked.CompareExchange(ref m_bDisposed,1,0) == 0) {
				if(m_bTransactionStarted) {
					Module.CPageMgr__EndTransaction(m_pPageFile);
					m_bTransactionStarted = false;
				}

				if(m_pList != null) {
					int i;

					for(i = 0;i < m_pList.Count;i++)
						((m_pList[i]) as IDisposable).Dispose();

					m_pList.Clear();
					m_pList = null;
				}

				m_pPageFile = null;
			}

			if(disposing)
				GC.SuppressFinalize(this);
		}
	}
}
