/*
 * Rectangles, ellipses and diamonds placed on a page share one base that draws them, hit-tests
 * them, snaps them and turns them into XML, all from a bounding box. Each subclass supplies its
 * outline through the GraphicsPath property and its anchors through GetSnapPoints. The base
 * strokes and hit-tests that path with a fixed pen width. AlignWithPage uses other shapes' snap
 * points and the page stationery grid to tidy the box. SaveBaseAttributes writes the box and
 * colours as attributes, and each FromXml reads them back through LoadBaseAttributes before
 * parsing an optional flags child.
 */
namespace Garviria.Ink
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using Garviria.Ink.Scribble;

	using System.Xml;
	using System.Globalization;

	/// <summary>
	/// Base class for geometric shapes drawn on a page.
	/// </summary>
	public abstract class ShapeElement : DrawElement
	{
		/// <summary>
		/// Largest per-axis distance, in bounding-box units, over which AlignWithPage pulls a
		/// corner onto the stationery grid.
		/// </summary>
		internal const int SNAP_DISTANCE = 150;
		/// <summary>
		/// Pen width for stroking and for outline hit testing; subclasses also inset their paths by
		/// half of it so the stroke stays inside the bounding box.
		/// </summary>
		internal const int LINE_WIDTH = 100;

		private Color fLineColor;
		private Color fFillColor;

		protected ShapeElement(Scribble.Page page, Rectangle boundingBox)
			: base(page, boundingBox)
		{
			fLineColor = Color.Black;
			// Color.Empty means unfilled: Draw skips the fill, HitTest counts only the outline and
			// SaveBaseAttributes omits the fillColor attribute.
			fFillColor = Color.Empty;
		}

		protected ShapeElement(Rectangle boundingBox)
			: this(null, boundingBox)
		{
		}

		public virtual Point[] GetSnapPoints()
		{
			lock (SyncRoot)
			{
				// With no anchors here, FindSnapShapePosition finds nothing on shapes that keep
				// this default.
				return new Point[0];
			}
		}

		public Color LineColor
		{
			get
			{
				lock (SyncRoot)
				{
					return fLineColor;
				}
			}
			set
			{
				lock (SyncRoot)
				{
					fLineColor = value;
				}
			}
		}

		public Color FillColor
		{
			get
			{
				lock (SyncRoot)
				{
					return fFillColor;
				}
			}
			set
			{
				lock (SyncRoot)
				{
					fFillColor = value;
				}
			}
		}

		public override void Draw(DrawElementArgs args)
		{
			// Draw handles
			if (args.DrawFlags)
			{
				// Highlight flags are painted first, so the fill and outline cover them.
				base.DrawHighlightFlags(args.Graphics, args.ClipRectangle);
			}

			// Each read of GraphicsPath builds a new path, so the transform below changes only
			// this local copy and not the shape.
			GraphicsPath path = GraphicsPath;
			Pen pen = new Pen(LineColor, LINE_WIDTH);
			pen.LineJoin = LineJoin.MiterClipped;

			RectangleF pathBounds = path.GetBounds();
			if (pathBounds != RectangleF.Empty)
			{
				// Widening a clone gives the bounds of the stroked outline, pen width included,
				// without altering the path that is drawn.
				GraphicsPath widenPath = path.Clone() as GraphicsPath;
				widenPath.Widen(pen);
				pathBounds = widenPath.GetBounds();

				Rectangle pathBoundsInt = new Rectangle((int)pathBounds.Left, (int)pathBounds.Top, (int)pathBounds.Width, (int)pathBounds.Height);

				// Adjust shape if it is bigger than the bounding Box
				if ((pathBoundsInt.Width > BoundingBox.Width)
					|| (pathBoundsInt.Height > BoundingBox.Height))
				{
					// When the stroked bounds overflow the box, the matrix shifts them to the
					// origin, scales them and moves them to the box corner; Matrix prepends by
					// default, so the last Translate acts first. Example: stroked width 1020 in a
					// 1000-wide box gives scaleX of about 0.98.
					float scaleX = BoundingBox.Width / ((float)pathBoundsInt.Width);
					float scaleY = BoundingBox.Height / ((float)pathBoundsInt.Height);

					Matrix mat = new Matrix();
					mat.Translate(BoundingBox.Left, BoundingBox.Top);
					mat.Scale(scaleX, scaleY);
					mat.Translate(-pathBoundsInt.Left, -pathBoundsInt.Top);

					path.Transform(mat);
				}
			}

			// The test uses the widened bounds. Shapes too small to fail it are not painted, but
			// their selection and flags are still drawn below.
			if (pathBounds.Width >= 1 || pathBounds.Height > 1)
			{
				if (FillColor != Color.Empty)
				{
					args.Graphics.FillPath(new SolidBrush(FillColor), path);
				}
				args.Graphics.DrawPath(pen, path);
			}

			// Draw the selection
			DrawSelection(args.Graphics,
				args.ClipRectangle,
				args.Selection,
				args.HighlightElementColor);

			// Draw flags
			if (args.DrawFlags)
			{
				// Flags go last so they sit above the outline and the selection.
				DrawFlags(args.Graphics, args.ClipRectangle);
			}
		}

		public override bool HitTest(Point location)
		{
			GraphicsPath path = GraphicsPath;
			if (FillColor.IsEmpty)
			{
				// An unfilled shape is hit only within the 100-wide band around its outline, so a
				// click on its empty interior misses; a filled shape is hit anywhere inside.
				return path.IsOutlineVisible(location, new Pen(Color.Black, LINE_WIDTH));
			}
			return path.IsVisible(location);
		}

		/// <summary>
		/// Tidies the box in three passes: a nearly square box becomes square, then its size is
		/// matched to similar shapes, then its top-left and bottom-right corners are snapped to
		/// other shapes' anchors or to the grid.
		/// </summary>
		protected internal virtual void AlignWithPage()
		{
			// Check if this shape is nearly a square, if it is
			// make it a square
			if ((BoundingBox.Width > 0) && (BoundingBox.Height > 0))
			{
				double ratio = BoundingBox.Width / ((double)BoundingBox.Height);
				// Nearly square means the width-to-height ratio lies strictly between 0.80 and
				// 1.25.
				if ((1.25 > ratio) && (ratio > 0.80))
				{
					// Example: width 1000 and height 1100 give avg 25. Inflate moves the left edge
					// out by 25 to a width of 1050 and the top edge down by 25 to a height of
					// 1050, keeping the centre. Setting the height from the width covers odd
					// differences lost to integer division.
					int avg = (BoundingBox.Height - BoundingBox.Width) / 4;
					Rectangle rect = BoundingBox;
					rect.Inflate(avg, -avg);
					rect.Height = rect.Width;

					base.BoundingBox = rect;
				}
			}

			// Check with other shapes
			lock (SyncRoot)
			{
				// Lines are excluded. Any other shape whose width or height is within the same
				// 0.80 to 1.25 ratio lends that dimension. The box is re-read on each pass, so a
				// later match overrides an earlier one.
				foreach (DrawElement other in Page.DrawElements)
				{
					if ((other != this)
						&& (other is ShapeElement)
						&& !(other is LineElement))
					{
						Rectangle otherbb = other.BoundingBox;
						Rectangle thisbb = BoundingBox;

						// Calculate width difference
						double w_diff = otherbb.Width / ((double)thisbb.Width);
						if ((1.25 > w_diff) && (w_diff > 0.80))
						{
							thisbb.Width = otherbb.Width;
						}

						// Calculate height difference
						double h_diff = otherbb.Height / ((double)thisbb.Height);
						if ((1.25 > h_diff) && (h_diff > 0.80))
						{
							thisbb.Height = otherbb.Height;
						}

						base.BoundingBox = thisbb;
					}
				}
			}

			// Top left corner
			Point p = new Point(BoundingBox.Left, BoundingBox.Top);

			// Bottom right corner
			Point p2 = new Point(BoundingBox.Right, BoundingBox.Bottom);

			bool isShapeSnap = false, isShapeSnap2 = false;
			// When no other shape offers an anchor, the result stays at int.MinValue. The long
			// differences keep that far outside the 300 window, so no shape snap happens. A shape
			// snap needs both axes within 300 and replaces grid snapping for that corner.
			Point shapeSnap = FindSnapShapePosition(p);

			// Snap to other shapes
			if ((Math.Abs((long)shapeSnap.X - p.X) < 300) &&
				(Math.Abs((long)shapeSnap.Y - p.Y) < 300))
			{

				// Perfom snaping
				p.X = shapeSnap.X;
				p.Y = shapeSnap.Y;
				isShapeSnap = true;
			}

			// Snap Bottom Right
			shapeSnap = FindSnapShapePosition(p2);
			if ((Math.Abs(shapeSnap.X - p2.X) < 300) &&
				(Math.Abs(shapeSnap.Y - p2.Y) < 300))
			{
				p2.X = shapeSnap.X;
				p2.Y = shapeSnap.Y;
				isShapeSnap2 = true;
			}

			// If no shape was found try snapping to grid
			if (!isShapeSnap)
			{
				// Snap to grid (Top Left)
				Point snap = FindSnapPagePosition(p);
				// Grid snapping works on each axis alone, so a corner can move onto a grid column
				// while keeping its own Y.
				if (Math.Abs((long)p.X - snap.X) < ShapeElement.SNAP_DISTANCE)
					p.X = snap.X;
				if (Math.Abs((long)p.Y - snap.Y) < ShapeElement.SNAP_DISTANCE)
					p.Y = snap.Y;
			}

			if (!isShapeSnap2)
			{
				// Snap to grid (Bottom Right)
				Point snap = FindSnapPagePosition(p2);
				if (Math.Abs(p2.X - snap.X) < ShapeElement.SNAP_DISTANCE)
					p2.X = snap.X;
				if (Math.Abs(p2.Y - snap.Y) < ShapeElement.SNAP_DISTANCE)
					p2.Y = snap.Y;
			}

			// Create the rectangle
			Rectangle snapped = Rectangle.FromLTRB(p.X, p.Y, p2.X, p2.Y);
			// The corners are snapped apart from each other, so this can change the width and
			// height and undo the squaring or size matching above.
			base.BoundingBox = snapped;
		}

		public virtual GraphicsPath GraphicsPath
		{
			get
			{
				return new GraphicsPath();
			}
		}

		internal Point FindSnapShapePosition(Point point)
		{
			// Scans the anchors of every other shape on the page and keeps the one nearest by
			// straight-line distance; on a tie the earlier point is kept.
			Point nearest = new Point(int.MinValue, int.MinValue);
			lock (SyncRoot)
			{
				foreach (DrawElement shape in Page.DrawElements)
				{
					if ((shape != this)
						&& (shape is ShapeElement))
					{
						Point[] points = (shape as ShapeElement).GetSnapPoints();
						foreach (Point p in points)
						{
							if (Distance(p, point) < Distance(point, nearest))
								nearest = p;
						}
					}
				}
			}
			return nearest;
		}

		internal Point FindSnapPagePosition(Point point)
		{
			Point nearest = new Point(int.MinValue, int.MinValue);

			// A point before the leading margin snaps to the margin line itself.
			if (point.X < Page.Stationery.VerticalLineSpaceBefore)
			{
				nearest.X = Page.Stationery.VerticalLineSpaceBefore;
			}
			else if (Page.Stationery.VerticalLineSpaceBetween > 0)
			{
				// Rounds to the nearest line after the margin. Example: margin 200, spacing 500
				// and X 1380 give 1180/500 = 2.36, rounded to 2, so X becomes 1200. Math.Round
				// sends exact halves to the even neighbour. With a spacing of zero or less, this
				// axis stays at int.MinValue.
				nearest.X = (int)(Page.Stationery.VerticalLineSpaceBefore +
					Math.Round((point.X - Page.Stationery.VerticalLineSpaceBefore) / (double)Page.Stationery.VerticalLineSpaceBetween) *
					Page.Stationery.VerticalLineSpaceBetween);
			}

			if (point.Y < Page.Stationery.HorizontalLineSpaceBefore)
			{
				nearest.Y = Page.Stationery.HorizontalLineSpaceBefore;
			}
			else if (Page.Stationery.HorizontalLineSpaceBetween > 0)
			{
				nearest.Y = (int)(Page.Stationery.HorizontalLineSpaceBefore +
					Math.Round((point.Y - Page.Stationery.HorizontalLineSpaceBefore) / (double)Page.Stationery.HorizontalLineSpaceBetween) *
					Page.Stationery.HorizontalLineSpaceBetween);
			}
			return nearest;
		}

		internal void SaveBaseAttributes(XmlWriter xml)
		{
			lock (SyncRoot)
			{
				// Numbers use the invariant culture so a file reads back the same under any
				// locale. Colours go through ColorTranslator.ToHtml, which LoadBaseAttributes
				// reverses with FromHtml.
				xml.WriteAttributeString("x", BoundingBox.X.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("y", BoundingBox.Y.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("width", BoundingBox.Width.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("height", BoundingBox.Height.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("lineColor", ColorTranslator.ToHtml(LineColor));
				if (FillColor != Color.Empty)
				{
					xml.WriteAttributeString("fillColor", ColorTranslator.ToHtml(FillColor));
				}
			}
		}

		internal static void LoadBaseAttributes(ShapeElement shape, XmlReader xml)
		{
			// A missing attribute keeps its default: a zero box, a black line and no fill. Unknown
			// attribute names are ignored, and a non-numeric coordinate makes Convert.ToInt32
			// throw.
			Rectangle rect = Rectangle.Empty;
			Color lineColor = Color.Black, fillColor = Color.Empty;
			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					case "x":
						rect.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
						break;
					case "y":
						rect.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
						break;
					case "width":
						rect.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
						break;
					case "height":
						rect.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
						break;
					case "lineColor":
						lineColor = ColorTranslator.FromHtml(xml.Value);
						break;
					case "fillColor":
						fillColor = ColorTranslator.FromHtml(xml.Value);
						break;
				}
			}

			// Setters run once, after the loop, with the final values.
			shape.BoundingBox = rect;
			shape.LineColor = lineColor;
			shape.FillColor = fillColor;
		}

		private double Distance(Point a, Point b)
		{
			// Used only to compare candidates in FindSnapShapePosition.
			return Math.Sqrt(Math.Pow(a.Y - b.Y, 2) + Math.Pow(a.X - b.X, 2));
		}

	}

	#region RectangleElement
	public class RectangleElement : ShapeElement
	{
		public RectangleElement(Scribble.Page page, Rectangle boundingBox)
			: base(page, boundingBox)
		{
		}

		public RectangleElement()
			: this(null, Rectangle.Empty)
		{
		}

		/// <summary>
		/// Expects the reader on the element. Only a flags child is parsed and all others are
		/// skipped. The loop relies on LoadFlags moving the reader past the flags element.
		/// </summary>
		public static RectangleElement FromXml(Scribble.Page page, XmlReader xml)
		{
			RectangleElement element = new RectangleElement(page, Rectangle.Empty);

			// Read base attributes
			ShapeElement.LoadBaseAttributes(element, xml);

			Flags flags = null;

			// LoadBaseAttributes leaves the reader on an attribute, and IsEmptyElement is only
			// meaningful on the element node.
			xml.MoveToElement();
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if ((xml.NodeType == XmlNodeType.Element) &&
						(xml.Name == "flags"))
					{
						flags = DrawElement.LoadFlags(xml);
					}
					else
					{
						xml.Skip();
					}
				}
			}

			if (flags != null)
			{
				element.SetFlags(flags);
			}

			// Consumes the end tag, or the whole empty element, so the caller resumes at the next
			// sibling.
			xml.Skip();

			return element;
		}

		public override Point[] GetSnapPoints()
		{
			lock (SyncRoot)
			{
				// Eight anchors clockwise from the top-left: the corners and the edge midpoints.
				// Halving uses integer division, so a width of 101 puts the top midpoint at Left +
				// 50.
				Point[] points = new Point[8];
				points[0] = new Point(BoundingBox.Left, BoundingBox.Top);
				points[1] = new Point(BoundingBox.Left + (BoundingBox.Width / 2), BoundingBox.Top);
				points[2] = new Point(BoundingBox.Right, BoundingBox.Top);
				points[3] = new Point(BoundingBox.Right, BoundingBox.Top + (BoundingBox.Height / 2));
				points[4] = new Point(BoundingBox.Right, BoundingBox.Bottom);
				points[5] = new Point(BoundingBox.Left + (BoundingBox.Width /2), BoundingBox.Bottom);
				points[6] = new Point(BoundingBox.Left, BoundingBox.Bottom);
				points[7] = new Point(BoundingBox.Left, BoundingBox.Top + (BoundingBox.Height / 2));
				return points;
			}
		}

		public override GraphicsPath GraphicsPath
		{
			get
			{
				GraphicsPath path = new GraphicsPath();
				Rectangle rect = BoundingBox;
				// The path is inset by half the pen width: a box of (0,0,1000,600) becomes
				// (50,50,900,500), so the stroke fills the margin exactly.
				int inf = ShapeElement.LINE_WIDTH / 2;
				rect.Inflate(-inf, -inf);
				path.AddRectangle(rect);
				return path;
			}
		}

		#region Save
		/// <summary>
		/// Writes a rectangle element with the base attributes and then the flags, the layout
		/// FromXml reads.
		/// </summary>
		public override void Save(XmlWriter xml)
		{
			lock (SyncRoot)
			{
				xml.WriteStartElement("rectangle");
				SaveBaseAttributes(xml);
				SaveFlags(xml);
				xml.WriteEndElement();
			}
		}
		#endregion

		#region ICloneable Members

		public override object Clone()
		{
			// Copies the page, the bounding box and both colours into a new rectangle.
			RectangleElement rect = new RectangleElement(Page, BoundingBox);
			rect.LineColor = LineColor;
			rect.FillColor = FillColor;
			return rect;
		}

		#endregion
	}
	#endregion

	#region EllipseElement
	public class EllipseElement : ShapeElement
	{
		public EllipseElement(Scribble.Page page, Rectangle boundingBox)
			: base(page, boundingBox)
		{
		}

		public EllipseElement()
			: this(null, Rectangle.Empty)
		{
		}

		/// <summary>
		/// Same reading steps as RectangleElement.FromXml, for the element Save writes as ellipse.
		/// </summary>
		public static EllipseElement FromXml(Scribble.Page page, XmlReader xml)
		{
			EllipseElement element = new EllipseElement(page, Rectangle.Empty);

			// Read base attributes
			ShapeElement.LoadBaseAttributes(element, xml);

			Flags flags = null;

			xml.MoveToElement();
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if ((xml.NodeType == XmlNodeType.Element) &&
						(xml.Name == "flags"))
					{
						flags = DrawElement.LoadFlags(xml);
					}
					else
					{
						xml.Skip();
					}
				}
			}

			if (flags != null)
			{
				element.SetFlags(flags);
			}

			xml.Skip();

			return element;
		}
		
		public override Point[] GetSnapPoints()
		{
			lock (SyncRoot)
			{
				// Four anchors at the edge midpoints, where the ellipse meets its box: top, right,
				// bottom and left.
				Point[] points = new Point[4];
				points[0] = new Point(BoundingBox.Left + (BoundingBox.Width / 2), BoundingBox.Top);
				points[1] = new Point(BoundingBox.Right, BoundingBox.Top + (BoundingBox.Height / 2));
				points[2] = new Point(BoundingBox.Left + (BoundingBox.Width /2), BoundingBox.Bottom);
				points[3] = new Point(BoundingBox.Left, BoundingBox.Top + (BoundingBox.Height / 2));
				return points;
			}
		}

		public override GraphicsPath GraphicsPath
		{
			get
			{
				GraphicsPath path = new GraphicsPath();
				Rectangle rect = BoundingBox;
				int inf = ShapeElement.LINE_WIDTH / 2;
				rect.Inflate(-inf, -inf);
				// AddEllipse inscribes the ellipse in the inset rectangle.
				path.AddEllipse(rect);
				return path;
			}
		}

		#region Save
		public override void Save(XmlWriter xml)
		{
			lock (SyncRoot)
			{
				xml.WriteStartElement("ellipse");
				SaveBaseAttributes(xml);
				SaveFlags(xml);
				xml.WriteEndElement();
			}
		}
		#endregion
		#region ICloneable Members

		public override object Clone()
		{
			EllipseElement circle = new EllipseElement(Page, BoundingBox);
			circle.LineColor = LineColor;
			circle.FillColor = FillColor;
			return circle;
		}

		#endregion
	}	
	#endregion

	#region DiamondElement
	public class DiamondElement : ShapeElement
	{
		public DiamondElement(Scribble.Page page, Rectangle boundingBox)
			: base(page, boundingBox)
		{
		}

		public DiamondElement()
			: this(null, Rectangle.Empty)
		{
		}

		/// <summary>
		/// Same reading steps as the other shapes, for the element Save writes as diamond.
		/// </summary>
		public static DiamondElement FromXml(Scribble.Page page, XmlReader xml)
		{
			DiamondElement element = new DiamondElement(page, Rectangle.Empty);

			// Read base attributes
			ShapeElement.LoadBaseAttributes(element, xml);

			Flags flags = null;

			xml.MoveToElement();
			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if ((xml.NodeType == XmlNodeType.Element) &&
						(xml.Name == "flags"))
					{
						flags = DrawElement.LoadFlags(xml);
					}
					else
					{
						xml.Skip();
					}
				}
			}

			if (flags != null)
			{
				element.SetFlags(flags);
			}

			xml.Skip();

			return element;
		}

		public override Point[] GetSnapPoints()
		{
			lock (SyncRoot)
			{
				// These anchors come from the full box, while the drawn vertices use the inset
				// box, so each anchor lies 50 beyond its vertex.
				Point[] points = new Point[4];
				points[0] = new Point(BoundingBox.Left + (BoundingBox.Width / 2), BoundingBox.Top);
				points[1] = new Point(BoundingBox.Right, BoundingBox.Top + (BoundingBox.Height / 2));
				points[2] = new Point(BoundingBox.Left + (BoundingBox.Width /2), BoundingBox.Bottom);
				points[3] = new Point(BoundingBox.Left, BoundingBox.Top + (BoundingBox.Height / 2));
				return points;
			}
		}

		public override GraphicsPath GraphicsPath
		{
			get
			{
				Rectangle bb = BoundingBox;
				int inf = ShapeElement.LINE_WIDTH / 2;
				bb.Inflate(-inf, -inf);

				GraphicsPath path = new GraphicsPath();

				// Vertices clockwise from the left midpoint; CloseFigure joins the bottom vertex
				// back to the left one.
				Point[] points = new Point[]
				{
					new Point(bb.Left, bb.Top + (bb.Height)/2),
					new Point(bb.Left + (bb.Width)/2, bb.Top),
					new Point(bb.Right, bb.Top + (bb.Height)/2),
					new Point(bb.Left + (bb.Width)/2, bb.Bottom),
				};

				path.AddPolygon(points);
				path.CloseFigure();

				return path;
			}
		}

		#region Save
		public override void Save(XmlWriter xml)
		{
			lock (SyncRoot)
			{
				xml.WriteStartElement("diamond");
				SaveBaseAttributes(xml);
				SaveFlags(xml);
				xml.WriteEndElement();
			}
		}
		#endregion
		#region ICloneable Members

		public override object Clone()
		{
			// Copies the page, the bounding box and both colours into a new diamond.
			DiamondElement diamond = new DiamondElement(Page, BoundingBox);
			diamond.LineColor = LineColor;
			diamond.FillColor = FillColor;
			return diamond;
		}

		#endregion
	}	
	#endregion

}
