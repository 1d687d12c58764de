// Stand-in for Microsoft.Ink (Tablet PC SDK): the Renderer, which draws strokes with System.Drawing
// under its view and object transforms (ink space is HIMETRIC, 0.01 mm, mapped to the device's
// pixels by its DPI).
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Microsoft.Ink
{
    public class Renderer
    {
        private Matrix view = new Matrix();
        private Matrix objectTransform = new Matrix();

        public void GetViewTransform(ref Matrix viewTransform)
        {
            viewTransform = view.Clone();
        }

        public void SetViewTransform(Matrix viewTransform)
        {
            view = viewTransform == null ? new Matrix() : viewTransform.Clone();
        }

        public void GetObjectTransform(ref Matrix objectTransform)
        {
            objectTransform = this.objectTransform.Clone();
        }

        public void SetObjectTransform(Matrix objectTransform)
        {
            this.objectTransform = objectTransform == null ? new Matrix() : objectTransform.Clone();
        }

        /// <summary>Translates the view after its current transform (ink space).</summary>
        public void Move(float offsetX, float offsetY)
        {
            view.Translate(offsetX, offsetY, MatrixOrder.Append);
        }

        /// <summary>Scales the view after its current transform.</summary>
        public void Scale(float scaleX, float scaleY)
        {
            view.Scale(scaleX, scaleY, MatrixOrder.Append);
        }

        public void Scale(float scaleX, float scaleY, bool applyOnPenWidth)
        {
            Scale(scaleX, scaleY);
        }

        public void Rotate(float degrees)
        {
            view.Rotate(degrees, MatrixOrder.Append);
        }

        public void Rotate(float degrees, Point point)
        {
            view.RotateAt(degrees, point, MatrixOrder.Append);
        }

        /// <summary>
        /// Ink space to pixels: the object transform, then the view, then HIMETRIC to pixels.
        /// </summary>
        private Matrix ToPixels(float dpiX, float dpiY)
        {
            Matrix m = objectTransform.Clone();
            m.Multiply(view, MatrixOrder.Append);
            m.Scale(dpiX / 2540f, dpiY / 2540f, MatrixOrder.Append);
            return m;
        }

        private static void Dpi(IntPtr hdc, out float dpiX, out float dpiY)
        {
            using (Graphics g = Graphics.FromHdc(hdc))
            {
                dpiX = g.DpiX;
                dpiY = g.DpiY;
            }
        }

        public void InkSpaceToPixel(Graphics g, ref Point pt)
        {
            Point[] a = { pt };
            InkSpaceToPixel(g, ref a);
            pt = a[0];
        }

        public void InkSpaceToPixel(Graphics g, ref Point[] pts)
        {
            Convert(ToPixels(g.DpiX, g.DpiY), pts, false);
        }

        public void InkSpaceToPixel(IntPtr hdc, ref Point pt)
        {
            Point[] a = { pt };
            InkSpaceToPixel(hdc, ref a);
            pt = a[0];
        }

        public void InkSpaceToPixel(IntPtr hdc, ref Point[] pts)
        {
            float x, y;
            Dpi(hdc, out x, out y);
            Convert(ToPixels(x, y), pts, false);
        }

        public void PixelToInkSpace(Graphics g, ref Point pt)
        {
            Point[] a = { pt };
            PixelToInkSpace(g, ref a);
            pt = a[0];
        }

        public void PixelToInkSpace(Graphics g, ref Point[] pts)
        {
            Convert(ToPixels(g.DpiX, g.DpiY), pts, true);
        }

        public void PixelToInkSpace(IntPtr hdc, ref Point pt)
        {
            Point[] a = { pt };
            PixelToInkSpace(hdc, ref a);
            pt = a[0];
        }

        public void PixelToInkSpace(IntPtr hdc, ref Point[] pts)
        {
            float x, y;
            Dpi(hdc, out x, out y);
            Convert(ToPixels(x, y), pts, true);
        }

        private static void Convert(Matrix m, Point[] pts, bool inverse)
        {
            using (m)
            {
                if (inverse)
                {
                    if (!m.IsInvertible)
                        return;
                    m.Invert();
                }
                PointF[] f = new PointF[pts.Length];
                for (int i = 0; i < pts.Length; i++)
                    f[i] = pts[i];
                m.TransformPoints(f);
                for (int i = 0; i < pts.Length; i++)
                    pts[i] = Point.Round(f[i]);
            }
        }

        public Rectangle Measure(Strokes strokes)
        {
            Rectangle box = strokes.GetBoundingBox();
            Point[] corners = { box.Location, new Point(box.Right, box.Bottom) };
            using (Matrix m = objectTransform.Clone())
            {
                m.Multiply(view, MatrixOrder.Append);
                PointF[] f = { corners[0], corners[1] };
                m.TransformPoints(f);
                return Rectangle.FromLTRB((int)Math.Min(f[0].X, f[1].X), (int)Math.Min(f[0].Y, f[1].Y), (int)Math.Max(f[0].X, f[1].X), (int)Math.Max(f[0].Y, f[1].Y));
            }
        }

        public void Draw(Graphics g, Strokes strokes)
        {
            foreach (Stroke s in strokes)
                Draw(g, s, s.DrawingAttributes);
        }

        public void Draw(Graphics g, Stroke stroke)
        {
            Draw(g, stroke, stroke.DrawingAttributes);
        }

        /// <summary>
        /// Draws on the graphics' device: its own world transform is not applied.
        /// </summary>
        public void Draw(Graphics g, Stroke stroke, DrawingAttributes da)
        {
            if (stroke.Deleted)
                return;
            GraphicsState state = g.Save();
            try
            {
                g.ResetTransform();
                g.PageUnit = GraphicsUnit.Pixel;
                using (Matrix m = ToPixels(g.DpiX, g.DpiY))
                    Paint(g, m, stroke, da);
            }
            finally
            {
                g.Restore(state);
            }
        }

        public void Draw(IntPtr hdc, Strokes strokes)
        {
            foreach (Stroke s in strokes)
                Draw(hdc, s, s.DrawingAttributes);
        }

        public void Draw(IntPtr hdc, Stroke stroke)
        {
            Draw(hdc, stroke, stroke.DrawingAttributes);
        }

        public void Draw(IntPtr hdc, Stroke stroke, DrawingAttributes da)
        {
            using (Graphics g = Graphics.FromHdc(hdc))
                Draw(g, stroke, da);
        }

        public void Draw(Bitmap bitmap, Strokes strokes)
        {
            using (Graphics g = Graphics.FromImage(bitmap))
                Draw(g, strokes);
        }

        internal static void Paint(Graphics g, Matrix toPixels, Stroke stroke, DrawingAttributes da)
        {
            Point[] ink = stroke.GetPoints();
            if (ink.Length == 0)
                return;
            PointF[] pts = new PointF[ink.Length];
            for (int i = 0; i < ink.Length; i++)
                pts[i] = ink[i];
            toPixels.TransformPoints(pts);
            float[] e = toPixels.Elements;
            float scale = (float)Math.Sqrt(Math.Abs(e[0] * e[3] - e[1] * e[2]));
            float size = da.PenTip == PenTip.Ball ? da.Width : Math.Max(da.Width, da.Height);
            float width = Math.Max(1f, size * scale);
            int alpha = 255 - da.Transparency;
            if (da.RasterOperation == RasterOperation.MaskPen)
                alpha = Math.Min(alpha, 110);
            Color color = Color.FromArgb(alpha, da.Color);
            SmoothingMode old = g.SmoothingMode;
            g.SmoothingMode = da.AntiAliased ? SmoothingMode.AntiAlias : SmoothingMode.None;
            if (pts.Length == 1)
            {
                using (SolidBrush b = new SolidBrush(color))
                {
                    if (da.PenTip == PenTip.Ball)
                        g.FillEllipse(b, pts[0].X - width / 2, pts[0].Y - width / 2, width, width);
                    else
                        g.FillRectangle(b, pts[0].X - width / 2, pts[0].Y - width / 2, width, width);
                }
            }
            else
            {
                using (Pen pen = new Pen(color, width))
                {
                    if (da.PenTip == PenTip.Ball)
                    {
                        pen.StartCap = pen.EndCap = LineCap.Round;
                        pen.LineJoin = LineJoin.Round;
                    }
                    else
                    {
                        pen.StartCap = pen.EndCap = LineCap.Square;
                        pen.LineJoin = LineJoin.Miter;
                    }
                    if (da.FitToCurve && pts.Length > 2)
                        g.DrawCurve(pen, pts);
                    else
                        g.DrawLines(pen, pts);
                }
            }
            g.SmoothingMode = old;
        }
    }
}
