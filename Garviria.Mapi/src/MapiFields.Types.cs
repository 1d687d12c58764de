using System;
using System.Globalization;

namespace Garviria.Mapi
{
	public partial class MapiFields
	{
		/// <summary>
		/// The name of a property type as the named-property strings write it ("PT_STRING",
		/// "PT_LONG", "PT_MV_STRING", ...); a type with no name is written as hex, e.g. "PT_0x0049".
		/// </summary>
		internal static string StringFromPropType(ushort propType)
		{
			string prefix = "PT_";
			if ((propType & MapiConst.MV_FLAG) != 0)
			{
				prefix = "PT_MV_";
				propType &= unchecked((ushort)~MapiConst.MV_FLAG);
			}

			switch (propType)
			{
				case MapiConst.PT_UNSPECIFIED: return prefix + "UNSPECIFIED";
				case MapiConst.PT_NULL: return prefix + "NULL";
				case MapiConst.PT_I2: return prefix + "SHORT";
				case MapiConst.PT_LONG: return prefix + "LONG";
				case MapiConst.PT_R4: return prefix + "FLOAT";
				case MapiConst.PT_R8: return prefix + "DOUBLE";
				case MapiConst.PT_CURRENCY: return prefix + "CURRENCY";
				case MapiConst.PT_APPTIME: return prefix + "APPTIME";
				case MapiConst.PT_ERROR: return prefix + "ERROR";
				case MapiConst.PT_BOOLEAN: return prefix + "BOOLEAN";
				case MapiConst.PT_OBJECT: return prefix + "OBJECT";
				case MapiConst.PT_I8: return prefix + "LONGLONG";
				case MapiConst.PT_STRING8: return prefix + "STRING8";
				case MapiConst.PT_UNICODE: return prefix + "STRING";
				case MapiConst.PT_SYSTIME: return prefix + "SYSTIME";
				case MapiConst.PT_CLSID: return prefix + "CLSID";
				case MapiConst.PT_BINARY: return prefix + "BINARY";
			}
			return String.Format("{0}0x{1:X4}", prefix, propType);
		}

		/// <summary>The inverse of StringFromPropType; the plain MAPI names (PT_I2, PT_R8, PT_UNICODE...) are taken too.</summary>
		internal static ushort PropTypeFromString(string name)
		{
			ushort mv = 0;
			if (name.StartsWith("PT_MV_"))
			{
				mv = MapiConst.MV_FLAG;
				name = "PT_" + name.Substring(6);
			}

			switch (name)
			{
				case "PT_UNSPECIFIED": return (ushort)(mv | MapiConst.PT_UNSPECIFIED);
				case "PT_NULL": return (ushort)(mv | MapiConst.PT_NULL);
				case "PT_SHORT": case "PT_I2": return (ushort)(mv | MapiConst.PT_I2);
				case "PT_LONG": case "PT_I4": return (ushort)(mv | MapiConst.PT_LONG);
				case "PT_FLOAT": case "PT_R4": return (ushort)(mv | MapiConst.PT_R4);
				case "PT_DOUBLE": case "PT_R8": return (ushort)(mv | MapiConst.PT_R8);
				case "PT_CURRENCY": return (ushort)(mv | MapiConst.PT_CURRENCY);
				case "PT_APPTIME": return (ushort)(mv | MapiConst.PT_APPTIME);
				case "PT_ERROR": return (ushort)(mv | MapiConst.PT_ERROR);
				case "PT_BOOLEAN": return (ushort)(mv | MapiConst.PT_BOOLEAN);
				case "PT_OBJECT": return (ushort)(mv | MapiConst.PT_OBJECT);
				case "PT_LONGLONG": case "PT_I8": return (ushort)(mv | MapiConst.PT_I8);
				case "PT_STRING8": return (ushort)(mv | MapiConst.PT_STRING8);
				case "PT_STRING": case "PT_UNICODE": return (ushort)(mv | MapiConst.PT_UNICODE);
				case "PT_SYSTIME": return (ushort)(mv | MapiConst.PT_SYSTIME);
				case "PT_CLSID": return (ushort)(mv | MapiConst.PT_CLSID);
				case "PT_BINARY": return (ushort)(mv | MapiConst.PT_BINARY);
			}
			if (name.StartsWith("PT_0x"))
				return (ushort)(mv | UInt16.Parse(name.Substring(5), NumberStyles.AllowHexSpecifier));
			throw new ArgumentException(String.Format("'{0}' is not a MAPI property type.", name));
		}

		/// <summary>
		/// The CLR type of a property type's values: the type TypeToPropType maps back to it, with
		/// PT_STRING8 as string, PT_APPTIME as DateTime, byte[] for PT_BINARY and arrays for
		/// multi-valued types. Unknown types give object.
		/// </summary>
		internal static Type PropTypeToType(uint propType)
		{
			propType &= 0xFFFF;
			if ((propType & MapiConst.MV_FLAG) != 0)
			{
				if ((propType & ~(uint)MapiConst.MV_FLAG) == MapiConst.PT_BINARY)
					return SpecialTypes.TypeOfRaggedArrayOfBinary;
				return PropTypeToType(propType & ~(uint)MapiConst.MV_FLAG).MakeArrayType();
			}

			switch (propType)
			{
				case MapiConst.PT_I2: return typeof(short);
				case MapiConst.PT_LONG: return typeof(int);
				case MapiConst.PT_R4: return typeof(float);
				case MapiConst.PT_R8: return typeof(double);
				case MapiConst.PT_CURRENCY: return typeof(decimal);
				case MapiConst.PT_APPTIME:
				case MapiConst.PT_SYSTIME: return typeof(DateTime);
				case MapiConst.PT_BOOLEAN: return typeof(bool);
				case MapiConst.PT_I8: return typeof(long);
				case MapiConst.PT_STRING8:
				case MapiConst.PT_UNICODE: return typeof(string);
				case MapiConst.PT_CLSID: return typeof(Guid);
				case MapiConst.PT_BINARY: return typeof(byte[]);
				case MapiConst.PT_ERROR: return typeof(uint);
			}
			return typeof(object);
		}
	}

	internal partial class MapiNamedPropertyAttribute
	{
		/// <summary>
		/// Parses the ToString form: "id.{namespace}.{id as hex}.{type}" or
		/// "string.{namespace}.{encoded name}.{type}".
		/// </summary>
		public MapiNamedPropertyAttribute(string propIdString)
		{
			string[] parts = propIdString.Split('.');
			if (parts.Length != 4 || (parts[0] != "id" && parts[0] != "string"))
				throw new ArgumentException(String.Format("'{0}' is not a MAPI named property.", propIdString));

			fNamespace = new Guid(parts[1]);
			if (parts[0] == "id")
			{
				fName = null;
				fId = UInt32.Parse(parts[2], NumberStyles.AllowHexSpecifier);
			}
			else
			{
				fName = DecodeName(parts[2]);
				fId = 0;
			}
			fPropType = MapiFields.PropTypeFromString(parts[3]);
		}
	}
}
