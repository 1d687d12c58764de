using System;
using System.Collections;
using System.Drawing;
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// A class to draw a logical page.
	/// </summary>
	public class Renderer
	{
		/// <summary>
		/// A vertical span of content with a penalty for cutting through it, used to choose page
		/// breaks.
		/// </summary>
		private class ContentRectangle
		{
			private int    fScore;
			private int    fTop;
			private int    fBottom;
			private string fWhat;

			public ContentRectangle(int top, int bottom, int score, String what)
			{
				fTop = top;
				fBottom = bottom;
				fScore = score;
				fWhat = what;
			}

			public int Score { get { return fScore; } }
			public int Top { get { return fTop; } }
			public int Bottom { get { return fBottom; } }
			public string What { get { return fWhat; } }
		}
		
		private Document fDocument;
		private StationeryRenderer fStationeryRenderer = new StationeryRenderer();
		private bool fRenderTitle = true;

		/// <summary>
		/// Initializes a new instance of the Renderer class.
		/// </summary>
		public Renderer()
		{
		}

		/// <summary>
		/// Initializes a new instance of the Renderer class with the specified document.
		/// </summary>
		public Renderer(Document document)
		{
			fDocument = document;
		}

		/// <summary>
		/// The document that is rendered by the renderer.
		/// </summary>
		public Document Document
		{
			get { return fDocument; }
			set { fDocument = value; }
		}

		/// <summary>
		/// Gets/Sets the stationery renderer use to render the format of a page. 
		/// If null, the default renderer is used.
		/// </summary>
		public StationeryRenderer StationeryRenderer
		{
			get { return fStationeryRenderer; }
			set { fStationeryRenderer = value; }
		}

		/// <summary>
		/// Specifies whether the title (date/name) is rendered on the first page. Defaults to true. 
		/// </summary>
		public bool RenderStationeryTitle
		{
			get { return fRenderTitle; }
			set { fRenderTitle = value; }
		}

		/// <summary>
		/// Returns array of physical pages and the logical page
		/// </summary>
		public Rectangle[] GetPhysicalPages(Int32 logicalPage, Size firstPageSize, Size otherPagesSize)
		{
			Page page = fDocument.Pages[logicalPage];

			ArrayList physicalPageList = new ArrayList();

			Rectangle candidatePage = Rectangle.Empty;
			candidatePage.Width = firstPageSize.Width;
			candidatePage.Height = firstPageSize.Height;

			// The physical pages should range over either the stationery or the content, whichever is larger
			int targetHeight = Math.Max(page.Stationery.MinHeight,page.Size.Height);

			int top = 0;
			while(true)
			{
				// Get candidate page with proper aspect ratio
				int candidateWidth = page.Stationery.MinWidth;

				// Some print screen files may not have a well defined width
				if(candidateWidth == 0)
					candidateWidth = firstPageSize.Width;
				// The page is scaled down to fit the paper and never up. For example, a paper
				// width of 8000 with a stationery width of 16000 gives a scale of 0.5, so a paper
				// height of 10000 covers 20000 page units.
				float scale = (float) candidatePage.Width / candidateWidth;
				scale = Math.Min(scale,1.0F); // don't scale up...
				int deviceHeight = (int) (candidatePage.Height / scale);
				int deviceWidth  = (int) (candidatePage.Width / scale);

				// Given top
				Rectangle candidate = candidatePage;
				candidate.Y = top;
				candidate.Height = deviceHeight;
				candidate.Width = deviceWidth;

				// Are we done?
				if(top + deviceHeight >= targetHeight)
				{	
					physicalPageList.Add(candidate);
					break;
				}

				// Add a new physical page
				int candidateHeight = deviceHeight;

				// Compute content bottoms, sort, then score the top and bottom 
				ArrayList contentRectangles = GetContentRectangles(page);
				// The candidate's own top and bottom become break positions, so there is always at
				// least one score.
				contentRectangles.Add(new ContentRectangle(candidate.Top,candidate.Bottom,0,"Physical Page"));

				Hashtable contentScores = ScoreCandidates(contentRectangles,candidate.Top,candidate.Bottom);

				int bestScore = GetBestScore(contentScores);

				// Use the default height unless this is the first page
				if(firstPageSize.Height < otherPagesSize.Height && candidatePage.Height == firstPageSize.Height && (int) contentScores[bestScore] <= -800)
					candidateHeight = 0;
				else
				{
					candidateHeight = bestScore - candidate.Top;
					// A break at the candidate top would not move forward, so the full height is
					// used instead.
					if(candidateHeight == 0)
						candidateHeight= deviceHeight;
				}


				candidate.Height = candidateHeight;
				physicalPageList.Add(candidate);

				top = candidate.Bottom;
				candidatePage = Rectangle.Empty;
				candidatePage.Width = otherPagesSize.Width;
				candidatePage.Height = otherPagesSize.Height;
			}

			return (Rectangle[]) physicalPageList.ToArray(typeof(Rectangle));
		}

		private ArrayList GetContentRectangles(Page page)
		{
			ArrayList list = new ArrayList();

			// Weights for cutting through content: ink and text lines 800, ink drawing 600, other
			// draw elements 500, paragraphs 200.
			list.Add(new ContentRectangle(0,page.Height,0,"Page"));

			if(page.IBinder != null)
				list.Add(new ContentRectangle(0,page.IBinder.Height,800,"IBinder"));

			foreach(Element element in page.InkElements)
			{
				if(element is InkParagraphElement)
				{
					list.Add(new ContentRectangle(element.BoundingBox.Top,element.BoundingBox.Bottom, 200, "Ink Paragraph"));
					foreach(Element line in element.Elements)
						list.Add(new ContentRectangle(line.BoundingBox.Top,line.BoundingBox.Bottom, 800, "Ink Line"));
				}
				else
				{
					list.Add(new ContentRectangle(element.BoundingBox.Top,element.BoundingBox.Bottom, 600, "Ink Drawing"));
				}
			}

			foreach(DrawElement element in page.DrawElements)
			{
				if(element is TextElement)
				{
					list.Add(new ContentRectangle(element.BoundingBox.Top,element.BoundingBox.Bottom, 200, "Text Element"));
					TextElement textElement = element as TextElement;
					for(int i = 0; i < textElement.Lines; i++)
					{
						Rectangle lineRect = textElement.GetLineBoundingBox(i);
						list.Add(new ContentRectangle(lineRect.Top,lineRect.Bottom, 800, "Text Line"));
					}
				}else
					list.Add(new ContentRectangle(element.BoundingBox.Top,element.BoundingBox.Bottom, 500, "Draw Element"));
			}
			return list;
		}
			
		/// <summary>
		/// Scores each distinct content edge that lies inside the candidate page; for equal
		/// positions the first rectangle scored wins.
		/// </summary>
		private Hashtable ScoreCandidates(ArrayList contentRectangles, int top, int bottom)
		{
			Hashtable scores = new Hashtable(); 
			foreach(ContentRectangle rect in contentRectangles)
			{
				if(rect.Top >= top && rect.Top <= bottom && scores[rect.Top] == null)
					scores.Add(rect.Top,Score(contentRectangles,rect.Top) + OffsetScore(top,bottom,rect.Top));
				if(rect.Bottom >= top && rect.Bottom <= bottom && scores[rect.Bottom] == null)
					scores.Add(rect.Bottom,Score(contentRectangles,rect.Bottom) + OffsetScore(top,bottom,rect.Bottom));
			}

			return scores;
		}

		private int OffsetScore(int top, int bottom, int test)
		{
			// Ranges from 0 at the candidate bottom to -1000 at its top, favouring fuller pages.
			// For example, top 0, bottom 1000 and test 750 give -250.
			return -((bottom - test) * 1000 ) / (bottom - top);
		}

		private int Score(ArrayList contentRectangles, int position)
		{
			int score = 0;
			foreach(ContentRectangle rect in contentRectangles)
			{
				// Assumes a valid position will never be at the top or bottom of
				// a content rectangle
				if(rect.Top < position && rect.Bottom > position)
					score += rect.Score;
			}
			return -score;
		}

		/// <summary>
		/// Returns the position with the highest score; ties go to whichever the hashtable lists
		/// first.
		/// </summary>
		private int GetBestScore(Hashtable scores)
		{
			int bestPosition = 0;
			int bestScore = Int32.MinValue;
			foreach(DictionaryEntry entry in scores)
			{
				if( (int)entry.Value > bestScore)
				{
					bestScore = (int)entry.Value;
					bestPosition = (int)entry.Key;
				}
			}
			return bestPosition;
		}

		/// <summary>
		/// Draw the specified page of the document, clipped to the clip rectangle.
		/// </summary>
		public void Draw(Graphics graphics, Int32 logicalPage, Rectangle clipRectangle, Size extent)
		{
			if(logicalPage < 0 || logicalPage >= fDocument.Pages.Count)
				return;

			Page page = fDocument.Pages[logicalPage];

			// Set clipping rectangle
			Region origrgn = graphics.Clip;
			Region rgn = new Region(clipRectangle);
			graphics.Clip = rgn;
			graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

			// Draw the stationery
			fStationeryRenderer.RenderTitle = fRenderTitle && (logicalPage == 0);
			fStationeryRenderer.Stationery = page.Stationery;
			fStationeryRenderer.TitleDate = fDocument.Date;
			fStationeryRenderer.Draw(graphics,clipRectangle,extent);

			// Draw the ibinder
			if (page.IBinder != null)
				page.IBinder.Draw(graphics,clipRectangle,Point.Empty,Point.Empty);

			// Draw the draw elements
			DrawElementArgs drawArgs = new DrawElementArgs(graphics,clipRectangle);
			foreach(DrawElement drawElement in page.DrawElements)
			{
				if(!clipRectangle.IntersectsWith(drawElement.BoundingBox))
					continue;
				drawElement.Draw(drawArgs);
			}

			// Draw the ink
			graphics.Clip = origrgn;
			Microsoft.Ink.Ink ink;
			if(clipRectangle.Contains(page.Ink.GetBoundingBox()))
				ink = page.Ink;
			else
			{
				// The clone is clipped, leaving the page's own ink untouched.
				ink = page.Ink.Clone();
				ink.Clip(clipRectangle);
			}

			Microsoft.Ink.Renderer r = new Microsoft.Ink.Renderer();
			r.SetViewTransform(graphics.Transform);
			// Ink is drawn in HIMETRIC, 2540 units per inch, so it is scaled to the device
			// resolution.
			r.Scale(2540/graphics.DpiX,2540/graphics.DpiY);
			r.Draw(graphics,ink.Strokes);
		}	
	}
}
