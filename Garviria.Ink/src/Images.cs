/*
 * Cuts one embedded image strip into equal square tiles and exposes each tile as a named static
 * property. The static constructor runs once, before the first property read; it loads the strip,
 * cuts it left to right and stores the tiles in a shared array. Each property returns the tile at
 * a fixed index, so the property's meaning depends on where its picture sits in the strip. Every
 * read of a property returns the same shared Image object, not a new copy.
 */
using System;
using System.Drawing;

namespace Garviria.Ink
{
	/// <summary>
	/// Provides access to the various images.
	/// </summary>
	public sealed class Images
	{
		/// <summary>
		/// Tiles in strip order, left to right; filled once by the static constructor and never
		/// replaced.
		/// </summary>
		private static Image[] images;

		/// <summary>
		/// Instances are never needed, because every member is static.
		/// </summary>
		private Images()
		{
		}

		static Images()
		{
			// Loads the manifest resource named Images.png, scoped to the namespace of Images,
			// from the assembly that defines Images.
			Bitmap imageFile = new Bitmap(typeof(Images), "Images.png");
			// Tiles are square, with a side equal to the strip height, so the count is width
			// divided by height using integer division. For example, a 1296 by 16 strip yields 81
			// tiles. Any leftover columns narrower than one tile are dropped.
			int imageCount = imageFile.Width / imageFile.Height;
			images = new Image[imageCount];

			// The crop window starts at the left edge and covers exactly one tile.
			Rectangle cropRect = new Rectangle(0, 0, imageFile.Height, imageFile.Height);
			for (int i = 0; i < imageCount; i++)
			{
				// Copies the window's pixels into a separate bitmap with the strip's pixel format.
				images[i] = imageFile.Clone(cropRect, imageFile.PixelFormat);
				// Moves the window right by one tile width, which equals the strip height, ready
				// for the next tile.
				cropRect.X += imageFile.Height;
			}
		}

		/// <summary>
		/// The tile at index 0 is the leftmost picture in the strip; each following index is the
		/// next tile to the right.
		/// </summary>
		public static Image Pen {get {return images[0];}}
		public static Image Highlighter {get {return images[1];}}
		public static Image Eraser {get {return images[2];}}
		public static Image Lasso {get {return images[3];}}
		public static Image Mouse {get {return images[4];}}

		public static Image ExtendDown {get {return images[5];}}
		public static Image ExtendRight {get {return images[6];}}
		public static Image InsertSpace {get {return images[7];}}

		/// <summary>
		/// Index 8 is skipped, so no property exposes the ninth tile.
		/// </summary>
		public static Image ColorBlack {get {return images[9];}}
		public static Image ColorGray {get {return images[10];}}
		public static Image ColorNavy {get {return images[11];}}
		public static Image ColorBlue {get {return images[12];}}
		public static Image ColorGreen {get {return images[13];}}
		public static Image ColorPurple {get {return images[14];}}
		public static Image ColorRed {get {return images[15];}}
		public static Image ColorOrange {get {return images[16];}}
		public static Image ColorYellow {get {return images[17];}}
		public static Image ColorLime {get {return images[18];}}
		public static Image ColorAqua {get {return images[19];}}
		public static Image ColorFuchsia {get {return images[20];}}
		public static Image ColorCustom1 {get {return images[21];}}
		public static Image ColorCustom2 {get {return images[22];}}
		public static Image ColorCustom3 {get {return images[23];}}
		public static Image ColorCustom4 {get {return images[24];}}
		public static Image Palette {get {return images[25];}}

		public static Image EraserSmall {get {return images[26];}}
		public static Image EraserMedium {get {return images[27];}}
		public static Image EraserLarge {get {return images[28];}}
		public static Image EraserStroke {get {return images[29];}}

		public static Image Delete {get {return images[30];}}
		public static Image Undo {get {return images[31];}}
		public static Image Redo {get {return images[32];}}
		public static Image Cut {get {return images[33];}}
		public static Image Copy {get {return images[34];}}
		public static Image Paste {get {return images[35];}}
		public static Image Stop {get {return images[36];}}
		public static Image Close {get {return images[37];}}
		public static Image Search {get {return images[38];}}

		// The standard file toolbar
		public static Image New {get {return images[39];}}
		public static Image Open {get {return images[40];}}
		public static Image Save {get {return images[41];}}
		public static Image Print {get {return images[42];}}

		// The standard zoom toolbar
		public static Image ZoomIn {get {return images[43];}}
		public static Image ZoomOut {get {return images[44];}}
		public static Image PreviousPage {get {return images[45];}}
		public static Image NextPage {get {return images[46];}}

		public static Image Bold {get {return images[47];}}
		public static Image Italic {get {return images[48];}}
		public static Image Underline {get {return images[49];}}
		public static Image AlignLeft {get {return images[50];}}
		public static Image AlignCenter {get {return images[51];}}
		public static Image AlignRight {get {return images[52];}}
		public static Image AlignFull {get {return images[53];}}
		public static Image Bullets {get {return images[54];}}
		public static Image Numbered {get {return images[55];}}
		public static Image SendToBack {get {return images[56];}}
		public static Image BringToFront {get {return images[57];}}

		public static Image Rectangle {get {return images[58];}}
		public static Image Ellipse {get {return images[59];}}
		public static Image Triangle {get {return images[60];}}
		public static Image Yield {get {return images[61];}}
		public static Image Diamond {get {return images[62];}}
		public static Image Line {get {return images[63];}}
		public static Image Arrow {get {return images[64];}}
		public static Image Star {get {return images[65];}}
		public static Image Shapes {get {return images[66];}}

		// Scribble specific images
		public static Image Flag {get {return images[67];}}
		public static Image Convert {get {return images[68];}}
		public static Image UpArrow {get {return images[69];}}
		public static Image DownArrow {get {return images[70];}}

		public static Image MediaStart {get {return images[71];}}
		public static Image MediaRewind {get {return images[72];}}
		public static Image MediaPlay {get {return images[73];}}
		public static Image MediaPause {get {return images[74];}}
		public static Image MediaStop {get {return images[75];}}
		public static Image MediaFastForward {get {return images[76];}}
		public static Image MediaEnd {get {return images[77];}}
		public static Image MediaRecord {get {return images[78];}}

		public static Image Gear {get {return images[79];}}
		/// <summary>
		/// Index 80 is the highest used, so the strip must hold at least 81 tiles; a property whose
		/// index is past the end throws IndexOutOfRangeException when it is read.
		/// </summary>
		public static Image GearCheck {get {return images[80];}}
	}
}
