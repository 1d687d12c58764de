using System;
using System.Drawing;

namespace Garviria.Ink
{
	/// <summary>
	/// Used to pass rectangles as event arguments.
	/// </summary>
	public class RectangleEventArgs : EventArgs
	{
		/// <summary>
		/// The rectangle is fixed when the event args are constructed and is exposed read-only.
		/// </summary>
		private Rectangle fRectangle;

		/// <summary>
		/// Default constructor.
		/// </summary>
		/// <param name="rectangle">The <see cref="Rectangle"/> that is being passed</param>
		public RectangleEventArgs(Rectangle rectangle)
		{
			fRectangle = rectangle;
		}

		/// <summary>
		/// See <see cref="RectangleEventArgs.RectangleEventArgs"/>.
		/// </summary>
		public Rectangle Rectangle
		{
			get{return fRectangle;}
		}
	}
}
