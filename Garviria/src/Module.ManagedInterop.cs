/*
 * Bridges managed objects and native structures: it builds SELECT text from a query, adjusts row
 * fields against index information, and keeps object references in native memory. Each reference
 * is a GCHandle value kept in the first 32-bit slot of a structure. For those structures the
 * allocating helper must run before the setters and getters, and the freeing helper resets the
 * slot to zero. Other helpers read that slot back as an interface or connector pointer, convert
 * enums, persistable objects and field attributes for native code, and return a fixed failure code
 * for unsupported stream calls. Library initialize and terminate are guarded by a lock on the
 * WxLibrary type and the czw flag.
 */
using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

using Garviria.Base;
using Garviria.Data;
using Garviria.PlugIn;

internal partial class Module
{
	/// <summary>
	/// Each selected field name is wrapped in single quotes. For example, fields A and B with
	/// Distinct set produce "SELECT  DISTINCT 'A', 'B'", and without Distinct "SELECT  'A', 'B'".
	/// The double spaces come from the appended separators.
	/// </summary>
	public static string ipe(SpitfireDataStore pDataStore, SqlQueryWithParameters pQuery)
	{
		StringBuilder stringBuilder = new StringBuilder("SELECT ");
		if (pQuery.Query.Select.Distinct)
		{
			stringBuilder.Append(" DISTINCT");
		}
		SqlSelectEntry[] array = Internal.SqlSelect_GetSelectEntries(pQuery.Query.Select);
		for (int i = 0; i < array.Length; i++)
		{
			// Only plain field references can be written out; any computed select entry aborts the
			// whole conversion.
			if (array[i].ExpressionRoot != null)
			{
				throw new QueryTooComplexException("Expressions not supported in SELECT clause.");
			}
			if (i != 0)
			{
				stringBuilder.Append(", ");
			}
			else
			{
				stringBuilder.Append(" ");
			}
			stringBuilder.AppendFormat("'{0}'", array[i].FieldId.Name);
		}
		// A match-all condition adds no clause at all.
		if (!pQuery.Query.Where.IsMatchAll)
		{
			SpitfireSqlStringEvaluator evaluator = new SpitfireSqlStringEvaluator(pDataStore);
			object obj = Internal.SqlWhere_Evaluate(pQuery.Query.Where, new SqlEvaluateOperatorCallback(evaluator.EvaluateOperator), pQuery.Parameters);
			// When the evaluator yields the Ignore marker, the WHERE clause is left out; otherwise
			// the evaluated object's text is appended.
			if (!(obj is SpitfireSqlStringEvaluator.Ignore))
			{
				stringBuilder.Append(" WHERE ");
				stringBuilder.Append(obj);
			}
		}
		return stringBuilder.ToString();
	}

	/// <summary>
	/// A field's instance 1 value is set to null only if all of these hold: it is not links, tag or
	/// date-touched, it is not indexed, and its instance 2 value is null.
	/// </summary>
	public static void ipo(Row pRow, FieldId pId)
	{
		if ((object)pId != (object)Item.FieldLinks && (object)pId != (object)Item.FieldTag && (object)pId != (object)Item.FieldDateTouched && !IsIndexed(pId) && pRow[pId, (ValueInstance)2] == null)
		{
			pRow[pId, (ValueInstance)1] = null;
		}
	}

	/// <summary>
	/// The optional pass runs ipo on each field first. Then every index for the row's dotted type
	/// is checked, and a missing indexed field gets DBNull stored in instance 2.
	/// </summary>
	public static void ipp(Row pRow, [MarshalAs(UnmanagedType.U1)] bool removeUnindexedUnmodifiedFields)
	{
		IndexInformation[] array = IndexTracker.IndexesForDottedType((DottedType)pRow[Item.FieldDottedType]);
		if (removeUnindexedUnmodifiedFields)
		{
			RowEnumerator enumerator = pRow.GetEnumerator();
			if (enumerator.MoveNext())
			{
				do
				{
					ipo(pRow, enumerator.FieldId);
				}
				while (enumerator.MoveNext());
			}
		}
		for (int i = 0; i < array.Length; i++)
		{
			IndexInformation indexInformation = array[i];
			if (!((IDictionary)pRow).Contains(indexInformation.FieldId))
			{
				pRow[indexInformation.FieldId, (ValueInstance)2] = DBNull.Value;
			}
		}
	}

	/// <summary>
	/// Allocates a normal GCHandle that keeps t alive until ipr frees it; ipr must be called
	/// exactly once per ipq.
	/// </summary>
	public unsafe static m* ipq(m* pThis, IDisposable t)
	{
		// Allocate a GCHandle and save it in the handle field
		GCHandle pGCHandle = GCHandle.Alloc(t);
		*(int*)pThis = ((IntPtr)pGCHandle).ToInt32();

		return pThis;
	}

	public unsafe static void ipr(m* pThis)
	{
		// Recover the GCHandle and free it
		GCHandle pGCHandle = (GCHandle)new IntPtr(*(int*)pThis);
		pGCHandle.Free();

		// Clear the handle field
		*(int*)pThis = 0;
	}

	/// <summary>
	/// Requires a handle already allocated by ipq; only the target is replaced, and the handle
	/// value in the slot stays the same.
	/// </summary>
	public unsafe static m* ips(m* pThis, IDisposable t)
	{
		GCHandle pGCHandle = (GCHandle)new IntPtr(*(int*)pThis);

		// Store the object in the target field
		pGCHandle.Target = t;

		return pThis;
	}

	/// <summary>
	/// The cast throws InvalidCastException if the target is not IDisposable; a null target returns
	/// null. ipu behaves identically.
	/// </summary>
	public unsafe static IDisposable ipt(m* pThis)
	{
		GCHandle pGCHandle = (GCHandle)new IntPtr(*(int*)pThis);

		return (IDisposable)pGCHandle.Target;
	}

	public unsafe static IDisposable ipu(m* pThis)
	{
		GCHandle pGCHandle = (GCHandle)new IntPtr(*(int*)pThis);

		return (IDisposable)pGCHandle.Target;
	}

	/// <summary>
	/// Runs ecv on the structure, then hands back its address so the caller can write a new pointer
	/// into the first slot.
	/// </summary>
	public unsafe static Odb.IPropset** ipv(fo* pThis)
	{
		ecv(pThis);
		return (Odb.IPropset**)pThis;
	}

	public unsafe static Odb.IObjProp* ipw(fd* pThis)
	{
		return (Odb.IObjProp*)(*(int*)pThis);
	}

	/// <summary>
	/// Sets up a reader state. Offset 8 holds the start of the string's UTF-16 text. Offset 4 holds
	/// eem's result over start and end, where end is start plus ebn(rString) characters at two
	/// bytes each; a length of 5 puts end 10 bytes after start. The other slots start at zero.
	/// </summary>
	public unsafe static Prs.jr* efh(Prs.jr* pThis, dq* rString)
	{
		*(int*)pThis = 0;
		ushort* text = (ushort*)(*(int*)rString);
		*(ushort**)((byte*)pThis + 8) = text;
		*(ushort**)((byte*)pThis + 4) = eem(*(ushort**)((byte*)pThis + 8), (byte*)text + ebn(rString) * 2);
		*(int*)((byte*)pThis + 12) = 0;
		*(int*)((byte*)pThis + 16) = 0;
		return pThis;
	}

	/// <summary>
	/// True when the pointers at offsets 8 and 4 are equal.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool ipx(Prs.jr* pThis)
	{
		return *(int*)((byte*)pThis + 8) == *(int*)((byte*)pThis + 4);
	}

	public unsafe static adn* ipy(adn* pThis)
	{
		*(int*)pThis = 0;
		return pThis;
	}

	public unsafe static Odb.IResultset* ipz(adn* pThis)
	{
		return (Odb.IResultset*)(*(int*)pThis);
	}

	public unsafe static Odb.IResultset** iqa(aeb* pThis)
	{
		iei(pThis);
		return (Odb.IResultset**)pThis;
	}

	public unsafe static void iqb(ml* pThis)
	{
		iqc(pThis);
	}

	/// <summary>
	/// A nonzero value is passed to epr and then cleared, so repeated calls, including through iqb,
	/// do nothing more.
	/// </summary>
	public unsafe static void iqc(ml* pThis)
	{
		uint num = (uint)(*(int*)pThis);
		if (num != 0u)
		{
			epr(num);
			*(int*)pThis = 0;
		}
	}

	/// <summary>
	/// Non-negative input is returned unchanged; negative input becomes 2*floor(f) - f, so -1.25
	/// gives -2 - (-1.25) - 2 = -2.75.
	/// </summary>
	public static double iqd(double f)
	{
		if (f >= 0.0)
		{
			return f;
		}
		double num = Math.Floor(f);
		return num - f + num;
	}

	/// <summary>
	/// Returns 2 for exactly zero (including -0.0), 0 for positive finite or infinite values, and 1
	/// for NaN or negative values.
	/// </summary>
	public unsafe static int iqe(CWxTime* pThis)
	{
		int result;
		if (*(double*)pThis == 0.0)
		{
			result = 2;
		}
		else if (_isnan(*(double*)pThis) == 0 && !(*(double*)pThis < 0.0))
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool iqf(CWxTime* pThis, _SYSTEMTIME* sysTime)
	{
		bool result;
		// Short-circuit evaluation skips the conversion entirely when iqe reports 1, and the
		// result is then false.
		if (iqe(pThis) != 1 && WxVariantTimeToSystemTime(*(double*)pThis, sysTime))
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe static bool iqn(CWxTime* pThis, CWxTime* date)
	{
		bool result;
		// Both values are passed through gmg before the comparison.
		if (gmg(*(double*)pThis) < gmg(*(double*)date))
		{
			result = true;
		}
		else
		{
			result = false;
		}
		return result;
	}

	public unsafe static CWxTime* evu(CWxTime* dateTime, CWxTime* result, CWxTimeSpan* dateSpan)
	{
		*(double*)result = iqd(gmg(*(double*)dateTime) - *(double*)dateSpan);
		return result;
	}

	/// <summary>
	/// Runs itp on the variant before itl stores the GUID; the other eab overloads follow the same
	/// two steps.
	/// </summary>
	public unsafe static CWxVariant* iqo(CWxVariant* pThis, _GUID guid)
	{
		itp((tagVARIANT*)pThis);
		itl((tagVARIANT*)pThis, guid);
		return pThis;
	}

	public unsafe static CWxVariant* eab(CWxVariant* pThis, _GUID guid)
	{
		return iqo(pThis, guid);
	}

	public unsafe static DateTime ManageDateTime(CWxTime* dtTime)
	{
		// Seven components map to year, month, day, hour, minute, second and millisecond; DateTime
		// throws ArgumentOutOfRangeException if any is out of range, such as month 0.
		return new DateTime((int)iqg(dtTime), (int)iqh(dtTime), (int)iqi(dtTime), (int)iqj(dtTime), (int)iqk(dtTime), (int)iql(dtTime), (int)iqm(dtTime));
	}

	/// <summary>
	/// Stores the pointer and calls jjo only when it is non-null; iqx is the matching release.
	/// </summary>
	public unsafe static ago* iqt(ago* pThis, CSpitfireConnector* handle)
	{
		*(int*)pThis = (int)handle;
		if (handle != null)
		{
			jjo(handle);
		}
		return pThis;
	}

	public unsafe static void iqu(ago* pThis)
	{
		iqx(pThis);
	}

	public unsafe static CSpitfireConnector* iqv(ago* pThis)
	{
		return (CSpitfireConnector*)(*(int*)pThis);
	}

	public unsafe static CSpitfireConnector* iqw(ago* pThis)
	{
		return (CSpitfireConnector*)(*(int*)pThis);
	}

	public unsafe static void iqx(ago* pThis)
	{
		// When jjn returns zero, the connector goes through ios and is deleted; the slot is
		// cleared either way, so a second call does nothing.
		uint num = (uint)(*(int*)pThis);
		if (num != 0u)
		{
			if (jjn(num) == 0u)
			{
				int num2 = *(int*)pThis;
				ios(num2);
				delete(num2, 0);
			}
			*(int*)pThis = 0;
		}
	}

	public unsafe static CWxVariant* eab(CWxVariant* pThis, uint ulVal)
	{
		itp((tagVARIANT*)pThis);
		// The fixed type code is passed with the value to itl.
		itl((tagVARIANT*)pThis, ulVal, (ushort)19);
		return pThis;
	}

	public unsafe static CWxVariant* eab(CWxVariant* pThis, long llVal)
	{
		itp((tagVARIANT*)pThis);
		itl((tagVARIANT*)pThis, llVal, (ushort)20);
		return pThis;
	}

	public unsafe static CWxVariant* eab(CWxVariant* pThis, IUnknown* punkVal)
	{
		itp((tagVARIANT*)pThis);
		itl((tagVARIANT*)pThis, punkVal);
		return pThis;
	}

	/// <summary>
	/// Returns a fixed failure code without touching any argument; irh through irl and irn all
	/// behave this way.
	/// </summary>
	public unsafe static int irh(CComStreamOnManagedStream* pThis, IStream* pstm, _ULARGE_INTEGER cb, _ULARGE_INTEGER* pcbRead, _ULARGE_INTEGER* pcbWritten)
	{
		return -2147467263;
	}

	public unsafe static int iri(CComStreamOnManagedStream* pThis, uint grfCommitFlags)
	{
		return -2147467263;
	}

	public unsafe static int irj(CComStreamOnManagedStream* pThis)
	{
		return -2147467263;
	}

	public unsafe static int irk(CComStreamOnManagedStream* pThis, _ULARGE_INTEGER libOffset, _ULARGE_INTEGER cb, uint dwLockType)
	{
		return -2147467263;
	}

	public unsafe static int irl(CComStreamOnManagedStream* pThis, _ULARGE_INTEGER libOffset, _ULARGE_INTEGER cb, uint dwLockType)
	{
		return -2147467263;
	}

	public unsafe static int irm(CComStreamOnManagedStream* pThis, tagSTATSTG* pstatstg, uint grfStatFlag)
	{
		try
		{
			// Zeroes all 72 bytes, then writes the managed stream's Length into the 64-bit field
			// at offset 8. Exceptions such as NotSupportedException from a stream without Length
			// become an HRESULT rather than escaping to native code.
			memset(pstatstg, 0, 72u);
			*(long*)((byte*)pstatstg + 8) = isg((agk*)((byte*)pThis + 16)).Length;
		}
		catch (Exception e)
		{
			return Marshal.GetHRForException(e);
		}
		return 0;
	}

	public unsafe static int irn(CComStreamOnManagedStream* pThis, IStream** ppstm)
	{
		return -2147467263;
	}

	/// <summary>
	/// Stores an 8192-byte buffer in the handle at offset 12 and the stream in the handle at offset
	/// 16; both handles must already be allocated by iry and isd.
	/// </summary>
	public unsafe static void irp(CComStreamOnManagedStream* pThis, Stream stream)
	{
		byte[] array = new byte[0x2000];
		array.Initialize();
		isa((agj*)((byte*)pThis + 12), array);
		isf((agk*)((byte*)pThis + 16), stream);
	}

	public unsafe static CWxBytes* ObjectToBytes(CWxBytes* pThis, Type pType, object pObject)
	{
		// A null object is stored as a zero slot, so no bytes are allocated.
		if (pObject == null)
		{
			*(int*)pThis = 0;
			return pThis;
		}
		IPersist persist = pObject as IPersist;
		if (persist == null)
		{
			// The message names both the field type and the object's actual type.
			throw new ApplicationException(string.Format("Field of type {0} cannot store types of {1} because it does not support the Garviria.Data.IPersist interface!", pType.ToString(), pObject.GetType().ToString()));
		}
		UnmanageBytes(pThis, persist.Persist());
		return pThis;
	}

	public unsafe static CWxVariant* EnumToVariant(CWxVariant* pThis, Type pType, object pEnumValue)
	{
		// The enum is converted to its underlying integral type first, so an enum backed by byte
		// is stored as a byte value.
		Type underlyingType = Enum.GetUnderlyingType(pType);
		object pPropertyValue = Convert.ChangeType(pEnumValue, underlyingType);
		PropertyValueAsVariant(pThis, null, underlyingType, pPropertyValue);
		return pThis;
	}

	public unsafe static object VariantToEnum(Type pType, tagVARIANT* pvtValue)
	{
		Type underlyingType = Enum.GetUnderlyingType(pType);
		object pPropertyValue = VariantAsPropertyValue(null, underlyingType, pvtValue);
		// Enum.ToObject also accepts numbers that match no named member.
		return Enum.ToObject(pType, pPropertyValue);
	}

	public unsafe static dq* UndefinedOriginalFieldName(dq* pThis, FieldId fieldid)
	{
		// Without the attribute the slot is zeroed; otherwise the attribute's original name is
		// handed to UnmanageString.
		FieldUndefinedAttribute fieldUndefinedAttribute = GetAttribute(fieldid.Attributes, typeof(FieldUndefinedAttribute)) as FieldUndefinedAttribute;
		if (fieldUndefinedAttribute == null)
		{
			*(int*)pThis = 0;
			return pThis;
		}
		UnmanageString(pThis, fieldUndefinedAttribute.OriginalFieldName);
		return pThis;
	}

	public unsafe static void irw(agv* pThis)
	{
		isu((agw*)pThis);
	}

	public static Attribute GetAttribute(System.ComponentModel.AttributeCollection pCollection, Type pAttributeType)
	{
		IEnumerator enumerator = pCollection.GetEnumerator();
		while (enumerator.MoveNext())
		{
			object current = enumerator.Current;
			// IsAssignableFrom lets subclasses of the requested type match; only the first match
			// in enumeration order is returned.
			if (pAttributeType.IsAssignableFrom(current.GetType()))
			{
				return current as Attribute;
			}
		}
		return null;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static bool IsIndexed(FieldId fieldid)
	{
		bool result;
		if (null == GetAttribute(fieldid.Attributes, typeof(IndexedAttribute)))
		{
			result = false;
		}
		else
		{
			result = true;
		}
		return result;
	}

	public unsafe static IUnknown* irx(dz* pThis)
	{
		return (IUnknown*)(*(int*)pThis);
	}

	public unsafe static agj* iry(agj* pThis)
	{
		*(int*)pThis = ((IntPtr)GCHandle.Alloc(null)).ToInt32();
		return pThis;
	}

	public unsafe static void irz(agj* pThis)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)pThis);
		gchandle.Free();
		*(int*)pThis = 0;
	}

	public unsafe static agj* isa(agj* pThis, byte[] t)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)pThis);
		gchandle.Target = t;
		return pThis;
	}

	public unsafe static byte[] isb(agj* pThis)
	{
		return (byte[])((GCHandle)new IntPtr(*(int*)pThis)).Target;
	}

	public unsafe static byte[] isc(agj* pThis)
	{
		return (byte[])((GCHandle)new IntPtr(*(int*)pThis)).Target;
	}

	public unsafe static agk* isd(agk* pThis)
	{
		*(int*)pThis = ((IntPtr)GCHandle.Alloc(null)).ToInt32();
		return pThis;
	}

	public unsafe static void ise(agk* pThis)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)pThis);
		gchandle.Free();
		*(int*)pThis = 0;
	}

	public unsafe static agk* isf(agk* pThis, Stream t)
	{
		GCHandle gchandle = (GCHandle)new IntPtr(*(int*)pThis);
		gchandle.Target = t;
		return pThis;
	}

	public unsafe static Stream isg(agk* pThis)
	{
		return (Stream)((GCHandle)new IntPtr(*(int*)pThis)).Target;
	}

	/// <summary>
	/// Unlike iqt, this calls isx on the pointer without a null check.
	/// </summary>
	public unsafe static agu* isi(agu* pThis, CComStreamOnManagedStream* pIFace)
	{
		*(int*)pThis = (int)pIFace;
		isx(pIFace);
		return pThis;
	}

	public unsafe static void isj(agu* pThis)
	{
		isk(pThis);
	}

	public unsafe static CComStreamOnManagedStream* isl(agu* pThis)
	{
		return (CComStreamOnManagedStream*)(*(int*)pThis);
	}

	public unsafe static CComStreamOnManagedStream* ism(agu* pThis)
	{
		return (CComStreamOnManagedStream*)(*(int*)pThis);
	}

	public unsafe static agv* iss(agv* pThis)
	{
		*(int*)pThis = 0;
		return pThis;
	}

	public unsafe static ISequentialStream* ist(agv* pThis)
	{
		return (ISequentialStream*)(*(int*)pThis);
	}

	public unsafe static ISequentialStream** isv(agw* pThis)
	{
		// Runs isu before exposing the slot's address, so the caller can write into it.
		isu(pThis);
		return (ISequentialStream**)pThis;
	}

	public unsafe static int _DllGetClassObject(_GUID* rclsid, _GUID* riid, void** ppv)
	{
		// Only the first call after load or after termination initializes the library; the lock
		// keeps concurrent callers from initializing twice.
		Monitor.Enter(typeof(WxLibrary));
		if (!czw)
		{
			WxLibrary.Initialize();
			czw = true;
		}
		Monitor.Exit(typeof(WxLibrary));
		return _WxDllGetClassObject(rclsid, riid, ppv);
	}

	public static int _DllCanUnloadNow()
	{
		int num = _WxDllCanUnloadNow();
		// Termination happens only when _WxDllCanUnloadNow returns 0. Clearing czw makes the next
		// _DllGetClassObject initialize again.
		if (num == 0)
		{
			Monitor.Enter(typeof(WxLibrary));
			if (czw)
			{
				WxLibrary.Terminate();
				czw = false;
			}
			Monitor.Exit(typeof(WxLibrary));
		}
		return num;
	}
}
