using System;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// This class is used to change the order of elements in an <see cref="ElementSelection"/>.
	/// </summary>
	internal class OrderElements : EditOperation
	{
		private Scribble.Scribble fScribble;
		private ElementSelection fSelection;
		private Page fPage;
		private int[] fOldOrder;
		private int[] fNewOrder;

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="scribble"></param>
		public OrderElements(Scribble.Scribble scribble) : base(scribble)
		{
			fScribble = scribble;
		}

		/// <summary>
		/// Brings the <see cref="ElementSelection"/> to the front.
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		public Selection BringToFront(ElementSelection selection)
		{
			fSelection = selection;
			// Only a single selected group with at least one element is recorded; otherwise the
			// order arrays stay null and Redo changes nothing but still raises the change
			// notification.
			if(selection.Count == 1 && fSelection[0].Count > 0)
			{
				fPage = fSelection[0].Page;

				int selectionCount = fSelection[0].Count;
				int elementCount = fPage.DrawElements.Count;

				fOldOrder = new int[selectionCount];
				fNewOrder = new int[selectionCount];

				for(int i = 0 ; i < selectionCount ; ++i)
				{
					ElementSelectionElement element = fSelection[0][i];
					fOldOrder[i] = fPage.DrawElements.IndexOf(element.Element);
					// The selected elements take the last selectionCount slots. Example: 10
					// elements with 3 selected gives new indices 7, 8, 9.
					fNewOrder[i] = elementCount - selectionCount + i;
				}

				// Sorting the old indices is required by SwitchOrder, whose removal loop assumes
				// ascending positions. Elements are captured in that sorted order, so they keep
				// their relative stacking.
				Array.Sort(fOldOrder);
			}

			return Redo(null);
		}

		/// <summary>
		/// Sends the <see cref="ElementSelection"/> to the back.
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		public Selection SendToBack(ElementSelection selection)
		{
			fSelection = selection;
			if(selection.Count == 1 && fSelection[0].Count > 0)
			{
				fPage = fSelection[0].Page;

				int selectionCount = fSelection[0].Count;
				fOldOrder = new int[selectionCount];
				fNewOrder = new int[selectionCount];

				for(int i = 0 ; i < selectionCount ; ++i)
				{
					ElementSelectionElement element = fSelection[0][i];
					fOldOrder[i] = fPage.DrawElements.IndexOf(element.Element);
					// The selected elements take the first selectionCount slots, in the same
					// relative order they had before.
					fNewOrder[i] = i;
				}

				Array.Sort(fOldOrder);
			}

			return Redo(null);
		}

		/// <summary>
		/// Called when the command is undone.
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		public override Selection Undo(Selection selection)
		{
			// Undo runs the same routine with the arrays swapped, removing from the new positions
			// and reinserting at the old ones.
			return SwitchOrder(fNewOrder, fOldOrder);
		}

		/// <summary>
		/// Called when the command is redone.
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		public override Selection Redo(Selection selection)
		{
			return SwitchOrder(fOldOrder, fNewOrder);
		}

		/// <summary>
		/// Switches the elements from the current to the specified order.
		/// </summary>
		/// <param name="startOrder"></param>
		/// <param name="endOrder"></param>
		/// <returns></returns>
		private Selection SwitchOrder(int[] startOrder, int[] endOrder)
		{
			// When nothing was recorded the order arrays or page are null and the reorder is
			// skipped.
			if(startOrder != null && endOrder != null && fPage != null)
			{
				Elements elements = fPage.DrawElements;

				DrawElement[] removedElements = new DrawElement[startOrder.Length];
				for(int i = 0 ; i < startOrder.Length ; ++i)
				{
					// Positions in startOrder are ascending, so each earlier removal shifts later
					// indices down by one; subtracting i corrects for that. Example: sorted old
					// order {2, 5} removes index 2, then index 5 - 1 = 4.
					removedElements[i] = elements[startOrder[i] - i] as DrawElement;
					elements.RemoveAt(startOrder[i] - i);
				}

				for(int i = 0 ; i < endOrder.Length ; ++i)
				{
					// Inserting in ascending target order keeps each target index valid, and
					// removedElements[i] pairs with endOrder[i] by position, so relative order
					// within the selection is preserved.
					elements.Insert(endOrder[i], removedElements[i]);
					fScribble.InternalInvalidate(fPage, removedElements[i].BoundingBoxWithAdornments);
				}
			}

			fScribble.InternalChanged();

			return fSelection;
		}
	}
}
