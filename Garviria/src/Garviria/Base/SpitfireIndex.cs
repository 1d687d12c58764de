/*
 * Holds a term index over a stream and the parser that carries one item's row into the data
 * store's queue. A TermIndexParser keeps a cloned row. For each add or remove value instance that
 * is not -1, it opens read streams on the blob fields that term indexes cover for the row's dotted
 * type. Start records the item id, begins a page-file transaction and queues the parser with the
 * data store. Dispose runs its cleanup once, through an interlocked flag. It ends the transaction
 * if Start began one, disposes the held streams and drops the page file.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
   [SuppressUnmanagedCodeSecurityAttribute]
   class SpitfireIndex : ITermIndex
   {
      public SpitfireIndex(Stream pStream)
      {
         m_pStream = pStream;
         m_pTermHash = new Hashtable();
      }
      Stream m_pStream;
      Hashtable m_pTermHash;
   }
}

namespace Garviria.Base {
	unsafe partial class TermIndexParser : System.IDisposable  {
		
		/// <summary>
		/// Call this after construction. Setting m_bTransactionStarted right after
		/// BeginPageFileTransaction is what makes Dispose end the transaction later.
		/// </summary>
		public void Start(uint unItemId)  {
			this._Start(unItemId);
			Module.BeginPageFileTransaction(m_pPageFile);
			this.m_bTransactionStarted = true;
			this.m_pDataStore._QueueTermIndexParser(this);
		}
		
		public void Start()  {
			// uint.MaxValue tells _Start to keep the item id given to the constructor.
			this.Start(uint.MaxValue);
		}
		
		public virtual void Dispose() {
			this.Dispose(true);
		}
		
		public void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)  {
			if(!(disposing) && Garviria.Base.SdkDiagnostics.InDevelopmentMode) {
				Garviria.Base.SdkDiagnostics.Fail(System.String.Format("TermIndexParser was not disposed, stack at construction was:\n{0}", this.m_pStackTrace.ToString()));
			}
			// Only the first Dispose call gets past the swap from 0 to 1, so the transaction is
			// ended and the streams are disposed once.
			if(System.Threading.Interlocked.CompareExchange(ref this.m_bDisposed, 1, 0) == 0) {
				if(this.m_bTransactionStarted) {
					Module.EndPageFileTransaction(m_pPageFile);
					this.m_bTransactionStarted = false;
				}
				if(this.m_pList != null) {
					// Disposing each held stream releases the reads opened in
					// OpenStreamsToPreventRemoval.
					for(int nIndex = 0; nIndex < this.m_pList.Count; ++nIndex) {
						(this.m_pList[nIndex] as System.IO.Stream).Dispose();
					}
					this.m_pList.Clear();
					this.m_pList = null;
				}
				m_pPageFile = null;
			}
			if(disposing) {
				System.GC.SuppressFinalize(this);
			}
		}
		
		private System.Diagnostics.StackTrace m_pStackTrace;
		private int m_bDisposed;
		private bool m_bTransactionStarted;
		private uint m_unItemId;
		private Garviria.Data.Row m_pRow;
		private Garviria.Data.ValueInstance m_addValueInstance;
		private Garviria.Data.ValueInstance m_removeValueInstance;
		private Garviria.Base.SpitfireDataStore m_pDataStore;
		private CPageMgr m_pPageFile;
		private System.Collections.ArrayList m_pList;
		private System.IO.Stream m_pAddDocumentStream;
		private System.IO.Stream m_pRemoveDocumentStream;
		
		private void OpenStreamsToPreventRemoval(Garviria.Data.ValueInstance tmpInstance) {
			// Looks up the term indexes for the row's dotted type in the given instance. The row
			// value must be a DottedType, or the cast throws.
			TermIndexInformation[] aIndexInfo = TermIndexTracker.TermIndexesForDottedType((Garviria.PlugIn.DottedType)this.m_pRow[Garviria.Data.Item.FieldDottedType, tmpInstance]);
			for(int nIndex = 0; nIndex < aIndexInfo.Length; ++nIndex) {
				Garviria.Data.FieldId tmpFieldId = aIndexInfo[nIndex].FieldId;
				Garviria.Data.Blob tmpBlob = (this.m_pRow[tmpFieldId, tmpInstance] as Garviria.Data.Blob);
				// A field gets a stream only if its type accepts a Blob and its value is a Blob.
				// For example, a null blob value is skipped.
				if(((tmpFieldId.FieldType.IsAssignableFrom(typeof(Garviria.Data.Blob))) && (tmpBlob != null))) {
					// Opened for reading with FileShare.Read and kept in m_pList until Dispose, so
					// the blob stays open for the parser's lifetime.
					System.IO.Stream pStream = tmpBlob.Open(Garviria.Data.BlobAccess.Read, System.IO.FileShare.Read);
					this.m_pList.Add(pStream);
				}
			}
		}
		
		private void _Start(uint unItemId)  {
			// Any value except uint.MaxValue replaces m_unItemId.
			if(unItemId != uint.MaxValue) {
				this.m_unItemId = unItemId;
			}
		}
		
		public TermIndexParser(uint unItemId, Garviria.Data.Row pRow, Garviria.Data.ValueInstance addValueInstance, Garviria.Data.ValueInstance removeValueInstance, Garviria.Base.SpitfireDataStore pDataStore, CPageMgr pPageFile) {
			this.m_bTransactionStarted = false;
			this.m_unItemId = unItemId;
			this.m_pRow = pRow.Clone();
			this.m_addValueInstance = addValueInstance;
			this.m_removeValueInstance = removeValueInstance;
			this.m_pPageFile = pPageFile;
			this.m_pDataStore = pDataStore;
			this.m_pList = new System.Collections.ArrayList();
			// A value of -1 skips stream opening for that instance. For example, addValueInstance
			// -1 with removeValueInstance 2 opens streams for instance 2 only.
			if(((int)this.m_addValueInstance != -1)) {
				this.OpenStreamsToPreventRemoval(this.m_addValueInstance);
			}
			if(((int)this.m_removeValueInstance != -1)) {
				this.OpenStreamsToPreventRemoval(this.m_removeValueInstance);
			}
			this.m_bDisposed = 0;
			this.m_pStackTrace = null;
			// As in SpitfireFile, development mode keeps the construction stack and finalization.
			// Any other mode suppresses finalization at once.
			if(Garviria.Base.SdkDiagnostics.InDevelopmentMode) {
				this.m_pStackTrace = new System.Diagnostics.StackTrace();
			}
			else {
				System.GC.SuppressFinalize(this);
			}
		}
	}
}
