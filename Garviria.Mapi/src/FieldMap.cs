/*
 * Translates MAPI property tags to Garviria.Data field ids. Both constructors hand off to a
 * Construct overload, passing either a native tag array or a column map, along with the property
 * object and the Unicode flag. PropTagToFieldId is the one lookup that both converters call for
 * each entry. SPropTagArrayToColumnMap uses it to turn a native tag array into a ColumnMap, and
 * SPropValuesToRow uses it to turn a native value array into a Row.
 */
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using Garviria.Data;

namespace Garviria.Mapi
{
	/// <remarks>
	/// This class is used internally to encapsulate the mapping between Garviria.Data.Field and
	/// MAPI PropTag's.
	/// </remarks>
	internal partial class FieldMap
	{
		private HybridDictionary m_pFieldIdToPropTagMap;
		private HybridDictionary m_pPropTagToFieldIdMap;
		private uint m_ulUnicodeFlag;

		public unsafe FieldMap( _SPropTagArray *pSPropTagArray, IMAPIProp *pIMAPIProp, uint ulUnicodeFlag )
		{
			this.Construct( pSPropTagArray, pIMAPIProp, ulUnicodeFlag );
		}

		public unsafe FieldMap( Garviria.Data.ColumnMap pColumnMap, IMAPIProp *pIMAPIProp, uint ulUnicodeFlag )
		{
			this.Construct( pColumnMap, pIMAPIProp, ulUnicodeFlag );
		}

		public uint UnicodeFlag
		{
			get { return m_ulUnicodeFlag; }
		}

		public FieldId PropTagToFieldId( uint propTag )
		{
			// The low 16 bits of a tag hold its type. ANSI string types are folded into their
			// Unicode forms, so 0x0037001E is looked up as 0x0037001F.
			uint propType = propTag & 0xFFFF;
			if ( propType == 0x001E )		// PT_STRING8 maps to PT_UNICODE.
				propTag = ( propTag & 0xFFFF0000 ) | 0x001F;
			else if ( propType == 0x101E )		// PT_MV_STRING8 maps to PT_MV_UNICODE.
				propTag = ( propTag & 0xFFFF0000 ) | 0x101F;

			// Ids below 0x8000 are resolved statically through MapiFields. Ids with the high bit
			// set are named properties, looked up in the per-object map by the id alone.
			if ( 0 == ( propTag & 0x80000000 ) )
				return MapiFields.FieldIdFromStaticPropTag( propTag );

			if ( m_pPropTagToFieldIdMap == null )
				return (FieldId) null;

			uint propId = propTag >> 16;
			return (FieldId) m_pPropTagToFieldIdMap[ propId ];
		}

		public unsafe ColumnMap SPropTagArrayToColumnMap( _SPropTagArray *pSPropTagArray )
		{
			uint cValues;
			_SPropTagArray *pPropTag;
			FieldId field;
			int i;

			ColumnMap pColumnMap = new ColumnMap();

			// Walk through the PropTagArray and add the corresponding Field to the ColumnMap.

			i = *(int *)( pSPropTagArray );
			// The first 4 bytes hold the tag count, and the 4-byte tags follow. A count of zero or
			// less gives an empty map, and tags with no field are skipped.
			if ( 0 < i )
			{
				pPropTag = (_SPropTagArray *)( (byte *)pSPropTagArray + 4 );
				cValues = (uint) i;
				do
				{
					field = PropTagToFieldId( (uint) *(int *)pPropTag );
					if ( field != null )
						pColumnMap.Add( field );

					pPropTag = (_SPropTagArray *)( (byte *)pPropTag + 4 );
				} while ( --cValues > 0 );
			}
			return pColumnMap;
		}

		public unsafe Garviria.Data.Row SPropValuesToRow( uint cValues, _SPropValue *lpProps, [MarshalAs( UnmanagedType.U1 )] bool isAllFields )
		{
			_SPropValue *pPropValue;
			FieldId field;

			Garviria.Data.Row pRow = new Garviria.Data.Row();
			pRow.HasAllFields = isAllFields;

			// Walk through the SPropValues and add the corresponding field/value to the Row.

			if ( 0 < cValues )
			{
				pPropValue = lpProps;
				do
				{
					// The first 4 bytes of each value struct are its tag, and values whose tag has
					// no field are dropped.
					field = PropTagToFieldId( (uint) *(int *)pPropValue );
					if ( field != null )
						pRow[ field, ValueInstance.Primary ] = SPropValueToObject( pPropValue );

					pPropValue++;
				} while ( --cValues > 0 );
			}
			return pRow;
		}
	}
}
