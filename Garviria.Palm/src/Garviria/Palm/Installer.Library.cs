namespace Garviria.Palm {
	public partial class Installer {
		/// <summary>
		/// Undoes InstallUser for one user: the conduit is disabled for the user, the Palm Desktop
		/// conduits given are enabled again, and the desktop account's conduit is uninstalled. Each
		/// change is journaled, so Rollback restores it.
		/// </summary>
		public void UninstallUser(int palmUserId, string creatorId, string[] palmDesktopConduitsToEnable, ProgressCallback progress) {
			// Disable conduit
			if (progress != null)
				progress(0, 100);

			// An earlier user's call may have uninstalled the desktop account's conduit already, when
			// DisableConduit does nothing: DoNothing is set, and journaled, all the same.
			EnableConduit(palmUserId, creatorId, Conduits.SyncPreference.DoNothing);

			// Enable the Palm Desktop conduits again
			if (progress != null)
				progress(30, 100);

			foreach (string creator in palmDesktopConduitsToEnable)
				EnableConduit(palmUserId, creator, Conduits.SyncPreference.Sync);

			// Uninstall conduit
			if (progress != null)
				progress(60, 100);

			UninstallConduit(creatorId);

			// Done
			if (progress != null)
				progress(90, 100);

			m_bRefreshNeeded = true;
		}
	}
}
