using System;

namespace Garviria.Palm
{
	/// <summary>
	/// Conduits of the desktop account and system-wide, and the users' sync preferences, through
	/// the conduit manager and the user manager.
	/// </summary>
	public partial class Conduits
	{
		/// <summary>
		/// The conduit type that CmInstallCreator takes for an application conduit.
		/// </summary>
		private const int ApplicationConduit = 1;

		/// <summary>
		/// The conduit manager's result for a creator with no conduit.
		/// </summary>
		private const int NoConduit = -1001;

		/// <summary>
		/// The user manager's result for a preference that is not set.
		/// </summary>
		private const int NoPreference = -506;

		/// <summary>
		/// Converts a four-character creator code to its number.
		/// </summary>
		/// <param name="pCreator">The creator code, e.g. "memo"</param>
		/// <returns>The creator code's number</returns>
		public static unsafe int CreatorCode(string pCreator) {
			uint creatorCode;
			int nResult;
			fixed ( byte* creator = Module.Ansi(pCreator) )
				nResult = Module.CmConvertStringToCreatorID((sbyte*)creator, &creatorCode);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Invalid creator code '{0}'", pCreator)));
			return unchecked((int)creatorCode);
		}

		/// <summary>
		/// Converts a creator code's number to its four characters.
		/// </summary>
		/// <param name="creatorCode">The creator code's number</param>
		/// <returns>The creator code</returns>
		public static unsafe string CreatorString(int creatorCode) {
			sbyte* pCreator = stackalloc sbyte[16];
			int size = 16;
			int nResult = Module.CmConvertCreatorIDToString(unchecked((uint)creatorCode), pCreator, &size);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Invalid creator code {0}", creatorCode)));
			return new string(pCreator);
		}

		/// <summary>
		/// Gets the install info of the desktop account's conduit with the specified creator code.
		/// </summary>
		/// <param name="creatorCode">The creator code</param>
		/// <returns>A conduit install info, or null when no such conduit is installed</returns>
		public static unsafe ConduitInfo GetConduitInfo(int creatorCode) {
			void* handle = null;
			int nResult;
			fixed ( byte* creator = Module.Ansi(CreatorString(creatorCode)) )
				nResult = Module.CmGetConduitByCreator((sbyte*)creator, &handle);
			if ( NoConduit == nResult )
				return null;
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to read conduit '{0}'", CreatorString(creatorCode))));
			CmConduitType* conduit = (CmConduitType*)Module.GlobalLock(handle);
			try {
				return NewConduitInfo(conduit->Name, conduit->Priority, conduit->Title, conduit->Directory, conduit->File, conduit->Remote);
			} finally {
				Module.GlobalUnlock(handle);
				Module.GlobalFree(handle);
			}
		}

		/// <summary>
		/// Gets the install info of the system conduit with the specified creator code.
		/// </summary>
		/// <param name="creatorCode">The creator code</param>
		/// <returns>A conduit install info, or null when no such conduit is installed</returns>
		public static unsafe ConduitInfo GetSystemConduitInfo(int creatorCode) {
			CmConduitType2 conduit;
			int nResult;
			fixed ( byte* creator = Module.Ansi(CreatorString(creatorCode)) )
				nResult = Module.CmGetSystemConduitByCreator((sbyte*)creator, &conduit);
			if ( NoConduit == nResult )
				return null;
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to read system conduit '{0}'", CreatorString(creatorCode))));
			return NewConduitInfo(conduit.Name, conduit.Priority, conduit.Title, conduit.Directory, conduit.File, conduit.Remote);
		}

		/// <summary>
		/// Is a conduit with the creator code installed for the desktop account?
		/// </summary>
		/// <param name="pCreator">The string-representation of the creator code</param>
		/// <returns>true, if installed; false otherwise (also for a creator code that is not valid)</returns>
		public static unsafe bool IsConduitInstalled(string pCreator) {
			void* handle = null;
			int nResult;
			fixed ( byte* creator = Module.Ansi(pCreator) )
				nResult = Module.CmGetConduitByCreator((sbyte*)creator, &handle);
			if ( nResult < 0 )
				return false;
			Module.GlobalFree(handle);
			return true;
		}

		/// <summary>
		/// Is a system conduit with the creator code installed?
		/// </summary>
		/// <param name="pCreator">The string-representation of the creator code</param>
		/// <returns>true, if installed; false otherwise (also where system conduits are not supported)</returns>
		public static unsafe bool IsSystemConduitInstalled(string pCreator) {
			CmConduitType2 conduit;
			fixed ( byte* creator = Module.Ansi(pCreator) )
				return Module.CmGetSystemConduitByCreator((sbyte*)creator, &conduit) >= 0;
		}

		/// <summary>
		/// Installs a conduit for the desktop account.
		/// </summary>
		/// <param name="pCreator">The string-representation of the conduit's creator code</param>
		/// <param name="pInfo">The conduit's information</param>
		/// <param name="callback">Told the progress of the install, or null</param>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		public static void InstallConduit(string pCreator, ConduitInfo pInfo, ProgressCallback callback) {
			Install(pCreator, pInfo, callback, false);
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Installed conduit '{0}': {1}", pCreator, pInfo));
		}

		/// <summary>
		/// Installs a system conduit.
		/// </summary>
		/// <param name="pCreator">The string-representation of the conduit's creator code</param>
		/// <param name="pInfo">The conduit's information</param>
		/// <param name="callback">Told the progress of the install, or null</param>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		public static void InstallSystemConduit(string pCreator, ConduitInfo pInfo, ProgressCallback callback) {
			Install(pCreator, pInfo, callback, true);
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Installed system conduit '{0}': {1}", pCreator, pInfo));
		}

		/// <summary>
		/// Uninstalls the desktop account's conduit.
		/// </summary>
		/// <param name="pCreator">The string-representation of the conduit's creator code</param>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		public static unsafe void UninstallConduit(string pCreator) {
			// What isn't installed is uninstalled already.
			if ( !IsConduitInstalled(pCreator) )
				return;
			int nResult;
			fixed ( byte* creator = Module.Ansi(pCreator) )
				nResult = Module.CmRemoveConduitByCreatorID((sbyte*)creator);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to uninstall conduit '{0}'", pCreator)));
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Uninstalled conduit '{0}'", pCreator));
		}

		/// <summary>
		/// Uninstalls a system conduit.
		/// </summary>
		/// <param name="pCreator">The string-representation of the conduit's creator code</param>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		public static unsafe void UninstallSystemConduit(string pCreator) {
			// What isn't installed is uninstalled already.
			if ( !IsSystemConduitInstalled(pCreator) )
				return;
			int nResult;
			fixed ( byte* creator = Module.Ansi(pCreator) )
				nResult = Module.CmRemoveSystemConduitByCreatorID((sbyte*)creator);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to uninstall system conduit '{0}'", pCreator)));
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Uninstalled system conduit '{0}'", pCreator));
		}

		/// <summary>
		/// Gets a user's permanent conduit synchronization preference.
		/// </summary>
		/// <param name="userId">The ID of a user</param>
		/// <param name="creatorCode">The creator code of the conduit</param>
		/// <returns>The preference, or None when none is set</returns>
		public static unsafe SyncPreference GetPermanentSyncPreference(int userId, int creatorCode) {
			int action;
			int nResult = Module.UmGetUserPermSyncPreferences(unchecked((uint)userId), unchecked((uint)creatorCode), &action);
			if ( NoPreference == nResult )
				return SyncPreference.None;
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to get permanent conduit sync preference for conduit '{0}'", CreatorString(creatorCode))));
			return SyncActionToSyncPreference(action);
		}

		/// <summary>
		/// Gets a user's temporary conduit synchronization preference.
		/// </summary>
		/// <param name="userId">The ID of a user</param>
		/// <param name="creatorCode">The creator code of the conduit</param>
		/// <returns>The preference, or None when none is set</returns>
		public static unsafe SyncPreference GetTemporarySyncPreference(int userId, int creatorCode) {
			int action;
			int nResult = Module.UmGetUserTempSyncPreferences(unchecked((uint)userId), unchecked((uint)creatorCode), &action);
			if ( NoPreference == nResult )
				return SyncPreference.None;
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to get temporary conduit sync preference for conduit '{0}'", CreatorString(creatorCode))));
			return SyncActionToSyncPreference(action);
		}

		private static unsafe ConduitInfo NewConduitInfo(sbyte* pName, int priority, sbyte* pTitle, sbyte* pDirectory, sbyte* pFile, sbyte* pRemote) {
			ConduitInfo pInfo = new ConduitInfo();
			pInfo.DllName = new string(pName);
			pInfo.Priority = priority;
			pInfo.Title = new string(pTitle);
			pInfo.DataSubdirectory = new string(pDirectory);
			pInfo.DataFilename = new string(pFile);
			pInfo.AssociatedHandheldDatabaseName = new string(pRemote);
			return pInfo;
		}

		/// <summary>
		/// Registers the creator, then sets each piece of information the info holds. A priority
		/// of -1 leaves the manager's own.
		/// </summary>
		private static unsafe void Install(string pCreator, ConduitInfo pInfo, ProgressCallback callback, bool system) {
			if ( null != callback )
				callback(0, 7);
			fixed ( byte* creator = Module.Ansi(pCreator) ) {
				sbyte* c = (sbyte*)creator;
				Check(system ? Module.CmInstallSystemCreator(c, ApplicationConduit) : Module.CmInstallCreator(c, ApplicationConduit), pCreator);
				if ( null != callback )
					callback(1, 7);
				if ( pInfo.Priority >= 0 )
					Check(system ? Module.CmSetSystemCreatorPriority(c, unchecked((uint)pInfo.Priority)) : Module.CmSetCreatorPriority(c, unchecked((uint)pInfo.Priority)), pCreator);
				if ( null != callback )
					callback(2, 7);
				fixed ( byte* value = Module.Ansi(pInfo.DllName) )
					if ( null != value )
						Check(system ? Module.CmSetSystemCreatorName(c, (sbyte*)value) : Module.CmSetCreatorName(c, (sbyte*)value), pCreator);
				if ( null != callback )
					callback(3, 7);
				fixed ( byte* value = Module.Ansi(pInfo.Title) )
					if ( null != value )
						Check(system ? Module.CmSetSystemCreatorTitle(c, (sbyte*)value) : Module.CmSetCreatorTitle(c, (sbyte*)value), pCreator);
				if ( null != callback )
					callback(4, 7);
				fixed ( byte* value = Module.Ansi(pInfo.DataSubdirectory) )
					if ( null != value )
						Check(system ? Module.CmSetSystemCreatorDirectory(c, (sbyte*)value) : Module.CmSetCreatorDirectory(c, (sbyte*)value), pCreator);
				if ( null != callback )
					callback(5, 7);
				fixed ( byte* value = Module.Ansi(pInfo.DataFilename) )
					if ( null != value )
						Check(system ? Module.CmSetSystemCreatorFile(c, (sbyte*)value) : Module.CmSetCreatorFile(c, (sbyte*)value), pCreator);
				if ( null != callback )
					callback(6, 7);
				fixed ( byte* value = Module.Ansi(pInfo.AssociatedHandheldDatabaseName) )
					if ( null != value )
						Check(system ? Module.CmSetSystemCreatorRemote(c, (sbyte*)value) : Module.CmSetCreatorRemote(c, (sbyte*)value), pCreator);
			}
			if ( null != callback )
				callback(7, 7);
		}

		private static void Check(int nResult, string pCreator) {
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to install conduit '{0}'", pCreator)));
		}
	}
}
