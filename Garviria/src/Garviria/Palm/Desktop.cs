using System;
using System.Diagnostics;
using System.Collections;
using System.Reflection;

namespace Garviria.Palm
{
	/// <summary>
	/// Manages Palm Users on the desktop
	/// </summary>
	public partial class Desktop
	{
		/// <summary>
		/// Each class holds its own static WxLibrary instance, created when the class is first
		/// used.
		/// </summary>
		private static WxLibrary sm_Library = new WxLibrary();

		/// <summary>
		/// Are there any Palm users in the system?
		/// </summary>
		public static bool UsersExist {
			get { return (Module.UmGetUserCount() > 0); }
		}

		/// <summary>
		/// Removes the specified Palm user and all handheld databases.
		/// </summary>
		/// <param name="userId">The Palm user ID to remove.</param>
		public static void RemoveUser(int userId) {
			// The signed ID is passed through as the same bit pattern, so a negative ID becomes a
			// large unsigned value and is not rejected here.
			int nResult = Module.UmDeleteUser(unchecked((uint)userId));
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to remove palm user {0}", userId)));
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Removed palm user {0}", userId));
		}

		/// <summary>
		/// Removes the specified Palm user and all handheld databases.
		/// </summary>
		/// <param name="pUser">The name of the Palm user to remove.</param>
		public static void RemoveUser(string pUser) {
			int nUserId = IdOfUser(pUser);
			RemoveUser(nUserId);
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Removed palm user '{0}'({1})", pUser, nUserId));
		}

		/// <summary>
		/// Does the specified user exist?
		/// </summary>
		/// <param name="userId">The ID of the user.</param>
		/// <returns>true if the user exists, false otherwise.</returns>
		public static bool UserExists(int userId) {
			int nResult = Module.UmIsUserProfile(unchecked((uint)userId));
			// -505 is the one failure result read as "no such user"; every other negative result
			// still throws.
			if ( -505 == nResult )
				return false;
			else if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to check existence of palm user {0}", userId)));
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Palm user {0} exists!", userId));
			return true;
		}

		/// <summary>
		/// Does the specified user exist?
		/// </summary>
		/// <param name="pUser">The name of the user.</param>
		/// <returns>true if the user exists, false otherwise.</returns>
		public static bool UserExists(string pUser) {
			return UserExists(IdOfUser(pUser));
		}

		/// <summary>
		/// Escape a string for use in a comma-separated list
		/// </summary>
		/// <param name="pString">The string to escape</param>
		/// <returns>An escaped string</returns>
		private static string Escape(string pString) {
			// Backslashes are doubled before commas are escaped; in the other order the backslash
			// added before each comma would be doubled as well. Example: a,b\c becomes a\,b\\c.
			pString = pString.Replace(@"\", @"\\");
			pString = pString.Replace(",", @"\,");
			return pString;
		}

		/// <summary>
		/// Reads the setting names of an escaped comma-separated list into a dictionary.
		/// </summary>
		/// <param name="pSettings">The dictionary that receives the setting names</param>
		/// <param name="pSettingsList">The escaped comma-separated list of setting names</param>
		/// <param name="overwrite">Whether existing entries are replaced</param>
		private static void PopulateSettingNames(IDictionary pSettings, string pSettingsList, bool overwrite) {
			int position = 0;
			int segmentStart = 0;
			int length = pSettingsList.Length;

			// A name ends at a comma or at the end of the list, so a final name needs no trailing
			// comma. An empty list adds nothing.
			while ( position < length || segmentStart < length ) {
				// The backslash and the character after it are skipped together, so an escaped
				// comma never ends a name.
				if ( position < length && '\\' == pSettingsList[position] )
					position += 2; // skip escape characters
				else if ( position >= length || ',' == pSettingsList[position] ) {
					String pSettingName = Unescape(pSettingsList, segmentStart, Math.Min(position, length));
					++position;
					// When overwrite is false an existing entry keeps its value.
					if ( overwrite || !pSettings.Contains(pSettingName) ) {
						if ( pSettings.Contains(pSettingName) )
							pSettings.Remove(pSettingName);
						pSettings.Add(pSettingName, null);
					}
					segmentStart = position;
				}
				else
					++position;
			}
		}
	}
}
