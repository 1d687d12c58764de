/*
 * Holds the cursor state that the page, element and binder selections build on: a cursor page, an
 * optional text element with a cursor index, and a caret location. Its own factories make
 * caret-only selections, one of which centres the caret on a text element's box. SelectionTypes
 * returns None here, and subclasses override it to report what they contain.
 */
using System;
using System.Drawing;

namespace Garviria.Ink.Scribble
{
	public class ScribbleSelection : Selection
	{
		private Page fCursorPage;
		private TextElement fCursorElement;
		private int fCursor;
		private Point fCaretLocation;

		protected ScribbleSelection(Page cursorPage,
			TextElement cursorElement,
			int cursor,
			Point caretLocation
			)
		{
			fCursorPage = cursorPage;
			fCursorElement = cursorElement;
			fCursor = cursor;
			fCaretLocation = caretLocation;
		}

		public static ScribbleSelection CreateSelection(Page cursorPage,
			Point caretLocation
			)
		{
			return new ScribbleSelection(cursorPage, null, 0, caretLocation);
		}

		public static ScribbleSelection CreateSelection(Page cursorPage,
			TextElement cursorElement,
			int cursor
			)
		{
			// The caret takes the integer midpoint of the element's box, so a box at (0,0) sized
			// 5x5 gives (2,2).
			Rectangle rect = cursorElement.BoundingBox;
			Point caret = new Point(
				rect.X + rect.Width / 2,
				rect.Y + rect.Height / 2
				);
			return new ScribbleSelection(cursorPage, cursorElement, cursor, caret);
		}

		public Page CursorPage
		{
			get { return fCursorPage; }
		}

		public TextElement CursorElement
		{
			get { return fCursorElement; }
		}

		public int Cursor
		{
			get { return fCursor; }
		}

		public Point CaretLocation
		{
			get { return fCaretLocation; }
		}

		public virtual SelectionTypes SelectionTypes
		{
			get { return SelectionTypes.None; }
		}

		/// <summary>
		/// This is true only when both selections report IsEmpty, so a selection holding items
		/// never equals a bare caret selection.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj is ScribbleSelection)
			{
				ScribbleSelection selection = obj as ScribbleSelection;
				// The page and element must be the same objects. The caret locations are compared
				// as boxed Points, so equal coordinates are enough.
				return
					object.ReferenceEquals(fCursorPage, selection.fCursorPage)
					&& object.ReferenceEquals(fCursorElement, selection.fCursorElement)
					&& fCursor == selection.fCursor
					&& object.Equals(fCaretLocation, selection.fCaretLocation)
					//
					//Must be empty
					//
					&& IsEmpty && selection.IsEmpty
					;
			}
			return false;
		}

		public override int GetHashCode()
		{
			// Hashing only the cursor page agrees with Equals here and in the subclasses that
			// inherit it.
			return fCursorPage.GetHashCode();
		}
	}
}
