using System;
using System.Diagnostics;

namespace Garviria.Palm
{
	/// <summary>
	/// Wraps most of Manager.h
	/// </summary>
	public partial class Hotsync
	{
		private static WxLibrary sm_Library = new WxLibrary();

		/// <summary>
		/// Stop the Hotsync Manager
		/// </summary>
		public static void Stop() {
			// The first argument selects the operation: 0 is used by Stop, 1 by Start and 2 by
			// Restart.
			int nResult = Module.JmSynchronize(0, 0);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, "Unable to stop Hotsync!"));
		}

		/// <summary>
		/// Start the Hotsync Manager
		/// </summary>
		public static void Start() {
			int nResult = Module.JmSynchronize(1, 0);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, "Unable to start Hotsync!"));
		}

		/// <summary>
		/// Restart the Hotsync Manager
		/// </summary>
		public static void Restart() {
			int nResult = Module.JmSynchronize(2, 0);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, "Unable to restart Hotsync!"));
		}

		/// <summary>
		/// Does the Hotsync Manager automatically refresh when conduits are installed.
		/// </summary>
		/// <remarks>
		/// The minimum version of hotsync must be installed for automatic 
		/// refreshing to occur.
		/// </remarks>
		public static bool AutomaticallyRefreshes() {
			return (Module.CmGetLibVersion() >= 3);
		}

		/// <summary>
		/// Is the Hotsync manager running an older version than this library lets them run.
		/// </summary>
		/// <returns>true, if running an older version, false otherwise.</returns>
		public static bool IsUnsupportedVersion() {
			uint nVersion = Module.CmGetLibVersion();
			// Versions below 2 count as unsupported. Versions 2 and later are supported, but only
			// 3 and later refresh conduits automatically.
			return (nVersion < 2);
		}
		
		/// <summary>
		/// Refreshes all conduit information.
		/// </summary>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		/// <remarks>
		/// This call is necessary if conduits are installed manually or only on startup.
		/// Otherwise, the call has no effect.  If automatic refresh is already occuring, 
		/// a conduit refresh is unnecessary.
		/// </remarks>
		public static void RefreshConduits() {
			// On version 3 and later the manager refreshes conduits itself, so this method does
			// nothing there.
			if ( Module.CmGetLibVersion() < 3 ) {
				int nResult = Module.HsRefreshConduitInfo();
				if ( nResult < 0 )
					throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, "Unable to notify Hotsync about new conduits!"));
				System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, "Refreshed Conduit Info");
			}
		}
	}
}
