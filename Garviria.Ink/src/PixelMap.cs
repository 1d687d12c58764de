using System;

namespace Garviria.Ink
{
    /// <summary>
    /// A class that translates from pixel-space to Ink's "HIMETRIC" 
    /// coordinate system.
    /// </summary>
    /// <remarks>
    /// There are three coordinate systems involved in ink rendering:
    /// metafile,  pixel, and  HIMETRIC. Metafiles are only used for  
    /// clipboard operations and can be safely ignored here. Windows 
    /// rendering occurs in pixel space, and Ink coordinates are in 
    /// HIMETRIC space.
    /// </remarks>
    internal class PixelMap
    {
        /// <summary>
        /// Win32 GetDeviceCaps indices. Here they only choose whether DpiX or DpiY is read.
        /// </summary>
        internal const int LOGPIXELSX = 88;
        internal const int LOGPIXELSY = 90;
        /// <summary>
        /// HIMETRIC units are 0.01 mm, so one inch is 2540 units.
        /// </summary>
        private const int CMM_PER_INCH = 2540;
		private const int POINTS_PER_INCH = 72;

        // These are constants because there are no managed APIs
        // we can use to determine their values dynamically.
        private const int displayDpiX = 100;
		private const int displayDpiY = 100;

        /// <summary>
        /// Number of pixels represented by a linear inch 
        /// in the current Graphics context.
        /// </summary>
		private int fPixels;
        
        /// <summary>
        /// Scale factor in the current Graphics context
        /// </summary>
		private float fScale;

        /// <summary>Constructor.</summary>
		protected PixelMap(int logPixels, System.Drawing.Graphics graphics)
		{
            _UnitsFromGraphic(out fPixels, out fScale, graphics, logPixels);
		}

        /// <summary>Constructor.</summary>
		protected PixelMap(int logPixels, System.Drawing.Graphics graphics, float scale)
		{
            _UnitsFromGraphic(out fPixels, out fScale, graphics, logPixels);
            // The passed scale replaces the page scale of the graphics, but is still divided by
            // 1000 when _UnitsFromGraphic stored a fractional DPI as thousandths.
            float currentDpi = (logPixels == LOGPIXELSX ? graphics.DpiX : graphics.DpiY);
            fScale = (currentDpi - Math.Floor(currentDpi) != 0) ? scale / 1000f : scale;
		}

        /// <summary>
        /// Convert a HIMETRIC  distance into a pixel distance in the
        /// current coordinate space.
        /// </summary>
        /// <param name="n">Distance in  HIMETRIC  space.</param>
        /// <returns>Corresponding distance in pixel space.</returns>
		public int H2P(int n)
		{
            // For example, at 96 DPI and scale 1, 2540 HIMETRIC gives 2540 * 96 / 2540 = 96
            // pixels. The result is rounded to the nearest integer.
            return (int)Math.Round(n * fScale * fPixels / CMM_PER_INCH);
		}

        public int H2P(float flt)
        {
            return (int)Math.Round(flt * fScale * fPixels / CMM_PER_INCH);
        }

        /// <summary>
        /// Convert a pixel distance into a  HIMETRIC  distance.
        /// </summary>
        /// <param name="n">Distance in pixel space.</param>
        /// <returns>Corresponding distance in  HIMETRIC  space.</returns>
        public int P2H(int n)
		{
            // Inverse of H2P. At 96 DPI and scale 1, 6 pixels give 6 / 96 * 2540 = 158.75, rounded
            // to 159.
            return (int)Math.Round(n / fScale / fPixels * CMM_PER_INCH);
		}

        public int P2H(float flt)
        {
            return (int)Math.Round(flt / fScale / fPixels * CMM_PER_INCH);
        }

        /// <summary>
        /// Pixels per inch, but multiplied by 1000 when the DPI is fractional, so this is not
        /// always the real DPI.
        /// </summary>
        public int Dpi
        {
            get
            {
                return fPixels;
            }
        }

        public float Scale
        {
            get
            {
                return fScale;
            }
        }

        /// <summary>
        /// Compute the units per inch and scale for a given graphics context.
        /// </summary>
		private void _UnitsFromGraphic(out int units, out float scale, 
            System.Drawing.Graphics grfx, int devCapsIndex)
		{
            scale = grfx.PageScale;
            units = 1;
            // This algorithm has to do special handling for non-integral
            // DPI values
			float currentDpi = (devCapsIndex == LOGPIXELSX ? grfx.DpiX : grfx.DpiY);
			// A fractional DPI is kept as thousandths in the integer, and the scale is divided by
			// 1000 to match, so their product is unchanged. For example, DPI 96.5 gives units
			// 96500 and scale PageScale / 1000, still 96.5 * PageScale. Only three decimal places
			// survive the cast.
			if (currentDpi - Math.Floor(currentDpi) != 0)
			{
				// Fractional DPI case
				units = (int) (currentDpi * 1000f);
				scale = scale / 1000f;
			}
			else
			{
				// Integral DPI case
				units = (int) currentDpi;
			}
		}
    }

    /// <summary>Translation for points along the x-axis.</summary>
    internal class PixelMapX : PixelMap
    {
        public PixelMapX(System.Drawing.Graphics graphics) : 
            base(LOGPIXELSX, graphics)
        {
        }
        public PixelMapX(System.Drawing.Graphics graphics, float scale) : 
            base(LOGPIXELSX, graphics, scale)
        {
        }
    }

    /// <summary>Translation for points along the y-axis.</summary>
    internal class PixelMapY : PixelMap
    {
        public PixelMapY(System.Drawing.Graphics graphics) : 
            base(LOGPIXELSY, graphics)
        {
        }
        public PixelMapY(System.Drawing.Graphics graphics, float scale) : 
            base(LOGPIXELSY, graphics, scale)
        {
        }
    }

    /// <summary>Translate points between pixel and HIMETRIC coordinates.</summary>
	internal class PointMap
	{
		private PixelMapX fMapX;
		private PixelMapY fMapY;

		/// <summary>Constructor.</summary>
		public PointMap(System.Drawing.Graphics graphics) : this(graphics, 1.0f)
		{
		}

		/// <summary>Constructor.</summary>
		public PointMap(System.Drawing.Graphics graphics, float scale)
		{
			// Both axes get the same explicit scale. The one-argument constructor passes 1.0, so
			// the page scale of the graphics is not used.
			fMapX = new PixelMapX(graphics, scale);
			fMapY = new PixelMapY(graphics, scale);
		}

        /// <summary>Convert a pixel point into a  HIMETRIC  point.</summary>
		public System.Drawing.Point P2H(System.Drawing.Point point)
		{
			return new System.Drawing.Point(fMapX.P2H(point.X), fMapY.P2H(point.Y));
		}

        public System.Drawing.Point H2P(System.Drawing.Point point)
        {
            return new System.Drawing.Point(fMapX.H2P(point.X), fMapY.H2P(point.Y));
        }
    }

    /// <summary>
    /// Translate rectangles between pixel and HIMETRIC coordinates.
    /// </summary>
    internal class RectangleMap
    {
        private PixelMapX fMapX;
        private PixelMapY fMapY;

        /// <summary>Constructor.</summary>
        public RectangleMap(System.Drawing.Graphics graphics) : this(graphics, 1.0f)
        {
        }

        /// <summary>Constructor.</summary>
        public RectangleMap(System.Drawing.Graphics graphics, float scale)
        {
            fMapX = new PixelMapX(graphics, scale);
            fMapY = new PixelMapY(graphics, scale);
        }

        /// <summary>Convert a pixel rectangle into a  HIMETRIC  rectangle.</summary>
        public System.Drawing.Rectangle P2H(System.Drawing.Rectangle rectangle)
        {
            // Width and height are converted as distances. Each value is rounded separately, so
            // the right or bottom edge can differ by one unit from converting that corner
            // directly.
            return new System.Drawing.Rectangle(
                fMapX.P2H(rectangle.X), 
                fMapY.P2H(rectangle.Y),
                fMapX.P2H(rectangle.Width),
                fMapY.P2H(rectangle.Height)); 
        }

        /// <summary>Convert a  HIMETRIC  rectangle into a pixel rectangle.</summary>
        public System.Drawing.Rectangle H2P(System.Drawing.Rectangle rectangle)
        {
            return new System.Drawing.Rectangle(
                fMapX.H2P(rectangle.X), 
                fMapY.H2P(rectangle.Y),
                fMapX.H2P(rectangle.Width),
                fMapY.H2P(rectangle.Height)); 
        }
    }
}
