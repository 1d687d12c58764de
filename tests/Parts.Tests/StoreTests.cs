using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Reflection;
using Garviria.Gadget;
using Garviria.Spitfile;
using Xunit;

public class StoreTests
{
	public StoreTests()
	{
		Isolation.Ensure();
	}

	static Hashtable Record(string name, params string[] tags)
	{
		var note = new Hashtable();
		note["attributes"] = new Hashtable { { "Kind", "note" } };
		note["Name"] = name;
		note["Tag"] = new ArrayList(tags);
		note["Place"] = new Hashtable { { "City", "Oslo" } };
		return new Hashtable { { "Note", note } };
	}

	[Fact]
	public void OutpatientResourcesHoldEveryImage()
	{
		Type resources = Type.GetType("outpatient.Properties.Resources, outpatient", true);
		var images = resources.GetProperties(BindingFlags.Static | BindingFlags.NonPublic);
		Assert.Equal(38, Array.FindAll(images, p => p.PropertyType == typeof(Bitmap)).Length);
		foreach (PropertyInfo image in images)
			if (image.PropertyType == typeof(Bitmap))
				Assert.NotNull(image.GetValue(null));
	}

	[Fact]
	public void RecordsWrittenByOneStoreReachAnotherWithEvents()
	{
		string id = "store-" + Guid.NewGuid().ToString("N");
		using (var writer = new Database(id))
		using (var reader = new Database(id))
		{
			var seen = new System.Collections.Concurrent.BlockingCollection<string>();
			reader.Created += (s, e) => seen.Add("Created " + e.Filename + " " + e.InternalChange);
			reader.Updated += (s, e) => seen.Add("Updated " + e.Filename + " " + e.InternalChange);
			reader.Deleted += (s, e) => seen.Add("Deleted " + e.Filename + " " + e.InternalChange);
			string next;

			// A new file arrives by a rename from its side file.
			writer["Shopping.xml"] = Record("Shopping", "food", "weekly");
			Assert.True(seen.TryTake(out next, 15000));
			Assert.Equal("Created Shopping.xml False", next);
			var note = (IDictionary)reader["shopping.xml"]["Note"];
			Assert.Equal("Shopping", note["Name"]);
			Assert.Equal(new object[] { "food", "weekly" }, ((ArrayList)note["Tag"]).ToArray());
			Assert.Equal("Oslo", ((IDictionary)note["Place"])["City"]);
			Assert.Equal("note", ((IDictionary)note["attributes"])["Kind"]);

			writer["Shopping.xml"] = Record("Groceries", "food", "weekly");
			Assert.True(seen.TryTake(out next, 15000));
			Assert.Equal("Updated Shopping.xml False", next);
			Assert.Equal("Groceries", ((IDictionary)reader["shopping.xml"]["Note"])["Name"]);

			// A delete leaves a tombstone, which another store takes as the delete and a store
			// opened later skips.
			writer["Shopping.xml"] = null;
			Assert.True(seen.TryTake(out next, 15000));
			Assert.Equal("Deleted Shopping.xml False", next);
			Assert.Empty(reader.Files);
		}
		using (var later = new Database(id))
			Assert.Empty(later.Files);
	}

	[Fact]
	public void AnInterruptedReplaceIsFinishedBeforeTheNextRead()
	{
		string id = "swap-" + Guid.NewGuid().ToString("N");
		string folder;
		using (var store = new Database(id))
		{
			store["Plan.xml"] = Record("old");
			folder = Path.GetDirectoryName(Directory.GetFiles(Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), "Plan.xml", SearchOption.AllDirectories)[0]);
		}
		// A crash between writing the new copy and swapping it in leaves the .new file and the
		// .swap marker behind.
		File.Copy(Path.Combine(folder, "Plan.xml"), Path.Combine(folder, "Plan.xml.new"));
		File.WriteAllText(Path.Combine(folder, "Plan.xml.new"), File.ReadAllText(Path.Combine(folder, "Plan.xml")).Replace(">old<", ">new<"));
		File.WriteAllText(Path.Combine(folder, "Plan.xml.swap"), "");

		using (var store = new Database(id))
			Assert.Equal("new", ((IDictionary)store["plan.xml"]["Note"])["Name"]);
		Assert.False(File.Exists(Path.Combine(folder, "Plan.xml.swap")));
		Assert.False(File.Exists(Path.Combine(folder, "Plan.xml.new")));
	}

	[Fact]
	public void AReplaceFromAMissingFileFailsInsteadOfWaiting()
	{
		string folder = Path.Combine(Isolation.Work, "replace-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(folder);
		string destination = Path.Combine(folder, "Plan.xml");
		File.WriteAllText(destination, "<Plan/>");
		MethodInfo update = typeof(Database).Assembly.GetType("Garviria.Spitfile.DataFile", true)
			.GetMethod("Update", new[] { typeof(string), typeof(string) });

		var replace = System.Threading.Tasks.Task.Run(() => update.Invoke(null, new object[] { destination, destination + ".new" }));
		Assert.Equal(0, System.Threading.Tasks.Task.WaitAny(new[] { replace }, 10000));
		var error = Assert.Throws<TargetInvocationException>(() => replace.GetAwaiter().GetResult());
		Assert.IsType<FileNotFoundException>(error.InnerException);
	}

	[Fact]
	public void ASendTakesTheDatafileOverAnEarlierSendCopy()
	{
		string folder = Path.Combine(Isolation.Work, "send-" + Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(folder);
		string file = Path.Combine(folder, "Plan.xml");
		// An earlier send stopped before it finished, and the datafile was written again since.
		File.WriteAllText(file + ".send", "<Old/>");
		File.WriteAllText(file, "<New/>");
		MethodInfo openForSend = typeof(Database).Assembly.GetType("Garviria.Spitfile.DataFile", true).GetMethod("OpenForSend");

		using (var send = new StreamReader((Stream)openForSend.Invoke(null, new object[] { file })))
			Assert.Equal("<New/>", send.ReadToEnd());
		Assert.False(File.Exists(file));
	}

	static ISyncItem Task(string text, string priority, DateTime due, string status = null, DateTime? completed = null)
	{
		ISyncItem task = new SyncItem();
		task.SetValue(text);
		task.SetProp("PriorityLevel", priority);
		task.SetProp("EndUtcDateTimeNullable", due.ToString(CultureInfo.InvariantCulture));
		if (status != null)
			task.SetProp("CompletionStatus", status);
		if (completed != null)
			task.SetProp("CompletedUtcDateTimeNullable", completed.Value.ToString(CultureInfo.InvariantCulture));
		return task;
	}

	[Fact]
	public void GadgetListsTodaysTasksInPriorityOrderAndCompletesOne()
	{
		var tasks = new SyncDatabase();
		DateTime today = DateTime.Today;
		tasks.SaveItem(Task("later", "High", today.AddDays(1)));
		tasks.SaveItem(Task("done yesterday", "High", today.AddDays(-2), "Completed", today.AddDays(-1)));
		tasks.SaveItem(Task("low", "Low", today));
		tasks.SaveItem(Task("high", "High", today.AddDays(-1)));
		ISyncItem normal = Task("normal", "Normal", today);
		tasks.SaveItem(normal);

		Assert.Equal(3, tasks.Count());
		Assert.Equal("high", tasks.GetItemByIndex(0).GetValue());
		Assert.Equal("normal", tasks.GetItemByIndex(1).GetValue());
		Assert.Equal("low", tasks.GetItemByIndex(2).GetValue());

		normal.SetProp("CompletionStatus", "Completed");
		normal.Complete();
		tasks.SaveItem(normal);
		// A task completed today stays on today's list, after the open ones.
		Assert.Equal(2, tasks.IndexOf(normal.Id));

		// A second gadget opening the same store sees the saved state.
		var other = new SyncDatabase();
		Assert.Equal(3, other.Count());
		Assert.Equal("Completed", other.GetItemById(normal.Id).GetProp("CompletionStatus"));
	}
}
