using System;
using System.Drawing;
using System.IO;
using System.Collections;
using Garviria.Ink.Scribble;
using Microsoft.Ink;

namespace Garviria.Ink.Converters
{
	/// <summary>
	/// A class to import a plain text file into a scribble or export a scribble to plain text.
	/// </summary>
	public sealed class PlainText
	{
		// Private constructor, only static members.
		private PlainText()
		{
		}

		/// <summary>
		/// Exports the note to text.
		/// </summary>
		public static void ExportNote(Garviria.Ink.Note.Document document, Stream stream)
		{
			// Exported text comes from handwriting recognition, so analysis has to finish first.
			document.WaitForBackgroundAnalysis();
			
			// Disposing the writer also closes the caller's stream.
			using(StreamWriter writer = new StreamWriter(stream))
				AddWords(document.Elements,writer);
		}

		/// <summary>
		/// Call to flow a text file into a scribble document using the default font.
		/// </summary>
		public static Document ImportScribble(Stream stream, Size pageSize, ProgressCallback progressCallback)
		{
			return ImportScribble(stream,pageSize,progressCallback,null);
		}

		/// <summary>
		/// Call to flow a text file into a scribble document.
		/// </summary>
		public static Document ImportScribble(Stream stream, Size pageSize, ProgressCallback progressCallback, Font font)
		{
			// Make room for the margins
			pageSize.Width  = Math.Max(pageSize.Width  - 1000,0);
			pageSize.Height = Math.Max(pageSize.Height ,0);

			Document scribbleDocument = new Document();
			Page   scribblePage = new Page(scribbleDocument);
			if(font == null)
				font = new Font("Courier New",10.0F);

			// Text starts at x 1270, y 1000 and wraps at the reduced page width.
			TextElement  textElement = new TextElement(scribblePage,1270,1000,pageSize.Width,new TextAttributes(font));
			
			// Copy from the text file to the scribble till we overfill a page, then start a new page.
			StreamReader reader = new StreamReader(stream);
			String line =reader.ReadLine();
			while(line != null)
			{
				// The callback gets percent read and cancels the import by returning true. A
				// zero-length stream never enters the loop, so there is no divide by zero.
				if(progressCallback != null && progressCallback((int)(reader.BaseStream.Position * 100 / reader.BaseStream.Length) ))
					return null;

				textElement.Insert(textElement.Length,line + "\n",new TextAttributes(font));
				// The line that overflows the page stays on that page; the page is closed after it
				// and a new one is started.
				if(textElement.BoundingBox.Bottom >= pageSize.Height)
				{
					scribblePage.DrawElements.Add(textElement);
					scribblePage.UpdateSize();
					scribbleDocument.Pages.Add(scribblePage);

					Stationery s = scribblePage.Stationery;

					scribblePage = new Page(scribbleDocument);
					// Each new page keeps the stationery of the page before it.
					scribblePage.Stationery = s;

					textElement = new TextElement(scribblePage,1270,1000,pageSize.Width,new TextAttributes(font));
				}

				line = reader.ReadLine();
			}

			// Add the last page
			scribblePage.DrawElements.Add(textElement);
			scribblePage.UpdateSize();
			scribbleDocument.Pages.Add(scribblePage);

			if(progressCallback != null && progressCallback(100))
				return null;
			
			return scribbleDocument;
		}

		/// <summary>
		/// Exports the scribble to text, including all the text in all the pages
		/// </summary>
		public static void ExportScribble(Document document, Stream stream)
		{
			int[] pages = new int[document.Pages.Count];
			for(int i = 0; i < pages.Length; i++)
				pages[i] = i;
			ExportScribble(document,stream,pages);
		}

		/// <summary>
		/// Exports the scribble to text, including all the text in a single page
		/// </summary>
		public static void ExportScribble(Document document, Stream stream, int page)
		{
			ExportScribble(document,stream,new int[] {page});
		}
		
		/// <summary>
		/// Exports the scribble to text, including all the text in the pages specified
		/// </summary>
		public static void ExportScribble(Document document, Stream stream, int[] pages)
		{
			document.WaitForBackgroundAnalysis();
			using(StreamWriter writer = new StreamWriter(stream))
			{
				foreach(int p in pages)
				{
					Page page = document.Pages[p];
					ArrayList all = new ArrayList();
					all.AddRange(page.InkElements.ToArray());
					all.AddRange(page.DrawElements.ToArray());
					// Sorting puts ink and draw elements in one combined reading order before
					// their text is written.
					all.Sort();

					foreach(Element element in all)
					{
						if(element is TextElement)
						{
							TextElement textElement = element as TextElement;
							
							for(int i = 0; i < textElement.Paragraphs; i++)
							{
								int start = textElement.GetStartOfParagraphCursor(i);
								int end = textElement.GetEndOfParagraphCursor(i);
								// Each paragraph is written as one line from its start and end
								// cursors.
								writer.WriteLine(textElement.GetPlainText(start,end - start));
							}
						}
						else if(element is InkParagraphElement)
						{
							AddWords((element as InkParagraphElement).Elements, writer);
						}
					}
				}
			}
		}

		/// <summary>
		/// Walks the element tree depth-first: each recognised word is followed by a space and each
		/// ink line is ended with a newline after its words.
		/// </summary>
		private static void AddWords(Elements elements, StreamWriter writer)
		{
			if (elements == null)
				return;
			foreach(Element element in elements)
			{
				if(element is InkWordElement)
				{
					writer.Write((element as InkWordElement).Text);
					writer.Write(" ");
				}
				AddWords(element.Elements,writer);
				if(element is InkLineElement)
					writer.WriteLine();
			}
		}
	}
}
