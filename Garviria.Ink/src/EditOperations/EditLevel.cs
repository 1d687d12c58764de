/*
 * Shifts the paragraph level of a text range by a signed delta, as an undoable edit. Do reads the
 * range from the selection and stores the page, text element, start, length and delta. It then
 * applies the shift. Undo applies the negated delta to that same stored range and Redo applies the
 * delta again, so Do must run first.
 */
using System;

namespace Garviria.Ink.EditOperations
{
	internal class EditLevel : EditOperation
	{
	    Scribble.Scribble fScribble;
		Scribble.ScribbleSelection fSelection;
		Scribble.Page fPage;
		TextElement fText;
		int fCursor;
		int fLength;
		int fDelta;
		
		public EditLevel( Scribble.Scribble scribble )
			: base( scribble )
		{
		    fScribble = scribble;
		}
		
		/// <summary>
		/// The selection passed in is ignored; the range stored by Do is used instead.
		/// </summary>
		public override Selection Undo( Selection selection )
		{
			return Apply( fDelta * -1 );
		}
		
		public override Selection Redo( Selection selection )
		{
			return Apply( fDelta );
		}
		
		public Selection Do( Selection selection, int delta )
		{
			fSelection = selection as Scribble.ScribbleSelection;
			fDelta = delta;
			if ( fSelection is Scribble.ElementSelection )
			{
				Scribble.ElementSelection eSelection = fSelection as Scribble.ElementSelection;
				if ( eSelection.Count > 0 && eSelection[0].Count > 0 && eSelection[0][0].Count > 0 )
				{
					fPage = eSelection[0].Page;
					fText = eSelection[0][0].Element as TextElement;
					// The range starts at the smaller of cursor and anchor, so cursor 10 with
					// anchor 4 gives start 4 and length 6.
					fCursor = Math.Min( eSelection.Cursor, eSelection[0][0][0].Anchor );
					fLength = Math.Abs( eSelection.Cursor - eSelection[0][0][0].Anchor );
				}
			}
			else if ( fSelection.IsEmpty && fSelection.CursorElement != null )
			{
				fPage = fSelection.CursorPage;
				fText = fSelection.CursorElement;
				fCursor = fSelection.Cursor;
				fLength = 0;		// Will be extended below.
			}
			
			// No text element was found in either kind of selection, so nothing is shifted.
			if ( fText == null )
				return selection;
			// Extend selection through subordinate paragraphs
			int i = fText.GetCursorParagraph( Math.Min( fCursor+fLength, fText.Length ) ).Index;
			// The paragraph holding the range end, clamped to the text length, sets the base
			// level. Each following paragraph with a deeper level is pulled in. With levels
			// 0,1,2,0 and the end in the first paragraph, i stops at 3 and the length reaches the
			// end of paragraph 2.
			int oldLevel = fText.GetParagraphLevel( i );
			for ( i++; i < fText.Paragraphs && fText.GetParagraphLevel( i ) > oldLevel; i++ )
				continue;
			fLength = fText.GetEndOfParagraphCursor( i-1 ) - fCursor;
			
			return Apply( fDelta );
		}
		
		private Selection Apply( int delta )
		{
			if ( fText == null )
				return fSelection;
		    // Invalidating both before and after the shift redraws the old bounds and the new
		    // ones, which can differ in size.
		    fScribble.InternalInvalidate( fPage, fText.BoundingBoxWithAdornments );
			fText.ShiftLevel( fCursor, fLength, delta );
			fScribble.InternalInvalidate( fPage, fText.BoundingBoxWithAdornments );
			fPage.UpdateSize();
		    fScribble.InternalChanged();
			return fSelection;
		}
	}

}
