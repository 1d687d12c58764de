using System;
using System.Collections;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Xml;

namespace Garviria.Spitfile
{
	// The DatabaseFileChangedEventArgs class is used to provide event information to a DatabaseFileChangedEvent delegate.
	public sealed class DatabaseFileChangedEventArgs: EventArgs
	{
		private string fFilename;
		private IDictionary fData;
		private bool fInternalChange;
		
		// Constructs a DatabaseFileChangedEventArgs object for the specified file and indicates if the event was caused by a change from this program.
		internal DatabaseFileChangedEventArgs(string filename, IDictionary data, bool internalChange)
		{
			fFilename = filename;
			fData = data;
			fInternalChange = internalChange;
		}

		// The relative name of the database file that changed.
		public string Filename
		{
			get
			{
				return fFilename;
			}
		}

		// The new value of the database or file item, or (for folders) newly discovered items.
		// Indices into this value may be -1, indicating that an item applies to the top-level instead of to a specific item.
		public IDictionary Data
		{
			get
			{
				return fData;
			}
		}

		// true if the change was from this program, or false if from another program.
		public bool InternalChange
		{
			get
			{
				return fInternalChange;
			}
		}
	}

	// The Database class allows convenient modification of files containing simple data.
	// To improve reliability and ease of use, files will be written only at the directory root level.
	// When the database is accessed by threads in multiple processes, changes written by one process will be detected and Created and Updated events will be raised.
	// File deletions can only be detected with tombstones, so database deletes will raise Deleted events even in multiple process scenerios (as well as within a single process).
	// Internally the database uses Hashtables for simple serialization of XML documents and for indexing across multiple files.
	// The data format is very simple:
	// <Class>
	//	<attributes><PropertyName>value</PropertyName></attributes>
	//	<PropertyName type="PropertyType">value</PropertyName>
	// </Class>
	public partial class Database: IDisposable
	{
		// The process ID of the process which last wrote the data block.
		private const string WriterProcessIdKey = "_WriterProcessId";

		// A random number representing the caller instance that last wrote the data block.
		private const string WriterInstanceIdKey = "_WriterInstanceIdKey";

		// The UTC time the data block was last written.
		public const string UtcWriteTimeAttributeKey = "UtcWriteTime";

		// The key name for the Hashtable containing the attributes of an element.
		public const string AttributesKey = "attributes";

		// The key name for the value element of a simple element (with a single valuem used by the Hashtable serialization format).
		public const string ValueKey = "value";

		// The key for a section in the database file to put a tombstone to track deletes over the network.
		private const string TombstoneKey = "_Tombstone";

		// The file extension used to mark a tombstone.
		private const string TombstoneExtension = ".tombstone";

		// The file extension used to mark a valid database file for processing.
		public const string FileExtension = ".xml";

		private static TraceSwitch sTraceSwitch;

		// Gets TraceSwitch used for Database debugging messages.
		public static TraceSwitch TraceSwitch
		{
			get
			{
				return sTraceSwitch;
			}
		}

		// The common location under the user's application data directory for holding database files.
		private static string sDatabasesPath;

		// Gets the path under the user's application data directory for Garviria databases.
		private static string DatabasesPath
		{
			get
			{
	            return sDatabasesPath;
			}
		}

		/// <summary>
		/// The static constructor runs once per process, so every Database shares one root folder
		/// and DataFile is initialized with it before any instance reads or writes.
		/// </summary>
		static Database()
		{
			sTraceSwitch = new TraceSwitch("Database", "Trace Database Events");
            sDatabasesPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Garviria\\Spitfile");
            DataFile.Initialize(sDatabasesPath);
		}

		/// <summary>
		/// Written into every file this instance saves; a read counts as an internal change only
		/// when both this id and the current process id match, so two Database objects in one
		/// process still see each other's writes as external.
		/// </summary>
		private System.Guid fId = System.Guid.NewGuid(); // get a unique id for this instance of the database mechanism in the process
		private string fDatabasePath; // the path specific to this database
		private FolderFileWatcher fWatcher; // the folder watcher that triggers events when database files are created, changed, or deleted
		private Hashtable fDatabaseItems = new Hashtable(); // a collection of database items derived from the Hashtable serialization format.
		private DatabaseFileChangedEvent fCreated;
		private DatabaseFileChangedEvent fUpdated;
		private DatabaseFileChangedEvent fDeleted;

		// Constructs a new Database for the currently logged on user identified by databaseId.
		public Database(string databaseId)
		{
			if (!Directory.Exists(DatabasesPath))
				Directory.CreateDirectory(DatabasesPath);

			fDatabasePath = Path.Combine(DatabasesPath, databaseId);
			if (!Directory.Exists(fDatabasePath))
				Directory.CreateDirectory(fDatabasePath);

			// The watcher filter matches .xml, yet the delete handler also checks the renamed name
			// for the tombstone extension, since a rename away from .xml is reported as a deletion
			// of the old name.
			fWatcher = new FolderFileWatcher(fDatabasePath, "*.xml");
			fWatcher.Created += new FileChangedEvent(DatabaseFileCreated);
			fWatcher.Updated += new FileChangedEvent(DatabaseFileUpdated);
			fWatcher.Deleted += new FileChangedEvent(DatabaseFileDeleted);

			// Events are enabled before the initial scan so a file written during the scan is not
			// missed; holding the lock keeps handlers from touching fDatabaseItems until the scan
			// has filled it.
			lock (this)
			{
				fWatcher.EnableRaisingEvents = true;
				RefreshAllDatabaseInfo();
			}
		}

		// Exposes the collection of database files in the directory.
		public string[] Files
		{
			get
			{
        		// Copies the keys so callers get a snapshot; keys are lower-cased file names, not
        		// the names passed to the setter.
        		return (string[])new ArrayList(fDatabaseItems.Keys).ToArray(typeof(string));
			}
		}

		// Gets or sets any database file in the Hashtable serialized format.
		public IDictionary this[string filename]
		{
			get
			{
				lock (this)
				{
					// Keys are stored lower-cased, so lookups ignore case; a missing name returns
					// null.
					return fDatabaseItems[filename.ToLower()] as Hashtable;
				}
			}
			set
			{
				// Assigning null deletes the file, and does nothing if the name is not loaded.
				if (value == null)
				{
					if (fDatabaseItems.ContainsKey(filename.ToLower()))
					{
						var absoluteFilename = Path.Combine(fDatabasePath, filename);
						var tombstone = new Hashtable();
						var tombstoneData = new Hashtable();
						tombstone[TombstoneKey] = tombstoneData;

						// A stale tombstone of the same name would make the following move fail,
						// so it is removed first.
						File.Delete(absoluteFilename + TombstoneExtension);
						// The tombstone content is written over the live file first so that its
						// writer ids travel with the rename; the deleted handler reads them back
						// to decide whether the delete was internal.
						WriteDatabaseFile(filename, tombstone);
						// Renaming rather than deleting lets other processes see the removal as a
						// rename carrying the writer ids instead of a bare delete.
						File.Move(absoluteFilename, absoluteFilename + TombstoneExtension);
					}
				}
				else
					WriteDatabaseFile(filename, value);
			}
		}

		// Called when a file matching "*.xml" is discovered for the database directory.
		private void DatabaseFileCreated(object sender, FileChangedEventArgs args)
		{
			// do nothing if it isn't an XML file
			if (Path.GetExtension(args.NewFilename) != FileExtension)
				return;

			if (TraceSwitch.TraceVerbose)
				Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: file {1} created", Path.GetFileName(fDatabasePath), Path.GetFileName(args.NewFilename)));

			Hashtable data = null;
			bool internalChange = false;
			lock (this)
			{
				try
				{
					// If the read throws, data stays null and the file is still added with a null
					// value and a Created event is raised.
					data = ReadDatabaseFile(args.NewFilename, out internalChange);

					// if this is a tombstone marker then don't add it as a file
					if ((data != null) && (data[TombstoneKey] != null))
					{
						// don't do any notification of a delete because the caller can't see tombstones
						return;
					}
				}
				catch (Exception ex)
				{
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Exception reading new database file {0}: {1}", args.NewFilename, ex));
				}
				// The indexer assignment adds or replaces, for example when the initial scan
				// already loaded it.
				fDatabaseItems[args.NewFilename.ToLower()] = data;
				if (TraceSwitch.TraceVerbose)
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: file {1} added to items", Path.GetFileName(fDatabasePath), Path.GetFileName(args.NewFilename)));
			}

			// The delegate is copied to a local so a concurrent unsubscribe cannot null it between
			// the check and the call; handlers run outside the lock.
			DatabaseFileChangedEvent callback = fCreated;
			if (callback != null)
				callback(this, new DatabaseFileChangedEventArgs(args.NewFilename, data, internalChange));
		}

		// Called when a file matching "*.xml" is changed in the database directory.
		private void DatabaseFileUpdated(object sender, FileChangedEventArgs args)
		{
			if (TraceSwitch.TraceVerbose)
				Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: file {1} updated", Path.GetFileName(fDatabasePath), Path.GetFileName(args.NewFilename)));

			Hashtable data = null;
			bool internalChange = false;
			lock (this)
			{
				try
				{
					data = ReadDatabaseFile(args.NewFilename, out internalChange);

					// if this is a tombstone marker then don't add it as a file
					// this will only happen if raw writes put these in locations similar to the tombstone names
					if ((data != null) && (data[TombstoneKey] != null))
					{
						// don't do any notification of a delete because the caller can't see tombstones
						return;
					}
				}
				catch (Exception ex)
				{
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Exception reading updated database file {0}: {1}", args.NewFilename, ex));
				}
				// The indexer assignment adds or replaces, so an update for a name never seen
				// before still lands in the items.
				fDatabaseItems[args.NewFilename.ToLower()] = data;
				if (TraceSwitch.TraceVerbose)
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: file {1} updated in items", Path.GetFileName(fDatabasePath), Path.GetFileName(args.NewFilename)));
			}

			DatabaseFileChangedEvent callback = fUpdated;
			if (callback != null)
				callback(this, new DatabaseFileChangedEventArgs(args.NewFilename, data, internalChange));
		}

		// Called when a file matching "*.xml" is deleted from the database directory.
		private void DatabaseFileDeleted(object sender, FileChangedEventArgs args)
		{
			// it isn't an XML file (a tombstone file will be included in this handler (with the same old filename))
			if (Path.GetExtension(args.OldFilename) != FileExtension)
				return;

			if (TraceSwitch.TraceVerbose)
				Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: file {1} deleted", Path.GetFileName(fDatabasePath), Path.GetFileName(args.OldFilename)));

			bool internalChange = false;
			lock (this)
			{
				// Only a rename to the tombstone extension carries writer ids; a plain delete
				// leaves internalChange false.
				if (Path.GetExtension(args.NewFilename) == TombstoneExtension)
				{
					try
					{
						ReadDatabaseFile(args.NewFilename, out internalChange); // get internal change flag of tombstone
					}
					catch (Exception ex)
					{
						Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Exception reading updated database file {0}: {1}", args.OldFilename, ex));
					}
					// The cached entry for the tombstone is dropped only for this instance's own
					// deletes.
					if (internalChange)
						DataFile.Remove(Path.Combine(fDatabasePath, args.NewFilename));
				}
				fDatabaseItems.Remove(args.OldFilename.ToLower());
				if (TraceSwitch.TraceVerbose)
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: file {1} removed from items", Path.GetFileName(fDatabasePath), Path.GetFileName(args.OldFilename)));
			}

			DatabaseFileChangedEvent callback = fDeleted;
			if (callback != null)
				callback(this, new DatabaseFileChangedEventArgs(args.OldFilename, null, internalChange));
		}

		// Walk the key directory and load any *.xml files into the database items.
		private void RefreshAllDatabaseInfo()
		{
			// remove log file entries leftover from a previous session
			foreach (string absoluteFilename in Directory.GetFiles(fDatabasePath, "*" + TombstoneExtension))
			{
				// delete it from cache
				DataFile.Remove(Path.Combine(fDatabasePath, absoluteFilename));
			}

			bool internalChange;
			foreach (string absoluteFilename in Directory.GetFiles(fDatabasePath, "*.xml"))
			{
				if (TraceSwitch.TraceVerbose)
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Database {0}: reading file {1}", Path.GetFileName(fDatabasePath), Path.GetFileName(absoluteFilename)));
				try
				{
					var data = ReadDatabaseFile(absoluteFilename, out internalChange);

					// if this is a tombstone marker then don't add it as a file
					if ((data != null) && (data[TombstoneKey] != null))
					{
						// remove file entry since on a refresh we don't need to know about old tombstones
						DataFile.Remove(Path.Combine(fDatabasePath, absoluteFilename));
						continue;
					}

					// Add throws on two files whose names differ only by case; the catch logs it
					// and the later file is skipped.
					fDatabaseItems.Add(Path.GetFileName(absoluteFilename).ToLower(), data);
				}
				catch (Exception ex)
				{
					Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Exception reading new database file {0}: {1}", absoluteFilename, ex));
				}
			}
		}

		// Loads the attributes of the current element.
		private static Hashtable LoadAttributes(XmlTextReader xml)
		{
			var data = new Hashtable();
			while (xml.MoveToNextAttribute())
			{
				try
				{
					data[xml.Name] = xml.Value;
				}
				catch (FormatException ex)
				{
					Trace.WriteLine(string.Format("Exception parsing database file at line {0} offset {1}: {2}", xml.LineNumber, xml.LinePosition, ex));
				}
				catch (ArgumentException ex)
				{
					Trace.WriteLine(string.Format("Exception parsing database file at line {0} offset {1}: {2}", xml.LineNumber, xml.LinePosition, ex));
				}
			}

			// Returning null for no attributes lets callers omit the attributes key entirely.
			if (data.Count < 1)
				return null;
			
			return data;
		}

		// Simplifies complexElement with only a value node.
		private static object SimplifyComplexElement(Hashtable data)
		{
			if (data != null)
			{
				// An element with no attributes and no children collapses to null, and one with
				// only text collapses to that text, so <Name>x</Name> loads as the string "x".
				if (data.Count == 0)
					return null;
				if ((data.Count == 1) && (data.ContainsKey(ValueKey)))
					return data[ValueKey];
			}
			return data;
		}

		// Recursively loads a complex element.
		private static Hashtable LoadComplexElement(XmlTextReader xml)
		{
			var data = new Hashtable();

			// load all attributes
			var attributeData = LoadAttributes(xml);
			if (attributeData != null)
				data[AttributesKey] = attributeData;

			xml.MoveToElement();
			// An empty element with no attributes returns null after the reader is advanced past
			// it, so it loads like a missing value.
			if (xml.IsEmptyElement)
			{
				xml.Read();
				if (attributeData == null)
					return null;
			}
			else
			{
				xml.Read();
				while ((xml.NodeType != XmlNodeType.EndElement) && !xml.EOF)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						string name = null;
						name = xml.Name;
						Hashtable element = LoadComplexElement(xml);
						object simpleElement = SimplifyComplexElement(element);
						// Repeated child names become an ArrayList in document order: two <Item>
						// children give a list of two values.
						if (data[name] != null)
						{
							if (data[name] is ArrayList)
							{
								((ArrayList)data[name]).Add(simpleElement);
							}
							else
							{
								var newElement = new ArrayList();
								newElement.Add(data[name]);
								newElement.Add(simpleElement);
								data[name] = newElement;
							}
						}
						else
						{
							data[name] = simpleElement;
						}
					}
					else if (xml.NodeType == XmlNodeType.Text)
					{
						string value = null;
						value = xml.ReadString();
						if (data[ValueKey] != null)
						{
							if (data[ValueKey] is ArrayList)
							{
								((ArrayList)data[ValueKey]).Add(value);
							}
							else
							{
								var newElement = new ArrayList();
								newElement.Add(data[ValueKey]);
								newElement.Add(value);
								data[ValueKey] = newElement;
							}
						}
						else
						{
							data[ValueKey] = value;
						}
					}
					else
					{
						xml.Skip();
					}
				}
				// Steps past the end element so the caller's loop resumes at the next sibling.
				xml.Read();
			}
			
			return data;
		}

		// Recursively loads a database file into a hashtable representation.
		private Hashtable LoadDatabaseFile(XmlTextReader xml, out bool internalChange)
		{
			var data = new Hashtable();
			// The root name is taken before LoadComplexElement advances the reader.
			string documentRootName = xml.Name;
			var complexElement = LoadComplexElement(xml);

			internalChange = false;

			if ((complexElement != null) && (complexElement[AttributesKey] != null))
			{
				var attributes = (IDictionary)complexElement[AttributesKey];
				if (attributes[WriterProcessIdKey] != null)
					internalChange = (string.CompareOrdinal(Convert.ToString(Process.GetCurrentProcess().Id, CultureInfo.InvariantCulture), Convert.ToString(attributes[WriterProcessIdKey], CultureInfo.InvariantCulture)) == 0) && (string.CompareOrdinal(Convert.ToString(fId, CultureInfo.InvariantCulture), Convert.ToString(attributes[WriterInstanceIdKey], CultureInfo.InvariantCulture)) == 0);
				// The writer ids are stripped so callers never see them; UtcWriteTime is left in
				// place.
				attributes.Remove(WriterProcessIdKey);
				attributes.Remove(WriterInstanceIdKey);
			}

			var simpleElement = SimplifyComplexElement(complexElement);
			data[documentRootName] = simpleElement;
			return data;
		}

		// Reads a database file and returns a property dictionary representation of it.
		private Hashtable ReadDatabaseFile(string filename, out bool internalChange)
		{
			using (Stream stream = DataFile.OpenForRead(Path.Combine(fDatabasePath, filename)))
			{
				var xml = new XmlTextReader(stream);
				// A null resolver keeps the reader from fetching external entities or DTDs.
				xml.XmlResolver = null;
				xml.WhitespaceHandling = WhitespaceHandling.Significant;

				xml.MoveToContent();
				return LoadDatabaseFile(xml, out internalChange);
			}
		}

		// convert attributes from their type representation to string representation
		private static void WriteAttributes(XmlTextWriter xml, IDictionary data)
		{
			// convert the common attributes to string representation here rather than with a ToString type converter in the property
			try
			{
				foreach (DictionaryEntry item in data)
				{
					string keyString = Convert.ToString(item.Key, CultureInfo.InvariantCulture);
					string valueString = Convert.ToString(item.Value, CultureInfo.InvariantCulture);
					xml.WriteAttributeString(keyString, valueString);
				}
			}
			catch (Exception ex)
			{
				Trace.WriteLine(string.Format(CultureInfo.InvariantCulture, "Exception writing database item attributes: {0}", ex));
			}
		}

		// Recursively writes out a complex element.
		private void WriteDatabaseFile(XmlTextWriter xml, IDictionary data)
		{
			foreach (DictionaryEntry item in data)
			{
				string key = (string)item.Key;
				xml.WriteStartElement(key);
				if (item.Value != null)
				{
					if (item.Value is IDictionary)
					{
						IDictionary subElement = (IDictionary)item.Value;

						// special case: create attributes if needed
						if (subElement[AttributesKey] == null)
							subElement[AttributesKey] = new Hashtable();

						// set internal keys for which process/instance made this change
						((IDictionary)subElement[AttributesKey])[WriterProcessIdKey] = Process.GetCurrentProcess().Id;
						((IDictionary)subElement[AttributesKey])[WriterInstanceIdKey] = fId;
						((IDictionary)subElement[AttributesKey])[UtcWriteTimeAttributeKey] = DateTime.UtcNow;

						WriteComplexElement(xml, (IDictionary)item.Value);
					}
					else
					{
						string valueString = Convert.ToString(item.Value, CultureInfo.InvariantCulture);
						xml.WriteString(valueString);
					}
				}
				xml.WriteEndElement();
			}
		}

		// Create a database file from a property dictionary.
		private void WriteDatabaseFile(string filename, IDictionary data)
		{
			using (var stream = DataFile.OpenForUpdate(Path.Combine(fDatabasePath, filename)))
			{
				var xml = new XmlTextWriter(stream, System.Text.Encoding.UTF8);
				xml.Formatting = Formatting.Indented;
				xml.WriteStartDocument();
				WriteDatabaseFile(xml, data);
				xml.WriteEndDocument();
				// The writer must be closed before Commit so all buffered XML reaches the stream
				// before the file goes live.
				xml.Close();
				xml = null;
				stream.Commit();
			}
		}

		// Raised when an external database file is created.
		public event DatabaseFileChangedEvent Created
		{
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add
			{
				fCreated += value;
			}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove
			{
				fCreated -= value;
			}
		}

		// Raised when an external database file is updated.
		public event DatabaseFileChangedEvent Updated
		{
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add
			{
				fUpdated += value;
			}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove
			{
				fUpdated -= value;
			}
		}

		// Raised when an external database file is deleted.
		public event DatabaseFileChangedEvent Deleted
		{
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			add
			{
				fDeleted += value;
			}
			[MethodImplAttribute(MethodImplOptions.Synchronized)]
			remove
			{
				fDeleted -= value;
			}
		}

		// Flushes all updated files to disk.
		public void Flush()
		{
			if (fWatcher != null)
				fWatcher.Flush();
		}

		// Releases all resources held by the FolderFileWatcher object.
		public void Dispose()
		{
			if (fWatcher != null)
			{
				fWatcher.Dispose();
				fWatcher = null;
			}
		}
	}
}
