using System;
using System.Collections;
using System.IO;
using System.Text;
using System.Threading;
using Garviria.Base;
using Garviria.Data;
using Garviria.PlugIn;
using Xunit;

// Xvfb gives the progress windows a display; the tests share the static field and index registries.
[CollectionDefinition("Spitfire", DisableParallelization = true)]
public class SpitfireCollection
{
}

[Collection("Spitfire")]
public class SpitfireFileTests : IDisposable
{
	static readonly DottedType NoteType = new DottedType("Item.BaseTestNote");
	static readonly FieldId Title = FieldId.Register(NoteType, "BaseTests.Title", typeof(string));
	static readonly FieldId Attachment = FieldId.Register(NoteType, "BaseTests.Attachment", typeof(Blob));
	static readonly FieldId Text = FieldId.Register(NoteType, "BaseTests.Text", typeof(Blob), null, new Attribute[] { new TermIndexedAttribute() });

	readonly string fFolder = Path.Combine(Path.GetTempPath(), "BaseTests-" + Guid.NewGuid().ToString("N"));
	readonly ArrayList fFiles = new ArrayList();

	public SpitfireFileTests()
	{
		Directory.CreateDirectory(fFolder);
	}

	public void Dispose()
	{
		foreach (SpitfireFile file in fFiles)
			file.Dispose();
		Directory.Delete(fFolder, true);
	}

	SpitfireFile OpenFile(string path, bool create)
	{
		SpitfireFile file = new SpitfireFile();
		fFiles.Add(file);
		if (create)
			file.Create(path);
		else
			file.Open(path);
		return file;
	}

	static Item Note(string title, string text)
	{
		Item item = new Item(NoteType);
		item.Row[Title] = title;
		if (text != null)
			item.Row[Text] = new TempBlob(new MemoryStream(Encoding.UTF8.GetBytes(text)));
		return item;
	}

	static string ReadText(Blob blob)
	{
		using (StreamReader reader = new StreamReader(blob.Open(BlobAccess.Read, FileShare.Read)))
			return reader.ReadToEnd();
	}

	// Create a file, open it again, open its database.
	[Fact]
	public void CreatedFileOpensAgainWithItsDatabase()
	{
		string path = Path.Combine(fFolder, "notes.spf");
		SpitfireFile file = OpenFile(path, true);
		Assert.Equal("User", file.OpenDatabase("User", null).Name);
		file.Close();

		file = OpenFile(path, false);
		Assert.Equal(SpitfireFile.VersionLatest, file.Version);
		Assert.Equal("User", file.OpenDatabase("User", null).Name);
	}

	[Fact]
	public void OpenThrowsTheExceptionForWhatIsWrongWithTheFile()
	{
		Assert.Throws<SpitfireFile.FileNotFoundException>(() => OpenFile(Path.Combine(fFolder, "none.spf"), false));
		Assert.Throws<SpitfireFile.PathNotFoundException>(() => OpenFile(Path.Combine(fFolder, "none", "none.spf"), false));

		string text = Path.Combine(fFolder, "text.spf");
		File.WriteAllText(text, "not a Spitfire file");
		Assert.Throws<SpitfireFile.IncorrectFileTypeException>(() => OpenFile(text, false));

		string path = Path.Combine(fFolder, "notes.spf");
		OpenFile(path, true);
		Assert.Throws<SpitfireFile.FileAlreadyOpenException>(() => OpenFile(path, false));
		((SpitfireFile)fFiles[fFiles.Count - 2]).Close();

		// the format version follows the 8-byte signature
		byte[] data = File.ReadAllBytes(path);
		BitConverter.GetBytes(SpitfireFile.VersionLatest + 1).CopyTo(data, 8);
		File.WriteAllBytes(path, data);
		Assert.Throws<SpitfireFile.FormatTooNewException>(() => OpenFile(path, false));
		BitConverter.GetBytes(0x00020000u).CopyTo(data, 8);
		File.WriteAllBytes(path, data);
		Assert.Throws<SpitfireFile.UpgradeRequiredException>(() => OpenFile(path, false));
		BitConverter.GetBytes(SpitfireFile.Version2005Beta).CopyTo(data, 8);
		File.WriteAllBytes(path, data);
		Assert.Equal(SpitfireFile.Version2005Beta, OpenFile(path, false).Version);
	}

	// Items with fields, links and blobs; queries; the change events.
	[Fact]
	public void ItemsAreStoredLoadedQueriedAndDeletedWithTheirEvents()
	{
		string path = Path.Combine(fFolder, "notes.spf");
		SpitfireFile file = OpenFile(path, true);
		Database db = file.OpenDatabase("User", null);
		ArrayList events = new ArrayList();
		db.ItemAdded += (s, e) => events.Add("added " + e.Item.Row[Title]);
		db.ItemUpdated += (s, e) => events.Add("updated " + e.Item.Row[Title]);
		db.ItemRemoved += (s, e) => events.Add("removed");
		db.Dirtied += (s, e) => events.Add("dirtied");
		db.Flushed += (s, e) => events.Add("flushed");

		Item parent = Note("Groceries", null);
		db.SaveItem(parent);
		Item child = Note("Milk", null);
		byte[] attachment = Encoding.UTF8.GetBytes(new string('x', 4000));
		child.Row[Attachment] = new TempBlob(new MemoryStream(attachment));
		child.Links = new Link[] { new Link(LinkType.Parent, null, null, parent.ItemId) };
		db.SaveItem(child);
		child.Row[Title] = "Oat milk";
		db.SaveItem(child);
		file.Flush();
		Assert.Equal(new object[] { "dirtied", "added Groceries", "dirtied", "added Milk", "updated Groceries", "dirtied", "updated Oat milk", "flushed" }, events.ToArray());
		Guid parentId = parent.ItemId.GlobalItemId, childId = child.ItemId.GlobalItemId;
		file.Close();

		file = OpenFile(path, false);
		db = file.OpenDatabase("User", null);
		Item loaded = db.GetItem(db.GetItemId(childId));
		Assert.Equal("Oat milk", loaded.Row[Title]);
		Assert.Equal(attachment, Encoding.UTF8.GetBytes(ReadText((Blob)loaded.Row[Attachment])));
		Assert.Equal(new ItemId[] { db.GetItemId(parentId), db.RootItem }, (ItemId[])loaded.Row[Item.FieldActiveAncestors]);
		Assert.Equal(new ItemId[] { loaded.ItemId }, (ItemId[])db.GetItem(db.GetItemId(parentId)).Row[Item.FieldActiveDescendants]);

		RowCollection rows = db.Query("SELECT BaseTests.Title WHERE BaseTests.Title MATCH ?", "oat*");
		Assert.Single(rows);
		Assert.Equal(loaded.ItemId, rows[0][Item.FieldItemId]);

		bool removed = false;
		db.ItemRemoved += (s, e) => removed = e.ItemId == loaded.ItemId;
		db.DeleteItem(loaded.ItemId);
		Assert.True(removed);
		Assert.Null(db.GetItem(loaded.ItemId));
		Assert.Empty(db.Query("SELECT * WHERE BaseTests.Title = ?", "Oat milk"));
	}

	// A date stored where its field is registered is read, as it is, where it is not: another
	// application domain stands for the process that stored it.
	[Fact]
	public void ADateStoredUnderAFieldUnknownHereIsQueried()
	{
		string path = Path.Combine(fFolder, "dates.spf");
		AppDomain writer = AppDomain.CreateDomain("writer", null, AppDomain.CurrentDomain.SetupInformation);
		writer.SetData("path", path);
		writer.DoCallBack(StoreDate);
		AppDomain.Unload(writer);

		Database db = OpenFile(path, false).OpenDatabase("User", null);
		Row row = (Row)Assert.Single(db.Query("SELECT * WHERE BaseTests.Title = ?", "Dentist"));
		FieldId start = FieldId.FromName("BaseTests.Start");
		Assert.Equal(new DateTime(2005, 3, 3, 14, 0, 0), start.FieldType.GetMethod("GetValue").Invoke(row[start], null));
	}

	static void StoreDate()
	{
		SpitfireFile file = new SpitfireFile();
		file.Create((string)AppDomain.CurrentDomain.GetData("path"));
		Item item = Note("Dentist", null);
		item.Row[FieldId.Register(NoteType, "BaseTests.Start", typeof(DateTime))] = new DateTime(2005, 3, 3, 14, 0, 0);
		file.OpenDatabase("User", null).SaveItem(item);
		file.Close();
	}

	[Fact]
	public void DeletedItemsGoToTheTrashWhilePurgedOnesAreGoneAndTransferredOnesCopied()
	{
		SpitfireFile file = OpenFile(Path.Combine(fFolder, "notes.spf"), true);
		Database trash = file.OpenDatabase("Trash", null);
		Database db = file.OpenDatabase("User", trash);
		Database other = file.OpenDatabase("Other", null);
		Item parent = Note("Parent", null), child = Note("Child", null), single = Note("Single", null);
		db.SaveItem(parent);
		child.Links = new Link[] { new Link(LinkType.Parent, null, null, parent.ItemId) };
		db.SaveItem(child);
		db.SaveItem(single);

		ItemId[] family = db.QueryForTransferOrDelete(parent.ItemId, ItemTransferOption.ItemAndDescendants);
		Assert.Equal(new ItemId[] { parent.ItemId, child.ItemId }, family);
		Assert.Equal(new ItemId[] { parent.ItemId }, db.QueryForTransferOrDelete(parent.ItemId, ItemTransferOption.ItemOnly));

		db.TransferItems(family, other, false, null);
		Item copy = other.GetItem(other.GetItemId(child.ItemId.GlobalItemId));
		Assert.Equal("Child", copy.Row[Title]);
		Assert.Equal(new ItemId[] { other.GetItemId(parent.ItemId.GlobalItemId), other.RootItem }, (ItemId[])copy.Row[Item.FieldActiveAncestors]);

		db.DeleteItem(single.ItemId);
		Assert.Null(db.GetItem(single.ItemId));
		Assert.Equal("Single", trash.GetItem(trash.GetItemId(single.ItemId.GlobalItemId)).Row[Title]);

		ArrayList progress = new ArrayList();
		db.PurgeItems(new ItemId[] { child.ItemId }, p => progress.Add(p));
		Assert.Null(db.GetItem(child.ItemId));
		Assert.Null(trash.GetItem(trash.GetItemId(child.ItemId.GlobalItemId)));
		Assert.Equal(new object[] { 100.0 }, progress.ToArray());
		// the parent is left without its child
		Assert.Equal(new ItemId[0], (ItemId[])db.GetItem(parent.ItemId).Row[Item.FieldActiveDescendants]);
	}

	[Fact]
	public void BlobsReadBackZippedOrPlainButNotAfterTheFileCloses()
	{
		SpitfireFile file = OpenFile(Path.Combine(fFolder, "notes.spf"), true);
		Database db = file.OpenDatabase("User", null);
		Item item = Note("Blobs", null);
		byte[] random = new byte[64];
		new Random(7).NextBytes(random);
		string text = new string('a', 10000);
		item.Row[Attachment] = new TempBlob(new MemoryStream(random));
		item.Row[Text] = new TempBlob(new MemoryStream(Encoding.UTF8.GetBytes(text)));
		db.SaveItem(item);

		Row row = db.GetItem(item.ItemId).Row;
		Blob plain = (Blob)row[Attachment];
		Assert.Equal(64L, plain.Length);
		using (Stream stream = plain.Open(BlobAccess.Read, FileShare.Read))
		{
			byte[] read = new byte[100];
			Assert.Equal(64, stream.Read(read, 0, 100));
			Assert.Equal(random, new ArraySegment<byte>(read, 0, 64));
		}
		Assert.Throws<ApplicationException>(() => plain.Open(BlobAccess.Write, FileShare.None));
		Assert.Equal(text, ReadText((Blob)row[Text]));

		file.Close();
		Assert.Throws<ObjectDisposedException>(() => plain.Length);
	}

	// The full-text index.
	[Fact]
	public void SavedTextIsParsedInTheBackgroundAndFoundByItsTerms()
	{
		SpitfireFile file = OpenFile(Path.Combine(fFolder, "notes.spf"), true);
		Database db = file.OpenDatabase("User", null);
		ManualResetEvent indexed = new ManualResetEvent(false);
		db.ItemIndexingCompleted += (s, e) => indexed.Set();

		Item item = Note("Fox", "The quick brown Fox jumps");
		db.SaveItem(item);
		Assert.True(indexed.WaitOne(10000));

		Assert.Single(db.Query("SELECT * WHERE BaseTests.Text CONTAINS ?", "FOX"));
		Assert.Empty(db.Query("SELECT * WHERE BaseTests.Text CONTAINS ?", "cat"));

		indexed.Reset();
		item.Row[Text] = new TempBlob(new MemoryStream(Encoding.UTF8.GetBytes("a lazy cat")));
		db.SaveItem(item);
		Assert.True(indexed.WaitOne(10000));
		Assert.Empty(db.Query("SELECT * WHERE BaseTests.Text CONTAINS ?", "fox"));
		Assert.Single(db.Query("SELECT * WHERE BaseTests.Text CONTAINS ?", "cat"));
	}

	[Fact]
	public void WithTheParseQueueFullTheSavingThreadParsesItself()
	{
		SpitfireFile file = OpenFile(Path.Combine(fFolder, "notes.spf"), true);
		Database db = file.OpenDatabase("User", null);
		int thread = Thread.CurrentThread.ManagedThreadId, onSavingThread = 0, completed = 0;
		db.ItemIndexingCompleted += (s, e) =>
		{
			if (Thread.CurrentThread.ManagedThreadId == thread)
				onSavingThread++;
			Interlocked.Increment(ref completed);
		};

		// the queue holds 15 documents; its thread takes one every tenth of a second
		for (int i = 0; i < 20; i++)
			db.SaveItem(Note("Note " + i, "word" + i));
		Assert.True(onSavingThread > 0);

		file.Close();	// waits for the queue
		Assert.Equal(20, completed);
	}

	[Fact]
	public void RebuildFullTextIndexAndReindexShowTheirProgressWindows()
	{
		string path = Path.Combine(fFolder, "notes.spf");
		SpitfireFile file = OpenFile(path, true);
		Database db = file.OpenDatabase("User", null);
		Item item = Note("Fox", "brown fox");
		db.SaveItem(item);
		file.Close();

		file = OpenFile(path, false);
		db = file.OpenDatabase("User", null);

		ArrayList indexing = new ArrayList();
		db.ItemIndexing += (s, e) => indexing.Add(e.ItemId);
		file.RebuildFullTextIndex(db);
		Assert.Equal(new object[] { db.GetItemId(item.ItemId.GlobalItemId) }, indexing.ToArray());
		Assert.Single(db.Query("SELECT * WHERE BaseTests.Text CONTAINS ?", "brown"));

		file.Reindex(db);
		Assert.Equal("Fox", db.GetItem(db.GetItemId(item.ItemId.GlobalItemId)).Row[Title]);
	}
}
