/*
 * Holds a shape element while it is being placed and pushes each new start or end point straight
 * into it. Line elements take the two points as endpoints. Other shapes get the normalized
 * rectangle between the points, widened to at least 100 by 100, so start (10,10) and end (40,300)
 * give a box at (10,10) sized 100 by 290.
 */
using System;
using System.Resources;
using System.Drawing;
using Microsoft.Ink;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Windows.Forms;

using Garviria.Ink.Dialogs;

namespace Garviria.Ink.Scribble
{
	#region Selection

	/// <summary>
	/// Used as the parameter for the InsertShapeMode object.
	/// </summary>
	public class ShapeMode : WritingInstrumentMode
	{
		public ShapeMode()
		{
			Size = new Size(50, 50);
			this.Attributes.PenTip = PenTip.Ball;
		}
	}

	public class InsertShapeMode : StylusMode
	{
		private Point			fStart;
		private Point			fEnd;
		private ShapeElement	fShape;

		public InsertShapeMode(ShapeElement shape) : base(true)
		{
			fShape = shape;
			// Makes the shape's line color half transparent (alpha 128) while it is being placed.
			shape.LineColor = Color.FromArgb(128, shape.LineColor);
			fStart = Point.Empty;
			fEnd = Point.Empty;
		}

		public ShapeElement	ShapeElement
		{
			get
			{
				return(fShape);
			}
		}

		public Point Start
		{
			get
			{
				return(fStart);
			}

			set
			{
				fStart = value;

				// Point.Empty is (0, 0), so until End is set, setting Start also sets End and the
				// shape starts with zero extent.
				if(fEnd == Point.Empty)
				{
					fEnd = value;
				}

				SetPosition();
			}
		}

		public Point End
		{
			get
			{
				return(fEnd);
			}

			set
			{
				fEnd = value;
				SetPosition();
			}
		}

		private void SetPosition()
		{
			if(fShape is LineElement)
			{
				LineElement		helper = fShape as LineElement;
				helper.Start = fStart;
				helper.End = fEnd;
			}
			else
			{
				Rectangle rectangle = Rectangle.FromLTRB(Math.Min(fStart.X, fEnd.X), Math.Min(fStart.Y, fEnd.Y), Math.Max(fStart.X, fEnd.X), Math.Max(fStart.Y, fEnd.Y));
				rectangle.Width = Math.Max(rectangle.Width, 100);
				rectangle.Height = Math.Max(rectangle.Height, 100);
				fShape.BoundingBox = rectangle;
			}
		}
	}
	#endregion
}
