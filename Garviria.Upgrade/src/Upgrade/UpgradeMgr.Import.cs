using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Garviria.Data;
using Garviria.Data.Items;
using Garviria.Ink;
using Garviria.Ink.Scribble;
using Garviria.PlugIn;
using Garviria.Sync;

namespace Upgrade
{
    /// <summary>
    /// The import itself: ReportChanges reports every object of each chosen kind of the older
    /// database to the sync session, and ReadItem converts the one the session asks for into an item
    /// of the open database.
    /// </summary>
    public partial class UpgradeMgr
    {
        /// <summary>
        /// The kinds of older objects, indexed by OnePlannerId.ItemType; a folder is 0, the type
        /// GetParentId asks for.
        /// </summary>
        internal static readonly string[] sm_Kinds = {
            "folder", "note", "appointment", "task", "contact", "dailynote",
            "course", "announcement", "mission", "value", "goal", "compass" };

        /// <summary>
        /// The dotted type each kind becomes; a compass becomes one role entry per role.
        /// </summary>
        internal static readonly DottedType[] sm_Types = {
            new DottedType("Item.Folder"), new DottedType("Item.Note"), new DottedType("Item.Appointment"),
            new DottedType("Item.Action.Task"), new DottedType("Item.Contact"), new DottedType("Item.Note.DailyNote"),
            new DottedType("Item.Course"), new DottedType("Item.Note.Announcement"), new DottedType("Item.Note.FCMission"),
            new DottedType("Item.Note.FCValue"), new DottedType("Item.Action.Goal"), new DottedType("Item.FCRoleEntry") };

        public static readonly FieldId FieldTitle = FieldId.Register(Item.DottedTypeItem, "Title", typeof(string));
        public static readonly FieldId FieldStart = FieldId.Register(Item.DottedTypeItem, "Start", typeof(DateTime));
        public static readonly FieldId FieldEnd = FieldId.Register(Item.DottedTypeItem, "End", typeof(DateTime));
        public static readonly FieldId FieldDate = FieldId.Register(Item.DottedTypeItem, "Date", typeof(DateTime));
        public static readonly FieldId FieldLocation = FieldId.Register(Item.DottedTypeItem, "Location", typeof(string));
        public static readonly FieldId FieldPriority = FieldId.Register(Item.DottedTypeItem, "Priority", typeof(int));
        public static readonly FieldId FieldPriorityNumber = FieldId.Register(Item.DottedTypeItem, "PriorityNumber", typeof(int));
        public static readonly FieldId FieldCompleted = FieldId.Register(Item.DottedTypeItem, "Completed", typeof(bool));
        public static readonly FieldId FieldFirstName = FieldId.Register(Item.DottedTypeItem, "FirstName", typeof(string));
        public static readonly FieldId FieldLastName = FieldId.Register(Item.DottedTypeItem, "LastName", typeof(string));
        public static readonly FieldId FieldCompany = FieldId.Register(Item.DottedTypeItem, "Company", typeof(string));
        public static readonly FieldId FieldJobTitle = FieldId.Register(Item.DottedTypeItem, "JobTitle", typeof(string));
        public static readonly FieldId FieldBirthday = FieldId.Register(Item.DottedTypeItem, "Birthday", typeof(DateTime));
        public static readonly FieldId FieldRelatives = FieldId.Register(Item.DottedTypeItem, "Relatives", typeof(ContactRelativeCollection));
        public static readonly FieldId FieldLocators = FieldId.Register(Item.DottedTypeItem, "Locators", typeof(ContactLocatorCollection));

        /// <summary>
        /// Width of the text written into notes: the page less its margins.
        /// </summary>
        private const int TextWidth=19050;

        private Hashtable fReported=new Hashtable();
        private Hashtable fUnlocked=new Hashtable();

        /// <summary>
        /// Reports each object of the chosen kinds; objects under a protected folder are reported
        /// only once its password was given.
        /// </summary>
        public unsafe void ReportChanges()
        {
            bool[] chosen;
            int type;

            chosen=new bool[] { Notes(), Notes(), Appointments(), Tasks(), Contacts(), DailyNotes(),
                                Courses(), Announcements(), MissionValues(), MissionValues(), Goals(), Compasses() };
            for(type=0;type<sm_Kinds.Length;type++) {
                if (!chosen[type]) continue;
                foreach(Biz.BizObject obj in fManager->GetObjects(sm_Kinds[type])) {
                    if (!Unlocked(obj.Path)) continue;
                    if (sm_Kinds[type]=="compass") {
                        // One role entry for each role of the week.
                        foreach(string role in obj.GetStrings("role")) {
                            Report(new OnePlannerId(System.IO.Path.Combine(obj.Path,role.Split(':')[0]),type));
                        }
                    } else {
                        Report(new OnePlannerId(obj.Path,type));
                    }
                }
            }
        }

        private void Report(OnePlannerId id)
        {
            ItemId itemId;

            itemId=fSession.ItemIdFromDatabaseItemId(id);
            fReported[itemId]=id;
            fSession.ReportItemChanged(itemId);
        }

        /// <summary>
        /// Asks once for the password of each protected folder on the path; true when every one
        /// of them was opened.
        /// </summary>
        private unsafe bool Unlocked(string path)
        {
            Biz.BizObject folder;
            EnterPassword prompt;
            string folderPath;

            for(folderPath=System.IO.Path.GetDirectoryName(path);
                (folderPath!=null)&&(folderPath.Length>1);
                folderPath=System.IO.Path.GetDirectoryName(folderPath)) {
                folder=fManager->GetObject(folderPath);
                if ((folder==null)||(folder.PasswordHash==0)) continue;
                if (!fUnlocked.Contains(folderPath)) {
                    prompt=new EnterPassword();
                    prompt.SetFolderName(folder.Name);
                    prompt.SetPasswordHash(folder.PasswordHash);
                    fUnlocked[folderPath]=(prompt.ShowDialog()==DialogResult.OK);
                    prompt.Dispose();
                }
                if (!(bool)fUnlocked[folderPath]) return false;
            }
            return true;
        }

        /// <summary>
        /// Converts the older object that was reported under itemId into an item of that id.
        /// </summary>
        public unsafe Item ReadItem(ItemId itemId)
        {
            OnePlannerId id;
            Biz.BizObject obj;
            Item item;
            string kind;
            string role;

            id=(OnePlannerId)fReported[itemId];
            kind=sm_Kinds[id.ItemType];
            role=null;
            if (kind=="compass") {
                role=System.IO.Path.GetFileName(id.Path);
                obj=fManager->GetObject(System.IO.Path.GetDirectoryName(id.Path));
            } else {
                obj=fManager->GetObject(id.Path);
            }
            item=new Item(sm_Types[id.ItemType]);
            item.ItemId=itemId;
            switch(kind) {
            case "folder":
            case "note":
                item.Row[FieldTitle]=ConvertTitle(obj,"title");
                LinkToFolder(item,id.Path);
                ConvertNotes(item,obj,"created");
                break;
            case "appointment":
                item.Row[FieldTitle]=ConvertTitle(obj,"subject");
                item.Row[FieldLocation]=obj.GetString("location");
                item.Row[FieldStart]=ConvertTime(obj.GetTime("start"));
                item.Row[FieldEnd]=ConvertTime(obj.GetTime("end"));
                ConvertNotes(item,obj,"start");
                break;
            case "task":
                ConvertTask(item,obj);
                break;
            case "contact":
                ConvertContact(item,obj);
                break;
            case "dailynote":
                item.Row[FieldDate]=ConvertTime(obj.GetTime("date"));
                ConvertNotes(item,obj,"date");
                break;
            case "course":
                item.Row[FieldTitle]=obj.GetString("name");
                item.Row[FieldLocation]=obj.GetString("room");
                item.Row[FieldStart]=ConvertTime(obj.GetTime("start"));
                item.Row[FieldEnd]=ConvertTime(obj.GetTime("end"));
                ConvertDetails(item,new string[] { "Instructor:", obj.GetString("instructor") });
                break;
            case "announcement":
                item.Row[FieldTitle]=ConvertTitle(obj,"title");
                item.Row[FieldDate]=ConvertTime(obj.GetTime("date"));
                ConvertNotes(item,obj,"date");
                break;
            case "mission":
            case "value":
                item.Row[FieldTitle]=ConvertTitle(obj,"title");
                ConvertNotes(item,obj,"created");
                break;
            case "goal":
                item.Row[FieldTitle]=ConvertTitle(obj,"title");
                item.Row[FieldDate]=ConvertTime(obj.GetTime("due"));
                ConvertNotes(item,obj,"due");
                break;
            case "compass":
                item.Row[FieldTitle]=role;
                item.Row[FieldDate]=ConvertTime(obj.GetTime("week"));
                foreach(string entry in obj.GetStrings("role")) {
                    if (entry.Split(':')[0]==role) {
                        ConvertDetails(item,new string[] { "Goal:", entry.Substring(role.Length+1) });
                    }
                }
                break;
            }
            return item;
        }

        private unsafe void ConvertTask(Item item, Biz.BizObject obj)
        {
            string priority;
            int lPriority;

            item.Row[FieldTitle]=ConvertTitle(obj,"subject");
            item.Row[FieldDate]=ConvertTime(obj.GetTime("due"));
            item.Row[FieldCompleted]=obj.GetBool("completed");
            // The older priority is a letter and a number, such as A1.
            priority=obj.GetString("priority");
            lPriority=int.MaxValue;
            if (priority.Length>0) {
                global::Module.TaskSetPriority(priority[0],(priority.Length>1)?int.Parse(priority.Substring(1)):0,&lPriority);
            }
            item.Row[FieldPriority]=global::Module.AbcFromPriority(lPriority);
            item.Row[FieldPriorityNumber]=global::Module.TaskGetPriorityNumber(lPriority);
            ConvertNotes(item,obj,"due");
        }

        private void ConvertContact(Item item, Biz.BizObject obj)
        {
            ContactRelativeCollection relatives;
            ContactLocatorCollection locators;
            string[] parts;

            item.Row[FieldFirstName]=obj.GetString("first");
            item.Row[FieldLastName]=obj.GetString("last");
            item.Row[FieldCompany]=obj.GetString("company");
            item.Row[FieldJobTitle]=obj.GetString("jobtitle");
            item.Row[FieldBirthday]=ConvertTime(obj.GetTime("birthday"));
            relatives=new ContactRelativeCollection();
            // A relative is written as its relationship code and name, such as 1:John Doe.
            foreach(string relative in obj.GetStrings("relative")) {
                parts=relative.Split(new char[] { ':' },2);
                Module.AddContactRelative(relatives,parts[1],int.Parse(parts[0]));
            }
            item.Row[FieldRelatives]=relatives;
            locators=new ContactLocatorCollection();
            global::Module.AddContactLocator(locators,obj.GetString("phone"),ContactLocatorType.Phone);
            global::Module.AddContactLocator(locators,obj.GetString("email"),ContactLocatorType.Email);
            global::Module.AddContactLocator(locators,obj.GetString("mobile"),ContactLocatorType.Mobile);
            item.Row[FieldLocators]=locators;
            ConvertNotes(item,obj,"created");
        }

        private static unsafe string ConvertTitle(Biz.BizObject obj, string property)
        {
            IInkPlus* pIInkPlus;
            string result;

            pIInkPlus=obj.GetInkPlus(property);
            if (pIInkPlus==null) return obj.Name;
            result=ConvertInkPlus(pIInkPlus).ToEncodedText();
            IInkPlus.Release(pIInkPlus);
            return result;
        }

        private static DateTime ConvertTime(CWxTime time)
        {
            return time.IsNull ? DateTime.MinValue : WXMIN_DATE.AddDays(time.Value);
        }

        /// <summary>
        /// Saves the object's ink note, dated by the given time property, as the item's notes.
        /// </summary>
        private unsafe void ConvertNotes(Item item, Biz.BizObject obj, string dateProperty)
        {
            IInkNote2* pIInkNote2;
            CWxTime tmDate;

            pIInkNote2=obj.GetInkNote();
            if (pIInkNote2==null) return;
            tmDate=obj.GetTime(dateProperty);
            SaveNotes(item,ConvertInkNote2(pIInkNote2,&tmDate));
            IInkNote2.Release(pIInkNote2);
        }

        /// <summary>
        /// Writes labelled values that the item has no field for into its notes.
        /// </summary>
        private void ConvertDetails(Item item, string[] labelsAndValues)
        {
            Document document;
            Page page;
            TextElement text;
            TextAttributes attributes;
            int i;

            document=new Document();
            page=new Page(document);
            attributes=new TextAttributes(new Font("Arial",10.0F));
            text=new TextElement(page,1270,1000,TextWidth,attributes);
            for(i=0;i+1<labelsAndValues.Length;i+=2) {
                Module.AddText(text,labelsAndValues[i],labelsAndValues[i+1],attributes);
            }
            if (text.Length==0) return;
            page.DrawElements.Add(text);
            page.UpdateSize();
            document.Pages.Add(page);
            SaveNotes(item,document);
        }

        /// <summary>
        /// Links a note or folder to the folder it stands in, when that is a folder of the older
        /// database.
        /// </summary>
        private unsafe void LinkToFolder(Item item, string path)
        {
            Biz.BizObject folder;
            ArrayList links;

            folder=fManager->GetObject(System.IO.Path.GetDirectoryName(path));
            if ((folder==null)||(folder.Kind!="folder")) return;
            links=new ArrayList(item.Links);
            links.Add(new Link(LinkType.Parent,null,new SortKey(System.IO.Path.GetFileName(path)),GetParentId(path)));
            item.Links=(Link[])links.ToArray(typeof(Link));
        }

        /// <summary>
        /// The title as ink plus: with bSingleLine, line breaks become spaces.
        /// </summary>
        public static unsafe InkString ConvertInkPlus(IInkPlus* pIInkPlus, bool bSingleLine)
        {
            string text;

            text=pIInkPlus->Text;
            if (bSingleLine) text=text.Replace("\n"," ");
            return InkString.FromPlainText(global::Module.ManageString(text));
        }

        /// <summary>
        /// Builds an ink document from the note: each page's typed text and its strokes. The paper
        /// indexes pick no stationery here: the pages keep the default one. Returns null when the
        /// note cannot be read, so that ConvertInkNote2 tries again.
        /// </summary>
        public static unsafe Document ConvertInkNoteSave(
                            IInkNote2* pIInkNote2,
                            CWxTime* tmDate,
                            int firstPaperIndex,
                            int otherPaperIndex)
        {
            Document document;
            Page page;
            TextElement text;
            Biz.InkNotePage source;
            int i;

            try {
                document=new Document();
                if (!tmDate->IsNull) document.Date=WXMIN_DATE.AddDays(tmDate->Value);
                for(i=0;i<pIInkNote2->PageCount;i++) {
                    source=pIInkNote2->GetPage(i);
                    page=new Page(document);
                    if (source.Text.Length>0) {
                        text=new TextElement(page,1270,1000,TextWidth,new TextAttributes(new Font("Arial",10.0F)));
                        text.Insert(0,source.Text,new TextAttributes(new Font("Arial",10.0F)));
                        page.DrawElements.Add(text);
                    }
                    foreach(Point[] points in source.Strokes) {
                        page.Ink.CreateStroke(points);
                    }
                    page.StrokesAdded(page.Ink.Strokes);
                    page.UpdateSize();
                    document.Pages.Add(page);
                }
            } catch (Exception e) {
                Trace.WriteLine(e.ToString());
                return null;
            }
            return document;
        }
    }  // class UpgradeMgr
}  // namespace Upgrade
