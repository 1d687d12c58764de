using System.Drawing;

namespace Garviria.Ink
{
	/// <summary>
	/// Temporary stylus mode that tracks a rubber band anchor point.
	/// </summary>
	internal class RubberBandMode : StylusMode
	{
		private Point fAnchor = Point.Empty;

		/// <summary>
		/// Always temporary.
		/// </summary>
		public RubberBandMode() : base(true)
		{
		}

		public Point Anchor
		{
			get
			{
				return(fAnchor);
			}

			set
			{
				fAnchor = value;
			}
		}
	}
}
