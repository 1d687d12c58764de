/*
 * Paints a stationery page behind ink by drawing three layers in order, each only if its flag is
 * set: the background colour and image, then the ruled and margin lines, then the title box with
 * its text and optional date. All layout values come from the shared Stationery object and are
 * compared against the clip rectangle in document coordinates, so only the visible band is drawn.
 * Draw is the single entry point; the three private Draw helpers assume fStationery is non-null
 * and that the caller has saved the graphics state.
 */
using System;
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;

namespace Garviria.Ink 
{
    /// <summary>
    /// Draws stationery behind ink using a variety of visual effects
    /// Also supports some document-level layout information (such as margin spaces)
    /// </summary>
    public class StationeryRenderer 
    {
        /// <summary>
        /// Source of every colour, style and spacing; while it is null, Draw paints nothing.
        /// </summary>
        private Stationery fStationery;
        /// <summary>
        /// DateTime.MinValue acts as the "no date" marker: DrawTitle skips the date whenever the
        /// field still holds it.
        /// </summary>
        private DateTime fDate = DateTime.MinValue;
        /// <summary>
        /// The three layer switches all default to true, so a new renderer draws background, lines
        /// and title unless told otherwise.
        /// </summary>
        private bool fRenderBackground = true;
        private bool fRenderTitle = true;
        private bool fRenderLines = true;

        /// <summary>
        /// Leaves the stationery null, so Draw is a no-op until the Stationery property is set.
        /// </summary>
        internal StationeryRenderer() 
        {
        }

        /// <summary>
        /// Creates a new renderer using the given stationery
        /// </summary>
        internal StationeryRenderer(Stationery stationery)
        {
            // The title date stays at DateTime.MinValue, so no date is drawn in the title.
            fStationery = stationery;
        }

        /// <summary>
        /// Creates a new renderer using the given stationery and rendering the date given
        /// </summary>
        internal StationeryRenderer(Stationery stationery, DateTime titleDate)
        {
            fStationery = stationery;
            fDate = titleDate;
        }

        /// <summary>
        /// Gets or sets the stationery to render
        /// </summary>
        public Stationery Stationery 
        {
            get
            {
                return fStationery;
            }
            set
            {
                // Setting null turns Draw into a no-op without touching the layer flags.
                fStationery = value;
            }
        }

        /// <summary>
        /// Gets or sets the title date to render.  Setting the value to DateTime.MinValue (default)
        /// leaves the date out of the title
        /// </summary>
        public DateTime TitleDate
        {
            get
            {
                return fDate;
            }
            set 
            {
                // Only StationeryDateStyle.Short makes DrawTitle use this value; with any other
                // date style it is ignored.
                fDate = value;
            }
        }

        /// <summary>
        /// Gets or sets whether or not to render the background
        /// </summary>
        public bool RenderBackground
        {
            get
            {
                return fRenderBackground;
            }
            set 
            {
                fRenderBackground = value;
            }
        }

        /// <summary>
        /// Gets or sets whether or not to render the lines (horizontal, vertical, or margin)
        /// </summary>
        public bool RenderLines
        {
            get
            {
                return fRenderLines;
            }
            set
            {
                fRenderLines = value;
            }
        }

        /// <summary>
        /// Gets or sets whether or not to render the title
        /// </summary>
        public bool RenderTitle
        {
            get
            {
                return fRenderTitle;
            }
            set
            {
                fRenderTitle = value;
            }
        }

        /// <summary>
        /// Draws a stationery background.  extent is the size of the rendered document at 100%
        /// </summary>
        internal  void Draw(Graphics graphics, Rectangle clipRectangle, Size extent)
        {
            // The state is saved before the text hint is changed and restored at the end, so
            // neither the hint nor anything the helpers alter leaks back to the caller's Graphics.
            GraphicsState graphicsState = graphics.Save();
            graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;

            // Layers are drawn back to front: lines over the background, and the title over both,
            // so the title fill covers any ruling beneath it.
            if (fStationery != null)
            {
                if (fRenderBackground)
                {
                    DrawBackground(graphics, clipRectangle, extent);
                }

                if (fRenderLines)
                {
                    DrawLines(graphics, clipRectangle, extent);
                }

                if (fRenderTitle)
                {
                    DrawTitle(graphics, clipRectangle, extent);
                }
            }

            graphics.Restore(graphicsState);
        }

        private void DrawBackground(Graphics graphics, Rectangle clipRectangle, Size extent)
        {
            // Only the visible clip area is filled, not the whole extent, since nothing outside it
            // will be shown.
            if (fStationery.BackgroundColorStyle == StationeryColorStyle.Solid)
            {
                // first, fill the background with the solid rectangle
                graphics.FillRectangle(new SolidBrush(fStationery.BackgroundColor), clipRectangle);
            }

            // A transparency of 0 would scale the image's alpha to nothing, so that case is
            // skipped along with a missing image or the None style.
            if (fStationery.BackgroundImageStyle != StationeryImageStyle.None && 
                fStationery.BackgroundImageTransparency > 0.0 &&
                fStationery.BackgroundImage != null)
            {
                Size backgroundSize = fStationery.BackgroundImageSize;
                // Both dimensions must be positive; besides avoiding empty draws, this keeps the
                // tile loops below from stepping by zero and never ending.
                if (backgroundSize.Width > 0 && fStationery.BackgroundImageSize.Height > 0)
                {
                    int extentWidth = extent.Width; 
                    int extentHeight = extent.Height;
                    // When set, a positive MinWidth or MinHeight replaces the matching document
                    // extent, so the image anchors to the stationery's minimum page size rather
                    // than the current document size.
                    if (fStationery.AlignImageWithMinSize)
                    {
                        if (fStationery.MinWidth > 0)
                        {
                            extentWidth = fStationery.MinWidth;
                        }

                        if (fStationery.MinHeight > 0)
                        {
                            extentHeight = fStationery.MinHeight;
                        }
                    }

                    Image image = fStationery.BackgroundImage;
                    
                    ImageAttributes imageAttributes = new ImageAttributes();
                    ColorMatrix colorMatrix = new ColorMatrix();
                    // Matrix33 scales each pixel's alpha, so a transparency of 0.5 draws the image
                    // at half its own opacity.
                    colorMatrix.Matrix33 = fStationery.BackgroundImageTransparency; // alpha
                    imageAttributes.SetColorMatrix(colorMatrix);
    
                    // get the unstretched image position
                    Size imageSize = fStationery.BackgroundImageSize;
                    // TopLeft and Tile have no case in the switch below, so they keep this origin
                    // position.
                    Rectangle imageRectangle = new Rectangle(0, 0, imageSize.Width, imageSize.Height);
                    switch (fStationery.BackgroundImageStyle)
                    {
                        case StationeryImageStyle.Bottom:
                            // Centring uses integer halves: extent width 8000 with an image 2000
                            // wide gives x = 3000. If the image is larger than the extent, the
                            // offsets go negative and the image overhangs the page edge.
                            imageRectangle.Location = new Point((extentWidth - imageSize.Width) / 2, extentHeight - imageSize.Height);
                            break;
                        case StationeryImageStyle.BottomLeft:
                            imageRectangle.Location = new Point(0, extentHeight - imageSize.Height);
                            break;
                        case StationeryImageStyle.BottomRight:
                            imageRectangle.Location = new Point(extentWidth - imageSize.Width, extentHeight - imageSize.Height);
                            break;
                        case StationeryImageStyle.Center:
                            imageRectangle.Location = new Point((extentWidth - imageSize.Width) / 2, (extentHeight - imageSize.Height) / 2);
                            break;
                        case StationeryImageStyle.Left:
                            imageRectangle.Location = new Point(0, (extentHeight - imageSize.Height) / 2);
                            break;
                        case StationeryImageStyle.Right:
                            imageRectangle.Location = new Point(extentWidth - imageSize.Width, (extentHeight - imageSize.Height) / 2);
                            break;
                        case StationeryImageStyle.Stretch:
                            // Stretch ignores the image's own size and scales it to cover the
                            // whole (possibly MinWidth/MinHeight-adjusted) extent.
                            imageRectangle = new Rectangle(0, 0, extentWidth, extentHeight);
                            break;
                        case StationeryImageStyle.Top:
                            imageRectangle.Location = new Point((extentWidth - imageSize.Width) / 2, 0);
                            break;
                        case StationeryImageStyle.TopRight:
                            imageRectangle.Location = new Point(extentWidth - imageSize.Width, 0);
                            break;
                    }

                    if (fStationery.BackgroundImageStyle != StationeryImageStyle.Tile)
                    {
                        // The whole source image in pixels is mapped into imageRectangle under the
                        // current transform, with the alpha matrix applied.
                        graphics.DrawImage(image, imageRectangle, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imageAttributes);
                    }
                    else
                    {
                        // save existing transform
                        Matrix matrix = graphics.Transform;
                        // set current transform to identity matrix
                        graphics.Transform = new Matrix();
                        // Tiles step from the origin by the image size. Rows ending above the clip
                        // top and columns ending left of the clip are skipped, and the loops stop
                        // at the clip's bottom and right edges. These bounds are in document
                        // units, because the tile corners are only transformed afterwards.
                        for (int y = imageRectangle.Y; y < clipRectangle.Bottom; y += imageRectangle.Height)
                        {
                            if (y + imageRectangle.Height >= clipRectangle.Top)
                            {
                                for (int x = imageRectangle.X; x < clipRectangle.Right; x += imageRectangle.Width)
                                {
                                    if (x + imageRectangle.Width >= clipRectangle.Left)
                                    {
                                        Point[] originalRectangle = new Point[2];
                                        originalRectangle[0] = new Point(x, y);
                                        originalRectangle[1] = new Point(x + imageRectangle.Width, y + imageRectangle.Height);
                                        // apply old transform
                                        matrix.TransformPoints(originalRectangle);
                                        // Each tile's corners are transformed to device pixels and
                                        // rounded to integers, then drawn under the identity
                                        // transform. A tile's right edge is computed exactly as
                                        // the next tile's left edge, so neighbouring tiles meet on
                                        // the same pixel column.
                                        Rectangle tiledRectangle = Rectangle.FromLTRB(originalRectangle[0].X, originalRectangle[0].Y, originalRectangle[1].X, originalRectangle[1].Y);

                                        graphics.DrawImage(image, tiledRectangle, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, imageAttributes);
                                    }
                                }
                            }
                        }
                        // The saved transform is put back before leaving, because DrawLines and
                        // DrawTitle rely on the document transform.
                        graphics.Transform = matrix;
                    }
                }
            }
        }

        private void DrawLines(Graphics graphics, Rectangle clipRectangle, Size extent) 
        {
            if (fStationery.HorizontalLineStyle != StationeryLineStyle.None)
            {
                float horizontalLineWidth = 26.0f;
                Pen horizontalPen = new Pen(fStationery.HorizontalLineColor, horizontalLineWidth);

                // Clamping the spacing to at least 1 keeps the position loops below from stalling
                // on a zero or negative step.
                float verticalSpaceBetween = Math.Max(fStationery.HorizontalLineSpaceBetween, 1);
                
                SetPenStyle(horizontalPen, fStationery.HorizontalLineStyle);

                // look for the first visible horizontal space before the first clipRectangle
                float verticalSpacePosition = fStationery.HorizontalLineSpaceBefore;
                if (verticalSpacePosition < 0.0f)
                {
                    // A negative start is moved forward by whole line spacings to the first
                    // non-negative position, keeping the ruling phase. With before = −250 and
                    // spacing 600, ceil(250 / 600) = 1, so the start becomes 350.
                    verticalSpacePosition += (float) Math.Ceiling(-verticalSpacePosition / verticalSpaceBetween) * verticalSpaceBetween;
                }
                // Steps to the first line at or below the clip top. From 350 with spacing 600 and
                // clip top 1000, it stops at 1550; lines above the clip are never drawn.
                for (;verticalSpacePosition < clipRectangle.Top; verticalSpacePosition += verticalSpaceBetween);

                while (verticalSpacePosition < clipRectangle.Bottom)
                {
                    float position = verticalSpacePosition;

                    // Each line spans only the clip's width, not the full page, so repaints of a
                    // narrow strip stay cheap.
                    graphics.DrawLine(horizontalPen, clipRectangle.Left, position, clipRectangle.Right, position);
                    if (fStationery.HorizontalLineStyle == StationeryLineStyle.Double)
                    {
                        position += horizontalLineWidth * 4;
                        // The partner line of a Double pair may fall past the clip bottom; it is
                        // still drawn and clipped by the Graphics.
                        graphics.DrawLine(horizontalPen, clipRectangle.Left, position, clipRectangle.Right, position);
                    }

                    verticalSpacePosition += verticalSpaceBetween;
                }
            }

            if (fStationery.VerticalLineStyle != StationeryLineStyle.None)
            {
                float verticalLineWidth = 26.0f;
                Pen verticalPen = new Pen(fStationery.VerticalLineColor, verticalLineWidth);
                float horizontalSpaceBetween = Math.Max(fStationery.VerticalLineSpaceBetween, 1);

                SetPenStyle(verticalPen, fStationery.VerticalLineStyle);

                float horizontalSpacePosition = fStationery.VerticalLineSpaceBefore;

                // look for the first visible vertical space before the first clipRectangle
                if (horizontalSpacePosition < 0.0f)
                {
                    // Same forward shift as for horizontal lines, applied to the x-axis start.
                    horizontalSpacePosition += (float) Math.Ceiling(-horizontalSpacePosition / horizontalSpaceBetween) * horizontalSpaceBetween;
                }
                // Steps right to the first column at or past the clip's left edge, so only visible
                // vertical lines are drawn.
                for (;horizontalSpacePosition < clipRectangle.Left; horizontalSpacePosition += horizontalSpaceBetween);

                while (horizontalSpacePosition < clipRectangle.Right)
                {
                    float position = horizontalSpacePosition;

                    graphics.DrawLine(verticalPen, position, clipRectangle.Top, position, clipRectangle.Bottom);
                    if (fStationery.VerticalLineStyle == StationeryLineStyle.Double)
                    {
                        position += verticalLineWidth * 4;
                        graphics.DrawLine(verticalPen, position, clipRectangle.Top, position, clipRectangle.Bottom);
                    }

                    horizontalSpacePosition += horizontalSpaceBetween;
                }
            }
            
            if (fStationery.LeftMarginLineStyle != StationeryLineStyle.None)
            {
                float leftMarginWidth = 26.0f;
                Pen leftMarginPen = new Pen(fStationery.LeftMarginLineColor, leftMarginWidth);
                
                SetPenStyle(leftMarginPen, fStationery.LeftMarginLineStyle);

                // Margin lines sit at a fixed x taken straight from the stationery, with no
                // stepping or clamping; they are drawn even when that x is outside the clip
                // horizontally.
                float left = fStationery.LeftMarginLineSpacing;

                graphics.DrawLine(leftMarginPen, left, clipRectangle.Top, left, clipRectangle.Bottom);
                if (fStationery.LeftMarginLineStyle == StationeryLineStyle.Double)
                {
                    // The second line of a Double margin is placed 104 units to the right of the
                    // first.
                    left += leftMarginWidth * 4;
                    graphics.DrawLine(leftMarginPen, left, clipRectangle.Top, left, clipRectangle.Bottom);
                }
            }

            if (fStationery.RightMarginLineStyle != StationeryLineStyle.None)
            {
                float rightMarginWidth = 26.0f;
                Pen rightMarginPen = new Pen(fStationery.RightMarginLineColor, rightMarginWidth);

                SetPenStyle(rightMarginPen, fStationery.RightMarginLineStyle);

                
                float right = fStationery.RightMarginLineSpacing;

                graphics.DrawLine(rightMarginPen, right, clipRectangle.Top, right, clipRectangle.Bottom);
                if (fStationery.RightMarginLineStyle == StationeryLineStyle.Double)
                {
                    // As for the left margin, the Double partner goes to the right (increasing x),
                    // not toward the page edge.
                    right += rightMarginWidth * 4;
                    graphics.DrawLine(rightMarginPen, right, clipRectangle.Top, right, clipRectangle.Bottom);
                }
            }
        }

        private void DrawTitle(Graphics graphics, Rectangle clipRectangle, Size extent) 
        {
            // A zero-width or zero-height title rectangle, or the None style, suppresses the whole
            // title, including its text and date.
            if (fStationery.TitleRectangleStyle != StationeryRectangleStyle.None && fStationery.TitleRectangle.Height != 0 && fStationery.TitleRectangle.Width != 0)
            {
                GraphicsPath graphicsPath = new GraphicsPath();
                // Corner arcs use a 500-unit diameter, so each corner has a 250-unit radius.
                int roundDiameter = 500;
                Rectangle arcRect = new Rectangle(fStationery.TitleRectangle.Location, new Size(roundDiameter, roundDiameter));
                switch (fStationery.TitleRectangleStyle)
                {
                    case StationeryRectangleStyle.SolidSquare:
                    case StationeryRectangleStyle.OutlineSquare:
                        graphicsPath.AddRectangle(fStationery.TitleRectangle);
                        break;
                    case StationeryRectangleStyle.SolidRoundRectangle:
                    case StationeryRectangleStyle.OutlineRoundRectangle:
                    case StationeryRectangleStyle.SolidRoundRectangleDottedBaseline:
                        // The four quarter arcs are added clockwise: top-left (180°), top-right
                        // (270°), bottom-right (0°) and bottom-left (90°). arcRect slides to each
                        // corner of TitleRectangle, and GraphicsPath joins the arcs with straight
                        // edges.
                        graphicsPath.AddArc(arcRect, 180, 90);
                        arcRect.X = fStationery.TitleRectangle.Right - roundDiameter;
                        graphicsPath.AddArc(arcRect, 270, 90);
                        arcRect.Y = fStationery.TitleRectangle.Bottom - roundDiameter;
                        graphicsPath.AddArc(arcRect, 0, 90);
                        arcRect.X = fStationery.TitleRectangle.Left;
                        graphicsPath.AddArc(arcRect, 90, 90);
                        break;
                }
                // Closing the figure joins the last arc back to the first. For a style with no
                // case above, the path stays empty and nothing is filled or outlined.
                graphicsPath.CloseFigure();

                // Only the Solid styles are filled; the Outline styles get just the border drawn
                // below.
                if (fStationery.TitleRectangleStyle == StationeryRectangleStyle.SolidRoundRectangle ||
                    fStationery.TitleRectangleStyle == StationeryRectangleStyle.SolidRoundRectangleDottedBaseline ||
                    fStationery.TitleRectangleStyle == StationeryRectangleStyle.SolidSquare)
                {
                    // first, fill the background with the solid rectangle
                    SolidBrush fillBrush = new SolidBrush(fStationery.TitleBackgroundColor);
                    graphics.FillPath(fillBrush, graphicsPath);
                }
                
                float titleWidth = 26.0f;
                Pen titlePen = new Pen(fStationery.TitleForegroundColor, titleWidth);
    
                graphics.DrawPath(titlePen, graphicsPath);

                int baselineSpaceAfter = fStationery.TitleBaselineSpaceAfter;

                int textContainerInset = 275;
                // The text band is the bottom baselineSpaceAfter units of the title box, inset 275
                // on each side. For example, a box at (0, 0) sized 10000 × 2000 with
                // baselineSpaceAfter 800 gives a band at (275, 1200) sized 9450 × 800.
                Rectangle title = new Rectangle(fStationery.TitleRectangle.Left + textContainerInset, fStationery.TitleRectangle.Bottom - baselineSpaceAfter, fStationery.TitleRectangle.Width - textContainerInset * 2, baselineSpaceAfter);
                
                if (fStationery.TitleRectangleStyle == StationeryRectangleStyle.SolidRoundRectangleDottedBaseline)
                {
                    // The dotted baseline reuses the 26-unit title pen after the outline is drawn,
                    // so changing its dash style here does not affect the border.
                    titlePen.DashStyle = DashStyle.Custom;
                    titlePen.DashPattern = new float[] {3,3};
                    graphics.DrawLine(titlePen, title.Left, title.Top, title.Right, title.Top);
                }

                SolidBrush brush = new SolidBrush(fStationery.TitleForegroundColor);
                string titleText = fStationery.TitleText;
                // An empty title falls back to the localized default title string.
                if (titleText.Length == 0)
                {
                    titleText = Strings.Load("NoteTitle");
                }

                // The scale factor is document units per device pixel, taking 2540 units per inch;
                // 26.458334 is that factor at 96 dpi. At 96 dpi the font size works out to about
                // 264.6.
                float emFontHeight = 10.0f * ( (graphics.DpiY == 0) ? 26.458334f : 2540f / graphics.DpiY );
                FontStyle fontStyle = Format.GetSafeFontStyle(new FontFamily("Arial"), FontStyle.Regular);
                Font font;
                try
                {
                    font = new Font("Arial", emFontHeight, fontStyle);
                }
                catch (Exception)
                {
                    font = new Font("Arial", emFontHeight, fontStyle);
                }
                StringFormat stringFormat = new StringFormat();
                stringFormat.Alignment = StringAlignment.Near;
                // Near alignment with vertical centring puts the title at the left of the band,
                // centred on the band's height.
                stringFormat.LineAlignment = StringAlignment.Center;
                
                graphics.DrawString(titleText, font, brush, title, stringFormat);

                if (fStationery.TitleDateStyle == StationeryDateStyle.Short && fDate != DateTime.MinValue)
                {
                    // The date reuses the same band and font but is right-aligned, so the title
                    // and date share one line at opposite ends.
                    stringFormat.Alignment = StringAlignment.Far;
                    String dateText = fDate.ToShortDateString();
                    graphics.DrawString(dateText, font, brush, title, stringFormat);
                }
            }
        }

        /// <summary>
        /// Custom dash lengths are multiples of the pen width, so {3,3} on a 26-unit pen gives
        /// 78-unit dashes and gaps.
        /// </summary>
        private static void SetPenStyle(Pen pen, StationeryLineStyle lineStyle)
        {
            switch (lineStyle)
            {
                // None leaves the pen unchanged; callers skip drawing for None anyway.
                case StationeryLineStyle.None:
                    break;
                case StationeryLineStyle.Solid:
                // Double is drawn as two solid strokes; the second stroke comes from the callers,
                // not from the pen.
                case StationeryLineStyle.Double:
	                pen.DashStyle = DashStyle.Solid;
	                break;
                case StationeryLineStyle.Dot:
	                pen.DashStyle = DashStyle.Custom;
	                pen.DashPattern = new float[] {3,3};
	                break;
                case StationeryLineStyle.Dash:
	                pen.DashStyle = DashStyle.Custom;
	                pen.DashPattern = new float[] {18,6};
	                break;
                case StationeryLineStyle.DashDot:
	                pen.DashStyle = DashStyle.Custom;
	                pen.DashPattern = new float[] {9,6,3,6};
	                break;
                case StationeryLineStyle.DashDotDot:
	                pen.DashStyle = DashStyle.Custom;
	                pen.DashPattern = new float[] {9,3,3,3,3,3};
	                break;
            }
        }
    }
}
