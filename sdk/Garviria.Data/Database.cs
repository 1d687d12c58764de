using System;
using System.Collections;
using Garviria.PlugIn;

namespace Garviria.Data
{
	public delegate void ItemOperationProgressCallback(double percentComplete);

	public delegate void DataStoreItemEventHandler(object sender, ItemEventArgs e);
	public delegate void DataStoreItemRemovedEventHandler(object sender, ItemRemovedEventArgs e);
	public delegate void DataStoreEventHandler(object sender, DatabaseItemEventArgs e);
	public delegate void DataStoreAbnormallyClosedEventHandler(object sender, DatabaseAbnormallyClosedEventArgs e);

	/// <summary>
	/// An item was added or updated; Item holds its new values.
	/// </summary>
	public class ItemEventArgs : EventArgs
	{
		private Item fItem;
		public ItemEventArgs(Item item) { fItem = item; }
		public Item Item { get { return fItem; } }
	}

	public class ItemRemovedEventArgs : EventArgs
	{
		private ItemId fItemId;
		public ItemRemovedEventArgs(ItemId itemId) { fItemId = itemId; }
		public ItemId ItemId { get { return fItemId; } }
	}

	/// <summary>
	/// Something happened to the database or to one of its items (the root item stands for the
	/// database as a whole).
	/// </summary>
	public class DatabaseItemEventArgs : EventArgs
	{
		private ItemId fItemId;
		public DatabaseItemEventArgs(ItemId itemId) { fItemId = itemId; }
		public ItemId ItemId { get { return fItemId; } }
	}

	public class DatabaseAbnormallyClosedEventArgs : EventArgs
	{
		private Database fDatabase;
		private Exception fException;
		public DatabaseAbnormallyClosedEventArgs(Database database, Exception exception) { fDatabase = database; fException = exception; }
		public Database Database { get { return fDatabase; } }
		public Exception Exception { get { return fException; } }
	}

	/// <summary>
	/// Which items go along when an item is transferred or deleted.
	/// </summary>
	public enum ItemTransferOption
	{
		ItemOnly = 0,
		ItemAndDescendants = 1,
	}

	/// <summary>
	/// A full-text index of terms.
	/// </summary>
	public interface ITermIndex
	{
	}

	/// <summary>
	/// The storage a database's items are kept in: what Database's GetItem, SaveItem, DeleteItem
	/// and Query hand their work to.
	/// </summary>
	public interface IDatabase
	{
		/// <summary>
		/// The item's row with the columns asked for (all of them when columns is null), or
		/// null when the database holds no such item.
		/// </summary>
		Row Load(ItemId itemId, ColumnMap columns);

		/// <summary>
		/// Adds or updates the item the row describes.
		/// </summary>
		void Store(Row row);

		void Delete(ItemId itemId);

		RowCollection Query(SqlQueryWithParameters query);
	}

	/// <summary>
	/// Joins a database to the storage that does its work and to the database its deleted items
	/// go to. Made once when the database is opened; the database keeps it.
	/// </summary>
	public class DataStore
	{
		private IDatabase fStorage;
		private Database fTrashDatabase;

		public DataStore(IDatabase storage, Database trashDatabase)
		{
			if (storage == null)
				throw new ArgumentNullException("storage");
			fStorage = storage;
			fTrashDatabase = trashDatabase;

			Database pDatabase = storage as Database;
			if (pDatabase != null)
				pDatabase.fDataStore = this;
		}

		public IDatabase Storage { get { return fStorage; } }
		public Database TrashDatabase { get { return fTrashDatabase; } }
	}

	/// <summary>
	/// A database of items. It hands out one ItemId per item (looked up by the database's own
	/// key or by global id), raises the change events and passes loads, stores, deletes and
	/// queries to its storage.
	/// </summary>
	public abstract class Database : IDisposable
	{
		/// <summary>
		/// The database of item ids that belong to no database yet.
		/// </summary>
		public static readonly Database Null = new NullDatabase();

		// DatabaseItemId to ItemId, Guid to ItemId
		private Hashtable fItemIdsByDatabaseItemId = new Hashtable();
		private Hashtable fItemIdsByGlobalId = new Hashtable();
		private ItemId fRootItem;
		internal DataStore fDataStore;

		protected Database()
		{
		}

		public abstract string Name { get; }

		/// <summary>
		/// The item every other item of the database hangs below.
		/// </summary>
		public ItemId RootItem
		{
			get
			{
				lock (fItemIdsByGlobalId)
				{
					if (fRootItem == null)
					{
						DatabaseItemId pDatabaseItemId = GetDatabaseItemId(ItemId.UniversalRootItemGlobalId);
						fRootItem = pDatabaseItemId != null
							? RegisterItemId(pDatabaseItemId, ItemId.UniversalRootItemGlobalId)
							: RegisterNonPersistentItemId(ItemId.UniversalRootItemGlobalId);
					}
					return fRootItem;
				}
			}
		}

		/// <summary>
		/// The id of the item with the global id: the stored item's when the database holds it,
		/// else an id not stored yet.
		/// </summary>
		public ItemId GetItemId(Guid globalItemId)
		{
			lock (fItemIdsByGlobalId)
			{
				ItemId pItemId = (ItemId)fItemIdsByGlobalId[globalItemId];
				if (pItemId != null)
					return pItemId;
			}
			DatabaseItemId pDatabaseItemId = GetDatabaseItemId(globalItemId);
			if (pDatabaseItemId != null)
				return RegisterItemId(pDatabaseItemId, globalItemId);
			return RegisterNonPersistentItemId(globalItemId);
		}

		/// <summary>
		/// The database's key of the item with the global id, or null when it holds no such item.
		/// </summary>
		protected abstract DatabaseItemId GetDatabaseItemId(Guid globalItemId);

		/// <summary>
		/// The one ItemId of a stored item. A global id given here is recorded for it.
		/// </summary>
		protected ItemId RegisterItemId(DatabaseItemId databaseItemId, Guid globalItemId)
		{
			if (databaseItemId == null)
				throw new ArgumentNullException("databaseItemId");
			lock (fItemIdsByGlobalId)
			{
				ItemId pItemId = (ItemId)fItemIdsByDatabaseItemId[databaseItemId];
				if (pItemId == null && globalItemId != Guid.Empty)
				{
					pItemId = (ItemId)fItemIdsByGlobalId[globalItemId];
					if (pItemId != null)
					{
						pItemId.DatabaseItemId = databaseItemId;
						fItemIdsByDatabaseItemId[databaseItemId] = pItemId;
					}
				}
				if (pItemId == null)
				{
					pItemId = new ItemId(this, databaseItemId, globalItemId);
					fItemIdsByDatabaseItemId[databaseItemId] = pItemId;
				}
				if (globalItemId != Guid.Empty && pItemId.GlobalItemId == Guid.Empty)
					pItemId.GlobalItemId = globalItemId;
				if (pItemId.GlobalItemId != Guid.Empty)
					fItemIdsByGlobalId[pItemId.GlobalItemId] = pItemId;
				return pItemId;
			}
		}

		/// <summary>
		/// The one ItemId of an item this database does not hold (yet).
		/// </summary>
		protected ItemId RegisterNonPersistentItemId(Guid globalItemId)
		{
			lock (fItemIdsByGlobalId)
			{
				ItemId pItemId = (ItemId)fItemIdsByGlobalId[globalItemId];
				if (pItemId == null)
				{
					pItemId = new ItemId(this, null, globalItemId);
					if (globalItemId != Guid.Empty)
						fItemIdsByGlobalId[globalItemId] = pItemId;
				}
				return pItemId;
			}
		}

		/// <summary>
		/// The item has been stored under the key.
		/// </summary>
		protected void PersistItemId(ItemId itemId, DatabaseItemId databaseItemId)
		{
			CheckOwn(itemId);
			lock (fItemIdsByGlobalId)
			{
				if (itemId.DatabaseItemId != null)
					fItemIdsByDatabaseItemId.Remove(itemId.DatabaseItemId);
				itemId.DatabaseItemId = databaseItemId;
				fItemIdsByDatabaseItemId[databaseItemId] = itemId;
				if (itemId.GlobalItemId != Guid.Empty)
					fItemIdsByGlobalId[itemId.GlobalItemId] = itemId;
			}
		}

		/// <summary>
		/// The item has been removed from the database; its id stays known by the global id.
		/// </summary>
		protected void UnpersistItemId(ItemId itemId, Guid globalItemId)
		{
			CheckOwn(itemId);
			lock (fItemIdsByGlobalId)
			{
				if (itemId.DatabaseItemId != null)
					fItemIdsByDatabaseItemId.Remove(itemId.DatabaseItemId);
				itemId.DatabaseItemId = null;
				if (globalItemId != Guid.Empty)
				{
					itemId.GlobalItemId = globalItemId;
					fItemIdsByGlobalId[globalItemId] = itemId;
				}
			}
		}

		private void CheckOwn(ItemId itemId)
		{
			if (itemId == null)
				throw new ArgumentNullException("itemId");
			if (itemId.Database != this)
				throw new ArgumentException("The item id belongs to another database.", "itemId");
		}

		public abstract ItemId[] QueryForTransferOrDelete(ItemId pBaseItemId, ItemTransferOption transferOption);
		public abstract void PurgeItems(ItemId[] items, ItemOperationProgressCallback pProgress);
		public abstract void TransferItems(ItemId[] items, Database pDestination, bool overwriteDependentItemCollisionsInDestination, ItemOperationProgressCallback pProgress);
		public abstract void Close();

		public abstract event DataStoreItemEventHandler ItemAdded;
		public abstract event DataStoreItemEventHandler ItemUpdated;
		public abstract event DataStoreItemRemovedEventHandler ItemRemoved;
		public abstract event DataStoreEventHandler Dirtied;
		public abstract event DataStoreAbnormallyClosedEventHandler AbnormallyClosed;
		public abstract event DataStoreEventHandler Flushed;
		public abstract event DataStoreEventHandler ItemIndexing;
		public abstract event DataStoreEventHandler ItemIndexingCompleted;

		#region Storage

		/// <summary>
		/// The database its deleted items go to, or null.
		/// </summary>
		public Database TrashDatabase
		{
			get { return fDataStore == null ? null : fDataStore.TrashDatabase; }
		}

		private IDatabase Storage
		{
			get
			{
				if (fDataStore != null)
					return fDataStore.Storage;
				IDatabase pStorage = this as IDatabase;
				if (pStorage == null)
					throw new InvalidOperationException(String.Format("Database {0} has no storage.", Name));
				return pStorage;
			}
		}

		/// <summary>
		/// The stored item, or null.
		/// </summary>
		public Item GetItem(ItemId itemId)
		{
			Row pRow = Storage.Load(itemId, null);
			return pRow == null ? null : Item.Load(pRow);
		}

		/// <summary>
		/// Adds or updates the item.
		/// </summary>
		public void SaveItem(Item item)
		{
			Storage.Store(item.Row);
		}

		public void DeleteItem(ItemId itemId)
		{
			Storage.Delete(itemId);
		}

		/// <summary>
		/// The rows the query selects; the parameters fill its ? and @n places in order.
		/// </summary>
		public RowCollection Query(SqlQuery query, params object[] parameters)
		{
			return Storage.Query(new SqlQueryWithParameters(query, parameters));
		}

		public RowCollection Query(string query, params object[] parameters)
		{
			return Query(SqlQuery.Parse(query), parameters);
		}

		#endregion

		public virtual void Dispose()
		{
			Dispose(true);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
				GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Database.Null: holds nothing, so every id it gives is one not stored yet.
		/// </summary>
		private sealed class NullDatabase : Database
		{
			public override string Name { get { return "Null"; } }
			protected override DatabaseItemId GetDatabaseItemId(Guid globalItemId) { return null; }
			public override ItemId[] QueryForTransferOrDelete(ItemId pBaseItemId, ItemTransferOption transferOption) { return new ItemId[0]; }
			public override void PurgeItems(ItemId[] items, ItemOperationProgressCallback pProgress) { }
			public override void TransferItems(ItemId[] items, Database pDestination, bool overwrite, ItemOperationProgressCallback pProgress) { }
			public override void Close() { }
			public override event DataStoreItemEventHandler ItemAdded { add { } remove { } }
			public override event DataStoreItemEventHandler ItemUpdated { add { } remove { } }
			public override event DataStoreItemRemovedEventHandler ItemRemoved { add { } remove { } }
			public override event DataStoreEventHandler Dirtied { add { } remove { } }
			public override event DataStoreAbnormallyClosedEventHandler AbnormallyClosed { add { } remove { } }
			public override event DataStoreEventHandler Flushed { add { } remove { } }
			public override event DataStoreEventHandler ItemIndexing { add { } remove { } }
			public override event DataStoreEventHandler ItemIndexingCompleted { add { } remove { } }
		}
	}

	/// <summary>
	/// What the SDK offers a database's implementation beyond the public surface.
	/// </summary>
	public static class Internal
	{
		/// <summary>
		/// The tag of the link a database adds from an item with no parent to its root item.
		/// </summary>
		public static readonly object AutomaticRootLinkTag = String.Intern("AutomaticRootLink");

		public static FieldId RegisterField(DottedType dottedType, string name, Type type, object defaultValue, Attribute[] attributes)
		{
			return FieldId.Register(dottedType, name, type, defaultValue, attributes);
		}

		public static SqlSelectEntry[] SqlSelect_GetSelectEntries(SqlSelect select)
		{
			return select.Entries;
		}

		/// <summary>
		/// Walks the condition bottom up, handing each operator and its operands' results to the
		/// callback (see SqlWhere.Evaluate(SqlEvaluateOperatorCallback, object[])).
		/// </summary>
		public static object SqlWhere_Evaluate(SqlWhere where, SqlEvaluateOperatorCallback callback, object[] parameters)
		{
			return where.Evaluate(callback, parameters);
		}
	}
}
