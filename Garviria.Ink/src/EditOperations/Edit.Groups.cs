/*
 * Groups and ungroups elements and ink on a page as an undoable operation. Each entry point stores
 * the page, the selections before and after, the group elements and the DrawElements indexes where
 * they sit. fGroup records which direction was done. GroupSelection and UngroupSelection move
 * elements between the page and the groups using those stored indexes, and Undo and Redo simply
 * call the opposite or the same one. Group and Ungroup perform the change immediately.
 * GroupStrokes and UngroupAutomaticGroup only prepare the state and selections, leaving the page
 * edit to GroupSelection or UngroupSelection. FindInkElements and RemoveInkElements search and
 * split the page's ink element tree by strokes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Collections;
using Microsoft.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	internal class EditGroups : EditOperation
	{
		private Scribble.Scribble fScribble;

		private Scribble.Page fPage;
		private Scribble.ElementSelection fGroupedSelection;
		private Scribble.ElementSelection fUngroupedSelection;
		private GroupElement[] fGroupElements;
		/// <summary>
		/// True when the operation created groups, so Redo regroups and Undo ungroups; false
		/// reverses both.
		/// </summary>
		private bool fGroup;

		/// <summary>
		/// Positions in fPage.DrawElements where each group (grouped) or each released DrawElement
		/// child (ungrouped) is inserted. They are consumed in the order they were added.
		/// </summary>
		private ArrayList fGroupedElementIndexes = new ArrayList();
		private ArrayList fUngroupedElementIndexes = new ArrayList();

		public EditGroups(Scribble.Scribble scribble)
			: base(scribble)
		{
			fScribble = scribble;
		}

		public override Selection Undo(Selection selection)
		{
			return fGroup ? UngroupSelection() : GroupSelection();
		}

		public override Selection Redo(Selection selection)
		{
			return fGroup ? GroupSelection() : UngroupSelection();
		}

		/// <summary>
		/// Wraps each complete ink element covered by the strokes in its own automatic group.
		/// Remaining ordinary strokes go into one more automatic group holding a new
		/// InkDrawingElement. Mask-pen strokes stay in the resulting selection as loose strokes.
		/// The page is not modified here; only the groups, their indexes and the selections are
		/// prepared.
		/// </summary>
		public Selection GroupStrokes(Selection selection, Scribble.Page page, Microsoft.Ink.Strokes strokes)
		{
			fGroup = true;

			fPage = page;
			// Waits for the document's background analysis before the page's ink elements are
			// read.
			fPage.Document.WaitForBackgroundAnalysis();

			fUngroupedSelection = Scribble.ElementSelection.CreateSelection(page, strokes);
			
			//find all single ink elements
			Element[] inkElements = FindInkElements(page.InkElements, strokes);
			ArrayList elements = new ArrayList();
			Strokes nonInkStrokes = strokes.Ink.CreateStrokes();
			Strokes eraseStrokes = strokes.Ink.CreateStrokes();
			// Starts from every given stroke; strokes that belong to wrapped ink elements are
			// removed below, and the rest is leftover ink.
			foreach (Stroke stroke in strokes)
				nonInkStrokes.Add(stroke);
			foreach (Element element in inkElements)
			{
				InkElement inkElement = (InkElement)element;
				// Drawing elements are skipped, so their strokes stay in nonInkStrokes and end up
				// in the leftover group.
				if (inkElement is InkDrawingElement)
					continue;

				Strokes elementStrokes = inkElement.GetStrokes();
				Elements groupElements = new Elements(fScribble.Document, typeof(Element));
				// The group holds a clone, not the element that stays in the page's ink tree.
				groupElements.Add((Element)inkElement.Clone());
				GroupElement groupElement = new GroupElement(page, elementStrokes.GetBoundingBox(), groupElements);
				groupElement.Automatic = true;
				elements.Add(groupElement);

				nonInkStrokes.Remove(elementStrokes);
			}

			//create single ink element for leftover ink
			if (nonInkStrokes.Count > 0)
			{
				Strokes inkStrokes = nonInkStrokes.Ink.CreateStrokes();
				foreach (Stroke stroke in nonInkStrokes)
				{
					// Mask-pen strokes are kept out of the groups and returned as plain strokes in
					// the grouped selection.
					if (stroke.DrawingAttributes.RasterOperation == RasterOperation.MaskPen)
						eraseStrokes.Add(stroke);
					else
						inkStrokes.Add(stroke);
				}

				if (inkStrokes.Count > 0)
				{
					Elements groupElements = new Elements(fScribble.Document, typeof(Element));
					groupElements.Add(new InkDrawingElement(fPage.Document, inkStrokes.GetBoundingBox(), fPage.InkIds.CreateStrokeIds(inkStrokes)));
					GroupElement groupElement = new GroupElement(page, inkStrokes.GetBoundingBox(), groupElements);
					groupElement.Automatic = true;
					elements.Add(groupElement);
				}
			}

			fGroupElements = (GroupElement[])elements.ToArray(typeof(GroupElement));
			// Groups are indexed after the current draw elements; with 5 draw elements and 2
			// groups, the indexes are 5 and 6.
			for (int i = 0; i < fGroupElements.Length; i++)
				fGroupedElementIndexes.Add(page.DrawElements.Count + i);

			fGroupedSelection = Scribble.ElementSelection.CreateSelection(fPage, eraseStrokes, fGroupElements);

			fScribble.InternalChanged();
			return fGroupedSelection;
		}

		public Selection UngroupAutomaticGroup(Selection selection)
		{
			fGroup = false;

			fGroupedSelection = (Scribble.ElementSelection)selection;
			
			// Only the first element on the first page of the selection is taken, and it must be a
			// GroupElement or the cast throws.
			fPage = fGroupedSelection[0].Page;
			fPage.Document.WaitForBackgroundAnalysis();
		
			GroupElement groupElement = (GroupElement)fGroupedSelection[0][0].Element;
			fGroupElements = new GroupElement[] { groupElement };
			// Records the group's current position so GroupSelection can put it back there.
			fGroupedElementIndexes.Add(fPage.DrawElements.IndexOf(groupElement));

			fUngroupedSelection = Scribble.ElementSelection.CreateSelection(fPage, groupElement.GetStrokes(true));

			fScribble.InternalChanged();
			return fUngroupedSelection;
		}

		public Selection Group(Selection selection)
		{
			fGroup = true;

			fUngroupedSelection = selection as Scribble.ElementSelection;
			// Only the first page of the element selection is grouped.
			Scribble.ElementSelectionPage elementSelectionPage = fUngroupedSelection[0];
			fPage = elementSelectionPage.Page;
			fPage.Document.WaitForBackgroundAnalysis();

			//split ink
			Elements elements = new Elements(elementSelectionPage.Page.Document, typeof(Element));
			Strokes inkStrokes = elementSelectionPage.GetStrokes();

			//calculate union of all element bounding boxes
			Rectangle boundingBox = Rectangle.Empty;

			//add selected elements to group
			foreach (Scribble.ElementSelectionElement selectionElement in elementSelectionPage)
			{
				elements.Add(selectionElement.Element);
				// Records each element's current index so UngroupSelection can reinsert it there
				// on undo.
				fUngroupedElementIndexes.Add(fPage.DrawElements.IndexOf(selectionElement.Element));

				// Rectangle.Empty marks that no box has been taken yet, so the first element's box
				// starts the union.
				if (boundingBox.IsEmpty)
					boundingBox = selectionElement.Element.BoundingBox;
				else
					boundingBox = Rectangle.Union(boundingBox, selectionElement.Element.BoundingBox);
			}
			
			//add a new in drawing element for ink not in an ink element
			if (inkStrokes.Count > 0)
			{
				// Whole ink elements fully covered by the selected strokes join the group as they
				// are. Strokes outside them become one new InkDrawingElement.
				Element[] inkElements = FindInkElements(elementSelectionPage.Page.InkElements, inkStrokes);
				Strokes nonInkStrokes = inkStrokes.Ink.CreateStrokes();
				foreach (Stroke stroke in inkStrokes)
					nonInkStrokes.Add(stroke);
				foreach (Element element in inkElements)
				{
					InkElement inkElement = (InkElement)element;
					elements.Add(inkElement);
					nonInkStrokes.Remove(inkElement.GetStrokes());
				}
				if (nonInkStrokes.Count > 0)
					elements.Add(new InkDrawingElement(fPage.Document, nonInkStrokes.GetBoundingBox(), fPage.InkIds.CreateStrokeIds(nonInkStrokes)));

				if (boundingBox.IsEmpty)
					boundingBox = inkStrokes.GetBoundingBox();
				else
					boundingBox = Rectangle.Union(boundingBox, inkStrokes.GetBoundingBox());
			}

			GroupElement groupElement = new GroupElement(elementSelectionPage.Page, boundingBox, elements);
			fGroupElements = new GroupElement[] { groupElement };
			// The group goes after the elements that remain once the selected ones are removed;
			// with 10 draw elements and 3 selected, it is inserted at 7.
			fGroupedElementIndexes.Add(elementSelectionPage.Page.DrawElements.Count - fUngroupedElementIndexes.Count);

			fGroupedSelection = Scribble.ElementSelection.CreateSelection(fPage, null, fGroupElements);
			// Builds state and applies it immediately by running the grouping step.
			return GroupSelection();
		}

		public Selection Ungroup(Selection selection)
		{
			fGroup = false;

			fGroupedSelection = selection as Scribble.ElementSelection;
			Scribble.ElementSelectionPage elementSelectionPage = fGroupedSelection[0];
			fPage = elementSelectionPage.Page;
			fPage.Document.WaitForBackgroundAnalysis();

			ArrayList groups = new ArrayList();
			ArrayList ungroupedElements = new ArrayList();

			//ink in non-group elements
			Strokes ungroupedStrokes = elementSelectionPage.GetStrokes();

			//ungroup selected elements
			foreach (Scribble.ElementSelectionElement selectionElement in elementSelectionPage)
			{
				// Selected groups are dissolved one level deep: their ink children become loose
				// strokes, and other children become separate elements. Selected non-group
				// elements are passed into the new selection unchanged.
				if (selectionElement.Element is GroupElement)
				{
					Strokes groupStrokes = (selectionElement.Element as GroupElement).GetStrokes(false);
					if (groupStrokes != null && groupStrokes.Count > 0)
						ungroupedStrokes.Add(groupStrokes);
					
					groups.Add(selectionElement.Element);
					// Each group's index is taken before anything is removed, so it reflects the
					// page as it is now.
					fGroupedElementIndexes.Add(fPage.DrawElements.IndexOf(selectionElement.Element));

					//ungroup all immediate elements
					foreach (Element element in selectionElement.Element.Elements)
					{
						//include ink in non ink elements
						if (element is InkElement)
						{
							Strokes elementStrokes = (element as InkElement).GetStrokes();
							ungroupedStrokes.Add(elementStrokes);
						}
						else
						{
							ungroupedElements.Add(element);
							// Children are appended after the page shrinks by the groups removed
							// so far. With 10 elements and one group holding two non-ink children,
							// the indexes are 9 and 10, which append in order once the group is
							// gone.
							fUngroupedElementIndexes.Add(fPage.DrawElements.Count - fGroupedElementIndexes.Count + fUngroupedElementIndexes.Count);
						}
					}
				}
				else
					ungroupedElements.Add(selectionElement.Element);
			}

			// The group list and the ungrouped selection built here are what UngroupSelection uses
			// now and on every Redo.
			fGroupElements = (GroupElement[])groups.ToArray(typeof(GroupElement));
			fUngroupedSelection = Scribble.ElementSelection.CreateSelection(fPage, ungroupedStrokes, (DrawElement[])ungroupedElements.ToArray(typeof(DrawElement)));

			return UngroupSelection();
		}

		private Selection GroupSelection()
		{
			// The page must already hold the group's DrawElement children and no group; each child
			// is removed, then the group is inserted at its recorded index.
			for (int i = 0; i < fGroupElements.Length; i++)
			{
				GroupElement groupElement = fGroupElements[i];

				//remove selected elements from page
				foreach (Element element in groupElement.Elements)
				{
					if (element is DrawElement)
					{
						// Only DrawElement children sit directly in DrawElements; ink children are
						// handled through the group's strokes below.
						fPage.DrawElements.Remove(element);
						fScribble.InternalInvalidate(fPage, (element as DrawElement).BoundingBoxWithAdornments);
					}
				}

				Strokes strokes = groupElement.GetStrokes(false);
				if (strokes != null && strokes.Count > 0)
				{
					// The group's own strokes are announced as deleted and split out of the cursor
					// page's ink elements, so the same ink is not also shown loose.
					fPage.StrokesDeleting(strokes);
					RemoveInkElements(fPage, fGroupedSelection.CursorPage.InkElements, strokes);
				}

				// Indexes are applied in increasing order, so inserting one group leaves the later
				// recorded positions valid.
				fPage.DrawElements.Insert((int)fGroupedElementIndexes[i], groupElement);
				fScribble.InternalInvalidate(fPage, groupElement.BoundingBoxWithAdornments);
			}

			fScribble.InternalChanged();
			return fGroupedSelection;
		}
		
		private Selection UngroupSelection()
		{
			int i = 0;

			// Reverses GroupSelection: removes each group, reinserts its DrawElement children and
			// turns the group's own strokes back into loose ink.
			foreach (GroupElement groupElement in fGroupElements)
			{
				fPage.DrawElements.Remove(groupElement);
				foreach (Element element in groupElement.Elements)
				{
					if (element is DrawElement)
					{
						// The counter runs across all groups, so fUngroupedElementIndexes must
						// list the DrawElement children of every group in enumeration order.
						fPage.DrawElements.Insert((int)fUngroupedElementIndexes[i++], element);
						fScribble.InternalInvalidate(fPage, (element as DrawElement).BoundingBoxWithAdornments);
					}
				}

				Strokes strokes = groupElement.GetStrokes(false);
				if (strokes != null && strokes.Count > 0)
				{
					// The strokes come back as one new InkDrawingElement, not as the ink elements
					// they were split from.
					fPage.InkElements.Add(new InkDrawingElement(fScribble.Document, strokes.GetBoundingBox(), fPage.InkIds.CreateStrokeIds(strokes)));
					fPage.StrokesAdded(strokes);
				}
					
				fScribble.InternalInvalidate(fPage, groupElement.BoundingBoxWithAdornments);
			}

			fScribble.InternalChanged();
			return fUngroupedSelection;
		}

		///<summary>Removes the given strokes for all elements in the given list</summary>
		///<summary>Splits ink and non-ink elements to remove ink</summary>
		private void RemoveInkElements(Scribble.Page page, Elements elements, Strokes strokes)
		{
			// The bounding-box test skips elements that cannot share strokes cheaply. An element
			// holding any given stroke is removed from the list, and its remaining strokes are
			// re-added to the page's top-level ink elements as a new drawing. An element with none
			// of the strokes has its children searched instead, unless it is a group.
			Rectangle strokesBounds = strokes.GetBoundingBox();

			foreach (Element element in elements)
			{
				if (element is InkElement)
				{
					InkElement inkElement = element as InkElement;
					
					if (inkElement.BoundingBox.IntersectsWith(strokesBounds))
					{
						Strokes elementStrokes = inkElement.GetStrokes();
						Strokes isectStrokes = elementStrokes.Ink.CreateStrokes();
						foreach (Stroke stroke in strokes)
						{
							if (elementStrokes.Contains(stroke))
							{
								isectStrokes.Add(stroke);
								elementStrokes.Remove(stroke);
							}
						}

						if (isectStrokes.Count > 0)
						{
							elements.Remove(element);
							if (elementStrokes.Count > 0)
								page.InkElements.Add(new InkDrawingElement(elements.SyncRoot, elementStrokes.GetBoundingBox(), page.InkIds.CreateStrokeIds(elementStrokes)));
						}
						else if (element.Elements.Count > 0 && !(element is GroupElement))
							RemoveInkElements(page, element.Elements, strokes);
					}
				}
			}
		}

		///<summary>Returns a list of ink elements using only the strokes in the Strokes list</summary>
		///<summary>That is, an element whose strokes overlap the given strokes is not included</summary>
		private Element[] FindInkElements(Elements elements, Strokes strokes)
		{
			// An element is found only when every stroke it holds is among the given strokes. With
			// given strokes {a, b, c}, an element holding {a, b} is found, while one holding {a,
			// d} is not and its children are searched instead.
			Rectangle strokesBounds = strokes.GetBoundingBox();

			ArrayList foundElements = new ArrayList();
			foreach (Element element in elements)
			{
				bool found = false;

				// Paragraph elements are never taken whole; the search always descends into them
				// to find lines or words.
				if (element is InkElement && !(element is InkParagraphElement))
				{
					InkElement inkElement = element as InkElement;

					if (inkElement.BoundingBox.IntersectsWith(strokesBounds))
					{
						Strokes elementStrokes = inkElement.GetStrokes();
						if (elementStrokes != null && elementStrokes.Count > 0)
						{
							Strokes isectStrokes = strokes.Ink.CreateStrokes();
							foreach (Stroke stroke in strokes)
							{
								if (elementStrokes.Contains(stroke))
								{
									elementStrokes.Remove(stroke);
									isectStrokes.Add(stroke);
								}
							}

							// Zero remaining strokes means the element is covered completely by
							// the given strokes.
							if (elementStrokes.Count == 0)
							{
								foundElements.Add(inkElement);
								found = true;
							}
						}
					}
				}

				// Elements that are not found are searched recursively, so a partly covered line
				// can still yield its covered words.
				if (!found)
					foundElements.AddRange(FindInkElements(element.Elements, strokes));
			}

			return (Element[])foundElements.ToArray(typeof(Element));
		}
	}
}
