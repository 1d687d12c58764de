using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Data.Items;
using Garviria.Sync;
using Xunit;

namespace Upgrade.Tests
{
	public class UpgradeTests
	{
		private static Item Find(ArrayList items, string type, string title)
		{
			foreach (Item item in items)
			{
				if (item.DottedType.Name == type && (title == null || (string)item.Row[UpgradeMgr.FieldTitle] == title)) return item;
			}
			return null;
		}

		// At start-up an older database found through the registry is offered once; Yes
		// opens the import through ShowImportCommand.
		[Fact]
		public void StartUpOffersTheOlderDatabaseOnce()
		{
			Paths.Register("Garviria\\GoBinder");
			TestBinder binder = new TestBinder();
			new UpgradeUIPlugin().Initialize(binder);

			Paths.Answer("Import Existing Database?", delegate(Form box)
			{
				foreach (Control control in box.Controls)
				{
					Button button = control as Button;
					if (button != null && button.Text.Replace("&", "") == "Yes") button.PerformClick();
				}
			});
			binder.RaiseIdle();
			binder.RaiseIdle();

			Assert.Single(binder.Commands);
			Assert.Equal(SpPlanPlusImport.GetImportDisplayName(), ((ShowImportCommand)binder.Commands[0]).ImportDisplayName);
			Assert.False(Garviria.PlugIn.UserSettings.ReadBool("Upgrade", "RunWizard", true));
		}

		// The configuration page shows the registered path; on OK (Commit) each checked kind
		// becomes one import job of the path.
		[Fact]
		public void ConfigurationPageCommitsOneJobPerCheckedKind()
		{
			Paths.Register("Garviria\\GoBinder");
			BinderSyncGroupConfiguration config = new BinderSyncGroupConfiguration();
			using (Form form = new Form())
			{
				ConfigurationControl page = (ConfigurationControl)SpPlanPlusImport.GetImportConfigurationControl();
				form.Controls.Add(page);
				form.Show();
				page.Initialize(config, null, new TestBinder());
				Assert.Equal(Paths.Sample, Paths.Find<TextBox>(page).Text);

				((Button)Paths.Find(page, "Clear All")).PerformClick();
				((CheckBox)Paths.Find(page, "Tasks")).Checked = true;
				page.Commit();
				BinderSyncJobConfiguration job = (BinderSyncJobConfiguration)Assert.Single(config.Jobs);
				Assert.Equal(typeof(SpPlanPlusImport), job.ProviderType);
				Assert.Equal(Paths.Sample, job.Settings.ReadString(null, ConfigurationControl.SettingPath, null));
				Assert.True(job.Settings.ReadBool(null, ConfigurationControl.SettingTasks, false));
				Assert.False(job.Settings.ReadBool(null, ConfigurationControl.SettingNotes, false));

				// Select All checks the visible kinds only; a second commit replaces the jobs.
				((Button)Paths.Find(page, "Select All")).PerformClick();
				page.Commit();
				Assert.Equal(5, config.Jobs.Count);
			}
		}

		// Courses and announcements are shown (and imported) for Backpack only.
		[Fact]
		public void BackpackShowsCoursesAndAnnouncements()
		{
			Paths.Register("Garviria\\GoBinder");
			BinderSyncGroupConfiguration config = new BinderSyncGroupConfiguration();
			TestBinder backpack = new TestBinder();
			backpack.ShortName = "Backpack";
			using (Form form = new Form())
			{
				ConfigurationControl page = (ConfigurationControl)SpPlanPlusImport.GetImportConfigurationControl();
				form.Controls.Add(page);
				form.Show();
				page.Initialize(config, null, backpack);
				// Backpack's own key has no value, so the GoBinder key is used.
				Assert.Equal(Paths.Sample, Paths.Find<TextBox>(page).Text);
				Assert.True(Paths.Find(page, "Courses").Visible);
				page.Commit();
				Assert.Equal(7, config.Jobs.Count);
			}
		}

		// The password prompt, shown while the changes are reported, asks again after a wrong
		// password and opens the protected folder with the right one.
		[Fact]
		public void PasswordPromptAsksAgainAfterAWrongPassword()
		{
			SyncSettings settings = new SyncSettings();
			settings.Write(null, ConfigurationControl.SettingPath, Paths.Sample);
			settings.Write(null, ConfigurationControl.SettingNotes, true);
			string[] typed = { "guess", "secret" };
			int tries = 0;
			Timer timer = new Timer();
			timer.Interval = 50;
			timer.Tick += delegate
			{
				foreach (Form prompt in Application.OpenForms)
				{
					if (prompt.Text == "Enter Password" && prompt.Visible && Paths.Find<TextBox>(prompt).Text == "" && tries < typed.Length)
					{
						Paths.Find<TextBox>(prompt).Text = typed[tries++];
						((Button)Paths.Find(prompt, "OK")).PerformClick();
						return;
					}
				}
			};
			timer.Start();
			ArrayList items = new TestImportSession(settings).Run(new SpPlanPlusImport());
			timer.Dispose();

			Assert.Equal(2, tries);
			Assert.NotNull(Find(items, "Item.Note", "Diary"));
		}

		// The import session reads every object of the chosen kinds from the older database
		// and the converters make them items, notes as ink documents.
		[Fact]
		public void ImportConvertsEveryKind()
		{
			SyncSettings settings = new SyncSettings();
			settings.Write(null, ConfigurationControl.SettingPath, Paths.Sample);
			foreach (string kind in new string[] { ConfigurationControl.SettingNotes, ConfigurationControl.SettingAppointments,
				ConfigurationControl.SettingTasks, ConfigurationControl.SettingContacts, ConfigurationControl.SettingDailyNotes,
				ConfigurationControl.SettingCourses, ConfigurationControl.SettingAnnouncements, ConfigurationControl.SettingMissionValues,
				ConfigurationControl.SettingGoals, ConfigurationControl.SettingCompasses })
			{
				settings.Write(null, kind, true);
			}

			// The protected folder's password is asked for while the changes are reported.
			Paths.Answer("Enter Password", delegate(Form prompt)
			{
				Paths.Find<TextBox>(prompt).Text = "secret";
				((Button)Paths.Find(prompt, "OK")).PerformClick();
			});
			ArrayList items = new TestImportSession(settings).Run(new SpPlanPlusImport());
			string path = Path.Combine(Paths.Folder, "Import." + Guid.NewGuid().ToString("N") + ".gbd");
			Garviria.Base.SpitfireFile file = new Garviria.Base.SpitfireFile();
			file.Create(path);
			Database database = file.OpenDatabase("User", null);
			foreach (Item item in items) database.SaveItem(item);
			file.Flush();

			Assert.Equal(15, items.Count);
			Item folder = Find(items, "Item.Folder", "Work");
			Item note = database.GetItem(Find(items, "Item.Note", "Project plan").ItemId);
			Assert.Equal(folder.ItemId, note.Links[0].ItemId);
			Assert.Equal(LinkType.Parent, note.Links[0].LinkType);
			Assert.NotNull(Find(items, "Item.Note", "Diary"));
			Assert.True(note.HasNotes);
			using (Stream stream = note.Notes.Open(BlobAccess.Read, FileShare.Read))
			{
				Garviria.Ink.Scribble.Document document = new Garviria.Ink.Scribble.Document();
				document.Load(stream);
				Assert.Equal(2, document.Pages.Count);
				Assert.Equal(new DateTime(2005, 2, 14), document.Date);
			}

			Item appointment = Find(items, "Item.Appointment", "Dentist");
			Assert.Equal(new DateTime(2005, 3, 3, 14, 0, 0), appointment.Row[UpgradeMgr.FieldStart]);
			Item task = Find(items, "Item.Action.Task", "Call the plumber");
			Assert.Equal(0, task.Row[UpgradeMgr.FieldPriority]);
			Assert.Equal(1, task.Row[UpgradeMgr.FieldPriorityNumber]);

			Item contact = database.GetItem(Find(items, "Item.Contact", null).ItemId);
			ContactRelativeCollection relatives = (ContactRelativeCollection)contact.Row[UpgradeMgr.FieldRelatives];
			Assert.Equal(ContactRelationship.Father, relatives[0].Relationship);
			Assert.Equal("Mary Doe", relatives[1].Name.ToPlainText());
			Assert.Equal(3, ((ContactLocatorCollection)contact.Row[UpgradeMgr.FieldLocators]).Count);

			foreach (string type in new string[] { "Item.Note.DailyNote", "Item.Course", "Item.Note.Announcement",
				"Item.Note.FCMission", "Item.Note.FCValue", "Item.Action.Goal" })
			{
				Assert.NotNull(Find(items, type, null));
			}
			Assert.NotNull(Find(items, "Item.FCRoleEntry", "Runner"));
			file.Close();
		}

		// A kind whose switch is off is not read.
		[Fact]
		public void ImportReadsOnlyTheChosenKinds()
		{
			SyncSettings settings = new SyncSettings();
			settings.Write(null, ConfigurationControl.SettingPath, Paths.Sample);
			settings.Write(null, ConfigurationControl.SettingTasks, true);
			Item task = (Item)Assert.Single(new TestImportSession(settings).Run(new SpPlanPlusImport()));
			Assert.Equal("Item.Action.Task", task.DottedType.Name);
		}
	}
}
