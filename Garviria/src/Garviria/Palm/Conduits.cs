using System;
using System.Diagnostics;
using System.Reflection;

namespace Garviria.Palm
{
	/// <summary>
	/// Methods for managing conduits
	/// </summary>
	public partial class Conduits
	{
		private static WxLibrary sm_Library = new WxLibrary();
		
		/// <summary>
		/// A conduit install info.
		/// </summary>
		/// <remarks>
		/// A conduit info is a means of conveniently passing data about a Hotsync conduit
		/// to the Hotsync manager.  The info is used when installing a new conduit.
		/// </remarks>
		/// <seealso cref="InstallConduit"/>
		[Serializable]
		public class ConduitInfo
		{
			private string m_pDllName;
			private int m_nPriority;
			private string m_pTitle;
			private string m_pDataSubdirectory;
			private string m_pDataFilename;
			private string m_pAssociatedHandheldDatabaseName;
			
			/// <summary>
			/// Constructs a new conduit info.
			/// </summary>
			public ConduitInfo() {
				m_pDllName = null;
				// -1 is the priority value that asks the manager to pick a priority.
				m_nPriority = -1;
				m_pTitle = null;
				m_pDataSubdirectory = null;
				m_pDataFilename = null;
				m_pAssociatedHandheldDatabaseName = null;
			}
			
			/// <summary>
			/// Gets or sets the conduit's DLL name.
			/// </summary>
			/// <remarks>
			/// The default is null.
			/// </remarks>
			public string DllName {
				get { return m_pDllName; }
				set { m_pDllName = value; }
			}
			
			/// <summary>
			/// Gets or sets the conduit's priority.
			/// </summary>
			/// <remarks>
			/// The default is -1, meaning the manager should assign the conduit a priority.
			/// </remarks>
			public int Priority {
				get { return m_nPriority; }
				set { m_nPriority = value; }
			}
			
			/// <summary>
			/// Gets or sets the title of the conduit.
			/// </summary>
			/// <remarks>
			/// The default is null.
			/// </remarks>
			public string Title {
				get { return m_pTitle; }
				set { m_pTitle = value; }
			}
			
			/// <summary>
			/// Gets or sets the desktop data subdirectory.
			/// </summary>
			/// <remarks>
			/// The default is null.
			/// </remarks>
			public string DataSubdirectory {
				get { return m_pDataSubdirectory; }
				set { m_pDataSubdirectory = value; }
			}
			
			/// <summary>
			/// Gets or sets the desktop data filename.
			/// </summary>
			/// <remarks>
			/// The default is null.
			/// </remarks>
			public string DataFilename {
				get { return m_pDataFilename; }
				set { m_pDataFilename = value; }
			}
			
			/// <summary>
			/// Gets or sets the associated handheld database name.
			/// </summary>
			/// <remarks>
			/// The default is null.
			/// </remarks>
			public string AssociatedHandheldDatabaseName {
				get { return m_pAssociatedHandheldDatabaseName; }
				set { m_pAssociatedHandheldDatabaseName = value; }
			}
			
			/// <summary>
			/// Gets a concise String representation of the conduit info.
			/// </summary>
			/// <returns>A concise String representation</returns>
			public override string ToString() {
				// Example: title "Memo", DLL "m.dll", database "MemoDB", folder "memo", file
				// "m.dat" gives Memo(m.dll):MemoDB:memo/m.dat. Null fields appear as empty text.
				return string.Format("{0}({1}):{2}", m_pTitle, m_pDllName, string.Format("{0}:{1}/{2}", m_pAssociatedHandheldDatabaseName, m_pDataSubdirectory, m_pDataFilename));
			}
		}
		
		/// <summary>
		/// Gets the conduit install info for the conduit with the specified creator code.
		/// </summary>
		/// <param name="pCreator">A String creator code</param>
		/// <returns>A conduit install info object</returns>
		public static ConduitInfo GetConduitInfo(string pCreator) {
			return GetConduitInfo(CreatorCode(pCreator));
		}
		
		/// <summary>
		/// Enables the specified conduit for the user
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="creatorCode">The conduit's creator code</param>
		/// <param name="preference">The sync preference to assign</param>
		/// <remarks>
		/// The preference specified will be recorded as the user's permanent synchronization preference for the conduit.
		/// </remarks>
		public static void EnableConduit(int userId, int creatorCode, SyncPreference preference) {
			// The permanent preference is set first and the temporary one is removed after. A
			// temporary preference left in place would override the new setting at the next
			// HotSync.
			SetPermanentSyncPreference(userId, creatorCode, preference);
			RevertToPermanentSyncPreference(userId, creatorCode);
		}
		
		/// <summary>
		/// Enables the specified conduit for the user
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="pCreator">The conduit's creator code</param>
		/// <param name="preference">The sync preference to assign</param>
		/// <remarks>
		/// The preference specified will be recorded as the user's permanent synchronization preference for the conduit.
		/// </remarks>
		public static void EnableConduit(int userId, string pCreator, SyncPreference preference) {
			EnableConduit(userId, CreatorCode(pCreator), preference);
		}
		
		/// <summary>
		/// Enables the specified conduit for the user
		/// </summary>
		/// <param name="pUser">The name of the user</param>
		/// <param name="pCreator">The conduit's creator code</param>
		/// <param name="preference">The sync preference to assign</param>
		/// <remarks>
		/// The preference specified will be recorded as the user's permanent synchronization preference for the conduit.
		/// </remarks>
		public static void EnableConduit(string pUser, string pCreator, SyncPreference preference) {
			EnableConduit(Desktop.IdOfUser(pUser), CreatorCode(pCreator), preference);
		}
		
		/// <summary>
		/// Disables the specified conduit for the user
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="creatorCode">The conduit's creator code</param>
		public static void DisableConduit(int userId, int creatorCode) {
			// Disabling stores DoNothing as the permanent preference. IsConduitEnabled reads that
			// value back as disabled.
			SetPermanentSyncPreference(userId, creatorCode, SyncPreference.DoNothing);
			RevertToPermanentSyncPreference(userId, creatorCode);
		}
		
		/// <summary>
		/// Disables the specified conduit for the user
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="pCreator">The conduit's creator code</param>
		public static void DisableConduit(int userId, string pCreator) {
			DisableConduit(userId, CreatorCode(pCreator));
		}

		/// <summary>
		/// Disables the specified conduit for the user
		/// </summary>
		/// <param name="pUser">The name of the user</param>
		/// <param name="pCreator">The conduit's creator code</param>
		public static void DisableConduit(string pUser, string pCreator) {
			DisableConduit(Desktop.IdOfUser(pUser), CreatorCode(pCreator));
		}
		
		/// <summary>
		/// Is the specified conduit for the user enabled?
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="creatorCode">The conduit's creator code</param>
		/// <returns>true, if the conduit is enabled for the user; false, otherwise</returns>
		public static bool IsConduitEnabled(int userId, int creatorCode) {
			// Only the permanent preference is read, so a temporary override does not change the
			// result. Custom counts as enabled.
			switch ( GetPermanentSyncPreference(userId, creatorCode) ) {
				case SyncPreference.None :
				case SyncPreference.DoNothing :
					return false;
			}
			return true;
		}
		
		/// <summary>
		/// Is the specified conduit for the user enabled?
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="pCreator">The conduit's creator code</param>
		/// <returns>true, if the conduit is enabled for the user; false, otherwise</returns>
		public static bool IsConduitEnabled(int userId, string pCreator) {
			return IsConduitEnabled(userId, CreatorCode(pCreator));
		}
		
		/// <summary>
		/// Is the specified conduit for the user enabled?
		/// </summary>
		/// <param name="pUser">The name of the user</param>
		/// <param name="pCreator">The conduit's creator code</param>
		/// <returns>true, if the conduit is enabled for the user; false, otherwise</returns>
		public static bool IsConduitEnabled(string pUser, string pCreator) {
			return IsConduitEnabled(Desktop.IdOfUser(pUser), CreatorCode(pCreator));
		}

		/// <summary>
		/// Sets a user's permanent conduit synchronization preference.
		/// </summary>
		/// <param name="userId">The ID of a user</param>
		/// <param name="creatorCode">The creator code of the conduit</param>
		/// <param name="pref">A synchronization preference</param>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		/// <seealso cref="SetTemporarySyncPreference"/>
		public static void SetPermanentSyncPreference(int userId, int creatorCode, SyncPreference pref) {
			// None is stored as Sync, so setting None turns the conduit on rather than clearing
			// it.
			if ( SyncPreference.None == pref )
				pref = SyncPreference.Sync;
			// Both IDs are passed through as the same bit pattern. The enum is turned into a wx
			// action code, which uses different numbers from the enum values.
			int nResult = Module.UmSetUserPermSyncPreferences(unchecked((uint)userId), unchecked((uint)creatorCode), SyncPreferenceToSyncAction(pref));
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to set permanent conduit sync preference for conduit '{0}' to {1}", CreatorString(creatorCode), pref)));
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Set permanent sync preference for '{0}' to {1}", CreatorString(creatorCode), pref));
		}

		/// <summary>
		/// Sets a user's temporary conduit synchronization preference.
		/// </summary>
		/// <param name="userId">The ID of a user</param>
		/// <param name="creatorCode">The creator code of the conduit</param>
		/// <param name="pref">A synchronization preference</param>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		/// <remarks>
		/// The conduit preference will only be used for the next HotSync operation.  When the
		/// next HotSync completes, the permanent preference will automatically be restored.
		/// The semantics of the synchronization preferences are relative to the full set of
		/// synchronization preferences; it is possible that the synchronization action will
		/// not take effect for the conduit if the full set of synchronization preferences calls
		/// for a different action.
		/// </remarks>
		/// <seealso cref="SetPermanentSyncPreference"/>
		public static void SetTemporarySyncPreference(int userId, int creatorCode, SyncPreference pref) {
			// For a temporary preference, None only removes the current override and leaves the
			// permanent preference as it is.
			if ( SyncPreference.None == pref )
				RevertToPermanentSyncPreference(userId, creatorCode);
			else {
				int nResult = Module.UmSetUserTempSyncPreferences(unchecked((uint)userId), unchecked((uint)creatorCode), SyncPreferenceToSyncAction(pref));
				if ( nResult < 0 )
					throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to set temporary conduit sync preference for conduit '{0}' to {1}", CreatorString(creatorCode), pref)));
				System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Set temporary sync preference for '{0}' to {1}", CreatorString(creatorCode), pref));
			}
		}

		/// <summary>
		/// Removes the temporary synchronization preference.
		/// </summary>
		/// <param name="userId">The ID of a user</param>
		/// <param name="creatorCode">The creator code of the conduit</param>
		public static void RevertToPermanentSyncPreference(int userId, int creatorCode) {
			// Callers use this right after setting a permanent preference, so the new permanent
			// value takes effect.
			int nResult = Module.UmRemoveUserTempSyncPreferences(unchecked((uint)userId), unchecked((uint)creatorCode));
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to revert to permanent conduit sync preference for conduit '{0}'", CreatorString(creatorCode))));
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Removed temporary sync preference for '{0}'", CreatorString(creatorCode)));
		}

		/// <summary>
		/// Installs a conduit.
		/// </summary>
		/// <param name="pCreator">The string-representation of the conduit's creator code</param>
		/// <param name="pInfo">The conduit's information</param>
		/// <remarks>
		/// This action will not show the Enable Conduit dialog.
		/// </remarks>
		public static void InstallConduit(string pCreator, ConduitInfo pInfo) {
			InstallConduit(pCreator, pInfo, null);
		}

		#region System Conduit Methods

		/// <summary>
		/// Is the current user allowed to handle system conduits?
		/// </summary>
		/// <returns>true, if allowed, false otherwise.</returns>
		public static bool IsSystemAccessAllowed() {
			// The library returns any nonzero value for an admin user, so the test is against zero
			// and not against 1.
			return (0 != Module.CmIsCurrentUserAdmin());
		}

		/// <summary>
		/// Gets the install info for a system conduit.
		/// </summary>
		/// <param name="pCreator">The string-representation of the creator code</param>
		/// <returns>A conduit install info</returns>
		public static ConduitInfo GetSystemConduitInfo(string pCreator) {
			return GetSystemConduitInfo(CreatorCode(pCreator));
		}

		/// <summary>
		/// Are system conduits supported?
		/// </summary>
		/// <value>true, if system conduits are supported; false otherwise</value>
		/// <remarks>
		/// The minimum version of hotsync must be installed for system conduits to be supported.
		/// </remarks>
		public static bool AreSystemConduitsSupported {
			// Library version 3 or later is required. AutomaticallyRefreshes and RefreshConduits
			// use the same version 3 threshold.
			get { return (Module.CmGetLibVersion() >= 3); }
		}

		/// <summary>
		/// Installs a system conduit.
		/// </summary>
		/// <param name="pCreator">The string-representation of the creator code</param>
		/// <param name="pInfo">The conduit's information</param>
		/// <remarks>
		/// This action will not show the Enable Conduit dialog.
		/// </remarks>
		public static void InstallSystemConduit(string pCreator, ConduitInfo pInfo) {
			InstallSystemConduit(pCreator, pInfo, null);
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Convert a Conduits.SyncPreference to a wx sync action
		/// </summary>
		/// <param name="preference">The wx sync preference to convert</param>
		/// <returns>The corresponding wx sync action</returns>
		private static int SyncPreferenceToSyncAction(SyncPreference preference) {
			// The enum values and the wx action codes differ. Example: DoNothing is 1 in the enum
			// and 3 as an action; Sync is 4 in the enum and 0 as an action.
			switch ( preference ) {
				case SyncPreference.DoNothing :
					return 3;
				case SyncPreference.HandheldOverwritesDesktop :
					return 2;
				case SyncPreference.DesktopOvewritesHandheld :
					return 1;
			}
			// Sync maps to action 0. Custom and None both map to 4, so None does not survive a
			// round trip and comes back as Custom.
			return (preference == SyncPreference.Sync ? 0 : 4);
		}

		/// <summary>
		/// Convert a wx sync action to a Conduits.SyncPreference
		/// </summary>
		/// <param name="action">The wx sync action to convert</param>
		/// <returns>The corresponding Conduits.SyncPreference</returns>
		private static SyncPreference SyncActionToSyncPreference(int action) {
			switch ( action ) {
				case 0:
					return SyncPreference.Sync;
				case 1:
					return SyncPreference.DesktopOvewritesHandheld;
				case 2:
					return SyncPreference.HandheldOverwritesDesktop;
			}
			// Any action other than 0 to 3 is reported as Custom.
			return (action == 3 ? SyncPreference.DoNothing : SyncPreference.Custom);
		}
		
		/// <summary>
		/// A set of synchronization preferences
		/// </summary>
		public enum SyncPreference
		{
			/// <summary>
			/// A custom (unknown) preference
			/// </summary>
			Custom = 5,
			/// <summary>
			/// Don't do anything
			/// </summary>
			DoNothing = 1,
			/// <summary>
			/// Automatically pick a sync preference (0x04)
			/// </summary>
			Sync = 4,
			/// <summary>
			/// Desktop overwrites handheld (0x03)
			/// </summary>
			DesktopOvewritesHandheld = 3,
			/// <summary>
			/// Handheld overwrites desktop (0x02)
			/// </summary>
			HandheldOverwritesDesktop = 2,
			/// <summary>
			/// No preference
			/// </summary>
			None = 0
		}

		#endregion
	}
}
