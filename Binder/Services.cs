using System;
using System.Collections;
using System.IO;
using Garviria.Data;
using Garviria.Palm;
using Garviria.PlugIn;
using Garviria.SpPalm;

namespace Garviria.Binder
{
    /// <summary>
    /// The BinderCommandLine service: a later start hands its command line to the running binder.
    /// </summary>
    internal sealed class BinderCommandLine : MarshalByRefObject, IBinderCommandLine
    {
        BinderApplication fApplication;

        public BinderCommandLine(BinderApplication application)
        {
            fApplication = application;
        }

        public void PassCommandLine(string database, bool faceless, string[] commandLine)
        {
            fApplication.PassCommandLine(database, faceless);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }

    /// <summary>
    /// The service PalmIpc names, which the Palm conduit connects to during a HotSync.
    /// </summary>
    internal sealed class GoBinder : MarshalByRefObject, IGoBinder
    {
        // The items that hold the handheld's records, keyed by the Palm user, the handheld database's
        // name and the record's id there: the record's bytes as they are, its category and private flag.
        static readonly DottedType DottedTypeHandheldRecord = new DottedType("Item.HandheldRecord");
        static readonly FieldId FieldDatabaseName = FieldId.Register(DottedTypeHandheldRecord, "Handheld.Database", typeof(string));
        static readonly FieldId FieldUserName = FieldId.Register(DottedTypeHandheldRecord, "Handheld.User", typeof(string));
        static readonly FieldId FieldRecordId = FieldId.Register(DottedTypeHandheldRecord, "Handheld.RecordId", typeof(int));
        static readonly FieldId FieldCategoryIndex = FieldId.Register(DottedTypeHandheldRecord, "Handheld.CategoryIndex", typeof(int));
        static readonly FieldId FieldPrivate = FieldId.Register(DottedTypeHandheldRecord, "Handheld.Private", typeof(bool));
        static readonly FieldId FieldData = FieldId.Register(DottedTypeHandheldRecord, "Handheld.Data", typeof(Blob));

        // The user manager's one-way sync actions, which the settings carry (Conduits.SyncPreference's
        // DesktopOvewritesHandheld and HandheldOverwritesDesktop).
        const int DesktopOverwritesHandheld = 1;
        const int HandheldOverwritesDesktop = 2;

        BinderApplication fApplication;

        public GoBinder(BinderApplication application)
        {
            fApplication = application;
        }

        /// <summary>
        /// Keeps the handheld database that the conduit's registration names in step with the open
        /// database: a record the binder doesn't hold becomes an item, a dirty one updates its item,
        /// a deleted one removes its item and leaves the handheld, and an item with no record on this
        /// handheld is added to it under the item's record id, which is the same on each of the user's
        /// handhelds. Where the settings carry a one-way action (for this HotSync only, or
        /// else for good), that side replaces the other. The database is then written to its file.
        /// Each step goes to the HotSync log. Runs on the caller's thread, so that what the
        /// handheld throws (a cancel, a lost connection) reaches the conduit as it is.
        /// </summary>
        public void Synchronize(IHandheld handheld, IDictionary settings)
        {
            string creator = (string)settings[Ipc.ConduitCreatorIdSetting];
            Conduits.ConduitInfo info = Conduits.GetConduitInfo(creator);
            if (info == null && Conduits.AreSystemConduitsSupported)
                info = Conduits.GetSystemConduitInfo(creator);
            string name = info == null ? null : info.AssociatedHandheldDatabaseName;
            if (String.IsNullOrEmpty(name))
            {
                handheld.LogEvent(PalmLogEventType.Warning, true, String.Format("{0}: the conduit '{1}' names no handheld database.", BinderApplication.ShortName, creator));
                return;
            }
            object action = settings.Contains(Ipc.TemporarySyncSetting) ? settings[Ipc.TemporarySyncSetting] : settings[Ipc.PermanentSyncSetting];
            string user = (string)settings[Ipc.UserNameSetting];
            bool desktopWins = DesktopOverwritesHandheld.Equals(action);
            bool handheldWins = HandheldOverwritesDesktop.Equals(action);
            handheld.LogEvent(PalmLogEventType.Text, true, String.Format("{0}: {1} with {2}{3}", BinderApplication.ShortName, name, fApplication.CurrentDatabasePath,
                desktopWins ? ": the desktop overwrites the handheld" : handheldWins ? ": the handheld overwrites the desktop" : ""));

            Database database = fApplication.Database;
            // by record id, so that items go to a handheld in the order of their records
            SortedList items = new SortedList();
            foreach (Row row in database.Query("SELECT * WHERE Handheld.Database = ? AND Handheld.User = ?", name, user))
            {
                Item item = database.GetItem((ItemId)row[Item.FieldItemId]);
                int id = (int)item.Row[FieldRecordId];
                if (handheldWins)
                {
                    database.DeleteItem(item.ItemId);
                    Log(handheld, name, "the item of record {0} is removed", id);
                }
                else
                {
                    items[id] = item;
                }
            }

            using (IHandheldDatabase records = OpenOrCreate(handheld, name, creator))
            {
                IDictionary catalog = records.Catalog();
                Hashtable kept = new Hashtable();
                foreach (int id in records.GetRecordIdListInDatabaseOrder())
                {
                    DatabaseRecord record = (DatabaseRecord)catalog[id];
                    Item item = (Item)items[id];
                    if (record.Deleted || desktopWins)
                    {
                        if (item != null && !desktopWins)
                        {
                            database.DeleteItem(item.ItemId);
                            items.Remove(id);
                            Log(handheld, name, "record {0} was deleted: its item is removed", id);
                        }
                        records.RemoveRecord(id, name);
                        Log(handheld, name, "record {0} is removed from the handheld", id);
                        continue;
                    }
                    kept[id] = id;
                    if (item != null && !record.Dirty)
                        continue;
                    record = records.ReadRecord(id);
                    bool added = item == null;
                    if (added)
                    {
                        item = new Item(DottedTypeHandheldRecord);
                        item.Row[FieldDatabaseName] = name;
                        item.Row[FieldUserName] = user;
                        item.Row[FieldRecordId] = id;
                        items[id] = item;
                    }
                    item.Row[FieldCategoryIndex] = record.CategoryIndex;
                    item.Row[FieldPrivate] = record.Private;
                    item.Row[FieldData] = new TempBlob(new MemoryStream(record.Data));
                    database.SaveItem(item);
                    Log(handheld, name, added ? "record {0} becomes an item" : "record {0} updates its item", id);
                }

                foreach (Item item in new ArrayList(items.Values))
                {
                    int id = (int)item.Row[FieldRecordId];
                    if (kept.Contains(id))
                        continue;
                    DatabaseRecord record = new DatabaseRecord();
                    record.CategoryIndex = (int)item.Row[FieldCategoryIndex];
                    record.Private = (bool)item.Row[FieldPrivate];
                    record.Data = ReadData((Blob)item.Row[FieldData]);
                    records.UpdateRecord(id, name, record);
                    Log(handheld, name, "the item of record {0} is added to the handheld", id);
                }
            }
            fApplication.Flush();
        }

        /// <summary>
        /// The handheld database, made when the handheld has none.
        /// </summary>
        static IHandheldDatabase OpenOrCreate(IHandheld handheld, string name, string creator)
        {
            IHandheldDatabase records = handheld.OpenDatabase(name, name, true, false);
            if (records == null)
            {
                records = handheld.CreateDatabase(name, name, 0, creator, false);
                Log(handheld, name, "the database is made on the handheld");
            }
            return records;
        }

        static byte[] ReadData(Blob data)
        {
            MemoryStream bytes = new MemoryStream();
            using (Stream stream = data.Open(BlobAccess.Read, FileShare.Read))
                stream.CopyTo(bytes);
            return bytes.ToArray();
        }

        static void Log(IHandheld handheld, string name, string format, params object[] args)
        {
            handheld.LogEvent(PalmLogEventType.Text, false, String.Format("{0}: {1}: {2}.", BinderApplication.ShortName, name, String.Format(format, args)));
        }

        public void Disconnect()
        {
            fApplication.Disconnected();
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
