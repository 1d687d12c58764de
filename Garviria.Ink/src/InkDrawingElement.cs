/*
 * Represents a block of freehand ink, holding its strokes either as live StrokeIds or as a base64
 * ink string, and writes itself as an "inkDrawing" XML element. When it is read from XML with
 * InkIds, the strokes are loaded at once. Without InkIds, only the string and a
 * ReconstituteHandler are kept, and the first GetStrokeIds call runs that handler. After
 * construction, fStrokeIds is set only by Reconstitute, so for the strokes to appear the handler
 * has to lead to that call. fBase64 works as a cache of the saved text: Save fills it, and
 * resizing through BoundingBox clears it.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;
using Microsoft.Ink;

namespace Garviria.Ink
{
	public class InkDrawingElement: InkElement
	{
		private StrokeIds fStrokeIds;
		/// <summary>
		/// Serialized ink. When null, Save rebuilds it from the current strokes and bounding box.
		/// </summary>
		private string fBase64;
		private ReconstituteHandler fReconstitute;
		private Alternates fAlternates;

		public InkDrawingElement(object root, Rectangle boundingBox, StrokeIds strokeIds): this(root, boundingBox, strokeIds, null, null, null) {}

		public InkDrawingElement(object root, Rectangle boundingBox, StrokeIds strokeIds, Alternates alternates): this(root, boundingBox, strokeIds, null, null, alternates) {}

		/// <summary>
		/// The child collection has a null Type, so any attempt to add children to a drawing
		/// throws.
		/// </summary>
		internal InkDrawingElement(object root, Rectangle boundingBox, StrokeIds strokeIds, string base64, ReconstituteHandler reconstitute, Alternates alternates): base(root, boundingBox, new Elements(root, null))
		{
			fStrokeIds = strokeIds;
			fBase64 = base64;
			fReconstitute = reconstitute;
			fAlternates = alternates;
		}

		public override Rectangle BoundingBox
		{
			get { return base.BoundingBox; }
			set
			{
				base.BoundingBox = value;
				// Rescales the live strokes to fill the new box, which may trigger reconstitution.
				// The cached string is then dropped because it encodes the old geometry.
				GetStrokeIds().GetStrokes().ScaleToRectangle(value);
				fBase64 = null;
			}
		}

		public Alternates Alternates
		{
			get { return fAlternates; }
		}

// UpdateBoundingBox

		public override void UpdateBoundingBox()
		{
			// Setting base.BoundingBox directly skips the override above, so the strokes are not
			// rescaled and fBase64 is kept.
			base.BoundingBox = GetStrokeIds().GetStrokes().GetBoundingBox();
		}

// Save

		public override void Save(XmlWriter xml)
		{
			xml.WriteStartElement("inkDrawing");
			xml.WriteAttributeString("x", BoundingBox.X.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("y", BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("width", BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("height", BoundingBox.Height.ToString(CultureInfo.InvariantCulture));

			// Holding the shared root means two concurrent saves build the cached string only
			// once.
			lock (SyncRoot)
			{
				if (fBase64 == null)
				{
					fBase64 = SaveInk(GetStrokes(), BoundingBox);
				}
			}
			WriteLongString(xml, "ink", fBase64);

			// An empty alternates list is not written at all, so reading it back gives null
			// alternates rather than an empty list.
			if (fAlternates != null && fAlternates.Count > 0)
			{
				xml.WriteStartElement("alternates");
				foreach (Alternate alternate in Alternates)
				{
					alternate.Save(xml);
				}
				xml.WriteEndElement();
			}

			xml.WriteEndElement();
		}

// GetStrokeIds, GetStrokes

		public override StrokeIds GetStrokeIds()
		{
			if (fStrokeIds == null)
			{
				fReconstitute();
			}
			return fStrokeIds;
		}

		public override Strokes GetStrokes()
		{
			return GetStrokeIds().GetStrokes();
		}

// FromXml

		public static InkDrawingElement FromXml(object root, XmlReader xml, InkIds inkIds)
		{
			return FromXml(root, xml, inkIds, null);
		}

		internal static InkDrawingElement FromXml(object root, XmlReader xml, InkIds inkIds, ReconstituteHandler reconstitute)
		{
			// Any coordinate attribute that is missing stays 0, and a non-integer value throws
			// from Convert.ToInt32.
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

			string base64 = null;
			Alternates alternates = null;
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						switch (xml.Name)
						{
							case "ink":
								base64 = ReadLongString(xml, "ink");
								break;

							case "alternates":
								if (!xml.IsEmptyElement)
								{
									alternates = new Alternates(root);
									xml.Read();
									while (xml.NodeType != XmlNodeType.EndElement)
									{
										if (xml.NodeType == XmlNodeType.Element && xml.Name == "alternateBox")
										{
											alternates.Add(AlternateBox.FromXml(root, xml));
										}
										else
										{
											// Skips unknown nodes inside alternates so that the
											// loop always moves forward to the closing tag.
											xml.Skip();
										}
									}
								}
								// Consumes the alternates end tag, or the whole element when it
								// was written empty.
								xml.Read();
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
			// Consumes inkDrawing's end tag, or the element itself when it is empty, leaving the
			// reader on the next sibling.
			xml.Read(); // EndElement.

			// With InkIds, strokes are created now in inkIds.Ink, and an absent ink child gives
			// empty strokes. Without InkIds, the string and handler are stored for Reconstitute.
			if (inkIds != null)
			{
				Strokes strokes;
				if (base64 != null)
				{
					strokes = LoadInk(base64, inkIds.Ink, boundingBox);
				}
				else
				{
					strokes = inkIds.Ink.CreateStrokes();
				}
				return new InkDrawingElement(root, boundingBox, inkIds.CreateStrokeIds(strokes), base64, null, alternates);
			}
			else
			{
				return new InkDrawingElement(root, boundingBox, null, base64, reconstitute, alternates);
			}
		}

		internal override void Reconstitute(InkIds inkIds)
		{
			base.Reconstitute(inkIds);
			Strokes strokes;
			if (fBase64 != null)
			{
				// Loads at the current BoundingBox, so a resize made before reconstitution is
				// already reflected in the loaded strokes.
				strokes = LoadInk(fBase64, inkIds.Ink, BoundingBox);
			}
			else
			{
				strokes = inkIds.Ink.CreateStrokes();
			}
			fStrokeIds = inkIds.CreateStrokeIds(strokes);
		}

		public override object Clone()
		{
			// The clone gets the same stroke ids, cached string and handler, so it can still
			// reconstitute lazily if the original had not yet done so.
			return new InkDrawingElement(SyncRoot, BoundingBox, fStrokeIds, fBase64, fReconstitute, fAlternates);
		}
	}
}
