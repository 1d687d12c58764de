// Stand-in for the MAPI subsystem (part 3): the profiles and the message store provider behind
// MAPILogonEx and MAPIAdminProfiles. Profiles are listed in profiles.xml and each message store is
// one XML file, both in the folder named by the MAPI_STANDIN_DIR environment variable (else
// %LOCALAPPDATA%/MapiStandIn); a new folder gets one default profile "Outlook" with a default store
// "Personal Folders" holding the standard folders. Objects are transacted as in MAPI: a message's or
// attachment's changes are kept until SaveChanges, which writes the store file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;

//
// Profiles
//

internal sealed class MapiStoreInfo
{
	public string DisplayName;
	public string File;
	public Guid Id;
	public bool IsDefault;
}

internal sealed class MapiProfile
{
	public string Name;
	public bool IsDefault;
	public List<MapiStoreInfo> Stores = new List<MapiStoreInfo>();
}

internal static class MapiProfiles
{
	public static string Directory
	{
		get
		{
			string dir = Environment.GetEnvironmentVariable("MAPI_STANDIN_DIR");
			if (string.IsNullOrEmpty(dir))
			{
				dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "MapiStandIn");
			}
			System.IO.Directory.CreateDirectory(dir);
			return dir;
		}
	}

	public static List<MapiProfile> Load()
	{
		string path = Path.Combine(Directory, "profiles.xml");
		if (!File.Exists(path))
		{
			File.WriteAllText(path,
				"<profiles>\n  <profile name=\"Outlook\" default=\"true\">\n" +
				"    <store name=\"Personal Folders\" file=\"Outlook.store.xml\" id=\"" + Guid.NewGuid().ToString("D") + "\" default=\"true\" />\n" +
				"  </profile>\n</profiles>\n");
		}
		XmlDocument document = new XmlDocument();
		document.Load(path);
		List<MapiProfile> profiles = new List<MapiProfile>();
		foreach (XmlElement element in document.DocumentElement.SelectNodes("profile"))
		{
			MapiProfile profile = new MapiProfile();
			profile.Name = element.GetAttribute("name");
			profile.IsDefault = element.GetAttribute("default") == "true";
			foreach (XmlElement storeElement in element.SelectNodes("store"))
			{
				MapiStoreInfo store = new MapiStoreInfo();
				store.DisplayName = storeElement.GetAttribute("name");
				store.File = Path.Combine(Directory, storeElement.GetAttribute("file"));
				store.Id = new Guid(storeElement.GetAttribute("id"));
				store.IsDefault = storeElement.GetAttribute("default") == "true";
				profile.Stores.Add(store);
			}
			profiles.Add(profile);
		}
		return profiles;
	}

	/// <summary>The named profile (case-insensitive), or the default one for a null or empty name.</summary>
	public static MapiProfile Find(string name)
	{
		foreach (MapiProfile profile in Load())
		{
			if (string.IsNullOrEmpty(name) ? profile.IsDefault : string.Equals(profile.Name, name, StringComparison.OrdinalIgnoreCase))
			{
				return profile;
			}
		}
		return null;
	}
}

//
// Stored objects
//

internal class MapiPropBag : IMapiPropSource
{
	public Dictionary<ushort, MapiPropEntry> Props = new Dictionary<ushort, MapiPropEntry>();

	public void Set(uint tag, object value)
	{
		Props[MapiTags.Id(tag)] = new MapiPropEntry(MapiPropMarshal.NormalType(MapiTags.Type(tag)), value);
	}

	public virtual MapiPropEntry GetProp(ushort id)
	{
		MapiPropEntry entry;
		return Props.TryGetValue(id, out entry) ? entry : null;
	}

	/// <summary>Properties the provider computes rather than stores.</summary>
	protected virtual IEnumerable<uint> ComputedTags()
	{
		return new uint[0];
	}

	public IEnumerable<KeyValuePair<ushort, MapiPropEntry>> AllProps()
	{
		Dictionary<ushort, MapiPropEntry> all = new Dictionary<ushort, MapiPropEntry>(Props);
		foreach (uint tag in ComputedTags())
		{
			MapiPropEntry entry = GetProp(MapiTags.Id(tag));
			if (entry != null) all[MapiTags.Id(tag)] = entry;
		}
		return all;
	}

	protected void CopyPropsTo(MapiPropBag other)
	{
		foreach (KeyValuePair<ushort, MapiPropEntry> prop in Props)
		{
			object value = prop.Value.Value;
			if (value is Array) value = ((Array)value).Clone();
			other.Props[prop.Key] = new MapiPropEntry(prop.Value.Type, value);
		}
	}
}

internal abstract class MapiObjectData : MapiPropBag
{
	public MapiStoreData Store;
	public Guid Id = Guid.NewGuid();
	public abstract uint ObjectType { get; }

	public byte[] EntryId { get { return Store.MakeEntryId(Id, false); } }

	protected override IEnumerable<uint> ComputedTags()
	{
		return new uint[] { MapiTags.PR_ENTRYID, MapiTags.PR_RECORD_KEY, MapiTags.PR_INSTANCE_KEY, MapiTags.PR_OBJECT_TYPE, MapiTags.PR_STORE_ENTRYID };
	}

	public override MapiPropEntry GetProp(ushort id)
	{
		switch (id)
		{
			case 0x0FFF: return new MapiPropEntry(MapiTags.PT_BINARY, EntryId);
			case 0x0FF9:
			case 0x0FF6: return new MapiPropEntry(MapiTags.PT_BINARY, Id.ToByteArray());
			case 0x0FFE: return new MapiPropEntry(MapiTags.PT_LONG, (int)ObjectType);
			case 0x0FFB: return new MapiPropEntry(MapiTags.PT_BINARY, Store.StoreEntryId);
		}
		return base.GetProp(id);
	}
}

internal sealed class MapiFolderData : MapiObjectData
{
	public MapiFolderData Parent;
	public List<MapiFolderData> Folders = new List<MapiFolderData>();
	public List<MapiMessageData> Messages = new List<MapiMessageData>();
	public List<MapiMessageData> Associated = new List<MapiMessageData>();

	public override uint ObjectType { get { return 3; } }

	protected override IEnumerable<uint> ComputedTags()
	{
		List<uint> tags = new List<uint>(base.ComputedTags());
		tags.AddRange(new uint[] { MapiTags.PR_PARENT_ENTRYID, MapiTags.PR_CONTENT_COUNT, MapiTags.PR_SUBFOLDERS, MapiTags.PR_FOLDER_TYPE });
		return tags;
	}

	public override MapiPropEntry GetProp(ushort id)
	{
		switch (id)
		{
			case 0x0E09: return new MapiPropEntry(MapiTags.PT_BINARY, (Parent ?? this).EntryId);
			case 0x3602: return new MapiPropEntry(MapiTags.PT_LONG, Messages.Count);
			case 0x360A: return new MapiPropEntry(MapiTags.PT_BOOLEAN, Folders.Count > 0);
			case 0x3601: return new MapiPropEntry(MapiTags.PT_LONG, Parent == null ? 0 : 1);
		}
		return base.GetProp(id);
	}

	public MapiFolderData AddFolder(string name, string containerClass)
	{
		MapiFolderData folder = new MapiFolderData();
		folder.Store = Store;
		folder.Parent = this;
		folder.Set(MapiTags.PR_DISPLAY_NAME, name);
		if (containerClass != null) folder.Set(MapiTags.PR_CONTAINER_CLASS, containerClass);
		Folders.Add(folder);
		Store.Index(folder);
		return folder;
	}
}

internal sealed class MapiMessageData : MapiObjectData
{
	public MapiFolderData Folder;
	public bool IsAssociated;
	public int NextAttachNum;
	public List<MapiAttachData> Attachments = new List<MapiAttachData>();

	public override uint ObjectType { get { return 5; } }

	protected override IEnumerable<uint> ComputedTags()
	{
		List<uint> tags = new List<uint>(base.ComputedTags());
		tags.AddRange(new uint[] { MapiTags.PR_PARENT_ENTRYID, MapiTags.PR_HASATTACH });
		return tags;
	}

	public override MapiPropEntry GetProp(ushort id)
	{
		switch (id)
		{
			case 0x0E09: return Folder == null ? null : new MapiPropEntry(MapiTags.PT_BINARY, Folder.EntryId);
			case 0x0E1B: return new MapiPropEntry(MapiTags.PT_BOOLEAN, Attachments.Count > 0);
		}
		return base.GetProp(id);
	}

	/// <summary>A deep copy with the same identity, for a transacted open.</summary>
	public MapiMessageData Clone()
	{
		MapiMessageData copy = new MapiMessageData();
		copy.Store = Store;
		copy.Id = Id;
		copy.Folder = Folder;
		copy.IsAssociated = IsAssociated;
		copy.NextAttachNum = NextAttachNum;
		CopyPropsTo(copy);
		foreach (MapiAttachData attach in Attachments) copy.Attachments.Add(attach.Clone());
		return copy;
	}

	/// <summary>A copy with a new identity, for CopyMessages.</summary>
	public MapiMessageData Duplicate(MapiFolderData folder)
	{
		MapiMessageData copy = Clone();
		copy.Id = Guid.NewGuid();
		copy.Folder = folder;
		foreach (MapiAttachData attach in copy.Attachments) attach.Renew();
		return copy;
	}
}

internal sealed class MapiAttachData : MapiObjectData
{
	public int Num;
	public MapiMessageData Embedded;

	public override uint ObjectType { get { return 7; } }

	protected override IEnumerable<uint> ComputedTags()
	{
		List<uint> tags = new List<uint>(base.ComputedTags());
		tags.Add(MapiTags.PR_ATTACH_NUM);
		return tags;
	}

	public override MapiPropEntry GetProp(ushort id)
	{
		if (id == 0x0E21) return new MapiPropEntry(MapiTags.PT_LONG, Num);
		return base.GetProp(id);
	}

	public MapiAttachData Clone()
	{
		MapiAttachData copy = new MapiAttachData();
		copy.Store = Store;
		copy.Id = Id;
		copy.Num = Num;
		copy.Embedded = Embedded == null ? null : Embedded.Clone();
		CopyPropsTo(copy);
		return copy;
	}

	public void Renew()
	{
		Id = Guid.NewGuid();
		if (Embedded != null)
		{
			Embedded.Id = Guid.NewGuid();
			foreach (MapiAttachData attach in Embedded.Attachments) attach.Renew();
		}
	}
}

/// <summary>The store object's own properties.</summary>
internal sealed class MapiStorePropsData : MapiObjectData
{
	public override uint ObjectType { get { return 1; } }

	public override MapiPropEntry GetProp(ushort id)
	{
		switch (id)
		{
			case 0x0FFF: return new MapiPropEntry(MapiTags.PT_BINARY, Store.StoreEntryId);
			case 0x0FF9: return new MapiPropEntry(MapiTags.PT_BINARY, Store.Id.ToByteArray());
			case 0x340D: return new MapiPropEntry(MapiTags.PT_LONG, (int)MapiTags.STORE_SUPPORT);
		}
		return base.GetProp(id);
	}

	protected override IEnumerable<uint> ComputedTags()
	{
		List<uint> tags = new List<uint>(base.ComputedTags());
		tags.Add(MapiTags.PR_STORE_SUPPORT_MASK);
		return tags;
	}
}

/// <summary>
/// One message store file, loaded on its first open in the process and dropped after its last
/// release, so a later open reads what was saved.
/// </summary>
internal sealed class MapiStoreData
{
	static readonly Dictionary<Guid, MapiStoreData> sOpen = new Dictionary<Guid, MapiStoreData>();

	public Guid Id;
	public string File;
	public MapiStorePropsData StoreProps;
	public MapiFolderData Root;
	public MapiFolderData Inbox;
	int fRefs;
	readonly Dictionary<Guid, MapiObjectData> fObjects = new Dictionary<Guid, MapiObjectData>();
	readonly List<MAPINAMEID> fNamed = new List<MAPINAMEID>();

	public byte[] StoreEntryId
	{
		get
		{
			byte[] id = new byte[20];
			Array.Copy(Id.ToByteArray(), 0, id, 4, 16);
			return id;
		}
	}

	public static MapiStoreData Open(MapiStoreInfo info)
	{
		lock (sOpen)
		{
			MapiStoreData store;
			if (!sOpen.TryGetValue(info.Id, out store))
			{
				store = new MapiStoreData();
				store.Id = info.Id;
				store.File = info.File;
				if (System.IO.File.Exists(info.File))
				{
					store.Load();
				}
				else
				{
					store.Create(info.DisplayName);
					store.Save();
				}
				sOpen[info.Id] = store;
			}
			store.fRefs++;
			return store;
		}
	}

	/// <summary>One more reference for an object handed out from the open store.</summary>
	public void AddRef()
	{
		lock (sOpen)
		{
			fRefs++;
		}
	}

	public void Release()
	{
		lock (sOpen)
		{
			if (--fRefs == 0)
			{
				sOpen.Remove(Id);
			}
		}
	}

	public byte[] MakeEntryId(Guid objectId, bool shortTerm)
	{
		byte[] id = new byte[36];
		id[0] = (byte)(shortTerm ? 0x80 : 0);
		Array.Copy(Id.ToByteArray(), 0, id, 4, 16);
		Array.Copy(objectId.ToByteArray(), 0, id, 20, 16);
		return id;
	}

	/// <summary>The object an entry id names (either form), or null.</summary>
	public MapiObjectData Lookup(byte[] entryId)
	{
		if (entryId == null || entryId.Length != 36) return null;
		byte[] guid = new byte[16];
		Array.Copy(entryId, 4, guid, 0, 16);
		if (new Guid(guid) != Id) return null;
		Array.Copy(entryId, 20, guid, 0, 16);
		MapiObjectData data;
		return fObjects.TryGetValue(new Guid(guid), out data) ? data : null;
	}

	public void Index(MapiObjectData data)
	{
		fObjects[data.Id] = data;
	}

	public void Unindex(MapiObjectData data)
	{
		fObjects.Remove(data.Id);
	}

	/// <summary>Named property ids start at 0x8000 and are given out in order of first use.</summary>
	public ushort NamedId(MAPINAMEID name, bool create)
	{
		for (int i = 0; i < fNamed.Count; i++)
		{
			MAPINAMEID known = fNamed[i];
			if (known.lpguid == name.lpguid && known.ulKind == name.ulKind
				&& (name.ulKind == MAPINAMEID.MNID_ID ? known.lID == name.lID : known.lpwstrName == name.lpwstrName))
			{
				return (ushort)(0x8000 + i);
			}
		}
		if (!create) return 0;
		fNamed.Add(name);
		Save();
		return (ushort)(0x8000 + fNamed.Count - 1);
	}

	public MAPINAMEID NameFromId(ushort id)
	{
		int index = id - 0x8000;
		return (index >= 0 && index < fNamed.Count) ? fNamed[index] : null;
	}

	void Create(string displayName)
	{
		StoreProps = new MapiStorePropsData();
		StoreProps.Store = this;
		StoreProps.Set(MapiTags.PR_DISPLAY_NAME, displayName);
		Root = new MapiFolderData();
		Root.Store = this;
		Root.Set(MapiTags.PR_DISPLAY_NAME, "");
		Index(Root);
		MapiFolderData ipm = Root.AddFolder("Top of Personal Folders", null);
		Inbox = ipm.AddFolder("Inbox", "IPF.Note");
		StoreProps.Set(MapiTags.PR_IPM_SUBTREE_ENTRYID, ipm.EntryId);
		StoreProps.Set(MapiTags.PR_IPM_OUTBOX_ENTRYID, ipm.AddFolder("Outbox", "IPF.Note").EntryId);
		StoreProps.Set(MapiTags.PR_IPM_SENTMAIL_ENTRYID, ipm.AddFolder("Sent Items", "IPF.Note").EntryId);
		StoreProps.Set(MapiTags.PR_IPM_WASTEBASKET_ENTRYID, ipm.AddFolder("Deleted Items", "IPF.Note").EntryId);
		Root.Set(MapiTags.PR_IPM_APPOINTMENT_ENTRYID, ipm.AddFolder("Calendar", "IPF.Appointment").EntryId);
		Root.Set(MapiTags.PR_IPM_CONTACT_ENTRYID, ipm.AddFolder("Contacts", "IPF.Contact").EntryId);
		Root.Set(MapiTags.PR_IPM_JOURNAL_ENTRYID, ipm.AddFolder("Journal", "IPF.Journal").EntryId);
		Root.Set(MapiTags.PR_IPM_NOTE_ENTRYID, ipm.AddFolder("Notes", "IPF.StickyNote").EntryId);
		Root.Set(MapiTags.PR_IPM_TASK_ENTRYID, ipm.AddFolder("Tasks", "IPF.Task").EntryId);
		Root.Set(MapiTags.PR_IPM_DRAFTS_ENTRYID, ipm.AddFolder("Drafts", "IPF.Note").EntryId);
	}

	//
	// File form
	//

	public void Save()
	{
		XmlWriterSettings settings = new XmlWriterSettings();
		settings.Indent = true;
		string temp = File + ".tmp";
		using (XmlWriter writer = XmlWriter.Create(temp, settings))
		{
			writer.WriteStartElement("store");
			writer.WriteAttributeString("id", Id.ToString("D"));
			writer.WriteAttributeString("inbox", Inbox.Id.ToString("D"));
			foreach (MAPINAMEID name in fNamed)
			{
				writer.WriteStartElement("named");
				writer.WriteAttributeString("guid", name.lpguid.ToString("D"));
				if (name.ulKind == MAPINAMEID.MNID_ID) writer.WriteAttributeString("id", name.lID.ToString());
				else writer.WriteAttributeString("name", name.lpwstrName);
				writer.WriteEndElement();
			}
			WriteProps(writer, StoreProps);
			WriteFolder(writer, Root);
			writer.WriteEndElement();
		}
		if (System.IO.File.Exists(File)) System.IO.File.Delete(File);
		System.IO.File.Move(temp, File);
	}

	static void WriteProps(XmlWriter writer, MapiPropBag bag)
	{
		foreach (KeyValuePair<ushort, MapiPropEntry> prop in bag.Props)
		{
			writer.WriteStartElement("prop");
			writer.WriteAttributeString("tag", MapiTags.Tag(prop.Key, prop.Value.Type).ToString("X8"));
			if ((prop.Value.Type & MapiTags.MV_FLAG) != 0)
			{
				foreach (object value in (Array)prop.Value.Value)
				{
					writer.WriteElementString("v", MapiPropMarshal.ToText((ushort)(prop.Value.Type & ~MapiTags.MV_FLAG), value));
				}
			}
			else
			{
				writer.WriteString(MapiPropMarshal.ToText(prop.Value.Type, prop.Value.Value));
			}
			writer.WriteEndElement();
		}
	}

	static void WriteFolder(XmlWriter writer, MapiFolderData folder)
	{
		writer.WriteStartElement("folder");
		writer.WriteAttributeString("id", folder.Id.ToString("D"));
		WriteProps(writer, folder);
		foreach (MapiFolderData child in folder.Folders) WriteFolder(writer, child);
		foreach (MapiMessageData message in folder.Messages) WriteMessage(writer, message);
		foreach (MapiMessageData message in folder.Associated) WriteMessage(writer, message);
		writer.WriteEndElement();
	}

	static void WriteMessage(XmlWriter writer, MapiMessageData message)
	{
		writer.WriteStartElement("message");
		writer.WriteAttributeString("id", message.Id.ToString("D"));
		writer.WriteAttributeString("associated", message.IsAssociated ? "true" : "false");
		writer.WriteAttributeString("nextAttach", message.NextAttachNum.ToString());
		WriteProps(writer, message);
		foreach (MapiAttachData attach in message.Attachments)
		{
			writer.WriteStartElement("attach");
			writer.WriteAttributeString("id", attach.Id.ToString("D"));
			writer.WriteAttributeString("num", attach.Num.ToString());
			WriteProps(writer, attach);
			if (attach.Embedded != null) WriteMessage(writer, attach.Embedded);
			writer.WriteEndElement();
		}
		writer.WriteEndElement();
	}

	void Load()
	{
		XmlDocument document = new XmlDocument();
		document.Load(File);
		XmlElement root = document.DocumentElement;
		foreach (XmlElement named in root.SelectNodes("named"))
		{
			MAPINAMEID name = new MAPINAMEID();
			name.lpguid = new Guid(named.GetAttribute("guid"));
			name.ulKind = named.HasAttribute("id") ? MAPINAMEID.MNID_ID : MAPINAMEID.MNID_STRING;
			if (name.ulKind == MAPINAMEID.MNID_ID) name.lID = int.Parse(named.GetAttribute("id"));
			else name.lpwstrName = named.GetAttribute("name");
			fNamed.Add(name);
		}
		StoreProps = new MapiStorePropsData();
		StoreProps.Store = this;
		ReadProps(root, StoreProps);
		Root = ReadFolder((XmlElement)root.SelectSingleNode("folder"), null);
		Inbox = (MapiFolderData)fObjects[new Guid(root.GetAttribute("inbox"))];
	}

	static void ReadProps(XmlElement element, MapiPropBag bag)
	{
		foreach (XmlElement prop in element.SelectNodes("prop"))
		{
			uint tag = uint.Parse(prop.GetAttribute("tag"), System.Globalization.NumberStyles.HexNumber);
			ushort type = MapiTags.Type(tag);
			object value;
			if ((type & MapiTags.MV_FLAG) != 0)
			{
				ushort element2 = (ushort)(type & ~MapiTags.MV_FLAG);
				XmlNodeList items = prop.SelectNodes("v");
				List<object> values = new List<object>();
				foreach (XmlElement item in items) values.Add(MapiPropMarshal.FromText(element2, item.InnerText));
				Type elementType = values.Count > 0 ? values[0].GetType() : typeof(object);
				Array array = Array.CreateInstance(elementType, values.Count);
				for (int i = 0; i < values.Count; i++) array.SetValue(values[i], i);
				value = array;
			}
			else
			{
				value = MapiPropMarshal.FromText(type, prop.InnerText);
			}
			bag.Props[MapiTags.Id(tag)] = new MapiPropEntry(type, value);
		}
	}

	MapiFolderData ReadFolder(XmlElement element, MapiFolderData parent)
	{
		MapiFolderData folder = new MapiFolderData();
		folder.Store = this;
		folder.Id = new Guid(element.GetAttribute("id"));
		folder.Parent = parent;
		ReadProps(element, folder);
		Index(folder);
		foreach (XmlElement child in element.SelectNodes("folder")) folder.Folders.Add(ReadFolder(child, folder));
		foreach (XmlElement child in element.SelectNodes("message"))
		{
			MapiMessageData message = ReadMessage(child, folder);
			(message.IsAssociated ? folder.Associated : folder.Messages).Add(message);
			Index(message);
		}
		return folder;
	}

	MapiMessageData ReadMessage(XmlElement element, MapiFolderData folder)
	{
		MapiMessageData message = new MapiMessageData();
		message.Store = this;
		message.Folder = folder;
		message.Id = new Guid(element.GetAttribute("id"));
		message.IsAssociated = element.GetAttribute("associated") == "true";
		message.NextAttachNum = int.Parse(element.GetAttribute("nextAttach"));
		ReadProps(element, message);
		foreach (XmlElement attachElement in element.SelectNodes("attach"))
		{
			MapiAttachData attach = new MapiAttachData();
			attach.Store = this;
			attach.Id = new Guid(attachElement.GetAttribute("id"));
			attach.Num = int.Parse(attachElement.GetAttribute("num"));
			ReadProps(attachElement, attach);
			XmlElement embedded = (XmlElement)attachElement.SelectSingleNode("message");
			if (embedded != null) attach.Embedded = ReadMessage(embedded, null);
			message.Attachments.Add(attach);
		}
		return message;
	}
}
