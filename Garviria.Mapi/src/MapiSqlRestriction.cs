using Garviria.Data;

namespace Garviria.Mapi
{
	/// <summary>
	/// A bridge that many native objects can cast to <code>SRestriction</code>.
	/// </summary>
	internal class MapiSqlRestriction
	{
		public _SRestriction r;
	}
}
