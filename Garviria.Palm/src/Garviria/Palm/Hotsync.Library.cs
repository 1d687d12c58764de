using System;

namespace Garviria.Palm
{
	public partial class Hotsync
	{
		/// <summary>
		/// Is the Hotsync Manager synchronizing a handheld now?
		/// </summary>
		/// <returns>true, while a HotSync runs; false otherwise</returns>
		/// <exception cref="System.ApplicationException">A call to the Manager library failed.</exception>
		public static unsafe bool Synchronizing() {
			uint status;
			int nResult = Module.HsGetSyncStatus(&status);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, "Unable to read the Hotsync status!"));
			return (0 != status);
		}
	}
}
