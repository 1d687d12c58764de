/*
 * Records a selection change as an undoable edit operation. Do stores the before and after
 * selections and applies the new one through Redo. Undo and Redo ignore their argument, reassign
 * the doodle's selection and return whatever the doodle then reports.
 */
namespace Garviria.Ink.EditOperations
{
	internal class ChangeSelection
		: EditOperation
	{
		private Selection fOldSelection;
		private Selection fNewSelection;

		public ChangeSelection(Doodle doodle)
			: base(doodle)
		{
		}

		public override Selection Undo(Selection selection)
		{
			Doodle.Selection = fOldSelection;
			return Doodle.Selection;
		}

		public override Selection Redo(Selection selection)
		{
			Doodle.Selection = fNewSelection;
			return Doodle.Selection;
		}

		public Selection Do(Selection oldSelection, Selection newSelection)
		{
			fOldSelection = oldSelection;
			fNewSelection = newSelection;
			return Redo(oldSelection);
		}
	}
}
