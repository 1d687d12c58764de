using System;
using System.Collections;
using System.Linq;
using Garviria.Palm;
using Xunit;

/// <summary>
/// The rules the library's jobs rest on: the managed settings list, the sync preference mapping and
/// the library's errors.
/// </summary>
public class RuleTests
{
	[Fact]
	public void ManagedSettingsKeepTheirListAndRevert()
	{
		// A list written elsewhere may end without a comma; names escape commas and backslashes
		// (and the state file escapes backslashes once more).
		using (PalmState state = new PalmState("user 7 Alice",
			@"string 7 GarviriaSystem SettingList Server,Pen\\,Color",
			"string 7 GarviriaClient Server localhost",
			"string 7 GarviriaClient Pen,Color blue")) {
			IDictionary settings = Installer.GetManagedUserSettings(7);
			Assert.Equal(2, settings.Count);
			Assert.Equal("localhost", settings["Server"]);
			Assert.Equal("blue", settings["Pen,Color"]);

			Hashtable changed = new Hashtable();
			changed["Server"] = "127.0.0.1";
			changed[@"Folder\Notes"] = "Notes";
			Installer installer = new Installer();
			installer.SetManagedUserSettings(7, settings, changed);
			IDictionary read = Installer.GetManagedUserSettings(7);
			Assert.Equal(new[] { @"Folder\Notes", "Server" }, read.Keys.Cast<string>().OrderBy(k => k));
			Assert.Equal("127.0.0.1", read["Server"]);
			Assert.DoesNotContain(state.Lines, l => l.StartsWith("string 7 GarviriaClient Pen,Color "));

			installer.Rollback();
			read = Installer.GetManagedUserSettings(7);
			Assert.Equal(new[] { "Pen,Color", "Server" }, read.Keys.Cast<string>().OrderBy(k => k));
			Assert.Equal("localhost", read["Server"]);
			Assert.DoesNotContain(state.Lines, l => l.Contains("Folder"));
		}
	}

	[Fact]
	public void SyncPreferencesMapToTheManagersActions()
	{
		using (PalmState state = new PalmState("user 7 Alice", "perm 7 lday 9")) {
			int memo = Conduits.CreatorCode("memo");
			Assert.Equal(Conduits.SyncPreference.None, Conduits.GetPermanentSyncPreference(7, memo));
			Assert.False(Conduits.IsConduitEnabled(7, memo));

			// None as a permanent preference turns the conduit on.
			Conduits.SetPermanentSyncPreference(7, memo, Conduits.SyncPreference.None);
			Assert.Contains("perm 7 memo 0", state.Lines);
			Conduits.SetPermanentSyncPreference(7, memo, Conduits.SyncPreference.DesktopOvewritesHandheld);
			Assert.Contains("perm 7 memo 1", state.Lines);
			Conduits.SetTemporarySyncPreference(7, memo, Conduits.SyncPreference.DoNothing);
			Assert.Contains("temp 7 memo 3", state.Lines);
			// None as a temporary preference removes the override.
			Conduits.SetTemporarySyncPreference(7, memo, Conduits.SyncPreference.None);
			Assert.DoesNotContain(state.Lines, l => l.StartsWith("temp "));

			// An action the library does not name is a custom one, which counts as enabled.
			Assert.Equal(Conduits.SyncPreference.Custom, Conduits.GetPermanentSyncPreference(7, Conduits.CreatorCode("lday")));
			Assert.True(Conduits.IsConduitEnabled(7, "lday"));
		}
	}

	[Fact]
	public void TheLibrariesErrorsSurface()
	{
		using (PalmState state = new PalmState("user 7 Alice", "conduit Garv 1 2 Other.dll Other Other other.dat OtherDB")) {
			Assert.False(Garviria.Palm.Desktop.UserExists(8));
			Assert.Contains("-505", Assert.Throws<ApplicationException>(() => Garviria.Palm.Desktop.RemoveUser(8)).Message);
			Assert.Throws<ApplicationException>(() => Garviria.Palm.Desktop.IdOfUser("Nobody"));

			Assert.Throws<ApplicationException>(() => Conduits.CreatorCode("toolong"));
			Assert.False(Conduits.IsConduitInstalled("toolong"));

			// A creator already in use by another conduit is not installed over it.
			Conduits.ConduitInfo info = new Conduits.ConduitInfo();
			info.DllName = "GarviriaConduit.dll";
			Assert.False(Installer.IsInstalledUser(info, "Garv"));
			Assert.Contains("-1004", Assert.Throws<ApplicationException>(() => Conduits.InstallConduit("Garv", info)).Message);
			Assert.Equal("Other.dll", Conduits.GetConduitInfo("Garv").DllName);
		}
	}
}
