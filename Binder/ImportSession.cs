using System;
using System.Collections;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Sync;

namespace Garviria.Binder
{
    /// <summary>
    /// One import job: its provider reports its items and each one read is saved into the
    /// database.
    /// </summary>
    internal sealed class ImportSession : ISyncImportSession
    {
        Database fDatabase;
        BinderSyncJobConfiguration fJob;
        Hashtable fItemIds = new Hashtable();
        ArrayList fChanged = new ArrayList();

        public ImportSession(Database database, BinderSyncJobConfiguration job)
        {
            fDatabase = database;
            fJob = job;
        }

        public void Run()
        {
            ISyncProvider provider = (ISyncProvider)Activator.CreateInstance(fJob.ProviderType);
            provider.StartSession(this);
            provider.ReportChanges(null);
            foreach (ItemId itemId in fChanged)
            {
                Item item = provider.Read(itemId);
                if (item != null)
                    fDatabase.SaveItem(item);
            }
            provider.FlushChanges();
        }

        #region Implementation of ISyncImportSession
        public SyncSettings JobSettings
        {
            get { return fJob.Settings; }
        }

        public ItemId ItemIdFromDatabaseItemId(DatabaseItemId databaseItemId)
        {
            ItemId itemId = (ItemId)fItemIds[databaseItemId];
            if (itemId == null)
            {
                itemId = ItemId.NewItemId();
                fItemIds[databaseItemId] = itemId;
            }
            return itemId;
        }

        public void ReportItemChanged(ItemId itemId)
        {
            if (!fChanged.Contains(itemId))
                fChanged.Add(itemId);
        }
        #endregion
    }
}
