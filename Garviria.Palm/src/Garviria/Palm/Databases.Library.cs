namespace Garviria.Palm
{
	public partial class Databases
	{
		/// <summary>
		/// Install a database file on the named user's handheld at the next HotSync
		/// </summary>
		/// <param name="pUser">The name of the destination user</param>
		/// <param name="pDatabaseFilePath">The path to the database file</param>
		/// <returns>true, if the database is queued for install, false otherwise</returns>
		public static unsafe bool InstallDatabaseFile(string pUser, string pDatabaseFilePath) {
			int nResult;
			fixed ( byte* user = Module.Ansi(pUser), path = Module.Ansi(pDatabaseFilePath) )
				nResult = Module.PltInstallFile((sbyte*)user, (sbyte*)path);
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Install of '{0}' for palm user '{1}': {2}", pDatabaseFilePath, pUser, nResult));
			return (nResult >= 0);
		}

		/// <summary>
		/// Cancel the installation of a database file the next time the named user HotSyncs
		/// </summary>
		/// <param name="pUser">The name of the destination user</param>
		/// <param name="pDatabaseFilePath">The path to the database file</param>
		/// <returns>true, if the database installation is canceled, false otherwise</returns>
		public static unsafe bool CancelDatabaseFileInstallation(string pUser, string pDatabaseFilePath) {
			int nResult;
			fixed ( byte* user = Module.Ansi(pUser), path = Module.Ansi(pDatabaseFilePath) )
				nResult = Module.PltRemoveInstallFile((sbyte*)user, (sbyte*)path);
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Cancelled install of '{0}' for palm user '{1}': {2}", pDatabaseFilePath, pUser, nResult));
			return (nResult >= 0);
		}
	}
}
