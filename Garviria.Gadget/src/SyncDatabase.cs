/*
 * Keeps an in-memory, sorted list of the day's tasks on top of a file-backed store, and lets COM
 * or script callers page through it and save or delete items. The constructor checks the files of
 * two named stores and picks the file with the newest UtcLastAccessTime, creating a default entry
 * when there is none. It then loads each file that passes the daily filter into a sorted list and
 * an id lookup table. Saves and deletes update both structures and the store together. Changes
 * made outside this instance arrive as store events and are queued; they reach the list only when
 * a caller drains the queues through the GetNext methods.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;

using Garviria.Spitfile;

using Microsoft.Win32;

namespace Garviria.Gadget {

	/// <summary>
	/// Index arguments and results refer to positions in the sorted daily list, not to files in the
	/// store; the GetNext methods return null once their queue is empty.
	/// </summary>
	[Guid("478d5cd0-74de-11db-9fe1-0800200c9a66")]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[ComVisible(true)]
	public interface ISyncDatabase {
		int Count();
		void SaveItem(ISyncItem item);
		void DeleteItem(string id);
		ISyncItem GetItemById(string id);
		ISyncItem GetItemByIndex(int index);
		int IndexOf(string id);
		string IdOf(int index);
		ISyncItem GetNextCreated();
		ISyncItem GetNextDeleted();
		ISyncItem GetNextUpdated();
	}

	[Guid("26b7166f-2726-5011-191e-0ba2c11ed051")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("Garviria.Gadget.SyncDatabase")]
	[ComVisible(true)]
	public class SyncDatabase : ISyncDatabase, IComparer {
		private const string cPriorityLevel = "PriorityLevel";
		private const string cPriorityRank = "PriorityRank";
		private const string cDateCreated = "DateCreated";

		private const string cDueDateProp  = "EndUtcDateTimeNullable";
		private const string cCompletionStatus  = "CompletionStatus";
		private const string cCompletedUtcDateTimeNullable = "CompletedUtcDateTimeNullable";

		/// <summary>
		/// Store that is opened for the chosen file; its entries are keyed by item id plus ".xml".
		/// </summary>
		private Database fSpitfileDatabase;
		/// <summary>
		/// Items in Compare order; IndexOf depends on this list staying sorted.
		/// </summary>
		private ArrayList fSortList;
		/// <summary>
		/// Maps item id to the item held in the sorted list; only items that passed the daily
		/// filter are entered.
		/// </summary>
		private Hashtable fLookupTable;
		/// <summary>
		/// External changes reported by store events wait here until GetNextCreated, GetNextDeleted
		/// or GetNextUpdated applies them.
		/// </summary>
		private Queue fCreatedQueue;
		private Queue fDeletedQueue;
		private Queue fUpdatedQueue;
		private const string DatabasePathKey = "DatabasePath";
		private const string DatabaseElementKey = "Database";

		public SyncDatabase() {
			fLookupTable = new Hashtable();
			fSortList = new ArrayList();
			fCreatedQueue = new Queue();
			fDeletedQueue = new Queue();
			fUpdatedQueue = new Queue();

			Database outlookDatabase = new Database("PlanPlusWindows");
			Database ppwDatabase = new Database("PlanPlusOutlook");

			string mostRecentDatabase = "";
			DateTime mostRecentTime = DateTime.MinValue;

			// A file wins only if its time is strictly later, so on a tie the first file seen is
			// kept, and the first list is checked before the second.
			foreach (string filename in outlookDatabase.Files)
			{
				IDictionary fileWrapper = outlookDatabase[filename];
				IDictionary databaseElement = (IDictionary)(fileWrapper[DatabaseElementKey]);
				IDictionary attributes = (IDictionary)databaseElement["attributes"];
				DateTime UtcLastAccessTime = DateTime.Parse((string)attributes["UtcLastAccessTime"], CultureInfo.InvariantCulture);
				if (UtcLastAccessTime > mostRecentTime)
				{
					mostRecentTime = UtcLastAccessTime;
					mostRecentDatabase = filename;
				}
			}

			foreach (string filename in ppwDatabase.Files)
			{
				IDictionary fileWrapper = ppwDatabase[filename];
				IDictionary databaseElement = (IDictionary)(fileWrapper[DatabaseElementKey]);
				IDictionary attributes = (IDictionary)databaseElement["attributes"];
				DateTime UtcLastAccessTime = DateTime.Parse((string)attributes["UtcLastAccessTime"], CultureInfo.InvariantCulture);
				if (UtcLastAccessTime > mostRecentTime)
				{
					mostRecentTime = UtcLastAccessTime;
					mostRecentDatabase = filename;
				}
			}

			// No file in either store was found, so a default entry is written to the first store
			// and its file name is used.
			if (mostRecentDatabase.Length == 0)
			{
                mostRecentDatabase = CreateDefaultPPWDatabase(outlookDatabase);
			}

			// The chosen file name minus its extension names the store to open, e.g. "<guid>.xml"
			// opens store "<guid>".
			fSpitfileDatabase = new Database(Path.GetFileNameWithoutExtension(mostRecentDatabase));
			fSpitfileDatabase.Created += new DatabaseFileChangedEvent(OnItemCreated);
			fSpitfileDatabase.Deleted += new DatabaseFileChangedEvent(OnItemDeleted);
			fSpitfileDatabase.Updated += new DatabaseFileChangedEvent(OnItemUpdated);
			foreach (string filename in fSpitfileDatabase.Files)
			{
				SyncItem item = new SyncItem(fSpitfileDatabase[filename]);
				if (IncludeInDailyTasklist(item)) {
                    InsertIntoDatabase(item);
				}
			}
		}

		/// <summary>
		/// Returns true only when the due date parses, is neither the MinValue nor the MaxValue
		/// sentinel, and falls on or before today; a "Completed" item must also have a completion
		/// date of today. Example: due yesterday and not completed gives true; due yesterday and
		/// completed yesterday gives false.
		/// </summary>
		private bool IncludeInDailyTasklist(ISyncItem item) {
			bool includeItemInDailyList = false;

			string dueDateString = item.GetProp(cDueDateProp);
			if (dueDateString != null) {
				try {
					DateTime dueDate = DateTime.MaxValue;
					try {
                        // A due date that cannot be parsed stays MaxValue and is treated as the
                        // sentinel, so the item is excluded.
                        dueDate = DateTime.Parse(dueDateString, CultureInfo.InvariantCulture).Date;
					} catch {
					}

					// Check for a sentinel value on the due date. The sentinel values are DateTime.MinValue,
					// and DateTime.MaxValue. We Check because the old data used DateTime.MaxValue instead of
					// null, and new data uses DateTime.MinValue.
					if (dueDate != DateTime.MinValue &&
						dueDate != DateTime.MaxValue &&
						dueDate <= DateTime.Today) {
						// Currently using the "Completed" flag so that there is a way to filter out
						// items that have been completed on this day but will not show up in tomorrow's list.
						// No one really uses this flag on PPW, so we should be able to give it a special meaning.
						// If we loose an item instaed of 'filtering out' then that's not the worst thing. We
						// have to be careful, however, about filtering out items without this flag when implementing
						// Recurring tasks and such.
						string completionStatus = item.GetProp(cCompletionStatus);
						if (completionStatus == "Completed") {
							string completedUtcString = item.GetProp(cCompletedUtcDateTimeNullable);
							// A missing or bad completion date stays MaxValue, which never equals
							// today, so the item is excluded.
							DateTime completedUtc = DateTime.MaxValue;
							try {
								completedUtc = DateTime.Parse(completedUtcString, CultureInfo.InvariantCulture).Date;
							} catch(Exception e) {
								Trace.WriteLine("Task status 'Completed' but invalid completion date in IncludeInDailyTasklist: " + e.Message);
							}
							if (completedUtc == DateTime.Today) {
								includeItemInDailyList = true;
							}
						} else {
							includeItemInDailyList = true;
						}
					}
				} catch(Exception e) {
					Trace.WriteLine("Error in IncludeInDailyTasklist: " + e.Message);
				}
			}
			return includeItemInDailyList;
		}

        /// <summary>
        /// The list is sorted again after the append, which keeps later binary searches valid.
        /// </summary>
        private void InsertIntoDatabase(ISyncItem item) {
            fSortList.BinarySearch(item, this);
            fSortList.Add(item);
            fSortList.Sort(this);
            fLookupTable[item.Id] = item;
        }

        /// <summary>
        /// Clears both structures by id; an id that is not in the list is ignored.
        /// </summary>
        private void RemoveItemIdFromDatabase(string itemId) {
            ISyncItem currentItem = (ISyncItem)fLookupTable[itemId];
            if (currentItem != null) {
                fSortList.Remove(currentItem);
            }
            fLookupTable.Remove(itemId);
        }

		/// <summary>
		/// Any item not in the lookup table gets a new DateCreated. This includes items that exist
		/// in the store but were left out of the daily list.
		/// </summary>
		public void SaveItem(ISyncItem item) {
			ISyncItem currentItem = (ISyncItem)fLookupTable[item.Id];
			if (currentItem == null) {
				item.SetProp(cDateCreated, Convert.ToString(DateTime.UtcNow, CultureInfo.InvariantCulture));
			}

			// Reference comparison: only passing a different instance from the one already held,
			// or a new one, stamps DateModified.
			if (currentItem != item) {
				// indicates that the item has been modified
				item.SetProp("DateModified", Convert.ToString(DateTime.UtcNow, CultureInfo.InvariantCulture));
			}

			// The item is removed and then reinserted so that its position reflects the changed
			// properties, or so that it drops out if it no longer passes the filter.
			RemoveItemIdFromDatabase(item.Id);

			if (IncludeInDailyTasklist(item)) {
				InsertIntoDatabase(item);
			}

			// The store is written even when the item is left out of the daily list.
			fSpitfileDatabase[item.Id + ".xml"] = item;
		}

        /// <summary>
        /// Acts only on ids that are in the daily list; the store entry is cleared by assigning
        /// null.
        /// </summary>
        public void DeleteItem(string id) {
            ISyncItem currentItem = (ISyncItem)fLookupTable[id];
			if (currentItem != null) {
				fLookupTable.Remove(id);
				fSortList.Remove(currentItem);
				fSpitfileDatabase[id + ".xml"] = null;
			}
		}

		public int Count() {
			return fSortList.Count;
		}

		public ISyncItem GetItemById(string guid) {
			return (ISyncItem)fLookupTable[guid];
		}

		public ISyncItem GetItemByIndex(int index) {
			return (ISyncItem)fSortList[index];
		}

		/// <summary>
		/// The binary search finds the item because the list is sorted by the same comparer, and
		/// Compare ends on Id, so two items only match when their ids match.
		/// </summary>
		public int IndexOf(string id) {
			ISyncItem item = (ISyncItem)fLookupTable[id];
			if (item == null) {
				return -1;
			}
			int sortIndex = fSortList.BinarySearch(item, this);
			Trace.WriteLine("SyncDatabase.IndexOf returning " + sortIndex + " for id: " + id);
			return sortIndex;
		}

		/// <summary>
		/// An index outside the list throws from ArrayList instead of returning null.
		/// </summary>
		public string IdOf(int index) {
			ISyncItem item = (ISyncItem)fSortList[index];
			if (item == null) {
				return null;
			}
			return item.Id;
		}

		/// <summary>
		/// Applies one queued external creation. The item is still returned when the filter keeps
		/// it out of the list. If an equal item is already listed, it returns null and the dequeued
		/// item is discarded.
		/// </summary>
		public ISyncItem GetNextCreated() {
			if (fCreatedQueue.Count == 0) {
				return null;
			}
			ISyncItem item = (ISyncItem)fCreatedQueue.Dequeue();
			int index = fSortList.BinarySearch(item, this);
			if (index >= 0) {
				Trace.Write("*** GetNextCreated Error: Item already in list! ***");
				return null;
			}
			if (IncludeInDailyTasklist(item)) {
				InsertIntoDatabase(item);
			}
			return item;
		}

		public ISyncItem GetNextDeleted() {
			if (fDeletedQueue.Count == 0) {
				return null;
			}
			// The returned item is the instance that was in the list when the delete event
			// arrived.
			ISyncItem item = (ISyncItem)fDeletedQueue.Dequeue();
			RemoveItemIdFromDatabase(item.Id);
			return item;
		}

		/// <summary>
		/// Updates can move an item into or out of the daily list, because the filter runs again on
		/// the new data.
		/// </summary>
		public ISyncItem GetNextUpdated() {
			if (fUpdatedQueue.Count == 0) {
				return null;
			}
			ISyncItem item = (ISyncItem)fUpdatedQueue.Dequeue();
            RemoveItemIdFromDatabase(item.Id);
			if (IncludeInDailyTasklist(item)) {
				InsertIntoDatabase(item);
			}
			return item;
		}

		/// <summary>
		/// Handlers ignore changes marked internal and queue external ones without touching the
		/// list; the GetNext methods apply them later.
		/// </summary>
		private void OnItemCreated(object sender, DatabaseFileChangedEventArgs args) {
			if (args.InternalChange) {
				return;
			}
			SyncItem item = new SyncItem(fSpitfileDatabase[args.Filename]);
			if(!fLookupTable.Contains(item.Id)) {
				fCreatedQueue.Enqueue(item);
			}
		}

		private void OnItemDeleted(object sender, DatabaseFileChangedEventArgs args) {
			if (args.InternalChange) {
				return;
			}
			// Slightly hacky: Remove the .xml extension from the filename to
			// get the itemId.
			string itemId = args.Filename;
			// Strips the last four characters, the ".xml" suffix, e.g. "abc.xml" gives id "abc".
			itemId = itemId.Substring(0, itemId.Length - 4);
			ISyncItem item = (ISyncItem)fLookupTable[itemId];
			if (item != null) {
				fDeletedQueue.Enqueue(item);
			}
		}

		private void OnItemUpdated(object sender, DatabaseFileChangedEventArgs args) {
			if (args.InternalChange) {
				return;
			}
            SyncItem item = new SyncItem(fSpitfileDatabase[args.Filename]);
			fUpdatedQueue.Enqueue(item);
		}

		/// <summary>
		/// Writes a new entry with the nested shape the constructor reads, Database then attributes
		/// then UtcLastAccessTime, and returns its GUID-based file name. The stored DatabasePath is
		/// the last document path from the registry, resolved against the Personal folder when
		/// relative, or a fixed default file in the My Databases folder when that path is empty or
		/// the file is missing.
		/// </summary>
		private string CreateDefaultPPWDatabase(Database PPWDatabaseDatabase) {

			// Determine whether PPW seemed to have a document opened by checking the registry
			string homeFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
			string databaseFolder = Path.Combine(homeFolder, "My Databases");
			string lastPath = ReadRegistryString("MainForm", "Filename", string.Empty);
			if (lastPath != null && lastPath.Length > 0)
			{
				if (!Path.IsPathRooted(lastPath))
				{
					lastPath = Path.Combine(homeFolder, lastPath);
					// E.g. "Docs\plan.go" becomes the full path under the user's Personal folder.
					lastPath = Path.GetFullPath(lastPath);
				}
				if (!File.Exists(lastPath))
				{
					lastPath = null;
				}
			}

			if (lastPath == null || lastPath.Length == 0)
			{
				// PPW doesn't seem to have a document opened (because we have an Outlook document
				// that expired, and PPW doesn't have a document opened. Use a default document
				string lastFileName = string.Format(CultureInfo.InvariantCulture, "{0}.{1}", "PlanPlus for Windows", "go");
				lastPath = Path.Combine(databaseFolder, lastFileName);
			}

			// Make the PPW document
			string newFilename = Guid.NewGuid().ToString() + ".xml";

			Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Creating default PPW database in gadget. Assigning new id: {0}", Path.GetFileNameWithoutExtension(newFilename)));

			Hashtable databaseElement = new Hashtable();
			databaseElement[DatabasePathKey] = lastPath;
			databaseElement["UtcLastAccessTime"] = DateTime.UtcNow.ToString(CultureInfo.InvariantCulture);

			Hashtable attributes = new Hashtable();
			attributes["attributes"] = databaseElement;

			Hashtable newFile = new Hashtable();
			newFile[DatabaseElementKey] = attributes;
			PPWDatabaseDatabase[newFilename] = newFile;

			return newFilename;
		}

		/// <summary>
		/// Reads a string value from a fixed subkey of the current-user hive, returning
		/// defaultValue when the value is missing.
		/// </summary>
		private string ReadRegistryString(string section, string key, string defaultValue)
		{
			string returnValue = defaultValue;

			// The section becomes part of a registry path through Path.Combine, so invalid path
			// characters in section and key are replaced with '-'.
			char[] invalidChars = Path.GetInvalidPathChars();
			foreach (char c in invalidChars)
			{
				section = section.Replace(c, '-');
				key     = key.Replace(c, '-');
			}

			lock (this)
			{
				RegistryKey rootBaseKey = Registry.CurrentUser;
				string rootKeyName = "Software\\Garviria\\GoBinder Platform";
				string rootSubKeyName = Path.Combine(rootKeyName, section);
				// CreateSubKey opens the key, or creates it if it does not exist, so the read does
				// not fail on a first run.
				RegistryKey registryKey = rootBaseKey.CreateSubKey(rootSubKeyName);
				if (registryKey != null)
				{
					try {
						returnValue = (string)registryKey.GetValue(key, defaultValue);
					} catch (System.ArgumentException)
					{ /* Key doesn't exist, return default */
					} catch (System.Security.SecurityException)
					{ /* Security violation, perhaps couldn't OpenSubKey, return default */
					}
				}
			}

			return returnValue;
		}

		/// <summary>
		/// Maps levels onto letters that sort in priority order: High "A", Normal "B", Low "C", and
		/// anything else, including an empty string, "D" and last.
		/// </summary>
		private string MapPriorityLevelToLetter(string priorityLevel) {
			if (priorityLevel == "High") {
				return "A";
			}
			if (priorityLevel == "Normal") {
				return "B";
			}
			if (priorityLevel == "Low") {
				return "C";
			}
			return "D";
		}

		/// <summary>
		/// Sort order: non-completed items before completed ones, then priority letter, then
		/// PriorityRank ascending, then DateCreated ascending, then Id.
		/// </summary>
		public int Compare(object object1, object object2) {
			ISyncItem left = (ISyncItem)object1;
			ISyncItem right = (ISyncItem)object2;

			// Completed tasks always go last
			string leftCompletionStatus = left.GetProp(cCompletionStatus);
			string rightCompletionStatus = right.GetProp(cCompletionStatus);
			// When both statuses differ and neither is "Completed", the comparison moves on to
			// priority.
			if (leftCompletionStatus != rightCompletionStatus) {
				if (leftCompletionStatus == "Completed") {
					return 1;
				}
				if (rightCompletionStatus == "Completed") {
					return -1;
				}
			}

			// Priority rank is by "Level", "PriorityRank", then "DateCreated"
			string leftPriorityLevel = MapPriorityLevelToLetter(left.GetProp(cPriorityLevel));
			string rightPriorityLevel = MapPriorityLevelToLetter(right.GetProp(cPriorityLevel));

			int result = string.Compare(leftPriorityLevel, rightPriorityLevel);
			if (result != 0) {
				return result;
			}

			int leftPriorityRank;
			try {
				leftPriorityRank = int.Parse(left.GetProp(cPriorityRank));
			} catch {
				// A missing or non-numeric rank counts as 100. For example, ranks "3" and "" give
				// 3 - 100 = -97, so the left item comes first.
				leftPriorityRank = 100;
			}
			int rightPriorityRank;
			try {
				rightPriorityRank = int.Parse(right.GetProp(cPriorityRank));
			} catch {
				rightPriorityRank = 100;
			}
			result = leftPriorityRank - rightPriorityRank;
			if (result != 0) {
				return result;
			}

			DateTime leftCreateDate;
			try {
				leftCreateDate = DateTime.Parse(left.GetProp(cDateCreated), CultureInfo.InvariantCulture);
			} catch {
				// A creation date that cannot be parsed sorts after every valid date.
				leftCreateDate = DateTime.MaxValue;
			}
			DateTime rightCreateDate;
			try {
				rightCreateDate = DateTime.Parse(right.GetProp(cDateCreated), CultureInfo.InvariantCulture);
			} catch {
				rightCreateDate = DateTime.MaxValue;
			}
			result = leftCreateDate.CompareTo(rightCreateDate);
			if (result != 0) {
				return result;
			}

			// If the items are still equal, compare the GUIDs
			return string.Compare(left.Id, right.Id);
		}
	}

}
