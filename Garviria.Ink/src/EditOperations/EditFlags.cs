/*
 * Turns a selection, or the element or paragraph nearest the caret, into one undoable edit that
 * adds a flag type to every selected element and paragraph, or removes it when all of them already
 * carry it. Do builds the target selection, asks SelectionNeedsFlag which way to go, and lets Flag
 * or Unflag record per-element before/after states in fElementInfos and any grouping edits in
 * fEditGroups. Redo then applies those records and Undo restores them, so both share the stored
 * state. Check is a separate entry point that sets a flag's checked state on the first selected
 * element and applies it at once.
 */
using System;
using System.Collections;
using System.Drawing;
using Microsoft.Ink;
using Garviria.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations {
	internal class EditFlags: EditOperation {
		/// <summary>
		/// One recorded change: text elements keep whole paragraph ranges before and after the
		/// edit, while other elements keep their flag sets. Undo and Redo treat a non-null
		/// paragraph range as marking a text entry.
		/// </summary>
		private class ElementInfo {
			public Page Page;
			public DrawElement Element;
			public ParagraphRange OldParaRange;
			public ParagraphRange NewParaRange;
			/// <summary>
			/// Defaults to empty sets so entries that only fill one side, such as the flag set
			/// built for a new automatic group, still hold a usable Flags object.
			/// </summary>
			public Flags OldFlags = new Flags();
			public Flags NewFlags = new Flags();
		};

		private Scribble.Scribble fScribble;
		private ScribbleSelection fOldSelection;
		private ElementSelection fNewSelection;
		/// <summary>
		/// Set by Do when no selection could be formed; Undo and Redo then change nothing and hand
		/// back the original selection.
		/// </summary>
		private bool fNoOp;
		/// <summary>
		/// Filled by Flag, Unflag or Check and replayed in insertion order by both Undo and Redo.
		/// </summary>
		private ArrayList fElementInfos = new ArrayList();
		private ArrayList fEditGroups = new ArrayList();

		public EditFlags(Scribble.Scribble scribble): base(scribble)
		{
			fScribble = scribble;
		}

		public override Selection Undo(Selection selection)
		{
			// A no-op edit recorded nothing, so there is nothing to restore.
			if(fNoOp)
			{
				return fOldSelection;
			}

			foreach(ElementInfo elementInfo in fElementInfos)
			{
				// The area is invalidated both before and after the change because flags can alter
				// the adorned bounding box, so both the old and the new extent need repainting.
				fScribble.InternalInvalidate(elementInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);

				if(elementInfo.OldParaRange != null)
				{
					TextElement textElement = elementInfo.Element as TextElement;
					textElement.ApplyParagraphRange(elementInfo.OldParaRange);
				}
				else
				{
					elementInfo.Element.SetFlags(elementInfo.OldFlags);
				}

				fScribble.InternalInvalidate(elementInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);
			}

			// Element state is restored before the group edits are undone, the reverse of Redo,
			// which replays group edits first.
			for(int i=0; i<fEditGroups.Count; i++)
			{
				(fEditGroups[i] as EditGroups).Undo(selection);
			}

			fScribble.InternalChanged();

			return fOldSelection;
		}

		public override Selection Redo(Selection selection)
		{
			if(fNoOp)
			{
				return fOldSelection;
			}

			// Group edits are replayed before the recorded element states are applied.
			foreach(EditGroups editGroup in fEditGroups)
			{
				editGroup.Redo(selection);
			}

			foreach(ElementInfo elementInfo in fElementInfos)
			{
				fScribble.InternalInvalidate(elementInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);

				if(elementInfo.NewParaRange != null)
				{
					TextElement textElement = elementInfo.Element as TextElement;
					textElement.ApplyParagraphRange(elementInfo.NewParaRange);
				}
				else
				{
					elementInfo.Element.SetFlags(elementInfo.NewFlags);
				}

				fScribble.InternalInvalidate(elementInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);
			}

			fScribble.InternalChanged();

			// Returns the selection built by Do, which may list newly created group elements or
			// ungrouped strokes instead of the original selection's items.
			return fNewSelection;			
		}

		public Selection Do(Selection selection, Flag flag)
		{
			// Blocks until the document's background analysis finishes, before any paragraphs,
			// elements or strokes are read.
			fScribble.Document.WaitForBackgroundAnalysis();

			fOldSelection = (ScribbleSelection)selection;

			// An explicit element selection is used as it stands; a plain cursor or caret
			// selection is widened to the nearest paragraph or element.
			if(fOldSelection is ElementSelection)
			{
				fNewSelection = fOldSelection as ElementSelection;
			}
			else
			{
				GenerateSelectionFromCursor();
			}

			// Nothing near the cursor could be selected, so the edit is marked as a no-op.
			if(fNewSelection == null)
			{
				fNoOp = true;
				return fOldSelection;
			}

			// The flag is added when any selected item lacks it; it is removed only when every
			// selected item already has it.
			bool needsFlag = SelectionNeedsFlag(flag);

			if(needsFlag)
			{
				Flag(flag);
			}
			else
			{
				Unflag(flag);
			}

			// Flag and Unflag mostly only record the changes; Redo applies them, so the first
			// application and any later redo take the same path. Do ignores Redo's return value
			// and returns the selection that Flag or Unflag may have rebuilt.
			Redo(selection);
			return fNewSelection;
		}

		/// <summary>
		/// Returns true as soon as any selected piece lacks a flag whose TypeName matches. Flags
		/// are compared by TypeName, not by identity. An empty selection returns false, which makes
		/// Do unflag.
		/// </summary>
		private bool SelectionNeedsFlag(Flag flag)
		{
			foreach(ElementSelectionPage page in fNewSelection)
			{
				Strokes strokes = page.GetStrokes();
				if(strokes!= null && strokes.Count > 0)
				{
					foreach(Stroke stroke in strokes)
					{
						// Loose ink not drawn with MaskPen (the highlighter) counts as not yet
						// flagged, so a selection that contains pen ink always leads to flagging.
						if(stroke.DrawingAttributes.RasterOperation != RasterOperation.MaskPen)
						{
							return true;
						}
					}
				}

				foreach(ElementSelectionElement selectionElement in page)
				{
					DrawElement element = selectionElement.Element;
					bool elementHasFlag = false;

					// Check text elements first!  Since they can have complex element selections.
					if(selectionElement.Count > 0 && selectionElement.Element is TextElement)
					{
						TextElement text = element as TextElement;

						// The element has selection ranges within, check those instead of the whole element.
						foreach(ElementSelectionRange range in selectionElement)
						{
							// Anchor and cursor can run in either direction. For example, anchor
							// 12 and cursor 3 give start 3 and end 12.
							int start = Math.Min(range.Anchor, range.Cursor);
							int end = Math.Max(range.Cursor, range.Anchor);

							// A do-while loop checks at least the paragraph holding start, even
							// when the range is empty.
							do
							{
								TextIndex startIndex = text.GetCursorParagraph(start);

								bool paragraphHasFlag = false;

								foreach(Flag existingFlag in text.GetParagraphFlags(startIndex.Index))
								{
									if(existingFlag.TypeName == flag.TypeName)
									{
										paragraphHasFlag = true;
										break;
									}
								}

								if(!paragraphHasFlag)
								{
									return true;
								}

								elementHasFlag = true;

								int paragraphLength = text.GetParagraphLength(startIndex.Index);

								// Moves start past the rest of this paragraph. For example, if
								// start 3 falls at offset 3 in a paragraph of length 8, start
								// becomes 8, and the loop goes on while 8 is still below end 12.
								int charactersInParagraph = paragraphLength - startIndex.Offset;

								start += charactersInParagraph;
							} while(start < end);
						}

						// For ranged text, every touched paragraph has already been checked, so
						// the whole-element test below is skipped.
						continue;
					}

					if(selectionElement.Element is TextElement)
					{
						TextElement text = element as TextElement;

						// A text element with zero paragraphs leaves elementHasFlag false and so
						// counts as needing the flag.
						for(int i=0; i<text.Paragraphs; ++i)
						{
							bool paragraphHasFlag = false;

							foreach(Flag existingFlag in text.GetParagraphFlags(i))
							{
								if(existingFlag.TypeName == flag.TypeName)
								{
									paragraphHasFlag = true;
									break;
								}
							}

							if(!paragraphHasFlag)
							{
								return true;
							}

							elementHasFlag = true;
						}
					}
					else
					{
						// Non-text elements are judged by their own flag list alone.
						foreach(Flag existingFlag in element.GetFlags())
						{
							if(existingFlag.TypeName == flag.TypeName)
							{
								elementHasFlag = true;
								break;
							}
						}
					}

					if(!elementHasFlag)
					{
						return true;
					}
				}
			}

			return false;
		}

		/// <summary>
		/// Sets the Checked state of one flag type and applies it immediately, recording a single
		/// ElementInfo that Undo and Redo can replay. Unlike Do, it does not go through Redo.
		/// </summary>
		public Selection Check(Selection selection, Flag flag, bool checkedState)
		{
			fOldSelection = (ScribbleSelection)selection;
			fNewSelection = (ElementSelection)fOldSelection;

			// Only the first element of the first selected page is recorded and invalidated.
			DrawElement e = fNewSelection[0][0].Element;
			ElementInfo info = new ElementInfo();

			info.Page = fNewSelection[0].Page;
			info.Element = e;

			// When a text cursor is present, the cursor's whole paragraph is the target: the old
			// range is captured, then a new range is built with the flag's checked state and
			// applied.
			if(fNewSelection.CursorElement != null)
			{
				TextElement text = fNewSelection.CursorElement;

				int para = text.GetCursorParagraph(fNewSelection.Cursor).Index;
				info.OldParaRange = text.GetParagraphRange(text.GetStartOfParagraphCursor(para),
					text.GetEndOfParagraphCursor(para) - text.GetStartOfParagraphCursor(para));

				info.NewParaRange = text.GetParagraphRange(text.GetStartOfParagraphCursor(para),
					text.GetEndOfParagraphCursor(para) - text.GetStartOfParagraphCursor(para),
					flag, checkedState);

				text.ApplyParagraphRange(info.NewParaRange);
			}
			else
			{
				// Every flag of the element is copied into the new set, and only those whose
				// TypeName matches get the new Checked value.
				info.OldFlags = e.GetFlags();

				Flags newFlags = new Flags();

				foreach(Flag existingFlag in e.GetFlags())
				{
					if(flag.TypeName == existingFlag.TypeName)
					{
						existingFlag.Checked = checkedState;
					}

					newFlags.Add(existingFlag);
				}

				e.SetFlags(newFlags);
				info.NewFlags = newFlags;
			}

			fElementInfos.Add(info);

			fScribble.InternalInvalidate(fNewSelection.CursorPage, e.BoundingBoxWithAdornments);

			return fNewSelection;
		}

		/// <summary>
		/// Records the added flag for each selected element and paragraph range, and turns loose
		/// strokes into groups that carry the flag. When groups are created, the selection is
		/// rebuilt so that it points at those groups rather than the raw strokes.
		/// </summary>
		private void Flag(Flag flag)
		{
			bool newInk = false;

			ArrayList pages = new ArrayList();

			foreach(ElementSelectionPage page in fNewSelection)
			{
				ArrayList elements = new ArrayList();

				foreach(ElementSelectionElement selectionElement in page)
				{
					DrawElement element = selectionElement.Element;
					fScribble.InternalInvalidate(page.Page, element.BoundingBoxWithAdornments);

					// Text with inner ranges gets one entry per range. Each entry holds the
					// paragraphs before the change and the same paragraphs with the flag added.
					if(selectionElement.Count > 0 && selectionElement.Element is TextElement)
					{
						TextElement text = element as TextElement;

						// The element has selection ranges within, check those instead of the whole element.
						foreach(ElementSelectionRange range in selectionElement)
						{
							ElementInfo info = new ElementInfo();

							info.Page = page.Page;
							info.Element = element;

							info.OldParaRange = text.GetParagraphRange(Math.Min(range.Anchor, range.Cursor),
								Math.Abs(range.Cursor - range.Anchor));

							info.NewParaRange = text.GetParagraphRangeWithFlag(Math.Min(range.Anchor, range.Cursor),
								Math.Abs(range.Cursor - range.Anchor), flag);

							fElementInfos.Add(info);

							elements.Add(new ElementSelectionElement(selectionElement.Element, selectionElement.ToArray()));
						}
					}
					else if(selectionElement.Element is TextElement)
					{
						TextElement text = element as TextElement;
					
						ElementInfo info = new ElementInfo();

						info.Page = page.Page;
						info.Element = element;

						// A text element selected as a whole is treated as one range from 0 to its
						// full length.
						info.OldParaRange = text.GetParagraphRange(0, text.Length);
						info.NewParaRange = text.GetParagraphRangeWithFlag(0, text.Length, flag);
							
						fElementInfos.Add(info);

						elements.Add(new ElementSelectionElement(selectionElement.Element, selectionElement.ToArray()));
					}
					else
					{
						// Other elements get the flag appended to their existing flags. If a flag
						// of the same TypeName is already present, NewFlags is the unchanged
						// current set, so Redo leaves the element as it was.
						ElementInfo elementInfo = new ElementInfo();

						elementInfo.Page = page.Page;
						elementInfo.Element = element;
						elementInfo.OldFlags = element.GetFlags();

						// See if we already have this flag type.
						bool existingFlag = false;

						Flags newFlags = new Flags();

						foreach(Flag existing in element.GetFlags())
						{
							if(existing.TypeName == flag.TypeName)
							{
								existingFlag = true;
								elementInfo.NewFlags = element.GetFlags();

								break;
							}

							newFlags.Add(existing);
						}

						if(!existingFlag)
						{
							newFlags.Add(flag);
							elementInfo.NewFlags = newFlags;
						}

						elements.Add(new ElementSelectionElement(selectionElement.Element));

						fElementInfos.Add(elementInfo);
					}

					fScribble.InternalInvalidate(page.Page, element.BoundingBoxWithAdornments);
				}

				// Loose ink cannot carry flags, so the selected strokes on this page are grouped
				// through an EditGroups edit that is kept for Undo and Redo.
				Strokes strokes = page.GetStrokes();

				Strokes newStrokes = page.Page.Ink.CreateStrokes();

				if(strokes != null && strokes.Count > 0)
				{
					fScribble.InternalInvalidate(page.Page, strokes.GetBoundingBox());

					EditGroups editGroup = new EditGroups(fScribble);

					ElementSelection groupSelection = (ElementSelection)editGroup.GroupStrokes(fScribble.CreateSelection(page.Page), page.Page, strokes);

					fEditGroups.Add(editGroup);

					foreach(ElementSelectionElement selectionElement in groupSelection[0])
					{
						// For automatic groups, flag them, will remove it on the return.
						if(selectionElement.Element is GroupElement)
						{
							ElementInfo elementInfo = new ElementInfo();

							elementInfo.Page = page.Page;
							elementInfo.Element = selectionElement.Element;
							elementInfo.NewFlags.Add(flag);

							selectionElement.Element.SetFlags(elementInfo.NewFlags);
						}

						elements.Add(new ElementSelectionElement(selectionElement.Element));

						fScribble.InternalInvalidate(page.Page, selectionElement.Element.BoundingBoxWithAdornments);
					}

					// Strokes left ungrouped stay in the rebuilt selection alongside the group
					// elements.
					newStrokes.Add(groupSelection[0].GetStrokes());

					newInk = true;
				}

				// A page entry is always built, but the selection is replaced only when new groups
				// were created.
				pages.Add(new ElementSelectionPage(page.Page, new StrokeIds(page.Page.InkIds, newStrokes), elements.ToArray(typeof(ElementSelectionElement)) as ElementSelectionElement[]));
			}

			if(newInk)
			{
				fNewSelection = (ElementSelection)fScribble.CreateSelection(fNewSelection, pages.ToArray(typeof(ElementSelectionPage)) as ElementSelectionPage[]);
			}
		}

		/// <summary>
		/// Records the removal of the flag type from text paragraph ranges and from elements that
		/// carry it. Automatic groups that would no longer justify themselves are dissolved back
		/// into strokes, and those strokes enter the rebuilt selection.
		/// </summary>
		private void Unflag(Flag flag)
		{
			bool newInk = false;

			ArrayList pages = new ArrayList();

			foreach(ElementSelectionPage page in fNewSelection)
			{
				Strokes newStrokes = page.Page.Ink.CreateStrokes();

				ArrayList elements = new ArrayList();

				foreach(ElementSelectionElement selectionElement in page)
				{
					DrawElement element = selectionElement.Element;
					fScribble.InternalInvalidate(page.Page, element.BoundingBoxWithAdornments);

					if(selectionElement.Count > 0 && selectionElement.Element is TextElement)
					{
						TextElement text = selectionElement.Element as TextElement;

						// The element has selection ranges within, check those instead of the whole element.
						foreach(ElementSelectionRange range in selectionElement)
						{
							ElementInfo info = new ElementInfo();

							info.Page = page.Page;
							info.Element = element;

							info.OldParaRange = text.GetParagraphRange(Math.Min(range.Anchor, range.Cursor),
								Math.Abs(range.Cursor - range.Anchor));

							info.NewParaRange = text.GetParagraphRangeWithoutFlag(Math.Min(range.Anchor, range.Cursor),
								Math.Abs(range.Cursor - range.Anchor), flag);

							fElementInfos.Add(info);

							elements.Add(new ElementSelectionElement(selectionElement.Element, selectionElement.ToArray()));
						}
					}
					else if(selectionElement.Element is TextElement)
					{
						TextElement text = selectionElement.Element as TextElement;

						ElementInfo info = new ElementInfo();

						info.Page = page.Page;
						info.Element = element;

						info.OldParaRange = text.GetParagraphRange(0, text.Length);
						info.NewParaRange = text.GetParagraphRangeWithoutFlag(0, text.Length, flag);
														
						fElementInfos.Add(info);

						elements.Add(new ElementSelectionElement(selectionElement.Element, selectionElement.ToArray()));
					}
					else
					{
						Flags flags = element.GetFlags();

						// Only the first flag whose TypeName matches is removed. Elements without
						// a matching flag get no entry and are not added to the rebuilt page.
						for(int i=0; i<flags.Count; ++i)
						{
							Flag elementFlag = flags[i];

							if(flag.TypeName == elementFlag.TypeName)
							{
								ElementInfo elementInfo = new ElementInfo();
								elementInfo.Page = page.Page;
								elementInfo.Element = element;
								elementInfo.OldFlags = element.GetFlags();

								Flags newFlags = element.GetFlags();
								newFlags.RemoveAt(i);
								elementInfo.NewFlags = newFlags;

								// For an automatic group, the new flags are set for a moment so
								// that CanAutomaticallyUngroup can judge the group without the
								// flag. The old flags are put back at once, so the actual change
								// is still left to Redo.
								if(element is GroupElement && (element as GroupElement).Automatic)
								{
									GroupElement group = element as GroupElement;

									// Check if removing the flag will remove the group!
									group.SetFlags(elementInfo.NewFlags);

									if(group.CanAutomaticallyUngroup)
									{
										// The old flags are restored before ungrouping, so the
										// recorded ungroup edit starts from the group's current
										// state.
										group.SetFlags(elementInfo.OldFlags);

										EditGroups editGroup = new EditGroups(fScribble);
										ElementSelection selection = (ElementSelection)editGroup.UngroupAutomaticGroup(
											fScribble.CreateSelection(fScribble.CreateSelection(page.Page), null, group));
										fEditGroups.Add(editGroup);

										Strokes ungroupedStrokes = selection[0].GetStrokes();

										// The strokes freed by ungrouping replace the group in
										// this page's selection.
										if(ungroupedStrokes != null && ungroupedStrokes.Count > 0)
										{
											newStrokes.Add(ungroupedStrokes);
										}

										// Remove this version of the element, the element was recreated with the strokes.
										newInk = true;
									}
									else
									{
										// The group survives without the flag, so it stays
										// selected as an element.
										elements.Add(new ElementSelectionElement(group));
									}
								}
								else
								{
									elements.Add(new ElementSelectionElement(selectionElement.Element));
								}

								// The flag change is recorded even for a group that is being
								// dissolved. Redo replays the ungroup first and then applies these
								// flags.
								fElementInfos.Add(elementInfo);

								break;
							}
						}
					}

					fScribble.InternalInvalidate(page.Page, element.BoundingBoxWithAdornments);
				}

				pages.Add(new ElementSelectionPage(page.Page, page.Page.InkIds.CreateStrokeIds(newStrokes), elements.ToArray(typeof(ElementSelectionElement)) as ElementSelectionElement[]));
			}
			
			// The selection is rebuilt only when some group was dissolved; otherwise the original
			// element selection is kept.
			if(newInk)
			{
				fNewSelection = (ElementSelection)fScribble.CreateSelection(fNewSelection, pages.ToArray(typeof(ElementSelectionPage)) as ElementSelectionPage[]);
			}
		}

		// Try to figure out what was highlighted.
		private void GenerateSelectionFromCursor()
		{
			// A text cursor selects its whole paragraph, from its start cursor to its end cursor,
			// and no distance search takes place.
			if(fOldSelection.CursorElement != null)
			{
				int paraNum = fOldSelection.CursorElement.GetCursorParagraph(fOldSelection.Cursor).Index;

				int start = fOldSelection.CursorElement.GetStartOfParagraphCursor(paraNum);
				int end = fOldSelection.CursorElement.GetEndOfParagraphCursor(paraNum);

				fNewSelection = ElementSelection.CreateSelection(fOldSelection.CursorPage, fOldSelection.CursorElement,
					start, end);

				return;
			}

			// closestIndex holds a paragraph number only when the winner is a text paragraph, and
			// -1 for any other element or ink.
			Element closestToCaret = null;
			int closestIndex = -1;

			double closestDistance = Double.MaxValue;
			// Until some bounding box contains the caret, the candidate nearest the caret wins.
			// After the first containing box is found, strict mode accepts only boxes that contain
			// the caret, and among those the nearest one wins.
			bool strict = false;

			Point caret = new Point(fOldSelection.CaretLocation.X, fOldSelection.CaretLocation.Y);

			foreach(DrawElement element in fOldSelection.CursorPage.DrawElements)
			{
				if(element is TextElement)
				{
					TextElement text = element as TextElement;

					for(int i=0; i<text.Paragraphs; ++i)
					{
						Rectangle paraBoundingBox = text.GetParagraphBoundingBox(i);

						Point paraLocation = paraBoundingBox.Location;

						// Distance is measured from the box's top-left corner, not its center. For
						// example, with the caret at (10,10), a box at (0,0) scores about 14.1. A
						// containing box at (5,5) then scores about 7.1 and switches on strict
						// mode, and a later containing box at (8,8) wins with about 2.8.
						double distance = Math.Sqrt(Math.Abs(Math.Pow(paraLocation.X - caret.X, 2) + Math.Pow(paraLocation.Y - caret.Y, 2)));

						if(strict)
						{
							if(paraBoundingBox.Contains(caret) && distance < closestDistance)
							{
								closestToCaret = element;
								closestIndex = i;
								closestDistance = distance;
							}
						}
						else
						{
							if(paraBoundingBox.Contains(caret))
							{
								closestToCaret = element;
								closestIndex = i;
								closestDistance = distance;
								strict = true;
							}
							else if(distance < closestDistance)
							{
								closestToCaret = element;
								closestIndex = i;
								closestDistance = distance;
							}
						}
					}				
				}
				else
				{
					Point location = element.BoundingBox.Location;

					double distance = Math.Sqrt(Math.Abs(Math.Pow(location.X - caret.X, 2) + Math.Pow(location.Y - caret.Y, 2)));

					if(strict)
					{
						if(element.BoundingBox.Contains(caret) && distance < closestDistance)
						{
							closestToCaret = element;
							closestIndex = -1;
							closestDistance = distance;
						}
					}
					else
					{
						if(element.BoundingBox.Contains(caret))
						{
							closestToCaret = element;
							closestIndex = -1;
							closestDistance = distance;
							strict = true;
						}
						else if(distance < closestDistance)
						{
							closestToCaret = element;
							closestIndex = -1;
							closestDistance = distance;
						}
					}
				}
			}

			// Ink drawings are measured as whole items. Ink paragraphs are measured line by line,
			// so a line of ink can be chosen on its own.
			foreach(InkElement inkElement in fOldSelection.CursorPage.InkElements)
			{
				if(inkElement is InkDrawingElement)
				{
					Point location = inkElement.BoundingBox.Location;

					double distance = Math.Sqrt(Math.Abs(Math.Pow(location.X - caret.X, 2) + Math.Pow(location.Y - caret.Y, 2)));

					if(strict)
					{
						if(inkElement.BoundingBox.Contains(caret) && distance < closestDistance)
						{
							closestToCaret = inkElement;
							closestIndex = -1;
							closestDistance = distance;
						}
					}
					else
					{
						if(inkElement.BoundingBox.Contains(caret))
						{
							closestToCaret = inkElement;
							closestIndex = -1;
							closestDistance = distance;
							strict = true;
						}
						else if(distance < closestDistance)
						{
							closestToCaret = inkElement;
							closestIndex = -1;
							closestDistance = distance;
						}
					}
				}

				// Now if it is a paragraph, we need to break it down into lines and make sure we hit one there.
				if(inkElement is InkParagraphElement)
				{
					foreach(InkLineElement subInkElement in inkElement.Elements)
					{
						Point location = subInkElement.BoundingBox.Location;

						double distance = Math.Sqrt(Math.Abs(Math.Pow(location.X - caret.X, 2) + Math.Pow(location.Y - caret.Y, 2)));

						if(strict)
						{
							if(subInkElement.BoundingBox.Contains(caret) && distance < closestDistance)
							{
								closestToCaret = subInkElement;
								closestIndex = -1;
								closestDistance = distance;
							}
						}
						else
						{
							if(subInkElement.BoundingBox.Contains(caret))
							{
								closestToCaret = subInkElement;
								closestIndex = -1;
								closestDistance = distance;
								strict = true;
							}
							else if(distance < closestDistance)
							{
								closestToCaret = subInkElement;
								closestIndex = -1;
								closestDistance = distance;
							}
						}
					}
				}
			}

			// If no candidate was found, fNewSelection stays null and Do treats the edit as a
			// no-op.
			if(closestToCaret != null)
			{
				// A text paragraph winner selects that paragraph's full cursor range.
				if(closestToCaret is TextElement && closestIndex != - 1)
				{
					// Old style with lines, create the selection and select the whole line!
					TextElement text = closestToCaret as TextElement;

					int start = text.GetStartOfParagraphCursor(closestIndex);
					int end = text.GetEndOfParagraphCursor(closestIndex);

					fNewSelection = ElementSelection.CreateSelection(fOldSelection.CursorPage, text,
						start, end);

					return;
				}

				// Any other drawing element is selected whole; an ink winner is selected through
				// its strokes.
				if(closestToCaret is DrawElement)
				{
					fNewSelection = (ElementSelection)fScribble.CreateSelection(fOldSelection, null, closestToCaret as DrawElement);
					return;
				}

				if(closestToCaret is InkElement)
				{
					fNewSelection = (ElementSelection)fScribble.CreateSelection(fOldSelection, (closestToCaret as InkElement).GetStrokes());
					return;
				}
			}
		}
	}
}
