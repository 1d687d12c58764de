/*
 * Holds the place a search last stopped at: a page, an element on it, a rectangle, a character
 * range and a set of stroke ids, each exposed as a settable property. Constructors fill in what
 * they are given. Those without a StrokeIds argument build one from the page's ink ids, and the
 * page-and-element one takes its box from the element's bounding box. An unset box stays
 * Rectangle.Empty and an unset range stays 0,0, while the parameterless constructor leaves page,
 * element and stroke ids null.
 */
using System;
using System.Drawing;
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// A class used to keep track of the last cursor position for find.
	/// </summary>
	public class FindCursor
	{
		private Page fPage;
		private Element fElement;
		private Rectangle fBox = Rectangle.Empty;
		private CursorRange fRange = new CursorRange( 0, 0 );
		private StrokeIds fStrokeIds;

		public FindCursor()
		{
		}
		
		public FindCursor( Page page )
		{
			fPage = page;
			fStrokeIds = new StrokeIds( page.InkIds );
		}
		
		public FindCursor( Page page, Element element )
		{
			fPage = page;
			fStrokeIds = new StrokeIds( page.InkIds );
			fElement = element;
			fBox = element.BoundingBox;
		}
		
		public FindCursor( Page page, Element element, Rectangle box )
		{
			fPage = page;
			fStrokeIds = new StrokeIds( page.InkIds );
			fElement = element;
			fBox = box;
		}

		public FindCursor( Page page, Element element, Rectangle box, CursorRange range )
		{
			fPage = page;
			fStrokeIds = new StrokeIds( page.InkIds );
			fElement = element;
			fBox = box;
			fRange = range;
		}
		
		public FindCursor( Page page, Element element, Rectangle box, StrokeIds strokeIds )
		{
			fPage = page;
			fElement = element;
			fBox = box;
			fStrokeIds = strokeIds;
		}
		
		public Page Page
		{
			get { return fPage; }
			set { fPage = value; }
		}
		
		public Element Element
		{
			get { return fElement; }
			set { fElement = value; }
		}
		
		public Rectangle Box
		{
			get { return fBox; }
			set { fBox = value; }
		}
		
		public CursorRange Range
		{
			get { return fRange; }
			set { fRange = value; }
		}
		
		public StrokeIds StrokeIds
		{
			get { return fStrokeIds; }
			set { fStrokeIds = value; }
		}
	}
}
