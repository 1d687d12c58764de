/*
 * Adds message creation and deletion to a container that wraps IMAPIFolder. Normal and associated
 * messages differ only in the flag passed to InternalCreateMessage.
 */
namespace Garviria.Mapi
{
	/// <summary>A MAPI folder that contains Messages.</summary>
	/// <remarks>An object implementing the <code>IMAPIFolder</code> interface. </remarks>
    public sealed partial class MapiFolder : MapiContainer // IMAPIFolder, _IMAPIContainer, IMAPIProp
	{
		internal unsafe IMAPIFolder *m_pIMAPIFolder{ get { return (IMAPIFolder *)m_pIUnknown; } }

		internal unsafe MapiFolder( IMAPIFolder *pIMAPIFolder, uint ulUnicodeFlag, uint ulStoreSupportMask ) : base( (IMAPIContainer *)pIMAPIFolder, ulUnicodeFlag, ulStoreSupportMask )
		{
		}

		public Message CreateMessage()
		{
			return InternalCreateMessage( 0 );
		}

		public Message CreateAssociatedMessage()
		{
			return InternalCreateMessage( 0x40 );		// MSGFLAG_ASSOCIATED
		}

		public void DeleteMessageByRecordKey( byte[] recordKey )
		{
			byte[] entryId;

			if ( this.m_pThread.InvokeRequired )
			{
				object[] args = new object[ 1 ];
				args[ 0 ] = recordKey;
				// DeleteMessageDelegate fits this call because it takes a single byte array.
				this.m_pThread.Invoke( new DeleteMessageDelegate( DeleteMessageByRecordKey ), args );
			}
			else
			{
				// On the MAPI thread, the record key is first turned into an entry id. If it
				// resolves to nothing, nothing is deleted and no error is raised.
				entryId = EntryIdFromRecordKey( recordKey );
				if ( entryId != null )
					DeleteMessage( entryId );
			}
		}

		private delegate void CopyMessageDelegate( byte[] entryId, MapiFolder destination, bool move );
		private delegate Message CreateMessageDelegate( uint flags );
		private delegate void DeleteMessageDelegate( byte[] entryId );
	}
}
