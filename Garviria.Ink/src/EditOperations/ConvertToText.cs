/*
 * Turns handwritten ink on one or more pages into typed text elements. Each insertion and deletion
 * is recorded in one edit batch, so the whole conversion undoes and redoes as a single step. Do
 * first gathers, per page, the selected strokes and element entries, and splits automatic groups
 * into those with something to convert and those to leave alone. Loose strokes are matched to
 * recognized ink elements, ordered top to bottom and left to right, and fed through
 * AddInkParagraph, AddInkLine and AddInkWord, which share one growing TextElement and two flags by
 * reference. Automatic groups are then rebuilt with only their unconverted parts.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Ink;

using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// Do must run before Undo or Redo, because it fills the batch and both saved selections that
	/// they replay and return.
	/// </summary>
	internal class ConvertToText : EditOperation
	{
		private Scribble.Scribble fScribble;
		/// <summary>
		/// Collects every insert and delete made by Do, in order; Undo and Redo replay it as a
		/// whole.
		/// </summary>
		private EditBatch fBatch;
		/// <summary>
		/// Selection passed to Do; Undo hands it back.
		/// </summary>
		private ScribbleSelection fOldSelection;
		/// <summary>
		/// Selection after conversion; it equals fOldSelection unless the input was an
		/// ElementSelection.
		/// </summary>
		private ScribbleSelection fNewSelection;

		public ConvertToText(Scribble.Scribble scribble) : base(scribble)
		{
			fScribble = scribble;
			fBatch = new EditBatch(scribble);
		}

		public override Selection Undo(Selection selection)
		{
			fBatch.Undo(selection);
			fScribble.InternalChanged();
			return fOldSelection;
		}

		public override Selection Redo(Selection selection)
		{
			fBatch.Redo(selection);
			fScribble.InternalChanged();
			return fNewSelection;
		}

		public Selection Do(Selection selection)
		{
			// Waits for ink analysis to finish so that the InkElements, groups and recognized word
			// text read below are current.
			fScribble.Document.WaitForBackgroundAnalysis();
			fOldSelection = (ScribbleSelection)selection;
			fNewSelection = fOldSelection;
			ScribbleSelection _selection = fOldSelection;
			if (_selection.IsEmpty)
			{
				// With nothing selected, a selection built from the cursor page is used instead;
				// it must still be an ElementSelection or PageSelection, or the throw below fires.
				_selection = (ScribbleSelection)fScribble.CreateSelection(_selection.CursorPage);
			}

			// These five lists run in parallel, one entry per page at the same index: the page,
			// its strokes, its element entries, its convertible automatic groups and its groups to
			// leave alone.
			ArrayList _pages = new ArrayList();
            ArrayList _strokes = new ArrayList();
			ArrayList _elements = new ArrayList();
			ArrayList _selectionElements = new ArrayList();
			ArrayList _ignoreElements = new ArrayList();
			if (_selection is ElementSelection)
			{
				ElementSelection elementSelection = _selection as ElementSelection;
				foreach (ElementSelectionPage selectionPage in elementSelection)
				{
					_pages.Add(selectionPage.Page);
					_strokes.Add(selectionPage.GetStrokes());
					_elements.Add(selectionPage.ToArray());
					ArrayList _groupElements = new ArrayList();
					ArrayList _ignoreGroupElements = new ArrayList();
					foreach (ElementSelectionElement selectionElement in selectionPage)
					{
						// Only automatic groups are split. A group is converted only if
						// HasRecognitionData finds something convertible in every ink child;
						// otherwise it is kept as is. Other selected elements pass through
						// unchanged in _elements.
						if (selectionElement.Element is GroupElement && (selectionElement.Element as GroupElement).Automatic)
						{
							if (this.HasRecognitionData(selectionElement.Element as GroupElement))
							{
								_groupElements.Add(selectionElement.Element);
							}
							else
							{
								_ignoreGroupElements.Add(selectionElement.Element);
							}
						}
					}
					_selectionElements.Add(_groupElements.ToArray(typeof(GroupElement)));
					_ignoreElements.Add(_ignoreGroupElements.ToArray(typeof(GroupElement)));
				}
			}
			else if (_selection is PageSelection)
			{
				PageSelection pageSelection = _selection as PageSelection;
				foreach (Page page in pageSelection)
				{
					_pages.Add(page);
					_strokes.Add(page.Ink.Strokes);
					ArrayList selectionElements = new ArrayList();
					ArrayList groupElements = new ArrayList();
					ArrayList ignoreGroupElements = new ArrayList();
					// A page selection takes every draw element on the page; unlike the branch
					// above, non-automatic groups also go into the ignore list here.
					foreach (DrawElement drawElement in page.DrawElements)
					{
						selectionElements.Add(new ElementSelectionElement(drawElement));
						if (drawElement is GroupElement)
						{
							if ((drawElement as GroupElement).Automatic && this.HasRecognitionData(drawElement as GroupElement))
							{
								groupElements.Add(drawElement);
							}
							else
							{
								ignoreGroupElements.Add(drawElement);
							}
						}
					}
					_elements.Add(selectionElements.ToArray(typeof(ElementSelectionElement)));
					_selectionElements.Add(groupElements.ToArray(typeof(GroupElement)));
					_ignoreElements.Add(ignoreGroupElements.ToArray(typeof(GroupElement)));
				}
			}
			else
			{
				throw new InvalidOperationException("Invalid type of selection in ConvertToText operation.");
			}

			TextAttributes attributes = this.fScribble.CurrentAttributes;
			Font font = attributes.Font;
			Color color = attributes.Color;
            ArrayList newElementPages = new ArrayList();
			for (int n = 0; n < _pages.Count; n++)
			{
				Page page = (Page)_pages[n];
				Microsoft.Ink.Strokes allStrokes = (Microsoft.Ink.Strokes)_strokes[n];
				Microsoft.Ink.Strokes ignoreStrokes = page.Ink.CreateStrokes();
				GroupElement[] groupElements = (GroupElement[])_selectionElements[n];
				GroupElement[] ignoreGroupElements = (GroupElement[])_ignoreElements[n];
				//	remove found strokes from ignore output
				foreach (GroupElement group in groupElements)
				{
					// Group strokes are taken out so the loose-stroke pass below does not convert
					// them a second time; groups are handled in their own loop further down.
					allStrokes.Remove(group.GetStrokes(true));
				}
				foreach (GroupElement ignoreGroup in ignoreGroupElements)
				{
					allStrokes.Remove(ignoreGroup.GetStrokes(true));
				}

				ArrayList selectionElements = new ArrayList();
				selectionElements.AddRange((ElementSelectionElement[])_elements[n]);

				if (allStrokes != null && allStrokes.Count > 0)
				{
					ArrayList _elementFoundList = new ArrayList();
					//	locate text elements in the found list of strokes
					Microsoft.Ink.Strokes _notConverted = page.Ink.CreateStrokes();
					// FindInkElements returns, in reading order, the ink elements fully covered by
					// these strokes. It puts strokes that cover only part of a word or drawing
					// into _notConverted, so they stay as ink.
					_elementFoundList.AddRange(FindInkElements(page.InkElements, allStrokes, _notConverted));
					ignoreStrokes.Add(_notConverted);
					foreach (InkElement element in _elementFoundList)
					{
						// Drawings and words recognized as empty are added to ignoreStrokes too,
						// so after the Remove the strokes left in allStrokes are exactly the ones
						// that become text and get deleted.
						this.CheckNotConvert(element, ref ignoreStrokes);
					}
					allStrokes.Remove(ignoreStrokes);
					// Both flags and text are shared by reference with the Add methods. firstLine
					// true means no TextElement has been started yet; firstWord true means the
					// next word needs no leading space.
					bool firstLine = true;
					bool firstWord = true;
					TextElement text = null;
					foreach (InkElement element in _elementFoundList)
					{
						if (element is InkParagraphElement)
						{
							InkParagraphElement paragraph = element as InkParagraphElement;
							this.AddInkParagraph(selectionElements, page, paragraph, ref text, ref firstLine, ref firstWord);
						}
						else if (element is InkLineElement)
						{
							InkLineElement line = element as InkLineElement;
							this.AddInkLine(selectionElements, page, line, ref text, ref firstLine, ref firstWord);
						}
						else if (element is InkWordElement)
						{
							InkWordElement word = element as InkWordElement;
							this.AddInkWord(selectionElements, page, word.BoundingBox, word, ref text, ref firstLine, ref firstWord);
						}
					}
					// Lines and words outside paragraphs accumulate in one TextElement that is
					// only added here, while paragraphs flush their own.
					if (text != null)
					{
						//	Add text element for end line
						EditElements addElements = new EditElements(fScribble);
						// Inserting at DrawElements.Count places the new text after every existing
						// element on the page.
						addElements.Insert(fScribble.CreateSelection(page), page.DrawElements.Count, text);
						fBatch.PushBack(addElements);
						selectionElements.Add(new ElementSelectionElement(text));
					}
					if (allStrokes != null && allStrokes.Count > 0)
					{
						//	Delete ink strokes that were converted.
						EditElements deleteElements = new EditElements(fScribble);
						fBatch.PushBack(deleteElements);
						deleteElements.Delete(fScribble.CreateSelection(fScribble.CreateSelection(page), allStrokes));
					}
				}
				// Each convertible automatic group is replaced by its text. When anything
				// non-textual remains, a new automatic group holding just those elements takes the
				// old group's place.
				foreach (GroupElement automatic in groupElements)
				{
					Rectangle automaticRectangle = automatic.BoundingBox;
					fScribble.SnapCaret(page, automaticRectangle.X, automaticRectangle.Y + automaticRectangle.Height / 2);
					Elements automaticElements = new Elements(automatic.SyncRoot, typeof(InkElement));
					Rectangle automaticBoundingBox = Rectangle.Empty;
					bool firstLine = true;
					bool firstWord = true;
					TextElement automaticText = null;
					Microsoft.Ink.Strokes automaticStrokes = page.Ink.CreateStrokes();
					foreach (InkElement element in automatic.Elements)
					{
						if (element is InkParagraphElement)
						{
							InkParagraphElement paragraph = element as InkParagraphElement;
							this.AddInkParagraph(selectionElements, page, paragraph, ref automaticText, ref firstLine, ref firstWord);
						}
						else if (element is InkLineElement)
						{
							InkLineElement line = element as InkLineElement;
							this.AddInkLine(selectionElements, page, line, ref automaticText, ref firstLine, ref firstWord);
						}
						else if (element is InkWordElement)
						{
							InkWordElement word = element as InkWordElement;
							this.AddInkWord(selectionElements, page, word.BoundingBox, word, ref automaticText, ref firstLine, ref firstWord);
						}
						else
						{
							// Anything that is not a paragraph, line or word is kept for the
							// replacement group, along with its strokes. The bounding box starts
							// from the first kept element and grows by union.
							automaticElements.Add(element);
							automaticBoundingBox = automaticBoundingBox.IsEmpty ? element.BoundingBox : Rectangle.Union(automaticBoundingBox, element.BoundingBox);
							automaticStrokes.Add(element.GetStrokes());
						}
					}
					// This block runs once, after the last element of the group.
					if (automaticText != null)
					{
						automaticText.SetFlags(automatic.GetFlags());
						EditElements addElements = new EditElements(fScribble);
						addElements.Insert(fScribble.CreateSelection(page), page.DrawElements.Count, automaticText);
						fBatch.PushBack(addElements);
						selectionElements.Add(new ElementSelectionElement(automaticText));							
					}
					// The old group's entry leaves the selection. The break is needed because
					// removing from an ArrayList during foreach would make the enumerator throw on
					// its next step.
					foreach (ElementSelectionElement drawElement in selectionElements)
					{
						if (drawElement.Element == automatic)
						{
							selectionElements.Remove(drawElement);
							break;
						}
					}
					Selection elementSelection = fScribble.CreateSelection(page);
					// The index is read before the delete so the replacement group keeps the old
					// group's position in the draw order.
					int groupIndex = page.DrawElements.IndexOf(automatic);
					Rectangle groupRectangle = automaticStrokes.GetBoundingBox();
					Point origin = groupRectangle.Location;
					// The kept strokes are copied into a data object before the group is deleted.
					// They are pasted back at their old top-left corner only when kept elements
					// remain.
					IDataObject dataObject = page.Ink.ClipboardCopy(automaticStrokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly);
					//	Delete the ink stroke group.
					EditElements elements1 = new EditElements(fScribble);
					elements1.Delete(fScribble.CreateSelection(elementSelection, null, automatic));
					fBatch.PushBack(elements1);
					// With no kept elements, nothing is pasted and no group replaces the old one.
					if (automaticElements.Count > 0)
					{
						page.Ink.ClipboardPaste(origin, dataObject);
						//	Create the new group.
						GroupElement grouping = new GroupElement(page, automaticBoundingBox, automaticElements);
						grouping.Automatic = true;
						grouping.SetFlags(automatic.GetFlags());
						EditElements elements2 = new EditElements(fScribble);
						elements2.Insert(elementSelection, groupIndex, grouping);
						fBatch.PushBack(elements2);
						selectionElements.Add(new ElementSelectionElement(grouping));
					}
				}
				// Strokes left as ink (ignoreStrokes), together with all text and group entries,
				// form this page's part of the new selection.
				ElementSelectionPage selectionPage = new ElementSelectionPage(page, page.InkIds.CreateStrokeIds(ignoreStrokes), (ElementSelectionElement[])selectionElements.ToArray(typeof(ElementSelectionElement)));
				newElementPages.Add(selectionPage);
			}
			// Only an element selection is rebuilt; for a page selection, the original selection
			// is returned as the new one.
			if (fOldSelection is ElementSelection)
			{
				this.fNewSelection = ElementSelection.CreateSelection(fOldSelection.CursorPage, (ElementSelectionPage[])newElementPages.ToArray(typeof(ElementSelectionPage)));
			}
			fScribble.InternalChanged();
			return fNewSelection;
		}

		/// <summary>
		/// Flushes any pending text so a paragraph always starts its own TextElement, then feeds
		/// its lines through AddInkLine. It flushes again and resets the shared state, so the
		/// caller's next element starts fresh.
		/// </summary>
		private void AddInkParagraph(ArrayList elementSelections, Page page, InkParagraphElement paragraph, ref TextElement text, ref bool firstLine, ref bool firstWord)
		{
			if (text != null)
			{
				// Add text element to this position
				EditElements addElements = new EditElements(fScribble);
				addElements.Insert(fScribble.CreateSelection(page), page.DrawElements.Count, text);
				fBatch.PushBack(addElements);
				elementSelections.Add(new ElementSelectionElement(text));
			}
			text = null;
			firstLine = true;
			firstWord = true;
			foreach (InkLineElement line in paragraph.Elements)
			{
				this.AddInkLine(elementSelections, page, line, ref text, ref firstLine, ref firstWord);
			}
			if (text != null)
			{
				// Add text element to this position
				EditElements addElements = new EditElements(fScribble);
				addElements.Insert(fScribble.CreateSelection(page), page.DrawElements.Count, text);
				fBatch.PushBack(addElements);
				elementSelections.Add(new ElementSelectionElement(text));
			}
			text = null;
			firstLine = true;
			firstWord = true;
		}

		/// <summary>
		/// After the first line, a carriage return is appended to the current text and firstWord is
		/// reset. Each recognized line then starts a new paragraph in the TextElement without a
		/// leading space, and every word is placed using the line's bounding box.
		/// </summary>
		private void AddInkLine(ArrayList elementSelections, Page page, InkLineElement line, ref TextElement text, ref bool firstLine, ref bool firstWord)
		{
			if (!firstLine)
			{
				// Insert blank line
				text.Insert(text.Length, "\r", fScribble.CurrentAttributes);
				firstWord = true;
			}
			foreach (InkWordElement word in line.Elements)
			{
				this.AddInkWord(elementSelections, page, line.BoundingBox, word, ref text, ref firstLine, ref firstWord);
			}
		}

		/// <summary>
		/// Appends one recognized word to text, starting a new TextElement at the snapped caret
		/// while firstLine is set. The caret goes to the left edge and vertical middle of
		/// firstLineBoundingBox, so a box at (100, 40) of height 20 gives SnapCaret(page, 100, 50).
		/// Words after the first in a paragraph get a leading space.
		/// </summary>
		private void AddInkWord(ArrayList elementSelections, Page page, Rectangle firstLineBoundingBox, InkWordElement word, ref TextElement text, ref bool firstLine, ref bool firstWord)
		{
			if (word.Text.Length == 0)
			{
				// Ignore empty words.
				return;
			}
			// Use only one format per word, at the start.
			Format format = fScribble.GetFormatFromStrokes(word.GetStrokes());
			TextRange range = null;
			if (firstLine)
			{
				CaretPlacement place = fScribble.SnapCaret(page, firstLineBoundingBox.X, firstLineBoundingBox.Y + firstLineBoundingBox.Height / 2);
				//	create the first text element
				text = new TextElement(page, place.X, place.Y, 0, new TextAttributes(fScribble.CurrentAttributes, format.Font, format.Color));
				range = TextElement.CreateTextRangeFromPlainText(word.Text, new TextAttributes(fScribble.CurrentAttributes, format.Font, format.Color), 0, 0);
				firstLine = false;
				firstWord = false;
			}
			else if (firstWord)
			{
				range = TextElement.CreateTextRangeFromPlainText(word.Text, new TextAttributes(fScribble.CurrentAttributes, format.Font, format.Color), 0, 0);
				firstWord = false;
			}
			else
			{
				range = TextElement.CreateTextRangeFromPlainText(" " + word.Text, new TextAttributes(fScribble.CurrentAttributes, format.Font, format.Color), 0, 0);
			}
			// Insert the word text into this paragraph.
			text.Insert(text.GetEndOfParagraphCursor(text.Paragraphs - 1), range);
		}

		/// <summary>
		/// Walks the element tree and returns the InkElements whose strokes all lie in strokes;
		/// paragraphs are never returned themselves. A word or drawing that is only partly covered
		/// adds its covered strokes to orphans and, like any unmatched element, is then searched
		/// through its children.
		/// </summary>
		private Element[] FindInkElements(Elements elements, Microsoft.Ink.Strokes strokes, Microsoft.Ink.Strokes orphans)
		{
			ArrayList _elements = new ArrayList();
			foreach (Element element in elements)
			{
				// Locate all text elements that lie within the specified elements
				bool parentElementFound = false;
				if (element is InkElement  && !(element is InkParagraphElement))
				{
					InkElement inkElement = element as InkElement;
					Microsoft.Ink.Strokes _strokes = inkElement.GetStrokes();
					if (_strokes != null && _strokes.Count > 0)
					{
						Microsoft.Ink.Strokes _orphans = strokes.Ink.CreateStrokes();
						foreach (Microsoft.Ink.Stroke stroke in strokes)
						{
							if (_strokes.Contains(stroke))
							{
								_strokes.Remove(stroke);
								_orphans.Add(stroke);
							}
						}
						// Every stroke of the element was found, so the element is taken whole and
						// its children are not searched.
						if (_strokes.Count == 0)
						{
							// we are the one
							_elements.Add(inkElement);
							parentElementFound = true;
						}
						else if (inkElement is InkWordElement || inkElement is InkDrawingElement)
						{
							// we are a part but not the whole
							if (_orphans.Count > 0)
							{
								orphans.Add(_orphans);
							}
						}
					}
				}
				if (parentElementFound == false)
				{
					_elements.AddRange(FindInkElements(element.Elements, strokes, orphans));
				}
			}
			// Insertion sort into reading order: an element goes before the first entry that lies
			// wholly below it, or that it overlaps vertically while ending left of it. For
			// example, with A at x 100–150, y 0–10 and B at x 0–50, y 2–12: B's top 2 is above A's
			// bottom 10 and its right 50 is left of 100, so B goes first.
			ArrayList byDistance = new ArrayList();
			foreach (Element element in _elements)
			{
				int pos = 0;
				while (pos < byDistance.Count)
				{
					Element test = byDistance[pos] as Element;
					if (element.BoundingBox.Bottom <= test.BoundingBox.Top)
					{
						break;
					}
					if (element.BoundingBox.Top < test.BoundingBox.Bottom && element.BoundingBox.Right <= test.BoundingBox.Left)
					{
						break;
					}
					pos++;
				}
				byDistance.Insert(pos, element);
			}
			return (Element[])byDistance.ToArray(typeof(Element));
		}

		/// <summary>
		/// Collects into strokes the strokes of everything that must stay ink: all drawings, and
		/// words whose recognized text is empty. Other elements are searched through their
		/// children.
		/// </summary>
		private void CheckNotConvert(InkElement element, ref Microsoft.Ink.Strokes strokes)
		{
			if (element is InkDrawingElement)
			{
				strokes.Add(element.GetStrokes());
			}
			else if (element is InkWordElement)
			{
				if ((element as InkWordElement).Text.Length == 0)
				{
					strokes.Add(element.GetStrokes());
				}
			}
			else
			{
				foreach (InkElement inkElement in element.Elements)
				{
					this.CheckNotConvert(inkElement, ref strokes);
				}
			}
		}

		/// <summary>
		/// Returns false as soon as one ink child has no convertible stroke, meaning all its
		/// strokes belong to drawings or empty words; a group with no ink children returns true.
		/// </summary>
		private bool HasRecognitionData(GroupElement group)
		{
			foreach (Element element in group.Elements)
			{
				if (element is InkElement)
				{
					InkElement inkElement = element as InkElement;
					Microsoft.Ink.Strokes convertedStrokes = inkElement.GetStrokeIds().Ink.CreateStrokes();
					this.CheckNotConvert(inkElement, ref convertedStrokes);
					if (convertedStrokes.Count == inkElement.GetStrokes().Count)
					{
						return false;
					}
				}
			}
			return true;
		}
	}
}
