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

// The link, row, value and page-file helpers that the managed Spitfire classes call, then the
// functions those helpers call in turn.
internal static partial class Module
{
	public static Link[] RemoveAutomaticRootLink(Link[] links, Database pDatabase)
	{
		// Only when a non-automatic active strong link to the item exists is the automatic root
		// link dropped; otherwise the array is returned unchanged, the same instance.
		if (NonAutomaticActiveStrongLinksToItemExist(links))
		{
			ArrayList keptLinks = new ArrayList();
			for (int i = 0; i < links.Length; i++)
			{
				// A link is dropped only if all three match: link type Parent, target is its
				// database's root item, and the tag is the automatic root link tag. Root links
				// with any other tag are kept.
				if (links[i].LinkType != LinkType.Parent || links[i].ItemId != links[i].ItemId.Database.RootItem || links[i].Tag != Internal.AutomaticRootLinkTag)
				{
					keptLinks.Add(links[i]);
				}
			}
			return (Link[])keptLinks.ToArray(typeof(Link));
		}
		return links;
	}

	public static Link[] AddAutomaticRootLink(Link[] links, Database pDatabase)
	{
		// Adds the automatic root link only when no active strong reverse link exists, so an item
		// with no parent stays attached to the root. The result has one more element than the
		// input, with the new link last.
		if (!ActiveStrongReverseLinksToItemExist(links))
		{
			Link[] withRootLink = new Link[links.Length + 1];
			int i;
			for (i = 0; i < links.Length; i++)
			{
				withRootLink[i] = links[i];
			}
			// Type Parent, the automatic root link tag and a null sort key mirror the three conditions
			// RemoveAutomaticRootLink tests, so that it can later remove exactly this link.
			withRootLink[i] = new Link(LinkType.Parent, Internal.AutomaticRootLinkTag, null, pDatabase.RootItem);
			return withRootLink;
		}
		return links;
	}

	public static string StripQuotes(string @in)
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
				text = text.Substring(0, text.Length - 1);
			}
		}
		return text;
	}

	public unsafe static ItemId[] GetActiveLinkedItems(Link[] links, LinkType type)
	{
		ArrayList directItems = new ArrayList();
		for (int i = 0; i < links.Length; i++)
		{
			if (links[i].IsActive && links[i].LinkType == type)
			{
				directItems.Add(links[i].ItemId);
			}
		}
		// Walks a copy that grows while iterating; items appended by AddActiveLinkedItems are visited
		// later in the same loop, giving the transitive closure over links of the given type.
		// Contains keeps each item once, which also stops cycles from looping forever.
		ArrayList allItems = new ArrayList(directItems);
		for (int j = 0; j < allItems.Count; j++)
		{
			ItemId itemId = (ItemId)allItems[j];
			// Only items already stored in the database are expanded; new items contribute only
			// themselves.
			if (itemId.ExistsInDatabase)
			{
				ArrayList linkedItems = new ArrayList();
				AddActiveLinkedItems(linkedItems, itemId, type);
				foreach (ItemId item in linkedItems)
				{
					if (!allItems.Contains(item))
					{
						allItems.Add(item);
					}
				}
			}
		}
		return (ItemId[])allItems.ToArray(typeof(ItemId));
	}

	public static void SetDeferredLinkFields(Row pRow, Link[] links)
	{
		DeferredSpitfireProperties deferredSpitfireProperties = new DeferredSpitfireProperties((ItemId)pRow[Item.FieldItemId], links);
		// Both fields get their own delegate from the same deferred object, so ancestors and
		// descendants are computed on demand from the same link set.
		pRow[Item.FieldActiveAncestors, ValueInstance.Self] = deferredSpitfireProperties.CreateDelegate();
		pRow[Item.FieldActiveDescendants, ValueInstance.Self] = deferredSpitfireProperties.CreateDelegate();
	}

	public static void ReplaceChangeRow(ArrayList pChangeData, ItemId pItemId, Row pRowData)
	{
		if (pItemId.ExistsInDatabase)
		{
			SpitfireItemId spitfireItemId = (SpitfireItemId)pItemId.DatabaseItemId;
		}
		else
		{
			LocalItemId.GetLocalItemId(pRowData, ValueInstance.V1);
		}
		SpitfireDataStore spitfireDataStore = (SpitfireDataStore)pItemId.Database;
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
		Row oldRow = (Row)pChangeData[i];
		// Instances 1 and 2 of the links field are read from the old row before it is replaced,
		// then copied into the new row so those link values survive the replacement.
		object linksV1 = GetRowValue(oldRow, Item.FieldLinks, ValueInstance.V1);
		object linksV2 = GetRowValue(oldRow, Item.FieldLinks, ValueInstance.V2);
		pChangeData[i] = pRowData;
		LocalItemId.TransferLocalItemId(oldRow, pRowData);
		pRowData[Item.FieldLinks, ValueInstance.V1] = linksV1;
		pRowData[Item.FieldLinks, ValueInstance.V2] = linksV2;
	}

	public static void FillRequestedFields(Row pRow, Link[] links, ItemId pItemId, [MarshalAs(UnmanagedType.U1)] bool bIdRequested, [MarshalAs(UnmanagedType.U1)] bool bLinksRequested, ValueInstance instance)
	{
		if (bLinksRequested)
		{
			pRow[Item.FieldLinks, instance] = links;
			SetDeferredLinkFields(pRow, links);
		}
		if (!bIdRequested)
		{
			// Clears instances 2 and 1 of the item id when the caller did not ask for it. Instance
			// 0 is left in place.
			pRow[Item.FieldItemId, ValueInstance.V2] = null;
			pRow[Item.FieldItemId, ValueInstance.V1] = null;
		}
	}

	public unsafe static void FillRequestedFields(Row pRow, [MarshalAs(UnmanagedType.U1)] bool bIdRequested, [MarshalAs(UnmanagedType.U1)] bool bLinksRequested)
	{
		ItemId itemId = (ItemId)GetRowValue(pRow, Item.FieldItemId, ValueInstance.Self);
		Link[] links = null;
		if (bLinksRequested)
		{
			ArrayList itemLinks = new ArrayList();
			CSpitfireConnector connector = ((SpitfireDataStore)itemId.Database).UnmanagedConnector();
			// Offset 12 of the native connector is passed to GetItemLinks together with the item id to
			// fill the link list.
			GetItemLinks(connector.m_pFolder, itemLinks, itemId);
			links = (Link[])itemLinks.ToArray(typeof(Link));
		}
		FillRequestedFields(pRow, links, itemId, bIdRequested, bLinksRequested, ValueInstance.Self);
	}

	public static Item FindChangedItem(ArrayList pChangeData, ItemId pItemId)
	{
		for (int i = 0; i < pChangeData.Count; i++)
		{
			Row row = (Row)pChangeData[i];
			// Compares by reference, so only the identical ItemId instance matches. Returns null
			// when no queued row matches.
			if ((ItemId)GetRowValue(row, Item.FieldItemId, ValueInstance.Self) == pItemId)
			{
				return Item.Load(row);
			}
		}
		return null;
	}

	public static CSpitfireConnector UnmanagedConnector(Database pDatabase)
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

	public static object BytesToObject(Type pType, byte[] bytData)
	{
		if (bytData.Length < 1)
		{
			return null;
		}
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
			bytData
		});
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

    [return: MarshalAs(UnmanagedType.U1)]
    public static bool ActiveStrongReverseLinksToItemExist(Link[] links)
    {
        for (int i = 0; i < links.Length; ++i)
        {
            if (links[i].IsActiveStrong && links[i].IsSuperior)
                return true;
        }
        return false;
    }

    public static ItemId InternalToItemId(Database pDatabase, uint unItemId)
    {
        SpitfireDataStore spfDataStore = pDatabase as SpitfireDataStore;
        if (spfDataStore == null)
            return null;
        return spfDataStore._InternalToItemId(unItemId);
    }

    public static uint ItemIdToInternal(ItemId pItemId)
    {
        SpitfireDataStore spfDataStore = pItemId.Database as SpitfireDataStore;
        if (spfDataStore == null)
            return 0u;
        else
            return spfDataStore._ItemIdToInternal(pItemId);
    }

    public static void BeginDelete(ItemId pItemId, Guid globalItemId)
    {
        SpitfireDataStore spfDataStore = pItemId.Database as SpitfireDataStore;
        if (spfDataStore != null)
        {
            spfDataStore.BeginDelete(pItemId, globalItemId);
        }
    }

    public static void PersistItemId(ItemId pItemId, uint unItemId)
    {
        SpitfireDataStore spfDataStore = pItemId.Database as SpitfireDataStore;
        if (spfDataStore != null)
        {
            spfDataStore.PersistItemId(pItemId, unItemId);
        }
    }

    /// <summary>
    /// Same rules as the overload above, except that managed link arrays are stored as they are,
    /// without conversion.
    /// </summary>
    public static void UpdateItemChangeCollection(ArrayList pChangeData, ItemId pItemId, Link[] oldLinks, Link[] newLinks)
    {
        uint unId = ((SpitfireItemId)pItemId.DatabaseItemId).m_unFolderEntryNumber;
        int i = 0;
        for (; i < pChangeData.Count; ++i)
        {
            Row row = (Row)pChangeData[i];
            if (object.Equals(pItemId, row[Item.FieldItemId]))
                break;
        }
        if (i >= pChangeData.Count)
        {
            Row newRow = new Row();
            newRow[Item.FieldItemId, ValueInstance.V1] = pItemId;
            i = pChangeData.Add(newRow);
        }
        Row pairOrItem = (Row)pChangeData[i];
        object pOldValueObj = pairOrItem[Item.FieldLinks, ValueInstance.V1];
        if (pOldValueObj == null || pOldValueObj == DBNull.Value)
        {
            if (oldLinks != null)
            {
                LocalItemId.SetLocalItemId(pairOrItem, ValueInstance.V1, ActiveStrongReverseLinksToItemExist(oldLinks) ? unId : 0u);
                pairOrItem[Item.FieldLinks, ValueInstance.V1] = oldLinks;
            }
        }
        if (newLinks == null)
        {
            Link[] links = new Link[0];
            pairOrItem[Item.FieldLinks, ValueInstance.V2] = links;
            LocalItemId.SetLocalItemId(pairOrItem, ValueInstance.V2, 0u);
        }
        else
        {
            pairOrItem[Item.FieldLinks, ValueInstance.V2] = newLinks;
            LocalItemId.SetLocalItemId(pairOrItem, ValueInstance.V2, ActiveStrongReverseLinksToItemExist(newLinks) ? unId : 0u);
        }
    }

	public static void CheckOpenState(CSpitfireSharedStream pThis) {
		if (pThis.m_bOpen == 0) {
			throw new ObjectDisposedException("The Spitfire Blob has been disposed!");
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static bool FreeStreamIfNeeded() {
		return CanFreeStream();
	}

	public static void CloseSpitfireBlobs(CPageMgr pPageFile) {
		CloseBlobs(pPageFile);
	}

	// ---- What the helpers above and the managed classes call ----

	/// <summary>
	/// The managed page file keeps no stream data that could be let go.
	/// </summary>
	public static bool CanFreeStream()
	{
		return false;
	}

	/// <summary>
	/// Closes every blob stream handed out over the page file: reading one afterwards throws.
	/// </summary>
	public static void CloseBlobs(CPageMgr pPageFile)
	{
		if (pPageFile == null)
			return;
		lock (pPageFile.m_pLock)
		{
			foreach (CSpitfireSharedStream pStream in pPageFile.m_pOpenStreams)
				pStream.m_bOpen = 0;
			pPageFile.m_pOpenStreams.Clear();
		}
	}

	public static void BeginPageFileTransaction(CPageMgr pPageFile)
	{
		pPageFile.BeginTransaction();
	}

	public static void EndPageFileTransaction(CPageMgr pPageFile)
	{
		pPageFile.EndTransaction();
	}

	public static uint CSpitfireConnector_GetDataFormatVersion(CSpitfireConnector pConnector)
	{
		return pConnector.m_pPageMgr.m_unVersion;
	}

	/// <summary>
	/// The value of a field at an instance as the row holds it.
	/// </summary>
	public static object GetRowValue(Row pRow, FieldId pId, ValueInstance instance)
	{
		return pRow[pId, instance];
	}

	/// <summary>
	/// True when an active strong link to a superior item other than the automatic root link exists.
	/// </summary>
	public static bool NonAutomaticActiveStrongLinksToItemExist(Link[] links)
	{
		for (int i = 0; i < links.Length; ++i)
		{
			if (links[i].IsActiveStrong && links[i].IsSuperior
				&& (links[i].ItemId != links[i].ItemId.Database.RootItem || links[i].Tag != Internal.AutomaticRootLinkTag))
				return true;
		}
		return false;
	}

	/// <summary>
	/// Adds the items that the stored item links to by active links of the type (one step).
	/// </summary>
	public static void AddActiveLinkedItems(ArrayList pList, ItemId pItemId, LinkType type)
	{
		ArrayList pLinks = new ArrayList();
		GetItemLinks(((SpitfireDataStore)pItemId.Database).RootFolder(), pLinks, pItemId);
		foreach (Link pLink in pLinks)
		{
			if (pLink.IsActive && pLink.LinkType == type)
				pList.Add(pLink.ItemId);
		}
	}

	/// <summary>
	/// Fills the list with the links that the folder holds for the item.
	/// </summary>
	public static void GetItemLinks(CPFFolder pFolder, ArrayList pLinks, ItemId pItemId)
	{
		SpitfireDataStore pDataStore = (SpitfireDataStore)pItemId.Database;
		lock (pDataStore.PageFile().m_pLock)
		{
			CPFEntry pEntry = pFolder.Lookup(pDataStore._ItemIdToInternal(pItemId));
			if (pEntry != null)
				pLinks.AddRange(pDataStore._ManageLinks(pEntry.m_pLinks));
		}
	}

	public static Type VariantType(tagVARIANT pvtValue)
	{
		return VariantType(pvtValue.vt);
	}

	/// <summary>
	/// The variant's value as a value of the type.
	/// </summary>
	public static object VariantAsPropertyValue(SpitfireDataStore pDataStore, Type pType, tagVARIANT pvtValue)
	{
		if (pType == typeof(DBNull) || pvtValue.m_pValue == null)
			return DBNull.Value;
		// The engine keeps a date (type 7) as a DateTime, which is not converted to a double.
		if (pType.IsInstanceOfType(pvtValue.m_pValue) || pvtValue.m_pValue is DateTime)
			return pvtValue.m_pValue;
		return Convert.ChangeType(pvtValue.m_pValue, pType, System.Globalization.CultureInfo.InvariantCulture);
	}

	/// <summary>
	/// Marks whether the row's item had stored files (blobs) before this change: true except for
	/// an item just created.
	/// </summary>
	public static void SetHasFiles(Row pRow, bool bHasFiles)
	{
		pRow[SpitfireDataStore.FieldHasFiles, ValueInstance.Self] = bHasFiles;
	}
}
