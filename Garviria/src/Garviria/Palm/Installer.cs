/*
 * Installs, enables and disables conduits and queues database files for desktop users, and can
 * undo those changes as one unit. Each change first records what is needed to undo it in one of
 * five ArrayLists, then makes the change and marks a conduit refresh as needed. Commit discards
 * the records, while Rollback replays them group by group and then clears them; both call
 * Hotsync.RefreshConduits once when anything changed. InstallSystem drives InstallUser for every
 * desktop user, and nested progress objects rescale each step into the caller's 0..100 range. As a
 * MarshalByRefObject, an instance can be called across application domains by reference.
 */
using Microsoft.VisualC;
using System.Collections;

namespace Garviria.Palm {
	/// <summary>
	/// Remotable object to support installation of the Garviria Client.
	/// </summary>
	public partial class Installer: System.MarshalByRefObject {

		/// <summary>
		/// Undo record for a conduit install or uninstall. A null Info means the conduit was absent
		/// before, so rollback uninstalls it.
		/// </summary>
		[MiscellaneousBits(1)]
		private class ConduitInstallationRevertInfo {
			public string CreatorId;
			public Conduits.ConduitInfo Info;
		}

		/// <summary>
		/// Undo record holding both sync preferences as they were before an enable or a disable.
		/// </summary>
		[MiscellaneousBits(1)]
		private class ConduitStatusRevertInfo {
			public int PalmUserId;
			public string CreatorId;
			public Conduits.SyncPreference PermanentPreference;
			public Conduits.SyncPreference TemporaryPreference;
		}

		/// <summary>
		/// Names a database file queued for a user, so rollback can cancel that queued install.
		/// </summary>
		[MiscellaneousBits(1)]
		private class DatabaseInstallCancelInfo {
			public int PalmUserId;
			public string DatabaseFilename;
		}

		/// <summary>
		/// Holds the settings dictionary supplied as the previous state, which is written back on
		/// rollback.
		/// </summary>
		[MiscellaneousBits(1)]
		private class UserSettingsRevertInfo {
			public int PalmUserId;
			public IDictionary Settings;
		}

		/// <summary>
		/// Rescales a sub-step's numerator/denominator into the percentStart..percentEnd band and
		/// reports it out of 100. With band 1..30, a report of 50/100 gives 29*50/100+1 = 15.
		/// Integer division truncates, and a zero denominator throws DivideByZeroException.
		/// </summary>
		private class ProgressReport {
			private ProgressCallback m_pHigherProgress;
			private int fPercentStart;
			private int fPercentEnd;

			public ProgressReport(
				ProgressCallback higherProgress,
				int percentStart, int percentEnd)
			{
				this.m_pHigherProgress = higherProgress;
				this.fPercentStart = percentStart;
				this.fPercentEnd = percentEnd;
			}

			public void ProgressCallback(int numerator, int denominator) {
				if (m_pHigherProgress != null)
					m_pHigherProgress(((fPercentEnd - fPercentStart)*numerator)/denominator + fPercentStart, 100);
			}
		}

		/// <summary>
		/// Same arithmetic as ProgressReport; InstallSystem uses it to give each desktop user a
		/// slice of the overall range.
		/// </summary>
		private class ProgressAggregator {
			private ProgressCallback m_pHigherProgress;
			private int fPercentStart;
			private int fPercentEnd;

			public ProgressAggregator(
				ProgressCallback higherProgress,
				int percentStart, int percentEnd)
			{
				this.m_pHigherProgress = higherProgress;
				this.fPercentStart = percentStart;
				this.fPercentEnd = percentEnd;
			}

			public void ProgressCallback(int numerator, int denominator) {
				if (m_pHigherProgress != null)
					m_pHigherProgress(((fPercentEnd - fPercentStart)*numerator)/denominator + fPercentStart, 100);
			}
		}

		/// <summary>
		/// Every undo list starts empty and no refresh is pending.
		/// </summary>
		public Installer() {
			m_pRevertInstallation = new ArrayList();
			m_pSystemRevertInstallation = new ArrayList();
			m_pRevertStatusInfo = new ArrayList();
			m_pDatabaseInstallCancel = new ArrayList();
			m_pRevertUserSettings = new ArrayList();
			m_bRefreshNeeded = false;
		}

		/// <summary>
		/// Skips the install when the system or user conduit already uses the same DLL. The undo
		/// record is added before installing, so Rollback still removes a conduit whose install
		/// failed partway.
		/// </summary>
		private void InstallConduit(string creatorId, Conduits.ConduitInfo info, ProgressCallback callback) {
			if (!IsInstalledUser(info, creatorId)) {
				ConduitInstallationRevertInfo revert = new ConduitInstallationRevertInfo();
				revert.CreatorId = creatorId;
				revert.Info = null;
				m_pRevertInstallation.Add(revert);

				Conduits.InstallConduit(creatorId, info, callback);
				m_bRefreshNeeded = true;
			}
		}

		/// <summary>
		/// Saves the current conduit info before removing it, so Rollback can reinstall it.
		/// </summary>
		private void UninstallConduit(string creatorId) {
			if (Conduits.IsConduitInstalled(creatorId)) {
				ConduitInstallationRevertInfo revert = new ConduitInstallationRevertInfo();
				revert.CreatorId = creatorId;
				revert.Info = Conduits.GetConduitInfo(creatorId);
				m_pRevertInstallation.Add(revert);

				Conduits.UninstallConduit(creatorId);
				m_bRefreshNeeded = true;
			}
		}

		/// <summary>
		/// Reinstalls from saved info when that info names a DLL, and uninstalls otherwise; the
		/// reinstall reports no progress.
		/// </summary>
		private static void RevertConduitInstallation(ConduitInstallationRevertInfo revert) {
			if (revert.Info != null && revert.Info.DllName != null) {
				Conduits.InstallConduit(revert.CreatorId, revert.Info);
			} else {
				Conduits.UninstallConduit(revert.CreatorId);
			}
		}

		private static void RevertSystemConduitInstallation(ConduitInstallationRevertInfo revert) {
			if (revert.Info != null && revert.Info.DllName != null) {
				Conduits.InstallSystemConduit(revert.CreatorId, revert.Info);
			} else {
				Conduits.UninstallSystemConduit(revert.CreatorId);
			}
		}

		/// <summary>
		/// Restores both preferences under the numeric creator code derived from the id.
		/// </summary>
		private static void RevertConduitStatus(ConduitStatusRevertInfo revert) {
			Conduits.SetPermanentSyncPreference(revert.PalmUserId, Conduits.CreatorCode(revert.CreatorId), revert.PermanentPreference);
			Conduits.SetTemporarySyncPreference(revert.PalmUserId, Conduits.CreatorCode(revert.CreatorId), revert.TemporaryPreference);
		}

		/// <summary>
		/// Writes the saved dictionary back under the same three names that
		/// UpdateManagedUserSettings uses.
		/// </summary>
		private static void RevertManagedUserSettings(UserSettingsRevertInfo revert) {
			Desktop.UpdateManagedUserSettings(revert.PalmUserId, "GarviriaSystem", "SettingList", "GarviriaClient", revert.Settings);
		}

		/// <summary>
		/// Looks up the user's name from the id at rollback time, as InstallDatabaseFile did.
		/// </summary>
		private static void CancelDatabaseFileInstallation(DatabaseInstallCancelInfo database) {
			Databases.CancelDatabaseFileInstallation(Desktop.NameOfUser(database.PalmUserId), database.DatabaseFilename);
		}

		public bool IsSystemConduitInstalled(string creatorId) {
			return Conduits.IsSystemConduitInstalled(creatorId);
		}

		/// <summary>
		/// Same pattern as InstallConduit, but checked only against the system conduit and logged
		/// to the system list.
		/// </summary>
		public void InstallSystemConduit(string creatorId, Conduits.ConduitInfo info, ProgressCallback callback) {
			if (!Conduits.IsSystemConduitInstalled(creatorId)) {
				ConduitInstallationRevertInfo revert = new ConduitInstallationRevertInfo();
				revert.CreatorId = creatorId;
				revert.Info = null;
				m_pSystemRevertInstallation.Add(revert);

				Conduits.InstallSystemConduit(creatorId, info, callback);
				m_bRefreshNeeded = true;
			}
		}

		public void UninstallSystemConduit(string creatorId) {
			if (Conduits.IsSystemConduitInstalled(creatorId)) {
				ConduitInstallationRevertInfo revert = new ConduitInstallationRevertInfo();
				revert.CreatorId = creatorId;
				revert.Info = Conduits.GetSystemConduitInfo(creatorId);
				m_pSystemRevertInstallation.Add(revert);

				Conduits.UninstallSystemConduit(creatorId);
				m_bRefreshNeeded = true;
			}
		}

		/// <summary>
		/// A conduit installed only at system level reports false here.
		/// </summary>
		public bool IsConduitEnabled(int palmUserId, string creatorId) {
			if (!Conduits.IsConduitInstalled(creatorId))
				return false;
			return Conduits.IsConduitEnabled(palmUserId, creatorId);
		}

		/// <summary>
		/// Unlike DisableConduit there is no installed check. The permanent and temporary
		/// preferences are saved before the change is made.
		/// </summary>
		public void EnableConduit(int palmUserId, string creatorId, Conduits.SyncPreference preference) {
			int code = Conduits.CreatorCode(creatorId);

			ConduitStatusRevertInfo revert;
			revert = new ConduitStatusRevertInfo();
			revert.PalmUserId = palmUserId;
			revert.CreatorId = creatorId;
			revert.PermanentPreference = Conduits.GetPermanentSyncPreference(palmUserId, code);
			revert.TemporaryPreference = Conduits.GetTemporarySyncPreference(palmUserId, code);
			m_pRevertStatusInfo.Add(revert);
			Conduits.EnableConduit(palmUserId, code, preference);
			m_bRefreshNeeded = true;
		}

		/// <summary>
		/// Does nothing unless the conduit is installed at user or system level.
		/// </summary>
		public void DisableConduit(int palmUserId, string creatorId) {
			if (Conduits.IsConduitInstalled(creatorId) || Conduits.IsSystemConduitInstalled(creatorId)) {
				int code = Conduits.CreatorCode(creatorId);

				ConduitStatusRevertInfo revert;
				revert = new ConduitStatusRevertInfo();
				revert.PalmUserId = palmUserId;
				revert.CreatorId = creatorId;
				revert.PermanentPreference = Conduits.GetPermanentSyncPreference(palmUserId, code);
				revert.TemporaryPreference = Conduits.GetTemporarySyncPreference(palmUserId, code);
				m_pRevertStatusInfo.Add(revert);
				Conduits.DisableConduit(palmUserId, code);
				m_bRefreshNeeded = true;
			}
		}

		public IDictionary ReadManagedUserSettings(int palmUserId) {
			return GetManagedUserSettings(palmUserId);
		}

		public static IDictionary GetManagedUserSettings(int palmUserId) {
			return Desktop.GetManagedUserSettings(palmUserId, "GarviriaSystem", "SettingList", "GarviriaClient");
		}

		/// <summary>
		/// Writes immediately with no undo record, so Rollback will not restore these settings.
		/// </summary>
		public void WriteManagedUserSettings(int palmUserId, IDictionary newSettings) {
			UpdateManagedUserSettings(palmUserId, newSettings);
		}

		/// <summary>
		/// Rollback restores oldSettings exactly as given. The current settings are not read here,
		/// so the caller must pass the real previous values.
		/// </summary>
		public void SetManagedUserSettings(int palmUserId, IDictionary oldSettings, IDictionary newSettings) {
			UserSettingsRevertInfo revert;
			revert = new UserSettingsRevertInfo();
			revert.PalmUserId = palmUserId;
			revert.Settings = oldSettings;
			m_pRevertUserSettings.Add(revert);
			UpdateManagedUserSettings(revert.PalmUserId, newSettings);
		}

		public static void UpdateManagedUserSettings(int palmUserId, IDictionary newSettings) {
			Desktop.UpdateManagedUserSettings(palmUserId, "GarviriaSystem", "SettingList", "GarviriaClient", newSettings);
		}

		/// <summary>
		/// The cancel record is added before the install call, so Rollback cancels even a file
		/// whose queueing failed.
		/// </summary>
		public void InstallDatabaseFile(int palmUserId, string databaseFile) {
			string name = Desktop.NameOfUser(palmUserId);

			DatabaseInstallCancelInfo uninstall;
			uninstall = new DatabaseInstallCancelInfo();
			uninstall.PalmUserId = palmUserId;
			uninstall.DatabaseFilename = databaseFile;
			m_pDatabaseInstallCancel.Add(uninstall);

			Databases.InstallDatabaseFile(name, databaseFile);
		}

		public bool InstalledUser(Conduits.ConduitInfo info, string creatorId) {
			return IsInstalledUser(info, creatorId);
		}

		/// <summary>
		/// True when the system conduit, or else the user conduit, uses the same DLL name, compared
		/// after lowercasing. Any exception, such as from a null info or DLL name, yields false.
		/// </summary>
		public static bool IsInstalledUser(Conduits.ConduitInfo info, string creatorId) {
			try {
				if (IsInstalledSystem(info, creatorId))
					return true;

				Conduits.ConduitInfo userInfo = Conduits.GetConduitInfo(creatorId);
				if (userInfo != null && string.CompareOrdinal(info.DllName.ToLower(), userInfo.DllName.ToLower()) == 0 )
					return true;

				return false;
			} catch (System.Exception) {
				return false;
			}
		}

		public bool Enabled(int palmUserId, string creatorId) {
			return IsEnabled(palmUserId, creatorId);
		}

		/// <summary>
		/// Exceptions from the lookup are reported as not enabled.
		/// </summary>
		public static bool IsEnabled(int palmUserId, string creatorId) {
			try {
				return Conduits.IsConduitEnabled(palmUserId, creatorId);
			} catch (System.Exception) {
				return false;
			}
		}

		/// <summary>
		/// Reports progress in fixed bands: 1..30 installing the conduit, 30 enabling, 40..65
		/// disabling desktop conduits, 65..90 queueing database files and 90 at the end; 100 is
		/// never reported here. Both arrays must be non-null because GetEnumerator is called on
		/// them; empty arrays skip their loops.
		/// </summary>
		public void InstallUser(int palmUserId, Conduits.ConduitInfo info, Conduits.SyncPreference preference, string creatorId,
			string[] palmDesktopConduitsToDisable, string[] databaseFiles, ProgressCallback progress)
		{
			// Install conduit
			if (progress != null)
				progress(0, 100);
			
			// The install is skipped when either level already has the same DLL, which is the case
			// for each user during InstallSystem.
			if (!IsInstalledSystem(info, creatorId) && !IsInstalledUser(info, creatorId)) {
				if (progress != null)
					progress(1, 100);
				
				ProgressReport report = new ProgressReport(progress, 1, 30);
				InstallConduit(creatorId, info, new ProgressCallback(report.ProgressCallback));
			}

			// Enable conduit
			if (progress != null)
				progress(30, 100);

			// Enabling runs even when the install was skipped, and it adds a status undo record
			// each time.
			EnableConduit(palmUserId, creatorId, preference);

			// Disable conduits
			if (progress != null)
				progress(40, 100);

			IEnumerator eisditerate =palmDesktopConduitsToDisable.GetEnumerator();
			if(eisditerate.MoveNext())
			{
				// index grows by 25 per item and is divided by the item count before 40 is added,
				// so four items report 40, 46, 52 and 58.
				int index = 0;
				do  {
					string creator=(string)eisditerate.Current;
					DisableConduit(palmUserId, creator);
					if (progress!=null)							
						progress(index/palmDesktopConduitsToDisable.Length+40, 100);
					index= index+25;
				}while (eisditerate.MoveNext());
			}

			// Install database files
			if (progress != null)
				progress(65, 100);
			
			IEnumerator e =databaseFiles.GetEnumerator();
			if(e.MoveNext())
			{
				// Same stepping from 65, so two files report 65 and 77.
				int index = 0;
				do {
					string databaseFile =(string)e.Current;
					InstallDatabaseFile(palmUserId, databaseFile);
					if (progress!=null)							
						progress(index/databaseFiles.Length+65, 100);
					index= index+25;
				}while (e.MoveNext());
			}

			// Done
			if (progress != null)
				progress(90, 100);

			m_bRefreshNeeded = true;
		}

    public bool InstalledSystem(Conduits.ConduitInfo info, string creatorId) {
			return IsInstalledSystem(info, creatorId);
		}

		/// <summary>
		/// Compares only against the system-level conduit; errors count as not installed.
		/// </summary>
		public static bool IsInstalledSystem(Conduits.ConduitInfo info, string creatorId) {
			try {
				Conduits.ConduitInfo sysInfo = Conduits.GetSystemConduitInfo(creatorId);
				if (sysInfo != null && string.CompareOrdinal(info.DllName.ToLower(), sysInfo.DllName.ToLower()) == 0 )
					return true;

				return false;
			} catch (System.Exception) {
				return false;
			}
		}

		/// <summary>
		/// Progress: 0 while removing any user conduit, 20..30 installing the system conduit,
		/// 30..90 split evenly over desktop users and 90 at the end.
		/// </summary>
		public void InstallSystem(Conduits.ConduitInfo info,
			Conduits.SyncPreference preference, string creatorId, 
			string[] palmDesktopConduitsToDisable, string[] databaseFiles,
			ProgressCallback progress) 
		{
			// Uninstall user conduit if it is installed
			if (progress != null)
				progress(0, 100);

			// Removing the user conduit is logged, so Rollback reinstalls it.
			UninstallConduit(creatorId);

			// Install the conduit as a system conduit
			if (progress != null)
				progress(20, 100);

			ProgressReport report = new ProgressReport(progress, 20, 30);
			if (!IsInstalledSystem(info, creatorId))
				InstallSystemConduit(creatorId, info, new ProgressCallback(report.ProgressCallback));

			// Install for every desktop user
			if (progress != null)
				progress(30, 100);

			int user = 0;
			IEnumerator e = Desktop.Users.GetEnumerator();
			if(e.MoveNext())
			{
				do {
					User u = (User)e.Current;
					// Each user gets 60/N points starting from 30. With 3 users the bands are
					// 30..50, 50..70 and 70..90; with 7 users each gets 8 and the last ends at 86.
					// When there are no users the loop never runs, so no division happens.
					int UserIdIncrement = 60/Desktop.Users.Length;
					ProgressAggregator aggregator = new ProgressAggregator(progress, UserIdIncrement*user + 30, (user+1)*UserIdIncrement + 30);
					// InstallUser's own 0..90 reports are rescaled into this user's band, so in
					// the 30..50 band its final 90 becomes 20*90/100+30 = 48.
					InstallUser(u.Id, info, preference, creatorId, palmDesktopConduitsToDisable, databaseFiles, 
						new ProgressCallback(aggregator.ProgressCallback));
					user++;
				}while(e.MoveNext());
			}

			// Done
			if (progress != null)
				progress(90, 100);
		}

		/// <summary>
		/// Reports fixed progress steps only; user conduits and per-user settings are left as they
		/// are.
		/// </summary>
		public void UninstallSystem(string creatorId, ProgressCallback progress) {
			if (progress != null) {
				progress(0, 100);
				progress(40, 100);
			}

			if (Conduits.IsSystemConduitInstalled(creatorId)) {
				UninstallSystemConduit(creatorId);
			}

			if (progress != null) {
				progress(80, 100);
				progress(90, 100);
			}

			m_bRefreshNeeded = true;
		}

		/// <summary>
		/// Accepts every change by forgetting the undo records, then refreshes conduits once if any
		/// change marked a refresh as needed.
		/// </summary>
		public void Commit() {
			m_pDatabaseInstallCancel.Clear();
			m_pRevertInstallation.Clear();
			m_pSystemRevertInstallation.Clear();
			m_pRevertStatusInfo.Clear();
			m_pRevertUserSettings.Clear();
			if (m_bRefreshNeeded) {
				Hotsync.RefreshConduits();
				m_bRefreshNeeded = false;
			}
		}

		/// <summary>
		/// Undoes changes in this order: queued database files, sync preferences, user conduits,
		/// system conduits, then user settings. Within each list, records replay in the order they
		/// were recorded. Every list is cleared afterwards, and conduits are refreshed once if
		/// anything was replayed or a change was still pending.
		/// </summary>
		public void Rollback() {
			IEnumerator db = m_pDatabaseInstallCancel.GetEnumerator();
			if(db.MoveNext())
			{
				do {
					CancelDatabaseFileInstallation((DatabaseInstallCancelInfo)db.Current);
				}while(db.MoveNext());
			}
			m_pDatabaseInstallCancel.Clear();

			
			IEnumerator si = m_pRevertStatusInfo.GetEnumerator();
			if(si.MoveNext())
			{
				do  {
					RevertConduitStatus((ConduitStatusRevertInfo)si.Current);
					m_bRefreshNeeded = true;
				}while(si.MoveNext());
			}
			m_pRevertStatusInfo.Clear();

			IEnumerator e = m_pRevertInstallation.GetEnumerator();
			if(e.MoveNext())
			{
				do {
					RevertConduitInstallation((ConduitInstallationRevertInfo)e.Current);
					m_bRefreshNeeded = true;
				}while(e.MoveNext());
			}
			m_pRevertInstallation.Clear();

			// System conduit records are replayed only when system conduits are supported;
			// otherwise they are discarded.
			if(Conduits.AreSystemConduitsSupported)
			{
				e = m_pSystemRevertInstallation.GetEnumerator();
				if(e.MoveNext())
				{
					do  {
						RevertSystemConduitInstallation((ConduitInstallationRevertInfo)e.Current);
						m_bRefreshNeeded = true;
					}while(e.MoveNext());
				}
			}
			m_pSystemRevertInstallation.Clear();

			IEnumerator users = m_pRevertUserSettings.GetEnumerator();
			if(users.MoveNext())
			{
				do {
					RevertManagedUserSettings((UserSettingsRevertInfo)users.Current);
					m_bRefreshNeeded = true;
				}while(users.MoveNext());
			}
			m_pRevertUserSettings.Clear();
	
			if (m_bRefreshNeeded) {
				Hotsync.RefreshConduits();
				m_bRefreshNeeded = false;
			}
		}

		/// <summary>
		/// Undo records, one list per kind of change; Commit clears them and Rollback replays them
		/// and then clears them.
		/// </summary>
		private ArrayList m_pRevertInstallation;
		private ArrayList m_pSystemRevertInstallation;
		private ArrayList m_pRevertStatusInfo;
		private ArrayList m_pDatabaseInstallCancel;
		private ArrayList m_pRevertUserSettings;
		/// <summary>
		/// Set by each change that affects conduits and cleared only after a refresh.
		/// </summary>
		private bool m_bRefreshNeeded;
	}
}
