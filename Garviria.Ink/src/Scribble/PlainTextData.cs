/*
 * Wraps a string as clipboard data, registering the Unicode text and string formats when
 * constructed. Those formats return the string on request; any other format returns null.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	internal class PlainTextData : Data
	{
		private string fText;
		public PlainTextData(string text)
		{
			fText = text;
			AddFormat(DataFormats.UnicodeText);
			AddFormat(DataFormats.StringFormat);
		}

		public override object GetDelayedData(string format, bool autoConvert)
		{
			if (format == DataFormats.UnicodeText || format == DataFormats.StringFormat)
				return fText;

			return null;
		}
	}
}
