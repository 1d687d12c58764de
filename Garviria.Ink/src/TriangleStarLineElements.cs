using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Xml;

using Garviria.Ink.Scribble;

namespace Garviria.Ink {
	/// <summary>
	/// A triangle element.
	/// </summary>
	public class TriangleElement : ShapeElement {
		
		private TriangleType fType;

		/// <summary>
		/// Initializes a new <see cref="TriangleElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		/// 
		/// <param name="page">The page that this element should appear within.</param>
		/// <param name="boundingBox">The bounding box of the element.</param>
		/// <param name="type">The type of triangle.</param>
		public TriangleElement( Page page, Rectangle boundingBox, TriangleType type ) : base( page, boundingBox ) {
			this.fType = type;
		}

		/// <summary>
		/// Initializes a new <see cref="TriangleElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		/// <param name="type">The type of triangle.</param>
		public TriangleElement( TriangleType type ) : this( null, Rectangle.Empty, type ) {
		}

		public TriangleType Type {
			get {
				lock( SyncRoot ) {
					return fType;
				}
			}
			set {
				lock( SyncRoot ) {
					fType = value;
				}
			}
		}

		/// <summary>
		/// Gets the snap points on the element.
		/// </summary>
		/// 
		/// <returns>An array of snap points.</returns>
		public override Point[] GetSnapPoints() {
			lock( SyncRoot ) {
				if( fType == TriangleType.IsoscelesUp ) {
					return new Point[]{
										  new Point( BoundingBox.Left + BoundingBox.Width / 2, BoundingBox.Top ),
										  new Point( BoundingBox.Right, BoundingBox.Bottom ),
										  new Point( BoundingBox.Left + BoundingBox.Width / 2, BoundingBox.Bottom ),
										  new Point( BoundingBox.Left, BoundingBox.Bottom )
									  };
				}
				else {
					return new Point[]{
										  new Point( BoundingBox.Left, BoundingBox.Top ),
										  new Point( BoundingBox.Left + BoundingBox.Width / 2, BoundingBox.Top ),
										  new Point( BoundingBox.Right, BoundingBox.Top ),
										  new Point( BoundingBox.Left + BoundingBox.Width / 2, BoundingBox.Bottom )
									  };
				}
			}
		}

		/// <summary>
		/// Loads a <see cref="TriangleElement"/> from an XML stream.
		/// </summary>
		/// 
		/// <param name="page">The page that will own the element.</param>
		/// <param name="xml">The XML reader from which to read.</param>
		/// 
		/// <returns>The new <see cref="TriangleElement"/>.</returns>
		public static TriangleElement FromXml( Page page, XmlReader xml ) {
			// IsoscelesUp is the default because Save leaves out the type attribute for that
			// value.
			TriangleElement result = new TriangleElement( page, Rectangle.Empty, TriangleType.IsoscelesUp );
			LoadBaseAttributes( result, xml );
			// LoadBaseAttributes may have moved the reader on, so it is put back on the first
			// attribute; the loop then calls MoveToNextAttribute before its first test, so the
			// first attribute itself is never matched.
			xml.MoveToFirstAttribute();
			while( xml.MoveToNextAttribute() ) {
				switch( xml.Name ) {
					case "type":
						result.Type = (TriangleType)Enum.Parse( typeof( TriangleType ), xml.Value );
						break;
				}
			}

			Flags flags = null;

			// The reader must return to the element node from its attributes before IsEmptyElement
			// and Read can be used.
			xml.MoveToElement();
			if( !xml.IsEmptyElement ) {
				xml.Read();
				// Child elements other than flags are skipped whole, so unknown content does not
				// stop the load.
				while( xml.NodeType != XmlNodeType.EndElement ) {
					if( xml.NodeType == XmlNodeType.Element && xml.Name == "flags" ) {
						flags = LoadFlags( xml );
					}
					else {
						xml.Skip();
					}
				}
			}

			if( flags != null ) {
				result.SetFlags( flags );
			}

			// This moves the reader past the end of this element so the caller carries on with the
			// next sibling.
			xml.Skip();
			return result;
		}

		/// <summary>
		/// Gets the graphics path representing the shape.
		/// </summary>
		public override GraphicsPath GraphicsPath {
			get {
				Rectangle bounds = BoundingBox;
				// The outline is drawn 50 units inside each edge, while the snap points sit on the
				// full box.
				bounds.Inflate( -50, -50 );

				GraphicsPath path = new GraphicsPath();

				Point[] points;
				if( fType == TriangleType.IsoscelesUp ) {
					points = new Point[]{
											new Point( bounds.Left, bounds.Bottom ), new Point( bounds.Left + bounds.Width / 2, bounds.Top ),
											new Point( bounds.Right, bounds.Bottom ) 
										};
				}
				else {
					points = new Point[]{
											new Point( bounds.Left, bounds.Top ), new Point( bounds.Right, bounds.Top ),
											new Point( bounds.Left + bounds.Width / 2, bounds.Bottom )
										};
				}

				path.AddPolygon( points );
				path.CloseFigure();
				return path;
			}
		}

		/// <summary>
		/// Saves the <see cref="TriangleElement"/> to an XML stream.
		/// </summary>
		/// 
		/// <param name="xml">The XML stream to which to write.</param>
		public override void Save( XmlWriter xml ) {
			lock( SyncRoot ) {
				xml.WriteStartElement( "triangle" );
				SaveBaseAttributes( xml );

				// The type is only written when it differs from the default, and FromXml relies on
				// that default.
				if( fType != TriangleType.IsoscelesUp ) {
					xml.WriteAttributeString( "type", fType.ToString() );
				}

				SaveFlags( xml );

				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Clones the <see cref="TriangleElement"/>.
		/// </summary>
		/// 
		/// <returns>The clone.</returns>
		public override object Clone() {
			// Only the box, type and colours are copied; the flags are not carried over to the
			// clone.
			TriangleElement result = new TriangleElement( Page, BoundingBox, Type );
			result.LineColor = LineColor;
			result.FillColor = FillColor;

			return result;
		}
	}

	/// <summary>
	/// A star element.
	/// </summary>
	public class StarElement : ShapeElement {
		/// <summary>
		/// Initializes a new <see cref="StarElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		/// 
		/// <param name="page">The page that this element should appear within.</param>
		/// <param name="boundingBox">The bounding box of the element.</param>
		public StarElement( Page page, Rectangle boundingBox ) : base( page, boundingBox ) {
		}

		/// <summary>
		/// Initializes a new <see cref="StarElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		public StarElement() : this( null, Rectangle.Empty ) {
		}

		/// <summary>
		/// Loads a <see cref="StarElement"/> from an XML stream.
		/// </summary>
		/// 
		/// <param name="page">The page that will own the element.</param>
		/// <param name="xml">The XML reader from which to read.</param>
		/// 
		/// <returns>The new <see cref="StarElement"/>.</returns>
		public static StarElement FromXml( Page page, XmlReader xml ) {
			StarElement result = new StarElement( page, Rectangle.Empty );
			LoadBaseAttributes( result, xml );
			Flags flags = null;

			xml.MoveToElement();
			if( !xml.IsEmptyElement ) {
				xml.Read();
				while( xml.NodeType != XmlNodeType.EndElement ) {
					if( xml.NodeType == XmlNodeType.Element && xml.Name == "flags" ) {
						flags = LoadFlags( xml );
					}
					else {
						xml.Skip();
					}
				}
			}

			if( flags != null ) {
				result.SetFlags( flags );
			}

			xml.Skip();
			return result;
		}

		/// <summary>
		/// Gets the snap points on the element.
		/// </summary>
		/// 
		/// <returns>An array of snap points.</returns>
		public override Point[] GetSnapPoints() {
			lock( SyncRoot ) {
				// This is 2π/10, the step between a star point and the next inner notch; five
				// points are placed two steps apart.
				double angle = 0.6283185307179586;
				Point[] points = new Point[5];
				// The top point is innerRadius above the centre and the lower points reach
				// cos(angle) times it below, so the height covers 1 + cos(angle) radii.
				double innerRadius = BoundingBox.Height / ( 1 + Math.Cos( angle ) );
				// The widest points lie at sin(2·angle), which equals cos(angle/2), on either
				// side, so the width covers twice that many radii.
				double outerRadius = BoundingBox.Width / ( Math.Cos( angle / 2 ) * 2 );
				PointF center = new PointF( BoundingBox.Left + BoundingBox.Width / 2, (float)( BoundingBox.Top + innerRadius ) );
				for( int i = 0; i < 5; i++ ) {
					points[ i ] = new Point( (int)( center.X + ( Math.Sin( angle * i * 2 ) * outerRadius ) ),
						(int)( center.Y - ( Math.Cos( angle * i * 2 ) * innerRadius ) ) );
				}

				return points;
			}
		}

		/// <summary>
		/// Gets the graphics path representing the shape.
		/// </summary>
		public override GraphicsPath GraphicsPath {
			get {
				Rectangle bounds = BoundingBox;
				// The outline is drawn 50 units inside each edge of the bounding box, while the
				// snap points use the full box.
				bounds.Inflate( -50, -50 );

				GraphicsPath path = new GraphicsPath();
				double angle = 0.6283185307179586;
				double fOuterRadius = bounds.Height / ( 1 + Math.Cos( angle ) );
				double inrZ = bounds.Width / ( Math.Cos( angle / 2 ) * 2 );
				// The inner notches use half of each radius, so the outline goes in and out
				// between outer points and notches.
				double iZ = inrZ * 0.5;
				double oZ = fOuterRadius * 0.5;
				PointF center = new PointF( bounds.Left + bounds.Width / 2, (float)( bounds.Top + fOuterRadius ) );
				for( int i = 0; i < 5; i++ ) {
					path.AddLine( (float)( center.X + ( Math.Sin( angle * i * 2 ) * inrZ ) ),
						(float)( center.Y - ( Math.Cos( angle * i * 2 ) * fOuterRadius ) ),
						(float)( center.X + ( Math.Sin( angle * ( i * 2 + 1 ) ) * iZ ) ),
						(float)( center.Y - ( Math.Cos( angle * ( i * 2 + 1 ) ) * oZ ) ) );
				}

				path.CloseFigure();
				return path;
			}
		}

		/// <summary>
		/// Saves the <see cref="StarElement"/> to an XML stream.
		/// </summary>
		/// 
		/// <param name="xml">The XML stream to which to write.</param>
		public override void Save( XmlWriter xml ) {
			lock( SyncRoot ) {
				xml.WriteStartElement( "star" );
				SaveBaseAttributes( xml );
				SaveFlags( xml );
				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Clones the <see cref="StarElement"/>.
		/// </summary>
		/// 
		/// <returns>The clone.</returns>
		public override object Clone() {
			StarElement result = new StarElement( Page, BoundingBox );
			result.LineColor = LineColor;
			result.FillColor = FillColor;
			return result;
		}
	}

	/// <summary>
	/// A line element.
	/// </summary>
	public class LineElement : ShapeElement {

		private Point fStart = Point.Empty;
		private Point fEnd = Point.Empty;

		private bool fStartArrow, fEndArrow;

		/// <summary>
		/// Initializes a new <see cref="LineElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		/// 
		/// <param name="page">The page that this element should appear within.</param>
		/// <param name="boundingBox">The bounding box of the element.</param>
		public LineElement( Page page, Rectangle boundingBox ) : base( page, boundingBox ) {
		}

		/// <summary>
		/// Initializes a new <see cref="LineElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		public LineElement() : this( null, Rectangle.Empty ) {
		}

		/// <summary>
		/// Gets or sets the bounding box of the element.
		/// </summary>
		public override Rectangle BoundingBox {
			get {
				return base.BoundingBox;
			}
			set {
				Rectangle oldRectangle = base.BoundingBox;
				// Both ends are mapped against the old box before any setter runs, because setting
				// Start rebuilds the base box and would change what End is compared with.
				Point start = MapCorner( value, oldRectangle, Start );
				Point end = MapCorner( value, oldRectangle, End );
				this.Start = start;
				this.End = end;
				// The box is assigned last so that it overrides the box the Start and End setters
				// built; otherwise the base box would be the one made from the mapped points, at
				// least 1 by 1.
				base.BoundingBox = value;
			}
		}

		/// <summary>
		/// Gets or sets the start of the line.
		/// </summary>
		public Point Start {
			get {
				lock( SyncRoot ) {
					return fStart;
				}
			}
			set {
				lock( SyncRoot ) {
					fStart = value;
					// The box spans both points whatever way the line points, so a line from
					// (10,50) to (40,20) gives left 10, top 20, right 40, bottom 50.
					Rectangle bounds = Rectangle.FromLTRB( Math.Min( fStart.X, fEnd.X ), Math.Min( fStart.Y, fEnd.Y ),
						Math.Max( fStart.X, fEnd.X ), Math.Max( fStart.Y, fEnd.Y ) );
					// A line that is fully horizontal or vertical would have zero width or height,
					// so each side is kept to at least 1.
					bounds.Width = Math.Max( bounds.Width, 1 );
					bounds.Height = Math.Max( bounds.Height, 1 );
					base.BoundingBox = bounds;
				}
			}
		}

		/// <summary>
		/// Gets or sets the end of the line.
		/// </summary>
		public Point End {
			get {
				lock( SyncRoot ) {
					return fEnd;
				}
			}
			set {
				lock( SyncRoot ) {
					fEnd = value;
					Rectangle bounds = Rectangle.FromLTRB( Math.Min( fStart.X, fEnd.X ), Math.Min( fStart.Y, fEnd.Y ),
						Math.Max( fStart.X, fEnd.X ), Math.Max( fStart.Y, fEnd.Y ) );
					bounds.Width = Math.Max( bounds.Width, 1 );
					bounds.Height = Math.Max( bounds.Height, 1 );
					base.BoundingBox = bounds;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the line has a start arrow.
		/// </summary>
		public bool StartArrow {
			get {
				lock( SyncRoot ) {
					return fStartArrow;
				}
			}
			set {
				lock( SyncRoot ) {
					fStartArrow = value;
				}
			}
		}

		/// <summary>
		/// Gets or sets whether the line has an end arrow.
		/// </summary>
		public bool EndArrow {
			get {
				lock( SyncRoot ) {
					return fEndArrow;
				}
			}
			set {
				lock( SyncRoot ) {
					fEndArrow = value;
				}
			}
		}

		/// <summary>
		/// Loads a <see cref="LineElement"/> from an XML stream.
		/// </summary>
		/// 
		/// <param name="page">The page that will own the element.</param>
		/// <param name="xml">The XML reader from which to read.</param>
		/// 
		/// <returns>The new <see cref="LineElement"/>.</returns>
		public static LineElement FromXml( Page page, XmlReader xml ) {
			LineElement result = new LineElement( page, Rectangle.Empty );
			LoadBaseAttributes( result, xml );
			xml.MoveToFirstAttribute();
			// Values missing from the XML keep the defaults that the new element already has.
			Point start = result.Start;
			Point end = result.End;
			bool startArrow = result.StartArrow;
			bool endArrow = result.EndArrow;
			while( xml.MoveToNextAttribute() ) {
				switch( xml.Name ) {
					case "startX":
						start.X = int.Parse( xml.Value, CultureInfo.InvariantCulture );
						break;
					case "startY":
						start.Y = int.Parse( xml.Value, CultureInfo.InvariantCulture );
						break;
					case "endX":
						end.X = int.Parse( xml.Value, CultureInfo.InvariantCulture );
						break;
					case "endY":
						end.Y = int.Parse( xml.Value, CultureInfo.InvariantCulture );
						break;
					case "startArrow":
						startArrow = bool.Parse( xml.Value );
						break;
					case "endArrow":
						endArrow = bool.Parse( xml.Value );
						break;
				}
			}

			// The points are set only after every attribute has been read, because each setter
			// rebuilds the bounding box from both points.
			result.Start = start;
			result.End = end;
			result.StartArrow = startArrow;
			result.EndArrow = endArrow;

			Flags flags = null;

			xml.MoveToElement();
			if( !xml.IsEmptyElement ) {
				xml.Read();
				while( xml.NodeType != XmlNodeType.EndElement ) {
					if( xml.NodeType == XmlNodeType.Element && xml.Name == "flags" ) {
						flags = LoadFlags( xml );
					}
					else {
						xml.Skip();
					}
				}
			}

			if( flags != null ) {
				result.SetFlags( flags );
			}

			xml.Skip();
			return result;
		}

		/// <summary>
		/// Gets the graphics path representing the shape.
		/// </summary>
		public override GraphicsPath GraphicsPath {
			get {
				GraphicsPath path = new GraphicsPath();
				path.AddLine( Start, End );
				return path;
			}
		}

		/// <summary>
		/// Draws the element.
		/// </summary>
		/// 
		/// <param name="args">The arguments used to draw the element.</param>
		public override void Draw( DrawElementArgs args ) {
			if( args.DrawFlags ) {
				DrawHighlightFlags( args.Graphics, args.ClipRectangle );
			}

			// A pen width of 100 is in page units; the arrow caps are scaled to the pen width, so
			// each one is 3 widths wide and 3 widths long.
			Pen pen = new Pen( LineColor, 100 );
		
			if( fStartArrow ) {
				pen.CustomStartCap = new AdjustableArrowCap( 3, 3 );
			}
			if( fEndArrow ) {
				pen.CustomEndCap = new AdjustableArrowCap( 3, 3 );
			}
			args.Graphics.DrawLine( pen, Start, End );

			DrawSelection( args.Graphics, args.ClipRectangle, args.Selection, args.HighlightElementColor );
			
			if( args.DrawFlags ) {
				DrawFlags( args.Graphics, args.ClipRectangle );
			}
		}

		/// <summary>
		/// Saves the <see cref="LineElement"/> to an XML stream.
		/// </summary>
		/// 
		/// <param name="xml">The XML stream to which to write.</param>
		public override void Save( XmlWriter xml ) {
			lock( SyncRoot ) {
				xml.WriteStartElement( "line" );
				SaveBaseAttributes( xml );
				xml.WriteAttributeString( "startX", fStart.X.ToString(CultureInfo.InvariantCulture) );
				xml.WriteAttributeString( "startY", fStart.Y.ToString(CultureInfo.InvariantCulture) );
				xml.WriteAttributeString( "endX", fEnd.X.ToString(CultureInfo.InvariantCulture) );
				xml.WriteAttributeString( "endY", fEnd.Y.ToString(CultureInfo.InvariantCulture) );
				// Arrow attributes are written only when they are true, and a missing attribute
				// loads as false.
				if( fStartArrow ) {
					xml.WriteAttributeString( "startArrow", fStartArrow.ToString(CultureInfo.InvariantCulture) );
				}
				if( fEndArrow ) {
					xml.WriteAttributeString( "endArrow", fEndArrow.ToString(CultureInfo.InvariantCulture) );
				}
				SaveFlags( xml );
				xml.WriteEndElement();
			}
		}

		/// <summary>
		/// Gets the snap points on the element.
		/// </summary>
		/// 
		/// <returns>An array of snap points.</returns>
		public override Point[] GetSnapPoints() {
			lock( SyncRoot ) {
				return new Point[] { fStart, fEnd };
			}
		}

		/// <summary>
		/// Performs alignment of the element with respect to the page's guides and flags.
		/// </summary>
		protected internal override void AlignWithPage() {
			// check if the vertexes are near the snap points
			// then move the vertex to that snap point

			const int rangeW = 150;

			Point start = Start, end = End;
			bool hasStart = false, hasEnd = false;

			// first, the flags
			if( !hasStart ) {
				// Snapping to a shape point moves both coordinates at once, and only when the
				// point lies within rangeW on both axes.
				Point snap = FindSnapShapePosition( start );
				if( Math.Abs( (long)snap.X - start.X ) < rangeW && Math.Abs( (long)snap.Y - start.Y ) < rangeW ) {
					start.X = snap.X;
					start.Y = snap.Y;
					hasStart = true;
				}
			}

			if( !hasEnd ) {
				Point snap = FindSnapShapePosition( end );
				if( Math.Abs( (long)snap.X - end.X ) < rangeW && Math.Abs( (long)snap.Y - end.Y ) < rangeW ) {
					end.X = snap.X;
					end.Y = snap.Y;
					hasEnd = true;
				}
			}

			// now, with the page
			if( !hasStart ) {
				// Page snapping works on each axis separately, so one coordinate may snap while
				// the other stays free, and either one counts as snapped.
				Point snap = FindSnapPagePosition( start );
				if( Math.Abs( (long)snap.X - start.X ) < rangeW ) {
					start.X = snap.X;
					hasStart = true;
				}
				if( Math.Abs( (long)snap.Y - start.Y ) < rangeW ) {
					start.Y = snap.Y;
					hasStart = true;
				}
			}

			if( !hasEnd ) {
				Point snap = FindSnapPagePosition( end );
				if( Math.Abs( (long)snap.X - end.X ) < rangeW ) {
					end.X = snap.X;
					hasEnd = true;
				}
				if( Math.Abs( (long)snap.Y - end.Y ) < rangeW ) {
					end.Y = snap.Y;
					hasEnd = true;
				}
			}


			// okay now we do the straighteningness bits.
			// thing is, we have to do that only if one of the end points hasn't already been set

			double angleD = Math.Atan2( end.Y - start.Y, end.X - start.X );
			if( angleD < 0 ) {
				angleD += Math.PI * 2;
			}

			// For example a drag of 100 right and 98 down gives about 0.78 radians, times 16 over
			// π is about 3.99, which rounds to 4 and falls in the diagonal case.
			int angleI = (int)Math.Round( angleD / Math.PI * 16 );

			// Only the exact sector numbers listed are straightened; any angle rounding to another
			// sector is left as drawn.
			switch( angleI ) {
				case 0:
				case 16:
				case 32:
					// horizontal
					if( !hasStart && !hasEnd ) {
						// When neither end has snapped, both move to the mean Y so the line stays
						// centred on where it was drawn.
						start.Y = end.Y = ( start.Y + end.Y ) / 2;
					}
					else if( !hasStart ) {
						// An end that has already snapped keeps its place, and only the free end
						// is moved to line up with it.
						start.Y = end.Y;
					}
					else if( !hasEnd ) {
						end.Y = start.Y;
					}
					break;
				case 8:
				case 24:
					// vertical
					if( !hasStart && !hasEnd ) {
						end.X = start.X = ( start.X + end.X ) / 2;
					}
					else if( !hasStart ) {
						start.X = end.X;
					}
					else if( !hasEnd ) {
						end.X = start.X;
					}
					break;
				case 4:
				case 20:
					// downish
					if( Math.Abs( end.X - start.X ) > Math.Abs( end.Y - start.Y ) ) {
						if( !hasEnd ) {
							end.Y = start.Y + end.X - start.X;
						}
						else if( !hasStart ) {
							start.Y = end.Y + start.X - end.X;
						}
					}
					else {
						if( !hasEnd ) {
							end.X = start.X + end.Y - start.Y;
						}
						else if( !hasStart ) {
							start.X = end.X + start.Y - end.Y;
						}
					}
					break;
				case 12:
				case 28:
					// upish
					if( Math.Abs( end.X - start.X ) > Math.Abs( end.Y - start.Y ) ) {
						if( !hasEnd ) {
							end.Y = start.Y - end.X + start.X;
						}
						else if( !hasStart ) {
							start.Y = end.Y - start.X + end.X;
						}
					}
					else {
						if( !hasEnd ) {
							end.X = start.X - end.Y + start.Y;
						}
						else if( !hasStart ) {
							start.X = end.X - start.Y + end.Y;
						}
					}
					break;
			}

			// Start is assigned before End, and each setter rebuilds the bounding box from both
			// points, so the box is only final after the second assignment.
			Start = start;
			End = end;
		}

		/// <summary>
		/// An end that sits on the top-left, top-right or bottom-right corner of the old box moves
		/// to the same corner of the new box; any other point, including one off every corner, goes
		/// to the bottom-left.
		/// </summary>
		private Point MapCorner( Rectangle newRectangle, Rectangle oldRectangle, Point oldPoint ) {
			if( oldPoint == new Point( oldRectangle.Left, oldRectangle.Top ) ) {
				return new Point( newRectangle.Left, newRectangle.Top );
			}
			else if( oldPoint == new Point( oldRectangle.Right, oldRectangle.Top ) ) {
				return new Point( newRectangle.Right, newRectangle.Top );
			}
			else if( oldPoint == new Point( oldRectangle.Right, oldRectangle.Bottom ) ) {
				return new Point( newRectangle.Right, newRectangle.Bottom );
			}
			else {
				return new Point( newRectangle.Left, newRectangle.Bottom );
			}
		}

		/// <summary>
		/// Clones the <see cref="LineElement"/>.
		/// </summary>
		/// 
		/// <returns>The clone.</returns>
		public override object Clone() {
			LineElement result = new LineElement( Page, BoundingBox );
			result.LineColor = LineColor;
			result.FillColor = FillColor;
			result.Start = Start;
			result.End = End;
			result.StartArrow = StartArrow;
			result.EndArrow = EndArrow;

			return result;
		}
	}

	/// <summary>
	/// A fill element.
	/// </summary>
	internal class FillElement : ShapeElement {
		/// <summary>
		/// Initializes a new <see cref="FillElement"/> with the given properties.  <see cref="Rectangle.Empty"/> indicates a new bounding box.
		/// </summary>
		/// 
		/// <param name="page">The page that this element should appear within.</param>
		/// <param name="boundingBox">The bounding box of the element.</param>
		public FillElement( Page page, Rectangle boundingBox ) : base( page, boundingBox ) {
		}

		/// <summary>
		/// Draws the element.
		/// </summary>
		/// 
		/// <param name="args">The arguments used to draw the element.</param>
		public override void Draw( DrawElementArgs args ) {
			// This element is never drawn or saved; any attempt to do either throws.
			throw new InvalidOperationException( "FillShape is a temporary shape" );
		}

		/// <summary>
		/// Saves the <see cref="FillElement"/> to an XML stream.
		/// </summary>
		/// 
		/// <param name="xml">The XML stream to which to write.</param>
		public override void Save( XmlWriter xml ) {
			throw new InvalidOperationException( "FillShape is a temporary shape" );
		}

		/// <summary>
		/// Clones the <see cref="FillElement"/>.
		/// </summary>
		/// 
		/// <returns>The clone.</returns>
		public override object Clone() {
			return new FillElement( Page, BoundingBox );
		}
	}

}
