/*
 * One line laid out by InkTextFormatter.Format, split into leading whitespace (A), text from first
 * to last word (B) and trailing whitespace (C), with a character count and pixel width for each.
 */
namespace Garviria.Ink
{
	/// <summary>
	/// Summary description for InkTextLine.
	/// </summary>
	internal class InkTextLine
	{
		public readonly int LengthA;
		public readonly int LengthB;
		public readonly int LengthC;

		public readonly int WidthA;
		public readonly int WidthB;
		public readonly int WidthC;

		public InkTextLine(int lengthA, int lengthB, int lengthC, int widthA, int widthB, int widthC)
		{
			LengthA = lengthA;
			LengthB = lengthB;
			LengthC = lengthC;
			WidthA = widthA;
			WidthB = widthB;
			WidthC = widthC;
		}

		public int Length
		{
			get { return LengthA + LengthB + LengthC; }
		}

		public int Width
		{
			get { return WidthA + WidthB + WidthC; }
		}
	}
}
