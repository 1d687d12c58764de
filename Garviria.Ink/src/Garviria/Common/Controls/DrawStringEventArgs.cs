/*
 * Bundles the graphics surface, font, brush, layout rectangle, string format and text for one
 * string-drawing request, plus a Handled flag the receiver can set. Every value except Handled is
 * fixed at construction and exposed read-only.
 */
using System.Drawing;

namespace Garviria.Common.Controls
{
	internal class DrawStringEventArgs
	{
		private Graphics fGraphics;
		private Font fFont;
		private StringFormat fFormat;
		private Brush fBrush;
		private RectangleF fRect;
		private string fText;

		/// <summary>
		/// Starts false and changes only through the Handled setter.
		/// </summary>
		private bool fHandled = false;

		public DrawStringEventArgs( Graphics graphics, Font font, Brush brush, RectangleF rect, StringFormat format, string text )
		{
			fGraphics = graphics;
			fFont = font;
			fFormat = format;
			fBrush = brush;
			fRect = rect;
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

		public Brush Brush
		{
			get
			{
				return fBrush;
			}
		}

		public RectangleF Rectangle
		{
			get
			{
				return fRect;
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
	}
}
