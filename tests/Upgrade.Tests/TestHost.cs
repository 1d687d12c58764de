using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Ink;
using Garviria.Sync;
using Microsoft.Win32;

namespace Upgrade.Tests
{
	/// <summary>
	/// The binder as the plug-in sees it, for the tests: Binder.exe's part (the application the
	/// UI plug-in is initialised with, the target of its commands, and the import session).
	/// </summary>
	internal class TestBinder : IBinderApplication, ICommandTarget
	{
		public string ShortName = "GoBinder";
		public ArrayList Commands = new ArrayList();

		public IWin32Window TopWindow { get { return null; } }
		public string ApplicationShortName { get { return ShortName; } }
		public string CurrentDatabasePath { get { return Path.Combine(Paths.Folder, "Current.sfd"); } }
		public event EventHandler DatabaseOpenedAndUIIdle;

		public void RaiseIdle()
		{
			if (DatabaseOpenedAndUIIdle != null) DatabaseOpenedAndUIIdle(this, EventArgs.Empty);
		}

		public bool GetCommandStatus(Command command) { return true; }
		public void ExecuteCommand(Command command) { Commands.Add(command); }
	}

	/// <summary>
	/// An import session over one job: starts the provider, has it report its changes and reads
	/// each reported item.
	/// </summary>
	internal class TestImportSession : ISyncImportSession
	{
		private SyncSettings fSettings;
		private Hashtable fIds = new Hashtable();
		private ArrayList fReported = new ArrayList();

		public TestImportSession(SyncSettings settings)
		{
			fSettings = settings;
		}

		public SyncSettings JobSettings { get { return fSettings; } }

		public ItemId ItemIdFromDatabaseItemId(DatabaseItemId databaseItemId)
		{
			if (!fIds.Contains(databaseItemId)) fIds[databaseItemId] = ItemId.NewItemId();
			return (ItemId)fIds[databaseItemId];
		}

		public void ReportItemChanged(ItemId itemId) { fReported.Add(itemId); }

		public ArrayList Run(ISyncProvider provider)
		{
			ArrayList items = new ArrayList();
			provider.StartSession(this);
			provider.ReportChanges(null);
			foreach (ItemId id in fReported) items.Add(provider.Read(id));
			provider.FlushChanges();
			return items;
		}
	}

	internal static class Paths
	{
		public static readonly string Folder;
		public static readonly string Sample;

		/// <summary>
		/// Upgrade.runsettings gives the tests a home of their own, where Mono keeps the current
		/// user's registry; the keys the tests write are cleared there first.
		/// </summary>
		static Paths()
		{
			if (!Environment.GetFolderPath(Environment.SpecialFolder.Personal).EndsWith("Upgrade.Tests.home"))
				throw new InvalidOperationException("Run the tests with Upgrade.runsettings (dotnet test does).");
			Registry.CurrentUser.DeleteSubKeyTree("Software\\Garviria", false);
			Folder = Path.GetTempPath();
			Sample = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.pln");
		}

		/// <summary>
		/// Registers the sample as the older database the given product finds.
		/// </summary>
		public static void Register(string productKey)
		{
			using (RegistryKey key = Registry.CurrentUser.CreateSubKey("Software\\" + productKey))
			{
				key.SetValue("Filename", Sample);
			}
		}

		/// <summary>
		/// Calls answer on the first open form with the title, from the message loop of whatever
		/// modal window the code under test shows.
		/// </summary>
		public static Timer Answer(string title, Action<Form> answer)
		{
			Timer timer = new Timer();
			timer.Interval = 50;
			timer.Tick += delegate
			{
				foreach (Form form in Application.OpenForms)
				{
					if (form.Text == title && form.Visible)
					{
						timer.Stop();
						answer(form);
						return;
					}
				}
			};
			timer.Start();
			return timer;
		}

		public static Control Find(Control parent, string text)
		{
			foreach (Control control in parent.Controls)
			{
				if (control.Text == text) return control;
				Control found = Find(control, text);
				if (found != null) return found;
			}
			return null;
		}

		public static T Find<T>(Control parent) where T : Control
		{
			foreach (Control control in parent.Controls)
			{
				if (control is T) return (T)control;
				T found = Find<T>(control);
				if (found != null) return found;
			}
			return null;
		}
	}
}
