/*
 * Lets the user pick an existing database file and the kinds of items to import, then turns those
 * choices into sync jobs inside a group configuration. The host must call SetSyncProviderType and
 * Initialize before Commit, because Commit reads both the configuration and the provider type they
 * store. Initialize picks a default folder prefix from the application's short name, fills the
 * path box, and shows optional check boxes when matching data plug-ins are installed. Browse_Click
 * updates the stored path and the box. Commit rereads the box, drops this provider's jobs and adds
 * one job per checked kind.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

using Garviria.Base;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Data.Items;
using Garviria.Sync;

namespace Upgrade
{
	/// <summary>
	/// Summary description for ConfigurationControl.
	/// </summary>
	public class ConfigurationControl : System.Windows.Forms.UserControl, ISyncConfigurationControl
	{
		private GroupBox fUpgradeNoteGroup;
		private Label fInformation;
		/// <summary>
		/// Set by Initialize and read for the short name, the existing database path and, in
		/// Browse_Click, the currently open database path.
		/// </summary>
		private IBinderApplication fBinderApplication;

		/// <summary>
		/// Commit removes and adds jobs on this same object passed to Initialize.
		/// </summary>
		private BinderSyncGroupConfiguration fConfig;
		/// <summary>
		/// Stamped on every new job and used by Commit to recognise which jobs belong to this
		/// control.
		/// </summary>
		private Type fSyncProviderType;

		private static WxLibrary sm_Library = new WxLibrary();
		/// <summary>
		/// Keys for each job's Settings. SettingPath holds the source file, and every other key
		/// names one item kind whose flag is written as true.
		/// </summary>
		public static string SettingPath = "Path";
		public static string SettingNotes = "Notes";
		public static string SettingAppointments = "Appointments";
		public static string SettingTasks = "Tasks";
		public static string SettingContacts = "Contacts";
		public static string SettingDailyNotes = "DailyNotes";
		public static string SettingCourses = "Courses";
		public static string SettingAnnouncements = "Announcements";
		public static string SettingMissionValues = "MissionValues";
		public static string SettingGoals = "Goals";
		public static string SettingCompasses = "Compasses";

		/// <summary>
		/// Starts as the existing database path, may be changed by Browse_Click, and is overwritten
		/// from the text box in Commit, so typing in the box wins over the last browse.
		/// </summary>
		private string fFilePath;
		/// <summary>
		/// Always one of "PlanPlus", "Backpack" or "GoBinder" after Initialize. Browse_Click builds
		/// the default folder from it, e.g. "Backpack Databases".
		/// </summary>
		private string fDBFolderPrefix;
		private TextBox fDatabasePath;
		private Button fBrowseButton;
		private GroupBox groupBox1;
		private OpenFileDialog fOpenFileDialog;

		private GroupBox fDataTypeGroup;
		private CheckBox fNotes;
		private CheckBox fAppointments;
		private CheckBox fTasks;
		private CheckBox fContacts;
		private CheckBox fCourses;
		private CheckBox fMissionValues;
		private CheckBox fCompasses;
		private CheckBox fGoals; 
		private CheckBox fAnnouncements;
		private CheckBox fDailyNotes;
		private Button fClearAll;
		private Button fSelectAll;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public ConfigurationControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// If this is never called, new jobs get a null provider type and Commit removes jobs whose
		/// type is null.
		/// </summary>
		public void SetSyncProviderType(Type syncProviderType)
		{
			fSyncProviderType = syncProviderType;
		}

		/// <summary>
		/// The application must implement IBinderApplication. Otherwise the cast yields null and
		/// reading ApplicationShortName throws.
		/// </summary>
		public void Initialize(BinderSyncGroupConfiguration existingConfiguration, Database database, object application) 
		{
			fBinderApplication = application as IBinderApplication;
			fConfig = existingConfiguration;

			PlugInInfo type = null;
			string strAppName = fBinderApplication.ApplicationShortName;
			// An exact match is needed. Any other name falls through to the GoBinder branch.
			if (strAppName == "PlanPlus for Windows")
			{
				// The prefix picks the default browse folder, for example "PlanPlus Databases"
				// under My Documents.
				fDBFolderPrefix = "PlanPlus";
			} 
			else if (strAppName == "Backpack")
			{
				fDBFolderPrefix = "Backpack";
				// Courses and announcements are Backpack's own kinds: shown and checked only there.
				fCourses.Visible = true;
				fCourses.Checked = true;
				fAnnouncements.Visible = true;
				fAnnouncements.Checked = true;
			} 
			else 
			{
				fDBFolderPrefix = "GoBinder";
			}

			// The same value is shown in the box, so Commit imports it unless the user changes it.
			fFilePath = SpPlanPlusImport.GetExistingDatabasePath(fBinderApplication);
			fDatabasePath.Text = fFilePath;

			// Mission/Values, Goals and Weekly Compasses start hidden and are shown and checked
			// only when a matching data plug-in is installed. Either of the two mission and value
			// note types is enough to show Mission/Values.
			ArrayList dataPlugIns = PlugInManager.GetPlugInManager().DataPlugIns;
			// Matches only ever show and check boxes, never clear them, so the order of plug-ins
			// and duplicate entries make no difference.
			for (int i = 0; i < dataPlugIns.Count; i++) 
			{
				type = dataPlugIns[i] as PlugInInfo;
				// Entries that are not PlugInInfo are skipped.
				if (type == null) 
				{
					continue;
				}
				// The whole dotted name must equal one of these strings. A shorter name such as
				// "Item.Note" shows nothing.
				if(type.DottedType.Name.CompareTo("Item.Note.FCMission") == 0 ||
					type.DottedType.Name.CompareTo("Item.Note.FCValue") == 0)
				{
					fMissionValues.Visible = true;
					fMissionValues.Checked = true;
				}
				else if (type.DottedType.Name.CompareTo("Item.Action.Goal") == 0)
				{
					fGoals.Visible = true;
					fGoals.Checked = true;
				}
				else if(type.DottedType.Name.CompareTo("Item.FCRoleEntry") == 0)
				{
					fCompasses.Visible = true;
					fCompasses.Checked = true;
				}

			}
		}

		/// <summary>
		/// Builds one import job for one kind of item. Each job stores the source path plus a
		/// single true flag named by dataSetting, so selecting several kinds adds several jobs.
		/// </summary>
		private void AddJobToConfig(BinderSyncGroupConfiguration config, string jobName, string dataSetting) 
		{
			BinderSyncJobConfiguration job = null;

			// A fresh job per call, so jobs for different kinds share no settings objects.
			job = new BinderSyncJobConfiguration();
			job.JobControl.JobName = jobName;
			// The job only copies out and deletes on neither side, so nothing in the current
			// database is removed. With Overwrite, conflicting items take the copied version.
			job.JobControl.CopyIn = false;
			job.JobControl.CopyOut = true;
			job.JobControl.DeleteIn = DeleteOption.None;
			job.JobControl.DeleteOut = DeleteOption.None;
			job.JobControl.SyncUIFlags = SyncUIFlags.UIAll;
			job.JobControl.ConflictResolution = ConflictResolution.Overwrite;
			job.JobControl.Matching = true;
			// This tag is what a later Commit matches on to replace the job.
			job.ProviderType = fSyncProviderType;
			// Written as it stands at Commit, so an empty box gives an empty path.
			job.Settings.Write(null, SettingPath, fFilePath);
            // Kinds that are not selected get no key in this job at all, not a false value.
            job.Settings.Write(null, dataSetting, true);
			// The source query matches nothing.
			job.SourceQuery = SqlWhere.MatchNone;
			// Appended at the end, so jobs appear in the order of the if-lines in Commit.
			config.Jobs.Add(job);
		}

		/// <summary>
		/// On OK: replaces this provider's jobs in the configuration with one import job for each
		/// checked kind, reading the database named in the path box.
		/// </summary>
		public void Commit()
		{
			// Read before any job is built, because AddJobToConfig writes fFilePath into each job.
			fFilePath = fDatabasePath.Text;
			// The loop counts down so RemoveAt never shifts an unvisited entry. For example, with
			// jobs [A, B] that both belong to this provider, counting up would remove A at 0, move
			// B to 0, and end at 1 with B kept.
			for (int i = fConfig.Jobs.Count - 1; i >= 0; i--)
			{
				// The direct cast throws if any job is not a BinderSyncJobConfiguration. Jobs of
				// other providers are left in place.
				if (((BinderSyncJobConfiguration)fConfig.Jobs[i]).ProviderType == fSyncProviderType)
				{
					fConfig.Jobs.RemoveAt(i);
				}
			}
			// Only Checked decides. With nothing checked, this provider ends with no jobs at all;
			// with all ten checked, it gets ten.
			if (fNotes.Checked) AddJobToConfig(fConfig, "Import Notes", SettingNotes);
			if (fAppointments.Checked) AddJobToConfig(fConfig, "Import Appointments", SettingAppointments);
			if (fTasks.Checked) AddJobToConfig(fConfig, "Import Tasks", SettingTasks);
			if (fContacts.Checked) AddJobToConfig(fConfig, "Import Contacts", SettingContacts);
			if (fDailyNotes.Checked) AddJobToConfig(fConfig, "Import Daily Notes", SettingDailyNotes);
			if (fCourses.Checked) AddJobToConfig(fConfig, "Import Courses", SettingCourses);
			if (fAnnouncements.Checked) AddJobToConfig(fConfig, "Import Announcements", SettingAnnouncements);
			if (fMissionValues.Checked) AddJobToConfig(fConfig, "Import Mission / Values", SettingMissionValues);
			if (fGoals.Checked) AddJobToConfig(fConfig, "Import Goals", SettingGoals);
			if (fCompasses.Checked) AddJobToConfig(fConfig, "Import Weekly Compasses", SettingCompasses);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing) 
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.fDatabasePath = new System.Windows.Forms.TextBox();
            this.fBrowseButton = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.fOpenFileDialog = new System.Windows.Forms.OpenFileDialog();
            this.fDataTypeGroup = new System.Windows.Forms.GroupBox();
            this.fDailyNotes = new System.Windows.Forms.CheckBox();
            this.fAnnouncements = new System.Windows.Forms.CheckBox();
            this.fSelectAll = new System.Windows.Forms.Button();
            this.fClearAll = new System.Windows.Forms.Button();
            this.fGoals = new System.Windows.Forms.CheckBox();
            this.fCompasses = new System.Windows.Forms.CheckBox();
            this.fMissionValues = new System.Windows.Forms.CheckBox();
            this.fCourses = new System.Windows.Forms.CheckBox();
            this.fContacts = new System.Windows.Forms.CheckBox();
            this.fTasks = new System.Windows.Forms.CheckBox();
            this.fAppointments = new System.Windows.Forms.CheckBox();
            this.fNotes = new System.Windows.Forms.CheckBox();
            this.fUpgradeNoteGroup = new System.Windows.Forms.GroupBox();
            this.fInformation = new System.Windows.Forms.Label();
            this.groupBox1.SuspendLayout();
            this.fDataTypeGroup.SuspendLayout();
            this.fUpgradeNoteGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // fDatabasePath
            // 
            this.fDatabasePath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.fDatabasePath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.fDatabasePath.Location = new System.Drawing.Point(16, 24);
            this.fDatabasePath.Name = "fDatabasePath";
            this.fDatabasePath.Size = new System.Drawing.Size(280, 20);
            this.fDatabasePath.TabIndex = 0;
            this.fDatabasePath.Text = "";
            // 
            // fBrowseButton
            // 
            this.fBrowseButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.fBrowseButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fBrowseButton.Location = new System.Drawing.Point(313, 24);
            this.fBrowseButton.Name = "fBrowseButton";
            this.fBrowseButton.TabIndex = 1;
            this.fBrowseButton.Text = "Browse...";
            this.fBrowseButton.Click += new System.EventHandler(this.Browse_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.fDatabasePath);
            this.groupBox1.Controls.Add(this.fBrowseButton);
            this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox1.Location = new System.Drawing.Point(8, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(404, 64);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Database to import";
            // 
            // fOpenFileDialog
            // 
            this.fOpenFileDialog.DefaultExt = "pln";
            this.fOpenFileDialog.Title = "Open Existing Database";
            // 
            // fDataTypeGroup
            // 
            this.fDataTypeGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.fDataTypeGroup.Controls.Add(this.fDailyNotes);
            this.fDataTypeGroup.Controls.Add(this.fAnnouncements);
            this.fDataTypeGroup.Controls.Add(this.fSelectAll);
            this.fDataTypeGroup.Controls.Add(this.fClearAll);
            this.fDataTypeGroup.Controls.Add(this.fGoals);
            this.fDataTypeGroup.Controls.Add(this.fCompasses);
            this.fDataTypeGroup.Controls.Add(this.fMissionValues);
            this.fDataTypeGroup.Controls.Add(this.fCourses);
            this.fDataTypeGroup.Controls.Add(this.fContacts);
            this.fDataTypeGroup.Controls.Add(this.fTasks);
            this.fDataTypeGroup.Controls.Add(this.fAppointments);
            this.fDataTypeGroup.Controls.Add(this.fNotes);
            this.fDataTypeGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fDataTypeGroup.Location = new System.Drawing.Point(8, 80);
            this.fDataTypeGroup.Name = "fDataTypeGroup";
            this.fDataTypeGroup.Size = new System.Drawing.Size(404, 216);
            this.fDataTypeGroup.TabIndex = 3;
            this.fDataTypeGroup.TabStop = false;
            this.fDataTypeGroup.Text = "Items to import";
            // 
            // fDailyNotes
            // 
            this.fDailyNotes.Checked = true;
            this.fDailyNotes.CheckState = System.Windows.Forms.CheckState.Checked;
            this.fDailyNotes.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fDailyNotes.Location = new System.Drawing.Point(16, 152);
            this.fDailyNotes.Name = "fDailyNotes";
            this.fDailyNotes.Size = new System.Drawing.Size(120, 24);
            this.fDailyNotes.TabIndex = 11;
            this.fDailyNotes.Text = "Daily Notes";
            // 
            // fAnnouncements
            // 
            this.fAnnouncements.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fAnnouncements.Location = new System.Drawing.Point(144, 152);
            this.fAnnouncements.Name = "fAnnouncements";
            this.fAnnouncements.Size = new System.Drawing.Size(128, 24);
            this.fAnnouncements.TabIndex = 10;
            this.fAnnouncements.Text = "Announcements";
            this.fAnnouncements.Visible = false;
            // 
            // fSelectAll
            // 
            this.fSelectAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.fSelectAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fSelectAll.Location = new System.Drawing.Point(16, 184);
            this.fSelectAll.Name = "fSelectAll";
            this.fSelectAll.TabIndex = 9;
            this.fSelectAll.Text = "Select All";
            this.fSelectAll.Click += new System.EventHandler(this.SelectAll_Click);
            // 
            // fClearAll
            // 
            this.fClearAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.fClearAll.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fClearAll.Location = new System.Drawing.Point(96, 184);
            this.fClearAll.Name = "fClearAll";
            this.fClearAll.TabIndex = 8;
            this.fClearAll.Text = "Clear All";
            this.fClearAll.Click += new System.EventHandler(this.ClearAll_Click);
            // 
            // fGoals
            // 
            this.fGoals.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fGoals.Location = new System.Drawing.Point(144, 24);
            this.fGoals.Name = "fGoals";
            this.fGoals.Size = new System.Drawing.Size(128, 24);
            this.fGoals.TabIndex = 7;
            this.fGoals.Text = "Goals";
            this.fGoals.Visible = false;
            // 
            // fCompasses
            // 
            this.fCompasses.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fCompasses.Location = new System.Drawing.Point(144, 88);
            this.fCompasses.Name = "fCompasses";
            this.fCompasses.Size = new System.Drawing.Size(128, 24);
            this.fCompasses.TabIndex = 6;
            this.fCompasses.Text = "Weekly Compasses";
            this.fCompasses.Visible = false;
            // 
            // fMissionValues
            // 
            this.fMissionValues.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fMissionValues.Location = new System.Drawing.Point(144, 56);
            this.fMissionValues.Name = "fMissionValues";
            this.fMissionValues.Size = new System.Drawing.Size(128, 24);
            this.fMissionValues.TabIndex = 5;
            this.fMissionValues.Text = "Mission / Values";
            this.fMissionValues.Visible = false;
            // 
            // fCourses
            // 
            this.fCourses.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fCourses.Location = new System.Drawing.Point(144, 120);
            this.fCourses.Name = "fCourses";
            this.fCourses.Size = new System.Drawing.Size(128, 24);
            this.fCourses.TabIndex = 4;
            this.fCourses.Text = "Courses";
            this.fCourses.Visible = false;
            // 
            // fContacts
            // 
            this.fContacts.Checked = true;
            this.fContacts.CheckState = System.Windows.Forms.CheckState.Checked;
            this.fContacts.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fContacts.Location = new System.Drawing.Point(16, 120);
            this.fContacts.Name = "fContacts";
            this.fContacts.Size = new System.Drawing.Size(120, 24);
            this.fContacts.TabIndex = 3;
            this.fContacts.Text = "Contacts";
            // 
            // fTasks
            // 
            this.fTasks.Checked = true;
            this.fTasks.CheckState = System.Windows.Forms.CheckState.Checked;
            this.fTasks.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fTasks.Location = new System.Drawing.Point(16, 88);
            this.fTasks.Name = "fTasks";
            this.fTasks.Size = new System.Drawing.Size(120, 24);
            this.fTasks.TabIndex = 2;
            this.fTasks.Text = "Tasks";
            // 
            // fAppointments
            // 
            this.fAppointments.Checked = true;
            this.fAppointments.CheckState = System.Windows.Forms.CheckState.Checked;
            this.fAppointments.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fAppointments.Location = new System.Drawing.Point(16, 56);
            this.fAppointments.Name = "fAppointments";
            this.fAppointments.Size = new System.Drawing.Size(120, 24);
            this.fAppointments.TabIndex = 1;
            this.fAppointments.Text = "Appointments";
            // 
            // fNotes
            // 
            this.fNotes.Checked = true;
            this.fNotes.CheckState = System.Windows.Forms.CheckState.Checked;
            this.fNotes.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fNotes.Location = new System.Drawing.Point(16, 24);
            this.fNotes.Name = "fNotes";
            this.fNotes.Size = new System.Drawing.Size(120, 24);
            this.fNotes.TabIndex = 0;
            this.fNotes.Text = "Notes";
            // 
            // fUpgradeNoteGroup
            // 
            this.fUpgradeNoteGroup.Controls.Add(this.fInformation);
            this.fUpgradeNoteGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fUpgradeNoteGroup.Location = new System.Drawing.Point(8, 304);
            this.fUpgradeNoteGroup.Name = "fUpgradeNoteGroup";
            this.fUpgradeNoteGroup.Size = new System.Drawing.Size(404, 80);
            this.fUpgradeNoteGroup.TabIndex = 4;
            this.fUpgradeNoteGroup.TabStop = false;
            this.fUpgradeNoteGroup.Text = "Important information";
            // 
            // fInformation
            // 
            this.fInformation.Location = new System.Drawing.Point(8, 16);
            this.fInformation.Name = "fInformation";
            this.fInformation.Size = new System.Drawing.Size(384, 56);
            this.fInformation.TabIndex = 0;
            this.fInformation.Text = "Importing a large database may take several hours. Make sure your computer is plu" +
                "gged in.";
            // 
            // ConfigurationControl
            // 
            this.Controls.Add(this.fUpgradeNoteGroup);
            this.Controls.Add(this.fDataTypeGroup);
            this.Controls.Add(this.groupBox1);
            this.Name = "ConfigurationControl";
            this.Size = new System.Drawing.Size(420, 390);
            this.groupBox1.ResumeLayout(false);
            this.fDataTypeGroup.ResumeLayout(false);
            this.fUpgradeNoteGroup.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion


		private void Browse_Click(object sender, System.EventArgs e)
		{
			string initialDirectory = string.Empty;

			// File.Exists is false for a null or empty path, so the default folder below is used.
			// For "C:\Data\a.pln" the start folder is "C:\Data".
			if (File.Exists(fFilePath)) 
			{
				initialDirectory = Path.GetDirectoryName(fFilePath);
			}
			// Falls back to the default folder when the current path names no existing file.
			if (initialDirectory.Length == 0) 
			{
				// With prefix "Backpack" this gives My Documents\Backpack Databases.
				string env = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
				initialDirectory = Path.Combine(env, String.Format("{0} Databases", fDBFolderPrefix));
			}

			// Preselects the current file in the dialog.
			fOpenFileDialog.FileName = fFilePath;
			// InitialDirectory is set only for a folder that exists. Otherwise the dialog keeps
			// its own default.
			if (Directory.Exists(initialDirectory))
			{
				fOpenFileDialog.InitialDirectory = initialDirectory;
			}
			// Both .pln and .pli files are listed. DefaultExt is "pln".
			fOpenFileDialog.Filter = "Existing Databases (*.pln;*.pli)|*.pln;*.pli";
			// On Cancel, fFilePath and the box stay as they were.
			if (fOpenFileDialog.ShowDialog(this) == DialogResult.OK) 
			{

				fFilePath = fOpenFileDialog.FileName;

				// Picking the database that is already open is treated as no choice: the path is
				// cleared so the import never reads from the open database. The compare ignores
				// case because Windows paths are not case-sensitive.
				if (String.Compare(fFilePath, fBinderApplication.CurrentDatabasePath, true) == 0) 
				{
					fDatabasePath.Text = String.Empty;
					fFilePath = String.Empty;
				} 
				else 
				{
					// The box and fFilePath agree after a successful pick, but Commit still
					// rereads the box.
					fDatabasePath.Text = fFilePath;
				}
			}
		}

		/// <summary>
		/// Hidden boxes are cleared too.
		/// </summary>
		private void ClearAll_Click(object sender, System.EventArgs e)
		{
			fNotes.Checked = false;
			fAppointments.Checked = false;
			fTasks.Checked = false;
			fContacts.Checked = false;
			fDailyNotes.Checked = false;
			fCourses.Checked = false;
			fAnnouncements.Checked = false;
			fMissionValues.Checked = false;
			fGoals.Checked = false;
			fCompasses.Checked = false;
		}

		/// <summary>
		/// Only visible boxes are checked, so types without a plug-in stay unselected.
		/// </summary>
		private void SelectAll_Click(object sender, System.EventArgs e)
		{
			if (fNotes.Visible)
			{
				fNotes.Checked = true;
			}
			if (fAppointments.Visible)
			{
				fAppointments.Checked = true;
			}
			if (fTasks.Visible)
			{
				fTasks.Checked = true;
			}
			if (fContacts.Visible)
			{
				fContacts.Checked = true;
			}
			if (fDailyNotes.Visible)
			{
				fDailyNotes.Checked = true;
			}
			if (fCourses.Visible)
			{
				fCourses.Checked = true;
			}
			if (fAnnouncements.Visible)
			{
				fAnnouncements.Checked = true;
			}
			if (fMissionValues.Visible)
			{
				fMissionValues.Checked = true;
			}
			if (fGoals.Visible)
			{
				fGoals.Checked = true;
			}
			if (fCompasses.Visible)
			{
				fCompasses.Checked = true;
			}
		}
	}
}
