using System;
using Microsoft.Ink;

using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	///	<summary>
	///	Column indent and unindent is implemented as an edit operation.
	///	</summary>
	internal class EditColumn : EditOperation
	{
		private Scribble.Scribble fScribble;
		private ScribbleSelection fSelection;
		private Page fPage;
		private TextElement fText;
		private int fCursor;
		private int fLength;
		private int fDelta;

		///	<summary>
		///	Constructor.
		///	</summary>
		public EditColumn(Scribble.Scribble scribble) : base(scribble)
		{
			fScribble = scribble;
		}

		///	<summary>
		///	Unindent is the undo action.
		///	</summary>
		public override Selection Undo(Selection selection)
		{
			return this.Apply(-1 * fDelta);
		}

		///	<summary>
		///	Indent is the redo action.
		///	</summary>
		public override Selection Redo(Selection selection)
		{
			return this.Apply(fDelta);
		}

		///	<summary>
		///	Construct the starting and ending points for indenting or unindenting then
		///	perform the indent or unindent.
		///	</summary>
		public Selection Do(Selection selection, int delta)
		{
			this.fSelection = selection as ScribbleSelection;
			this.fDelta = delta;
			// An element selection uses the span between its cursor and its first anchor; an empty
			// selection uses the cursor alone with zero length. If neither case applies fText
			// stays null and nothing is done.
			if (fSelection is ElementSelection)
			{
				ElementSelection elementSelection = fSelection as ElementSelection;
				if (elementSelection.Count > 0 && elementSelection[0].Count > 0 && elementSelection[0][0].Count > 0)
				{
					fPage = elementSelection[0].Page;
					fText = elementSelection[0][0].Element as TextElement;
					fCursor = Math.Min(elementSelection.Cursor, elementSelection[0][0][0].Anchor);
					fLength = Math.Abs(elementSelection.Cursor - elementSelection[0][0][0].Anchor);
				}
			}
			else if (fSelection.IsEmpty && fSelection.CursorElement != null)
			{
				fPage = fSelection.CursorPage;
				fText = fSelection.CursorElement;
				fCursor = fSelection.Cursor;
				fLength = 0;
			}
			if (fText == null)
			{
				return fSelection;
			}
			// The range is widened to take in every following paragraph with a deeper column, so
			// child paragraphs shift along with their parent.
			int index = fText.GetCursorParagraph(Math.Min(fCursor + fLength, fText.Length)).Index;
			int column = fText.GetParagraphColumn(index);
			
			for (index = index + 1; index < fText.Paragraphs && fText.GetParagraphColumn(index) > column; index++)
			{
			}
			// The range ends at the last child paragraph; for example a start at column 1 followed
			// by paragraphs at columns 2 and 2 and then 1 covers three paragraphs.
			fLength = fText.GetEndOfParagraphCursor(index - 1) - fCursor;
			
			return Apply(fDelta);
		}

		private Selection Apply(int delta)
		{
			if (fText == null)
			{
				return fSelection;
			}
			// The old bounds are invalidated before the shift and the new bounds after it, so both
			// the old and the new area get repainted.
			fScribble.InternalInvalidate(fPage, fText.BoundingBoxWithAdornments);
			fText.ShiftColumn(fCursor, fLength, delta);
			fScribble.InternalInvalidate(fPage, fText.BoundingBoxWithAdornments);
			fPage.UpdateSize();
			fScribble.InternalChanged();
			return fSelection;
		}
	}
}
