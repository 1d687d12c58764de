/*
 * Exposes an IMAPIContainer through the pointer held by MapiProp. Each entry-id method first
 * checks the owning MAPI thread. When called from another thread, the method re-invokes itself
 * there through a delegate, with its arguments boxed in parameter order, so the native helper runs
 * on that thread.
 */
namespace Garviria.Mapi
{
	/// <summary>A MAPI container.</summary>
	/// <remarks>An object implementing the <code>IMAPIContainer</code> interface.</remarks>
	public partial class MapiContainer : MapiProp
	{
		internal unsafe IMAPIContainer *m_pIMAPIContainer { get { return (IMAPIContainer *)m_pIUnknown; } }

		internal unsafe MapiContainer( IMAPIContainer *pIMAPIContainer, uint ulUnicodeFlag, uint ulStoreSupportMask ) : base( (IMAPIProp *)pIMAPIContainer, ulUnicodeFlag, ulStoreSupportMask )
		{
		}

		public MapiTable GetContentsTable()
		{
			return InternalGetContentsTable( false );
		}

		public MapiTable GetAssociatedContentsTable()
		{
			return InternalGetContentsTable( true );
		}

		public unsafe byte[] MakePermanentEntryId( byte[] entryId )
		{
			// A leading zero byte marks an id that is already permanent, so it is returned as-is
			// without a thread hop. This check reads index 0, so the array needs at least one
			// byte.
			if ( entryId[ 0 ] == 0 )		// Already permanent.
				return entryId;

			if ( this.m_pThread.InvokeRequired )
			{
				object[] args = new object[ 1 ];
				args[ 0 ] = entryId;
				return (byte[]) this.m_pThread.Invoke( new MapiObject.MakePermanentEntryIdDelegate( MakePermanentEntryId ), args );
			}

			return MakePermanentEntryIdHelper( m_pIMAPIContainer, entryId );
		}

		public unsafe MapiObject OpenEntry( byte[] entryId, AccessFlags accessFlags )
		{
			if ( this.m_pThread.InvokeRequired )
			{
				object[] args = new object[ 2 ];
				args[ 0 ] = entryId;
				args[ 1 ] = accessFlags;
				return (MapiObject) this.m_pThread.Invoke( new MapiObject.OpenEntryDelegate( OpenEntry ), args );
			}

			return OpenEntryHelper( m_pIMAPIContainer, entryId, accessFlags, m_ulUnicodeFlag, m_ulStoreSupportMask );
		}

		public unsafe MapiObject OpenEntryByRecordKey( byte[] recordKey, AccessFlags accessFlags )
		{
			if ( this.m_pThread.InvokeRequired )
			{
				object[] args = new object[ 2 ];
				args[ 0 ] = recordKey;
				args[ 1 ] = accessFlags;
				// OpenEntryDelegate is reused here because its byte[] and AccessFlags signature
				// also fits this method.
				return (MapiObject) this.m_pThread.Invoke( new MapiObject.OpenEntryDelegate( OpenEntryByRecordKey ), args );
			}

			byte[] entryId;
			// A record key that does not resolve to an entry id makes this method return null
			// instead of an opened object.
			entryId = EntryIdFromRecordKey( recordKey );
			if ( entryId == null )
				return null;

			return OpenEntryHelper( m_pIMAPIContainer, entryId, accessFlags, m_ulUnicodeFlag, m_ulStoreSupportMask );
		}

		private delegate MapiTable GetTableDelegate( bool option );
	}
}
