namespace Garviria.Mapi
{
	/// <summary>An interface to an active MAPI session.</summary>
	/// <remarks>An object implementing the <code>IMAPISession</code> interface.</remarks>
	/// <example>
	/// Establish a MAPI session for profile, "SampleProfile" and then Get a table of our stores.
	/// <code>
	///	System.Data.DataTable dataTable =
	///		MapiSession.MapiLogonEx( "SampleProfile", null, LogonFlags.Default )
	///		.GetMsgStoresTable()
	///		.GetTable( Report.RowsAll );
	/// </code>
	/// </example>
	public sealed partial class MapiSession : MapiObject
	{
		private uint m_ulUnicodeFlag_GetMsgStoresTable;

		internal unsafe IMAPISession* m_pIMAPISession { get { return (IMAPISession*)m_pIUnknown; } }

		public static MapiSession MapiLogonEx( string profileName, string password, LogonFlags flags )
		{
			MapiThread pThread = null;
			MapiSession pSession;
			try
			{
				// The thread is add-ref'd for the whole logon and released in finally even if
				// logon throws, so a failed logon never leaves an extra reference.
				pThread = MapiThread.GetThreadAndAddRef();
				if ( pThread.InvokeRequired )
				{
					object[] args = new object[ 3 ];
					args[ 0 ] = profileName;
					args[ 1 ] = password;
					args[ 2 ] = flags;
					pSession = (MapiSession) pThread.Invoke( new MapiLogonExDelegate( InternalMapiLogonEx ), args );
				}
				else
				{
					pSession = InternalMapiLogonEx( profileName, password, flags );
				}
			}
			finally
			{
				if ( pThread != null )
					pThread.Release();
			}

			return pSession;
		}

		public MsgStore OpenDefaultMsgStore( OpenMsgStoreFlags flags )
		{
			// A null store name selects the default store.
			return OpenMsgStoreByName( null, flags );
		}

		private delegate MapiTable GetMsgStoresTableDelegate();
		private delegate MapiSession MapiLogonExDelegate( string profileName, string password, LogonFlags flags );
		private delegate MsgStore OpenMsgStoreByNameDelegate( string storeName, OpenMsgStoreFlags flags );
		private delegate MsgStore OpenMsgStoreDelegate( byte[] entryId, OpenMsgStoreFlags flags );
	}
}
