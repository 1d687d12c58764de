/*
 * Keeps a fixed palette of sixteen color slots: twelve preset colors followed by four custom slots
 * that start as Color.Empty. Writes through the indexer, Add and Load each raise ColorChanged with
 * the slot index. A cursor, fNextEmpty, picks the custom slot the next Add fills and cycles
 * through slots 12 to 15. Save writes the non-empty slots to a small XML string, and Load reads
 * such a string back into the slots starting at slot 0. The enumerator reads the live array by
 * index, so it sees writes made during enumeration.
 */
using System.Collections;
using System.Xml;
using Garviria.Ink.Scribble;

namespace Garviria.Ink
{
	/// <summary>
	/// Summary description for ColorChangedEventArgs.
	/// </summary>
	public class ColorChangedEventArgs : System.EventArgs
	{
		/// <summary>
		/// Slot index of the color that changed, as passed by the indexer setter or by Load.
		/// </summary>
		private int fIndex;

		public ColorChangedEventArgs(int index)
		{
			fIndex = index;
		}

		public int Index
		{
			get { return fIndex; }
		}
	}

	/// <summary>
	/// Represents a set of colors with an optional shared document.
	/// </summary>
	public sealed class ColorCollection: System.Collections.ICollection
	{
		#region Protected, Private, and Internal methods
		
		private class ColorEnumerator: IEnumerator
		{
			private ColorCollection fCollection;
			private int fPosition;

			public ColorEnumerator(ColorCollection collection)
			{
				fCollection = collection;
				fPosition = -1;
			}

			public void Reset()
			{
				fPosition = -1;
			}

			public object Current
			{
				get 
				{ 
					// Before the first MoveNext, and after the last slot, Current is null rather
					// than throwing.
					if (fPosition >= 0 && fPosition < fCollection.Count)
						return fCollection[fPosition];
					return null;
				} 
			}

			public bool MoveNext()
			{
				fPosition++;
				if (fPosition >= 0 && fPosition < fCollection.Count)
					return true;
				return false;
			}

		}
	
		#endregion
		
		#region Member Fields

		/// <summary>
		/// Always sixteen entries. Count reports this length, so empty custom slots are counted and
		/// enumerated too.
		/// </summary>
		private System.Drawing.Color[] fColors;
		/// <summary>
		/// Slot that Add writes next. The indexer advances it when that exact slot is written and
		/// wraps it from 16 back to fFirstEmpty.
		/// </summary>
		private int fNextEmpty;
		/// <summary>
		/// Index of the first custom slot, after the twelve presets.
		/// </summary>
		private int fFirstEmpty = 12;
		private ColorChangedEventHandler _colorChanged;

		#endregion

		#region Constructor
		public ColorCollection() 
		{
			fColors = new System.Drawing.Color[] { System.Drawing.Color.Black, 
												 System.Drawing.Color.Gray, 
												 System.Drawing.Color.Navy, 
												 System.Drawing.Color.Blue, 
												 System.Drawing.Color.Green, 
												 System.Drawing.Color.Purple, 
												 System.Drawing.Color.Red, 
												 System.Drawing.Color.Orange, 
												 System.Drawing.Color.Yellow, 
												 System.Drawing.Color.Lime, 
												 System.Drawing.Color.Aqua, 
												 System.Drawing.Color.Fuchsia, 
												 System.Drawing.Color.Empty,
												 System.Drawing.Color.Empty,
												 System.Drawing.Color.Empty,
												 System.Drawing.Color.Empty };
			fNextEmpty = fFirstEmpty;
		}
		#endregion
	
		#region ColorCollection Properties

		/// <summary>
		/// Gets the number of colors in the collection.
		/// </summary>
		public int Count
		{
			get { return this.fColors.Length; }
		}

		/// <summary>
		/// Indexes into a color in the list of colors.
		/// </summary>
		public System.Drawing.Color this[int index]
		{
			get { return this.fColors[index]; }
			set 
			{
				// Compares packed ARGB values, so writing a color with the same ARGB as the slot
				// already holds is a no-op and raises no event.
				if (this.fColors[index].ToArgb() != value.ToArgb())
				{
					this.fColors[index] = value;
					// Moves the cursor only when the written slot is the one it points at. For
					// example, writing slot 15 while fNextEmpty is 15 makes it 16, which wraps to
					// 12, so a fifth custom color overwrites the oldest one.
					if (index == fNextEmpty && ++fNextEmpty >= fColors.Length)
						fNextEmpty = fFirstEmpty;
					this.OnColorChanged(new ColorChangedEventArgs(index));
				}
			}
		}

		#endregion

		#region ColorCollection Methods

		/// <summary>
		/// Adds a new color to the color collection.
		/// If the color already exists, it is not added. The color is simple added to the next available
		/// empty color in the set of custom colors.
		/// </summary>
		/// <param name="color">The color to add.</param>
		public void Add(System.Drawing.Color color)
		{
			// The duplicate test is by ARGB across all sixteen slots, presets included, so adding
			// Color.Red again does nothing.
			foreach (System.Drawing.Color c in fColors)
				if (c.ToArgb() == color.ToArgb())
					return;
			// Goes through the indexer, so the change event fires and the cursor advances.
			this[fNextEmpty] = color;
		}

		/// <summary>
		/// Loads color information from an xml string.
		/// </summary>
		/// <param name="colors"></param>
		public void Load(string colors)
		{
			// Empty input leaves the palette and cursor untouched. A null string throws here.
			if (colors.Length == 0)
				return;
			int p = 0;
			// The cursor is recounted from the number of child nodes read below.
			fNextEmpty = 0;
			try
			{
				System.Xml.XmlDocument dom = new XmlDocument();
				// With no resolver, DTD or external entity references in the input are not
				// fetched.
				dom.XmlResolver = null;
				dom.Load(new System.IO.StringReader(colors));
				XmlNode root = dom.DocumentElement;
				foreach (XmlNode node in root.ChildNodes)
				{
					if (node.Name == "color") 
						fColors[p] = System.Drawing.ColorTranslator.FromHtml(node.Attributes["color"].Value);
					// Every child node raises an event and takes a slot, even one not named
					// "color", whose slot then keeps its old value.
					this.OnColorChanged(new ColorChangedEventArgs(p));
					// Slots wrap after 16, so with 20 child nodes the last four overwrite slots 0
					// to 3.
					if (++p >= fColors.Length)
						p = 0;
					++fNextEmpty;
				}
			}
			catch (XmlException ex)
			{
				// Malformed XML stops reading part way through. Slots already written keep their
				// new colors, and the rest keep their previous ones.
				System.Diagnostics.Debug.Write(ex.ToString());
			}
			// For example, 14 nodes leave the cursor at 14, while 16 or more reset it to the first
			// custom slot.
			if (fNextEmpty >= fColors.Length)
				fNextEmpty = fFirstEmpty;
		}

		/// <summary>
		/// Serializes the color collection into an xml string.
		/// </summary>
		/// <returns></returns>
		public string Save()
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			XmlTextWriter xml = new XmlTextWriter(new System.IO.StringWriter(sb, System.Globalization.CultureInfo.InvariantCulture));
		
			xml.WriteStartElement("colors");
			foreach (System.Drawing.Color color in fColors)
			{
				// Empty slots are skipped, so a later Load packs the saved colors into consecutive
				// slots starting at 0.
				if (color != System.Drawing.Color.Empty)
				{
					xml.WriteStartElement("color");
					xml.WriteAttributeString("color", System.Drawing.ColorTranslator.ToHtml(color));
					xml.WriteEndElement();
				}
			}
			xml.WriteEndElement();
	
			// Closing flushes the writer into sb. No XML declaration is written, because
			// WriteStartDocument is never called.
			xml.Close();
			return sb.ToString();
		}

		/// <summary>
		/// Indicates to listeners when the color changes.
		/// </summary>
		public event ColorChangedEventHandler ColorChanged 
		{
			// Synchronized locks on the instance, so concurrent subscribe and unsubscribe calls do
			// not lose handlers.
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			add{ _colorChanged = (ColorChangedEventHandler)System.Delegate.Combine(_colorChanged, value); }
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			remove{ _colorChanged = (ColorChangedEventHandler)System.Delegate.Remove(_colorChanged, value); }
		}
	
		private void OnColorChanged(ColorChangedEventArgs e)
		{
			if (_colorChanged != null)
				_colorChanged(this, e);
		}

		#endregion
		#region ICollection Members

		public System.Collections.IEnumerator GetEnumerator()
		{
			return new ColorEnumerator(this);
		}

		private void CopyTo(System.Drawing.Color[] array, int index)
		{
			((System.Collections.ICollection)this).CopyTo(array, index);
		}

		void System.Collections.ICollection.CopyTo(System.Array array, int index)
		{
			this.fColors.CopyTo(array, index);
		}

		bool System.Collections.ICollection.IsSynchronized
		{
			get 
			{
				return false;
			}
		}

		object System.Collections.ICollection.SyncRoot
		{
			get 
			{ 
				return null;
			}
		}

		#endregion
	}}
