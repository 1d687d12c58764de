using System;
using System.Drawing;
using System.Collections;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Used as a RealTimeStylus async plug-in, which listens for mouse events in Scribble.
	/// It tries to recognize shapes roughtly drawn with the mouse and to create the shapes.
	/// </summary>
	internal class ShapeRecognizer : IStylusAsyncPlugin
	{
		private Scribble fScribble;
		private ArrayList fPointList;

		/// <summary>
		/// Sets the control to be listened for mouse events, and registers as a RealTimeStylus async plug-in.
		/// </summary>
		/// <param name="scribble">The Scribble control to listen to.</param>
		public ShapeRecognizer(Scribble scribble)
		{
			fScribble = scribble;
			// Inserted at index 0, so this plug-in receives each stylus notification before any
			// async plug-in already in the collection.
			scribble.Overlay.RealTimeStylus.AsyncPluginCollection.Insert(0, this);
		}

		/// <summary>
		/// Recognizes the shape decribed by a set of points.
		/// </summary>
		/// <param name="points">Collection of the points used to describe the shape.</param>
		public void Recognize(Point[] points)
		{
			ShapeElement element = null;
			// The refresh box is taken from the raw stroke so the preview ink is repainted away
			// whether or not a shape is recognized.
			Rectangle refresh = GetBoundingBox(points);

			// The order of the shape recognition is important because of the aglorithms used (line, fill, shapes).
			element = RecognizeLine(points);
			if (element == null)
				element = RecognizeFill(points);
			if (element == null)
				element = RecognizeShapes(points);

			if (element != null)
			{
				// Gets the current line color of the shape mode.
				element.LineColor = (fScribble.StylusMode as ShapeMode).Attributes.Color;

				if (element is FillElement)
				{
					// A fill element is applied to an existing shape on the page if it can fit.
					ArrayList selected = new ArrayList();
					// The lock is taken on the new element's SyncRoot, not on the page's element
					// list being walked.
					lock (element.SyncRoot)
					{
						// We proceed in reverse order to get the first shape under the mouse click.
						for (int i = fScribble.Page.DrawElements.Count - 1; i >= 0; --i)
						{
							DrawElement drawElement = (DrawElement)fScribble.Page.DrawElements[i];
							if (drawElement is ShapeElement)
							{
								ShapeElement shape = drawElement as ShapeElement;
								// Only a shape whose box fully contains the fill stroke's box is
								// filled; a stroke spilling past every shape changes nothing.
								if (shape.BoundingBox.Contains(element.BoundingBox))
								{
									// Select the shape so we can apply a format command.
									selected.Add(drawElement);
									fScribble.InternalInvalidate(fScribble.Page, shape.BoundingBox);
									break;
								}
							}
						}
					}
					if (selected.Count > 0)
					{
						// Applies the fill command to the existing shape.
						fScribble.SelectElements(null, (DrawElement[])selected.ToArray(typeof(DrawElement)));
						FormatCommand format = new FormatCommand();
						format.State.FillColor = element.LineColor;
						fScribble.ExecuteCommand(format);
						fScribble.SelectNone();
					}
				}
				else
				{
					// A fill element is never inserted itself; only the other shapes are aligned
					// to the page and added.
					element.AlignWithPage();
					fScribble.InsertElement(element);
				}
			}

			// Invalidate the portion of the scibble page to refresh.
			fScribble.InternalInvalidate(fScribble.Page, refresh);
		}

		/// <summary>
		/// Recognizes shapes handcrafted with the mouse.
		/// </summary>
		/// <param name="points">Collection of the points used to describe the shape.</param>
		/// <returns>One of the Scribble's shape elements. Returns null if no shape is found.</returns>
		private ShapeElement RecognizeShapes(Point[] points)
		{
			// Every scorer is fed points scaled to a 0..1000 grid, so all shape templates share
			// one coordinate system.
			Rectangle dimension = GetBoundingBox(points);

			// Based on the analysis of the shape's segments we may id the star.
			Point[] star = TrimSegments(SegmentPoints(points), 0.2);

			// Six or more long segments after trimming are read as a star before any template is
			// scored.
			if (star.Length >= 6)
				return new StarElement(fScribble.Page, dimension);
			
			// The points are normalized to match a grid composed of all shape candidate.
			int localX = -dimension.X;
			int localY = -dimension.Y;
			// A zero-width or zero-height stroke gives an infinite factor here, and the (int)
			// casts below then yield undefined values.
			double xFactor = 1000.0 / dimension.Width;
			double yFactor = 1000.0 / dimension.Height;
			Point[] normalized = new Point[points.Length];
			for (int i = 0; i < points.Length; i++)
			{
				normalized[i].X = (int)((points[i].X + localX) * xFactor);
				normalized[i].Y = (int)((points[i].Y + localY) * yFactor);
			}

			// The lowest mean squared deviation wins; ties keep the earlier candidate, so the
			// circle takes precedence over the square and so on.
			double cscore = ScoreCircle(normalized); int csel = 0;
			double sscore = ScoreSquare(normalized); 
			if (sscore < cscore) {cscore = sscore; csel = 1;}
			double dscore = ScoreDiamond(normalized); 
			if (dscore < cscore) {cscore = dscore; csel = 2;}
			double tscore = ScoreTriangle(normalized);
			if (tscore < cscore) {cscore = tscore; csel = 3;}
			double yscore = ScoreYield(normalized);
			if (yscore < cscore) {cscore = yscore; csel = 4;}

			// The score value is the observed deviation from the geometric form.
			if (cscore < 10000) // 100 x 100
				switch (csel)
				{
					case 0: return new EllipseElement(fScribble.Page, dimension);
					case 1: return new RectangleElement(fScribble.Page, dimension);
					case 2: return new DiamondElement(fScribble.Page, dimension);
					case 3: return new TriangleElement(fScribble.Page, dimension, TriangleType.IsoscelesUp);
					case 4: return new TriangleElement(fScribble.Page, dimension, TriangleType.IsoscelesDown);
				}

			// When no template scores under the limit, the stroke is classified by counting its
			// straight segments instead.
			return RecognizeShapesBySegments(points);
		}

		/// <summary>
		/// Calculates the score of a unit circle matching a set of normalized points.
		/// </summary>
		/// <param name="points">Normalized points values to be compared with a circle.</param>
		/// <returns>Observed deviation between the points and the circle.</returns>
		private double ScoreCircle(Point[] points)
		{
			// Each point's error is its distance from a radius-500 circle centred in the grid; for
			// example a point at (1000, 500) adds 0.
			double score = 0;
			Point center = new Point(500, 500);
			foreach(Point p1 in points)
			{
				double dif = 500 - Distance(center, p1);
				score += dif*dif;
			}
			// An empty array makes this 0/0, which is NaN.
			return score/points.Length;
		}

		/// <summary>
		/// Calculates the score of a unit square matching a set of normalized points.
		/// </summary>
		/// <param name="points">Normalized points values to be compared with a square.</param>
		/// <returns>Observed deviation between the points and the square.</returns>
		private double ScoreSquare(Point[] points)
		{
			double score = 0;
			foreach(Point p1 in points)
			{
				// The error is the squared distance to the nearest of the four edges of the full
				// 1000 by 1000 square.
				double dif = LineDistance(p1, new Point(0, 0), new Point(0, 1000));
				dif = Math.Min(dif, LineDistance(p1, new Point(0, 1000), new Point(1000, 1000)));
				dif = Math.Min(dif, LineDistance(p1, new Point(1000, 1000), new Point(1000, 0)));
				dif = Math.Min(dif, LineDistance(p1, new Point(1000, 0), new Point(0, 0)));
				score += dif*dif;
			}
			return score/points.Length;
		}

		/// <summary>
		/// Calculates the score of a unit diamond matching a set of normalized points.
		/// </summary>
		/// <param name="points">Normalized points values to be compared with a diamond.</param>
		/// <returns>Observed deviation between the points and the diamond.</returns>
		private double ScoreDiamond(Point[] points)
		{
			double score = 0;
			foreach(Point p1 in points)
			{
				double dif = LineDistance(p1, new Point(0, 500), new Point(500, 0));
				dif = Math.Min(dif, LineDistance(p1, new Point(500, 0), new Point(1000, 500)));
				dif = Math.Min(dif, LineDistance(p1, new Point(1000, 500), new Point(500, 1000)));
				dif = Math.Min(dif, LineDistance(p1, new Point(500, 1000), new Point(0, 500)));
				score += dif*dif;
			}
			return score/points.Length;
		}

		/// <summary>
		/// Calculates the score of a unit triangle matching a set of normalized points.
		/// </summary>
		/// <param name="points">Normalized points values to be compared with a triangle.</param>
		/// <returns>Observed deviation between the points and the triangle.</returns>
		private double ScoreTriangle(Point[] points)
		{
			double score = 0;
			foreach(Point p1 in points)
			{
				// The apex sits at the top middle and the base along the bottom, an upward
				// triangle.
				double dif = LineDistance(p1, new Point(500, 0), new Point(1000, 1000));
				dif = Math.Min(dif, LineDistance(p1, new Point(1000, 1000), new Point(0, 1000)));
				dif = Math.Min(dif, LineDistance(p1, new Point(0, 1000), new Point(500, 0)));
				score += dif*dif;
			}
			return score/points.Length;
		}

		/// <summary>
		/// Calculates the score of a unit yield sign matching a set of normalized points.
		/// </summary>
		/// <param name="points">Normalized points values to be compared with a yield sign.</param>
		/// <returns>Observed deviation between the points and the yield sign.</returns>
		private double ScoreYield(Point[] points)
		{
			double score = 0;
			foreach(Point p1 in points)
			{
				// The base runs along the top and the apex at the bottom middle, a downward
				// triangle.
				double dif = LineDistance(p1, new Point(0, 0), new Point(1000, 0));
				dif = Math.Min(dif, LineDistance(p1, new Point(1000, 0), new Point(500, 1000)));
				dif = Math.Min(dif, LineDistance(p1, new Point(500, 1000), new Point(0, 0)));
				score += dif*dif;
			}
			return score/points.Length;
		}

		/// <summary>
		/// Recognizes shapes based on the detection of straight segments.
		/// </summary>
		/// <param name="points">Sequence of points describing the shape.</param>
		/// <returns>One of the Scribble's shape elements. Returns null if no shape is found.</returns>
		private ShapeElement RecognizeShapesBySegments(Point[] points)
		{
			// The trimmed sequence keeps the start point, so a closed triangle has 4 points (three
			// corners plus the return) and a closed quadrilateral has 5.
			Point[] triangle = TrimSegments(SegmentPoints(points), 0.2);
			// Three or fewer points means no clear corners, so the stroke falls back to an
			// ellipse.
			if (triangle.Length <= 3)
				return new EllipseElement(fScribble.Page, GetBoundingBox(points));

			if (triangle.Length == 4)
			{
				TriangleElement element = new TriangleElement(fScribble.Page, GetBoundingBox(triangle), TriangleType.IsoscelesUp);
				bool isUp = true;

				// If the second segment is below the hipotenuse, it's a down triangle.
				int[] yPoints = { triangle[0].Y, triangle[1].Y, triangle[2].Y };
				Array.Sort(yPoints);
				// Of the three corner heights, two close together mean a horizontal base; a larger
				// lower gap means the base is at the bottom, an upward triangle.
				isUp = (yPoints[1] - yPoints[0] > yPoints[2] - yPoints[1]);

				element.Type = isUp ? TriangleType.IsoscelesUp : TriangleType.IsoscelesDown;
				return element;
			}

			if (triangle.Length == 5)
			{
				// If the second segment is above the hipotenuse, it's a rectangle.
				int[] yPoints = { triangle[0].Y, triangle[1].Y, triangle[2].Y, triangle[3].Y };
				Array.Sort(yPoints);
				// Corner heights forming two tight pairs mean horizontal top and bottom edges, a
				// rectangle; otherwise the corners are spread as in a diamond.
				if (yPoints[1] - yPoints[0] < yPoints[2] - yPoints[1])
					return new RectangleElement(fScribble.Page, GetBoundingBox(triangle));

				return new DiamondElement(fScribble.Page, GetBoundingBox(triangle));
			}

			return null;
		}

		/// <summary>
		/// Recognizes a straight line.
		/// </summary>
		/// <param name="points">Sequence of points describing the line.</param>
		/// <returns>Returns an instance of Scribble's LineElement if a line is recognized, otherwise returns null.</returns>
		private ShapeElement RecognizeLine(Point[] points)
		{
			Rectangle dimension = GetBoundingBox(points);
			// The bounding box diagonal is the reference length the longest segment is measured
			// against.
			double lenthPage = Distance(dimension.Location, new Point(dimension.Right, dimension.Bottom));

			// We don't want too many segments at this point.
			Point[] lineSegments = SegmentPoints(points);
			// The 0.15 threshold keeps only segments at least 15% of the diagonal.
			lineSegments = TrimSegments(lineSegments, 0.15);

			// Search for the longest segment.
			double longest = 0;
			int index = 0;
			for (int i = 0; i < lineSegments.Length - 1; i++)
			{
				if (Distance(lineSegments[i], lineSegments[i + 1]) > longest)
				{
					longest = Distance(lineSegments[i], lineSegments[i + 1]);
					index = i;
				}
			}

			// Too many segments if after the first one there is a segment longer than an offset of the longest.
			int tooMany = 0;
			for (int i = 0; i < lineSegments.Length - 1; i++)
			{
				// A single point gives longest = 0 and so a NaN ratio, which is never counted
				// here.
				double norm = Distance(lineSegments[i], lineSegments[i + 1])/longest;
				// More than one segment over 40% of the longest means several real strokes, not a
				// line with short arrow heads.
				if (norm > 0.4) // Lines won't be able to cross each other!
					tooMany++;
			}

			// If the longest side identified is not 80% of the page, it's not a relevant, overlapped line.
			if (tooMany > 1 || longest/lenthPage < 0.8)
				return null;

			// Only two points left means no arrow-head strokes were drawn.
			if (lineSegments.Length == 2) // Straight line.
				{
					LineElement line = new LineElement(fScribble.Page, Rectangle.Empty);
					line.Start = lineSegments[0];
					line.End = lineSegments[1]; 
					return line;
				}

			// Arrow head lines.
			LineElement arrow = new LineElement(fScribble.Page, Rectangle.Empty);
			arrow.Start = lineSegments[index];
			arrow.End = lineSegments[index + 1];
			// Short segments before the longest one are read as a head at its start, and short
			// ones after it as a head at its end.
			arrow.StartArrow = (index > 0);
			arrow.EndArrow = (index < lineSegments.Length - 2);

			return arrow;
		}

		/// <summary>
		/// Recognizes a fill element.
		/// </summary>
		/// <param name="points">Sequence of points describing the fill element.</param>
		/// <returns>Returns an instance of Scribble's FillElement if a fill is recognized, otherwise returns null.</returns>
		private ShapeElement RecognizeFill(Point[] points)
		{
			// The longest distance between two points on the page.
			double size = 0;

			// Measures the farthest any point gets from the start, not the largest distance
			// between any two points.
			for (int i = 1; i < points.Length; i++)
				size = Math.Max(size, Distance(points[0], points[i]));

			// The start and end points are close enough for a fill command.
			double threshold = Distance(points[0], points[points.Length - 1])/size;
			if (threshold > 0.75)
				return new FillElement(fScribble.Page, GetBoundingBox(points));

			return null;
		}

		/// <summary>
		/// Simplifies a sequence of points describing a shape mantaining only the points where the curve of the line has an angular variation greater than the threshold.
		/// </summary>
		/// <param name="points">Sequence of points describing the shape.</param>
		/// <returns>Returns the modified sequence of points.</returns>
		private Point[] SegmentPoints(Point[] points)
		{
			ArrayList keptPoints = new ArrayList();
			int lastValue = -1;
			Rectangle dimension = GetBoundingBox(points);
			// The cutoff computed here is overwritten right below, so every distinct point passes
			// the distance test.
			double cutoff = Math.Sqrt(Math.Pow(dimension.Width, 2) + Math.Pow(dimension.Height, 2))*0.05;
			cutoff = 0; // no cut off, for now.
			keptPoints.Add(points[0]);
			Point lastPoint = points[0];
			int offset = 35; // Opened to variation.
			for (int i=1; i<points.Length;i++)
			{
				if (Distance(lastPoint, points[i]) > cutoff)
				{
					int val = Angle(lastPoint, points[i]);
					if (lastValue != -1)
					{
						int angleChange = Math.Abs(lastValue-val);
						// A direction change over 35 degrees counts as a corner; the upper bound
						// catches wrap-around, so 350 against 5 (difference 345) is not a corner.
						if (angleChange > offset && angleChange < 360-offset)
							keptPoints.Add(points[i]);
					}
					lastValue = val;
					lastPoint = points[i];
				}
			}
			// The last point is always added, so a stroke returning to its start yields a closing
			// point that the segment counts rely on.
			keptPoints.Add(points[points.Length-1]);  // add this in to make good comparisons between shapes since we don't have
			// vertex chains after this point.

			return (Point[])(keptPoints.ToArray(typeof(Point)));
		}

		/// <summary>
		/// Simplifies a sequence of points describing a shape mantaining only the points where the segments represent a length greater than the threshold over the size of the page.
		/// </summary>
		/// <param name="segments">Sequence of points describing the shape.</param>
		/// <returns>Returns the modified sequence of points.</returns>
		private Point[] TrimSegments(Point[] segments, double threshold)
		{
			ArrayList keptPoints = new ArrayList();
			Rectangle dimension = GetBoundingBox(segments);
			double pageLenth = Distance(dimension.Location, new Point(dimension.Right, dimension.Bottom));
			int last = 0;
			keptPoints.Add(segments[0]);
			for (int i = 1; i < segments.Length; i++)
			{
				// Distance is measured from the last kept point, so short runs add up until
				// together they pass the threshold.
				double denom = Distance(segments[last], segments[i]);
				if (denom/pageLenth >= threshold)
				{
					keptPoints.Add(segments[i]);
					last = i;
				}
			}

			// Guarantees at least two points, so callers always have one segment to measure.
			if (keptPoints.Count < 2)
				keptPoints.Add(segments[segments.Length - 1]);

			return (Point[])(keptPoints.ToArray(typeof(Point)));
		}

		/// <summary>
		/// Calculates the distance between two points.
		/// </summary>
		/// <param name="a">Origin point.</param>
		/// <param name="b">Destination point.</param>
		/// <returns>The distance between the points.</returns>
		private double Distance(Point a, Point b)
		{
			return Math.Sqrt(Math.Pow(a.Y - b.Y, 2.0D) + Math.Pow(a.X - b.X, 2.0D));
		}

		private double LineDistance(Point A, Point start, Point end)
		{
			if (start == end)
				return Distance(A, start);

			double dx = end.X - start.X;
			double dy = end.Y - start.Y;
			// Projection of A onto the infinite line through start and end; the factor is not
			// clamped to the 0..1 range of the segment.
			double line = (((A.X - start.X) * dx) + ((A.Y - start.Y) * dy)) / (dx*dx + dy*dy);
			return (Distance(A, new Point((int)((1-line)*start.X + line*end.X), (int)((1-line)*start.Y + line*end.Y))));
		}

		/// <summary>
		/// Calculates the angle between two points.
		/// </summary>
		/// <param name="a">Origin point.</param>
		/// <param name="b">Destination point.</param>
		/// <returns>The angle between the points.</returns>
		private int Angle(Point a, Point b)
		{
			// Arguments are (dx, dy) rather than (dy, dx), so 0 degrees points along +Y; only
			// differences between angles are used.
			double theta = Math.Atan2(b.X - a.X, b.Y - a.Y);
			// Using 3.14 for pi makes full turns come out slightly over 360.
			double r = ((theta) / 3.14) * 180;
			if (r < 0)
				r += 360;
			return (int)r;
		}

		/// <summary>
		/// Retrieves the dimension of a sequence of points.
		/// </summary>
		/// <param name="points">Sequence of points.</param>
		/// <returns>The rectangle describing the dimension of a set of points.</returns>
		private Rectangle GetBoundingBox(Point[] points)
		{
			// Starts as an empty box at the first point and grows to enclose every point; an empty
			// array throws here.
			Rectangle dimension = new Rectangle(points[0], new Size(0, 0));
			foreach(Point p in points)
			{
				if (!dimension.Contains(p))
					dimension = Rectangle.FromLTRB(Math.Min(p.X, dimension.X), Math.Min(p.Y, dimension.Y), Math.Max(p.X, dimension.Right), Math.Max(p.Y, dimension.Bottom));
			}
			return dimension;
		}

		public void TabletRemoved(RealTimeStylus sender, TabletRemovedData data){}
		public void CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data){}
		public void RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data){}
		/// <summary>
		/// All data types are requested, so every notification reaches this plug-in.
		/// </summary>
		public DataInterestMask DataInterest { get {return unchecked((DataInterestMask)(-1)) /* All */;} }
		public void StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data){}
		public void StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data){}
		public void StylusInRange(RealTimeStylus sender, StylusInRangeData data){}
		public void RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data){}
		public void SystemGesture(RealTimeStylus sender, SystemGestureData data){}

		/// <summary>
		/// Collects the mouse down data. (begin of the shape's draw)
		/// </summary>
		public void StylusDown(RealTimeStylus sender, StylusDownData data)
		{
			// Collection starts only in shape mode with the overlay active and not lassoing;
			// otherwise fPointList stays null and later packets are ignored.
			if (fScribble.StylusMode is ShapeMode && (!(fScribble.Overlay.CurrentMode is LassoMode)) && (fScribble.Overlay.Activated))
			{
				fPointList = new ArrayList();
				// Packet data is flat: each packet holds PacketPropertyCount values, of which the
				// first two are X and Y.
				for (int j = 0; j < data.GetData().Length; j += data.PacketPropertyCount)
				{
					Point[] temp = new Point[] {new Point(data.GetData()[j], data.GetData()[(j + 1)])};
					// Converts the stylus coordinates into page coordinates before they are
					// stored.
					this.fScribble.Overlay.TransformPoints(temp, true);
					this.fPointList.Add(temp[0]);
				}
			}
		}

		public void TabletAdded(RealTimeStylus sender, TabletAddedData data){}
		public void Error(RealTimeStylus sender, ErrorData data){}
		public void InAirPackets(RealTimeStylus sender, InAirPacketsData data){}

		/// <summary>
		/// Collects the mouse movement data. (middle of the shape's draw)
		/// </summary>
		public void Packets(RealTimeStylus sender, PacketsData data)
		{
			if (fScribble.StylusMode is ShapeMode && fPointList != null && (!(fScribble.Overlay.CurrentMode is LassoMode)) && (fScribble.Overlay.Activated))
			{
				for (int j = 0; j < data.GetData().Length; j += data.PacketPropertyCount)
				{
					Point[] temp = new Point[] {new Point(data.GetData()[j], data.GetData()[(j + 1)])};
					this.fScribble.Overlay.TransformPoints(temp, true);
					this.fPointList.Add(temp[0]);
				}
			}
		}

		/// <summary>
		/// Collects the last mouse moves and the mouse up data. (end of the shape's draw)
		/// </summary>
		public void StylusUp(RealTimeStylus sender, StylusUpData data)
		{
			// int.MinValue in data[0] marks this up event as already handled, so it is not
			// recognized twice.
			if (fScribble.StylusMode is ShapeMode && fPointList != null && data[0] != int.MinValue && (!(fScribble.Overlay.CurrentMode is LassoMode)) && (fScribble.Overlay.Activated))
			{
				// Collects the last mouse moves and the mouse up data.
				for (int j = 0; j < data.GetData().Length; j += data.PacketPropertyCount)
				{
					Point[] temp = new Point[] {new Point(data.GetData()[j], data.GetData()[(j + 1)])};
					this.fScribble.Overlay.TransformPoints(temp, true);
					this.fPointList.Add(temp[0]);
				}

				// The user shape is now colected! Time for recognition...
				Recognize((Point[])(this.fPointList.ToArray(typeof(Point))));
				// Clearing the list makes stray packets ignored until the next StylusDown.
				fPointList = null;
				// Writing the marker into the packet data lets later plug-ins see that this stroke
				// was used.
				data[0] = int.MinValue; // Done.
			}
		}
		
		public void StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data){}
	}
}
