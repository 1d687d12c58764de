/*
 * Maps MAPI property tags to FieldId values and uses that mapping to turn native tag arrays into
 * ColumnMap lists and native property value arrays into Row objects. Narrow string types are
 * rewritten to their Unicode forms before lookup, so both forms of a tag reach the same field.
 * Tags with the high bit set are named properties, looked up in this instance's dictionary by
 * their upper 16 bits. All other tags go to the static lookup in MapiFields. A tag that maps to no
 * field is skipped rather than reported.
 */
using System.Collections.Specialized;
using Garviria.Data;

namespace Garviria.Mapi
{
    internal partial class FieldMap
    {
        private const uint PT_STRING8 = 0x001E;
        private const uint PT_UNICODE = 0x001F;
        private const uint PT_MV_STRING8 = 0x101E;
        private const uint PT_MV_UNICODE = 0x101F;

        /// <summary>
        /// Filled by Construct; PropTagToFieldId reads only the tag-to-field direction.
        /// </summary>
        HybridDictionary m_pFieldIdToPropTagMap;
        HybridDictionary m_pPropTagToFieldIdMap;

        uint m_ulUnicodeFlag;

        unsafe public FieldMap(_SPropTagArray* pSPropTagArray, IMAPIProp pIMAPIProp, uint ulUnicodeFlag)
        {
            Construct(pSPropTagArray, pIMAPIProp, ulUnicodeFlag);
        }

        unsafe public FieldMap(Garviria.Data.ColumnMap pColumnMap, IMAPIProp pIMAPIProp, uint ulUnicodeFlag)
        {
            Construct(pColumnMap, pIMAPIProp, ulUnicodeFlag);
        }

        public uint UnicodeFlag
        {
            get
            {
                return m_ulUnicodeFlag;
            }
        }

        public FieldId PropTagToFieldId(uint propTag)
        {
            // The low 16 bits hold the property type. For example, 0x0037001E has type 0x001E and
            // is rewritten to 0x0037001F.
            uint propType = (propTag & 0xFFFF);

            if (propType == PT_STRING8)
            {
                propTag = ((propTag & 0xFFFF0000) | PT_UNICODE);
            }
            else if (propType == PT_MV_STRING8)
            {
                propTag = ((propTag & 0xFFFF0000) | PT_MV_UNICODE);
            }

            // A set high bit marks a named property. For example, 0x8005001F is looked up under
            // the key 0x8005, and a missing key gives null.
            if ((propTag & 0x80000000) != 0)
            {
                // With no named-property map, named tags give null, and both converters below then
                // drop them.
                if (m_pPropTagToFieldIdMap == null)
                {
                    return null;
                }

                uint id = (propTag >> 16);
                return (FieldId)m_pPropTagToFieldIdMap[id];
            }

            return MapiFields.FieldIdFromStaticPropTag(propTag);
        }

        unsafe public ColumnMap SPropTagArrayToColumnMap(_SPropTagArray* pSPropTagArray)
        {
            ColumnMap pColumnMap = new ColumnMap();
            int cValues;
            uint* pValues;

            cValues = (int)pSPropTagArray->cValues;

            // The do-while runs its body once before testing, so this guard is what keeps a zero
            // count safe; it yields an empty ColumnMap.
            if (0 < cValues)
            {
                // The tag values start after the 4-byte count at the head of the struct, and each
                // one is a 4-byte uint.
                pValues = (uint*)((byte*)pSPropTagArray + 4);

                do
                {
                    FieldId fieldId = PropTagToFieldId(*pValues);

                    if (fieldId != null)
                    {
                        pColumnMap.Add(fieldId);
                    }

                    pValues = (uint*)((byte*)pValues + 4);
                    cValues--;
                }
                while (0 < cValues);
            }

            return pColumnMap;
        }

        /// <summary>
        /// Walks a contiguous native array of cValues property values and stores each one that maps
        /// to a field; isAllFields is only recorded on the row.
        /// </summary>
        unsafe public Row SPropValuesToRow(uint cValues, _SPropValue* lpProps, bool isAllFields)
        {
            Row row = new Row();

            row.HasAllFields = isAllFields;

            if (0 < cValues)
            {
                _SPropValue* pProps;

                pProps = lpProps;

                do
                {
                    FieldId fieldId = PropTagToFieldId(pProps->ulPropTag);

                    if (fieldId != null)
                    {
                        row[fieldId, ValueInstance.Current] = SPropValueToObject(pProps);
                    }

                    // Steps by the full struct size, so lpProps must point at cValues consecutive
                    // entries.
                    pProps = (_SPropValue*)((byte*)pProps + sizeof(_SPropValue));
                    cValues--;
                }
                while (0 < cValues);
            }

            return row;
        }
    }
}
