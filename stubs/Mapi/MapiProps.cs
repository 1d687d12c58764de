// Stand-in for the MAPI subsystem (part 2): how the stand-in's message store provider keeps property
// values, moves them across the MAPI structures (_SPropValue, _SPropTagArray, _SRowSet) and evaluates
// restrictions (_SRestriction) on them, as the real provider does behind IMAPIProp and IMAPITable.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;

/// <summary>Property tags and constants of the MAPI headers that the stand-in provider uses.</summary>
internal static class MapiTags
{
	public const ushort PT_UNSPECIFIED = 0x0000;
	public const ushort PT_NULL = 0x0001;
	public const ushort PT_I2 = 0x0002;
	public const ushort PT_LONG = 0x0003;
	public const ushort PT_R4 = 0x0004;
	public const ushort PT_DOUBLE = 0x0005;
	public const ushort PT_CURRENCY = 0x0006;
	public const ushort PT_APPTIME = 0x0007;
	public const ushort PT_ERROR = 0x000A;
	public const ushort PT_BOOLEAN = 0x000B;
	public const ushort PT_OBJECT = 0x000D;
	public const ushort PT_I8 = 0x0014;
	public const ushort PT_STRING8 = 0x001E;
	public const ushort PT_UNICODE = 0x001F;
	public const ushort PT_SYSTIME = 0x0040;
	public const ushort PT_CLSID = 0x0048;
	public const ushort PT_BINARY = 0x0102;
	public const ushort MV_FLAG = 0x1000;

	public const uint MAPI_UNICODE = 0x80000000;
	public const uint MAPI_CREATE = 0x00000002;
	public const uint MAPI_MODIFY = 0x00000001;
	public const uint MAPI_ASSOCIATED = 0x00000040;
	public const uint MESSAGE_MOVE = 0x00000001;

	public const uint PR_ENTRYID = 0x0FFF0102;
	public const uint PR_OBJECT_TYPE = 0x0FFE0003;
	public const uint PR_RECORD_KEY = 0x0FF90102;
	public const uint PR_INSTANCE_KEY = 0x0FF60102;
	public const uint PR_STORE_ENTRYID = 0x0FFB0102;
	public const uint PR_PARENT_ENTRYID = 0x0E090102;
	public const uint PR_HASATTACH = 0x0E1B000B;
	public const uint PR_ATTACH_NUM = 0x0E210003;
	public const uint PR_ATTACH_DATA_OBJ = 0x3701000D;
	public const uint PR_ATTACH_METHOD = 0x37050003;
	public const uint PR_DISPLAY_NAME = 0x3001001F;
	public const uint PR_PROVIDER_DISPLAY = 0x3006001F;
	public const uint PR_RESOURCE_FLAGS = 0x30090003;
	public const uint PR_DEFAULT_STORE = 0x3400000B;
	public const uint PR_STORE_SUPPORT_MASK = 0x340D0003;
	public const uint PR_MDB_PROVIDER = 0x34140102;
	public const uint PR_IPM_SUBTREE_ENTRYID = 0x35E00102;
	public const uint PR_IPM_OUTBOX_ENTRYID = 0x35E20102;
	public const uint PR_IPM_WASTEBASKET_ENTRYID = 0x35E30102;
	public const uint PR_IPM_SENTMAIL_ENTRYID = 0x35E40102;
	public const uint PR_FOLDER_TYPE = 0x36010003;
	public const uint PR_CONTENT_COUNT = 0x36020003;
	public const uint PR_SUBFOLDERS = 0x360A000B;
	public const uint PR_CONTAINER_CLASS = 0x3613001F;
	public const uint PR_IPM_APPOINTMENT_ENTRYID = 0x36D00102;
	public const uint PR_IPM_CONTACT_ENTRYID = 0x36D10102;
	public const uint PR_IPM_JOURNAL_ENTRYID = 0x36D20102;
	public const uint PR_IPM_NOTE_ENTRYID = 0x36D30102;
	public const uint PR_IPM_TASK_ENTRYID = 0x36D40102;
	public const uint PR_IPM_DRAFTS_ENTRYID = 0x36D70102;
	public const uint PR_DEFAULT_PROFILE = 0x3D04000B;
	public const uint PR_MESSAGE_CLASS = 0x001A001F;
	public const uint PR_CREATION_TIME = 0x30070040;
	public const uint PR_LAST_MODIFICATION_TIME = 0x30080040;

	public const uint STORE_SUPPORT = 0x00000001 | 0x00000002 | 0x00000004 | 0x00000008 | 0x00000010 | 0x00000020 | 0x00000040 | 0x00000080 | 0x00040000;

	public static ushort Id(uint tag) { return (ushort)(tag >> 16); }
	public static ushort Type(uint tag) { return (ushort)(tag & 0xFFFF); }
	public static uint Tag(ushort id, ushort type) { return ((uint)id << 16) | type; }
}

/// <summary>A stored property value: its type (strings always as PT_UNICODE) and a managed value.</summary>
internal sealed class MapiPropEntry
{
	public ushort Type;
	public object Value;

	public MapiPropEntry(ushort type, object value)
	{
		Type = type;
		Value = value;
	}
}

/// <summary>Anything whose properties can be read by id: stored objects and table rows.</summary>
internal interface IMapiPropSource
{
	MapiPropEntry GetProp(ushort id);
	IEnumerable<KeyValuePair<ushort, MapiPropEntry>> AllProps();
}

/// <summary>Moves property values between the managed form and the MAPI structures.</summary>
internal static unsafe class MapiPropMarshal
{
	public static ushort NormalType(ushort type)
	{
		if (type == MapiTags.PT_STRING8) return MapiTags.PT_UNICODE;
		if (type == (MapiTags.PT_STRING8 | MapiTags.MV_FLAG)) return MapiTags.PT_UNICODE | MapiTags.MV_FLAG;
		return type;
	}

	static int ElementSize(ushort type)
	{
		switch (type & ~MapiTags.MV_FLAG)
		{
			case MapiTags.PT_I2: return 2;
			case MapiTags.PT_LONG: return 4;
			case MapiTags.PT_R4: return 4;
			case MapiTags.PT_CLSID: return 16;
			case MapiTags.PT_BINARY: return sizeof(_SBinary);
			case MapiTags.PT_STRING8:
			case MapiTags.PT_UNICODE: return sizeof(void*);
		}
		return 8;
	}

	/// <summary>Reads one value of a single-valued type at p (a _PV or an array element).</summary>
	static object ReadScalar(ushort type, byte* p)
	{
		switch (type)
		{
			case MapiTags.PT_I2: return *(short*)p;
			case MapiTags.PT_LONG: return *(int*)p;
			case MapiTags.PT_R4: return *(float*)p;
			case MapiTags.PT_DOUBLE: return *(double*)p;
			case MapiTags.PT_APPTIME: return *(double*)p;
			case MapiTags.PT_CURRENCY: return *(long*)p;
			case MapiTags.PT_BOOLEAN: return *(ushort*)p != 0;
			case MapiTags.PT_I8: return *(long*)p;
			case MapiTags.PT_SYSTIME: return *(long*)p;
			case MapiTags.PT_ERROR: return *(int*)p;
			case MapiTags.PT_CLSID: return *(Guid*)p;
			case MapiTags.PT_STRING8: return Marshal.PtrToStringAnsi((IntPtr)(*(sbyte**)p));
			case MapiTags.PT_UNICODE: return Marshal.PtrToStringUni((IntPtr)(*(char**)p));
			case MapiTags.PT_BINARY:
			{
				_SBinary* bin = (_SBinary*)p;
				byte[] bytes = new byte[bin->cb];
				if (bin->cb != 0)
				{
					Marshal.Copy((IntPtr)bin->lpb, bytes, 0, (int)bin->cb);
				}
				return bytes;
			}
		}
		return null;
	}

	static void WriteScalar(ushort type, byte* p, object value, void* root)
	{
		switch (type)
		{
			case MapiTags.PT_I2: *(short*)p = Convert.ToInt16(value); break;
			case MapiTags.PT_LONG: *(int*)p = Convert.ToInt32(value); break;
			case MapiTags.PT_R4: *(float*)p = Convert.ToSingle(value); break;
			case MapiTags.PT_DOUBLE:
			case MapiTags.PT_APPTIME: *(double*)p = Convert.ToDouble(value); break;
			case MapiTags.PT_CURRENCY:
			case MapiTags.PT_I8:
			case MapiTags.PT_SYSTIME: *(long*)p = Convert.ToInt64(value); break;
			case MapiTags.PT_BOOLEAN: *(ushort*)p = (ushort)(Convert.ToBoolean(value) ? 1 : 0); break;
			case MapiTags.PT_ERROR: *(int*)p = Convert.ToInt32(value); break;
			case MapiTags.PT_CLSID: *(Guid*)p = (Guid)value; break;
			case MapiTags.PT_STRING8:
			{
				byte[] bytes = Encoding.Default.GetBytes((string)value);
				byte* text = (byte*)More((uint)bytes.Length + 1, root);
				Marshal.Copy(bytes, 0, (IntPtr)text, bytes.Length);
				*(sbyte**)p = (sbyte*)text;
				break;
			}
			case MapiTags.PT_UNICODE:
			{
				string s = (string)value;
				char* text = (char*)More((uint)(s.Length + 1) * 2, root);
				for (int i = 0; i < s.Length; i++) text[i] = s[i];
				*(char**)p = text;
				break;
			}
			case MapiTags.PT_BINARY:
			{
				byte[] bytes = (byte[])value;
				_SBinary* bin = (_SBinary*)p;
				bin->cb = (uint)bytes.Length;
				bin->lpb = (byte*)More((uint)bytes.Length, root);
				Marshal.Copy(bytes, 0, (IntPtr)bin->lpb, bytes.Length);
				break;
			}
		}
	}

	public static void* More(uint cb, void* root)
	{
		void* p;
		Mapi32.MAPIAllocateMore(cb, root, &p);
		return p;
	}

	/// <summary>Reads a property value into its stored form (strings become PT_UNICODE).</summary>
	public static MapiPropEntry FromNative(_SPropValue* pv)
	{
		ushort type = MapiTags.Type(pv->ulPropTag);
		byte* value = (byte*)&pv->Value;
		if ((type & MapiTags.MV_FLAG) != 0)
		{
			ushort element = (ushort)(type & ~MapiTags.MV_FLAG);
			ArrayList values = new ArrayList();
			int size = ElementSize(type);
			for (uint i = 0; i < pv->Value.MV.cValues; i++)
			{
				values.Add(ReadScalar(element, (byte*)pv->Value.MV.lp + i * size));
			}
			Type elementType = values.Count > 0 ? values[0].GetType() : typeof(object);
			return new MapiPropEntry(NormalType(type), values.ToArray(elementType));
		}
		return new MapiPropEntry(NormalType(type), ReadScalar(type, value));
	}

	/// <summary>
	/// Writes a stored value as the requested tag's type. A string property can be read as either
	/// string type; any other mismatch gives MAPI_E_UNEXPECTED_TYPE.
	/// </summary>
	public static void ToNative(_SPropValue* pv, uint tag, MapiPropEntry entry, void* root)
	{
		ushort type = MapiTags.Type(tag);
		if (entry == null)
		{
			pv->ulPropTag = MapiTags.Tag(MapiTags.Id(tag), MapiTags.PT_ERROR);
			pv->Value.err = Mapi32.MAPI_E_NOT_FOUND;
			return;
		}
		if (type == MapiTags.PT_UNSPECIFIED)
		{
			type = entry.Type;
		}
		if (NormalType(type) != entry.Type)
		{
			pv->ulPropTag = MapiTags.Tag(MapiTags.Id(tag), MapiTags.PT_ERROR);
			pv->Value.err = Mapi32.MAPI_E_UNEXPECTED_TYPE;
			return;
		}
		pv->ulPropTag = MapiTags.Tag(MapiTags.Id(tag), type);
		if ((type & MapiTags.MV_FLAG) != 0)
		{
			Array values = (Array)entry.Value;
			int size = ElementSize(type);
			byte* lp = (byte*)More((uint)(values.Length * size), root);
			for (int i = 0; i < values.Length; i++)
			{
				WriteScalar((ushort)(type & ~MapiTags.MV_FLAG), lp + i * size, values.GetValue(i), root);
			}
			pv->Value.MV.cValues = (uint)values.Length;
			pv->Value.MV.lp = lp;
			return;
		}
		WriteScalar(type, (byte*)&pv->Value, entry.Value, root);
	}

	public static uint[] TagsFromNative(_SPropTagArray* tags)
	{
		uint[] result = new uint[tags->cValues];
		uint* p = &tags->aulPropTag;
		for (int i = 0; i < result.Length; i++) result[i] = p[i];
		return result;
	}

	public static _SPropTagArray* TagsToNative(IList<uint> tags)
	{
		void* root;
		Mapi32.MAPIAllocateBuffer((uint)(4 + 4 * Math.Max(tags.Count, 1)), &root);
		_SPropTagArray* array = (_SPropTagArray*)root;
		array->cValues = (uint)tags.Count;
		uint* p = &array->aulPropTag;
		for (int i = 0; i < tags.Count; i++) p[i] = tags[i];
		return array;
	}

	/// <summary>Builds the property array that GetProps hands out, in one MAPI buffer.</summary>
	public static _SPropValue* PropsToNative(IMapiPropSource source, IList<uint> tags, uint ulFlags)
	{
		void* root;
		Mapi32.MAPIAllocateBuffer((uint)(sizeof(_SPropValue) * Math.Max(tags.Count, 1)), &root);
		_SPropValue* props = (_SPropValue*)root;
		for (int i = 0; i < tags.Count; i++)
		{
			uint tag = tags[i];
			MapiPropEntry entry = source.GetProp(MapiTags.Id(tag));
			if (entry != null && MapiTags.Type(tag) == MapiTags.PT_UNSPECIFIED && entry.Type == MapiTags.PT_UNICODE
				&& (ulFlags & MapiTags.MAPI_UNICODE) == 0)
			{
				tag = MapiTags.Tag(MapiTags.Id(tag), MapiTags.PT_STRING8);
			}
			ToNative(props + i, tag, entry, root);
		}
		return props;
	}

	/// <summary>The tags of every property of a source, strings typed by the unicode flag.</summary>
	public static List<uint> AllTags(IMapiPropSource source, uint ulFlags)
	{
		List<uint> tags = new List<uint>();
		foreach (KeyValuePair<ushort, MapiPropEntry> prop in source.AllProps())
		{
			ushort type = prop.Value.Type;
			if ((ulFlags & MapiTags.MAPI_UNICODE) == 0)
			{
				if (type == MapiTags.PT_UNICODE) type = MapiTags.PT_STRING8;
				if (type == (MapiTags.PT_UNICODE | MapiTags.MV_FLAG)) type = MapiTags.PT_STRING8 | MapiTags.MV_FLAG;
			}
			tags.Add(MapiTags.Tag(prop.Key, type));
		}
		tags.Sort();
		return tags;
	}

	public static _SRowSet* RowsToNative(IList<IMapiPropSource> rows, IList<uint> columns, uint ulFlags)
	{
		void* root;
		Mapi32.MAPIAllocateBuffer((uint)(8 + sizeof(_SRow) * Math.Max(rows.Count, 1)), &root);
		_SRowSet* set = (_SRowSet*)root;
		set->cRows = (uint)rows.Count;
		_SRow* row = &set->aRow;
		for (int r = 0; r < rows.Count; r++, row++)
		{
			// Each row's values are a buffer of their own, as the caller frees them row by row.
			row->cValues = (uint)columns.Count;
			row->lpProps = PropsToNative(rows[r], columns, ulFlags);
		}
		return set;
	}

	public static void FreeRows(_SRowSet* rows)
	{
		_SRow* row = &rows->aRow;
		for (uint r = 0; r < rows->cRows; r++, row++)
		{
			Mapi32.MAPIFreeBuffer(row->lpProps);
		}
		Mapi32.MAPIFreeBuffer(rows);
	}

	//
	// Persistence: one text form per stored value
	//

	public static string ToText(ushort type, object value)
	{
		if ((type & MapiTags.MV_FLAG) != 0)
		{
			throw new ArgumentException("multi-valued");
		}
		switch (type)
		{
			case MapiTags.PT_BINARY: return Convert.ToBase64String((byte[])value);
			case MapiTags.PT_CLSID: return ((Guid)value).ToString("D");
			case MapiTags.PT_R4: return ((float)value).ToString("R", CultureInfo.InvariantCulture);
			case MapiTags.PT_DOUBLE:
			case MapiTags.PT_APPTIME: return ((double)value).ToString("R", CultureInfo.InvariantCulture);
		}
		return Convert.ToString(value, CultureInfo.InvariantCulture);
	}

	public static object FromText(ushort type, string text)
	{
		switch (type)
		{
			case MapiTags.PT_I2: return short.Parse(text, CultureInfo.InvariantCulture);
			case MapiTags.PT_LONG:
			case MapiTags.PT_ERROR: return int.Parse(text, CultureInfo.InvariantCulture);
			case MapiTags.PT_R4: return float.Parse(text, CultureInfo.InvariantCulture);
			case MapiTags.PT_DOUBLE:
			case MapiTags.PT_APPTIME: return double.Parse(text, CultureInfo.InvariantCulture);
			case MapiTags.PT_CURRENCY:
			case MapiTags.PT_I8:
			case MapiTags.PT_SYSTIME: return long.Parse(text, CultureInfo.InvariantCulture);
			case MapiTags.PT_BOOLEAN: return bool.Parse(text);
			case MapiTags.PT_CLSID: return new Guid(text);
			case MapiTags.PT_BINARY: return Convert.FromBase64String(text);
		}
		return text;
	}
}

//
// Restrictions: copied out of the caller's _SRestriction at Restrict time, then evaluated per row
//

internal abstract class MapiRestriction
{
	public const uint RES_AND = 0, RES_OR = 1, RES_NOT = 2, RES_CONTENT = 3, RES_PROPERTY = 4,
		RES_COMPAREPROPS = 5, RES_BITMASK = 6, RES_EXIST = 8;
	public const uint RELOP_LT = 0, RELOP_LE = 1, RELOP_GT = 2, RELOP_GE = 3, RELOP_EQ = 4, RELOP_NE = 5, RELOP_RE = 6;
	public const uint FL_FULLSTRING = 0, FL_SUBSTRING = 1, FL_PREFIXED = 2, FL_IGNORECASE = 0x10000;
	public const uint BMR_EQZ = 0, BMR_NEZ = 1;

	public abstract bool Matches(IMapiPropSource row);

	public static unsafe MapiRestriction FromNative(_SRestriction* r)
	{
		switch (r->rt)
		{
			case RES_AND:
			case RES_OR:
			{
				List<MapiRestriction> parts = new List<MapiRestriction>();
				for (uint i = 0; i < r->res.resAnd.cRes; i++)
				{
					parts.Add(FromNative(r->res.resAnd.lpRes + i));
				}
				return new Combined(r->rt == RES_AND, parts);
			}
			case RES_NOT:
				return new Not(FromNative(r->res.resNot.lpRes));
			case RES_CONTENT:
				return new Content(r->res.resContent.ulFuzzyLevel, r->res.resContent.ulPropTag,
					MapiPropMarshal.FromNative(r->res.resContent.lpProp));
			case RES_PROPERTY:
				return new Property(r->res.resProperty.relop, r->res.resProperty.ulPropTag,
					MapiPropMarshal.FromNative(r->res.resProperty.lpProp));
			case RES_COMPAREPROPS:
				return new CompareProps(r->res.resCompareProps.relop, r->res.resCompareProps.ulPropTag1, r->res.resCompareProps.ulPropTag2);
			case RES_BITMASK:
				return new BitMask(r->res.resBitMask.relBMR, r->res.resBitMask.ulPropTag, r->res.resBitMask.ulMask);
			case RES_EXIST:
				return new Exist(r->res.resExist.ulPropTag);
		}
		throw new MapiStandInException(Mapi32.MAPI_E_TOO_COMPLEX);
	}

	/// <summary>Orders two stored values of one type; strings ignore case, as a store's collation does.</summary>
	public static int Compare(object a, object b)
	{
		if (a is string || b is string)
		{
			return string.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture),
				StringComparison.CurrentCultureIgnoreCase);
		}
		if (a is byte[] && b is byte[])
		{
			byte[] x = (byte[])a, y = (byte[])b;
			for (int i = 0; i < Math.Min(x.Length, y.Length); i++)
			{
				if (x[i] != y[i]) return x[i].CompareTo(y[i]);
			}
			return x.Length.CompareTo(y.Length);
		}
		if (a is Guid && b is Guid)
		{
			return ((Guid)a).CompareTo((Guid)b);
		}
		if (a is bool || b is bool)
		{
			return Convert.ToBoolean(a).CompareTo(Convert.ToBoolean(b));
		}
		return Convert.ToDecimal(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDecimal(b, CultureInfo.InvariantCulture));
	}

	static bool Relate(uint relop, int order)
	{
		switch (relop)
		{
			case RELOP_LT: return order < 0;
			case RELOP_LE: return order <= 0;
			case RELOP_GT: return order > 0;
			case RELOP_GE: return order >= 0;
			case RELOP_EQ: return order == 0;
			case RELOP_NE: return order != 0;
		}
		throw new MapiStandInException(Mapi32.MAPI_E_TOO_COMPLEX);
	}

	/// <summary>The row's values for a tag: one for a single value, each element of a multi-valued one.</summary>
	static IEnumerable Values(IMapiPropSource row, uint tag)
	{
		MapiPropEntry entry = row.GetProp(MapiTags.Id(tag));
		if (entry == null || entry.Value == null)
		{
			return new object[0];
		}
		if ((entry.Type & MapiTags.MV_FLAG) != 0)
		{
			return (Array)entry.Value;
		}
		return new object[] { entry.Value };
	}

	sealed class Combined : MapiRestriction
	{
		bool fAnd;
		List<MapiRestriction> fParts;
		public Combined(bool isAnd, List<MapiRestriction> parts) { fAnd = isAnd; fParts = parts; }
		public override bool Matches(IMapiPropSource row)
		{
			foreach (MapiRestriction part in fParts)
			{
				if (part.Matches(row) != fAnd) return !fAnd;
			}
			return fAnd;
		}
	}

	sealed class Not : MapiRestriction
	{
		MapiRestriction fInner;
		public Not(MapiRestriction inner) { fInner = inner; }
		public override bool Matches(IMapiPropSource row) { return !fInner.Matches(row); }
	}

	sealed class Content : MapiRestriction
	{
		uint fFuzzy; uint fTag; MapiPropEntry fValue;
		public Content(uint fuzzy, uint tag, MapiPropEntry value) { fFuzzy = fuzzy; fTag = tag; fValue = value; }
		public override bool Matches(IMapiPropSource row)
		{
			StringComparison comparison = (fFuzzy & FL_IGNORECASE) != 0 ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
			foreach (object value in Values(row, fTag))
			{
				string text = value as string;
				string pattern = fValue.Value as string;
				if (text == null || pattern == null) continue;
				switch (fFuzzy & 0xFFFF)
				{
					case FL_SUBSTRING: if (text.IndexOf(pattern, comparison) >= 0) return true; break;
					case FL_PREFIXED: if (text.StartsWith(pattern, comparison)) return true; break;
					default: if (string.Equals(text, pattern, comparison)) return true; break;
				}
			}
			return false;
		}
	}

	sealed class Property : MapiRestriction
	{
		uint fRelop; uint fTag; MapiPropEntry fValue;
		public Property(uint relop, uint tag, MapiPropEntry value) { fRelop = relop; fTag = tag; fValue = value; }
		public override bool Matches(IMapiPropSource row)
		{
			// A row without the property matches no comparison.
			foreach (object value in Values(row, fTag))
			{
				if (Relate(fRelop, Compare(value, fValue.Value))) return true;
			}
			return false;
		}
	}

	sealed class CompareProps : MapiRestriction
	{
		uint fRelop; uint fTag1; uint fTag2;
		public CompareProps(uint relop, uint tag1, uint tag2) { fRelop = relop; fTag1 = tag1; fTag2 = tag2; }
		public override bool Matches(IMapiPropSource row)
		{
			MapiPropEntry a = row.GetProp(MapiTags.Id(fTag1)), b = row.GetProp(MapiTags.Id(fTag2));
			return a != null && b != null && Relate(fRelop, Compare(a.Value, b.Value));
		}
	}

	sealed class BitMask : MapiRestriction
	{
		uint fRel; uint fTag; uint fMask;
		public BitMask(uint rel, uint tag, uint mask) { fRel = rel; fTag = tag; fMask = mask; }
		public override bool Matches(IMapiPropSource row)
		{
			MapiPropEntry entry = row.GetProp(MapiTags.Id(fTag));
			if (entry == null) return false;
			bool zero = (Convert.ToUInt32(unchecked((uint)Convert.ToInt64(entry.Value))) & fMask) == 0;
			return fRel == BMR_EQZ ? zero : !zero;
		}
	}

	sealed class Exist : MapiRestriction
	{
		uint fTag;
		public Exist(uint tag) { fTag = tag; }
		public override bool Matches(IMapiPropSource row) { return row.GetProp(MapiTags.Id(fTag)) != null; }
	}
}

/// <summary>Carries an HRESULT out of the provider's code to the interface method that returns it.</summary>
internal class MapiStandInException : Exception
{
	public int HResult2;
	public MapiStandInException(int hr) : base(string.Format("MAPI stand-in error 0x{0:X8}", hr)) { HResult2 = hr; }
}
