/*
 * Holds one recognition candidate for a piece of ink, made of its text and confidence and tied to
 * a shared root object. It writes itself as an XML "alternate" element whose content is the
 * candidate string, and reads that element back.
 */
using System;
using System.Xml;

using Microsoft.Ink;

namespace Garviria.Ink
{
	public class Alternate
	{
		private object fRoot;
		private String fText;
		private RecognitionConfidence fConfidence;

		public Alternate(Object root, String alternateText, RecognitionConfidence confidence)
		{
			fRoot = root;
			fText = alternateText;
			fConfidence = confidence;
		}

		public object SyncRoot
		{
			get
			{
				return fRoot;
			}
		}

		public string Text
		{
			get
			{
				return fText;
			}
		}

		public RecognitionConfidence Confidence
		{
			get
			{
				return fConfidence;
			}
		}

		public virtual void Save(XmlWriter xml)
		{
			xml.WriteStartElement("alternate");
			if (fConfidence != RecognitionConfidence.Poor) // this is the default, so skip it
				xml.WriteAttributeString("confidence", fConfidence.ToString());
			xml.WriteString(fText);
			xml.WriteEndElement();
		}

		public static Alternate FromXml(object root, XmlReader xml)
		{
			// Starts at Poor because Save leaves the attribute out for Poor, so a save-and-load
			// round trip restores the same confidence.
			RecognitionConfidence confidence = RecognitionConfidence.Poor;
			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					// Enum.Parse with ignoreCase true accepts any casing of a member name; a name
					// that matches no member throws ArgumentException.
					case "confidence": confidence = (RecognitionConfidence)Enum.Parse(typeof(RecognitionConfidence), xml.Value, true); break;
				}
			}
			// Returns the reader from the last attribute to the element node, which
			// ReadElementString needs; that call then consumes the element through its end tag.
			xml.MoveToElement();
			String text = xml.ReadElementString();
			return new Alternate(root, text, confidence);
		}
	}
}
