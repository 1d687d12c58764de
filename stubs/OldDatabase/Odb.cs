// Stand-in for the older product's object database (Odb): the COM object store that kept every
// folder, note, appointment, task, contact and planner record of a GoBinder 2005 / PlanPlus 4.0
// database. That engine cannot be had, so this reads a small text file of its own format instead:
//
//   OLDDB 1                          first line: signature and version
//   ; comment
//   [kind \path\of\object]           one section per object; kind is folder, note, appointment, ...
//   key = value                      properties; a key may repeat (pages, strokes, locators, ...);
//                                    "\n" in a value stands for a line break
//
// The Biz layer (Biz.cs) answers the upgrade plug-in's calls from these records.
using System;
using System.Collections;
using System.IO;
using System.Text;

namespace Odb
{
	/// <summary>One stored object: its kind, its path in the database and its properties in file order.</summary>
	public class ObjectRecord
	{
		private string fKind;
		private string fPath;
		private ArrayList fKeys = new ArrayList();
		private ArrayList fValues = new ArrayList();

		/// <summary>The file writes paths with backslashes; they are handed out with this machine's separator.</summary>
		public ObjectRecord(string kind, string path)
		{
			fKind = kind;
			fPath = path.Replace('\\', System.IO.Path.DirectorySeparatorChar);
		}

		public string Kind { get { return fKind; } }
		public string Path { get { return fPath; } }
		public int Count { get { return fKeys.Count; } }
		public string KeyAt(int index) { return (string)fKeys[index]; }
		public string ValueAt(int index) { return (string)fValues[index]; }

		public void Add(string key, string value)
		{
			fKeys.Add(key);
			fValues.Add(value);
		}

		/// <summary>The first value of the key, or null when the object has none.</summary>
		public string Get(string key)
		{
			int index = fKeys.IndexOf(key);
			return index < 0 ? null : (string)fValues[index];
		}

		public string[] GetAll(string key)
		{
			ArrayList values = new ArrayList();
			for (int i = 0; i < fKeys.Count; i++)
			{
				if ((string)fKeys[i] == key)
				{
					values.Add(fValues[i]);
				}
			}
			return (string[])values.ToArray(typeof(string));
		}
	}

	/// <summary>Reads a database file into its records.</summary>
	public class ObjectFile
	{
		public const string Signature = "OLDDB 1";

		private ArrayList fRecords = new ArrayList();

		public ObjectFile(string path)
		{
			using (StreamReader reader = new StreamReader(path, Encoding.UTF8))
			{
				string line = reader.ReadLine();
				if (line == null || line.Trim() != Signature)
				{
					throw new FormatException(string.Format("'{0}' is not an older database file.", path));
				}
				ObjectRecord record = null;
				int number = 1;
				while ((line = reader.ReadLine()) != null)
				{
					number++;
					line = line.Trim();
					if (line.Length == 0 || line[0] == ';')
					{
						continue;
					}
					if (line[0] == '[' && line[line.Length - 1] == ']')
					{
						line = line.Substring(1, line.Length - 2).Trim();
						int space = line.IndexOf(' ');
						if (space < 0)
						{
							throw new FormatException(string.Format("Line {0}: a section needs a kind and a path.", number));
						}
						record = new ObjectRecord(line.Substring(0, space).ToLowerInvariant(), line.Substring(space + 1).Trim());
						fRecords.Add(record);
						continue;
					}
					int equals = line.IndexOf('=');
					if (record == null || equals < 0)
					{
						throw new FormatException(string.Format("Line {0}: expected 'key = value' inside a section.", number));
					}
					record.Add(line.Substring(0, equals).Trim().ToLowerInvariant(),
						line.Substring(equals + 1).Trim().Replace("\\n", "\n"));
				}
			}
		}

		public ArrayList Records { get { return fRecords; } }
	}
}
