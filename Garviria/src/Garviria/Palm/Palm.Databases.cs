namespace Garviria.Palm
{
	/// <summary>
	/// Installs database files onto a handheld
	/// </summary>
	public partial class Databases
	{
		private static WxLibrary sm_Library = new WxLibrary();
		
		/// <summary>
		/// Install a database file on the specified user's handheld
		/// </summary>
		/// <param name="palmUserId">The ID of the destination user</param>
		/// <param name="pDatabaseFilePath">The path to the database file</param>
		/// <returns>true, if the database is installed, false otherwise</returns>
		public static bool InstallDatabaseFile(int palmUserId, string pDatabaseFilePath) {
			// The ID is turned into a user name first, so an ID with no user fails in NameOfUser
			// before any install is queued.
			return InstallDatabaseFile(Desktop.NameOfUser(palmUserId), pDatabaseFilePath);
		}

		/// <summary>
		/// Cancel the installation of a database file the next time the user HotSyncs
		/// </summary>
		/// <param name="palmUserId">The ID of the destination user</param>
		/// <param name="pDatabaseFilePath">The path to the database file</param>
		/// <returns>true, if the database installation is canceled, false otherwise</returns>
		public static bool CancelDatabaseFileInstallation(int palmUserId, string pDatabaseFilePath) {
			// Lookup is by user name, the same as for install, so a cancel matches a file that was
			// queued through either overload.
			return CancelDatabaseFileInstallation(Desktop.NameOfUser(palmUserId), pDatabaseFilePath);
		}
	}
}
