/*
 * Represents a paragraph of ink made of line elements, with a 2D transform, and writes itself as
 * an "inkParagraph" XML element. Its stroke ids and strokes are built on request by joining those
 * of each line in list order. The bounding box is the union of the lines' boxes. The transform is
 * written as a "transform" child only when it differs from identity. On reading, a missing
 * transform gives a new identity Matrix, so the round trip keeps the value. InkIds are either
 * given directly or filled in by Reconstitute after the stored handler runs on first use.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Xml;
using Microsoft.Ink;

namespace Garviria.Ink
{
	public class InkParagraphElement: InkElement
	{
		private InkIds fInkIds;
		private ReconstituteHandler fReconstitute;
		/// <summary>
		/// From FromXml this is never null: it holds either a parsed transform or an identity
		/// Matrix.
		/// </summary>
		private Matrix fTransform;

		public InkParagraphElement(object root, Rectangle boundingBox, InkIds inkIds, Matrix transform, Elements elements): this(root, boundingBox, inkIds, null, transform, elements) {}

		internal InkParagraphElement(object root, Rectangle boundingBox, InkIds inkIds, ReconstituteHandler reconstitute, Matrix transform, Elements elements): base(root, boundingBox, elements)
		{
			fInkIds = inkIds;
			fReconstitute = reconstitute;
			fTransform = transform;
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
				// Rectangle.IsEmpty is true only for an all-zero box. For example, lines at
				// (0,0,100,20) and (0,30,80,20) give (0,0,100,50), and a paragraph with no lines
				// gets Rectangle.Empty.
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

// Transform

		public Matrix Transform
		{
			get { return fTransform; }
		}

// Save

		public override void Save(XmlWriter xml)
		{
			xml.WriteStartElement("inkParagraph");
			xml.WriteAttributeString("x", BoundingBox.X.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("y", BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("width", BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("height", BoundingBox.Height.ToString(CultureInfo.InvariantCulture));

			// An identity transform is left out of the XML, since reading a paragraph without one
			// already gives identity.
			if (!fTransform.IsIdentity)
			{
				xml.WriteStartElement("transform");
				// Matrix.Elements returns the values in the order m11, m12, m21, m22, dx, dy,
				// which matches the attribute names written below.
				float[] elements = fTransform.Elements;
				xml.WriteAttributeString("m11", elements[0].ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("m12", elements[1].ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("m21", elements[2].ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("m22", elements[3].ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("dx", elements[4].ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("dy", elements[5].ToString(CultureInfo.InvariantCulture));
				xml.WriteEndElement();
			}

			// Each child is cast to InkLineElement, so a child of another type throws
			// InvalidCastException.
			foreach (InkLineElement element in Elements)
			{
				element.Save(xml);
			}

			xml.WriteEndElement();
		}

// GetStrokeIds, GetStrokes

		public override StrokeIds GetStrokeIds()
		{
			// Builds a new collection from the paragraph's InkIds, which may trigger
			// reconstitution, then appends each line's ids, which in turn join their words' ids.
			StrokeIds strokeIds = InkIds.CreateStrokeIds();
			foreach (InkLineElement line in Elements)
			{
				strokeIds.Add(line.GetStrokeIds());
			}
			return strokeIds;
		}

		public override Strokes GetStrokes()
		{
			Strokes strokes = InkIds.Ink.CreateStrokes();
			foreach (InkLineElement line in Elements)
			{
				strokes.Add(line.GetStrokes());
			}
			return strokes;
		}

// FromXml

		public static InkParagraphElement FromXml(object root, XmlReader xml, InkIds inkIds)
		{
			return FromXml(root, xml, inkIds, null);
		}

		internal static InkParagraphElement FromXml(object root, XmlReader xml, InkIds inkIds, ReconstituteHandler reconstitute)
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

			// Typing the collection makes Add reject any child that is not an InkLineElement.
			Elements elements = new Elements(root, typeof(InkLineElement));
			Matrix transform = new Matrix();
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						switch (xml.Name)
						{
							case "transform":
								// Each missing attribute defaults to 0, not to its identity value.
								// For example, a transform with only dx="5" gives m11 = m22 = 0.
								float m11 = 0;
								float m12 = 0;
								float m21 = 0;
								float m22 = 0;
								float dx = 0;
								float dy = 0;
								while (xml.MoveToNextAttribute())
								{
									switch (xml.Name)
									{
										case "m11": m11 = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture); break;
										case "m12": m12 = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture); break;
										case "m21": m21 = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture); break;
										case "m22": m22 = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture); break;
										case "dx": dx = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture); break;
										case "dy": dy = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture); break;
									}
								}
								transform = new Matrix(m11, m12, m21, m22, dx, dy);
								// Returns from the attributes to the element, then Skip moves past
								// the whole transform element, whether empty or not.
								xml.MoveToElement();
								xml.Skip(); // Skip EndElement transform.

								break;

							case "inkLine":
								// The line reader consumes its own end tag, so the loop continues
								// directly with the next sibling.
								InkLineElement element = InkLineElement.FromXml(root, xml, inkIds, reconstitute);
								elements.Add(element);
								break;

							default:
								xml.Skip();
								break;
						}
					}
					else
					{
						xml.Skip();
					}
				}
			}
			// Consumes inkParagraph's end tag, or the empty element itself.
			xml.Read(); // EndElement.

			return new InkParagraphElement(root, boundingBox, inkIds, reconstitute, transform, elements);
		}

		internal override void Reconstitute(InkIds inkIds)
		{
			base.Reconstitute(inkIds);
			// Stored after the base step, so later InkIds reads no longer call the handler.
			fInkIds = inkIds;
		}

		public override object Clone()
		{
			Elements elements = new Elements(SyncRoot, Elements.Type);
			foreach (Element element in Elements)
			{
				elements.Add((Element) element.Clone());
			}
			// Children are cloned one by one, but Matrix is a reference type, so the clone and the
			// original share the same transform object.
			return new InkParagraphElement(SyncRoot, BoundingBox, InkIds, Transform, elements);
		}
	}
}
