/*
 * Holds one ink word: its strokes, its recognition alternates (the first serves as its text when
 * converting) and its bounding box in ink space units.
 */
using Microsoft.Ink;

namespace Garviria.Ink {
	/// <summary>
	/// Summary description for InkTextWord.
	/// </summary>
	internal class InkTextWord
	{
		public readonly Microsoft.Ink.Ink Ink;
		public readonly string[] Recognition;
		public readonly System.Drawing.Rectangle BoundingBox;

		public InkTextWord(Microsoft.Ink.Ink ink, string[] recognition, System.Drawing.Rectangle boundingBox)
		{
			this.Ink = ink;
			this.Recognition = recognition;
			this.BoundingBox = boundingBox;
		}
	}
}
