/*
 * Extends a recognition candidate with the rectangle it covers. It saves an "alternateBox" element
 * whose attributes carry the confidence and the rectangle's four values and whose content is the
 * text, and it parses that element back into a new instance.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;

using Microsoft.Ink;

namespace Garviria.Ink
{
	public class AlternateBox : Alternate
	{
		private Rectangle fBoundingBox;

		public AlternateBox(Object root, String alternateText, RecognitionConfidence confidence, Rectangle boundingBox) :
			base(root, alternateText, confidence)
		{
			this.fBoundingBox = boundingBox;
		}

		public Rectangle BoundingBox
		{
			get
			{
				return this.fBoundingBox;
			}
		}

		public override void Save(XmlWriter xml)
		{
			xml.WriteStartElement("alternateBox");
			if (Confidence != RecognitionConfidence.Poor) // this is the default, so skip it
				xml.WriteAttributeString("confidence", Confidence.ToString());
			// Invariant culture keeps the integers free of locale formatting, so Convert.ToInt32
			// in FromXml, using the same culture, reads them back unchanged.
			xml.WriteAttributeString("x", this.fBoundingBox.X.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("y", this.fBoundingBox.Y.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("width", this.fBoundingBox.Width.ToString(CultureInfo.InvariantCulture));
			xml.WriteAttributeString("height", this.fBoundingBox.Height.ToString(CultureInfo.InvariantCulture));
			xml.WriteString(Text);
			xml.WriteEndElement();
		}

		/// <summary>
		/// The new modifier hides Alternate.FromXml, so which parser runs depends on the type named
		/// at the call site; the declared return type is Alternate, but the object returned is an
		/// AlternateBox.
		/// </summary>
		public static new Alternate FromXml(object root, XmlReader xml)
		{
			RecognitionConfidence confidence = RecognitionConfidence.Poor;
			// Any attribute that is absent leaves its rectangle field at zero; for example, x="5"
			// and width="10" with no y or height gives X=5, Y=0, Width=10, Height=0.
			Rectangle boundingBox = Rectangle.Empty;
			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					case "confidence": confidence = (RecognitionConfidence)Enum.Parse(typeof(RecognitionConfidence), xml.Value, true); break;
					case "x": boundingBox.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "y": boundingBox.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "width": boundingBox.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "height": boundingBox.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
				}
			}
			xml.MoveToElement();
			String text = xml.ReadElementString();
			return new AlternateBox(root, text, confidence, boundingBox);
		}
	}
}
