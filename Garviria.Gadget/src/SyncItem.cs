/*
 * Wraps a nested dictionary for script and COM callers; the item's data lives in its "Task" entry.
 * Id, properties, attributes and inline value all read or write that inner dictionary, while the
 * IDictionary members act on the outer one. The public constructor creates a new item with a fresh
 * GUID. The internal constructor keeps a reference to a dictionary taken from the store, so edits
 * change that dictionary in place. Complete and Forward change date properties through SetProp.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Garviria.Gadget {

    [Guid("5abb0060-75a5-11db-9fe1-0800200c9a66")]
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ISyncItem : IDictionary {
        string Id { get; }
        string GetAttribute(string name);
        void SetAttribute(string name, string value);
        string GetProp(string key);         // these methods provided for scripting and
        void SetProp(string key, string value);       // to save the latency that we get from inside the component
        string GetValue();          // gets the text inline between the tags
        void SetValue(string value);
        void Complete();
        void Forward();
    }

    [Guid("f587f2f0-75a6-11db-9fe1-0800200c9a66")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("Garviria.Gadget.SyncItem")]
    [ComVisible(true)]
    public class SyncItem : ISyncItem {
        private const string cTask = "Task";
        private const string cGlobalItemId = "GlobalItemId";
        private const string cAttributes = "attributes";
        private const string cValue = "value";


        private const string cEndUtcDateTimeNullable = "EndUtcDateTimeNullable";
        private const string cCompletedUtcDateTimeNullable = "CompletedUtcDateTimeNullable";

        /// <summary>
        /// Outer dictionary; every accessor expects a "Task" key that holds an IDictionary.
        /// </summary>
        private IDictionary fData;

        /// <summary>
        /// The new item holds only its GlobalItemId and has no nested "attributes" dictionary, so
        /// GetAttribute and SetAttribute need that dictionary to be added first.
        /// </summary>
        public SyncItem() {
            fData = new Hashtable();
            string guid = Guid.NewGuid().ToString();
            Hashtable task = new Hashtable();
            task[cGlobalItemId] = guid;
            fData[cTask] = task;
        }

        internal SyncItem(IDictionary data) {
            fData = data;
        }

        public string Id {
            get {
                IDictionary task = (IDictionary)fData[cTask];				
                return (string)task[cGlobalItemId];
            }
        }

        public string GetAttribute(string name) {
            IDictionary task = (IDictionary)fData[cTask];
            IDictionary attributes = (IDictionary)task[cAttributes];
            return (string)attributes[name];
        }

        public void SetAttribute(string name, string value) {
            IDictionary task = (IDictionary)fData[cTask];
            IDictionary attributes = (IDictionary)task[cAttributes];
            attributes[name] = value;
        }

        /// <summary>
        /// A missing property comes back as "" instead of null.
        /// </summary>
        public string GetProp(string key) {
            IDictionary task = (IDictionary)fData[cTask];
            string value = (string)task[key];
            if(value == null) {
                value = "";
            }
            return value;
        }

        public void SetProp(string key, string value) {
            IDictionary task = (IDictionary)fData[cTask];
            task[key] = value;
        }

        public string GetValue()
        {
            IDictionary task = (IDictionary)fData[cTask];
            string value = (string)task[cValue];
            if (value == null)
            {
                value = "";
            }
            return value;
        }

        public void SetValue(string value)
        {
            IDictionary task = (IDictionary)fData[cTask];
            task[cValue] = value;
        }

		/// <summary>
		/// Sets only the completion time, leaving CompletionStatus as it is. Using local noon keeps
		/// the UTC date on the same calendar day for offsets within twelve hours, e.g. UTC+2 gives
		/// 10:00 UTC.
		/// </summary>
		public void Complete(){
			// Make time noon
			DateTime toDate = DateTime.Today;
			toDate = toDate.AddHours(12);
	
			// Needs to be in UTC
			toDate = toDate.ToUniversalTime();

			SetProp(cCompletedUtcDateTimeNullable, toDate.ToString(System.Globalization.CultureInfo.InvariantCulture));
	    }

		/// <summary>
		/// Moves the due date one day later; an empty or unparseable due date makes DateTime.Parse
		/// throw FormatException.
		/// </summary>
		public void Forward(){
			DateTime toDate = DateTime.Parse(GetProp(cEndUtcDateTimeNullable), System.Globalization.CultureInfo.InvariantCulture);

			toDate = toDate.AddDays(1.0);

			SetProp(cEndUtcDateTimeNullable, toDate.ToString(System.Globalization.CultureInfo.InvariantCulture));

        }

        /// <summary>
        /// These IDictionary members pass straight through to the outer dictionary, not the "Task"
        /// entry.
        /// </summary>
        public void Add(object key, object value) {
            fData.Add(key, value);
        }

        public bool Contains(object key) {
            return fData.Contains(key);
        }

        public void Clear() {
            fData.Clear();
        }

        public IDictionaryEnumerator GetEnumerator() {
            return fData.GetEnumerator();
        }

        public void Remove(object key) {
            fData.Remove(key);
        }

        public bool IsFixedSize {
            get {
                return fData.IsFixedSize;
            }
        }

        public bool IsReadOnly {
            get {
                return fData.IsReadOnly;
            }
        }

        public object this[object key] {
            get {
                return fData[key];
            }
            set {
                fData[key] = value;
            }
        }

        public ICollection Keys {
            get {
                return fData.Keys;
            }
        }

        public ICollection Values {
            get {
                return fData.Values;
            }
        }

        public int Count {
            get {
                return fData.Count;
            }
        }

        public bool IsSynchronized {
            get {
                return fData.IsSynchronized;
            }
        }

        public object SyncRoot {
            get {
                return fData.SyncRoot;
            }
        }

        public void CopyTo(Array array, int index) {
            fData.CopyTo(array, index);
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }
    }
}
