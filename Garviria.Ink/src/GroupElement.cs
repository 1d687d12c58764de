using System;
using System.Drawing;
using System.Xml;
using Microsoft.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink
{
	/// <summary>
	/// GroupElement holds collection of ink elements and has convenient methods for
	/// working with the data in an entire page.
	/// </summary>
	public class GroupElement: DrawElement
	{
		private bool fAutomatic;

		#region Constructor

		public GroupElement(Scribble.Page page, Rectangle boundingBox, Elements elements): base(page, boundingBox, elements) {}

		#endregion

		#region GroupElement Methods

		/// <summary>
		/// The box is written as invariant-culture integers so FromXml parses the same numbers in
		/// any locale. Flags are written before the children, but FromXml accepts a flags element
		/// at any position among them.
		/// </summary>
		public override void Save(XmlWriter xml)
		{
			xml.WriteStartElement("group");
			xml.WriteAttributeString("x", BoundingBox.X.ToString(System.Globalization.CultureInfo.InvariantCulture));
			xml.WriteAttributeString("y", BoundingBox.Y.ToString(System.Globalization.CultureInfo.InvariantCulture));
			xml.WriteAttributeString("width", BoundingBox.Width.ToString(System.Globalization.CultureInfo.InvariantCulture));
			xml.WriteAttributeString("height", BoundingBox.Height.ToString(System.Globalization.CultureInfo.InvariantCulture));
			// Written only when true; FromXml treats a missing attribute as false.
			if (Automatic) 
			{
				xml.WriteAttributeString("automatic", true.ToString(System.Globalization.CultureInfo.InvariantCulture));
			}
			// Persist group flags
			this.SaveFlags(xml);
			foreach (Element e in Elements)
			{
				e.Save(xml);
			}
			xml.WriteEndElement();
		}

		// load a group from xml
		// xml is positioned at <group> element
		public static GroupElement FromXml(Scribble.Page page, XmlReader xml)
		{
			// Any missing x, y, width or height attribute leaves that part of the rectangle at
			// zero. Unknown attributes are ignored.
			Rectangle boundingBox = Rectangle.Empty;
			Flags flags = null;
			bool fAutomatic = false;

			// load in attributes
			while (xml.MoveToNextAttribute())
				switch (xml.Name) 
				{
					case "x": 
						boundingBox.X = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture); 
						break;
					case "y": 
						boundingBox.Y = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture); 
						break;
					case "width": 
						boundingBox.Width = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture); 
						break;
					case "height": 
						boundingBox.Height = Convert.ToInt32(xml.Value, System.Globalization.CultureInfo.InvariantCulture); 
						break;
					case "automatic":	// v2.5.1
						// Boolean.Parse accepts "True" or "false" in any case and throws
						// FormatException on anything else; Convert.ToInt32 above likewise throws
						// on non-numeric text.
						fAutomatic = Boolean.Parse(xml.Value);
						break;
				}
			// Needed so that IsEmptyElement and Read below act on the group element and not on its
			// last attribute.
			xml.MoveToElement();	// move back to element

			Elements elements = new Elements(page.Document, typeof(Element));

			// A self-closing group has no children and no end tag, so only the Read after this
			// block runs.
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				// Each branch must leave the reader past the node it handled. LoadFlags and
				// page.Factory have to consume their whole element, or this loop never advances.
				while (xml.NodeType !=  XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element) 
					{
						// If several flags elements appear, the last one wins.
						if (xml.Name == "flags") 
							flags = DrawElement.LoadFlags(xml);
						else 
						{
							// Children that Factory returns null for are dropped from the group.
							Element element = page.Factory(xml);
							if (element != null) 
								elements.Add(element);
						}
					}
					else
						xml.Skip();
				}
			}

			// Consumes the end tag, or the self-closing element, so the caller's reader is left on
			// the following node.
			xml.Read();

			GroupElement groupElement = new GroupElement(page, boundingBox, elements);
			groupElement.Automatic = fAutomatic;
			if (flags != null)
				groupElement.SetFlags(flags);
			return groupElement;
		}

		/// <summary>
		/// Order matters: the highlight is drawn under the children, and selection and flags are
		/// drawn over them.
		/// </summary>
		public override void Draw(DrawElementArgs args)
		{
			if (args.DrawFlags)
				this.DrawHighlightFlags(args.Graphics, args.ClipRectangle);

			DrawElementArgs groupargs = new DrawElementArgs(args.Graphics, args.ClipRectangle, args.Selection, args.HighlightElementColor);
			// Only the outer call draws flags, so nested children never paint their own.
			groupargs.DrawFlags = false;
				foreach (Element e in Elements)
				{
					if ((e is DrawElement)==true) 
						((e as DrawElement)).Draw(groupargs);
				}
			this.DrawSelection(args.Graphics, args.ClipRectangle, args.Selection, args.HighlightElementColor);
			if (args.DrawFlags)
				this.DrawFlags(args.Graphics, args.ClipRectangle);
		}

		/// <summary>
		/// Recursively returns all strokes in all InkElements contained in this group element
		/// </summary>
		/// <returns>A new strokes collection</returns>
		public Strokes GetStrokes(bool recursive)
		{
			// Always returns a new collection from the page's ink. An empty group gives an empty
			// collection, not null, and nested groups are skipped unless recursive is true.
			Strokes strokes = this.Page.Ink.CreateStrokes();
			Strokes strokeSubset;
			foreach (Element e in Elements)
			{
				strokeSubset = null;
				if ((e is GroupElement) == true)
				{
					if (recursive == true)
					{
						// If we want to recursively grab ink strokes,
						// get the strokes from the group element and add them.
						strokeSubset = (e as GroupElement).GetStrokes(recursive);
					}
				}
				if ((e is InkElement) == true)
					// Simply just get the strokes in the inkelement and add them.
					strokeSubset = (e as InkElement).GetStrokes();
				// Subsets that are null or empty are not added.
				if (strokeSubset != null && strokeSubset.Count > 0)
					strokes.Add(strokeSubset);
			}
			return strokes;
		}

		#endregion
		#region Element Overrides

		public override object Clone()
		{
			Elements tempElements = new Elements(SyncRoot, Elements.Type);
			// Each child is replaced by the result of its own Clone.
			foreach (Element e in Elements)
				tempElements.Add((Element)e.Clone());
			GroupElement groupElement = new GroupElement(Page, BoundingBox, tempElements);
			groupElement.Automatic = Automatic;
			return groupElement;
		}

		public override Rectangle BoundingBox
		{
			set
			{
				// After the base setter runs, the stored box is replaced by the union of the
				// children's boxes. With no children it becomes Rectangle.Empty.
				base.BoundingBox = value;
				this.UpdateBoundingBox();
			}
			get 
			{ 
				return base.BoundingBox; 
			}
		}

		/// <summary>
		/// Updates the bounding box of the group based off the union of 
		/// all the element bounding boxes. This is useful when one tries
		/// to move on of the elements within a group...
		/// </summary>
		public virtual void UpdateBoundingBox() 
		{
			// Example: children at (10,10,5,5) and (30,0,5,5) give (10,0,25,15). An empty first
			// box is skipped as a starting point, but an empty later box pulls the origin into the
			// union.
			Rectangle bb = Rectangle.Empty;
			foreach (Element e in Elements)
			{
				if (bb.IsEmpty == true) 
					bb = e.BoundingBox; 
				else
					bb = Rectangle.Union(bb, e.BoundingBox);
			}
			// Sets the base property directly, because the override's setter calls back into this
			// method.
			base.BoundingBox = bb;
		}

		/// <summary>
		/// True if the group was added manually from strokes during a page load.
		/// </summary>
		public bool Automatic
		{
			get { return fAutomatic; }
			set { fAutomatic = value; }
		}

		/// <summary>
		/// True if the element group can be automatically removed.
		/// In the DrawElement, this is determined by checking the followinf:
		/// The group was automatic, and the FlagsElement is empty.
		/// </summary>
		public virtual bool CanAutomaticallyUngroup 
		{ 
			// Both conditions are required: a group that was not automatic is never reported as
			// removable.
			get { return fAutomatic && GetFlags().Count == 0; }
		}

		public override Rectangle GetSnapRectangle()
		{
			// Draw children contribute their own snap rectangles, recursively; other children
			// contribute their bounding box. A group with no children returns Rectangle.Empty.
			Rectangle bb = Rectangle.Empty;
			foreach (Element e in this.Elements)
			{
				if ((e is DrawElement) == true)
				{
					DrawElement drawElement = e as DrawElement;
					bb = bb.IsEmpty ? drawElement.GetSnapRectangle() : Rectangle.Union(bb, drawElement.GetSnapRectangle());
				}
				else
					bb = bb.IsEmpty ? e.BoundingBox : Rectangle.Union(bb, e.BoundingBox);
			}
			return bb;
		}

		#endregion
	}
}
