/*
 * Represents one handwritten word, made of its strokes, the rectangle they fill and a list of
 * recognition candidates whose first entry supplies the word's text and confidence. Strokes are
 * held live as StrokeIds and also as a cached base64 string; Save builds the string when it is
 * missing, and resizing clears it. When the word is read from XML without an ink source, the
 * element keeps only the base64 and a reconstitute callback, and GetStrokeIds invokes that
 * callback the first time strokes are needed.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;

using Microsoft.Ink;

namespace Garviria.Ink
{
	public class InkWordElement : InkElement
	{
		private StrokeIds fStrokeIds;
		private String fBase64;
		private ReconstituteHandler fReconstitute;

		private Alternates fAlternates;

		public InkWordElement(object root, Rectangle boundingBox, StrokeIds strokeIds, Alternates alternates) :
			this(root, boundingBox, strokeIds, null, null, alternates)
		{}

		/// <summary>
		/// The public constructor passes null for both base64 and reconstitute, which leaves
		/// strokeIds as the only source of strokes.
		/// </summary>
		internal InkWordElement(object root, Rectangle boundingBox, StrokeIds strokeIds, String base64, ReconstituteHandler reconstitute, Alternates alternates) :
			base(root, boundingBox, new Elements(root, null))
		{
			this.fStrokeIds = strokeIds;
			this.fBase64 = base64;
			this.fReconstitute = reconstitute;
			this.fAlternates = alternates;
		}

		public override Rectangle BoundingBox
		{
			get
			{
				return base.BoundingBox;
			}
			set
			{
				base.BoundingBox = value;
				// Scaling the strokes makes the cached base64 stale, so the cache is dropped and
				// the next Save rebuilds it from the rescaled strokes.
				GetStrokeIds().GetStrokes().ScaleToRectangle(value);
				this.fBase64 = null;
			}
		}

		public override void UpdateBoundingBox()
		{
			// Sets base.BoundingBox directly so that the strokes are not rescaled into the box
			// that was just measured from them.
			base.BoundingBox = GetStrokeIds().GetStrokes().GetBoundingBox();
		}

		public Alternates Alternates
		{
			get
			{
				return this.fAlternates;
			}
		}

		public String Text
		{
			get
			{
				// With no candidates, the text is empty and the confidence is Poor, the same
				// default that Alternate uses when the attribute is missing.
				if (fAlternates.Count > 0)
					return fAlternates[0].Text;
				return "";
			}
		}

		public RecognitionConfidence Confidence
		{
			get
			{
				if (fAlternates.Count > 0)
					return fAlternates[0].Confidence;
				return RecognitionConfidence.Poor;
			}
		}

		public override void Save(XmlWriter xml)
		{
			xml.WriteStartElement("inkWord");
			xml.WriteAttributeString("x", BoundingBox.X.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("y", BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("width", BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("height", BoundingBox.Height.ToString(CultureInfo.InvariantCulture));

			// The lock makes concurrent saves build the cache only once; the write after the lock
			// then uses the cached string.
			lock (SyncRoot)
			{
				if (fBase64 == null)
					fBase64 = InkElement.SaveInk(GetStrokes(), BoundingBox);
			}
			WriteLongString(xml, "ink", fBase64);

			xml.WriteStartElement("alternates");
			foreach (Alternate alternate in this.Alternates)
				alternate.Save(xml);
			xml.WriteEndElement(); // alternates

			xml.WriteEndElement(); // inkWord
		}

		public override StrokeIds GetStrokeIds()
		{
			if (fStrokeIds == null)
				fReconstitute();
			return fStrokeIds;
		}

		public override Strokes GetStrokes()
		{
			return GetStrokeIds().GetStrokes();
		}

		public static InkWordElement FromXml(object root, XmlReader xml, InkIds inkIds)
		{
			return FromXml(root, xml, inkIds, null);
		}

		internal static InkWordElement FromXml(object root, XmlReader xml, InkIds inkIds, ReconstituteHandler reconstitute)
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
			String base64 = null;
			Alternates alternates = new Alternates(root);
			// A self-closing inkWord has no children, so only the final Read is needed to move
			// past it.
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						switch (xml.Name)
						{
							case "ink": base64 = Element.ReadLongString(xml, "ink"); break;
							case "alternates":
								if (!xml.IsEmptyElement)
								{
									xml.Read();
									while (xml.NodeType != XmlNodeType.EndElement)
									{
										// Only plain "alternate" elements are loaded; anything
										// else inside the list, including "alternateBox", is
										// skipped. Alternate.FromXml consumes the whole element,
										// so the loop keeps advancing.
										if (xml.NodeType == XmlNodeType.Element && xml.Name == "alternate")
											alternates.Add(Alternate.FromXml(root, xml));
										else
											xml.Skip();
									}
								}
								// Consumes the alternates end tag, or the self-closing alternates
								// element itself when it has no children.
								xml.Read();
								break;
							default:
								xml.Skip();
								break;
						}
					}
					else
						xml.Skip();
				}
			}
			// Moves past the inkWord end tag, or the empty element, so the caller's reader rests
			// on the next node.
			xml.Read();

			// With an ink source, the strokes are built now and no callback is kept. Without one,
			// the element relies on reconstitute, which is null when it comes through the public
			// overload.
			if (inkIds != null)
			{
				Strokes strokes;
				if (base64 != null)
					strokes = InkElement.LoadInk(base64, inkIds.Ink, boundingBox);
				else
					strokes = inkIds.Ink.CreateStrokes();
				return new InkWordElement(root, boundingBox, inkIds.CreateStrokeIds(strokes), base64, null, alternates);
			}
			return new InkWordElement(root, boundingBox, null, base64, reconstitute, alternates);
		}

		internal override void Reconstitute(InkIds inkIds)
		{
			base.Reconstitute (inkIds);
			Strokes strokes;
			// Rebuilds the strokes from the cached base64 and the current bounding box; with no
			// cache, the word gets an empty stroke set.
			if (fBase64 != null)
				strokes = InkElement.LoadInk(fBase64, inkIds.Ink, BoundingBox);
			else
				strokes = inkIds.Ink.CreateStrokes();
			fStrokeIds = inkIds.CreateStrokeIds(strokes);
		}

		public override Object Clone()
		{
			// The clone shares the same StrokeIds and Alternates instances as the original instead
			// of copying them, so changes through one are seen by the other.
			return new InkWordElement(SyncRoot, BoundingBox, fStrokeIds, fBase64, fReconstitute, fAlternates);
		}
	}
}
