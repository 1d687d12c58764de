using System;
using System.Collections;
using System.IO;
using System.Linq;
using Garviria.Palm;
using Xunit;

/// <summary>
/// The library's jobs, through its public classes, against a seeded stand-in desktop.
/// </summary>
public class LibraryTests
{
	static readonly string[] Desktop = {
		"version 3", "running 1",
		"user 7 Alice_Smith", "user 9 Bob",
		"conduit memo 1 2 memo.dll Memo Memo memo.dat MemoDB",
		"perm 7 memo 0", "perm 9 memo 0",
	};

	static Conduits.ConduitInfo Info()
	{
		Conduits.ConduitInfo info = new Conduits.ConduitInfo();
		info.DllName = "GarviriaConduit.dll";
		info.Title = "Garviria";
		info.DataSubdirectory = "Garviria";
		info.DataFilename = "data.dat";
		info.AssociatedHandheldDatabaseName = "GarvDB";
		return info;
	}

	[Fact]
	public void UsersAreListedAndRemoved()
	{
		using (PalmState state = new PalmState(Desktop)) {
			Assert.Equal(new[] { "7 Alice Smith", "9 Bob" }, Garviria.Palm.Desktop.Users.Select(u => u.Id + " " + u.Name));
			Assert.Equal(9, Garviria.Palm.Desktop.IdOfUser("Bob"));

			Garviria.Palm.Desktop.RemoveUser("Bob");

			Assert.Equal(new[] { "Alice Smith" }, Garviria.Palm.Desktop.Users.Select(u => u.Name));
			Assert.False(Garviria.Palm.Desktop.UserExists(9));
			Assert.DoesNotContain("perm 9 memo 0", state.Lines);
		}
	}

	[Fact]
	public void ConduitsAreInstalledEnabledDisabledAndUninstalledPerUserAndSystemWide()
	{
		using (PalmState state = new PalmState(Desktop)) {
			Conduits.InstallConduit("Garv", Info());
			Assert.True(Conduits.IsConduitInstalled("Garv"));
			Assert.Equal("Garviria(GarviriaConduit.dll):GarvDB:Garviria/data.dat", Conduits.GetConduitInfo("Garv").ToString());

			Conduits.EnableConduit("Alice Smith", "Garv", Conduits.SyncPreference.DesktopOvewritesHandheld);
			Assert.True(Conduits.IsConduitEnabled(7, "Garv"));
			Assert.False(Conduits.IsConduitEnabled(9, "Garv"));
			Conduits.DisableConduit(7, "Garv");
			Assert.False(Conduits.IsConduitEnabled(7, "Garv"));

			Conduits.UninstallConduit("Garv");
			Assert.False(Conduits.IsConduitInstalled("Garv"));
			Assert.Null(Conduits.GetConduitInfo("Garv"));

			Conduits.InstallSystemConduit("Garv", Info());
			Assert.True(Conduits.IsSystemConduitInstalled("Garv"));
			Assert.False(Conduits.IsConduitInstalled("Garv"));
			Assert.Equal("GarviriaConduit.dll", Conduits.GetSystemConduitInfo("Garv").DllName);
			Conduits.UninstallSystemConduit("Garv");
			Assert.False(Conduits.IsSystemConduitInstalled("Garv"));
		}
	}

	[Fact]
	public void SyncPreferencesAreSetAndReverted()
	{
		using (PalmState state = new PalmState(Desktop)) {
			int memo = Conduits.CreatorCode("memo");
			Conduits.SetPermanentSyncPreference(7, memo, Conduits.SyncPreference.HandheldOverwritesDesktop);
			Conduits.SetTemporarySyncPreference(7, memo, Conduits.SyncPreference.DoNothing);
			Assert.Equal(Conduits.SyncPreference.DoNothing, Conduits.GetTemporarySyncPreference(7, memo));

			Conduits.RevertToPermanentSyncPreference(7, memo);

			Assert.Equal(Conduits.SyncPreference.None, Conduits.GetTemporarySyncPreference(7, memo));
			Assert.Equal(Conduits.SyncPreference.HandheldOverwritesDesktop, Conduits.GetPermanentSyncPreference(7, memo));
			Assert.Equal(Conduits.SyncPreference.Sync, Conduits.GetPermanentSyncPreference(9, memo));
		}
	}

	[Fact]
	public void TheInstallersChangesAreAppliedByCommitAndUndoneByRollback()
	{
		using (PalmState state = new PalmState(Desktop)) {
			string database = Path.Combine(state.Folder, "Garviria.pdb");
			File.WriteAllText(database, "database");

			Installer installer = new Installer();
			installer.InstallSystem(Info(), Conduits.SyncPreference.Sync, "Garv", new[] { "memo" }, new[] { database }, null);
			installer.Rollback();
			Assert.False(Conduits.IsSystemConduitInstalled("Garv"));
			Assert.False(Conduits.IsConduitInstalled("Garv"));
			Assert.True(Installer.IsEnabled(9, "memo"));
			Assert.DoesNotContain(state.Lines, l => l.StartsWith("install "));

			installer.InstallSystem(Info(), Conduits.SyncPreference.Sync, "Garv", new[] { "memo" }, new[] { database }, null);
			installer.Commit();
			installer.Rollback();
			Assert.True(Conduits.IsSystemConduitInstalled("Garv"));
			Assert.True(Installer.IsEnabled(9, "Garv"));
			Assert.False(Installer.IsEnabled(9, "memo"));
			Assert.Contains("install Bob " + database, state.Lines);

			installer.UninstallSystem("Garv", null);
			installer.Rollback();
			Assert.True(Conduits.IsSystemConduitInstalled("Garv"));
		}
	}

	// Without system conduits the first user's call uninstalls the desktop account's conduit; the
	// users after it are disabled all the same.
	[Fact]
	public void UninstallingFromEachUserDisablesEveryUsersConduit()
	{
		using (PalmState state = new PalmState("version 2", "user 7 Alice", "user 9 Bob", "conduit Garv 1 2 GarviriaConduit.dll Garviria Garviria data.dat GarvDB", "perm 7 Garv 0", "perm 9 Garv 0")) {
			Installer installer = new Installer();
			foreach (User user in Garviria.Palm.Desktop.Users)
				installer.UninstallUser(user.Id, "Garv", new string[0], null);
			installer.Commit();

			Assert.False(Conduits.IsConduitInstalled("Garv"));
			Assert.False(Installer.IsEnabled(7, "Garv"));
			Assert.False(Installer.IsEnabled(9, "Garv"));
		}
	}

	// The installer records the undo of an install before it installs: undoing one that failed
	// uninstalls what isn't there.
	[Fact]
	public void ARollbackAfterAFailedInstallLeavesTheDesktopAsItWas()
	{
		using (PalmState state = new PalmState(Desktop)) {
			string[] before = state.Lines;
			Installer installer = new Installer();
			Assert.Throws<ApplicationException>(() => installer.InstallSystem(Info(), Conduits.SyncPreference.Sync, "Ga", new[] { "memo" }, new string[0], null));

			installer.Rollback();

			Assert.Equal(before, state.Lines);
		}
	}

	[Fact]
	public void ADatabaseFileIsQueuedForInstallAndCancelled()
	{
		using (PalmState state = new PalmState(Desktop)) {
			string database = Path.Combine(state.Folder, "Garviria.pdb");
			File.WriteAllText(database, "database");

			Assert.True(Databases.InstallDatabaseFile(7, database));
			Assert.Contains("install Alice_Smith " + database, state.Lines);
			Assert.True(Databases.CancelDatabaseFileInstallation(7, database));
			Assert.DoesNotContain("install Alice_Smith " + database, state.Lines);

			Assert.False(Databases.CancelDatabaseFileInstallation(7, database));
			Assert.False(Databases.InstallDatabaseFile(7, database + ".missing"));
		}
	}

	[Fact]
	public void HotsyncRefreshesOnlyWhereTheManagerDoesNotItself()
	{
		using (PalmState state = new PalmState("version 2", "running 1")) {
			Assert.False(Hotsync.IsUnsupportedVersion());
			Assert.False(Hotsync.AutomaticallyRefreshes());
			Hotsync.RefreshConduits();
			Assert.Equal("1", state.Value("refreshes"));

			state.Write("version 3", "running 1", "refreshes 0");
			Assert.True(Hotsync.AutomaticallyRefreshes());
			Hotsync.RefreshConduits();
			Assert.Equal("0", state.Value("refreshes"));

			state.Write("version 1");
			Assert.True(Hotsync.IsUnsupportedVersion());
		}
	}
}
