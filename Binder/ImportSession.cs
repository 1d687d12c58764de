using System;
using System.Collections;
using System.Security.Cryptography;
using System.Text;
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
                // Matching: the provider's id gives one global id at every import, so the item an
                // earlier import made from it is updated.
                using (MD5 md5 = MD5.Create())
                    itemId = fJob.JobControl.Matching ? fDatabase.GetItemId(new Guid(md5.ComputeHash(Encoding.UTF8.GetBytes(fJob.ProviderType.FullName + "|" + databaseItemId)))) : ItemId.NewItemId();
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
