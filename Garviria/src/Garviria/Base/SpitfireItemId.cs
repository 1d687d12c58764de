/*
 * Wraps a folder entry number as a database item id; its text, hash, ordering and equality all
 * come from that single number.
 */
namespace Garviria.Base {
	using System.Security;
	using Garviria.Data;
	
	[SuppressUnmanagedCodeSecurity]
	internal class SpitfireItemId : DatabaseItemId	{
		public uint m_unFolderEntryNumber;

		public SpitfireItemId(uint unFolderEntryNumber)	{
			m_unFolderEntryNumber = unFolderEntryNumber;
		}

		public override string ToString() {
			return string.Format( "{0}", m_unFolderEntryNumber );
		}

		public override int GetHashCode() {
			// Equal numbers give equal hashes, which matches the rule Equals uses below.
			return ( int )m_unFolderEntryNumber;
		}

		protected int CompareTo( object pObject ) {
			SpitfireItemId pId = ( pObject as SpitfireItemId );

			return ( int )( m_unFolderEntryNumber - pId.m_unFolderEntryNumber );
		}

		public override bool Equals( object pObject ) {
			// An exact type match is required, so an instance of a derived type never equals a
			// SpitfireItemId, even when the numbers match.
			if( pObject == null || pObject.GetType() != typeof( SpitfireItemId ) ) {
				return false;
			}
			
			return( m_unFolderEntryNumber == (( SpitfireItemId )pObject).m_unFolderEntryNumber );
		}
	}
}
