using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Runtime.InteropServices;
using Garviria.Data;

namespace Garviria.Mapi
{
	internal partial class FieldMap
	{
		/// <summary>
		/// Maps the named properties of a tag array (ids from 0x8000) to their fields, asking the
		/// object for their names. Static tags need no map: PropTagToFieldId resolves them.
		/// </summary>
		private unsafe void Construct(_SPropTagArray* pSPropTagArray, IMAPIProp pIMAPIProp, uint ulUnicodeFlag)
		{
			m_ulUnicodeFlag = ulUnicodeFlag;

			ArrayList namedTags = new ArrayList();
			uint* pTags = &pSPropTagArray->aulPropTag;
			for (uint i = 0; i < pSPropTagArray->cValues; i++)
			{
				if ((pTags[i] & 0x80000000) != 0)
					namedTags.Add(pTags[i]);
			}
			if (namedTags.Count == 0 || pIMAPIProp == null)
				return;

			uint[] tags = (uint[])namedTags.ToArray(typeof(uint));
			MAPINAMEID[] names;
			MapiObject.CheckResult(pIMAPIProp.GetNamesFromIDs(tags, out names), "IMAPIProp::GetNamesFromIDs");

			for (int i = 0; i < tags.Length; i++)
			{
				if (names[i] == null)
					continue;

				ushort propType = (ushort)(tags[i] & 0xFFFF);
				if (propType == PT_STRING8)
					propType = (ushort)PT_UNICODE;
				else if (propType == PT_MV_STRING8)
					propType = (ushort)PT_MV_UNICODE;

				MapiNamedPropertyAttribute namedProperty = names[i].ulKind == MAPINAMEID.MNID_ID
					? new MapiNamedPropertyAttribute(names[i].lpguid, (uint)names[i].lID, propType)
					: new MapiNamedPropertyAttribute(names[i].lpguid, names[i].lpwstrName, propType);

				FieldId fieldId = MapiFields.FieldIdFromNamedProperty(namedProperty);
				if (fieldId != null)
					AddMapping(fieldId, tags[i]);
			}
		}

		/// <summary>
		/// Gives each field of the column map its tag; named properties get their ids from the
		/// object, which creates ids for names it has not seen.
		/// </summary>
		private unsafe void Construct(ColumnMap pColumnMap, IMAPIProp pIMAPIProp, uint ulUnicodeFlag)
		{
			m_ulUnicodeFlag = ulUnicodeFlag;

			ArrayList namedFields = new ArrayList();
			ArrayList names = new ArrayList();

			foreach (FieldId fieldId in pColumnMap)
			{
				MapiPropertyAttribute staticProperty = FindAttribute(fieldId, typeof(MapiPropertyAttribute)) as MapiPropertyAttribute;
				if (staticProperty != null)
				{
					AddMapping(fieldId, staticProperty.PropTag);
					continue;
				}

				MapiNamedPropertyAttribute namedProperty = FindAttribute(fieldId, typeof(MapiNamedPropertyAttribute)) as MapiNamedPropertyAttribute;
				if (namedProperty == null)
					continue;

				MAPINAMEID name = new MAPINAMEID();
				name.lpguid = namedProperty.Namespace;
				if (namedProperty.IsId)
				{
					name.ulKind = MAPINAMEID.MNID_ID;
					name.lID = (int)namedProperty.Id;
				}
				else
				{
					name.ulKind = MAPINAMEID.MNID_STRING;
					name.lpwstrName = namedProperty.Name;
				}
				namedFields.Add(fieldId);
				names.Add(name);
			}

			if (names.Count == 0)
				return;
			if (pIMAPIProp == null)
				throw new MapiException("Named properties need an object to resolve them.", 0x80070057);

			uint[] tags;
			MapiObject.CheckResult(pIMAPIProp.GetIDsFromNames((MAPINAMEID[])names.ToArray(typeof(MAPINAMEID)), MapiConst.MAPI_CREATE, out tags), "IMAPIProp::GetIDsFromNames");

			for (int i = 0; i < tags.Length; i++)
			{
				if ((tags[i] & 0xFFFF) == MapiConst.PT_ERROR)
					continue;

				FieldId fieldId = (FieldId)namedFields[i];
				MapiNamedPropertyAttribute namedProperty = (MapiNamedPropertyAttribute)FindAttribute(fieldId, typeof(MapiNamedPropertyAttribute));
				AddMapping(fieldId, (tags[i] & 0xFFFF0000) | namedProperty.PropType);
			}
		}

		internal static Attribute FindAttribute(FieldId fieldId, Type attributeType)
		{
			foreach (Attribute attribute in fieldId.Attributes)
			{
				if (attributeType.IsInstanceOfType(attribute))
					return attribute;
			}
			return null;
		}

		private void AddMapping(FieldId fieldId, uint propTag)
		{
			if (m_pFieldIdToPropTagMap == null)
				m_pFieldIdToPropTagMap = new HybridDictionary();
			m_pFieldIdToPropTagMap[fieldId] = propTag;

			if ((propTag & 0x80000000) != 0)
			{
				if (m_pPropTagToFieldIdMap == null)
					m_pPropTagToFieldIdMap = new HybridDictionary();
				m_pPropTagToFieldIdMap[propTag >> 16] = fieldId;
			}
		}

		/// <summary>
		/// The tag a field maps to, 0 for a field that is no MAPI property. Strings go as Unicode
		/// when the object takes it, else as 8-bit strings.
		/// </summary>
		public uint FieldIdToPropTag(FieldId fieldId)
		{
			if (m_pFieldIdToPropTagMap == null || !m_pFieldIdToPropTagMap.Contains(fieldId))
				return 0;

			uint propTag = (uint)m_pFieldIdToPropTagMap[fieldId];
			if ((m_ulUnicodeFlag & MapiConst.MAPI_UNICODE) != 0)
			{
				if ((propTag & 0xFFFF) == PT_STRING8)
					propTag = (propTag & 0xFFFF0000) | PT_UNICODE;
				else if ((propTag & 0xFFFF) == PT_MV_STRING8)
					propTag = (propTag & 0xFFFF0000) | PT_MV_UNICODE;
			}
			else
			{
				if ((propTag & 0xFFFF) == PT_UNICODE)
					propTag = (propTag & 0xFFFF0000) | PT_STRING8;
				else if ((propTag & 0xFFFF) == PT_MV_UNICODE)
					propTag = (propTag & 0xFFFF0000) | PT_MV_STRING8;
			}
			return propTag;
		}

		public unsafe _SPropTagArray* ColumnMapToSPropTagArray(ColumnMap pColumnMap, CMhBuffer* rBuffer)
		{
			_SPropTagArray* pTags = (_SPropTagArray*)rBuffer->Allocate((uint)(4 + 4 * Math.Max(pColumnMap.Count, 1)));
			uint* pTag = &pTags->aulPropTag;
			uint cValues = 0;

			foreach (FieldId fieldId in pColumnMap)
			{
				uint propTag = FieldIdToPropTag(fieldId);
				if (propTag != 0)
					pTag[cValues++] = propTag;
			}
			pTags->cValues = cValues;
			return pTags;
		}

		/// <summary>The row's MAPI fields as a property array in the buffer; returns the count.</summary>
		public unsafe uint RowToSPropValues(Row row, CMhBuffer* rBuffer, _SPropValue** lppProps)
		{
			FieldId[] fieldIds = row.FieldIds;
			_SPropValue* pProps = (_SPropValue*)rBuffer->Allocate((uint)(sizeof(_SPropValue) * Math.Max(fieldIds.Length, 1)));
			uint cValues = 0;

			foreach (FieldId fieldId in fieldIds)
			{
				uint propTag = FieldIdToPropTag(fieldId);
				object value = row[fieldId];
				if (propTag == 0 || value == null)
					continue;
				ObjectToSPropValue(propTag, value, pProps + cValues, rBuffer);
				cValues++;
			}
			*lppProps = pProps;
			return cValues;
		}

		private static DateTime SysTimeToDateTime(long fileTime)
		{
			return DateTime.FromFileTimeUtc(fileTime);
		}

		private static long DateTimeToSysTime(object value)
		{
			DateTime dateTime = (DateTime)value;
			if (dateTime == DateTime.MinValue)
				return 0;
			return dateTime.Kind == DateTimeKind.Local ? dateTime.ToFileTime() : dateTime.ToFileTimeUtc();
		}

		private static unsafe object ScalarToObject(uint propType, byte* p)
		{
			switch (propType)
			{
				case MapiConst.PT_I2: return *(short*)p;
				case MapiConst.PT_LONG: return *(int*)p;
				case MapiConst.PT_R4: return *(float*)p;
				case MapiConst.PT_R8: return *(double*)p;
				case MapiConst.PT_CURRENCY: return decimal.FromOACurrency(*(long*)p);
				case MapiConst.PT_APPTIME: return DateTime.FromOADate(*(double*)p);
				case MapiConst.PT_BOOLEAN: return *(ushort*)p != 0;
				case MapiConst.PT_I8: return *(long*)p;
				case MapiConst.PT_SYSTIME: return SysTimeToDateTime(*(long*)p);
				case MapiConst.PT_CLSID: return *(Guid*)p;
				case MapiConst.PT_STRING8: return Marshal.PtrToStringAnsi((IntPtr)(*(sbyte**)p));
				case MapiConst.PT_UNICODE: return Marshal.PtrToStringUni((IntPtr)(*(char**)p));
				case MapiConst.PT_BINARY:
				{
					_SBinary* bin = (_SBinary*)p;
					byte[] bytes = new byte[bin->cb];
					if (bin->cb != 0)
						Marshal.Copy((IntPtr)bin->lpb, bytes, 0, (int)bin->cb);
					return bytes;
				}
			}
			return null;
		}

		private static unsafe int ScalarSize(uint propType)
		{
			switch (propType)
			{
				case MapiConst.PT_I2: return 2;
				case MapiConst.PT_LONG:
				case MapiConst.PT_R4: return 4;
				case MapiConst.PT_CLSID: return 16;
				case MapiConst.PT_BINARY: return sizeof(_SBinary);
				case MapiConst.PT_STRING8:
				case MapiConst.PT_UNICODE: return sizeof(void*);
			}
			return 8;
		}

		/// <summary>
		/// The value of a property in the CLR type its field has: strings, numbers, DateTime (UTC)
		/// for times, byte[] for binaries, arrays for multi-valued types; null for an error value
		/// (a property the object does not have).
		/// </summary>
		private unsafe object SPropValueToObject(_SPropValue* pProp)
		{
			object value = PropValueToObject(pProp);

			// A binary property read into a Blob field comes as a blob.
			if (value is byte[])
			{
				FieldId fieldId = PropTagToFieldId(pProp->ulPropTag);
				if (fieldId != null && fieldId.FieldType == typeof(Blob))
					return new TempBlob(new MemoryStream((byte[])value));
			}
			return value;
		}

		internal static unsafe object PropValueToObject(_SPropValue* pProp)
		{
			uint propType = pProp->ulPropTag & 0xFFFF;

			if ((propType & MapiConst.MV_FLAG) == 0)
				return ScalarToObject(propType, (byte*)&pProp->Value);

			uint elementType = propType & ~(uint)MapiConst.MV_FLAG;
			Array values = Array.CreateInstance(MapiFields.PropTypeToType(elementType), (int)pProp->Value.MV.cValues);
			int size = ScalarSize(elementType);
			for (int i = 0; i < values.Length; i++)
				values.SetValue(ScalarToObject(elementType, (byte*)pProp->Value.MV.lp + i * size), i);
			return values;
		}

		private static unsafe void ObjectToScalar(uint propType, object value, byte* p, CMhBuffer* rBuffer)
		{
			switch (propType)
			{
				case MapiConst.PT_I2: *(short*)p = Convert.ToInt16(value); break;
				case MapiConst.PT_LONG: *(int*)p = Convert.ToInt32(value); break;
				case MapiConst.PT_R4: *(float*)p = Convert.ToSingle(value); break;
				case MapiConst.PT_R8: *(double*)p = Convert.ToDouble(value); break;
				case MapiConst.PT_CURRENCY: *(long*)p = decimal.ToOACurrency(Convert.ToDecimal(value)); break;
				case MapiConst.PT_APPTIME: *(double*)p = ((DateTime)value).ToOADate(); break;
				case MapiConst.PT_BOOLEAN: *(ushort*)p = (ushort)(Convert.ToBoolean(value) ? 1 : 0); break;
				case MapiConst.PT_I8: *(long*)p = Convert.ToInt64(value); break;
				case MapiConst.PT_SYSTIME: *(long*)p = DateTimeToSysTime(value); break;
				case MapiConst.PT_CLSID: *(Guid*)p = (Guid)value; break;
				case MapiConst.PT_STRING8:
				{
					byte[] bytes = System.Text.Encoding.Default.GetBytes(value.ToString());
					byte* text = (byte*)rBuffer->Allocate((uint)bytes.Length + 1);
					Marshal.Copy(bytes, 0, (IntPtr)text, bytes.Length);
					text[bytes.Length] = 0;
					*(sbyte**)p = (sbyte*)text;
					break;
				}
				case MapiConst.PT_UNICODE:
				{
					string s = value.ToString();
					char* text = (char*)rBuffer->Allocate((uint)(s.Length + 1) * 2);
					for (int i = 0; i < s.Length; i++)
						text[i] = s[i];
					text[s.Length] = '\0';
					*(char**)p = text;
					break;
				}
				case MapiConst.PT_BINARY:
				{
					byte[] bytes = value is Blob ? ReadAll(((Blob)value).Open(BlobAccess.Read, FileShare.Read)) : (byte[])value;
					_SBinary* bin = (_SBinary*)p;
					bin->cb = (uint)bytes.Length;
					bin->lpb = (byte*)rBuffer->Allocate((uint)bytes.Length);
					Marshal.Copy(bytes, 0, (IntPtr)bin->lpb, bytes.Length);
					break;
				}
				default:
					throw new ArgumentException(String.Format("MAPI type 0x{0:X4} cannot be set.", propType));
			}
		}

		private static byte[] ReadAll(Stream stream)
		{
			using (stream)
			{
				MemoryStream copy = new MemoryStream();
				stream.CopyTo(copy);
				return copy.ToArray();
			}
		}

		/// <summary>The reverse of SPropValueToObject, with strings and binaries kept in the buffer.</summary>
		public static unsafe void ObjectToSPropValue(uint propTag, object value, _SPropValue* pProp, CMhBuffer* rBuffer)
		{
			uint propType = propTag & 0xFFFF;

			pProp->ulPropTag = propTag;
			pProp->dwAlignPad = 0;
			if ((propType & MapiConst.MV_FLAG) == 0)
			{
				ObjectToScalar(propType, value, (byte*)&pProp->Value, rBuffer);
				return;
			}

			uint elementType = propType & ~(uint)MapiConst.MV_FLAG;
			Array values = (Array)value;
			int size = ScalarSize(elementType);
			byte* lp = (byte*)rBuffer->Allocate((uint)Math.Max(values.Length * size, 1));
			for (int i = 0; i < values.Length; i++)
				ObjectToScalar(elementType, values.GetValue(i), lp + i * size, rBuffer);
			pProp->Value.MV.cValues = (uint)values.Length;
			pProp->Value.MV.lp = lp;
		}
	}
}
