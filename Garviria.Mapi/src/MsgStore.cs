using System;
using System.ComponentModel;

namespace Garviria.Mapi
{
	/// <summary>Messages stores are collections of Mapi objects.</summary>
	/// <remarks>An object implementing the <code>IMsgStore</code> interface.</remarks>
	public sealed partial class MsgStore : MapiProp
	{
		/// <remarks>
		/// Returns EntryId for the Folder with FolderPathName cFolderRoot.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderRoot = @"@ROOT";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @IPM_SUBTREE.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderIpmSubtree = @"@IPM_SUBTREE";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @INBOX.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderInbox = @"@INBOX";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @OUTBOX.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderOutbox = @"@OUTBOX";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @SENT.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderSent = @"@SENT";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @WASTEBASKET.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderWastebasket = @"@WASTEBASKET";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @CALENDAR.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderCalendar = @"@CALENDAR";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @CONTACTS.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderContacts = @"@CONTACTS";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @JOURNAL.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderJournal = @"@JOURNAL";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @NOTES.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderNotes = @"@NOTES";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @TASKS.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderTasks = @"@TASKS";

		/// <remarks>
		/// Returns EntryId for the Folder, whose FolderPathName is @DRAFTS.
		/// </remarks>
		[ReadOnly( true )]
		public static string cFolderDrafts = @"@DRAFTS";

		private byte[] m_idRoot;
		private byte[] m_idIpmSubtree;
		private byte[] m_idInbox;
		private byte[] m_idOutbox;
		private byte[] m_idSent;
		private byte[] m_idWastebasket;

		private bool m_bStandardFoldersRetrieved;
		private byte[] m_idCalendar;
		private byte[] m_idContacts;
		private byte[] m_idJournal;
		private byte[] m_idNotes;
		private byte[] m_idTasks;
		private byte[] m_idDrafts;

		internal unsafe IMsgStore* m_pIMsgStore { get { return (IMsgStore*)m_pIUnknown; } }

		public byte[] GetFolderId( byte[] startFolderId, string path )
		{
			string[] names;

			char[] seps = new char[1] {'/'};
			// A path with one segment starting with '@' is first checked against the cached
			// standard folders; an empty path makes names[0][0] throw.
			names = path.Split( seps );

			// Cache commonly used folders
			if( names.Length == 1 && names[0][0] == '@' )
			{
				if( names[0].Equals( cFolderRoot ) )
					return m_idRoot;
				else if( names[0].Equals( cFolderIpmSubtree ) )
				{
					// Cached IDs are turned into permanent form on first use and stored back, so
					// later calls skip the conversion.
					if( m_idIpmSubtree != null && m_idIpmSubtree[0] != 0 )
						m_idIpmSubtree = this.MakePermanentEntryId( m_idIpmSubtree );

					return m_idIpmSubtree;
				}
				else if( names[0].Equals( cFolderInbox ) )
				{
					if( m_idInbox != null && m_idInbox[0] != 0 )
						m_idInbox = this.MakePermanentEntryId( m_idInbox );

					return m_idInbox;
				}
				else if( names[0].Equals( cFolderOutbox ) )
				{
					if( m_idOutbox != null && m_idOutbox[0] != 0 )
						m_idOutbox = this.MakePermanentEntryId( m_idOutbox );

					return m_idOutbox;
				}
				else if( names[0].Equals( cFolderWastebasket ) )
				{
					if( m_idWastebasket != null && m_idWastebasket[0] != 0 )
						m_idWastebasket = this.MakePermanentEntryId( m_idWastebasket );

					return m_idWastebasket;
				}
				else if( m_bStandardFoldersRetrieved )
				{
					if( names[0].Equals( cFolderCalendar ) )
					{
						if( m_idCalendar != null && m_idCalendar[0] != 0 )
							m_idCalendar = this.MakePermanentEntryId( m_idCalendar );

						return m_idCalendar;
					}
					else if( names[0].Equals( cFolderContacts ) )
					{
						if( m_idContacts != null && m_idContacts[0] != 0 )
							m_idContacts = this.MakePermanentEntryId( m_idContacts );

						return m_idContacts;
					}
					else if( names[0].Equals( cFolderJournal ) )
					{
						if( m_idJournal != null && m_idJournal[0] != 0 )
							m_idJournal = this.MakePermanentEntryId( m_idJournal );

						return m_idJournal;
					}
					else if( names[0].Equals( cFolderNotes ) )
					{
						if( m_idNotes != null && m_idNotes[0] != 0 )
							m_idNotes = this.MakePermanentEntryId( m_idNotes );

						return m_idNotes;
					}
					else if( names[0].Equals( cFolderTasks ) )
					{
						if( m_idTasks != null && m_idTasks[0] != 0 )
							m_idTasks = this.MakePermanentEntryId( m_idTasks );

						return m_idTasks;
					}
					else if( names[0].Equals( cFolderDrafts ) )
					{
						if( m_idDrafts != null && m_idDrafts[0] != 0 )
							m_idDrafts = this.MakePermanentEntryId( m_idDrafts );

						return m_idDrafts;
					}
				}
			}

			// Names that are not cached, including @SENT, are resolved segment by segment on the
			// MAPI thread.
			if( this.m_pThread.InvokeRequired )
			{
				object[] args = new object[2];
				args[0] = startFolderId;
				args[1] = names;
				return (byte[]) this.m_pThread.Invoke( new InternalGetFolderIdDelegate( InternalGetFolderId ), args );
			}

			return InternalGetFolderId( startFolderId, names );
		}

		public byte[] GetFolderId( string path )
		{
			// A null start folder is passed to InternalGetFolderId as the starting point.
			return GetFolderId( null, path );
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

			return OpenEntryHelper( m_pIMsgStore, entryId, accessFlags, m_ulUnicodeFlag, m_ulStoreSupportMask );
		}

		public unsafe byte[] MakePermanentEntryId( byte[] entryId )
		{
			// A first byte of zero marks the ID as already permanent; an empty array throws.
			if ( entryId[ 0 ] == 0 )		// Already permanent.
				return entryId;

			if ( this.m_pThread.InvokeRequired )
			{
				object[] args = new object[ 1 ];
				args[ 0 ] = entryId;
				return (byte[]) this.m_pThread.Invoke( new MapiObject.MakePermanentEntryIdDelegate( MakePermanentEntryId ), args );
			}

			return MakePermanentEntryIdHelper( m_pIMsgStore, entryId );
		}

		private delegate byte[] InternalGetFolderIdDelegate( byte[] folderId, string[] path );
	}
}
