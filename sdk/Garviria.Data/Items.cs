using System;
using System.Collections;
using Garviria.PlugIn;

namespace Garviria.Data
{
	/// <summary>
	/// A database's own key for an item; each database derives its kind. Two keys are the same
	/// item when they are Equal.
	/// </summary>
	[Serializable]
	public abstract class DatabaseItemId
	{
		public abstract override bool Equals(object pObject);
		public abstract override int GetHashCode();
	}

	/// <summary>
	/// The identity of an item: the database it belongs to, the database's key for it (none
	/// while it is not stored) and its global id. A database hands out one ItemId per item.
	/// </summary>
	public sealed class ItemId
	{
		/// <summary>
		/// Global id of the root item that every database has.
		/// </summary>
		public static readonly Guid UniversalRootItemGlobalId = new Guid("6f1b3a8e-0c52-4d7e-9a1f-2b7c5d4e3f10");

		private Database fDatabase;
		private DatabaseItemId fDatabaseItemId;
		private Guid fGlobalItemId;

		internal ItemId(Database pDatabase, DatabaseItemId pDatabaseItemId, Guid globalItemId)
		{
			fDatabase = pDatabase;
			fDatabaseItemId = pDatabaseItemId;
			fGlobalItemId = globalItemId;
		}

		/// <summary>
		/// A new item's id, not bound to any database yet (its Database is Database.Null).
		/// </summary>
		public static ItemId NewItemId()
		{
			return Database.Null.GetItemId(Guid.NewGuid());
		}

		public Database Database { get { return fDatabase; } }

		public DatabaseItemId DatabaseItemId
		{
			get { return fDatabaseItemId; }
			internal set { fDatabaseItemId = value; }
		}

		public Guid GlobalItemId
		{
			get { return fGlobalItemId; }
			internal set { fGlobalItemId = value; }
		}

		/// <summary>
		/// True once the item is stored in its database.
		/// </summary>
		public bool ExistsInDatabase { get { return fDatabaseItemId != null; } }

		public override string ToString()
		{
			if (fDatabaseItemId != null)
				return String.Format("{0}:{1}", fDatabase.Name, fDatabaseItemId);
			return String.Format("{0}:{1}", fDatabase.Name, fGlobalItemId);
		}
	}

	/// <summary>
	/// What a link means, seen from the item that holds it. Negative types point up to a
	/// superior item (Parent: the item's parent; the automatic link to the root item is a Parent
	/// link tagged Internal.AutomaticRootLinkTag), positive ones down; all but Any and Reference
	/// are strong (structural). The database keeps types -2 to 2.
	/// </summary>
	public enum LinkType
	{
		Parent = -1,
		Ancestors = Parent,
		Any = 0,
		Child = 1,
		Descendants = Child,
		Structural = Child,
		Reference = 2,
	}

	/// <summary>
	/// Orders the items linked to one item.
	/// </summary>
	[Serializable]
	public sealed class SortKey : IComparable
	{
		private string fKey;

		public SortKey(string key)
		{
			fKey = key == null ? "" : key;
		}

		public string Key { get { return fKey; } }

		public int CompareTo(object pObject)
		{
			SortKey pOther = pObject as SortKey;
			return pOther == null ? 1 : String.CompareOrdinal(fKey, pOther.fKey);
		}

		public override bool Equals(object pObject)
		{
			SortKey pOther = pObject as SortKey;
			return pOther != null && pOther.fKey == fKey;
		}

		public override int GetHashCode() { return fKey.GetHashCode(); }
		public override string ToString() { return fKey; }
	}

	/// <summary>
	/// A link from an item to another item.
	/// </summary>
	public sealed class Link
	{
		private LinkType fLinkType;
		private object fTag;
		private SortKey fSortKey;
		private ItemId fItemId;
		private bool fIsActive;

		public Link(LinkType linkType, object tag, SortKey sortKey, ItemId itemId)
		{
			fLinkType = linkType;
			fTag = tag;
			fSortKey = sortKey;
			fItemId = itemId;
			fIsActive = true;
		}

		public LinkType LinkType { get { return fLinkType; } }
		public object Tag { get { return fTag; } }
		public SortKey SortKey { get { return fSortKey; } }
		public ItemId ItemId { get { return fItemId; } }

		/// <summary>
		/// An inactive link is kept but no longer counts (the item it names was removed).
		/// </summary>
		public bool IsActive
		{
			get { return fIsActive; }
			set { fIsActive = value; }
		}

		/// <summary>
		/// An active structural link (Parent, Child, or another of the database's strong types).
		/// </summary>
		public bool IsActiveStrong
		{
			get { return fIsActive && fLinkType != LinkType.Reference && fLinkType != LinkType.Any; }
		}

		/// <summary>
		/// The link points up, to a superior item.
		/// </summary>
		public bool IsSuperior
		{
			get { return fLinkType < 0; }
		}

		public override bool Equals(object pObject)
		{
			Link pOther = pObject as Link;
			return pOther != null && pOther.fLinkType == fLinkType && Object.Equals(pOther.fItemId, fItemId)
				&& Object.Equals(pOther.fTag, fTag) && Object.Equals(pOther.fSortKey, fSortKey) && pOther.fIsActive == fIsActive;
		}

		public override int GetHashCode()
		{
			return (int)fLinkType ^ (fItemId == null ? 0 : fItemId.GetHashCode());
		}
	}

	/// <summary>
	/// An item: a row of field values with typed access to the fields every item has. Item
	/// types of plug-ins derive from it and are found by their dotted type.
	/// </summary>
	public class Item
	{
		public static readonly DottedType DottedTypeItem = new DottedType("Item");

		public static readonly FieldId FieldItemId = FieldId.Register(DottedTypeItem, "ItemId", typeof(ItemId));
		public static readonly FieldId FieldDottedType = FieldId.Register(DottedTypeItem, "DottedType", typeof(DottedType), null, new Attribute[] { new IndexedAttribute() });
		public static readonly FieldId FieldLinks = FieldId.Register(DottedTypeItem, "Links", typeof(Link[]));
		public static readonly FieldId FieldActiveAncestors = FieldId.Register(DottedTypeItem, "ActiveAncestors", typeof(ItemId[]));
		public static readonly FieldId FieldActiveDescendants = FieldId.Register(DottedTypeItem, "ActiveDescendants", typeof(ItemId[]));
		public static readonly FieldId FieldTag = FieldId.Register(DottedTypeItem, "Tag", typeof(string));
		public static readonly FieldId FieldDateTouched = FieldId.Register(DottedTypeItem, "DateTouched", typeof(DateTime), null, new Attribute[] { new IndexedAttribute() });
		public static readonly FieldId FieldNotes = FieldId.Register(DottedTypeItem, "Notes", typeof(Blob));
		public static readonly FieldId FieldHasNotes = FieldId.Register(DottedTypeItem, "HasNotes", typeof(bool), false, null);

		// DottedType to the Type of item class of that dotted type
		private static Hashtable sm_pItemTypes = new Hashtable();

		private Row fRow;

		/// <summary>
		/// A new item of the dotted type, with an id not yet stored in any database.
		/// </summary>
		public Item(DottedType dottedType)
		{
			fRow = new Row();
			fRow.HasAllFields = true;
			fRow[FieldItemId] = ItemId.NewItemId();
			fRow[FieldDottedType] = dottedType;
		}

		/// <summary>
		/// An item over the row's values.
		/// </summary>
		public Item(Row row)
		{
			if (row == null)
				throw new ArgumentNullException("row");
			fRow = row;
		}

		/// <summary>
		/// Makes the item for a row: an instance of the item class registered for the row's
		/// dotted type or the nearest type above it, else a plain Item.
		/// </summary>
		public static Item Load(Row row)
		{
			DottedType pType = row[FieldDottedType] as DottedType;
			Type pClass = null;
			lock (sm_pItemTypes)
			{
				for (; pType != null && pClass == null; pType = pType.Parent)
					pClass = (Type)sm_pItemTypes[pType];
			}
			if (pClass == null || pClass == typeof(Item))
				return new Item(row);
			return (Item)Activator.CreateInstance(pClass, new object[] { row });
		}

		/// <summary>
		/// Records the item class for a dotted type; it needs a constructor taking a Row.
		/// </summary>
		public static void RegisterItemType(DottedType dottedType, Type itemClass)
		{
			if (!typeof(Item).IsAssignableFrom(itemClass) || itemClass.GetConstructor(new Type[] { typeof(Row) }) == null)
				throw new ArgumentException(String.Format("{0} is not an item class with a constructor taking a Row.", itemClass));
			lock (sm_pItemTypes)
			{
				sm_pItemTypes[dottedType] = itemClass;
			}
		}

		public Row Row { get { return fRow; } }

		public ItemId ItemId
		{
			get { return fRow[FieldItemId] as ItemId; }
			set { fRow[FieldItemId] = value; }
		}

		public Database Database
		{
			get { ItemId pItemId = ItemId; return pItemId == null ? null : pItemId.Database; }
		}

		public DottedType DottedType
		{
			get { return fRow[FieldDottedType] as DottedType; }
		}

		public Link[] Links
		{
			get { Link[] links = fRow[FieldLinks] as Link[]; return links == null ? new Link[0] : links; }
			set { fRow[FieldLinks] = value; }
		}

		/// <summary>
		/// The item's ink notes, saved as an ink document.
		/// </summary>
		public Blob Notes
		{
			get { return fRow[FieldNotes] as Blob; }
			set { fRow[FieldNotes] = value; }
		}

		public bool HasNotes
		{
			get { object pValue = fRow[FieldHasNotes]; return pValue is bool && (bool)pValue; }
			set { fRow[FieldHasNotes] = value; }
		}

		/// <summary>
		/// Stores the item in its database.
		/// </summary>
		public void Save()
		{
			Database pDatabase = Database;
			if (pDatabase == null || pDatabase == Database.Null)
				throw new InvalidOperationException("The item belongs to no database; use Database.SaveItem.");
			pDatabase.SaveItem(this);
		}

		public override string ToString()
		{
			return String.Format("{0} {1}", DottedType, ItemId);
		}
	}
}
