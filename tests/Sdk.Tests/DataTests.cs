using System;
using System.Collections;
using Garviria.Data;
using Garviria.PlugIn;
using Xunit;

namespace Sdk.Tests
{
	/// <summary>
	/// A database over a hashtable, standing for a storage engine.
	/// </summary>
	internal sealed class MemoryDatabase : Database, IDatabase
	{
		private sealed class Key : DatabaseItemId
		{
			public int Number;
			public Key(int number) { Number = number; }
			public override bool Equals(object o) { return o is Key && ((Key)o).Number == Number; }
			public override int GetHashCode() { return Number; }
		}

		private Hashtable fRows = new Hashtable();   // Guid to Row
		private int fNext = 1;

		public MemoryDatabase() { new DataStore(this, null); }

		public override string Name { get { return "Memory"; } }

		protected override DatabaseItemId GetDatabaseItemId(Guid globalItemId)
		{
			Row row = (Row)fRows[globalItemId];
			return row == null ? null : ((ItemId)row[Item.FieldItemId]).DatabaseItemId;
		}

		public ItemId Lookup(int number) { return RegisterItemId(new Key(number), Guid.Empty); }

		public Row Load(ItemId itemId, ColumnMap columns) { return (Row)fRows[itemId.GlobalItemId]; }

		public void Store(Row row)
		{
			ItemId id = (ItemId)row[Item.FieldItemId];
			if (id.Database != this)
			{
				id = GetItemId(id.GlobalItemId);
				row[Item.FieldItemId] = id;
			}
			if (!id.ExistsInDatabase)
				PersistItemId(id, new Key(fNext++));
			fRows[id.GlobalItemId] = row.Clone();
		}

		public void Delete(ItemId itemId)
		{
			fRows.Remove(itemId.GlobalItemId);
			UnpersistItemId(itemId, itemId.GlobalItemId);
		}

		public RowCollection Query(SqlQueryWithParameters query)
		{
			RowCollection rows = new RowCollection();
			foreach (Row row in fRows.Values)
			{
				Row selected = query.Select(row);
				if (selected != null)
					rows.Add(selected);
			}
			return rows;
		}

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

	public class DataTests
	{
		private static readonly DottedType TestType = new DottedType("Item.Test");

		[Fact]
		public void FieldRegistry_OneFieldPerName()
		{
			FieldId a = FieldId.Register(TestType, "RegistryTitle", typeof(string));
			Assert.Same(a, FieldId.Register(TestType, "registrytitle", typeof(string)));
			Assert.Same(a, FieldId.FromName("REGISTRYTITLE"));
			Assert.Equal(typeof(string), a.FieldType);
			Assert.Throws<ArgumentException>(() => FieldId.Register(TestType, "RegistryTitle", typeof(int)));
			Assert.Null(FieldId.FromName("NoSuchFieldAnywhere"));
		}

		[Fact]
		public void IndexedField_ReachesTheTrackerOnceAndCountsForSubtypes()
		{
			ArrayList seen = new ArrayList();
			IndexRegisteredEventHandler handler = delegate (IndexInformation information) { seen.Add(information.FieldId); };
			IndexTracker.IndexRegistered += handler;
			try
			{
				FieldId due = FieldId.Register(TestType, "IndexedDue", typeof(DateTime), null, new Attribute[] { new IndexedAttribute() });
				IndexTracker.RegisterIndex(TestType, due);
				Assert.Equal(new object[] { due }, seen.ToArray());
				Assert.Contains(IndexTracker.IndexesForDottedType(new DottedType("Item.Test.Sub")), i => i.FieldId == due);
				Assert.DoesNotContain(IndexTracker.IndexesForDottedType(new DottedType("Item.Testing")), i => i.FieldId == due);
			}
			finally
			{
				IndexTracker.IndexRegistered -= handler;
			}
		}

		[Fact]
		public void Row_InstancesFallBackToSelf()
		{
			FieldId f = Item.FieldTag;
			Row row = new Row();
			row[f, ValueInstance.Self] = "self";
			Assert.Equal("self", row[f, ValueInstance.Previous]);
			Assert.Equal("self", row[f]);

			row[f, ValueInstance.Previous] = "old";
			row[f, ValueInstance.Current] = "new";
			Assert.Equal("old", row[f, ValueInstance.Previous]);
			Assert.Equal("new", row[f]);

			// a change row with only the old value answers with it
			Row removed = new Row();
			removed[Item.FieldItemId, ValueInstance.V1] = "id";
			Assert.Equal("id", removed[Item.FieldItemId]);
			Assert.True(((IDictionary)removed).Contains(Item.FieldItemId));

			removed[Item.FieldItemId, ValueInstance.V1] = null;
			Assert.False(((IDictionary)removed).Contains(Item.FieldItemId));
			Assert.Throws<ArgumentOutOfRangeException>(() => removed[f, Row.NoDocument]);
		}

		[Fact]
		public void Row_DeferredValuesCloneAndReadOnly()
		{
			Row row = new Row();
			int calls = 0;
			row[Item.FieldActiveAncestors] = new DeferredValueCallback(delegate (FieldId id) { calls++; return id.Name; });
			Assert.Equal("ActiveAncestors", row[Item.FieldActiveAncestors, ValueInstance.Current]);
			Assert.Equal(1, calls);

			row[Item.FieldTag] = "a";
			row.SetReadOnly();
			Assert.Throws<InvalidOperationException>(() => row[Item.FieldTag] = "b");
			Assert.Throws<InvalidOperationException>(() => row.HasAllFields = true);

			Row copy = row.Clone();
			copy[Item.FieldTag] = "b";
			Assert.Equal("a", row[Item.FieldTag]);
			Assert.Equal(new FieldId[] { Item.FieldActiveAncestors, Item.FieldTag }, copy.FieldIds);
		}

		[Fact]
		public void ItemIds_OnePerItemAndFollowTheStore()
		{
			MemoryDatabase db = new MemoryDatabase();
			Assert.Same(db.Lookup(7), db.Lookup(7));
			Assert.NotSame(db.Lookup(7), db.Lookup(8));
			Assert.Same(db.RootItem, db.GetItemId(ItemId.UniversalRootItemGlobalId));

			// a new item's id belongs to no database until it is stored
			Item item = new Item(TestType);
			Guid global = item.ItemId.GlobalItemId;
			Assert.Same(Database.Null, item.ItemId.Database);
			Assert.False(item.ItemId.ExistsInDatabase);

			item.Notes = new TempBlob();
			item.HasNotes = true;
			db.SaveItem(item);
			ItemId stored = db.GetItemId(global);
			Assert.True(stored.ExistsInDatabase);
			Assert.Same(db, stored.Database);

			Item loaded = db.GetItem(stored);
			Assert.True(loaded.HasNotes);
			Assert.Equal(TestType, loaded.DottedType);

			db.DeleteItem(stored);
			Assert.False(stored.ExistsInDatabase);
			Assert.Same(stored, db.GetItemId(global));
			Assert.Null(db.GetItem(stored));
		}

		[Fact]
		public void TempBlob_WritesReadsAndHashes()
		{
			TempBlob blob = new TempBlob();
			using (System.IO.Stream s = blob.Open(BlobAccess.Write, System.IO.FileShare.None))
				s.Write(new byte[] { 1, 2, 3 }, 0, 3);
			Blob copy = blob.Clone();
			Assert.Equal(3, copy.Length);
			Assert.Equal(blob.Md5Hash, copy.Md5Hash);
			Assert.Equal("5289df737df57326fcdd22597afb1fac", copy.Md5Hash.ToString());
		}
	}
}
