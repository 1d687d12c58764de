/*
 * Pairs a native buffer pointer with a FieldMap; only code inside this class can construct it.
 */
using Garviria.Data;

namespace Garviria.Mapi
{
	internal partial class MapiSqlTranslator
	{
		private unsafe CMhBuffer *m_rBuffer;
		private FieldMap m_pFieldMap;

		private unsafe MapiSqlTranslator( CMhBuffer *rBuffer, FieldMap pFieldMap )
		{
			m_rBuffer = rBuffer;
			m_pFieldMap = pFieldMap;
		}
	}
}
