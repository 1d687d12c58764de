// Stand-in for Microsoft.Ink (Tablet PC SDK): Ink, Strokes, Stroke, DrawingAttributes and extended
// properties. Strokes are point lists in ink space (HIMETRIC, 0.01 mm); the ink saves itself in a
// binary format of this stand-in's own (and its Base64 form), which copy/paste and undo rely on.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Microsoft.StylusInput;

namespace Microsoft.Ink
{
    public class ExtendedProperty
    {
        private Guid id;
        private object data;

        internal ExtendedProperty(Guid id, object data)
        {
            this.id = id;
            this.data = data;
        }

        public Guid Id { get { return id; } }

        public object Data
        {
            get { return data; }
            set { data = value; }
        }
    }

    public class ExtendedProperties : IEnumerable
    {
        private List<ExtendedProperty> list = new List<ExtendedProperty>();

        public int Count { get { return list.Count; } }

        public ExtendedProperty this[int index] { get { return list[index]; } }

        public ExtendedProperty this[Guid id]
        {
            get
            {
                foreach (ExtendedProperty p in list)
                    if (p.Id == id)
                        return p;
                throw new ArgumentException("No extended property " + id);
            }
        }

        public ExtendedProperty Add(Guid id, object data)
        {
            if (data is Enum)
                data = Convert.ToInt32(data);
            foreach (ExtendedProperty p in list)
                if (p.Id == id)
                {
                    p.Data = data;
                    return p;
                }
            ExtendedProperty property = new ExtendedProperty(id, data);
            list.Add(property);
            return property;
        }

        public bool DoesPropertyExist(Guid id)
        {
            foreach (ExtendedProperty p in list)
                if (p.Id == id)
                    return true;
            return false;
        }

        public void Remove(Guid id)
        {
            list.RemoveAll(delegate(ExtendedProperty p) { return p.Id == id; });
        }

        public void Remove(ExtendedProperty property)
        {
            list.Remove(property);
        }

        public void Clear()
        {
            list.Clear();
        }

        public IEnumerator GetEnumerator()
        {
            return list.GetEnumerator();
        }

        internal void CopyTo(ExtendedProperties other)
        {
            foreach (ExtendedProperty p in list)
                other.Add(p.Id, p.Data is ICloneable ? ((ICloneable)p.Data).Clone() : p.Data);
        }

        internal void Write(BinaryWriter w)
        {
            w.Write(list.Count);
            foreach (ExtendedProperty p in list)
            {
                w.Write(p.Id.ToByteArray());
                object d = p.Data;
                if (d is int) { w.Write((byte)1); w.Write((int)d); }
                else if (d is string) { w.Write((byte)2); w.Write((string)d); }
                else if (d is byte[]) { w.Write((byte)3); w.Write(((byte[])d).Length); w.Write((byte[])d); }
                else if (d is bool) { w.Write((byte)4); w.Write((bool)d); }
                else if (d is long) { w.Write((byte)5); w.Write((long)d); }
                else if (d is double) { w.Write((byte)6); w.Write((double)d); }
                else if (d is float) { w.Write((byte)7); w.Write((float)d); }
                else if (d is short) { w.Write((byte)8); w.Write((short)d); }
                else if (d is int[]) { w.Write((byte)9); int[] a = (int[])d; w.Write(a.Length); foreach (int i in a) w.Write(i); }
                else if (d is uint) { w.Write((byte)10); w.Write((uint)d); }
                else if (d is char[]) { w.Write((byte)11); w.Write(new string((char[])d)); }
                else throw new ArgumentException("Extended property data of type " + (d == null ? "null" : d.GetType().Name) + " can't be saved.");
            }
        }

        internal void Read(BinaryReader r)
        {
            int n = r.ReadInt32();
            for (int k = 0; k < n; k++)
            {
                Guid id = new Guid(r.ReadBytes(16));
                object d;
                switch (r.ReadByte())
                {
                    case 1: d = r.ReadInt32(); break;
                    case 2: d = r.ReadString(); break;
                    case 3: d = r.ReadBytes(r.ReadInt32()); break;
                    case 4: d = r.ReadBoolean(); break;
                    case 5: d = r.ReadInt64(); break;
                    case 6: d = r.ReadDouble(); break;
                    case 7: d = r.ReadSingle(); break;
                    case 8: d = r.ReadInt16(); break;
                    case 9: { int[] a = new int[r.ReadInt32()]; for (int i = 0; i < a.Length; i++) a[i] = r.ReadInt32(); d = a; break; }
                    case 10: d = r.ReadUInt32(); break;
                    case 11: d = r.ReadString().ToCharArray(); break;
                    default: throw new FormatException("Bad extended property.");
                }
                list.Add(new ExtendedProperty(id, d));
            }
        }
    }

    public class DrawingAttributes : ICloneable
    {
        private Color color = Color.Black;
        private float width = 53;
        private float height = 1;
        private PenTip penTip = PenTip.Ball;
        private RasterOperation rasterOperation = RasterOperation.CopyPen;
        private bool ignorePressure;
        private bool fitToCurve;
        private bool antiAliased = true;
        private byte transparency;
        private ExtendedProperties extendedProperties = new ExtendedProperties();

        public DrawingAttributes()
        {
        }

        public DrawingAttributes(Color color)
        {
            this.color = color;
        }

        public DrawingAttributes(Pen pen)
        {
            color = pen.Color;
            width = pen.Width;
        }

        public Color Color { get { return color; } set { color = value; } }
        public float Width { get { return width; } set { width = value; } }
        public float Height { get { return height; } set { height = value; } }
        public PenTip PenTip { get { return penTip; } set { penTip = value; } }
        public RasterOperation RasterOperation { get { return rasterOperation; } set { rasterOperation = value; } }
        public bool IgnorePressure { get { return ignorePressure; } set { ignorePressure = value; } }
        public bool FitToCurve { get { return fitToCurve; } set { fitToCurve = value; } }
        public bool AntiAliased { get { return antiAliased; } set { antiAliased = value; } }
        public byte Transparency { get { return transparency; } set { transparency = value; } }
        public ExtendedProperties ExtendedProperties { get { return extendedProperties; } }

        public DrawingAttributes Clone()
        {
            DrawingAttributes d = (DrawingAttributes)MemberwiseClone();
            d.extendedProperties = new ExtendedProperties();
            extendedProperties.CopyTo(d.extendedProperties);
            return d;
        }

        object ICloneable.Clone()
        {
            return Clone();
        }

        internal void Write(BinaryWriter w)
        {
            w.Write(color.ToArgb());
            w.Write(width);
            w.Write(height);
            w.Write((int)penTip);
            w.Write((int)rasterOperation);
            w.Write(ignorePressure);
            w.Write(fitToCurve);
            w.Write(antiAliased);
            w.Write(transparency);
            extendedProperties.Write(w);
        }

        internal static DrawingAttributes Read(BinaryReader r)
        {
            DrawingAttributes d = new DrawingAttributes();
            d.color = Color.FromArgb(r.ReadInt32());
            d.width = r.ReadSingle();
            d.height = r.ReadSingle();
            d.penTip = (PenTip)r.ReadInt32();
            d.rasterOperation = (RasterOperation)r.ReadInt32();
            d.ignorePressure = r.ReadBoolean();
            d.fitToCurve = r.ReadBoolean();
            d.antiAliased = r.ReadBoolean();
            d.transparency = r.ReadByte();
            d.extendedProperties.Read(r);
            return d;
        }
    }

    /// <summary>
    /// Where a stroke crosses a rectangle: floating point indexes into its points, -1 for the
    /// stroke's start or end.
    /// </summary>
    public struct StrokeIntersection
    {
        private float beginIndex;
        private float endIndex;

        public StrokeIntersection(float beginIndex, float endIndex)
        {
            this.beginIndex = beginIndex;
            this.endIndex = endIndex;
        }

        public float BeginIndex { get { return beginIndex; } set { beginIndex = value; } }
        public float EndIndex { get { return endIndex; } set { endIndex = value; } }
    }

    public enum BoundingBoxMode { Default = 0, NoCurveFit = 1, CurveFit = 2, PointsOnly = 3, Union = 4 }

    public class Stroke
    {
        internal Ink ink;
        internal int id;
        internal List<PointF> points = new List<PointF>();
        private DrawingAttributes drawingAttributes = new DrawingAttributes();
        private ExtendedProperties extendedProperties = new ExtendedProperties();
        internal bool deleted;

        internal Stroke(Ink ink, int id)
        {
            this.ink = ink;
            this.id = id;
        }

        public int Id { get { CheckDeleted(); return id; } }
        public Ink Ink { get { return ink; } }
        public bool Deleted { get { return deleted; } }
        public ExtendedProperties ExtendedProperties { get { return extendedProperties; } }
        public int PacketCount { get { return points.Count; } }

        public DrawingAttributes DrawingAttributes
        {
            get { return drawingAttributes; }
            set { drawingAttributes = value == null ? new DrawingAttributes() : value; }
        }

        private void CheckDeleted()
        {
            if (deleted)
                throw new ArgumentException("The stroke has been deleted.");
        }

        public Point[] GetPoints()
        {
            Point[] result = new Point[points.Count];
            for (int i = 0; i < result.Length; i++)
                result[i] = Point.Round(points[i]);
            return result;
        }

        public Point[] GetPoints(int index, int count)
        {
            Point[] all = GetPoints();
            Point[] result = new Point[Math.Max(0, Math.Min(count, all.Length - index))];
            Array.Copy(all, index, result, 0, result.Length);
            return result;
        }

        public void SetPoints(Point[] newPoints)
        {
            points.Clear();
            foreach (Point p in newPoints)
                points.Add(p);
        }

        public Rectangle GetBoundingBox()
        {
            return GetBoundingBox(BoundingBoxMode.Default);
        }

        /// <summary>
        /// The box of the points; the default box also holds the pen's width.
        /// </summary>
        public Rectangle GetBoundingBox(BoundingBoxMode mode)
        {
            if (points.Count == 0)
                return Rectangle.Empty;
            float minX = float.MaxValue, minY = float.MaxValue, maxX = float.MinValue, maxY = float.MinValue;
            foreach (PointF p in points)
            {
                minX = Math.Min(minX, p.X); minY = Math.Min(minY, p.Y);
                maxX = Math.Max(maxX, p.X); maxY = Math.Max(maxY, p.Y);
            }
            Rectangle box = Rectangle.FromLTRB((int)Math.Floor(minX), (int)Math.Floor(minY), (int)Math.Ceiling(maxX) + 1, (int)Math.Ceiling(maxY) + 1);
            if (mode != BoundingBoxMode.PointsOnly)
            {
                int half = (int)Math.Ceiling(Math.Max(drawingAttributes.Width, drawingAttributes.Height) / 2);
                box.Inflate(half, half);
            }
            return box;
        }

        public void Move(float offsetX, float offsetY)
        {
            for (int i = 0; i < points.Count; i++)
                points[i] = new PointF(points[i].X + offsetX, points[i].Y + offsetY);
            ink.Touch();
        }

        public void Scale(float scaleX, float scaleY)
        {
            using (Matrix m = new Matrix())
            {
                m.Scale(scaleX, scaleY);
                Transform(m);
            }
        }

        public void ScaleToRectangle(Rectangle rectangle)
        {
            Strokes.ScaleToRectangle(new Stroke[] { this }, rectangle);
        }

        public void Rotate(float degrees, Point point)
        {
            using (Matrix m = new Matrix())
            {
                m.RotateAt(degrees, point);
                Transform(m);
            }
        }

        public void Shear(float horizontalMultiplier, float verticalMultiplier)
        {
            using (Matrix m = new Matrix())
            {
                m.Shear(horizontalMultiplier, verticalMultiplier);
                Transform(m);
            }
        }

        public void Transform(Matrix inkTransform)
        {
            Transform(inkTransform, false);
        }

        /// <summary>
        /// Transforms the points; with applyOnPenWidth the pen size scales too.
        /// </summary>
        public void Transform(Matrix inkTransform, bool applyOnPenWidth)
        {
            PointF[] a = points.ToArray();
            if (a.Length > 0)
                inkTransform.TransformPoints(a);
            points = new List<PointF>(a);
            if (applyOnPenWidth)
            {
                float[] e = inkTransform.Elements;
                float scale = (float)Math.Sqrt(Math.Abs(e[0] * e[3] - e[1] * e[2]));
                drawingAttributes.Width *= scale;
                drawingAttributes.Height *= scale;
            }
            ink.Touch();
        }

        /// <summary>
        /// Splits the stroke at a floating point index: this stroke keeps the first part, the
        /// returned new stroke holds the rest.
        /// </summary>
        public Stroke Split(float findex)
        {
            int i = (int)Math.Floor(findex);
            float f = findex - i;
            if (i < 0 || i >= points.Count - 1)
                throw new ArgumentOutOfRangeException("findex");
            PointF cut = Lerp(points[i], points[i + 1], f);
            List<PointF> rest = new List<PointF>();
            rest.Add(cut);
            rest.AddRange(points.GetRange(i + 1, points.Count - i - 1));
            points.RemoveRange(i + 1, points.Count - i - 1);
            if (f > 0)
                points.Add(cut);
            Stroke second = ink.AddStroke(rest, drawingAttributes.Clone());
            extendedProperties.CopyTo(second.extendedProperties);
            return second;
        }

        private static PointF Lerp(PointF a, PointF b, float f)
        {
            return new PointF(a.X + (b.X - a.X) * f, a.Y + (b.Y - a.Y) * f);
        }

        /// <summary>
        /// The parts of the stroke inside the rectangle, as index ranges.
        /// </summary>
        public StrokeIntersection[] GetRectangleIntersections(Rectangle intersectRectangle)
        {
            List<StrokeIntersection> result = new List<StrokeIntersection>();
            RectangleF r = intersectRectangle;
            if (points.Count == 1)
            {
                if (r.Contains(points[0]))
                    result.Add(new StrokeIntersection(-1, -1));
                return result.ToArray();
            }
            // Sample each segment finely and collect the runs that lie inside.
            const int steps = 16;
            float begin = float.NaN;
            float last = 0;
            int n = points.Count - 1;
            for (int i = 0; i < n; i++)
            {
                for (int s = (i == 0 ? 0 : 1); s <= steps; s++)
                {
                    float f = i + (float)s / steps;
                    bool inside = r.Contains(Lerp(points[i], points[i + 1], (float)s / steps));
                    if (inside && float.IsNaN(begin))
                        begin = f;
                    else if (!inside && !float.IsNaN(begin))
                    {
                        result.Add(new StrokeIntersection(begin == 0 ? -1 : begin, last));
                        begin = float.NaN;
                    }
                    last = f;
                }
            }
            if (!float.IsNaN(begin))
                result.Add(new StrokeIntersection(begin == 0 ? -1 : begin, -1));
            return result.ToArray();
        }

        /// <summary>
        /// True if any point of the stroke lies within radius of the point.
        /// </summary>
        public bool HitTest(Point point, float radius)
        {
            float r = radius + Math.Max(drawingAttributes.Width, drawingAttributes.Height) / 2;
            if (points.Count == 1)
                return Distance(point, points[0]) <= r;
            for (int i = 0; i + 1 < points.Count; i++)
                if (SegmentDistance(point, points[i], points[i + 1]) <= r)
                    return true;
            return false;
        }

        internal static float Distance(PointF a, PointF b)
        {
            float dx = a.X - b.X, dy = a.Y - b.Y;
            return (float)Math.Sqrt(dx * dx + dy * dy);
        }

        internal static float SegmentDistance(PointF p, PointF a, PointF b)
        {
            float dx = b.X - a.X, dy = b.Y - a.Y;
            float len = dx * dx + dy * dy;
            if (len == 0)
                return Distance(p, a);
            float t = Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / len));
            return Distance(p, new PointF(a.X + t * dx, a.Y + t * dy));
        }

        /// <summary>
        /// The fraction of the stroke's points inside the area.
        /// </summary>
        internal float FractionInside(Predicate<PointF> inside)
        {
            if (points.Count == 0)
                return 0;
            int count = 0;
            foreach (PointF p in points)
                if (inside(p))
                    count++;
            return (float)count / points.Count;
        }

        /// <summary>
        /// The fraction of the stroke's length inside the rectangle, each segment clipped to it;
        /// a stroke of one point (or none long) by its points.
        /// </summary>
        internal float FractionInside(RectangleF r)
        {
            float total = 0, inside = 0;
            for (int i = 0; i + 1 < points.Count; i++)
            {
                PointF a = points[i], b = points[i + 1];
                float dx = b.X - a.X, dy = b.Y - a.Y, t0 = 0, t1 = 1;
                float length = Distance(a, b);
                total += length;
                // The part of a-b from t0 to t1 lies on the inner side of each of the four edges.
                if (Clip(-dx, a.X - r.Left, ref t0, ref t1) && Clip(dx, r.Right - a.X, ref t0, ref t1) &&
                    Clip(-dy, a.Y - r.Top, ref t0, ref t1) && Clip(dy, r.Bottom - a.Y, ref t0, ref t1))
                    inside += (t1 - t0) * length;
            }
            if (total == 0)
                return FractionInside(delegate(PointF p) { return r.Contains(p); });
            return inside / total;
        }

        static bool Clip(float p, float q, ref float t0, ref float t1)
        {
            if (p == 0)
                return q >= 0;
            float t = q / p;
            if (p < 0)
                t0 = Math.Max(t0, t);
            else
                t1 = Math.Min(t1, t);
            return t0 <= t1;
        }

        internal void Write(BinaryWriter w)
        {
            w.Write(id);
            drawingAttributes.Write(w);
            extendedProperties.Write(w);
            w.Write(points.Count);
            foreach (PointF p in points)
            {
                w.Write(p.X);
                w.Write(p.Y);
            }
        }

        public override string ToString()
        {
            return "";
        }
    }

    public class Strokes : IEnumerable, IDisposable
    {
        private Ink ink;
        private List<Stroke> list = new List<Stroke>();

        internal Strokes(Ink ink)
        {
            this.ink = ink;
        }

        internal Strokes(Ink ink, IEnumerable<Stroke> strokes)
        {
            this.ink = ink;
            list.AddRange(strokes);
        }

        public Ink Ink { get { return ink; } }
        public int Count { get { return list.Count; } }
        public Stroke this[int index] { get { return list[index]; } }

        /// <summary>
        /// Text recognized from the strokes: none, as no recognizer is installed.
        /// </summary>
        public RecognitionResult RecognitionResult { get { return null; } }

        private void CheckInk(Stroke stroke)
        {
            if (stroke.Ink != ink)
                throw new ArgumentException("The stroke belongs to another ink object.");
        }

        public int Add(Stroke stroke)
        {
            CheckInk(stroke);
            if (!list.Contains(stroke))
                list.Add(stroke);
            return list.IndexOf(stroke);
        }

        public void Add(Strokes strokes)
        {
            foreach (Stroke s in strokes)
                Add(s);
        }

        public void Remove(Stroke stroke)
        {
            if (!list.Remove(stroke))
                throw new ArgumentException("The stroke is not in the collection.");
        }

        public void Remove(Strokes strokes)
        {
            foreach (Stroke s in strokes)
                list.Remove(s);
        }

        public void Clear()
        {
            list.Clear();
        }

        public bool Contains(Stroke stroke)
        {
            return list.Contains(stroke);
        }

        public int IndexOf(Stroke stroke)
        {
            return list.IndexOf(stroke);
        }

        public Rectangle GetBoundingBox()
        {
            return GetBoundingBox(BoundingBoxMode.Default);
        }

        public Rectangle GetBoundingBox(BoundingBoxMode mode)
        {
            Rectangle box = Rectangle.Empty;
            foreach (Stroke s in list)
                box = box.IsEmpty ? s.GetBoundingBox(mode) : Rectangle.Union(box, s.GetBoundingBox(mode));
            return box;
        }

        public void Move(float offsetX, float offsetY)
        {
            foreach (Stroke s in list)
                s.Move(offsetX, offsetY);
        }

        public void Scale(float scaleX, float scaleY)
        {
            foreach (Stroke s in list)
                s.Scale(scaleX, scaleY);
        }

        public void Rotate(float degrees, Point point)
        {
            foreach (Stroke s in list)
                s.Rotate(degrees, point);
        }

        public void Shear(float horizontalMultiplier, float verticalMultiplier)
        {
            foreach (Stroke s in list)
                s.Shear(horizontalMultiplier, verticalMultiplier);
        }

        public void Transform(Matrix inkTransform)
        {
            Transform(inkTransform, false);
        }

        public void Transform(Matrix inkTransform, bool applyOnPenWidth)
        {
            foreach (Stroke s in list)
                s.Transform(inkTransform, applyOnPenWidth);
        }

        /// <summary>
        /// Scales and moves the strokes so that their bounding box fills the rectangle.
        /// </summary>
        public void ScaleToRectangle(Rectangle destRectangle)
        {
            ScaleToRectangle(list, destRectangle);
        }

        internal static void ScaleToRectangle(IList<Stroke> strokes, Rectangle dest)
        {
            Rectangle box = Rectangle.Empty, outer = Rectangle.Empty;
            foreach (Stroke s in strokes)
            {
                box = box.IsEmpty ? s.GetBoundingBox(BoundingBoxMode.PointsOnly) : Rectangle.Union(box, s.GetBoundingBox(BoundingBoxMode.PointsOnly));
                outer = outer.IsEmpty ? s.GetBoundingBox() : Rectangle.Union(outer, s.GetBoundingBox());
            }
            if (box.IsEmpty)
                return;
            // The points go inside the pen's width, so the box with the pen fills the rectangle.
            dest = Rectangle.FromLTRB(dest.Left + box.Left - outer.Left, dest.Top + box.Top - outer.Top, dest.Right - outer.Right + box.Right, dest.Bottom - outer.Bottom + box.Bottom);
            float sx = box.Width > 1 ? (float)(dest.Width - 1) / (box.Width - 1) : 1;
            float sy = box.Height > 1 ? (float)(dest.Height - 1) / (box.Height - 1) : 1;
            using (Matrix m = new Matrix())
            {
                m.Translate(dest.X, dest.Y);
                m.Scale(sx, sy);
                m.Translate(-box.X, -box.Y);
                foreach (Stroke s in strokes)
                    s.Transform(m, false);
            }
        }

        public void Clip(Rectangle r)
        {
            foreach (Stroke s in new List<Stroke>(list))
                ink.ClipStroke(s, r);
        }

        public void ModifyDrawingAttributes(DrawingAttributes da)
        {
            foreach (Stroke s in list)
                s.DrawingAttributes = da.Clone();
        }

        public IEnumerator GetEnumerator()
        {
            return new List<Stroke>(list).GetEnumerator();
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// The recognized text of the strokes: empty, as nothing is recognized.
        /// </summary>
        public override string ToString()
        {
            return "";
        }
    }

    public class Ink : ICloneable, IDisposable
    {
        /// <summary>
        /// The clipboard format under which the ink's saved form is copied.
        /// </summary>
        public const string InkSerializedFormat = "Ink Serialized Format";

        private static readonly byte[] Magic = Encoding.ASCII.GetBytes("GINK1");

        private List<Stroke> strokes = new List<Stroke>();
        private int nextId = 1;
        private ExtendedProperties extendedProperties = new ExtendedProperties();
        private bool dirty;

        public event EventHandler InkChanged;

        public Strokes Strokes { get { return new Strokes(this, strokes); } }
        public ExtendedProperties ExtendedProperties { get { return extendedProperties; } }

        public bool Dirty
        {
            get { return dirty; }
            set { dirty = value; }
        }

        internal void Touch()
        {
            dirty = true;
        }

        internal Stroke AddStroke(IEnumerable<PointF> points, DrawingAttributes attributes)
        {
            Stroke stroke = new Stroke(this, nextId++);
            stroke.points.AddRange(points);
            stroke.DrawingAttributes = attributes;
            strokes.Add(stroke);
            dirty = true;
            if (InkChanged != null)
                InkChanged(this, EventArgs.Empty);
            return stroke;
        }

        public Strokes CreateStrokes()
        {
            return new Strokes(this);
        }

        public Strokes CreateStrokes(int[] ids)
        {
            Strokes result = new Strokes(this);
            if (ids != null)
                foreach (int id in ids)
                {
                    Stroke s = strokes.Find(delegate(Stroke x) { return x.id == id; });
                    if (s == null)
                        throw new ArgumentException("No stroke with id " + id);
                    result.Add(s);
                }
            return result;
        }

        public Stroke CreateStroke(Point[] points)
        {
            List<PointF> list = new List<PointF>();
            foreach (Point p in points)
                list.Add(p);
            return AddStroke(list, new DrawingAttributes());
        }

        /// <summary>
        /// Makes a stroke from stylus packets laid out as the description says.
        /// </summary>
        public Stroke CreateStroke(int[] packetData, TabletPropertyDescriptionCollection packetDescription)
        {
            int stride = Math.Max(2, packetDescription.Count);
            List<PointF> list = new List<PointF>();
            for (int i = 0; i + 1 < packetData.Length; i += stride)
                list.Add(new PointF(packetData[i], packetData[i + 1]));
            return AddStroke(list, new DrawingAttributes());
        }

        public void DeleteStroke(Stroke stroke)
        {
            if (stroke.Ink != this || !strokes.Remove(stroke))
                throw new ArgumentException("The stroke is not in this ink.");
            stroke.deleted = true;
            dirty = true;
        }

        public void DeleteStrokes(Strokes strokes)
        {
            foreach (Stroke s in strokes)
                if (!s.deleted)
                    DeleteStroke(s);
        }

        public void DeleteStrokes()
        {
            foreach (Stroke s in strokes.ToArray())
                DeleteStroke(s);
        }

        public Rectangle GetBoundingBox()
        {
            return Strokes.GetBoundingBox();
        }

        /// <summary>
        /// Strokes within radius of the point.
        /// </summary>
        public Strokes HitTest(Point point, float radius)
        {
            Strokes result = new Strokes(this);
            foreach (Stroke s in strokes)
                if (s.HitTest(point, radius))
                    result.Add(s);
            return result;
        }

        /// <summary>
        /// Strokes with at least the given percentage of their length (their segments clipped to
        /// the rectangle) in the rectangle.
        /// </summary>
        public Strokes HitTest(Rectangle selectionRectangle, float percentIntersect)
        {
            RectangleF r = selectionRectangle;
            Strokes result = new Strokes(this);
            foreach (Stroke s in strokes)
                if (s.FractionInside(r) * 100 >= Math.Max(percentIntersect, 1e-3f))
                    result.Add(s);
            return result;
        }

        /// <summary>
        /// Strokes with at least the given percentage of their points inside the lasso.
        /// </summary>
        public Strokes HitTest(Point[] points, float percentIntersect)
        {
            Strokes result = new Strokes(this);
            if (points == null || points.Length < 3)
                return result;
            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddPolygon(points);
                foreach (Stroke s in strokes)
                    if (s.FractionInside(delegate(PointF p) { return path.IsVisible(p); }) * 100 >= Math.Max(percentIntersect, 1e-3f))
                        result.Add(s);
            }
            return result;
        }

        public Strokes HitTest(Point[] points, float percentIntersect, out Point[] lassoPoints)
        {
            lassoPoints = points;
            return HitTest(points, percentIntersect);
        }

        /// <summary>
        /// Cuts every stroke to the rectangle: parts outside it go.
        /// </summary>
        public void Clip(Rectangle r)
        {
            foreach (Stroke s in strokes.ToArray())
                ClipStroke(s, r);
        }

        internal void ClipStroke(Stroke s, Rectangle r)
        {
            RectangleF rf = r;
            List<List<PointF>> runs = new List<List<PointF>>();
            List<PointF> run = null;
            foreach (PointF p in s.points)
            {
                if (rf.Contains(p))
                {
                    if (run == null)
                    {
                        run = new List<PointF>();
                        runs.Add(run);
                    }
                    run.Add(p);
                }
                else
                    run = null;
            }
            if (runs.Count == 1 && runs[0].Count == s.points.Count)
                return;
            DrawingAttributes da = s.DrawingAttributes;
            DeleteStroke(s);
            foreach (List<PointF> part in runs)
                AddStroke(part, da.Clone());
        }

        /// <summary>
        /// Adds copies of the strokes, scaled into the rectangle.
        /// </summary>
        public void AddStrokesAtRectangle(Strokes sourceStrokes, Rectangle targetRectangle)
        {
            List<Stroke> added = new List<Stroke>();
            foreach (Stroke s in sourceStrokes)
                added.Add(CopyStroke(s));
            Microsoft.Ink.Strokes.ScaleToRectangle(added, targetRectangle);
        }

        private Stroke CopyStroke(Stroke s)
        {
            Stroke copy = AddStroke(s.points, s.DrawingAttributes.Clone());
            s.ExtendedProperties.CopyTo(copy.ExtendedProperties);
            return copy;
        }

        public Ink Clone()
        {
            Ink ink = new Ink();
            ink.Load(Save());
            return ink;
        }

        object ICloneable.Clone()
        {
            return Clone();
        }

        public byte[] Save()
        {
            return Save(PersistenceFormat.InkSerializedFormat);
        }

        public byte[] Save(PersistenceFormat format)
        {
            return Save(format, CompressionMode.Default);
        }

        /// <summary>
        /// The ink in this stand-in's binary form, or that form as Base64 text ending in a zero byte.
        /// </summary>
        public byte[] Save(PersistenceFormat format, CompressionMode compression)
        {
            byte[] data = Serialize(strokes);
            if (format == PersistenceFormat.Base64InkSerializedFormat)
                return Encoding.ASCII.GetBytes(Convert.ToBase64String(data) + "\0");
            if (format != PersistenceFormat.InkSerializedFormat)
                throw new NotSupportedException("Persistence format " + format + " is not supported.");
            return data;
        }

        private byte[] Serialize(IList<Stroke> list)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(Magic);
            extendedProperties.Write(w);
            w.Write(list.Count);
            foreach (Stroke s in list)
                s.Write(w);
            w.Flush();
            return ms.ToArray();
        }

        /// <summary>
        /// Loads what Save wrote (binary, or Base64 text with or without a "base64:" prefix) into an
        /// empty ink.
        /// </summary>
        public void Load(byte[] inkdata)
        {
            if (strokes.Count > 0)
                throw new InvalidOperationException("Ink can be loaded only into an empty ink object.");
            Read(Decode(inkdata), delegate(List<PointF> points, DrawingAttributes da, ExtendedProperties ep)
            {
                Stroke s = AddStroke(points, da);
                ep.CopyTo(s.ExtendedProperties);
            }, extendedProperties);
            dirty = false;
        }

        private static byte[] Decode(byte[] data)
        {
            if (data == null || data.Length == 0)
                return Serialize0();
            if (StartsWithMagic(data))
                return data;
            string text = Encoding.ASCII.GetString(data).Trim('\0', ' ', '\r', '\n');
            if (text.StartsWith("base64:", StringComparison.Ordinal))
                text = text.Substring("base64:".Length);
            byte[] decoded;
            try
            {
                decoded = Convert.FromBase64String(text);
            }
            catch (FormatException)
            {
                throw new ArgumentException("The data is not ink.");
            }
            if (!StartsWithMagic(decoded))
                throw new ArgumentException("The data is not ink.");
            return decoded;
        }

        private static byte[] Serialize0()
        {
            return new Ink().Serialize(new List<Stroke>());
        }

        private static bool StartsWithMagic(byte[] data)
        {
            if (data.Length < Magic.Length)
                return false;
            for (int i = 0; i < Magic.Length; i++)
                if (data[i] != Magic[i])
                    return false;
            return true;
        }

        private delegate void StrokeReader(List<PointF> points, DrawingAttributes da, ExtendedProperties ep);

        private static void Read(byte[] data, StrokeReader add, ExtendedProperties inkProperties)
        {
            BinaryReader r = new BinaryReader(new MemoryStream(data));
            r.ReadBytes(Magic.Length);
            ExtendedProperties ip = new ExtendedProperties();
            ip.Read(r);
            if (inkProperties != null)
                ip.CopyTo(inkProperties);
            int n = r.ReadInt32();
            for (int k = 0; k < n; k++)
            {
                r.ReadInt32();
                DrawingAttributes da = DrawingAttributes.Read(r);
                ExtendedProperties ep = new ExtendedProperties();
                ep.Read(r);
                int count = r.ReadInt32();
                List<PointF> points = new List<PointF>(count);
                for (int i = 0; i < count; i++)
                    points.Add(new PointF(r.ReadSingle(), r.ReadSingle()));
                add(points, da, ep);
            }
        }

        public IDataObject ClipboardCopy()
        {
            return ClipboardCopy(InkClipboardFormats.Default, InkClipboardModes.Default);
        }

        public IDataObject ClipboardCopy(InkClipboardFormats formats, InkClipboardModes modes)
        {
            return ClipboardCopy(Strokes, formats, modes);
        }

        public IDataObject ClipboardCopy(Rectangle rectangle, InkClipboardFormats formats, InkClipboardModes modes)
        {
            return ClipboardCopy(HitTest(rectangle, 50), formats, modes);
        }

        /// <summary>
        /// Puts the strokes' saved form in a data object; unless ExtractOnly, on the clipboard too,
        /// and with Cut the strokes are deleted.
        /// </summary>
        public IDataObject ClipboardCopy(Strokes strokes, InkClipboardFormats formats, InkClipboardModes modes)
        {
            List<Stroke> list = new List<Stroke>();
            foreach (Stroke s in strokes)
                list.Add(s);
            DataObject data = new DataObject();
            data.SetData(InkSerializedFormat, new MemoryStream(Serialize(list)));
            if ((modes & InkClipboardModes.ExtractOnly) != InkClipboardModes.ExtractOnly)
                Clipboard.SetDataObject(data, true);
            if ((modes & InkClipboardModes.Cut) != 0)
                DeleteStrokes(strokes);
            return data;
        }

        private static byte[] GetInkData(IDataObject dataObject)
        {
            if (dataObject == null || !dataObject.GetDataPresent(InkSerializedFormat))
                return null;
            object o = dataObject.GetData(InkSerializedFormat);
            if (o is MemoryStream)
                return ((MemoryStream)o).ToArray();
            if (o is Stream)
            {
                Stream s = (Stream)o;
                MemoryStream ms = new MemoryStream();
                s.Position = 0;
                s.CopyTo(ms);
                return ms.ToArray();
            }
            return o as byte[];
        }

        public bool CanPaste()
        {
            return CanPaste(Clipboard.GetDataObject());
        }

        public bool CanPaste(object dataObject)
        {
            return GetInkData(dataObject as IDataObject) != null;
        }

        public Strokes ClipboardPaste()
        {
            return ClipboardPaste(Point.Empty, Clipboard.GetDataObject());
        }

        /// <summary>
        /// Adds the strokes held in the data object, moved by the point (ink space). Returns the added strokes, or null if the data holds no ink.
        /// </summary>
        public Strokes ClipboardPaste(Point point, object dataObject)
        {
            byte[] data = GetInkData(dataObject as IDataObject);
            if (data == null)
                return null;
            Strokes added = new Strokes(this);
            Read(Decode(data), delegate(List<PointF> points, DrawingAttributes da, ExtendedProperties ep)
            {
                Stroke s = AddStroke(points, da);
                ep.CopyTo(s.ExtendedProperties);
                added.Add(s);
            }, null);
            if (added.Count > 0 && point != Point.Empty)
                added.Move(point.X, point.Y);
            return added;
        }

        public void Dispose()
        {
        }
    }
}
