/*
 * MapiSqlPropTag wraps a single property tag in a class. MapiSqlTranslator pairs a native
 * CMhBuffer pointer with a FieldMap, and its constructor is private, so only the class itself can
 * create one.
 */
using System.Xml.XPath;
using Garviria.ComWrapper;
using Garviria.Data;

namespace Garviria.Mapi
{
    //
    // MapiSqlPropTag
    //

    internal class MapiSqlPropTag
    {
        public MapiSqlPropTag(uint value)
        {
            ulPropTag = value;
        }

        public uint ulPropTag;
    }

    //
    // MapiSqlTranslator
    //

    internal class MapiSqlTranslator
    {
        unsafe CMhBuffer* m_rBuffer;
        FieldMap m_pFieldMap;

        unsafe MapiSqlTranslator(CMhBuffer* rBuffer, FieldMap pFieldMap)
        {
            m_rBuffer = rBuffer;
            m_pFieldMap = pFieldMap;
        }
    }
}
