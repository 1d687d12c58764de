/*
 * Bundles a graphics surface, font, string format and text for one string-measuring request, which
 * a receiver answers by filling in Size and setting Handled. The inputs are read-only after
 * construction; Size and Handled are the only writable values.
 */
using System.Drawing;

namespace Garviria.Common.Controls
{
	internal class MeasureStringEventArgs
	{
		private Graphics fGraphics;
		private Font fFont;
		private StringFormat fFormat;
		private string fText;

		private bool fHandled = false;
		/// <summary>
		/// Stays empty (0 by 0) until a receiver assigns a measured size.
		/// </summary>
		private Size fSize = Size.Empty;

		public MeasureStringEventArgs( Graphics graphics, Font font, StringFormat format, string text )
		{
			fGraphics = graphics;
			fFont = font;
			fFormat = format;
			fText = text;
		}

		public Graphics Graphics
		{
			get
			{
				return fGraphics;
			}
		}

		public Font Font
		{
			get
			{
				return fFont;
			}
		}

		public StringFormat Format
		{
			get
			{
				return fFormat;
			}
		}

		public string Text
		{
			get
			{
				return fText;
			}
		}

		public bool Handled
		{
			get
			{
				return fHandled;
			}
			set
			{
				fHandled = value;
			}
		}

		public Size Size
		{
			get
			{
				return fSize;
			}
			set
			{
				fSize = value;
			}
		}
	}
}
