/*
 * Pairs a text string with a rectangle as one read-only value.
 */
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	internal struct TextAndRect
	{
		public readonly string Text;
		public readonly System.Drawing.Rectangle Rect;
		public TextAndRect(string text, System.Drawing.Rectangle rect)
		{
			this.Text = text;
			this.Rect = rect;
		}
	}
}
