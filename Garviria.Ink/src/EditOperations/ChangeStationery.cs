/*
 * Records an undoable stationery change for either one page or a whole note document. A Do
 * overload captures the current stationery, the new one and the caller's selection, then applies
 * the change by calling Redo. Undo and Redo set the stored target's stationery to the old or new
 * value. Both then notify and repaint the doodle and return the selection saved in Do.
 */
namespace Garviria.Ink.EditOperations
{
	internal class ChangeStationery : EditOperation
	{
		private Stationery   fOldStationery;
		private Stationery   fNewStationery;
		private Scribble.Page fPage;
		private Note.Document fDocument;
		private Selection    fSelection;

		public ChangeStationery(Doodle doodle) : base (doodle)
		{
		}

		public override Selection Undo(Selection selection)
		{
			// Page is checked before document; when neither was set, only the change notification
			// and repaint run.
			if(fPage != null)
				fPage.Stationery = fOldStationery;
			else if(fDocument != null)
				fDocument.Stationery = fOldStationery;
		
			this.Doodle.InternalChanged();
			this.Doodle.Invalidate();
			return fSelection;
		}

		public override Selection Redo(Selection selection)
		{
			if(fPage != null)
				fPage.Stationery = fNewStationery;
			else if(fDocument != null)
				fDocument.Stationery = fNewStationery;

			this.Doodle.InternalChanged();
			this.Doodle.Invalidate();
			return fSelection;
		}

		public Selection Do(Selection selection, Scribble.Page page, Stationery newStationery)
		{
			fOldStationery = page.Stationery;
			fNewStationery = newStationery;
			fPage = page;
			fSelection = selection;


			// The first application goes through Redo, so a later redo behaves exactly like the
			// first.
			return Redo(selection);
		}
		
		public Selection Do(Selection selection, Note.Document document, Stationery newStationery)
		{
			fOldStationery = document.Stationery;
			fNewStationery = newStationery;
			fDocument = document;
			fSelection = selection;

			return Redo(selection);
		}
	}
}
