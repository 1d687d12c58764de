/*
 * A mutable value type that places a caret by a location plus an ascent and a descent. X and Y
 * write straight into the stored point. Equality compares all four numbers, while the hash uses
 * only the location. Placements that differ only in ascent or descent therefore share a hash,
 * which still agrees with Equals.
 */
using System;
using System.Drawing;

namespace Garviria.Ink.Scribble
{
	public struct CaretPlacement
	{
		private Point fLocation;
		private int fAscent;
		private int fDescent;

		public Point Location
		{
			get { return fLocation; }
			set { fLocation = value; }
		}

		public int Ascent
		{
			get { return fAscent; }
			set { fAscent = value; }
		}

		public int Descent
		{
			get { return fDescent; }
			set { fDescent = value; }
		}

		public CaretPlacement(Point location, int ascent, int descent)
		{
			fLocation = location;
			fAscent = ascent;
			fDescent = descent;
		}

		public CaretPlacement(int x, int y, int ascent, int descent)
			: this(new Point(x, y), ascent, descent)
		{
		}

		/// <summary>
		/// These work on the field rather than the Location property, so setting X or Y changes
		/// this struct's own point instead of a returned copy.
		/// </summary>
		public int X { get { return fLocation.X; } set { fLocation.X = value; } }
		public int Y { get { return fLocation.Y; } set { fLocation.Y = value; } }

		public override bool Equals(object obj)
		{
			// A boxed value of any other type, or null, is never equal.
			if (obj is CaretPlacement)
			{
				CaretPlacement o = (CaretPlacement)obj;
				return Location.X == o.Location.X
					&& Location.Y == o.Location.Y
					&& Ascent == o.Ascent
					&& Descent == o.Descent;
			}
			return false;
		}

		public static bool operator ==(CaretPlacement a, CaretPlacement b)
		{
			return a.Equals(b);
		}

		public static bool operator !=(CaretPlacement a, CaretPlacement b)
		{
			return !a.Equals(b);
		}

		public override int GetHashCode()
		{
			return fLocation.GetHashCode();
		}
	}
}
