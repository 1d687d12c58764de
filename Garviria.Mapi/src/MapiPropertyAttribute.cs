/*
 * Defines two attributes that bind a member to a MAPI property. One binds by a static tag; the
 * other binds by a namespace GUID plus either a string name or a numeric id. Both override
 * equality and hashing on their identifying fields. The named form renders itself as text, with
 * its name escaped by EncodeName, and DecodeName reverses that escaping.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace Garviria.Mapi
{
	/// <summary>
	/// An attribute used to bind an object's property to a specific MAPI property.
	/// </summary>
	internal class MapiPropertyAttribute : Attribute
	{
		private uint fPropTag;

#region /* Constructors  */

		public MapiPropertyAttribute( uint propTag )
		{

			// Named properties have the high bit set; a static prop-tag must not.

			if ( 0 != ( propTag & 0x80000000 ) )
				throw new ArgumentException( "Static PropTag must have high bit clear." );

			fPropTag = propTag;
		}

#endregion

#region /* Properties */

		/// <summary>This PropTag of the mapped property</summary>
		public uint PropTag
		{
			get { return fPropTag; }
		}

#endregion

#region /* Public Methods */

		public override string ToString()
		{
			return String.Format( "proptag:{0:X8}", fPropTag );
		}

		public override int GetHashCode()
		{
			// The hash is just the tag bits reinterpreted as an int, which matches Equals
			// comparing tags only.
			return unchecked( (int)fPropTag );
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public override bool Equals( object obj )
		{
			MapiPropertyAttribute that = obj as MapiPropertyAttribute; 
				
			if ( that == null )
				return false;
			else
				return ( this.fPropTag == that.fPropTag );
		}
#endregion

	}

	/// <summary>
	/// An attribute used to bind an object's property to a specific MAPI named-property.
	/// </summary>
	internal partial class MapiNamedPropertyAttribute : Attribute
	{
#region /* Private Members */
		private Guid fNamespace;
		private string fName;
		private uint fId;
		private ushort fPropType;

		/// <summary>
		/// Letters and digits, as Char.IsLetterOrDigit judges them (non-ASCII letters included),
		/// are copied unchanged. Any other char becomes _XX_ for codes below 0x100, or _XXXX_
		/// above, in uppercase hex. For example, "a b" becomes "a_20_b", and an underscore itself
		/// becomes "_5F_", which keeps the output decodable.
		/// </summary>
		private static string EncodeName( string name )
		{
			int nLength;
			int i;

			StringBuilder sb = new StringBuilder();

			nLength = name.Length;
			i = 0;

			if ( 0 < nLength )
				do
				{
					int pos;

					pos = i;

					// Copy ascii while not escaping

					if( i >= nLength )
						break;

					while ( Char.IsLetterOrDigit( name, i ) )
						if ( ++i >= nLength )
							break;
					if ( pos < i )
						sb.Append( name, pos, i - pos );

					// Escape everything that is not a letter or digit

					if( i >= nLength )
						break;

					while ( !Char.IsLetterOrDigit( name, i ) )
					{
						uint ch;

						ch = name[ i++ ];
						if ( ch < 0x100 )
							sb.AppendFormat( "_{0:X2}_", ch );
						else
							sb.AppendFormat( "_{0:X4}_", ch );
						if ( i >= nLength )
							break;
					}


				} while ( i < nLength );

			return sb.ToString();
		}

		private static string DecodeName( string name )
		{
			StringBuilder sb = new StringBuilder();
			int nLength;
			int start;
			int i;

			nLength = name.Length;
			i = 0;
			if ( 0 < nLength )
				do
				{
					start = i;

					// Copy ascii until next escape

					if ( i >= nLength )
						break;
					while ( name[ i ] != '_' )
						if ( ++i >= nLength )
							break;
					if ( start < i )
						sb.Append( name, start, i - start );

					// If the next char is '_' then unescape some XML

					if ( i >= nLength )
						break;
					// Each escape is read from just after its opening underscore up to the next
					// underscore, parsed as hex and appended as one char. For example, "a_20_b"
					// decodes back to "a b".
					while ( name[ i ] == '_' )
					{
						start = ++i;
						if ( i < nLength )
							while ( name[ i ] != '_' )
								if ( ++i >= nLength )
									break;

						sb.Append( (char) uint.Parse( name.Substring( start, i - start ), System.Globalization.NumberStyles.HexNumber ) );

						if ( ++i >= nLength )
							break;
					}

				} while ( i < nLength );

			return sb.ToString();
		}

#endregion

#region /* Constructors  */

		// Construct a propty bound by name
		public MapiNamedPropertyAttribute( Guid nameSpace, string name, ushort propType )
		{
			fNamespace = nameSpace;
			fName = name;
			fId = 0;
			fPropType = propType;
		}

		// Construct a propty bound by ID number
 		public MapiNamedPropertyAttribute( Guid nameSpace, uint id, ushort propType )
		{
			fNamespace = nameSpace;
			fName = null;
			fId = id;
			fPropType = propType;
		}

#endregion
	
#region /* Properties */

		/// <summary>
		/// The binding is by id exactly when no name is set. The Id and Name setters clear the
		/// other field, so setting Name to null turns this into an id binding with id 0.
		/// </summary>
		public bool IsId
		{
			[return: MarshalAs( UnmanagedType.U1 )]
			get { return fName == null; }
		}
		public bool IsName
		{
			[return: MarshalAs( UnmanagedType.U1 )]
			get { return fName != null; }
		}

		public Guid Namespace
		{
			get { return fNamespace; }
			set { fNamespace = value; }
		}
		public uint Id
		{
			get { return fId; }
			set
			{
				fName = null;
				fId = value; 
			}
		}
		public string Name
		{
			get { return fName; }
			set
			{
				fId = 0;
				fName = value;
			}
		}
		public ushort PropType
		{
			get { return fPropType; }
			set { fPropType = value; }
		}

#endregion

#region /* Public Methods */

		public override string ToString()
		{
			// The id form prints the id as eight hex digits, and the name form prints the escaped
			// name. Both forms end with the type text from MapiFields.
			if ( fName == null)
				return String.Format( "id.{0:D}.{1:X8}.{2}", fNamespace, fId, MapiFields.StringFromPropType( fPropType ) );
			else
				return String.Format( "string.{0:D}.{1}.{2}", fNamespace, EncodeName( fName ), MapiFields.StringFromPropType( fPropType ) );
		}

		public override int GetHashCode()
		{
			// PropType is left out of the hash, as it is out of Equals, so bindings that differ
			// only in type compare equal.
			if ( fName == null )
				return fNamespace.GetHashCode() ^ unchecked( (int)fId );
			else
				return fName.GetHashCode() ^ fNamespace.GetHashCode();
		}

		[return: MarshalAs( UnmanagedType.U1 )]
		public override bool Equals( object obj )
		{
			MapiNamedPropertyAttribute that = obj as MapiNamedPropertyAttribute; 
				
			if ( that == null )
				return false;

			if ( this.fNamespace != that.fNamespace )
				return false;

			// An id binding equals only another id binding with the same id. Name bindings compare
			// their names case-sensitively.
			if ( fName == null )
				return ( that.fName == null && this.fId == that.fId );
			else
				return that.fName != null && this.fName.Equals( that.fName );
		}


#endregion
	}
}
