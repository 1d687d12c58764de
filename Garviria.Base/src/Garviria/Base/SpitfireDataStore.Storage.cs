using System;
using System.Collections;
using System.IO;
using System.IO.Compression;
using System.Threading;
using Garviria.Data;
using Garviria.PlugIn;

namespace Garviria.Base
{
	/// <summary>
	/// Storing, loading, deleting and finding items in the data store's folder of the page file, the
	/// background term parsing queue and the full-text rebuild, over the managed storage engine.
	/// </summary>
	internal partial class SpitfireDataStore
	{
		/// <summary>
		/// Set in a change row: whether the item had stored files before the change.
		/// </summary>
		internal static readonly FieldId FieldHasFiles = FieldId.Register(new DottedType("Spitfire"), "Spitfire:HasFiles", typeof(bool));

		private CPFFolder _Folder()
		{
			if (m_pUnmanagedConnector == null || m_pUnmanagedConnector.m_pFolder == null)
				throw new ObjectDisposedException(m_pId, "The Spitfire database is closed.");
			return m_pUnmanagedConnector.m_pFolder;
		}

		/// <summary>
		/// Fields that are not stored as values: the id, the links (kept apart) and what is worked
		/// out from them.
		/// </summary>
		private static bool _IsComputedField(FieldId id)
		{
			return id == Item.FieldItemId || id == Item.FieldLinks || id == Item.FieldActiveAncestors
				|| id == Item.FieldActiveDescendants || id == FieldHasFiles || id.Name == "Spitfire:LocalItemId";
		}

		#region values

		private object _UnmanageValue(object pValue)
		{
			if (pValue is UndefinedFieldValueContainer)
				return ((UndefinedFieldValueContainer)pValue).GetValue();
			if (pValue is ItemId)
			{
				ItemId pItemId = (ItemId)pValue;
				return new CItemRef(_ItemIdToInternal(pItemId), pItemId.GlobalItemId);
			}
			if (pValue is Link[])
				return _UnmanageLinks((Link[])pValue);
			if (pValue is Blob)
			{
				MemoryStream pData = new MemoryStream();
				using (Stream pStream = ((Blob)pValue).Open(BlobAccess.Read, FileShare.Read))
				{
					byte[] abyBuffer = new byte[0x2000];
					int nRead;
					while ((nRead = pStream.Read(abyBuffer, 0, abyBuffer.Length)) > 0)
						pData.Write(abyBuffer, 0, nRead);
				}
				MemoryStream pZipped = new MemoryStream();
				using (DeflateStream pZip = new DeflateStream(pZipped, CompressionMode.Compress, true))
					pData.WriteTo(pZip);
				// A blob is kept zipped when that makes it smaller.
				CSpitfireSharedStream pShared = pZipped.Length < pData.Length
					? new CSpitfireSharedStream(pZipped.ToArray(), true)
					: new CSpitfireSharedStream(pData.ToArray(), false);
				PageFile().m_pOpenStreams.Add(pShared);
				return pShared;
			}
			CWxVariant.TypeOf(pValue);	// throws for a value the page file cannot hold
			return pValue;
		}

		private object _ManageValue(FieldId pFieldId, object pValue)
		{
			if (pValue is CSpitfireSharedStream)
			{
				CSpitfireSharedStream pShared = (CSpitfireSharedStream)pValue;
				if (pShared.m_bZipped)
					return new DeferredZipBlob(new SpitfireBlob(pShared)).CreateDelegate();
				return new SpitfireBlob(pShared);
			}
			if (pValue is CItemRef)
				return _ManageItemId(((CItemRef)pValue).m_unItem, ((CItemRef)pValue).m_guidItem);
			if (pValue is CLinkData[])
				return _ManageLinks(new ArrayList((CLinkData[])pValue));
			if (_HasAttribute(pFieldId, typeof(FieldUndefinedAttribute)))
			{
				CWxVariant pVariant = new CWxVariant(CWxVariant.TypeOf(pValue), pValue);
				return UndefinedFieldValueContainer.IsSupported(pVariant) ? new UndefinedFieldValueContainer(this, pVariant) : null;
			}
			return pValue;
		}

		/// <summary>
		/// The field of a stored name; a name no type declares gets an undefined field.
		/// </summary>
		private static FieldId _FieldFromName(string pName)
		{
			FieldId pFieldId = FieldId.FromName(pName);
			if (pFieldId == null)
				pFieldId = FieldId.Register(new DottedType("Spitfire.Undefined"), pName, typeof(UndefinedFieldValueContainer), null,
					new Attribute[] { new FieldUndefinedAttribute(pName) });
			return pFieldId;
		}

		private static bool _HasAttribute(FieldId pFieldId, Type pAttributeType)
		{
			foreach (Attribute pAttribute in pFieldId.Attributes)
				if (pAttributeType.IsInstanceOfType(pAttribute))
					return true;
			return false;
		}

		private ItemId _ManageItemId(uint unItem, Guid guidItem)
		{
			if (unItem == UInt32.MaxValue)
				return RootItem;
			CPFFolder pFolder = _Folder();
			object pEntry = pFolder.m_pGlobalIds[guidItem];
			if (pEntry != null)
				return _InternalToItemId((uint)pEntry, guidItem);
			return GetItemId(guidItem);
		}

		private CLinkData[] _UnmanageLinks(Link[] links)
		{
			CLinkData[] aLinks = new CLinkData[links.Length];
			for (int i = 0; i < links.Length; i++)
			{
				uint unItem = _ItemIdToInternal(links[i].ItemId);
				aLinks[i] = new CLinkData((int)links[i].LinkType, links[i].Tag as string,
					links[i].SortKey == null ? null : links[i].SortKey.Key, unItem, links[i].ItemId.GlobalItemId);
			}
			return aLinks;
		}

		internal Link[] _ManageLinks(ICollection pLinks)
		{
			ArrayList pResult = new ArrayList();
			foreach (CLinkData pLink in pLinks)
			{
				ItemId pItemId = _ManageItemId(pLink.m_unItem, pLink.m_guidItem);
				// Tags are interned so that the automatic root link's tag is the SDK's own object again.
				Link pManaged = new Link((LinkType)pLink.m_nType, pLink.m_pTag == null ? null : String.Intern(pLink.m_pTag), pLink.m_pSortKey == null ? null : new SortKey((string)pLink.m_pSortKey), pItemId);
				// A link to an item that is no longer stored stays, inactive.
				pManaged.IsActive = pItemId == RootItem || pItemId.ExistsInDatabase;
				pResult.Add(pManaged);
			}
			return (Link[])pResult.ToArray(typeof(Link));
		}

		/// <summary>
		/// The link type the linked-to item keeps for a link: parent and child answer each other,
		/// references are kept on both sides; other links have none.
		/// </summary>
		private static int _ReverseLinkType(int nType)
		{
			switch ((LinkType)nType)
			{
				case LinkType.Parent: return (int)LinkType.Child;
				case LinkType.Child: return (int)LinkType.Parent;
				case LinkType.Reference: return (int)LinkType.Reference;
			}
			return 0;
		}

		private static bool _IsAutomaticRootLink(CLinkData pLink)
		{
			return pLink.m_unItem == UInt32.MaxValue && pLink.m_pTag == (string)Internal.AutomaticRootLinkTag;
		}

		#endregion

		#region items

		/// <summary>
		/// Stores the row's item: its fields (the row's values replace the stored ones, DBNull
		/// removes one; a row that has all fields replaces them all) and its links, kept on both
		/// sides. Reports the change (added or updated) and queues the item's term parsing.
		/// </summary>
		internal ItemId _StoreRow(Row pRow)
		{
			ItemId pItemId = pRow[Item.FieldItemId] as ItemId;
			if (pItemId == null)
				throw new ArgumentException("The item has no item id.");
			if (m_bDisposed != 0)
				throw new ObjectDisposedException(m_pId, "The Spitfire database is closed.");
			if (pItemId.Database != this)
				pItemId = GetItemId(pItemId.GlobalItemId);

			ArrayList pChangeData = new ArrayList();
			TermIndexParser pParser = null;
			CPageMgr pPageFile = PageFile();
			lock (pPageFile.m_pLock)
			{
				CPFFolder pFolder = _Folder();
				CPFEntry pEntry = pFolder.Lookup(_ItemIdToInternal(pItemId));
				Row pChange = null;
				Link[] oldLinks = null;
				if (pEntry == null)
				{
					pEntry = pFolder.Add(pItemId.GlobalItemId);
					PersistItemId(pItemId, pEntry.m_unEntry);
				}
				else
				{
					oldLinks = _ManageLinks(pEntry.m_pLinks);
					pChange = _CreateChangeRow(pEntry, ValueInstance.Previous);
				}
				if (pChange == null)
					pChange = new Row();

				// fields
				if (pRow.HasAllFields)
					pEntry.m_pFields.Clear();
				RowEnumerator pFields = pRow.GetEnumerator();
				while (pFields.MoveNext())
				{
					FieldId pFieldId = pFields.FieldId;
					if (_IsComputedField(pFieldId))
						continue;
					object pValue = pRow[pFieldId];
					if (pValue == null || pValue is DBNull)
						pEntry.m_pFields.Remove(pFieldId.Name);
					else if (pFieldId == Item.FieldDottedType)
						pEntry.m_pDottedType = pValue.ToString();
					else
						pEntry.m_pFields[pFieldId.Name] = _UnmanageValue(pValue);
				}
				if (pEntry.m_pDottedType == null)
					throw new ArgumentException("The item has no dotted type.");

				// links: those of the row, else those stored; without a parent the item hangs from the root
				Link[] newLinks = pRow[Item.FieldLinks] as Link[];
				if (newLinks == null)
					newLinks = oldLinks == null ? new Link[0] : oldLinks;
				newLinks = Module.AddAutomaticRootLink(newLinks, this);
				_SetLinks(pEntry, _UnmanageLinks(newLinks), pChangeData);
				pPageFile.m_bDirty = true;

				_FillChangeRow(pChange, pEntry, ValueInstance.Current);
				pChange[Item.FieldItemId, ValueInstance.V1] = pItemId;
				pChangeData.Insert(0, pChange);
				Module.UpdateItemChangeCollection(pChangeData, pItemId, oldLinks, newLinks);

				if (!m_bSuppressParsingAndTermIndexing && TermIndexTracker.TermIndexesForDottedType(new DottedType(pEntry.m_pDottedType)).Length > 0)
					pParser = new TermIndexParser(pEntry.m_unEntry, pChange, ValueInstance.Current,
						oldLinks == null ? Row.NoDocument : ValueInstance.Previous, this, pPageFile);
			}

			if (!pRow.IsReadOnly)
				pRow[Item.FieldItemId] = pItemId;
			if (pParser != null)
				pParser.Start();
			Module.NotifyDirtyStatusChanged(this, true);
			_ReportChangeNotifications(pChangeData, pItemId.GlobalItemId);
			return pItemId;
		}

		/// <summary>
		/// Sets the entry's links and keeps the linked items' answering links in step, adding a
		/// change row for each linked item whose links changed.
		/// </summary>
		private void _SetLinks(CPFEntry pEntry, CLinkData[] aNewLinks, ArrayList pChangeData)
		{
			CPFFolder pFolder = _Folder();
			ArrayList pOldLinks = pEntry.m_pLinks;
			pEntry.m_pLinks = new ArrayList(aNewLinks);

			// only the links that come or go change the other side
			Hashtable pTouched = new Hashtable();
			foreach (CLinkData pLink in pOldLinks)
				if (!_HoldsLink(pEntry.m_pLinks, pLink))
					_ReverseLink(pFolder, pEntry, pLink, false, pTouched);
			foreach (CLinkData pLink in aNewLinks)
				if (!_HoldsLink(pOldLinks, pLink))
					_ReverseLink(pFolder, pEntry, pLink, true, pTouched);

			foreach (DictionaryEntry pTouchedEntry in pTouched)
			{
				CPFEntry pOther = (CPFEntry)pTouchedEntry.Key;
				ItemId pOtherId = _InternalToItemId(pOther.m_unEntry, pOther.m_guid);
				Module.UpdateItemChangeCollection(pChangeData, pOtherId, _ManageLinks((ArrayList)pTouchedEntry.Value), _ManageLinks(pOther.m_pLinks));
				_FillChangeRow((Row)pChangeData[pChangeData.Count - 1], pOther, ValueInstance.Current);
			}
		}

		private static bool _HoldsLink(ArrayList pLinks, CLinkData pLink)
		{
			foreach (CLinkData pOther in pLinks)
				if (pOther.m_nType == pLink.m_nType && pOther.m_guidItem == pLink.m_guidItem && pOther.m_pTag == pLink.m_pTag)
					return true;
			return false;
		}

		private void _ReverseLink(CPFFolder pFolder, CPFEntry pEntry, CLinkData pLink, bool bAdd, Hashtable pTouched)
		{
			int nReverse = _IsAutomaticRootLink(pLink) ? 0 : _ReverseLinkType(pLink.m_nType);
			object pOtherNumber = pFolder.m_pGlobalIds[pLink.m_guidItem];
			if (nReverse == 0 || pOtherNumber == null)
				return;
			CPFEntry pOther = pFolder.Lookup((uint)pOtherNumber);
			if (pOther == pEntry)
				return;
			int nIndex = -1;
			for (int i = 0; i < pOther.m_pLinks.Count; i++)
			{
				CLinkData pOtherLink = (CLinkData)pOther.m_pLinks[i];
				if (pOtherLink.m_nType == nReverse && pOtherLink.m_guidItem == pEntry.m_guid && pOtherLink.m_pTag == pLink.m_pTag)
					nIndex = i;
			}
			if (bAdd == (nIndex >= 0))
				return;
			if (!pTouched.ContainsKey(pOther))
				pTouched[pOther] = new ArrayList(pOther.m_pLinks);
			if (bAdd)
			{
				ArrayList pLinks = new ArrayList(pOther.m_pLinks);
				pLinks.Add(new CLinkData(nReverse, pLink.m_pTag, pLink.m_pSortKey, pEntry.m_unEntry, pEntry.m_guid));
				// a parent link of the other item takes the place of its automatic root link
				if (nReverse == (int)LinkType.Parent)
					for (int i = pLinks.Count - 1; i >= 0; i--)
						if (_IsAutomaticRootLink((CLinkData)pLinks[i]))
							pLinks.RemoveAt(i);
				pOther.m_pLinks = pLinks;
			}
			else
			{
				ArrayList pLinks = new ArrayList(pOther.m_pLinks);
				pLinks.RemoveAt(nIndex);
				pOther.m_pLinks = new ArrayList(_UnmanageLinks(Module.AddAutomaticRootLink(_ManageLinks(pLinks), this)));
			}
		}

		private Row _CreateChangeRow(CPFEntry pEntry, ValueInstance instance)
		{
			Row pChange = new Row();
			_FillChangeRow(pChange, pEntry, instance);
			return pChange;
		}

		private void _FillChangeRow(Row pChange, CPFEntry pEntry, ValueInstance instance)
		{
			pChange[Item.FieldDottedType, instance] = new DottedType(pEntry.m_pDottedType);
			foreach (DictionaryEntry pField in pEntry.m_pFields)
			{
				FieldId pFieldId = _FieldFromName((string)pField.Key);
				object pValue = _ManageValue(pFieldId, pField.Value);
				if (pValue != null)
					pChange[pFieldId, instance] = pValue;
			}
		}

		/// <summary>
		/// The stored row of an item (all its fields, its links and what is worked out from them),
		/// or null when the item is not stored.
		/// </summary>
		internal Row _LoadRow(ItemId pItemId)
		{
			if (pItemId.Database != this)
				pItemId = GetItemId(pItemId.GlobalItemId);
			Row pRow = new Row();
			lock (PageFile().m_pLock)
			{
				CPFEntry pEntry = _Folder().Lookup(_ItemIdToInternal(pItemId));
				if (pEntry == null)
					return null;
				_FillChangeRow(pRow, pEntry, ValueInstance.Self);
			}
			pRow[Item.FieldItemId] = pItemId;
			Module.FillRequestedFields(pRow, true, true);
			pRow[Item.FieldLinks] = Module.RemoveAutomaticRootLink((Link[])pRow[Item.FieldLinks], this);
			pRow.HasAllFields = true;
			return pRow;
		}

		/// <summary>
		/// Deletes an item: it goes to the trash database first when the data store has one
		/// (BeginDelete), and its links and terms go with it.
		/// </summary>
		internal void _DeleteItem(ItemId pItemId, bool bToTrash)
		{
			if (pItemId.Database != this)
				pItemId = GetItemId(pItemId.GlobalItemId);
			if (!pItemId.ExistsInDatabase)
				return;
			if (bToTrash)
				Module.BeginDelete(pItemId, pItemId.GlobalItemId);

			ArrayList pChangeData = new ArrayList();
			lock (PageFile().m_pLock)
			{
				CPFFolder pFolder = _Folder();
				CPFEntry pEntry = pFolder.Lookup(_ItemIdToInternal(pItemId));
				if (pEntry == null)
					return;
				Row pChange = _CreateChangeRow(pEntry, ValueInstance.Previous);
				pChange[Item.FieldItemId, ValueInstance.V1] = pItemId;
				Link[] oldLinks = _ManageLinks(pEntry.m_pLinks);
				_SetLinks(pEntry, new CLinkData[0], pChangeData);
				pFolder.Remove(pEntry);
				PageFile().m_bDirty = true;
				pChangeData.Insert(0, pChange);
				Module.UpdateItemChangeCollection(pChangeData, pItemId, oldLinks, null);
			}
			UnpersistItemId(pItemId, pItemId.GlobalItemId);
			Module.NotifyDirtyStatusChanged(this, true);
			_ReportChangeNotifications(pChangeData, pItemId.GlobalItemId);
		}

		/// <summary>
		/// Before an item is deleted, a copy goes to the trash database of the data store, if any.
		/// </summary>
		public void BeginDelete(ItemId pItemId, Guid globalItemId)
		{
			if (TrashDatabase != null && TrashDatabase != this)
				_TransferItems(new ItemId[] { pItemId }, TrashDatabase, true, null);
		}

		/// <summary>
		/// The item and, unless only the item is asked for, the items below it by child links.
		/// </summary>
		internal ItemId[] _QueryForTransferOrDelete(ItemId pBaseItemId, ItemTransferOption transferOption)
		{
			Row pRow = _LoadRow(pBaseItemId);
			if (pRow == null)
				return new ItemId[0];
			ArrayList pItems = new ArrayList();
			pItems.Add(pRow[Item.FieldItemId]);
			if (transferOption != ItemTransferOption.ItemOnly)
				pItems.AddRange(Module.GetActiveLinkedItems((Link[])pRow[Item.FieldLinks], LinkType.Descendants));
			return (ItemId[])pItems.ToArray(typeof(ItemId));
		}

		/// <summary>
		/// Deletes the items for good, past the trash.
		/// </summary>
		internal void _PurgeItems(ItemId[] items, ItemOperationProgressCallback pProgress)
		{
			for (int i = 0; i < items.Length; i++)
			{
				_DeleteItem(items[i], false);
				if (pProgress != null)
					pProgress(100.0 * (i + 1) / items.Length);
			}
		}

		/// <summary>
		/// Copies the items into another database, keeping their global ids; an item already there
		/// is overwritten only when asked.
		/// </summary>
		internal void _TransferItems(ItemId[] items, Database pDestination, bool overwriteDependentItemCollisionsInDestination, ItemOperationProgressCallback pProgress)
		{
			for (int i = 0; i < items.Length; i++)
			{
				Row pRow = _LoadRow(items[i]);
				if (pRow != null)
				{
					ItemId pDestinationId = pDestination.GetItemId(items[i].GlobalItemId);
					if (overwriteDependentItemCollisionsInDestination || !pDestinationId.ExistsInDatabase)
					{
						Row pCopy = new Row();
						RowEnumerator pFields = pRow.GetEnumerator();
						while (pFields.MoveNext())
							if (!_IsComputedField(pFields.FieldId))
								pCopy[pFields.FieldId] = pFields.Value;
						pCopy[Item.FieldItemId] = pDestinationId;
						pCopy[Item.FieldLinks] = _TranslateLinks((Link[])pRow[Item.FieldLinks], pDestination);
						pCopy.HasAllFields = true;
						pDestination.SaveItem(Item.Load(pCopy));
					}
				}
				if (pProgress != null)
					pProgress(100.0 * (i + 1) / items.Length);
			}
		}

		/// <summary>
		/// The links as the destination database names the items; the automatic root link is left
		/// to the destination.
		/// </summary>
		private static Link[] _TranslateLinks(Link[] links, Database pDestination)
		{
			ArrayList pResult = new ArrayList();
			foreach (Link pLink in links)
			{
				if (pLink.Tag == Internal.AutomaticRootLinkTag)
					continue;
				ItemId pItemId = pLink.ItemId == pLink.ItemId.Database.RootItem
					? pDestination.RootItem : pDestination.GetItemId(pLink.ItemId.GlobalItemId);
				pResult.Add(new Link(pLink.LinkType, pLink.Tag, pLink.SortKey, pItemId));
			}
			return (Link[])pResult.ToArray(typeof(Link));
		}

		#endregion

		/// <summary>
		/// The stored items' rows that meet the query's condition, with the fields it selects and the
		/// item id. A term-indexed field named in the condition stands for the words of its document
		/// as the term index holds them, so [Field] CONTAINS 'word' finds the items by their terms.
		/// </summary>
		internal RowCollection _Query(SqlQueryWithParameters pQuery)
		{
			RowCollection pResult = new RowCollection();
			if (pQuery.Query.Where.IsMatchNone)
				return pResult;

			Hashtable pTermFields = new Hashtable();
			pQuery.Query.Where.Evaluate(new SqlEvaluateOperatorCallback(delegate(SqlOperator oper, Type nodeType, object[] operands)
			{
				foreach (object pOperand in operands)
					if (pOperand is FieldId && _HasAttribute((FieldId)pOperand, typeof(TermIndexedAttribute)))
						pTermFields[pOperand] = pOperand;
				return null;
			}), pQuery.Parameters);

			ArrayList pEntries;
			Hashtable pDocumentTerms = new Hashtable();
			lock (PageFile().m_pLock)
			{
				CPFFolder pFolder = _Folder();
				pEntries = new ArrayList(pFolder.m_pEntries.Values);
				if (pTermFields.Count > 0)
					foreach (DictionaryEntry pTerm in pFolder.m_pTerms)
						foreach (uint unEntry in (ArrayList)pTerm.Value)
						{
							if (pDocumentTerms[unEntry] == null)
								pDocumentTerms[unEntry] = new ArrayList();
							((ArrayList)pDocumentTerms[unEntry]).Add(pTerm.Key);
						}
			}

			Hashtable pDistinct = new Hashtable();
			SqlSelectEntry[] aEntries = Internal.SqlSelect_GetSelectEntries(pQuery.Query.Select);
			foreach (CPFEntry pEntry in pEntries)
			{
				Row pRow = _LoadRow(_InternalToItemId(pEntry.m_unEntry, pEntry.m_guid));
				if (pRow == null)
					continue;
				Row pEvaluated = pRow;
				if (pTermFields.Count > 0)
				{
					pEvaluated = pRow.Clone();
					ArrayList pTerms = (ArrayList)pDocumentTerms[pEntry.m_unEntry];
					foreach (FieldId pFieldId in pTermFields.Keys)
						pEvaluated[pFieldId] = pTerms == null ? new string[0] : (string[])pTerms.ToArray(typeof(string));
				}
				if (!pQuery.Query.Where.Evaluate(pEvaluated, pQuery.Parameters))
					continue;

				if (aEntries.Length == 0)
				{
					pResult.Add(pRow);
					continue;
				}
				Row pSelected = new Row();
				System.Text.StringBuilder pKey = new System.Text.StringBuilder();
				for (int i = 0; i < aEntries.Length; i++)
				{
					if (aEntries[i].ExpressionRoot != null)
						throw new QueryTooComplexException("Expressions not supported in SELECT clause.");
					pSelected[aEntries[i].FieldId] = pRow[aEntries[i].FieldId];
					pKey.Append(pRow[aEntries[i].FieldId]).Append('\0');
				}
				if (pQuery.Query.Select.Distinct)
				{
					if (pDistinct.ContainsKey(pKey.ToString()))
						continue;
					pDistinct[pKey.ToString()] = pKey;
				}
				else
				{
					pSelected[Item.FieldItemId] = pRow[Item.FieldItemId];
				}
				pResult.Add(pSelected);
			}
			return pResult;
		}

		#region IDatabase: the storage behind Database's GetItem, SaveItem, DeleteItem and Query

		Row IDatabase.Load(ItemId itemId, ColumnMap columns)
		{
			Row pRow = _LoadRow(itemId);
			if (pRow != null && columns != null)
			{
				Row pColumns = new Row();
				foreach (FieldId pFieldId in columns)
					if (pRow[pFieldId] != null)
						pColumns[pFieldId] = pRow[pFieldId];
				pColumns[Item.FieldItemId] = pRow[Item.FieldItemId];
				pRow = pColumns;
			}
			return pRow;
		}

		void IDatabase.Store(Row row)
		{
			_StoreRow(row);
		}

		void IDatabase.Delete(ItemId itemId)
		{
			_DeleteItem(itemId, true);
		}

		RowCollection IDatabase.Query(SqlQueryWithParameters query)
		{
			return _Query(query);
		}

		#endregion

		#region full-text index

		/// <summary>
		/// Queues a parser for the background thread, which is started when none runs. With the
		/// queue full, the parse runs at once on the caller's thread.
		/// </summary>
		internal void _QueueTermIndexParser(TermIndexParser pParser)
		{
			m_pDocumentParserMutex.WaitOne();
			try
			{
				if (m_unPendingDocuments.Value < m_nMaxDocumentsQueuedForParsing)
				{
					m_unPendingDocuments.Increment();
					m_pPendingBackgroundParsers.Enqueue(pParser);
					if (m_pDocumentParserThread == null)
					{
						m_pDocumentParserThread = new Thread(new ThreadStart(_ProcessBackgroundDocumentParsing));
						m_pDocumentParserThread.IsBackground = true;
						m_pDocumentParserThread.Name = "Spitfire document parsing";
						m_pDocumentParserThread.Start();
					}
					return;
				}
			}
			finally
			{
				m_pDocumentParserMutex.ReleaseMutex();
			}
			pParser.ParseIndexTerms();
		}

		/// <summary>
		/// The stored items holding every term of the text (words, any case).
		/// </summary>
		internal ItemId[] _FindTerms(string pText)
		{
			ArrayList pResult = null;
			lock (PageFile().m_pLock)
			{
				CPFFolder pFolder = _Folder();
				foreach (string pTerm in TermIndexParser.SplitTerms(pText))
				{
					ArrayList pDocuments = new ArrayList(pFolder.FindTerm(pTerm));
					if (pResult == null)
						pResult = pDocuments;
					else
						for (int i = pResult.Count - 1; i >= 0; i--)
							if (!pDocuments.Contains(pResult[i]))
								pResult.RemoveAt(i);
				}
				if (pResult == null)
					return new ItemId[0];
				ItemId[] aItems = new ItemId[pResult.Count];
				for (int i = 0; i < aItems.Length; i++)
					aItems[i] = _InternalToItemId((uint)pResult[i], pFolder.Lookup((uint)pResult[i]).m_guid);
				return aItems;
			}
		}

		/// <summary>
		/// Parses every stored item again into an empty term index.
		/// </summary>
		public void RebuildFullTextIndex(ItemOperationProgressCallback pProgress)
		{
			ArrayList pEntries;
			lock (PageFile().m_pLock)
			{
				CPFFolder pFolder = _Folder();
				pFolder.m_pTerms.Clear();
				PageFile().m_bDirty = true;
				pEntries = new ArrayList(pFolder.m_pEntries.Values);
			}
			for (int i = 0; i < pEntries.Count; i++)
			{
				CPFEntry pEntry = (CPFEntry)pEntries[i];
				if (TermIndexTracker.TermIndexesForDottedType(new DottedType(pEntry.m_pDottedType)).Length > 0)
				{
					Row pRow;
					lock (PageFile().m_pLock)
						pRow = _CreateChangeRow(pEntry, ValueInstance.Current);
					TermIndexParser pParser = new TermIndexParser(pEntry.m_unEntry, pRow, ValueInstance.Current, Row.NoDocument, this, PageFile());
					Module.BeginPageFileTransaction(PageFile());
					pParser.ParseIndexTerms();
					Module.EndPageFileTransaction(PageFile());
				}
				if (pProgress != null)
					pProgress(100.0 * (i + 1) / pEntries.Count);
			}
		}

		#endregion
	}
}
