/*
 * Implements Database on top of an unmanaged CSpitfireConnector. Items are mapped between managed
 * ItemIds and 32-bit entry numbers, where 0 means no item and UInt32.MaxValue means the root.
 * Change rows coming back from the store become ItemAdded, ItemUpdated or ItemRemoved events. A
 * background thread drains a mutex-guarded queue of TermIndexParser objects while a shared counter
 * tracks documents still outstanding, and Close waits on that counter before releasing the
 * connector. Dispose and the finalizer tear down through Close at most once, guarded by an
 * interlocked flag.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.Security;
using System.Threading;
using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
	/// <summary>
	/// Dictionary key that pairs a DottedType with the folder it was registered in, so the same
	/// type can be recorded separately for each folder, including a null folder.
	/// </summary>
	internal class IndexesCreatedTypesHashKey
	{
		public IndexesCreatedTypesHashKey(Garviria.PlugIn.DottedType pType, Odb.IObjFolder pFolder)
		{
			m_pType = pType;
			m_pFolder = pFolder;
		}

		/// <summary>
		/// XOR of both hashes, with a null folder contributing 0, so keys that differ only by a
		/// null folder still hash consistently.
		/// </summary>
		public override int GetHashCode()
		{
			return m_pType.GetHashCode() ^ (m_pFolder == null ? 0 : m_pFolder.GetHashCode());
		}

		public override bool Equals(Object pObject)
		{
			IndexesCreatedTypesHashKey pOtherKey = pObject as IndexesCreatedTypesHashKey;

			if (pOtherKey == null)
			{
				return false;
			}

			// The type is compared by value, but the folder by reference, so two distinct folder
			// objects never match even if they describe the same folder.
			return m_pType.Equals(pOtherKey.m_pType) && m_pFolder == pOtherKey.m_pFolder;
		}

		public Garviria.PlugIn.DottedType m_pType;
		public Odb.IObjFolder m_pFolder;
	}

	/// <summary>
	/// This class provides an implementation of Database.
	/// </summary>
	[SuppressUnmanagedCodeSecurity]
	internal unsafe partial class SpitfireDataStore : Garviria.Data.Database, IDatabase
	{
		/// <summary>
		/// Thread body that parses queued documents one by one and exits once nothing is pending
		/// and no parse has finished for more than five seconds. The mutex is held for every queue
		/// and counter access but released while a parser runs. Every exit path clears
		/// m_pDocumentParserThread.
		/// </summary>
		internal void _ProcessBackgroundDocumentParsing()
		{
			bool bLocked = false;
			DateTime LastParse = DateTime.UtcNow;
			try
			{
				while (true)
				{
					m_pDocumentParserMutex.WaitOne();
					bLocked = true;

					TermIndexParser pParsedItem;
					// Dequeue happens under the mutex; an empty queue yields null, and the loop
					// then only checks whether it may exit.
					pParsedItem = (m_pPendingBackgroundParsers.Count < 1 ? null : m_pPendingBackgroundParsers.Dequeue()) as TermIndexParser;

					if (pParsedItem != null)
					{
						try
						{
							// The lock is dropped during the potentially long parse so other code
							// that takes the mutex is not blocked meanwhile.
							m_pDocumentParserMutex.ReleaseMutex();
							bLocked = false;

							pParsedItem.ParseIndexTerms();

							// LastParse advances only after a successful parse, so a failing parse
							// does not extend the thread's idle lifetime.
							LastParse = DateTime.UtcNow;
						}
						catch (Exception pException)
						{
							Trace.WriteLine(String.Format("Error doing background parsing: {0}", 
								pException.ToString()));
						}
						finally
						{
							// decrement after we reacquire lock (that guarantees decrements don't step on each other)
							m_pDocumentParserMutex.WaitOne();
							bLocked = true;
							m_unPendingDocuments.Decrement();		// done processing this item
						}
					}

					// maintain the pending backgourd parsers for no more than five seconds after
					//	we've processed everything (need to keep it alive while we await new stuff)
					if (m_unPendingDocuments.Value < 1)
					{
						// Example: if the counter is 0 and the last parse ended 6 seconds ago, the
						// thread returns while still holding the mutex, and the outer finally
						// releases it because bLocked is true.
						TimeSpan TimeSinceLastParse = DateTime.UtcNow - LastParse;
						if (TimeSinceLastParse.TotalSeconds > 5)
						{
							// stop this thread
							return;
						}
					}

					// The mutex must be released before sleeping so enqueuers are not blocked for
					// the 100 ms pause.
					m_pDocumentParserMutex.ReleaseMutex();
					bLocked = false;
					
					Thread.Sleep(100);
				}
			}
			catch (Exception pException)
			{
				Trace.WriteLine(String.Format("Exception in _ProcessBackgroundDocumentParsing: {0}", pException.ToString()));
			}
			finally
			{
				// remove self
				m_pDocumentParserThread = null;

				// bLocked tracks ownership so an exception or return never leaves the mutex held
				// by a thread that is ending.
				if (bLocked)
				{
					m_pDocumentParserMutex.ReleaseMutex();
				}
			}
		}

		/// <summary>
		/// Reads the shared counter of outstanding documents; Close polls this to decide how long
		/// to wait.
		/// </summary>
		internal uint _GetPendingBackgroundParsersCount()
		{
			return (uint)m_unPendingDocuments.Value;
		}
		
		public SpitfireDataStore(String id)
		{
			m_pIndexesCreatedTypesHash = new Hashtable();
			m_pId = id;
			m_pUnmanagedConnector = CSpitfireConnector.New();
			m_pDocumentParserMutex = new Mutex();
			m_pPendingBackgroundParsers = new Queue();

			IndexTracker.IndexRegistered += 
				new IndexRegisteredEventHandler(OnIndexRegistered);

			TermIndexTracker.TermIndexRegistered += 
				new TermIndexRegisteredEventHandler(OnTermIndexRegistered);

			m_bDisposed = 0;
			m_pStackTrace = null;

			// Only in development mode is the construction stack kept and the finalizer left
			// active, so an undisposed store can be reported with its origin.
			if (SdkDiagnostics.InDevelopmentMode)
			{
				m_pStackTrace = new StackTrace();
			}
			else
			{
				// don't need the finalizer
				GC.SuppressFinalize(this);
			}

			// An absent setting gives 15; a present value must parse as an integer, or Int32.Parse
			// throws and construction fails.
			String pOverride = ConfigurationSettings.AppSettings["Spitfire:MaxDocumentsQueuedForParsing"];
			m_nMaxDocumentsQueuedForParsing = pOverride == null 
				? 15 : Int32.Parse(pOverride, CultureInfo.InvariantCulture);

			// Boolean.Parse accepts only true or false, in any case; any other text throws.
			String pSuppressOverride = ConfigurationSettings.AppSettings["Spitfire:SuppressParsingAndTermIndexing"];
			m_bSuppressParsingAndTermIndexing = pSuppressOverride == null 
				? false : Boolean.Parse(pSuppressOverride);
		}

		public void OnIndexRegistered(IndexInformation information)
		{
			// When no nucleus is open, the registration is recorded under a null folder.
			Odb.IObjFolder pFolder = m_pUnmanagedConnector.m_pNucleus != null
						? m_pUnmanagedConnector.m_pNucleus._objFolder : null;

			// The indexer keeps a second registration of the same type for the same folder from throwing.
			m_pIndexesCreatedTypesHash[new IndexesCreatedTypesHashKey(information.DottedType, pFolder)] =
				ItemTypeCreation.IndexAdapterCreated;
		}

		public void OnTermIndexRegistered(TermIndexInformation information)
		{
		}

		public CSpitfireConnector UnmanagedConnector()
		{
			return m_pUnmanagedConnector;
		}

		public override String ToString()
		{
			return m_pId;
		}

		/// <summary>
		/// In development mode a finalizer call (disposing false) reports the stack captured at
		/// construction. The CompareExchange then lets only the first caller unsubscribe, close and
		/// dispose the base.
		/// </summary>
		public new void Dispose(bool disposing)
		{
			if (!disposing && SdkDiagnostics.InDevelopmentMode)
			{
				SdkDiagnostics.Fail(String.Format("SpitfireDataStore was not disposed, stack at construction was:\n{0}", this.m_pStackTrace.ToString()));
			}

			// Close also sets this flag to 1, so after an explicit Close this block, including
			// base.Dispose, no longer runs.
			if (Interlocked.CompareExchange(ref m_bDisposed, 1, 0) == 0)
			{
				IndexTracker.IndexRegistered -= 
					new IndexRegisteredEventHandler(OnIndexRegistered);

				TermIndexTracker.TermIndexRegistered -= 
					new TermIndexRegisteredEventHandler(OnTermIndexRegistered);

				// Delegate removal matches by target and method, so the new delegate instances
				// above remove the handlers added in the constructor.
				Close();

				base.Dispose(disposing);
			}
		}

		public override void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		~SpitfireDataStore()
		{
			Dispose(false);
		}

		/// <summary>
		/// Maps a global Guid to a SpitfireItemId. The universal root uses the reserved entry
		/// UInt32.MaxValue, and a connector result of 0 means the Guid is unknown, giving null.
		/// </summary>
		protected override Data.DatabaseItemId GetDatabaseItemId(Guid globalItemId)
		{
			uint unDictionaryEntry;

			if (globalItemId == Data.ItemId.UniversalRootItemGlobalId)
			{
				unDictionaryEntry = UInt32.MaxValue;
			}
			else
			{
				_GUID guid = Utilities.UnmanageGuid(globalItemId);
				unDictionaryEntry = m_pUnmanagedConnector.GetGlobalEntryNumber(guid);
				if (unDictionaryEntry == 0)
				{
					return null;
				}
			}

			return new SpitfireItemId(unDictionaryEntry);
		}

		public Data.ItemId RegisterNonPersistentItemId(_GUID guid)
		{
			Guid managed_guid = Utilities.ManageGuid(guid);
			return base.RegisterNonPersistentItemId(managed_guid);
		}

		public void PersistItemId(Data.ItemId itemId, uint unItemId)
		{
			Data.DatabaseItemId pDatabaseItemId = new SpitfireItemId(unItemId);
			base.PersistItemId(itemId, pDatabaseItemId);
		}
			
		public new void UnpersistItemId(Data.ItemId itemId, Guid globalItemId)
		{
			base.UnpersistItemId(itemId, globalItemId);
		}

		/// <summary>
		/// Converts a store entry number back to an ItemId: 0 gives null, UInt32.MaxValue gives
		/// RootItem, and anything else is registered with Guid.Empty as its global id.
		/// </summary>
		public Data.ItemId _InternalToItemId(uint unItemId)
		{
			if (unItemId == 0)
			{
				// empty
				return null;
			}
			
			if (unItemId == UInt32.MaxValue)
			{
				// root
				return RootItem;
			}

			return RegisterItemId(new SpitfireItemId(unItemId), Guid.Empty);
		}
			
		public Data.ItemId _InternalToItemId(uint unItemId, Guid guidGlobalId)
		{
			if (unItemId == 0)
			{
				// empty
				return null;
			}
			
			if (unItemId == UInt32.MaxValue)
			{
				// root
				return RootItem;
			}

			// Same mapping as the overload above, but registers the entry with the given global
			// id.
			return RegisterItemId(new SpitfireItemId(unItemId), guidGlobalId);
		}
			
		/// <summary>
		/// Inverse of _InternalToItemId. The root maps to UInt32.MaxValue and an id owned by
		/// another registered database maps to 0. An id whose Database equals Null is first
		/// resolved through GetItemId by its global Guid.
		/// </summary>
		public uint _ItemIdToInternal(Data.ItemId pItemId)
		{
			if (pItemId == RootItem)
			{
				// remember root is a special case that we'd 
				// prefer never to write out anywhere
				// though can only ever see it over protocol
				return UInt32.MaxValue;
			}
			else if (pItemId.Database != this)
			{
				if (pItemId.Database == Null)
				{
					// unregistered item id, register it!
					Guid guidItem = pItemId.GlobalItemId;
					pItemId = GetItemId(guidItem);
				}
				else 
				{
					return 0;
				}
			}

			SpitfireItemId pSpitfireItemId;
			pSpitfireItemId = pItemId.DatabaseItemId as SpitfireItemId;
			if (pSpitfireItemId == null)
			{
				// The id belongs here but carries no SpitfireItemId, so 0xfffffffe is returned, a
				// value distinct from both 0 and the root's UInt32.MaxValue.
				return 0xfffffffe;
			}

			return pSpitfireItemId.m_unFolderEntryNumber;
		}

		public CPFFolder RootFolder()
		{
			return m_pUnmanagedConnector.m_pFolder;
		}

		public CPageMgr PageFile()
		{
			return m_pUnmanagedConnector.m_pPageMgr;
		}

		/// <summary>
		/// Entries that are not Data.Row are skipped without error.
		/// </summary>
		public void _ReportChangeNotifications(ArrayList pChangeData, Guid guidItem)
		{
			// do some processing of the change data...
			for (int i = 0; i < pChangeData.Count; i++)
			{
				if (pChangeData[i] as Data.Row != null)
				{
					_ReportChangeNotification(pChangeData[i] as Data.Row);
				}
			}
		}

		public void _ReportChangeNotification(Data.Row pRow)
		{
			bool bExists, bPreviouslyExisted;
			Data.ItemId pItemId = pRow[Data.Item.FieldItemId] as Data.ItemId;

			// A local item id of 0 in an instance means the item did not exist in that state, so
			// the previous and current values decide removal, addition or update.
			bPreviouslyExisted = (LocalItemId.GetLocalItemId(pRow, Data.ValueInstance.Previous) == 0) ? false : true;
			bExists = (LocalItemId.GetLocalItemId(pRow, Data.ValueInstance.Current) == 0) ? false : true;

			// For a removed item, the link and ancestry fields are set to empty arrays, and the
			// row is marked incomplete.
			if (!bExists)
			{
				Data.Link[] tLinks = new Data.Link[0];
				pRow.HasAllFields = false;
				pRow[Data.Item.FieldLinks, Data.ValueInstance.Current] = tLinks;

				Data.ItemId[] tAncestors = new Data.ItemId[0];
				pRow[Data.Item.FieldActiveAncestors, Data.ValueInstance.Current] = tAncestors;

				Data.ItemId[] tDescendants = new Data.ItemId[0];
				pRow[Data.Item.FieldActiveDescendants, Data.ValueInstance.Current] = tDescendants;
			}
			else
			{
				// Example: previous id 0 and current id 7 is an addition and marks the row
				// complete; both nonzero is an update, marked incomplete because those fields were
				// not filled.
				if (!bPreviouslyExisted)
				{
					// it wasn't complete last time, so, it is now
					pRow.HasAllFields = true;
				}
				else
				{
					// this must be incomplete, since we didn't provide this information
					pRow.HasAllFields = false;
				}
			}

			// the local item id doesn't really need to remain part of the item (nor would be know how to persist it should it make it that far)
			LocalItemId.RemoveLocalItemId(pRow, Data.ValueInstance.Current);
			LocalItemId.RemoveLocalItemId(pRow, Data.ValueInstance.Previous);

			// HasFiles is false only for a newly added item (previous 0, current nonzero) and true
			// for updates and removals.
			Module.SetHasFiles(pRow, !(!bPreviouslyExisted && bExists));
			// The row is frozen before any handler sees it, so subscribers cannot change the event
			// data.
			pRow.SetReadOnly();

			// Exactly one event is raised, chosen by the same two flags: removed if the item is
			// gone now, added if it did not exist before, otherwise updated.
			if (!bExists)
			{
				if (ItemRemoved != null)
					ItemRemoved(this, new ItemRemovedEventArgs(pItemId));
			}
			else if (!bPreviouslyExisted)
			{
				if (ItemAdded != null)
					ItemAdded(this, new ItemEventArgs(Data.Item.Load(pRow)));
			}
			else
			{
				if (ItemUpdated != null)
					ItemUpdated(this, new ItemEventArgs(Data.Item.Load(pRow)));
			}
		}

		public void ReportDatabaseDirtied()
		{
			if (Dirtied != null)
				Dirtied(this, new DatabaseItemEventArgs(RootItem));
		}

		public void ReportDatabaseAbnormallyClosed(Exception pException)
		{
			// Blobs are closed before the database is closed, so streams still open over
			// the page file stop using it.
			Module.CloseSpitfireBlobs(PageFile());
			// Closing before raising AbnormallyClosed means handlers see a store whose connector
			// is already released.
			Close();

			if (AbnormallyClosed != null)
				AbnormallyClosed(this, new DatabaseAbnormallyClosedEventArgs(this, pException));
		}

		public void ReportDatabaseFlushed()
		{
			if (Flushed != null)
				Flushed(this, new DatabaseItemEventArgs(RootItem));
		}

		public void ReportItemIndexing(Data.ItemId pItemId)
		{
			if (ItemIndexing != null)
				ItemIndexing(this, new DatabaseItemEventArgs(pItemId));
		}

		public void ReportItemIndexingCompleted(Data.ItemId pItemId)
		{
			if (ItemIndexingCompleted != null)
				ItemIndexingCompleted(this, new DatabaseItemEventArgs(pItemId));
		}
		
		public override String Name
		{
			get
			{
				return m_pId;
			}
		}

		public override Data.ItemId[] QueryForTransferOrDelete(Data.ItemId pBaseItemId, ItemTransferOption transferOption) { return _QueryForTransferOrDelete(pBaseItemId, transferOption); }
		public override void PurgeItems(Data.ItemId[] items, Data.ItemOperationProgressCallback pProgress) { _PurgeItems(items, pProgress); }
		public override void TransferItems(Data.ItemId[] items, Data.Database pDestination, bool overwriteDependentItemCollisionsInDestination, Data.ItemOperationProgressCallback pProgress) { _TransferItems(items, pDestination, overwriteDependentItemCollisionsInDestination, pProgress); }

		/// <summary>
		/// Waits for pending background parses, then releases the connector and unsubscribes from
		/// the registration events. Calling it again skips the connector teardown because the field
		/// is then null.
		/// </summary>
		public override void Close()
		{
			if (_GetPendingBackgroundParsersCount() > 0)
			{
				DateTime start = DateTime.Now;
				// The wait is capped at five minutes, polling every 100 ms; documents still
				// pending after that are abandoned and the connector is closed anyway.
				TimeSpan timeout = new TimeSpan(0, 0, 5, 0);
				DateTime end = start.Add(timeout);

				do
				{
					DateTime time = DateTime.Now;

					if(time >= end)
					{
						break;
					}

					Thread.Sleep(100);
				}
				while(_GetPendingBackgroundParsersCount() > 0);
			}

			if (m_pUnmanagedConnector != null)
			{
				// The local copy is closed and deleted, and the field is cleared afterwards, so
				// the connector is deleted only once.
				CSpitfireConnector pWorkCopy = m_pUnmanagedConnector;
				pWorkCopy.Close();
				CSpitfireConnector.Delete(pWorkCopy);
				m_pUnmanagedConnector = null;
			}

			IndexTracker.IndexRegistered -= 
				new IndexRegisteredEventHandler(OnIndexRegistered);

			TermIndexTracker.TermIndexRegistered -= 
				new TermIndexRegisteredEventHandler(OnTermIndexRegistered);

			// Marks the store disposed so a later Dispose skips its own teardown.
			Interlocked.Exchange(ref m_bDisposed, 1);
		}

		public override event DataStoreItemEventHandler ItemAdded;
		public override event DataStoreItemEventHandler ItemUpdated;
		public override event DataStoreItemRemovedEventHandler ItemRemoved;
		public override event DataStoreEventHandler Dirtied;
		public override event DataStoreAbnormallyClosedEventHandler AbnormallyClosed;
		public override event DataStoreEventHandler Flushed;
		public override event DataStoreEventHandler ItemIndexing;
		public override event DataStoreEventHandler ItemIndexingCompleted;

		private String m_pId;

		// string - to IndexesCreatedTypesHashKey; object of ItemTypeCreation
		private Hashtable m_pIndexesCreatedTypesHash;

		private CSpitfireConnector m_pUnmanagedConnector;
		private Mutex m_pDocumentParserMutex;
		private Thread m_pDocumentParserThread;
		private Queue m_pPendingBackgroundParsers;		// of TermIndexParser
		/// <summary>
		/// Incremented elsewhere and decremented by the parser thread only while it holds
		/// m_pDocumentParserMutex, so decrements never overlap.
		/// </summary>
		private InterlockedInt m_unPendingDocuments;

		private StackTrace m_pStackTrace;

		/// <summary>
		/// Stored as an int, not a bool, so Interlocked.CompareExchange and Exchange can use it as
		/// a once-only flag.
		/// </summary>
		private int m_bDisposed;

		// tweak available via config!
		private int m_nMaxDocumentsQueuedForParsing;
		/// <summary>
		/// Both settings are read once in the constructor from the application's appSettings.
		/// </summary>
		private bool m_bSuppressParsingAndTermIndexing;
	}
}
