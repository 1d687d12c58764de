/*
 * Records a scaling of selected strokes from one bounding rectangle to another so it can be undone
 * and redone. Do captures the strokes as ids plus both rectangles, then applies the change through
 * Redo. Undo and Redo ignore the selection passed in and build a new one from the recorded ids.
 * Both directions run the same steps and differ only in the target rectangle.
 */
using System.Drawing;
using Garviria.Ink.Scribble;
using Microsoft.Ink;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// This class implements the resize stroke edit command.
	/// </summary>
	internal class MoveStrokes : EditOperation
	{
		private StrokeIds fStrokeIds;
		private Selection fSelection;
		private Rectangle fOldRectangle;
		private Rectangle fNewRectangle;

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="doodle"></param>
		public MoveStrokes(Doodle doodle) : base(doodle)
{
		}

		/// <summary>
		/// Undoes the <see cref="StrokeSelection"/> move.
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		public override Selection Undo(Selection selection)
		{
			return ScaleToOld();
		}

		/// <summary>
		/// Redoes the <see cref="StrokeSelection"/> move.
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		public override Selection Redo(Selection selection)
		{
			return ScaleToNew();
		}

		public Selection Do(Selection selection, Rectangle oldRectangle, Rectangle newRectangle)
		{
			fSelection = selection;
			// The strokes are stored as ids and looked up again on each undo and redo rather than
			// held directly.
			fStrokeIds = Doodle.InkIds.CreateStrokeIds(Doodle.InternalGetSelectionStrokes(fSelection));
			fOldRectangle = oldRectangle;
			fNewRectangle = newRectangle;
			return Redo(fSelection);
		}

		private Selection ScaleToOld()
		{
			Strokes strokes = fStrokeIds.GetStrokes();
			Selection selection = StrokeSelection.CreateSelection(Doodle.InkIds, strokes);

			Doodle.InternalStrokesMoving(strokes);
			strokes.ScaleToRectangle(fOldRectangle);
			Doodle.InternalStrokesMoved(strokes);
			// Both rectangles are repainted: the old area to clear where the strokes were, and the
			// new area to draw them.
			Doodle.InternalInvalidate(fOldRectangle);
			Doodle.InternalInvalidate(fNewRectangle);
			Doodle.InternalChanged();

			return selection;
		}

		private Selection ScaleToNew()
		{
			Strokes strokes = fStrokeIds.GetStrokes();
			Selection selection = StrokeSelection.CreateSelection(Doodle.InkIds, strokes);

			Doodle.InternalStrokesMoving(strokes);
			strokes.ScaleToRectangle(fNewRectangle);
			Doodle.InternalStrokesMoved(strokes);
			Doodle.InternalInvalidate(fOldRectangle);
			Doodle.InternalInvalidate(fNewRectangle);
			Doodle.InternalChanged();

			return selection;
		}
	}
}
