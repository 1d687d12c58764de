using System;
using System.IO;

using Garviria.Data;

/// <summary>
/// The page file's form of a stored value: its variant type and value. The variant types that
/// Module.VariantType knows keep their numbers; the engine's own kinds of value use numbers above
/// 0x2000.
/// </summary>
internal class tagVARIANT
{
	public uint vt;
	public object m_pValue;
}

internal class CWxVariant : tagVARIANT
{
	public const uint VT_NULL = 1;
	public const uint VT_DATE = 7;
	public const uint VT_DECIMAL = 14;
	public const uint VT_BLOB = 0x2001;
	public const uint VT_ZIPPEDBLOB = 0x2002;
	public const uint VT_ITEM = 0x2003;
	public const uint VT_LINKS = 0x2004;
	public const uint VT_DOTTEDTYPE = 0x2005;
	public const uint VT_TIMESPAN = 0x2006;
	public const uint VT_ENUM = 0x2007;
	public const uint VT_PERSISTED = 0x2008;

	public CWxVariant(uint unType, object pValue)
	{
		vt = unType;
		m_pValue = pValue;
	}

	/// <summary>
	/// The variant type a value is stored as; throws for a type the page file cannot hold.
	/// </summary>
	public static uint TypeOf(object pValue)
	{
		if (pValue == null || pValue is DBNull) return VT_NULL;
		if (pValue is short) return 2;
		if (pValue is int) return 3;
		if (pValue is float) return 4;
		if (pValue is double) return 5;
		if (pValue is DateTime) return VT_DATE;
		if (pValue is string) return 8;
		if (pValue is bool) return 11;
		if (pValue is decimal) return VT_DECIMAL;
		if (pValue is sbyte) return 16;
		if (pValue is byte) return 17;
		if (pValue is ushort) return 18;
		if (pValue is uint) return 19;
		if (pValue is long) return 20;
		if (pValue is ulong) return 21;
		if (pValue is Guid) return 72;
		if (pValue is byte[]) return 4095;
		if (pValue is CSpitfireSharedStream) return ((CSpitfireSharedStream)pValue).m_bZipped ? VT_ZIPPEDBLOB : VT_BLOB;
		if (pValue is CItemRef) return VT_ITEM;
		if (pValue is CLinkData[]) return VT_LINKS;
		if (pValue is Garviria.PlugIn.DottedType) return VT_DOTTEDTYPE;
		if (pValue is TimeSpan) return VT_TIMESPAN;
		if (pValue is Enum) return VT_ENUM;
		if (pValue is IPersist) return VT_PERSISTED;
		throw new ApplicationException(string.Format("Values of type {0} cannot be stored in a Spitfire file!", pValue.GetType()));
	}

	public static void Write(BinaryWriter pWriter, object pValue)
	{
		uint unType = TypeOf(pValue);
		pWriter.Write(unType);
		switch (unType)
		{
		case VT_NULL: break;
		case 2: pWriter.Write((short)pValue); break;
		case 3: pWriter.Write((int)pValue); break;
		case 4: pWriter.Write((float)pValue); break;
		case 5: pWriter.Write((double)pValue); break;
		case VT_DATE: pWriter.Write(((DateTime)pValue).ToBinary()); break;
		case 8: pWriter.Write((string)pValue); break;
		case 11: pWriter.Write((bool)pValue); break;
		case VT_DECIMAL: pWriter.Write((decimal)pValue); break;
		case 16: pWriter.Write((sbyte)pValue); break;
		case 17: pWriter.Write((byte)pValue); break;
		case 18: pWriter.Write((ushort)pValue); break;
		case 19: pWriter.Write((uint)pValue); break;
		case 20: pWriter.Write((long)pValue); break;
		case 21: pWriter.Write((ulong)pValue); break;
		case 72: pWriter.Write(((Guid)pValue).ToByteArray()); break;
		case 4095: WriteBytes(pWriter, (byte[])pValue); break;
		case VT_BLOB:
		case VT_ZIPPEDBLOB: WriteBytes(pWriter, ((CSpitfireSharedStream)pValue).m_abyData); break;
		case VT_ITEM:
			pWriter.Write(((CItemRef)pValue).m_unItem);
			pWriter.Write(((CItemRef)pValue).m_guidItem.ToByteArray());
			break;
		case VT_LINKS:
			CLinkData[] aLinks = (CLinkData[])pValue;
			pWriter.Write(aLinks.Length);
			foreach (CLinkData pLink in aLinks)
			{
				pWriter.Write(pLink.m_nType);
				Write(pWriter, pLink.m_pTag);
				Write(pWriter, pLink.m_pSortKey);
				pWriter.Write(pLink.m_unItem);
				pWriter.Write(pLink.m_guidItem.ToByteArray());
			}
			break;
		case VT_DOTTEDTYPE: pWriter.Write(pValue.ToString()); break;
		case VT_TIMESPAN: pWriter.Write(((TimeSpan)pValue).Ticks); break;
		case VT_ENUM:
			pWriter.Write(pValue.GetType().AssemblyQualifiedName);
			pWriter.Write(Convert.ToInt64(pValue));
			break;
		case VT_PERSISTED:
			pWriter.Write(pValue.GetType().AssemblyQualifiedName);
			WriteBytes(pWriter, ((IPersist)pValue).Persist());
			break;
		}
	}

	private static void WriteBytes(BinaryWriter pWriter, byte[] aby)
	{
		pWriter.Write(aby.Length);
		pWriter.Write(aby);
	}

	/// <summary>
	/// Reads a value back; blobs become shared streams of the page file.
	/// </summary>
	public static object Read(BinaryReader pReader, CPageMgr pPageMgr)
	{
		uint unType = pReader.ReadUInt32();
		switch (unType)
		{
		case VT_NULL: return null;
		case 2: return pReader.ReadInt16();
		case 3: return pReader.ReadInt32();
		case 4: return pReader.ReadSingle();
		case 5: return pReader.ReadDouble();
		case VT_DATE: return DateTime.FromBinary(pReader.ReadInt64());
		case 8: return pReader.ReadString();
		case 11: return pReader.ReadBoolean();
		case VT_DECIMAL: return pReader.ReadDecimal();
		case 16: return pReader.ReadSByte();
		case 17: return pReader.ReadByte();
		case 18: return pReader.ReadUInt16();
		case 19: return pReader.ReadUInt32();
		case 20: return pReader.ReadInt64();
		case 21: return pReader.ReadUInt64();
		case 72: return new Guid(pReader.ReadBytes(16));
		case 4095: return pReader.ReadBytes(pReader.ReadInt32());
		case VT_BLOB:
		case VT_ZIPPEDBLOB:
			CSpitfireSharedStream pShared = new CSpitfireSharedStream(pReader.ReadBytes(pReader.ReadInt32()), unType == VT_ZIPPEDBLOB);
			pPageMgr.m_pOpenStreams.Add(pShared);
			return pShared;
		case VT_ITEM:
			uint unItem = pReader.ReadUInt32();
			return new CItemRef(unItem, new Guid(pReader.ReadBytes(16)));
		case VT_LINKS:
			CLinkData[] aLinks = new CLinkData[pReader.ReadInt32()];
			for (int i = 0; i < aLinks.Length; i++)
			{
				int nType = pReader.ReadInt32();
				string pTag = (string)Read(pReader, pPageMgr);
				object pSortKey = Read(pReader, pPageMgr);
				uint unLinked = pReader.ReadUInt32();
				aLinks[i] = new CLinkData(nType, pTag, pSortKey, unLinked, new Guid(pReader.ReadBytes(16)));
			}
			return aLinks;
		case VT_DOTTEDTYPE: return new Garviria.PlugIn.DottedType(pReader.ReadString());
		case VT_TIMESPAN: return new TimeSpan(pReader.ReadInt64());
		case VT_ENUM:
		{
			Type pType = Type.GetType(pReader.ReadString());
			long nValue = pReader.ReadInt64();
			return pType == null ? nValue : Enum.ToObject(pType, nValue);
		}
		case VT_PERSISTED:
		{
			Type pType = Type.GetType(pReader.ReadString());
			byte[] aby = pReader.ReadBytes(pReader.ReadInt32());
			return pType == null ? aby : Module.BytesToObject(pType, aby);
		}
		}
		throw new InvalidDataException(string.Format("Unknown value type {0} in the Spitfire file.", unType));
	}
}
