/*
 * Draws a lasso selection trail live on a window while a stylus moves. As a synchronous
 * RealTimeStylus plug-in it takes StylusDown and Packets data and turns the sampled positions into
 * evenly spaced bubbles in the system highlight color. It then XOR-draws a dashed closing line
 * from the newest bubble back to the first. The bubble list and last-sample cursor are shared
 * between the stylus thread and callers of Refresh, ReleaseCachedData and the properties, and are
 * guarded by fMutex; the closing-line index is guarded by fLineMutex, which is always taken after
 * fMutex where both are held. StylusUp clears all state, so each stroke starts a new lasso.
 */
namespace Garviria.Ink
{
    using System;
    using System.Collections;
    using System.Drawing;
    using System.Windows.Forms;
    using Microsoft.StylusInput;
    using Microsoft.StylusInput.PluginData;
    using System.Threading;
    using Garviria.Common;

    public sealed class LassoRenderer : Microsoft.StylusInput.IStylusSyncPlugin
    {
        /// <summary>
        /// Radius in pixels of each bubble drawn by AddPacketData; Refresh hard-codes the same
        /// 2-pixel radius as a 4 by 4 rectangle.
        /// </summary>
        private const int LASSO_BUBBLE_RADIUS = 2;

        // Window handle
        private IntPtr fHandle;

        // Indicates whether drawing is allowed
        private bool fEnabled = false;

        // Index of the last drawn line in drawing
        private bool fDrawLine = true;
        /// <summary>
        /// Index into fPoints of the bubble that the closing line on screen starts from; Refresh
        /// and AddPacketData treat 0 as no line to erase, and since lines are XOR-drawn the old one
        /// must be drawn again to remove it before the index changes.
        /// </summary>
        private int fLastDrawnLineIndex = 0;

        // List of points in drawing
        private ArrayList fPoints = new ArrayList();

        // Cache the previous point
        private Point fLastPoint = new Point(0, 0);

        // Vars to handle multi-threaded access to the line drawing points and functions
        private Mutex fMutex = new Mutex();
        /// <summary>
        /// fMutex guards fPoints, fLastPoint and writes to fEnabled; fLineMutex guards
        /// fLastDrawnLineIndex and writes to fDrawLine; code holding both takes fMutex first, so
        /// the two locks cannot deadlock against each other.
        /// </summary>
        private Mutex fLineMutex = new Mutex();


        /// <summary>Constructor.</summary>
        public LassoRenderer(Control control)
        {
            // The handle is read once here, so all later drawing targets this handle even if the
            // control later recreates its own.
            fHandle = control.Handle;
        }

        /// <summary>Constructor.</summary>
        public LassoRenderer(System.IntPtr handle)
        {
            fHandle = handle;
        }

        /// <summary>
        /// Indicate whether the lasso should render when the stylus moves.
        /// </summary>
        /// <remarks>Internal state is retained even when rendering is disabled.</remarks>
		public bool Enabled
		{
			get
			{
				return fEnabled;
			}
			set
			{
            		// AddPacketData checks this flag before taking fMutex, so disabling waits for
            		// a batch already in progress but does not interrupt it.
            		fMutex.WaitOne();
					fEnabled = value;
            		fMutex.ReleaseMutex();
				
			}
		}

        /// <summary>
        /// Indicate whether drawing the line component of the lasso.
        /// </summary>
        public bool DrawLine
        {
            get
            {
                return fDrawLine;
            }
            set
            {
                fLineMutex.WaitOne();
                fDrawLine = value;
                // Resetting the index makes the next AddPacketData or Refresh draw a fresh closing
                // line without first XOR-erasing any line currently shown.
                fLastDrawnLineIndex = 0;
                fLineMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Release any state information we are caching.
        /// </summary>
        public void ReleaseCachedData()
        {
            // Clears the points, the (0,0) sentinel and the line index in the same order as
            // StylusUp; nothing already drawn on screen is erased.
            fMutex.WaitOne();
            fPoints.Clear();
            fLastPoint = new Point(0, 0);
            fLineMutex.WaitOne();
            fLastDrawnLineIndex = 0;
            fLineMutex.ReleaseMutex();
            fMutex.ReleaseMutex();
        }

        /// <summary>
        /// Redraw the lasso in the current state.
        /// </summary>
        public void Refresh()
        {
            fMutex.WaitOne();
            using (Graphics g = Graphics.FromHwnd(fHandle))
            {
                foreach (Point point in fPoints)
                {
                    Rectangle rect = new Rectangle((point.X - 2), (point.Y - 2), 4, 4);
                    g.FillEllipse(new SolidBrush(Color.FromKnownColor(KnownColor.Highlight)), rect);
                }

                fLineMutex.WaitOne();
                // Draws the closing line only when none is recorded, so repeated Refresh calls do
                // not XOR the same line again and erase it; the stored index lets AddPacketData
                // erase this line later.
                if (fLastDrawnLineIndex == 0 && fPoints.Count > 0 && fDrawLine)
                {
                    DrawLassoLine(g, (Point)fPoints[fPoints.Count - 1], (Point)fPoints[0]);
                    fLastDrawnLineIndex = fPoints.Count - 1;
                }
            }
            fLineMutex.ReleaseMutex();
            fMutex.ReleaseMutex();
        }

        /// <summary>
        /// Declare our interest to receive real-time plug-in events.
        /// </summary>
        DataInterestMask IStylusSyncPlugin.DataInterest
        {
            get
            {
                // Only these three notifications carry data into the plug-in; the other handlers
                // below are empty interface members.
                return DataInterestMask.StylusDown | DataInterestMask.Packets | DataInterestMask.StylusUp;
            }
        }

        /// <summary>
        /// Handler for the StylusDown event.
        /// </summary>
        void IStylusSyncPlugin.StylusDown(RealTimeStylus sender, StylusDownData data)
        {
            // When enabled, the first sample after StylusUp or ReleaseCachedData finds fLastPoint
            // at (0,0) and yields exactly one bubble at the pen position.
            AddPacketData(data.GetData(), data.PacketPropertyCount);
        }

        /// <summary>
        /// Handler for the Packets event.
        /// </summary>
        void IStylusSyncPlugin.Packets(RealTimeStylus sender, PacketsData data)
        {
            AddPacketData(data.GetData(), data.PacketPropertyCount);
        }

        /// <summary>
        /// Handler for the StylusUp event.
        /// </summary>
        void IStylusSyncPlugin.StylusUp(RealTimeStylus sender, StylusUpData data)
        {
            // Ends the stroke by discarding the points and resetting the sentinel and line index;
            // the bubbles and line stay on screen.
            fMutex.WaitOne();
            fPoints.Clear();
            fLastPoint = new Point(0, 0);
            fLineMutex.WaitOne();
            fLastDrawnLineIndex = 0;
            fLineMutex.ReleaseMutex();
            fMutex.ReleaseMutex();
        }

        void IStylusSyncPlugin.StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data)
        {
        }

        void IStylusSyncPlugin.TabletRemoved(RealTimeStylus sender, TabletRemovedData data)
        {
        }

        void IStylusSyncPlugin.CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data)
        {
        }

        void IStylusSyncPlugin.RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data)
        {
        }

        void IStylusSyncPlugin.StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data)
        {
        }

        void IStylusSyncPlugin.StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data)
        {
        }

        void IStylusSyncPlugin.StylusInRange(RealTimeStylus sender, StylusInRangeData data)
        {
        }

        void IStylusSyncPlugin.RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data)
        {
        }

        void IStylusSyncPlugin.SystemGesture(RealTimeStylus sender, SystemGestureData data)
        {
        }

        void IStylusSyncPlugin.TabletAdded(RealTimeStylus sender, TabletAddedData data)
        {
        }

        void IStylusSyncPlugin.Error(RealTimeStylus sender, ErrorData data)
        {
        }

        void IStylusSyncPlugin.InAirPackets(RealTimeStylus sender, InAirPacketsData data)
        {
        }

        /// <summary>
        /// Handler for real-time packet data events.
        /// </summary>
        private void AddPacketData(int[] packetData, int propertyCount)
        {
            if (Enabled)
            {
                fMutex.WaitOne();

                // One Graphics serves both the HIMETRIC-to-pixel maps and the painting, so the
                // conversion uses this window's DPI and page scale.
                using (Graphics g = Graphics.FromHwnd(fHandle))
                {
                    PixelMapX mapX = new PixelMapX(g);
                    PixelMapY mapY = new PixelMapY(g);

                    // Bubble spacing is 6 pixels expressed in HIMETRIC; at 96 DPI and page scale 1
                    // that is round(6 / 96 * 2540) = 159 units.
                    int pointBubbleSize = mapX.P2H(6);	//Points are of size 6 here
                    // Each packet holds propertyCount values, and the first two are read as X and
                    // Y in HIMETRIC, since they are converted with H2P below.
                    for (int index = 0; index < packetData.Length; index = index + propertyCount)
                    {
                        Point currentPoint = new Point(packetData[index], packetData[index + 1]);
                        // (0,0) marks an empty trail: the cursor is placed one spacing to the
                        // left, so the first sample produces exactly one bubble at itself; a real
                        // sample at (0,0) is handled the same way.
                        if (fLastPoint.X == 0 && fLastPoint.Y == 0)
                        {
                            fLastPoint = new Point(currentPoint.X - pointBubbleSize, currentPoint.Y);
                        }

                        int deltaX = currentPoint.X - fLastPoint.X;
						int deltaY = currentPoint.Y - fLastPoint.Y;
						// steps is the truncated straight-line distance in HIMETRIC; with 159
						// spacing, from (0,0) to (400,300) it is 500.
						int steps = (int)Math.Sqrt((double)Math.Abs(deltaX) * Math.Abs(deltaX) + (double)Math.Abs(deltaY) * Math.Abs(deltaY));
                        if ( steps >= pointBubbleSize ) {
                            // Per-bubble increment along the direction of travel; in the example
                            // incX = (int)(159 * 400 / 500) = 127 and incY = (int)95.4 = 95.
                            int incX = (int) ((double)pointBubbleSize * deltaX / steps);
                            int incY = (int) ((double)pointBubbleSize * deltaY / steps);
                            // Emits one bubble per full spacing: 500, 341 and 182 give three
                            // bubbles and the leftover 23 carries into the next sample, because
                            // fLastPoint advances by the increments rather than jumping to the
                            // sample.
                            for (; steps >= pointBubbleSize ; steps -= pointBubbleSize) {
                                Point newPoint = new Point(fLastPoint.X + incX, fLastPoint.Y + incY);
                                
                                // Draw a point on the screen
                                newPoint = new Point(mapX.H2P(newPoint.X), mapY.H2P(newPoint.Y));
                                // fPoints stores pixel coordinates, which Refresh and
                                // DrawLassoLine use directly.
                                fPoints.Add(newPoint);
                                Rectangle rect = new Rectangle((newPoint.X - LASSO_BUBBLE_RADIUS), (newPoint.Y - LASSO_BUBBLE_RADIUS),
                                    (LASSO_BUBBLE_RADIUS * 2), (LASSO_BUBBLE_RADIUS * 2));
                                g.FillEllipse(new SolidBrush(Color.FromKnownColor(KnownColor.Highlight)), rect);
                                fLastPoint.X = fLastPoint.X + incX;
                                fLastPoint.Y = fLastPoint.Y + incY;
                            }
                        }
                    }
                    fLineMutex.WaitOne();
                    // Redraws the closing line only when bubbles were added since it was last
                    // drawn and DrawLine is on.
                    if (fPoints.Count > 0 && fPoints.Count != fLastDrawnLineIndex + 1 && DrawLine)
                    {
                        // We already drew the end/beginning line, so erase that
                        if ( fLastDrawnLineIndex > 0 ) {
                            // Drawing the previous closing line a second time with XOR restores
                            // the pixels under it, so it disappears before the new line is drawn.
                            DrawLassoLine(g, (Point)fPoints[fLastDrawnLineIndex], (Point)fPoints[0]);
                        }
                        DrawLassoLine(g, (Point)fPoints[fPoints.Count - 1], (Point)fPoints[0]);
                        fLastDrawnLineIndex = fPoints.Count - 1;
                    }
                    fLineMutex.ReleaseMutex();
                }
                fMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// Draw a rubberband XOR line from a starting point to an ending point.
        /// Use Bresenham's algorithm to draw individual pixel points.
        /// </summary>
        /// 
        /// <param name="graphics">The graphics context with DC (device context).</param>
        /// <param name="start">The point to start drawing.</param>
        /// <param name="end">The point to stop drawing.</param>
        private void DrawLassoLine(Graphics graphics, Point start, Point end)
        {
            // While the HDC is held the Graphics must not be used for drawing; it is released at
            // the end of the method.
            IntPtr hdc = graphics.GetHdc();

            // Compute differentials
            int deltaX = Math.Abs(end.X - start.X);
            int deltaY = Math.Abs(end.Y - start.Y);

            // Beginning points
            int x = start.X;
            int y = start.Y;

            // Direction to step (based on beginning and ending)
            int stepX = (start.X > end.X) ? -1 : 1;
            int stepY = (start.Y > end.Y) ? -1 : 1;

            // XOR draw mode using solid white painting (0xFF)
            int paintColor = ColorTranslator.ToWin32(Color.White);

            // Dash pattern: count climbs to 3 and then toggles paintIt, so the first 3 pixels are
            // painted, then runs of 4 skipped and 4 painted alternate along the line.
            int modulus = 3;
            int count = 0;
            Boolean paintIt = true;

            // Driver loop
            if (deltaX >= deltaY)
            {
                int half = deltaY / 2;
                int halfMinusX = half - (deltaX / 2);
                int i = half - deltaX;

                // Runs deltaX + 1 times, so both endpoints are visited; y advances only when the
                // error term i is positive, with halfMinusX added after a diagonal step and half
                // after a straight one.
                for (; deltaX >= 0; deltaX--)
                {
                    if (count == modulus)
                    {
                        paintIt = !paintIt;
                        count = -1;
                    }
                    if (paintIt)
                    {
                        // Each pixel is read, XORed with white and written back, so drawing the
                        // same line twice leaves the screen as it was.
                        int pixel = Win32.GetPixel(hdc, x, y);
                        pixel = pixel ^ paintColor;
                        Win32.SetPixel(hdc, x, y, pixel);
                    }

                    if (i > 0)
                    {
                        x += stepX;
                        y += stepY;
                        i += halfMinusX;
                    }
                    else
                    {
                        x += stepX;
                        i += half;
                    }

                    count++;
                }
            }
            else
            {
                int half = deltaX / 2;
                int halfMinusY = half - (deltaY / 2);
                int i = half - deltaY;

                // Same walk with y as the major axis, used when the line is steeper than 45
                // degrees.
                for (; deltaY >= 0; deltaY--)
                {
                    if (count == modulus)
                    {
                        paintIt = !paintIt;
                        count = -1;
                    }
                    if (paintIt)
                    {
                        int pixel = Win32.GetPixel(hdc, x, y);
                        pixel = pixel ^ paintColor;
                        Win32.SetPixel(hdc, x, y, pixel);
                    }

                    if (i > 0)
                    {
                        x += stepX;
                        y += stepY;
                        i += halfMinusY;
                    }
                    else
                    {
                        y += stepY;
                        i += half;
                    }

                    count++;
                }
            }

            graphics.ReleaseHdc(hdc);
        }
    }
}
