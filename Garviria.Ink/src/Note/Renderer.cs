/*
 * Paints a note document: first the stationery, under a clip limited to the requested rectangle,
 * then the document's ink strokes over it. Ink lying wholly inside the rectangle is drawn
 * directly. Otherwise a clipped clone is drawn, leaving the document's own ink untouched.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Garviria.Ink.Note
{
	public class Renderer
	{
		private Document fDocument;
		private StationeryRenderer fStationeryRenderer = new StationeryRenderer();
		

		public Renderer()
		{
		}
		public Renderer(Document document)
		{
			this.fDocument = document;
		}
		public Document Document
		{
			get { return this.fDocument; }
			set { this.fDocument = value; }
		}
		
		public StationeryRenderer StationeryRenderer
		{
			get { return this.fStationeryRenderer; }
			set { this.fStationeryRenderer = value; }
		}
		
		public void Draw(Graphics graphics, Rectangle clipRectangle, Size extent)
		{
			// The previous clip is kept and restored so the stationery clip does not limit later
			// drawing.
			Region oldRegion = graphics.Clip;
			Region drawingRegion = new Region(clipRectangle);
			graphics.Clip = drawingRegion;
			graphics.SmoothingMode = SmoothingMode.AntiAlias;
			this.fStationeryRenderer.Stationery = this.fDocument.Stationery;
			this.fStationeryRenderer.TitleDate = this.fDocument.Date;
			this.fStationeryRenderer.Draw(graphics, clipRectangle, extent);
			graphics.Clip = oldRegion;

			Microsoft.Ink.Ink ink;
			if (clipRectangle.Contains(this.fDocument.Ink.GetBoundingBox()))
			{
				ink = this.fDocument.Ink;
			}
			else
			{
				ink = this.fDocument.Ink.Clone();
				ink.Clip(clipRectangle);
			}

			Microsoft.Ink.Renderer inkRenderer = new Microsoft.Ink.Renderer();
			inkRenderer.SetViewTransform(graphics.Transform);
			// There are 2540 HIMETRIC ink units per inch, so at 96 DPI each factor is about 26.46.
			inkRenderer.Scale(2540f / graphics.DpiX, 2540f / graphics.DpiY);
			inkRenderer.Draw(graphics, ink.Strokes);
		}
	}
}
