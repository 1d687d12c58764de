using System;
using System.Collections;
using System.Text;

namespace Garviria.Palm
{
	/// <summary>
	/// The desktop's Palm users and their settings, read and written through the user manager.
	/// </summary>
	public partial class Desktop
	{
		/// <summary>
		/// Every Palm user on the desktop, in the user manager's order.
		/// </summary>
		public static unsafe User[] Users {
			get {
				short count = Module.UmGetUserCount();
				User[] users = new User[count];
				for ( short index = 0; index < count; ++index ) {
					uint id;
					int nResult = Module.UmGetUserID(index, &id);
					if ( nResult < 0 )
						throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to read palm user number {0}", index)));
					users[index] = new User();
					users[index].Id = unchecked((int)id);
					users[index].Name = NameOfUser(users[index].Id);
				}
				return users;
			}
		}

		/// <summary>
		/// The ID of the named Palm user.
		/// </summary>
		/// <param name="pUser">The name of the user</param>
		/// <returns>The user's ID</returns>
		public static unsafe int IdOfUser(string pUser) {
			uint id;
			int nResult;
			fixed ( byte* pName = Module.Ansi(pUser) )
				nResult = Module.UmGetIDFromName((sbyte*)pName, &id);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to find palm user '{0}'", pUser)));
			return unchecked((int)id);
		}

		/// <summary>
		/// The name of a Palm user.
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <returns>The user's name</returns>
		public static unsafe string NameOfUser(int userId) {
			sbyte* pName = stackalloc sbyte[256];
			short size = 256;
			int nResult = Module.UmGetUserName(unchecked((uint)userId), pName, &size);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to read the name of palm user {0}", userId)));
			return new string(pName);
		}

		/// <summary>
		/// Reads a user's managed settings: the names listed in one setting, each with its value.
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="pListSection">The section of the setting that lists the names</param>
		/// <param name="pListKey">The key of the setting that lists the names</param>
		/// <param name="pValueSection">The section that holds a value under each name</param>
		/// <returns>The settings by name; a listed name with no value maps to null</returns>
		public static IDictionary GetManagedUserSettings(int userId, string pListSection, string pListKey, string pValueSection) {
			Hashtable pSettings = new Hashtable();
			string pList = GetString(userId, pListSection, pListKey, "");
			PopulateSettingNames(pSettings, pList, true);
			ArrayList pNames = new ArrayList(pSettings.Keys);
			foreach ( string pName in pNames )
				pSettings[pName] = GetString(userId, pValueSection, pName, null);
			return pSettings;
		}

		/// <summary>
		/// Replaces a user's managed settings: names that are no longer given lose their values.
		/// </summary>
		/// <param name="userId">The ID of the user</param>
		/// <param name="pListSection">The section of the setting that lists the names</param>
		/// <param name="pListKey">The key of the setting that lists the names</param>
		/// <param name="pValueSection">The section that holds a value under each name</param>
		/// <param name="pNewSettings">The new settings by name</param>
		public static void UpdateManagedUserSettings(int userId, string pListSection, string pListKey, string pValueSection, IDictionary pNewSettings) {
			// The names listed now are added with no value where the new settings lack them, so
			// their values are deleted below.
			Hashtable pSettings = pNewSettings == null ? new Hashtable() : new Hashtable(pNewSettings);
			PopulateSettingNames(pSettings, GetString(userId, pListSection, pListKey, ""), false);

			StringBuilder pList = new StringBuilder();
			foreach ( DictionaryEntry entry in pSettings ) {
				string pName = entry.Key.ToString();
				if ( null == entry.Value )
					DeleteKey(userId, pValueSection, pName);
				else {
					SetString(userId, pValueSection, pName, entry.Value.ToString());
					pList.Append(Escape(pName)).Append(',');
				}
			}
			SetString(userId, pListSection, pListKey, pList.ToString());
			System.Diagnostics.Trace.WriteLineIf(Trace.Switch.TraceInfo, string.Format("Updated managed settings of palm user {0}", userId));
		}

		/// <summary>
		/// Removes the escape characters from part of an escaped comma-separated list.
		/// </summary>
		/// <param name="pString">The escaped list</param>
		/// <param name="start">The index of the first character</param>
		/// <param name="end">The index after the last character</param>
		/// <returns>The unescaped text</returns>
		private static string Unescape(string pString, int start, int end) {
			StringBuilder pResult = new StringBuilder(end - start);
			for ( int position = start; position < end; ++position ) {
				if ( '\\' == pString[position] && position + 1 < end )
					++position;
				pResult.Append(pString[position]);
			}
			return pResult.ToString();
		}

		/// <summary>
		/// Reads a user's string setting; a missing setting gives pDefault.
		/// </summary>
		private static unsafe string GetString(int userId, string pSection, string pKey, string pDefault) {
			int size = 1024;
			while ( true ) {
				sbyte[] pBuffer = new sbyte[size];
				int nResult;
				fixed ( byte* section = Module.Ansi(pSection), key = Module.Ansi(pKey), defaultValue = Module.Ansi(pDefault) )
				fixed ( sbyte* buffer = pBuffer )
				{
					int length = size;
					nResult = Module.UmGetString(unchecked((uint)userId), (sbyte*)section, (sbyte*)key, buffer, &length, (sbyte*)defaultValue);
					if ( nResult >= 0 )
						return new string(buffer);
					// The user manager gives the length it needs when the buffer is too small.
					if ( -502 == nResult && length > size ) {
						size = length;
						continue;
					}
				}
				// -506: the setting is missing and no default was given.
				if ( -506 == nResult )
					return null;
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to read setting {0}/{1} of palm user {2}", pSection, pKey, userId)));
			}
		}

		private static unsafe void SetString(int userId, string pSection, string pKey, string pValue) {
			int nResult;
			fixed ( byte* section = Module.Ansi(pSection), key = Module.Ansi(pKey), value = Module.Ansi(pValue) )
				nResult = Module.UmSetString(unchecked((uint)userId), (sbyte*)section, (sbyte*)key, (sbyte*)value);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to write setting {0}/{1} of palm user {2}", pSection, pKey, userId)));
		}

		private static unsafe void DeleteKey(int userId, string pSection, string pKey) {
			int nResult;
			fixed ( byte* section = Module.Ansi(pSection), key = Module.Ansi(pKey) )
				nResult = Module.UmDeleteKey(unchecked((uint)userId), (sbyte*)section, (sbyte*)key);
			if ( nResult < 0 )
				throw new ApplicationException(string.Format("Garviria Palm Error {0}: {1}", nResult, string.Format("Unable to delete setting {0}/{1} of palm user {2}", pSection, pKey, userId)));
		}
	}
}
