/*
 * Holds named RTF attribute values with an optional delimiter character, and a list of them that
 * can be searched by name. AttributeList derives from Attribute but keeps its entries in a
 * separate ArrayList, so its own inherited name and value stay empty. Set updates the first entry
 * whose name matches, ignoring case, or appends a new entry when none matches. Clone copies the
 * list element by element, so the copy can be changed without touching the original entries.
 */
using System;
using System.Collections;
using System.Globalization;

namespace Garviria.Ink.Converters.RtfParser
{
	internal class Attribute: ICloneable
	{
		// fields
		private string fName;
		private string fValue;
		private char fDelim;

		// constructors
		public Attribute(string name, string value, char delim)
		{
			fName = name;
			fValue = value;
			fDelim = delim;
		}

		/// <summary>
		/// Uses the default char value as the delimiter, meaning no delimiter is recorded.
		/// </summary>
		public Attribute() : this("", "", new Char())
		{
		}

		public Attribute(string name, string value) : this(name, value, new Char())
		{
		}

		// properties

		public char Delim
		{
			get { return fDelim; }
			set { fDelim = value; }
		}

		public String Name
		{
			get { return fName; }
			set { fName = value; }
		}

		public String Value
		{
			get { return fValue; }	
			set { fValue = value; }
		}

		// methods
		public virtual Object Clone()
		{
			return new Attribute(fName, fValue, fDelim);
		}
	}

	internal class AttributeList: Attribute
	{
		// fields
		protected ArrayList fList;

		// methods
		public override object Clone()
		{
			// Each entry is cloned, so the new list shares no Attribute objects with this one.
			AttributeList newList = new AttributeList();
			for (int i = 0; i < fList.Count; i++)
				newList.Add((Attribute)this[i].Clone());
			return newList;
		}

		// constructors
		public AttributeList(): base("","")
		{
			fList = new ArrayList();
		}

		// methods
		public void Add(Attribute a)
		{
			fList.Add(a);
		}
			
		public void Clear()
		{
			fList.Clear();
		}

		public bool IsEmpty()
		{
			return (fList.Count <= 0);
		}

		public void Set(string name, string value)
		{
			// A null name is ignored, and a null value is stored as an empty string.
			if (name == null)
				return;
			if (value == null)
				value = "";

			// Only the first entry with a matching name is updated; later duplicates keep their
			// old values.
			Attribute a = this[name];
			if (a == null)
			{
				a = new Attribute(name, value);
				Add(a);
				return;
			}
			a.Value = value;
		}

		// properties
		public int Count { get { return fList.Count; } }

		public ArrayList List { get { return fList; } }

		public Attribute this[int index]
		{
			get 
			{ 
				// An index past the end returns null instead of throwing; the name lookup relies
				// on this to stop its loop.
				if (index < fList.Count)
					return (Attribute)fList[index];
				else 
					return null;
			}
		}

		public Attribute this[string index] 
		{ 
			get 
			{
				// Walks the list until the integer indexer returns null and compares names after
				// lowercasing with the invariant culture, so "Font" and "FONT" match.
				for (int i = 0; this[i] != null; i++)
					if (this[i].Name.ToLower(CultureInfo.InvariantCulture).Equals(index.ToLower(CultureInfo.InvariantCulture))) 
						return this[i];
				return null;
			}
		}
	}
}
