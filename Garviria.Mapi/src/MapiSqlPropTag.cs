/*
 * Wraps one raw MAPI property tag in a public, mutable field.
 */
using Garviria.Data;

namespace Garviria.Mapi
{
	internal class MapiSqlPropTag
	{
		public uint ulPropTag;

		public MapiSqlPropTag( uint value )
		{
			ulPropTag = value;
		}
	}
}
