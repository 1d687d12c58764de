/*
 * Connects a plug-in sync host to an older native planner database for an import that only reads.
 * SpPlanPlusImport is the provider the host uses. Its static members supply the display text, the
 * configuration control and a default database path taken from the registry. StartSession opens
 * the database named in the job settings and builds an UpgradeMgr over it, and ReportChanges and
 * Read then forward to that UpgradeMgr. UpgradeMgr reads per-category switches from the same job
 * settings and looks up items by OnePlannerId, a path-based key. Every class here holds a static
 * WxLibrary, whose construction adds to WxLibrary's shared initialization count.
 */
using System;
using System.Runtime.CompilerServices;
using System.IO;
using System.Collections;
using System.Windows.Forms;
using Microsoft.Ink;
using Microsoft.Win32;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Ink;
using Garviria.Ink.Scribble;
using Garviria.PlugIn;
using Garviria.Sync;

namespace Upgrade
{
    /// <summary>
    /// Identifies an item of the older database by its path. The item type is carried along but
    /// plays no part in equality or hashing, so two ids with the same path and types 0 and 3 are
    /// equal and share a hash code.
    /// </summary>
    public class OnePlannerId : DatabaseItemId
    {
        static WxLibrary sm_Library = new WxLibrary();

        private string fPath;

        private int fItemType;

        public OnePlannerId(
                    string path,
                    int itemType)
        {
            fPath=path;
            fItemType=itemType;
        }

        public override int GetHashCode()
        {
            int result;

            // Hashing only the path keeps the hash consistent with Equals; a null path throws
            // NullReferenceException here.
            result=fPath.GetHashCode();
            return result;
        }

        public override bool Equals(
                            object obj)
        {
            OnePlannerId other;
            bool result;

            other=(obj as OnePlannerId);
            // string.Equals(string) compares ordinally and with case, so two paths that differ
            // only in letter case are different ids.
            result=((other!=null)&&fPath.Equals(other.fPath));
            return result;
        }

        public override string ToString()
        {
            string result;

            result=fPath;
            return result;
        }

        public string Path {
            get {
                return fPath;
            }
        }

        public int ItemType {
            get {
                return fItemType;
            }
        }
    }  // class OnePlannerId

    public partial class UpgradeMgr
    {
        static WxLibrary sm_Library = new WxLibrary();

        private ISyncImportSession fSession;
        private unsafe Biz.IManager* fManager;
        private Hashtable fMasterAppts;
        private Hashtable fRoleHash;

        static DateTime WXMIN_DATE = new DateTime(1899,12,30,0,0,0);

        public unsafe UpgradeMgr(
                        Biz.IManager* manager,
                        ISyncSession session)
        {
            // The cast requires the session to also implement ISyncImportSession and throws
            // InvalidCastException otherwise; every setting reader below goes through this field's
            // JobSettings.
            fSession=(ISyncImportSession)session;
            fManager=manager;
            fMasterAppts=new Hashtable();
            fRoleHash=new Hashtable();
        }

        public void StartSession()
        {
        }

        /// <summary>
        /// Serializes the ink document into a new temporary blob and attaches that blob to the item
        /// as its notes. A null document, or one with no pages, leaves the item untouched.
        /// </summary>
        private void SaveNotes(
                        Item item,
                        Document doc)
        {
            Stream strm;
            TempBlob blob;
            
            strm=null;
            if ((doc==null)||(0==doc.Pages.Count)) return;
            blob=new TempBlob();
            strm=blob.Open(BlobAccess.Write,FileShare.None);
            try {
                doc.Save(strm,false);
            } finally {
                // Closing in finally releases the blob stream even when Save throws.
                strm.Close();
            }
            // Reached only after Save returns, so a failed save leaves the item's earlier notes
            // and HasNotes flag as they were.
            item.Notes=blob;
            item.HasNotes=true;
        }

        public static unsafe InkString ConvertInkPlus(IInkPlus* pIInkPlus)
        {
            InkString result;
            result=ConvertInkPlus(pIInkPlus,false);
            return result;
        }

        /// <summary>
        /// Makes up to three conversion attempts and returns the first non-null document. Every
        /// failed attempt, the third included, is followed by Module.Sleep(500), so a note that
        /// never converts costs three pauses before null is returned.
        /// </summary>
        public static unsafe Document ConvertInkNote2(
                            IInkNote2* pIInkNote2,
                            CWxTime* tmDate,
                            int firstPaperIndex,
                            int otherPaperIndex)
        {
            int i;
            Document document;

            document=null;
            for(i=0;i<3;i++) {
                document=ConvertInkNoteSave(pIInkNote2,tmDate,firstPaperIndex,otherPaperIndex);
                if (document!=null) {
                    return document;
                }
                global::Module.Sleep(500);
            }
            return null;
        }

        public static unsafe Document ConvertInkNote2(
                            IInkNote2* pIInkNote2,
                            CWxTime* tmDate)
        {
            Document result;
            result=ConvertInkNote2(pIInkNote2,tmDate,-1,-1);
            return result;
        }

        /// <summary>
        /// Each category switch in this group reads one boolean from the job settings under its own
        /// ConfigurationControl key, passing false as the fallback argument.
        /// </summary>
        internal bool Notes()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingNotes,false);
            return result;
        }

        internal bool Appointments()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingAppointments,false);
            return result;
        }

        internal bool Tasks()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingTasks,false);
            return result;
        }

        internal bool Contacts()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingContacts,false);
            return result;
        }

        internal bool DailyNotes()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingDailyNotes,false);
            return result;
        }

        internal bool Courses()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingCourses,false);
            return result;
        }

        internal bool Announcements()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingAnnouncements,false);
            return result;
        }

        internal bool MissionValues()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingMissionValues,false);
            return result;
        }

        internal bool Goals()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingGoals,false);
            return result;
        }

        internal bool Compasses()
        {
            bool result;
            
            result=fSession.JobSettings.ReadBool(null,ConfigurationControl.SettingCompasses,false);
            return result;
        }

        public ItemId GetParentId(
                                string path)
        {
            ItemId result;
            string parentPath;

            // GetDirectoryName drops the last path component, so "Planner\Tasks\Call" gives
            // "Planner\Tasks". That parent path is then looked up through the session as a type-0
            // OnePlannerId.
            parentPath=System.IO.Path.GetDirectoryName(path);
            result=fSession.ItemIdFromDatabaseItemId(new OnePlannerId(parentPath,0));
            return result;
        }
    }  // class UpgradeMgr

    /// <summary>
    /// Keeps a native manager pointer inside a managed object and returns it unchanged from
    /// Manager. It neither copies nor releases what the pointer refers to.
    /// </summary>
    public class DatabaseManagerHolder
    {
        static WxLibrary sm_Library = new WxLibrary();

        private unsafe Biz.IManager* fManager;

        public unsafe DatabaseManagerHolder(Biz.IManager* manager)
        {
            fManager=manager;       
        }

        public unsafe Biz.IManager* Manager {
            get {
                return fManager;
            }
        }
    }  // class DatabaseManagerHolder

    [PlugIn("GoBinder 2005 / PlanPlus for Windows 4.0 Database Upgrade", PlugInType.SyncProvider, Author="Northwind Software")]
    public class SpPlanPlusImport : ISyncProvider
    {
        static WxLibrary sm_Library = new WxLibrary();

        private ISyncSession fSession;
        private UpgradeMgr fUpgrade;

        public SpPlanPlusImport()
        {
        }

        public static string GetImportDisplayName()
        {
            string result;
            
            result="Import items from a GoBinder 2005 / PlanPlus for Windows 4.0 Database";
            return result;
        }
        
        public static string GetImportBriefHelp()
        {
            string result;
            
            result="Imports data, including appointments, tasks, contacts, notes, etc., from a GoBinder 2005 or PlanPlus fo"+
                "r Windows 4.0 database.";
            return result;
        }

        public static Control GetImportConfigurationControl()
        {
            ConfigurationControl control;
            Control result;
            control=new ConfigurationControl();
            control.SetSyncProviderType(typeof(SpPlanPlusImport));
            result=control;
            return result;
        }

        /// <summary>
        /// Finds the database file of an earlier install in the current user's registry. The
        /// application short name selects a key under HKCU\Software, and an unrecognized name uses
        /// the default key. A non-empty Filename value is resolved against the Personal folder and
        /// returned if that file exists. Only the second alternative key falls back: when its key,
        /// value or file is missing, the loop retries once with the default key. Every other miss
        /// returns an empty string.
        /// </summary>
        public static string GetExistingDatabasePath(IBinderApplication binderApplication)
        {
            string profilePath;
            string regKeyPath;
            RegistryKey regKey;
            string databasePath;
            string dbFileName;
            
            profilePath=System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal);
            regKeyPath=binderApplication.ApplicationShortName;
            if (regKeyPath=="PlanPlus for Windows") {
                regKeyPath="QuadeLin\\PlanPlusWindows";
            } else if (regKeyPath=="Backpack") {
                regKeyPath="Blackboard\\Backpack";
            } else {
                regKeyPath="Garviria\\GoBinder";
            }
            for(;;) {
                regKey=Registry.CurrentUser.OpenSubKey(string.Format("Software\\{0}",regKeyPath),false);
                if (regKey!=null) {
                    // GetValue falls back to an empty string when Filename is absent, so a missing
                    // value is handled like an empty one.
                    dbFileName=regKey.GetValue("Filename","").ToString();
                    if (0<dbFileName.Length) {
                        // An absolute Filename is kept as is by Path.Combine. A relative one is
                        // normalized: with a Personal folder of C:\Docs, the value ..\Data\x.db
                        // gives C:\Data\x.db.
                        databasePath=System.IO.Path.GetFullPath(System.IO.Path.Combine(profilePath,dbFileName));
                        if (System.IO.File.Exists(databasePath)) {
                            return databasePath;
                        }
                        if (regKeyPath!="Blackboard\\Backpack") {
                            return "";
                        }
                    }
                }
                if (regKeyPath!="Blackboard\\Backpack") {
                    break;
                }
                // On the second pass regKeyPath no longer equals the alternative key, so the check
                // above ends the loop after a single retry.
                regKeyPath="Garviria\\GoBinder";
            }
            return "";
        }

        public virtual string ConnectionDescription
        {
            get
            {
                string result;
                result=""; 
                return result;
            }
        }

        public virtual SyncProviderCapabilities Capabilities
        {
            get
            {
                SyncProviderCapabilities result;
                SyncProviderCapabilities caps;
                
                caps=new SyncProviderCapabilities();
                // The link-type flags are a fixed mask. Writing and continuous sync are both
                // declared unsupported.
                caps.LinkTypeFlags=(LinkTypeFlags)0xEE000;
                caps.SupportsContinuous=false;
                caps.CanWrite=false;
                result=caps;
                return result;
            }
        }

        /// <summary>
        /// Opens the older database the job names and starts the upgrade over it.
        /// </summary>
        public virtual unsafe void StartSession(ISyncSession session)
        {
            string path;

            fSession=session;
            // When the job has no path setting, an empty string is passed to Biz.IManager.Open as
            // is.
            path=((ISyncImportSession)session).JobSettings.ReadString(null,ConfigurationControl.SettingPath,"");
            // ReportChanges and Read dereference fUpgrade, so StartSession must run before either;
            // until then both throw NullReferenceException.
            fUpgrade=new UpgradeMgr(Biz.IManager.Open(path),session);
            fUpgrade.StartSession();
        }

        public virtual void ReportChanges(object state)
        {
            // The state object from the host is not passed on.
            fUpgrade.ReportChanges();
        }

        public virtual Item Read(ItemId itemId)
        {
            Item result;
            
            result=fUpgrade.ReadItem(itemId);
            return result;
        }

        public virtual void FlushChanges()
        {
        }
    }  // class SpPlanPlusImport
}  // namespace Upgrade
