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
	public static Link[] ipa(Link[] links, Database pDatabase)
	{
		// Only when a non-automatic active strong link to the item exists is the automatic root
		// link dropped; otherwise the array is returned unchanged, the same instance.
		if (NonAutomaticActiveStrongLinksToItemExist(links))
		{
			ArrayList arrayList = new ArrayList();
			for (int num = 0; num < links.Length; num++)
			{
				// A link is dropped only if all three match: link type -1, target is its
				// database's root item, and the tag is the automatic root link tag. Root links
				// with any other tag are kept.
				if ((int)links[num].LinkType != -1 || (object)links[num].ItemId != (object)links[num].ItemId.Database.RootItem || (object)links[num].Tag != (object)Internal.AutomaticRootLinkTag)
				{
					arrayList.Add(links[num]);
				}
			}
			return (Link[])arrayList.ToArray(typeof(Link));
		}
		return links;
	}

	public static Link[] ipb(Link[] links, Database pDatabase)
	{
		// Adds the automatic root link only when no active strong reverse link exists, so an item
		// with no parent stays attached to the root. The result has one more element than the
		// input, with the new link last.
		if (!ActiveStrongReverseLinksToItemExist(links))
		{
			Link[] array2 = new Link[links.Length + 1];
			int num;
			for (num = 0; num < links.Length; num++)
			{
				array2[num] = links[num];
			}
			// Type -1, the automatic root link tag and a null sort key mirror the three conditions
			// ipa tests, so ipa can later remove exactly this link.
			array2[num] = new Link((LinkType)(-1), Internal.AutomaticRootLinkTag, (SortKey)null, pDatabase.RootItem);
			return array2;
		}
		return links;
	}

	public static string ipc(string @in)
	{
		string text = @in;
		// Strips one leading quote and, only if that was present, one trailing quote: "'abc'"
		// gives "abc", "'abc" gives "abc", "abc'" stays "abc'".
		if (@in.StartsWith("'"))
		{
			text = @in.Substring(1);
			if (text.EndsWith("'"))
			{
				// text.Length is at least 1 here because EndsWith("'") succeeded, so the
				// subtraction cannot go negative.
				text = text.Substring(0, (int)(checked(text.Length - 1)));
			}
		}
		return text;
	}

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
			// Only plain field references are accepted; any computed select entry aborts the whole
			// translation.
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
			// Field names are emitted inside single quotes, for example SELECT 'Title', 'Size'.
			stringBuilder.AppendFormat("'{0}'", array[i].FieldId.Name);
		}
		if (!pQuery.Query.Where.IsMatchAll)
		{
			SpitfireSqlStringEvaluator evaluator = new SpitfireSqlStringEvaluator(pDataStore);
			object obj = Internal.SqlWhere_Evaluate(pQuery.Query.Where, new SqlEvaluateOperatorCallback(evaluator.EvaluateOperator), pQuery.Parameters);
			// An Ignore result means the condition could not be expressed as SQL text, so the
			// WHERE clause is left out entirely and the SELECT returns unfiltered rows.
			if (!(obj is SpitfireSqlStringEvaluator.Ignore))
			{
				stringBuilder.Append(" WHERE ");
				stringBuilder.Append(obj);
			}
		}
		return stringBuilder.ToString();
	}

	public unsafe static ItemId[] ipg(Link[] links, LinkType type)
	{
		ArrayList arrayList = new ArrayList();
		for (int i = 0; i < links.Length; i++)
		{
			if (links[i].IsActive && links[i].LinkType == type)
			{
				arrayList.Add(links[i].ItemId);
			}
		}
		// Walks a copy that grows while iterating; items appended by ipf are visited later in the
		// same loop, giving the transitive closure over links of the given type. Contains keeps
		// each item once, which also stops cycles from looping forever.
		ArrayList arrayList2 = new ArrayList(arrayList);
		for (int j = 0; j < arrayList2.Count; j++)
		{
			ItemId itemId = (ItemId)arrayList2[j];
			// Only items already stored in the database are expanded; new items contribute only
			// themselves.
			if (itemId.ExistsInDatabase)
			{
				ArrayList arrayList3 = new ArrayList();
				ipf(arrayList3, itemId, type);
				foreach (ItemId item in arrayList3)
				{
					if (!arrayList2.Contains(item))
					{
						arrayList2.Add(item);
					}
				}
			}
		}
		return (ItemId[])arrayList2.ToArray(typeof(ItemId));
	}

	public static void iph(Row pRow, Link[] links)
	{
		DeferredSpitfireProperties deferredSpitfireProperties = new DeferredSpitfireProperties((ItemId)pRow[Item.FieldItemId], links);
		// Both fields get their own delegate from the same deferred object, so ancestors and
		// descendants are computed on demand from the same link set.
		pRow[Item.FieldActiveAncestors, (ValueInstance)0] = deferredSpitfireProperties.CreateDelegate();
		pRow[Item.FieldActiveDescendants, (ValueInstance)0] = deferredSpitfireProperties.CreateDelegate();
	}

	public static void ipj(ArrayList pChangeData, ItemId pItemId, Row pRowData)
	{
		if (pItemId.ExistsInDatabase)
		{
			SpitfireItemId spitfireItemId = (SpitfireItemId)(object)pItemId.DatabaseItemId;
		}
		else
		{
			LocalItemId.GetLocalItemId(pRowData, (ValueInstance)1);
		}
		SpitfireDataStore spitfireDataStore = (SpitfireDataStore)(object)pItemId.Database;
		int i;
		for (i = 0; i < pChangeData.Count; i++)
		{
			Row row = (Row)pChangeData[i];
			if (object.Equals(pItemId, row[Item.FieldItemId]))
			{
				break;
			}
		}
		// No row for this item yet: a new empty row is appended and its index used.
		if (i >= pChangeData.Count)
		{
			i = pChangeData.Add(new Row());
		}
		Row row2 = (Row)pChangeData[i];
		// Instances 1 and 2 of the links field are read from the old row before it is replaced,
		// then copied into the new row so those link values survive the replacement.
		object obj = iou(row2, Item.FieldLinks, (ValueInstance)1);
		object obj2 = iou(row2, Item.FieldLinks, (ValueInstance)2);
		pChangeData[i] = pRowData;
		LocalItemId.TransferLocalItemId(row2, pRowData);
		pRowData[Item.FieldLinks, (ValueInstance)1] = obj;
		pRowData[Item.FieldLinks, (ValueInstance)2] = obj2;
	}

	public static void ipk(Row pRow, Link[] links, ItemId pItemId, [MarshalAs(UnmanagedType.U1)] bool bIdRequested, [MarshalAs(UnmanagedType.U1)] bool bLinksRequested, ValueInstance instance)
	{
		if (bLinksRequested)
		{
			pRow[Item.FieldLinks, instance] = links;
			iph(pRow, links);
		}
		if (!bIdRequested)
		{
			// Clears instances 2 and 1 of the item id when the caller did not ask for it. Instance
			// 0 is left in place.
			pRow[Item.FieldItemId, (ValueInstance)2] = null;
			pRow[Item.FieldItemId, (ValueInstance)1] = null;
		}
	}

	public unsafe static void ipk(Row pRow, [MarshalAs(UnmanagedType.U1)] bool bIdRequested, [MarshalAs(UnmanagedType.U1)] bool bLinksRequested)
	{
		ItemId itemId = (ItemId)iou(pRow, Item.FieldItemId, (ValueInstance)0);
		Link[] links = null;
		if (bLinksRequested)
		{
			ArrayList arrayList = new ArrayList();
			CSpitfireConnector* connector = ((SpitfireDataStore)itemId.Database).UnmanagedConnector();
			// Offset 12 of the native connector is passed to gyy together with the item id to fill
			// the link list.
			gyy(*(int*)((byte*)connector + 12), arrayList, itemId);
			links = (Link[])arrayList.ToArray(typeof(Link));
		}
		ipk(pRow, links, itemId, bIdRequested, bLinksRequested, (ValueInstance)0);
	}

	public static Item ipm(ArrayList pChangeData, ItemId pItemId)
	{
		for (int i = 0; i < pChangeData.Count; i++)
		{
			Row row = (Row)pChangeData[i];
			// Compares by reference, so only the identical ItemId instance matches. Returns null
			// when no queued row matches.
			if ((object)(ItemId)iou(row, Item.FieldItemId, (ValueInstance)0) == (object)pItemId)
			{
				return Item.Load(row);
			}
		}
		return null;
	}

	public static void ipo(Row pRow, FieldId pId)
	{
		// Links, tag, date-touched and indexed fields are never cleared. Other fields are cleared
		// at instance 1 only when instance 2 holds null.
		if ((object)pId != (object)Item.FieldLinks && (object)pId != (object)Item.FieldTag && (object)pId != (object)Item.FieldDateTouched && !IsIndexed(pId) && pRow[pId, (ValueInstance)2] == null)
		{
			pRow[pId, (ValueInstance)1] = null;
		}
	}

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
		// Every index of the item's dotted type must be present in the row; missing indexed fields
		// get DBNull at instance 2 so the index still receives a value.
		for (int i = 0; i < array.Length; i++)
		{
			IndexInformation indexInformation = array[i];
			if (!((IDictionary)pRow).Contains(indexInformation.FieldId))
			{
				pRow[indexInformation.FieldId, (ValueInstance)2] = DBNull.Value;
			}
		}
	}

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

	public unsafe static m* ips(m* pThis, IDisposable t)
	{
		GCHandle pGCHandle = (GCHandle)new IntPtr(*(int*)pThis);

		// Store the object in the target field
		pGCHandle.Target = t;

		return pThis;
	}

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

	public unsafe static Odb.IPropset** ipv(fo* pThis)
	{
		ecv(pThis);
		return (Odb.IPropset**)pThis;
	}

	public unsafe static Odb.IObjProp* ipw(fd* pThis)
	{
		return (Odb.IObjProp*)(*(int*)pThis);
	}

	public unsafe static Prs.jr* efh(Prs.jr* pThis, dq* rString)
	{
		*(int*)pThis = 0;
		// Offset 8 holds the current position and offset 4 the end returned by eem. ipx reports
		// empty when the two are equal.
		ushort* text = (ushort*)(*(int*)rString);
		*(ushort**)((byte*)pThis + 8) = text;
		*(ushort**)((byte*)pThis + 4) = eem(*(ushort**)((byte*)pThis + 8), (byte*)text + ebn(rString) * 2);
		*(int*)((byte*)pThis + 12) = 0;
		*(int*)((byte*)pThis + 16) = 0;
		return pThis;
	}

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

	public unsafe static void iqc(ml* pThis)
	{
		// A zero field means nothing is held, so epr is called only for a non-zero value, and the
		// field is zeroed after so a repeat call does nothing.
		uint num = (uint)(*(int*)pThis);
		if (num != 0u)
		{
			epr(num);
			*(int*)pThis = 0;
		}
	}

	public static double iqd(double f)
	{
		if (f >= 0.0)
		{
			return f;
		}
		// Negative values keep their whole-day part and flip the fraction. For -1.25: floor is -2,
		// giving -2 + 1.25 - 2 = -2.75.
		double num = Math.Floor(f);
		return num - f + num;
	}

	public unsafe static int iqe(CWxTime* pThis)
	{
		int result;
		// Result 2 for exactly zero, 0 for a non-negative number that is not NaN, and 1 for NaN or
		// a negative value.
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
		// Values classified as 1 are refused before conversion, and the result is false.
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
		return new DateTime((int)iqg(dtTime), (int)iqh(dtTime), (int)iqi(dtTime), (int)iqj(dtTime), (int)iqk(dtTime), (int)iql(dtTime), (int)iqm(dtTime));
	}

	public unsafe static CSpitfireConnector* UnmanagedConnector(Database pDatabase)
	{
		SpitfireDataStore spitfireDataStore = pDatabase as SpitfireDataStore;
		if (spitfireDataStore != null)
		{
			return spitfireDataStore.UnmanagedConnector();
		}
		return null;
	}

	public static void NotifyDirtyStatusChanged(Database pDatabase, [MarshalAs(UnmanagedType.U1)] bool bDirty)
	{
		SpitfireDataStore spitfireDataStore = pDatabase as SpitfireDataStore;
		if (spitfireDataStore != null)
		{
			if (bDirty)
			{
				spitfireDataStore.ReportDatabaseDirtied();
			}
			else
			{
				spitfireDataStore.ReportDatabaseFlushed();
			}
		}
	}

	public static void NotifyIndexing(Database pDatabase, ItemId pItemId, [MarshalAs(UnmanagedType.U1)] bool bIndexingCompleted)
	{
		SpitfireDataStore spitfireDataStore = pDatabase as SpitfireDataStore;
		if (spitfireDataStore != null)
		{
			if (bIndexingCompleted)
			{
				spitfireDataStore.ReportItemIndexingCompleted(pItemId);
			}
			else
			{
				spitfireDataStore.ReportItemIndexing(pItemId);
			}
		}
	}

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
		uint num = (uint)(*(int*)pThis);
		if (num != 0u)
		{
			// The object is disposed and deleted only when jjn returns zero; in every case the
			// field is cleared.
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

	public unsafe static int irh(CComStreamOnManagedStream* pThis, IStream* pstm, _ULARGE_INTEGER cb, _ULARGE_INTEGER* pcbRead, _ULARGE_INTEGER* pcbWritten)
	{
		// These stream operations all return the same fixed failure HRESULT rather than doing any
		// work.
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
			// The 72-byte STATSTG is cleared first, so every field except the size at offset 8
			// stays zero. The size comes from the wrapped managed stream's Length.
			memset(pstatstg, 0, 72u);
			*(long*)((byte*)pstatstg + 8) = isg((agk*)((byte*)pThis + 8)).Length;
		}
		catch (Exception e)
		{
			// Exceptions must not cross the COM boundary, so they are turned into an HRESULT.
			return Marshal.GetHRForException(e);
		}
		return 0;
	}

	public unsafe static int irn(CComStreamOnManagedStream* pThis, IStream** ppstm)
	{
		return -2147467263;
	}

	public unsafe static void irp(CComStreamOnManagedStream* pThis, Stream stream)
	{
		// An 8192-byte buffer is stored in the handle at offset 12, and the stream in the handle
		// at offset 16.
		byte[] array = new byte[0x2000];
		array.Initialize();
		isa((agj*)((byte*)pThis + 12), array);
		isf((agk*)((byte*)pThis + 16), stream);
	}

	public unsafe static CWxBytes* ObjectToBytes(CWxBytes* pThis, Type pType, object pObject)
	{
		// A null object gives an empty byte field (0 at offset 0); BytesToObject maps an empty
		// field back to null.
		if (pObject == null)
		{
			*(int*)pThis = 0;
			return pThis;
		}
		IPersist persist = pObject as IPersist;
		if (persist == null)
		{
			throw new ApplicationException(string.Format("Field of type {0} cannot store types of {1} because it does not support the Garviria.Data.IPersist interface!", pType.ToString(), pObject.GetType().ToString()));
		}
		UnmanageBytes(pThis, persist.Persist());
		return pThis;
	}

	public unsafe static object BytesToObject(Type pType, CWxBytes* bytData)
	{
		if (ili(bytData) < 1u)
		{
			return null;
		}
		byte[] param = ManageBytes(bytData);
		// FlattenHierarchy lets a public static factory inherited from a base type be found as
		// well.
		MethodInfo method = pType.GetMethod("CreateFromPersistedBytes", BindingFlags.Static | BindingFlags.Public | BindingFlags.FlattenHierarchy, null, new Type[]
		{
			typeof(byte[])
		}, null);
		if (method == null)
		{
			throw new ApplicationException(string.Format("{0} can't be unpersisted from the database because it has no static public method called \"CreateFromPersistedBytes\" which takes byte[]!", pType.ToString()));
		}
		return method.Invoke(null, new object[]
		{
			param
		});
	}

	public unsafe static CWxVariant* EnumToVariant(CWxVariant* pThis, Type pType, object pEnumValue)
	{
		Type underlyingType = Enum.GetUnderlyingType(pType);
		// The enum is stored as its underlying integer type; VariantToEnum reverses this with
		// Enum.ToObject.
		object pPropertyValue = Convert.ChangeType(pEnumValue, underlyingType);
		PropertyValueAsVariant(pThis, null, underlyingType, pPropertyValue);
		return pThis;
	}

	public unsafe static object VariantToEnum(Type pType, tagVARIANT* pvtValue)
	{
		Type underlyingType = Enum.GetUnderlyingType(pType);
		object pPropertyValue = VariantAsPropertyValue(null, underlyingType, pvtValue);
		return Enum.ToObject(pType, pPropertyValue);
	}

	public static Type VariantType(uint type)
	{
		switch (type)
		{
		case 2u:
			return typeof(short);
		case 3u:
		case 22u:
			return typeof(int);
		case 4u:
			return typeof(float);
		case 5u:
		case 7u:
			return typeof(double);
		case 8u:
		case 30u:
		case 31u:
		// 65544 and 65566 are 8 and 30 with the 0x1000 vector flag (4096) added, and still map to
		// string; 65608 is 72 plus that flag. Any unlisted type gives DBNull.
		case 65544u:
		case 65566u:
			return typeof(string);
		case 11u:
			return typeof(bool);
		case 16u:
			return typeof(sbyte);
		case 17u:
			return typeof(byte);
		case 18u:
			return typeof(ushort);
		case 19u:
		case 23u:
			return typeof(uint);
		case 20u:
			return typeof(long);
		case 21u:
		case 64u:
			return typeof(ulong);
		case 72u:
		case 65608u:
			return typeof(Guid);
		case 4095u:
		case 69631u:
			return typeof(byte[]);
		}
		return typeof(DBNull);
	}

	public unsafe static dq* UndefinedOriginalFieldName(dq* pThis, FieldId fieldid)
	{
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
			// The first attribute assignable to the requested type wins, subclasses included.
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
		isu(pThis);
		return (ISequentialStream**)pThis;
	}

	public unsafe static int _DllGetClassObject(_GUID* rclsid, _GUID* riid, void** ppv)
	{
		Monitor.Enter(typeof(WxLibrary));
		// Initialization runs once under a lock on the WxLibrary type, so concurrent first calls
		// cannot both run Initialize.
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
		// Terminate runs only when the native side reports it can unload (0). Clearing the flag
		// lets a later class-object request run Initialize again.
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
