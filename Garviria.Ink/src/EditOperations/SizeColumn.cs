/*
 * Records a column-width change on the element at the selection cursor so that it can be undone
 * and redone. Do must run first, because it captures the selection, the column and the old and new
 * widths that Undo and Redo later reapply. Each path invalidates the element's area, changes the
 * width, invalidates again, resizes the cursor page and signals a change. When there is no cursor
 * element, nothing is changed.
 */
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	internal class SizeColumn : EditOperation
	{
        private Garviria.Ink.Scribble.Scribble fScribble;
        private ScribbleSelection fSelection;
		private int fColumn;
		private int fOldWidth;
		private int fNewWidth;

        public SizeColumn(Garviria.Ink.Scribble.Scribble scribble) : base(scribble)
        {
            this.fScribble = scribble;
        }

		public override Selection Undo(Selection selection)
		{
			if (fSelection.CursorElement != null)
			{
                // Invalidating both before and after the change repaints the old area and the new
                // one, since the adorned bounds can grow or shrink.
                fScribble.InternalInvalidate(fSelection.CursorPage, fSelection.CursorElement.BoundingBoxWithAdornments);
				fSelection.CursorElement.SetColumnWidth(this.fColumn, fOldWidth);
				fScribble.InternalInvalidate(fSelection.CursorPage, fSelection.CursorElement.BoundingBoxWithAdornments);
                fSelection.CursorPage.UpdateSize();
                fScribble.InternalChanged();
			}
			return fSelection;
		}

		public override Selection Redo(Selection selection)
		{
			if (fSelection.CursorElement != null)
			{
                fScribble.InternalInvalidate(fSelection.CursorPage, fSelection.CursorElement.BoundingBoxWithAdornments);
				fSelection.CursorElement.SetColumnWidth(this.fColumn, fNewWidth);
				fScribble.InternalInvalidate(fSelection.CursorPage, fSelection.CursorElement.BoundingBoxWithAdornments);
                fSelection.CursorPage.UpdateSize();
                fScribble.InternalChanged();
			}
			return selection;
		}

		public Selection Do(Selection selection, int column, int width)
		{
			fSelection = selection as ScribbleSelection;
			if (fSelection.CursorElement != null)
			{
				fColumn = column;
				// Read before the width is set, so that Undo can restore this exact value.
				fOldWidth = fSelection.CursorElement.GetColumnWidth(column);
				fNewWidth = width;
				fScribble.InternalInvalidate(fSelection.CursorPage, fSelection.CursorElement.BoundingBoxWithAdornments);
				fSelection.CursorElement.SetColumnWidth(this.fColumn, fNewWidth);
				fScribble.InternalInvalidate(fSelection.CursorPage, fSelection.CursorElement.BoundingBoxWithAdornments);
                fSelection.CursorPage.UpdateSize();
                fScribble.InternalChanged();
			}
			return fSelection;
		}
	}
}
