/*
 * Represents a line of handwriting whose children are word elements, and writes itself as an
 * "inkLine" XML element containing those words. Its strokes and stroke ids are not stored here;
 * each call builds them anew from the words in list order. The bounding box is recomputed as the
 * union of the children's boxes. InkIds are supplied at construction or, when loaded lazily, by
 * Reconstitute after the stored handler runs on first access.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;
using Microsoft.Ink;

namespace Garviria.Ink
{
	public class InkLineElement: InkElement
	{
		/// <summary>
		/// Null only when the element was read without ink. Reconstitute sets it.
		/// </summary>
		private InkIds fInkIds;
		private ReconstituteHandler fReconstitute;

		public InkLineElement(object root, Rectangle boundingBox, InkIds inkIds, Elements elements): this(root, boundingBox, inkIds, null, elements) {}

		internal InkLineElement(object root, Rectangle boundingBox, InkIds inkIds, ReconstituteHandler reconstitute, Elements elements): base(root, boundingBox, elements)
		{
			fInkIds = inkIds;
			fReconstitute = reconstitute;
		}

// InkIds, Ink

		public InkIds InkIds
		{
			get
			{
				if (fInkIds == null)
				{
					fReconstitute();
				}
				return fInkIds;
			}
		}

		public Microsoft.Ink.Ink Ink
		{
			get { return InkIds.Ink; }
		}

// UpdateBoundingBox

		public override void UpdateBoundingBox()
		{
			Rectangle box = Rectangle.Empty;
			foreach (Element element in Elements)
			{
				// Rectangle.IsEmpty is true only when X, Y, Width and Height are all 0. For
				// example, children at (0,0,10,5) and (20,0,10,5) give (0,0,30,5), and no children
				// leave the box Empty.
				if (box.IsEmpty)
				{
					box = element.BoundingBox;
				}
				else
				{
					box = Rectangle.Union(box, element.BoundingBox);
				}
			}
			base.BoundingBox = box;
		}

// Save

		public override void Save(XmlWriter xml)
		{
			xml.WriteStartElement("inkLine");
			xml.WriteAttributeString("x", BoundingBox.X.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("y", BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("width", BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("height", BoundingBox.Height.ToString(CultureInfo.InvariantCulture));

			// Each child is cast to InkWordElement, so a child of any other type throws
			// InvalidCastException here.
			foreach (InkWordElement element in Elements)
			{
				element.Save(xml);
			}

			xml.WriteEndElement();
		}

// GetStrokeIds, GetStrokes

		public override StrokeIds GetStrokeIds()
		{
			// Starts from a new collection taken from this line's InkIds and appends each word's
			// ids in order.
			StrokeIds strokeIds = InkIds.CreateStrokeIds();
			foreach (InkWordElement word in Elements)
			{
				strokeIds.Add(word.GetStrokeIds());
			}
			return strokeIds;
		}

		public override Strokes GetStrokes()
		{
			Strokes strokes = InkIds.Ink.CreateStrokes();
			foreach (InkWordElement word in Elements)
			{
				strokes.Add(word.GetStrokes());
			}
			return strokes;
		}

// FromXml

		public static InkLineElement FromXml(object root, XmlReader xml, InkIds inkIds)
		{
			return FromXml(root, xml, inkIds, null);
		}

		internal static InkLineElement FromXml(object root, XmlReader xml, InkIds inkIds, ReconstituteHandler reconstitute)
		{
			Rectangle boundingBox = Rectangle.Empty;
			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					case "x": boundingBox.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "y": boundingBox.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "width": boundingBox.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "height": boundingBox.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
				}
			}
			xml.MoveToElement();

			// Typing the collection makes Add reject anything that is not an InkWordElement.
			Elements elements = new Elements(root, typeof(InkWordElement));
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element && xml.Name == "inkWord")
					{
						// The same root, InkIds and handler go to each word, so words are loaded
						// eagerly or lazily together with their line.
						InkWordElement word = InkWordElement.FromXml(root, xml, inkIds, reconstitute);
						elements.Add(word);
					}
					else
					{
						xml.Skip();
					}
				}
			}
			// Consumes inkLine's end tag, or the empty element itself.
			xml.Read(); // EndElement.

			return new InkLineElement(root, boundingBox, inkIds, reconstitute, elements);
		}

		internal override void Reconstitute(InkIds inkIds)
		{
			base.Reconstitute(inkIds);
			// Stored after the base step, so the InkIds getter stops calling the handler from now
			// on.
			fInkIds = inkIds;
		}

		public override object Clone()
		{
			Elements elements = new Elements(SyncRoot, Elements.Type);
			foreach (Element element in Elements)
			{
				// Each child is cloned into a new collection with the same root and Type, so the
				// clone does not share child elements with the original.
				elements.Add((Element) element.Clone());
			}
			// Reading InkIds here may run the handler. The clone is built without a handler
			// because it already has InkIds.
			return new InkLineElement(SyncRoot, BoundingBox, InkIds, elements);
		}
	}
}
