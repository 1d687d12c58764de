using System;
using Garviria.Palm;

/// <summary>
/// Does a setup program's part for Garviria.Palm: installs a conduit for every Palm user of the
/// desktop (system-wide where the HotSync Manager allows it), turning the conduits it replaces off
/// and queueing database files for the handheld, all in one transaction; or uninstalls it again.
///   PalmExample install CRID Conduit.dll [replaced-creator,...] [database file ...]
///   PalmExample uninstall CRID
/// The desktop is the one PALM_DESKTOP_STATE names (see stubs/ManagedPalmInternal).
/// </summary>
static class Program
{
	static int Main(string[] args)
	{
		if (!Desktop.UsersExist) {
			Console.WriteLine("No Palm users on this desktop.");
			return 1;
		}
		if (Hotsync.IsUnsupportedVersion()) {
			Console.WriteLine("The HotSync Manager is too old.");
			return 1;
		}
		if (args.Length < 2 || (args[0] == "install" && args.Length < 3)) {
			Console.WriteLine("usage: PalmExample install CRID Conduit.dll [replaced-creator,...] [database file ...] | uninstall CRID");
			return 2;
		}

		string creator = args[1];
		Installer installer = new Installer();
		ProgressCallback progress = delegate(int numerator, int denominator) { Console.Write("\r{0,3}%", numerator * 100 / denominator); };
		try {
			if (args[0] == "install") {
				Conduits.ConduitInfo info = new Conduits.ConduitInfo();
				info.DllName = args[2];
				info.Title = "Garviria";
				string[] replaced = args.Length > 3 ? args[3].Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries) : new string[0];
				string[] databases = new string[Math.Max(0, args.Length - 4)];
				Array.Copy(args, Math.Min(4, args.Length), databases, 0, databases.Length);
				if (Conduits.AreSystemConduitsSupported && Conduits.IsSystemAccessAllowed())
					installer.InstallSystem(info, Conduits.SyncPreference.Sync, creator, replaced, databases, progress);
				else
					foreach (User user in Desktop.Users)
						installer.InstallUser(user.Id, info, Conduits.SyncPreference.Sync, creator, replaced, databases, progress);
			} else {
				foreach (User user in Desktop.Users)
					installer.UninstallUser(user.Id, creator, new string[0], progress);
				if (Conduits.AreSystemConduitsSupported)
					installer.UninstallSystem(creator, progress);
			}
			installer.Commit();
			Console.WriteLine("\rdone");
		} catch (ApplicationException e) {
			installer.Rollback();
			Console.WriteLine("\rrolled back: " + e.Message);
			return 1;
		}

		foreach (User user in Desktop.Users)
			Console.WriteLine("{0} ({1}): conduit {2}", user.Name, user.Id, Installer.IsEnabled(user.Id, creator) ? "enabled" : "disabled");
		return 0;
	}
}
