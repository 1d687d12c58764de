using System;
using System.Collections;
using Garviria.Data;
using Microsoft.Win32;

namespace Garviria.PlugIn
{
	/// <summary>
	/// An item type named by a dotted path from the most general type down, such as
	/// "Item.Note.FCMission". Names compare ignoring case.
	/// </summary>
	[Serializable]
	public sealed class DottedType
	{
		private string fName;

		public DottedType(string name)
		{
			if (name == null)
				throw new ArgumentNullException("name");
			fName = name;
		}

		public string Name { get { return fName; } }

		/// <summary>
		/// The type one step more general ("Item.Note" for "Item.Note.FCMission"), or null.
		/// </summary>
		public DottedType Parent
		{
			get
			{
				int i = fName.LastIndexOf('.');
				return i < 0 ? null : new DottedType(fName.Substring(0, i));
			}
		}

		/// <summary>
		/// Whether this is the type or one below it.
		/// </summary>
		public bool IsA(DottedType type)
		{
			return String.Compare(fName, type.fName, StringComparison.OrdinalIgnoreCase) == 0
				|| (fName.Length > type.fName.Length && fName[type.fName.Length] == '.'
					&& String.Compare(fName, 0, type.fName, 0, type.fName.Length, StringComparison.OrdinalIgnoreCase) == 0);
		}

		public override bool Equals(object pObject)
		{
			DottedType pOther = pObject as DottedType;
			return pOther != null && String.Compare(pOther.fName, fName, StringComparison.OrdinalIgnoreCase) == 0;
		}

		public override int GetHashCode()
		{
			return StringComparer.OrdinalIgnoreCase.GetHashCode(fName);
		}

		public override string ToString()
		{
			return fName;
		}
	}

	#region Index trackers

	/// <summary>
	/// An index a database keeps on a field of the items of a dotted type (and the types below it).
	/// </summary>
	public sealed class IndexInformation
	{
		private DottedType fDottedType;
		private FieldId fFieldId;
		public IndexInformation(DottedType dottedType, FieldId fieldId) { fDottedType = dottedType; fFieldId = fieldId; }
		public DottedType DottedType { get { return fDottedType; } }
		public FieldId FieldId { get { return fFieldId; } }
	}

	public sealed class TermIndexInformation
	{
		private DottedType fDottedType;
		private FieldId fFieldId;
		public TermIndexInformation(DottedType dottedType, FieldId fieldId) { fDottedType = dottedType; fFieldId = fieldId; }
		public DottedType DottedType { get { return fDottedType; } }
		public FieldId FieldId { get { return fFieldId; } }
	}

	public delegate void IndexRegisteredEventHandler(IndexInformation information);
	public delegate void TermIndexRegisteredEventHandler(TermIndexInformation information);

	/// <summary>
	/// The field indexes the item types ask for; fields registered with IndexedAttribute come
	/// here by themselves.
	/// </summary>
	public sealed class IndexTracker
	{
		private static ArrayList sm_pIndexes = new ArrayList();

		private IndexTracker()
		{
		}

		public static event IndexRegisteredEventHandler IndexRegistered;

		/// <summary>
		/// Records the index, once per type and field, and tells the databases about it.
		/// </summary>
		public static void RegisterIndex(DottedType dottedType, FieldId fieldId)
		{
			IndexInformation pInformation = new IndexInformation(dottedType, fieldId);
			lock (sm_pIndexes)
			{
				foreach (IndexInformation pIndex in sm_pIndexes)
					if (pIndex.DottedType.Equals(dottedType) && pIndex.FieldId == fieldId)
						return;
				sm_pIndexes.Add(pInformation);
			}
			IndexRegisteredEventHandler pHandler = IndexRegistered;
			if (pHandler != null)
				pHandler(pInformation);
		}

		/// <summary>
		/// The indexes of the type and of the types above it.
		/// </summary>
		public static IndexInformation[] IndexesForDottedType(DottedType dottedType)
		{
			ArrayList pResult = new ArrayList();
			lock (sm_pIndexes)
			{
				foreach (IndexInformation pIndex in sm_pIndexes)
					if (dottedType != null && dottedType.IsA(pIndex.DottedType))
						pResult.Add(pIndex);
			}
			return (IndexInformation[])pResult.ToArray(typeof(IndexInformation));
		}
	}

	/// <summary>
	/// The full-text indexes the item types ask for; fields registered with
	/// TermIndexedAttribute come here by themselves.
	/// </summary>
	public sealed class TermIndexTracker
	{
		private static ArrayList sm_pIndexes = new ArrayList();

		private TermIndexTracker()
		{
		}

		public static event TermIndexRegisteredEventHandler TermIndexRegistered;

		public static void RegisterTermIndex(DottedType dottedType, FieldId fieldId)
		{
			TermIndexInformation pInformation = new TermIndexInformation(dottedType, fieldId);
			lock (sm_pIndexes)
			{
				foreach (TermIndexInformation pIndex in sm_pIndexes)
					if (pIndex.DottedType.Equals(dottedType) && pIndex.FieldId == fieldId)
						return;
				sm_pIndexes.Add(pInformation);
			}
			TermIndexRegisteredEventHandler pHandler = TermIndexRegistered;
			if (pHandler != null)
				pHandler(pInformation);
		}

		public static TermIndexInformation[] TermIndexesForDottedType(DottedType dottedType)
		{
			ArrayList pResult = new ArrayList();
			lock (sm_pIndexes)
			{
				foreach (TermIndexInformation pIndex in sm_pIndexes)
					if (dottedType != null && dottedType.IsA(pIndex.DottedType))
						pResult.Add(pIndex);
			}
			return (TermIndexInformation[])pResult.ToArray(typeof(TermIndexInformation));
		}
	}

	#endregion

	#region Plug-ins

	public enum PlugInType
	{
		/// <summary>An item type (its class derives from Item and takes a Row).</summary>
		Data,
		/// <summary>A part of the binder's window (IUIPlugIn).</summary>
		UI,
		/// <summary>A source or target of items to synchronise with (ISyncProvider).</summary>
		SyncProvider,
	}

	/// <summary>
	/// Marks a class as a plug-in the binder loads from the assemblies in its folder.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
	public sealed class PlugInAttribute : Attribute
	{
		private string fName;
		private PlugInType fType;
		private string fAuthor = "";
		private int fOrder;
		private string fDottedType;

		public PlugInAttribute(string name, PlugInType type)
		{
			fName = name;
			fType = type;
		}

		public string Name { get { return fName; } }
		public PlugInType Type { get { return fType; } }
		public string Author { get { return fAuthor; } set { fAuthor = value; } }

		/// <summary>
		/// Plug-ins of a kind are taken lowest Order first.
		/// </summary>
		public int Order { get { return fOrder; } set { fOrder = value; } }

		/// <summary>
		/// The item type a data plug-in defines.
		/// </summary>
		public string DottedType { get { return fDottedType; } set { fDottedType = value; } }
	}

	#endregion

	/// <summary>
	/// The user's settings, by section and name, kept in the registry under
	/// HKEY_CURRENT_USER\Software\Garviria\GoBinder\Settings.
	/// </summary>
	public sealed class UserSettings
	{
		/// <summary>
		/// The registry key below HKEY_CURRENT_USER the settings are kept in.
		/// </summary>
		public static string RegistryPath = @"Software\Garviria\GoBinder\Settings";

		private UserSettings()
		{
		}

		private static string KeyPath(string section)
		{
			return section == null || section.Length == 0 ? RegistryPath : RegistryPath + "\\" + section;
		}

		public static object Read(string section, string name, object defaultValue)
		{
			using (RegistryKey pKey = Registry.CurrentUser.OpenSubKey(KeyPath(section), false))
			{
				return pKey == null ? defaultValue : pKey.GetValue(name, defaultValue);
			}
		}

		public static bool ReadBool(string section, string name, bool defaultValue)
		{
			object pValue = Read(section, name, null);
			if (pValue == null)
				return defaultValue;
			if (pValue is int)
				return (int)pValue != 0;
			bool bValue;
			return Boolean.TryParse(pValue.ToString(), out bValue) ? bValue : defaultValue;
		}

		/// <summary>
		/// Numbers and booleans are kept as numbers, anything else as text.
		/// </summary>
		public static void Write(string section, string name, object value)
		{
			using (RegistryKey pKey = Registry.CurrentUser.CreateSubKey(KeyPath(section)))
			{
				if (value is bool)
					pKey.SetValue(name, (bool)value ? 1 : 0, RegistryValueKind.DWord);
				else if (value is int)
					pKey.SetValue(name, value, RegistryValueKind.DWord);
				else
					pKey.SetValue(name, value == null ? "" : value.ToString());
			}
		}
	}
}
