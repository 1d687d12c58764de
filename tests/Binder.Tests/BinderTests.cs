using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Garviria.Binder;
using Garviria.Data;
using Garviria.PlugIn;
using Microsoft.Win32;
using Xunit;

// The tests share this process's registry and its forms, so none run at once.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class BinderTests
{
	readonly string fFolder;

	public BinderTests()
	{
		Isolation.Ensure();
		fFolder = Path.Combine(Isolation.Work, Guid.NewGuid().ToString("N"));
		Directory.CreateDirectory(fFolder);
	}

	static void Mouse(Control control, string method, MouseButtons button, Point p)
	{
		control.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic)
			.Invoke(control, new object[] { new MouseEventArgs(button, 1, p.X, p.Y, 0) });
	}

	static void Drag(Control control, params Point[] points)
	{
		Mouse(control, "OnMouseMove", MouseButtons.None, points[0]);
		Mouse(control, "OnMouseDown", MouseButtons.Left, points[0]);
		for (int i = 1; i < points.Length; i++)
			Mouse(control, "OnMouseMove", MouseButtons.Left, points[i]);
		Mouse(control, "OnMouseUp", MouseButtons.Left, points[points.Length - 1]);
	}

	// Mono's IPC channels are sockets in the temporary folder, named by their ports: the binders
	// started get a folder of their own, away from other tests' services.
	static Process StartBinder(string temporary, string arguments)
	{
		ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Binder.exe") + "\" " + arguments);
		start.UseShellExecute = false;
		start.EnvironmentVariables["TMPDIR"] = temporary;
		start.RedirectStandardOutput = true;
		start.RedirectStandardError = true;
		Process process = Process.Start(start);
		process.OutputDataReceived += delegate { };
		process.ErrorDataReceived += delegate { };
		process.BeginOutputReadLine();
		process.BeginErrorReadLine();
		return process;
	}

	// The window shows the editor on the database's note; ink drawn is saved when it closes
	// and shown at the next start.
	[Fact]
	public void InkDrawnInTheWindowIsKeptInTheDatabaseAndShownAtTheNextStart()
	{
		string database = Path.Combine(fFolder, "Notes.gbd");
		BinderApplication first = new BinderApplication(false);
		first.Start(database);
		Application.DoEvents();
		Assert.True(first.MainWindow.Visible);
		Assert.Same(first.MainWindow, first.MainWindow.Editor.FindForm());
		Drag(first.MainWindow.Editor.Scribble, new Point(100, 100), new Point(150, 120), new Point(200, 160));
		Assert.Equal(1, first.MainWindow.Editor.Scribble.Ink.Strokes.Count);
		first.MainWindow.Close();
		Application.DoEvents();

		BinderApplication second = new BinderApplication(false);
		second.Start(database);
		Application.DoEvents();
		try
		{
			Assert.Equal(1, second.MainWindow.Editor.Scribble.Ink.Strokes.Count);
		}
		finally
		{
			second.MainWindow.Close();
		}
	}

	// With a faceless binder running, a second start naming another database hands its
	// command line over and exits, and the first opens that database.
	[Fact]
	public void ASecondStartHandsItsCommandLineToTheRunningBinderAndExits()
	{
		// Garviria.Binder starts the binder from its own folder.
		Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Binder.exe"), CommandLineIpc.Value.HostProcessStartInfo.FileName);
		string first = Path.Combine(fFolder, "First.gbd"), second = Path.Combine(fFolder, "Second.gbd");
		// (a socket's path holds at most 107 characters)
		string temporary = Directory.CreateDirectory(Path.Combine(Isolation.Work, "tmp")).FullName;
		using (Process running = StartBinder(temporary, "/noui \"" + first + "\""))
		{
			try
			{
				string served = Path.Combine(temporary, IpcServiceManager.PortName(CommandLineIpc.Value));
				for (int i = 0; i < 300 && !File.Exists(served); i++)
					Thread.Sleep(100);
				Assert.True(File.Exists(first));
				using (Process handing = StartBinder(temporary, "\"" + second + "\""))
				{
					Assert.True(handing.WaitForExit(60000));
					Assert.Equal(0, handing.ExitCode);
				}
				Assert.True(File.Exists(second));
				Assert.False(running.HasExited);
			}
			finally
			{
				if (!running.HasExited)
					running.Kill();
			}
		}
	}

	// A second program opening the database the binder holds is refused.
	[Fact]
	public void ADatabaseTheBinderHoldsCannotBeOpenedByAnotherProgram()
	{
		string database = Path.Combine(fFolder, "Held.gbd");
		// (a folder of its own: the binder killed leaves its socket behind)
		string temporary = Directory.CreateDirectory(Path.Combine(Isolation.Work, "held")).FullName;
		using (Process running = StartBinder(temporary, "/noui \"" + database + "\""))
		{
			try
			{
				string served = Path.Combine(temporary, IpcServiceManager.PortName(CommandLineIpc.Value));
				for (int i = 0; i < 300 && !File.Exists(served); i++)
					Thread.Sleep(100);
				Assert.Throws<Garviria.Base.SpitfireFile.FileAlreadyOpenException>(() => new Garviria.Base.SpitfireFile().Open(database));
			}
			finally
			{
				running.Kill();
			}
		}
	}

	// The upgrade plug-in in the folder is initialised and, with an older database
	// registered, asks once the database is open and the window idle; Yes sends ShowImportCommand,
	// which shows its provider's configuration control, and OK imports into the open database.
	[Fact]
	public void APlugInInTheFolderIsInitialisedAndItsImportRunsIntoTheOpenDatabase()
	{
		using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Garviria\GoBinder"))
			key.SetValue("Filename", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.pln"));
		UserSettings.Write("Upgrade", "RunWizard", true);
		BinderApplication binder = new BinderApplication(false);
		binder.Start(Path.Combine(fFolder, "Import.gbd"));
		List<string> added = new List<string>();
		binder.Database.ItemAdded += delegate(object sender, ItemEventArgs e) { added.Add(e.Item.DottedType.Name); };

		Control shown = null;
		DateTime end = DateTime.UtcNow.AddSeconds(60);
		System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
		timer.Interval = 50;
		timer.Tick += delegate
		{
			foreach (Form form in Application.OpenForms)
			{
				if (form.Text == "Import Existing Database?" && form.Visible)
				{
					((Button)Find(form, "Yes")).PerformClick();
					return;
				}
				if (form is ImportDialog && form.Visible)
				{
					shown = form.Controls[0];
					((Button)Find(shown, "Clear All")).PerformClick();
					((CheckBox)Find(shown, "Tasks")).Checked = true;
					((Button)Find(form, "OK")).PerformClick();
					return;
				}
			}
			if (shown != null || DateTime.UtcNow > end)
			{
				timer.Stop();
				binder.MainWindow.Close();
			}
		};
		timer.Start();
		Application.Run(binder.MainWindow);
		timer.Dispose();

		Assert.False(UserSettings.ReadBool("Upgrade", "RunWizard", true));
		Assert.IsType<Upgrade.ConfigurationControl>(shown);
		Assert.Contains("Item.Action.Task", added);
	}

	// A second import of the same older database updates the items the first one made.
	[Fact]
	public void ASecondImportUpdatesTheItemsOfTheFirst()
	{
		using (RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\Garviria\GoBinder"))
			key.SetValue("Filename", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.pln"));
		BinderApplication binder = new BinderApplication(true);
		binder.Start(Path.Combine(fFolder, "Twice.gbd"));
		// (a quit that an earlier test's binder left is taken here, not by the dialog's loop)
		Application.DoEvents();
		int[] counts = new int[2];
		for (int i = 0; i < 2; i++)
		{
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer();
			timer.Interval = 50;
			timer.Tick += delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					if (form is ImportDialog && form.Visible)
					{
						timer.Stop();
						((Button)Find(form, "Clear All")).PerformClick();
						((CheckBox)Find(form, "Appointments")).Checked = true;
						((CheckBox)Find(form, "Tasks")).Checked = true;
						((Button)Find(form, "OK")).PerformClick();
						return;
					}
				}
			};
			timer.Start();
			binder.ExecuteCommand(new Garviria.Binder.UI.ShowImportCommand(Upgrade.SpPlanPlusImport.GetImportDisplayName()));
			timer.Dispose();
			counts[i] = binder.Database.Query("SELECT *").Count;
		}
		binder.Disconnected();
		// the appointment and the task, once each
		Assert.Equal(new int[] { 2, 2 }, counts);
	}

	static Control Find(Control parent, string text)
	{
		foreach (Control control in parent.Controls)
		{
			if (control.Text == text)
				return control;
			Control found = Find(control, text);
			if (found != null)
				return found;
		}
		return null;
	}
}
