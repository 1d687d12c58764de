using System;
using System.Globalization;
using System.Collections;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.IO;
using System.Text;
using System.Xml;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Represents an flag UI of Elements on the Scribble control.
	/// </summary>
	public sealed class Flags : IList
	{
		/// <summary>
		/// A single shared list; new Flags(true) copies its entries instead of sharing them.
		/// </summary>
		private static Flags sStandardFlags;
		private ArrayList fFlags;  // list of flags

		public Flags()
		{
			fFlags = new ArrayList();
		}

		/// <summary>
		/// With standard set, starts with copies of the four built-in flags.
		/// </summary>
		public Flags(bool standard)
		{
			fFlags = new ArrayList();
			if (standard)
				foreach (Flag f in StandardFlags)
					fFlags.Add( (Flag)(f.Clone()) );
		}

		/// <summary>
		/// Built with Add, which clones each flag, so the stored entries are never the instances
		/// created here.
		/// </summary>
		static Flags()
		{
			sStandardFlags = new Flags();
			sStandardFlags.Add(new Flag("Flag",58,58,false, Color.Empty, Color.Empty));
			sStandardFlags.Add(new Flag("To Do",128,136,false, Color.Empty, Color.Empty));
			sStandardFlags.Add(new Flag("Important",68,68,false, Color.Empty, Color.Empty));
			sStandardFlags.Add(new Flag("Question",102,102,false, Color.Empty, Color.Empty));
		}

		/// <summary>
		/// Returns the list of standard flags.
		/// </summary>
		public static Flags StandardFlags
		{
			get {return sStandardFlags;}
		}

		/// <summary>
		/// Gets the number of flags in the collection.
		/// </summary>
		public int Count
		{
			get {return fFlags.Count;}
		}

		/// <summary>
		/// Not currently supported.
		/// Specifies that the IList access is synchronized (hread-safe).
		/// </summary>
		bool ICollection.IsSynchronized
		{
			get {return false;}
		}

		/// <summary>
		/// Not currently supported.
		/// Gets an object which can be used to synchronize access to the collection.
		/// </summary>
		object ICollection.SyncRoot
		{
			// Returns null, so callers cannot lock on the collection through ICollection.
			get {return null;}
		}

		/// <summary>
		/// Specifies that the collection has no fixed size.
		/// </summary>
		bool IList.IsFixedSize
		{
			get {return false;}
		}

		/// <summary>
		/// Not currently supported.
		/// Determines whether the collection is read-only.
		/// </summary>
		bool IList.IsReadOnly
		{
			get {return false;}
		}

		/// <summary>
		/// Gets or sets the flag at the specified position.
		/// </summary>
		public Flag this[int index]
		{
			get {return fFlags[index] as Flag;}
			// The setter and Insert store the given instance directly, whereas Add and AddRange
			// store clones.
			set {fFlags[index] = value;}
		}

		/// <summary>
		/// See Flags.this[int].
		/// </summary>
		object IList.this[int index]
		{
			get {return this[index];}
			set {this[index] = (Flag)value;}
		}

		/// <summary>
		/// Not supported on collection members - can be used to copy members of the collection.
		/// </summary>
		void ICollection.CopyTo(Array array, int index)
		{
			fFlags.CopyTo(array, index);
		}

		/// <summary>
		/// Can be used to copy the flags in the collection to a typed array.
		/// </summary>
		public void CopyTo(Flag[] array, int index)
		{
			((ICollection)this).CopyTo(array, index);
		}

		/// <summary>
		/// Removes all flags from the collection
		/// </summary>
		public void Clear()
		{
			fFlags.Clear();
		}

		/// <summary>
		/// Adds the specified flag to the collection.
		/// </summary>
		/// <returns>The position of the new flag in the collection.</returns>
		public int Add(Flag flag)
		{
			// A clone is stored, so the flag passed in is not the one in the collection; Remove or
			// Contains with it then depend on Flag's equality.
			return fFlags.Add((Flag)(flag.Clone()));
		}

		/// <summary>
		/// See Flags.Add(Flag).
		/// </summary>
		/// <returns>The position of the new flag in the collection.</returns>
		int IList.Add(object item)
		{
			return Add((Flag)item);
		}

		/// <summary>
		/// Adds the specified flags to the collection.
		/// </summary>
		public void AddRange(Flags flags)
		{
			foreach(Flag f in flags)
				fFlags.Add((Flag)(f.Clone()));
		}

		/// <summary>
		/// Removes the specified flag from the collection.
		/// </summary>
		public void Remove(Flag flag)
		{
			fFlags.Remove(flag);
		}

		/// <summary>
		/// See Flags.Remove(Flag).
		/// </summary>
		void IList.Remove(object item)
		{
			Remove((Flag)item);
		}

		/// <summary>
		/// Removes the flag at the specified position from the collection.
		/// </summary>
		public void RemoveAt(int index)
		{
			fFlags.RemoveAt(index);
		}

		/// <summary>
		/// Inserts the specified flag into the collection at the specified position.
		/// </summary>
		public void Insert(int index, Flag flag)
		{
			fFlags.Insert(index, flag);
		}

		/// <summary>
		/// See Flags.Insert(int, Flag).
		/// </summary>
		void IList.Insert(int index, object item)
		{
			Insert(index, (Flag)item);
		}

		/// <summary>
		/// Indicates whether the specified flag is in the collection.
		/// </summary>
		public bool Contains(Flag flag)
		{
			return fFlags.Contains(flag);
		}

		/// <summary>
		/// See Flags.Contains(Flag).
		/// </summary>
		bool IList.Contains(object item)
		{
			return Contains((Flag)item);
		}

		/// <summary>
		/// Indicates the index of the specified flag.
		/// </summary>
		public int IndexOf(Flag flag)
		{
			return fFlags.IndexOf(flag);
		}

		/// <summary>
		/// See Flags.IndexOf(Flag).
		/// </summary>
		int IList.IndexOf(object item)
		{
			return IndexOf((Flag)item);
		}

		/// <summary>
		/// Restores the collection from an XML string.
		/// </summary>
		public void Load(string data)
		{
			// Null or empty input leaves the current flags as they are.
			if (data == null || data.Length == 0)
				return;

			try
			{
				ArrayList flags = new ArrayList();
				XmlTextReader reader = new XmlTextReader(data, XmlNodeType.Document, new XmlParserContext(null, null, null, XmlSpace.None));
				// No resolver is set, so external entities and DTDs are not fetched.
				reader.XmlResolver = null;
				reader.MoveToContent();

				// Only a non-empty root named "flags" is read; any other root replaces the list
				// with an empty one.
				if (reader.Name == "flags" && !reader.IsEmptyElement)
				{
					reader.Read();
					// Children other than flag elements are skipped, so unknown entries do not
					// stop loading.
					while (reader.NodeType != XmlNodeType.EndElement)
					{
						if (reader.NodeType == XmlNodeType.Element && reader.Name == "flag")
						{
							flags.Add(Flag.Load(reader));
						}
						else
							reader.Skip();
					}
				}

				reader.Close();
				// The list is swapped only after a complete parse, so malformed XML leaves the old
				// flags in place.
				fFlags = flags;
			}
			catch(XmlException)
			{
			}
		}
		
		/// <summary>
		/// Serializes the collection as an XML string.
		/// </summary>
		public string Save()
		{
			StringBuilder sb = new StringBuilder();
			// The invariant culture keeps the written text the same under any regional settings.
			XmlTextWriter writer = new XmlTextWriter(new StringWriter(sb, CultureInfo.InvariantCulture));

			writer.WriteStartElement("flags");
			foreach (Flag flag in fFlags) 
				flag.Save(writer);
			writer.WriteEndElement();

			writer.Close();
			return sb.ToString();
		}

		/// <summary>
		/// Returns an enumerator to use to read through the collection.
		/// </summary>
		public IEnumerator GetEnumerator()
		{
			return fFlags.GetEnumerator();
		}
	}
}
