/*
 * Base type for ink elements that expose their strokes and can recompute their bounding box from
 * content. It also converts between a Strokes collection and base64 ink text scaled to a
 * rectangle. Saving tries three times, waits 100 ms between attempts and rethrows the third
 * failure. Loading also tries three times, with no wait, and on the third failure it returns an
 * empty Strokes from the target ink.
 */
using System;
using System.Drawing;
using System.Text;
using System.Xml;
using Microsoft.Ink;

namespace Garviria.Ink
{
	public abstract class InkElement: Element
	{
		protected InkElement(object root, Rectangle boundingBox, Elements elements): base(root, boundingBox, elements)
		{
		}

		public abstract StrokeIds GetStrokeIds();
		public abstract Strokes GetStrokes();
		public abstract void UpdateBoundingBox();

		internal static string SaveInk(Strokes strokes, Rectangle box)
		{
			int tries = 3;
			do
			{
				try
				{
					Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();
					// A fresh Ink object holds only these strokes, placed and scaled into box, so
					// the saved text covers exactly this element.
					ink.AddStrokesAtRectangle(strokes, box);
					byte[] bytes = ink.Save(PersistenceFormat.Base64InkSerializedFormat);
					return Encoding.UTF8.GetString(bytes, 0, bytes.Length - 1); // ignore 0 terminator.
				}
				catch (Exception)
				{
					if (--tries == 0) { throw; }
					System.Threading.Thread.Sleep(100);
				}
			}
			while (true);
		}

		internal static Strokes LoadInk(string base64, Microsoft.Ink.Ink ink, Rectangle box)
		{
			byte[] bytes = Encoding.UTF8.GetBytes(base64);
			int tries = 3;
			do
			{
				try
				{
					Microsoft.Ink.Ink tempInk = new Microsoft.Ink.Ink();
					tempInk.Load(bytes);
					// The text is loaded into a temporary Ink, then copied and pasted at
					// box.Location so that the strokes land in the caller's ink object. They are
					// then scaled to fill the box.
					System.Windows.Forms.IDataObject clipboardData = tempInk.ClipboardCopy(InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
					Strokes strokes = ink.ClipboardPaste(box.Location, clipboardData);
					strokes.ScaleToRectangle(box);
					return strokes;
				}
				catch (Exception)
				{
					if (--tries == 0) { return ink.CreateStrokes(); };
				}
			}
			while (true);
		}

		public static void SaveInk(XmlWriter xml, Strokes strokes, Rectangle box)
		{
			string data = SaveInk(strokes, box);
			WriteLongString(xml, "ink", data);
		}

		public static Strokes LoadInk(XmlReader xml, Microsoft.Ink.Ink ink, Rectangle box)
		{
			string base64 = ReadLongString(xml, "ink");
			return LoadInk(base64, ink, box);
		}
	}
}
