/*
 * Stores a picture as encoded bytes, which are what gets saved and cloned. It decodes an Image
 * from those bytes lazily, on first draw. BMP input is re-encoded as PNG, and so is any Image
 * passed in directly. Drawing paints the picture, then outline and icon flags and the selection
 * highlight. Save and FromXml keep the bytes as base64.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Xml;

using Garviria.Ink.Scribble;

namespace Garviria.Ink
{
	#region - PictureElement -

	public class PictureElement : DrawElement
	{
		/// <summary>
		/// Decoded lazily in Draw from fBytes. The Image constructor sets it up front instead.
		/// </summary>
		private Image fImage;
		private byte[] fBytes;
		
		/// <summary>
		/// Creates a new PictureElement from the given bytes.
		/// </summary>
		public PictureElement(Page page, Rectangle boundingBox, byte[] data) : base(page, boundingBox)
		{
			fBytes = data;
		}
		
		/// <summary>
		/// Creates a new PictureElement from the given Stream.
		/// </summary>
		public PictureElement(Page page, Rectangle boundingBox, Stream data) : base(page, boundingBox)
		{
			if (!this.CompressIfNeeded(data))
			{
				fBytes = new byte[data.Length];
				data.Seek(0, SeekOrigin.Begin);
				data.Read(fBytes, 0, fBytes.Length);
			}
		}

		/// <summary>
		/// Creates a new PictureElement from the image file.
		/// </summary>
		public PictureElement(Page page, Rectangle boundingBox, string file) : base(page, boundingBox)
		{
			using (Stream data = new FileStream(file, FileMode.Open, FileAccess.Read))
			{
				if (!this.CompressIfNeeded(data))
				{
					fBytes = new byte[data.Length];
					data.Seek(0, SeekOrigin.Begin);
					data.Read(fBytes, 0, fBytes.Length);
				}
			}
		}

		/// <summary>
		/// Creates a new PictureElement from an Image.
		/// </summary>
		public PictureElement(Page page, Rectangle boundingBox, Image image) : base(page, boundingBox)
		{
			fImage = image;
			
			Stream outStream = new MemoryStream();
			fImage.Save(outStream, ImageFormat.Png);

			fBytes = new byte[outStream.Length];
			outStream.Seek(0, SeekOrigin.Begin);
			outStream.Read(fBytes, 0, fBytes.Length);
		}

		/// <summary>
		/// Decodes the stream to detect its format. Returns true only for BMP or memory bitmaps,
		/// after storing them as PNG.
		/// </summary>
		private bool CompressIfNeeded(Stream imageStream)
		{
			Image image = Image.FromStream(imageStream);

			if (image.RawFormat.Equals(ImageFormat.Bmp) || image.RawFormat.Equals(ImageFormat.MemoryBmp))
			{
				Stream outStream = new MemoryStream();
				outStream.Seek(0, SeekOrigin.Begin);
				image.Save(outStream, ImageFormat.Png);

				fBytes = new byte[outStream.Length];
				outStream.Seek(0, SeekOrigin.Begin);
				outStream.Read(fBytes, 0, fBytes.Length);
				return true;
			}

			return false;
		}

		/// <summary>
		/// Runs under SyncRoot, which DrawFlags relies on. The interpolation mode is restored after
		/// drawing, so shared Graphics settings are unchanged.
		/// </summary>
		public override void Draw(DrawElementArgs args)
		{
			lock (SyncRoot)
			{
				if (fImage == null)
				{
					MemoryStream ms = new MemoryStream();
					ms.Write(fBytes, 0, fBytes.Length);
					ms.Seek(0, SeekOrigin.Begin);
					fImage = Image.FromStream(ms);
				}
				
				InterpolationMode prev = args.Graphics.InterpolationMode;
				args.Graphics.InterpolationMode = InterpolationMode.High;
				args.Graphics.DrawImage(fImage, this.BoundingBox);
				args.Graphics.InterpolationMode = prev;
				
				// The first index-80 flag draws a 2-pixel outline in its BackColor around the
				// picture.
				if (args.DrawFlags) 
				{
					Flags flags = this.GetFlags();

					if (flags != null && flags.Count > 0) 
					{
						for (int index = 0; index < flags.Count; index++ ) 
						{
							Flag flag = flags[index];
							if (flag.IconIndex == 80 ) 
							{
								Pen pen = new Pen(flag.BackColor, 2.0f);
								args.Graphics.DrawRectangle(pen, this.BoundingBox);
								break;
							}
						}
					}
				}

				this.DrawSelection(args.Graphics, args.ClipRectangle, args.Selection, args.HighlightElementColor); 

				if (args.DrawFlags) 
					this.DrawFlags(args.Graphics, args.ClipRectangle); 
			}
		}

		public override void Save(XmlWriter xml)
		{
			lock (SyncRoot)
			{
				xml.WriteStartElement("picture");

				xml.WriteAttributeString("x", BoundingBox.X.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("y", BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("width", BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("height", BoundingBox.Height.ToString(CultureInfo.InvariantCulture));

				SaveFlags(xml);
				
				string value = Convert.ToBase64String(fBytes);
				WriteLongString(xml, "data", value);

				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Reads the bounds attributes and then the flags and data children. The final Read leaves
		/// the reader past this element.
		/// </summary>
		public static PictureElement FromXml(Page page, XmlReader xml)
		{
			Rectangle bounds = Rectangle.Empty;
			Flags flags = null;
			byte[] bytes = null;

			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					case "x": bounds.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "y": bounds.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "width": bounds.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
					case "height": bounds.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture); break;
				}
			}

			xml.MoveToElement();

			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						if (xml.Name == "flags")
							flags = LoadFlags(xml);
						else if (xml.Name == "data")
						{
							string value = xml.ReadElementString();
							// Accepts base64 with or without a "base64:" prefix.
							// Convert.FromBase64String ignores the line breaks that
							// WriteLongString adds.
							if (String.Compare(value, 0, "base64:", 0, 7) == 0) // Support the old format first
								bytes = Convert.FromBase64String(value.Substring(7));
							else
								bytes = Convert.FromBase64String(value);
						}
						else
							xml.Skip();
					}
					else
						xml.Skip();
				}
			}

			xml.Read();

			PictureElement picture = new PictureElement(
				page,
				bounds,
				bytes);

			if (flags != null)
				picture.SetFlags(flags);

			return picture;
		}

		/// <summary>
		/// Builds the copy from the page, the box and a new copy of the bytes, so the two elements
		/// do not share an array.
		/// </summary>
		public override object Clone()
		{
			return new PictureElement(
				Page,
				BoundingBox,
				(byte[]) fBytes.Clone());
		}
	}

	#endregion
}
