using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using Garviria.PlugIn;
using Garviria.SpPalm;
using Xunit;

// The binder's service is offered once for the test process, and each test sets what it does.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The binder's side of a HotSync, served from the test process as the running binder serves it:
/// it reads and writes the handheld through IHandheld, as each test says.
/// </summary>
public class TestBinder : MarshalByRefObject, IGoBinder
{
	public static readonly TestBinder Instance = new TestBinder();
	public static Action<IHandheld> Work;
	public static IDictionary Settings;
	public static Exception Failure;
	public static bool Disconnected;

	static TestBinder()
	{
		IpcServiceManager.RegisterService(PalmIpc.Value, Instance);
	}

	public void Synchronize(IHandheld handheld, IDictionary settings)
	{
		Settings = new Hashtable(settings);
		try {
			Work(handheld);
		} catch (Exception e) {
			Failure = e;
			throw;
		}
	}

	public void Disconnect()
	{
		Disconnected = true;
	}

	public override object InitializeLifetimeService()
	{
		return null;
	}
}

/// <summary>
/// A HotSync run by the stand-in HotSync manager (a process) with the conduit, against a handheld
/// folder holding a memo database, with the binder's service in this process.
/// </summary>
public class HotSyncTests : IDisposable
{
	readonly string work = Path.Combine(Path.GetTempPath(), "palm-conduit-" + Guid.NewGuid().ToString("N"));
	readonly string handheld;

	static string Hex(string text)
	{
		return string.Concat(Encoding.ASCII.GetBytes(text).Select(b => b.ToString("x2")));
	}

	public HotSyncTests()
	{
		handheld = Path.Combine(work, "handheld");
		Directory.CreateDirectory(handheld);
		File.WriteAllText(Path.Combine(work, "state"), "user\t7\tAlice\nconduit\tGarv\t1\t2\tGarviria.PalmConduit.dll\tGarviria\tGarviria\tNotes.gbd\tGarvDB\nperm\t7\tGarv\t0\nstring\t7\tGarviriaSystem\tSettingList\tViewer,\nstring\t7\tGarviriaClient\tViewer\tnotes\n");
		File.WriteAllText(Path.Combine(handheld, "user"), "Alice\n");
		File.WriteAllText(Path.Combine(handheld, "MemoDB.db"), "name\tMemoDB\ncreator\tmemo\ntype\tDATA\nversion\t1\nnextid\t4\n"
			+ "record\t1\t64\t0\t" + Hex("Buy milk") + "\nrecord\t2\t0\t1\t" + Hex("Call Bob") + "\nrecord\t3\t0\t0\t" + Hex("Plan week") + "\n");
		TestBinder.Settings = null;
		TestBinder.Failure = null;
		TestBinder.Disconnected = false;
	}

	public void Dispose()
	{
		Directory.Delete(work, true);
	}

	// The binder that a HotSync starts writes to the HotSync's output too: reading it to its end
	// waits for that binder to end as well.
	string HotSync(string palm = null, string temporary = null)
	{
		ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HotSyncManager.exe") + "\" Garv");
		start.UseShellExecute = false;
		start.RedirectStandardOutput = true;
		start.RedirectStandardError = true;
		start.EnvironmentVariables["PALM_DESKTOP_STATE"] = Path.Combine(work, "state");
		start.EnvironmentVariables["PALM_DESKTOP_DATA"] = Path.Combine(work, "desktop");
		start.EnvironmentVariables["PALM_HANDHELD"] = palm ?? handheld;
		if (temporary != null)
			start.EnvironmentVariables["TMPDIR"] = temporary;
		using (Process process = Process.Start(start)) {
			string error = null;
			process.ErrorDataReceived += delegate(object sender, DataReceivedEventArgs e) { error += e.Data + "\n"; };
			process.BeginErrorReadLine();
			string output = process.StandardOutput.ReadToEnd();
			Assert.True(process.WaitForExit(60000));
			return output + error;
		}
	}

	[Fact]
	public void AHotSyncReadsAndWritesTheHandheldThroughTheBinder()
	{
		string[] read = null;
		TestBinder.Work = delegate(IHandheld palm) {
			palm.UpdateSyncStatusDialog("Garviria", "Memos");
			using (IHandheldDatabase memos = palm.OpenDatabase("MemoDB", "Memos", true, false)) {
				Assert.Equal("memo", memos.DatabaseInfo.Creator);
				read = memos.GetRecordIdListInDatabaseOrder().Select(id => Encoding.ASCII.GetString(memos.ReadRecord(id).Data)).ToArray();
				Assert.True(((DatabaseRecord)memos.Catalog()[1]).Dirty);
				DatabaseRecord record = new DatabaseRecord();
				record.Data = Encoding.ASCII.GetBytes("From the binder");
				memos.AddRecord("note", record);
				memos.RemoveRecord(2, "Call Bob");
			}
			Assert.Null(palm.OpenDatabase("NoSuchDB", "none", false, false));
			using (IHandheldDatabase notes = palm.CreateDatabase("GarvDB", "Garviria", 1, "Garv", false))
				notes.ApplicationInfo = new byte[] { 1, 2, 3 };
			palm.LogEvent(PalmLogEventType.Text, false, "3 memos read");
		};

		string output = HotSync();

		Assert.Contains("OpenConduit: 0x0", output.Split('\n'));
		Assert.Contains("Garviria: Memos", output.Split('\n'));
		Assert.Equal(new[] { "Buy milk", "Call Bob", "Plan week" }, read);
		Assert.Equal("Alice", TestBinder.Settings[Ipc.UserNameSetting]);
		Assert.Equal("Garv", TestBinder.Settings[Ipc.ConduitCreatorIdSetting]);
		Assert.Equal("notes", TestBinder.Settings["Viewer"]);
		Assert.True(TestBinder.Disconnected);

		string memo = File.ReadAllText(Path.Combine(handheld, "MemoDB.db"));
		Assert.Contains("record\t4\t0\t0\t" + Hex("From the binder"), memo);
		Assert.DoesNotContain(Hex("Call Bob"), memo);
		// The sync is complete: the records are no longer dirty.
		Assert.Contains("record\t1\t0\t0\t" + Hex("Buy milk"), memo);
		Assert.Contains("appinfo\t010203", File.ReadAllText(Path.Combine(handheld, "GarvDB.db")));
		Assert.Contains("3 memos read", File.ReadAllText(Path.Combine(handheld, "hotsync.log")));
	}

	// The binder's side, as Binder.exe serves it: with none running (its service is looked for in
	// a temporary folder of its own), the conduit starts the binder installed beside it, faceless on
	// the conduit's data file, and the binder keeps the handheld database GarvDB in step.
	[Fact]
	public void AHotSyncStartsTheBinderWhichKeepsTheHandheldsRecordsAsItems()
	{
		string temporary = Directory.CreateDirectory(Path.Combine(work, "tmp")).FullName;
		string header = "name\tGarvDB\ncreator\tGarv\ntype\tDATA\nversion\t1\n";
		File.WriteAllText(Path.Combine(handheld, "GarvDB.db"), header + "record\t1\t64\t0\t" + Hex("Buy milk") + "\nrecord\t2\t16\t1\t" + Hex("Call Bob") + "\n");
		string second = Path.Combine(work, "second"), third = Path.Combine(work, "third");
		foreach (string palm in new[] { second, third }) {
			Directory.CreateDirectory(palm);
			File.WriteAllText(Path.Combine(palm, "user"), "Alice\n");
		}

		Assert.Contains("OpenConduit: 0x0", HotSync(handheld, temporary).Split('\n'));
		Assert.Contains("GoBinder: GarvDB: record 2 becomes an item.", File.ReadAllText(Path.Combine(handheld, "hotsync.log")));
		Assert.True(File.Exists(Path.Combine(work, "desktop", "Alice", "Garviria", "Notes.gbd")));

		// A second handheld, with no such database yet, receives both records.
		Assert.Contains("OpenConduit: 0x0", HotSync(second, temporary).Split('\n'));
		string records = File.ReadAllText(Path.Combine(second, "GarvDB.db"));
		Assert.Contains("record\t1\t0\t0\t" + Hex("Buy milk"), records);
		Assert.Contains("record\t2\t16\t1\t" + Hex("Call Bob"), records);

		// Changed and deleted there, then synced again: a third handheld gets what the binder holds.
		File.WriteAllText(Path.Combine(second, "GarvDB.db"), header + "record\t1\t64\t0\t" + Hex("Buy oat milk") + "\nrecord\t2\t128\t1\t" + Hex("Call Bob") + "\n");
		Assert.Contains("OpenConduit: 0x0", HotSync(second, temporary).Split('\n'));
		Assert.Contains("OpenConduit: 0x0", HotSync(third, temporary).Split('\n'));
		records = File.ReadAllText(Path.Combine(third, "GarvDB.db"));
		Assert.Contains("record\t1\t0\t0\t" + Hex("Buy oat milk"), records);
		Assert.DoesNotContain(Hex("Call Bob"), records);
	}

	// A handheld folder of the user with the records of GarvDB given as "id\ttext", dirty.
	string Palm(string folder, string user, params string[] records)
	{
		string palm = Directory.CreateDirectory(Path.Combine(work, folder)).FullName;
		File.WriteAllText(Path.Combine(palm, "user"), user + "\n");
		File.WriteAllText(Path.Combine(palm, "GarvDB.db"), "name\tGarvDB\ncreator\tGarv\ntype\tDATA\nversion\t1\n"
			+ string.Concat(records.Select(r => "record\t" + r.Split('\t')[0] + "\t64\t0\t" + Hex(r.Split('\t')[1]) + "\n")));
		return palm;
	}

	static string[] Records(string palm)
	{
		return File.ReadAllLines(Path.Combine(palm, "GarvDB.db")).Where(l => l.StartsWith("record\t")).ToArray();
	}

	// A binder with its window on the database, serving in the temporary folder, on the Palm desktop's state.
	Process StartBinder(string temporary, string database)
	{
		ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Binder.exe") + "\" \"" + database + "\"");
		start.UseShellExecute = false;
		start.EnvironmentVariables["TMPDIR"] = temporary;
		start.EnvironmentVariables["PALM_DESKTOP_STATE"] = Path.Combine(work, "state");
		Process binder = Process.Start(start);
		string served = Path.Combine(temporary, IpcServiceManager.PortName(PalmIpc.Value));
		for (int i = 0; i < 300 && !File.Exists(served); i++)
			System.Threading.Thread.Sleep(100);
		return binder;
	}

	// A one-off "handheld overwrites desktop", which the HotSync manager keeps apart from the
	// permanent action, drops the item whose record the handheld no longer has.
	[Fact]
	public void AnActionForTheNextHotSyncOnlyIsCarriedOut()
	{
		string temporary = Directory.CreateDirectory(Path.Combine(work, "tmp")).FullName;
		string palm = Palm("a", "Alice", "1\tBuy milk", "2\tCall Bob");
		HotSync(palm, temporary);
		File.WriteAllText(Path.Combine(palm, "GarvDB.db"), "name\tGarvDB\ncreator\tGarv\ntype\tDATA\nversion\t1\nrecord\t1\t0\t0\t" + Hex("Buy milk") + "\n");
		File.AppendAllText(Path.Combine(work, "state"), "temp\t7\tGarv\t2\n");

		Assert.Contains("OpenConduit: 0x0", HotSync(palm, temporary).Split('\n'));
		Assert.Equal(new[] { "record\t1\t0\t0\t" + Hex("Buy milk") }, Records(palm));
	}

	// Two Palm users sync into one running binder: each keeps their own items.
	[Fact]
	public void TwoUsersKeepTheirOwnItemsInOneRunningBinder()
	{
		string temporary = Directory.CreateDirectory(Path.Combine(work, "tmp")).FullName;
		File.AppendAllText(Path.Combine(work, "state"), "user\t8\tBob\n");
		string alice = Palm("a", "Alice", "1\tAlice one", "2\tAlice two"), bob = Palm("b", "Bob", "1\tBob one", "3\tBob two");
		string second = Palm("c", "Alice");
		using (Process binder = StartBinder(temporary, Path.Combine(work, "Binder.gbd"))) {
			try {
				HotSync(alice, temporary);
				HotSync(bob, temporary);
				HotSync(second, temporary);
			} finally {
				binder.Kill();
			}
		}
		Assert.Equal(new[] { "record\t1\t0\t0\t" + Hex("Bob one"), "record\t3\t0\t0\t" + Hex("Bob two") }, Records(bob));
		Assert.Equal(new[] { "record\t1\t0\t0\t" + Hex("Alice one"), "record\t2\t0\t0\t" + Hex("Alice two") }, Records(second));
	}

	// A second handheld of the user receives the records under the first's ids; the first's next
	// HotSync finds its records in the items and neither handheld's records double.
	[Fact]
	public void ASecondHandheldOfTheUserDoublesNoRecord()
	{
		string temporary = Directory.CreateDirectory(Path.Combine(work, "tmp")).FullName;
		string first = Palm("a", "Alice", "11\tBuy milk", "12\tCall Bob"), second = Palm("b", "Alice");
		foreach (string palm in new[] { first, second, first, second })
			Assert.Contains("OpenConduit: 0x0", HotSync(palm, temporary).Split('\n'));
		Assert.Equal(new[] { "record\t11\t0\t0\t" + Hex("Buy milk"), "record\t12\t0\t0\t" + Hex("Call Bob") }, Records(first));
		Assert.Equal(Records(first), Records(second));
	}

	// The first handheld deletes one of three records, so the two left keep ids that an empty second
	// handheld would give records of its own: round after round each handheld holds the two items once.
	[Fact]
	public void HandheldsWhoseRecordIdsOverlapHoldEachItemOnce()
	{
		string temporary = Directory.CreateDirectory(Path.Combine(work, "tmp")).FullName;
		string first = Palm("a", "Alice", "1\tDave one", "2\tDave two", "3\tDave three"), second = Palm("b", "Alice");
		HotSync(first, temporary);
		File.WriteAllText(Path.Combine(first, "GarvDB.db"), File.ReadAllText(Path.Combine(first, "GarvDB.db")).Replace("record\t1\t0\t", "record\t1\t128\t"));
		foreach (string palm in new[] { first, second, first, second, first, second })
			Assert.Contains("OpenConduit: 0x0", HotSync(palm, temporary).Split('\n'));
		Assert.Equal(new[] { "record\t2\t0\t0\t" + Hex("Dave two"), "record\t3\t0\t0\t" + Hex("Dave three") }, Records(first));
		Assert.Equal(Records(first), Records(second));
	}

	// The items a HotSync brings are in the file at once: a binder killed after it has them when
	// started again (by the next HotSync, from another temporary folder: the killed one's socket stays).
	[Fact]
	public void TheItemsOfAHotSyncOutliveAKilledBinder()
	{
		string temporary = Directory.CreateDirectory(Path.Combine(work, "tmp")).FullName;
		string palm = Palm("a", "Alice", "1\tBuy milk", "2\tCall Bob"), second = Palm("b", "Alice");
		using (Process binder = StartBinder(temporary, Path.Combine(work, "desktop", "Alice", "Garviria", "Notes.gbd"))) {
			try {
				Assert.Contains("OpenConduit: 0x0", HotSync(palm, temporary).Split('\n'));
			} finally {
				binder.Kill();
			}
		}
		Assert.Contains("OpenConduit: 0x0", HotSync(second, Directory.CreateDirectory(Path.Combine(work, "tmp2")).FullName).Split('\n'));
		Assert.Equal(new[] { "record\t1\t0\t0\t" + Hex("Buy milk"), "record\t2\t0\t0\t" + Hex("Call Bob") }, Records(second));
	}

	[Fact]
	public void ACancelOnTheHandheldSurfacesAsItsException()
	{
		File.WriteAllText(Path.Combine(handheld, "cancel"), "");
		TestBinder.Work = delegate(IHandheld palm) { palm.OpenDatabase("MemoDB", "Memos", true, false); };

		string output = HotSync();

		Assert.IsType<PalmSynchronizationCancelledByPalmUserException>(TestBinder.Failure);
		Assert.Contains("OpenConduit: 0x10004405", output.Split('\n'));
	}

	[Fact]
	public void ALostConnectionSurfacesAsTheInterruptedException()
	{
		TestBinder.Work = delegate(IHandheld palm) {
			IHandheldDatabase memos = palm.OpenDatabase("MemoDB", "Memos", true, false);
			memos.ReadRecord(1);
			File.WriteAllText(Path.Combine(handheld, "unplugged"), "");
			DatabaseRecord record = new DatabaseRecord();
			record.Data = new byte[] { 1 };
			memos.AddRecord("lost", record);
		};

		string output = HotSync();

		Assert.IsType<PalmSynchronizationInterruptedException>(TestBinder.Failure);
		Assert.Contains("OpenConduit: 0x10006410", output.Split('\n'));
		Assert.DoesNotContain("lost", File.ReadAllText(Path.Combine(handheld, "MemoDB.db")));
	}
}
