/*
 * Records one undoable edit that adds or removes whole drawing elements, ranges of text inside
 * text elements and ink strokes on one or more pages, and replays it through InsertElements and
 * DeleteElements. The public entry points (StrokeInserted, StrokeDeleting, the Insert and Delete
 * overloads and Paste) fill fPages with PageInfo records. Each record holds ElementInfo entries,
 * with RangeInfo entries for partial text, and the entry points also set fInsert, fSelect and the
 * old and new selections in full and caret-only forms. Insert, Delete and Paste also carry out the
 * change, while StrokeInserted and StrokeDeleting only record the stroke. Undo runs the opposite
 * of the recorded direction and Redo the same one, with any CascadeElements step undone first and
 * redone last. The static CanPaste, DoesPasteAsText and Copy work on clipboard data objects.
 */
using System;
using System.IO;
using System.Xml;
using System.Collections;
using System.Globalization;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using Microsoft.Ink;

namespace Garviria.Ink.EditOperations
{
	using Garviria.Ink;
	using Garviria.Ink.Scribble;

	//=========================================================================
	//=========================================================================
	//
	// this class is responsible for adding and removing elements
	//
	//=========================================================================
	//=========================================================================

	internal class EditElements : EditOperation
	{
		//---------------------------------------------------------------
		// used to keep track of pages
		//---------------------------------------------------------------

		class PageInfo
		{
			/// <summary>
			/// Page the recorded strokes and elements belong to; LoadStrokes pastes back into this
			/// page's ink and remaps ids through its InkIds.
			/// </summary>
			Page fPage;
			/// <summary>
			/// Ids of the saved strokes, used by GetStrokes to find the live strokes and by
			/// LoadStrokes to give recreated strokes the same ids again.
			/// </summary>
			StrokeIds fStrokeIds;
			/// <summary>
			/// Serialized copy of the strokes taken with ClipboardCopy in extract-only mode, so the
			/// strokes can be recreated after they were deleted from the ink; null means nothing
			/// was saved, which AnyStrokes reports.
			/// </summary>
			System.Windows.Forms.IDataObject fStrokeData;
			/// <summary>
			/// Bounding box of the strokes at save time; LoadStrokes pastes at the origin and
			/// scales the copy back into this rectangle.
			/// </summary>
			Rectangle fStrokeRectangle;
			/// <summary>
			/// ElementInfo entries for this page; the element-selection branch of Delete sorts them
			/// by index, DeleteElements walks them from last to first and InsertElements from first
			/// to last.
			/// </summary>
			ArrayList fElements;

			public PageInfo(Page page)
			{
				fPage = page;
				fStrokeIds = null;
				fStrokeData = null;
				fStrokeRectangle = Rectangle.Empty;
				fElements = new ArrayList();
			}
		
			public Page Page
			{
				get { return fPage; }
			}

			public ArrayList Elements
			{
				get { return fElements; }
			}

			public void SaveStrokes(Strokes strokes)
			{
				// Null or empty input is ignored and leaves earlier saved ids and data in place,
				// so a second call with no strokes does not erase a previous save.
				if (strokes != null && strokes.Count > 0)
				{
					// Ids are captured together with the serialized copy so LoadStrokes can give
					// the recreated strokes these same ids.
					fStrokeIds = fPage.InkIds.CreateStrokeIds(strokes);
					fStrokeData = strokes.Ink.ClipboardCopy(strokes,
						InkClipboardFormats.InkSerializedFormat,
						InkClipboardModes.ExtractOnly);
					// The box lets LoadStrokes restore position and size, because its paste is
					// always made at (0,0).
					fStrokeRectangle = strokes.GetBoundingBox();
				}
			}

			public Strokes LoadStrokes()
			{
				// Without saved data there is nothing to recreate and the caller gets null, which
				// InsertElements treats as no strokes.
				if (fStrokeData != null)
				{
					// Pasting at (0,0) and then scaling into the saved rectangle puts the strokes
					// back where they were; remapping gives them the saved ids so later GetStrokes
					// calls find them.
					Strokes strokes = fPage.Ink.ClipboardPaste(new Point(0,0), fStrokeData);
					strokes.ScaleToRectangle(fStrokeRectangle);
					fPage.InkIds.Remap(strokes, fStrokeIds);
					return strokes;
				}
				return null;
			}

			public bool AnyStrokes
			{
				get { return fStrokeData != null; }
			}

			public Strokes GetStrokes()
			{
				// Resolves the saved ids to strokes currently in the ink; DeleteElements uses this
				// to find what to remove, while LoadStrokes brings deleted strokes back.
				if (fStrokeIds != null)
				{
					return fStrokeIds.GetStrokes();
				}
				return null;
			}
		}

		//---------------------------------------------------------------
		// used to keep track of element ranges
		//---------------------------------------------------------------

		class ElementInfo : IComparable
		{
			/// <summary>
			/// Position of the element in its page's DrawElements list; InsertElements inserts at
			/// this index and DeleteElements removes at it, so it must match the list at replay
			/// time.
			/// </summary>
			int fIndex;
			DrawElement fElement;
			/// <summary>
			/// RangeInfo entries for text cut out of or pasted into the element; an empty list
			/// means the whole element is inserted or removed.
			/// </summary>
			ArrayList fRanges;
		
			public ElementInfo(int index, DrawElement element)
			{
				fIndex = index;
				fElement = element;
				fRanges = new ArrayList();
			}

			public int Index
			{
				get { return fIndex; }
			}

			public DrawElement Element
			{
				get { return fElement; }
			}

			public ArrayList Ranges
			{
				get { return fRanges; }
			}

			#region IComparable Members

			public int CompareTo(object obj)
			{
				// Orders by element index for ArrayList.Sort; anything that is not an ElementInfo
				// compares as equal. Example: indices 5 and 2 give 3, so index 2 sorts first.
				if (obj is ElementInfo)
				{
					return fIndex - ((ElementInfo)obj).fIndex;
				}
				return 0;
			}

			#endregion
		}

		//---------------------------------------------------------------
		// used to keep track of element ranges
		//---------------------------------------------------------------

		class RangeInfo : IComparable
		{
			/// <summary>
			/// Character offset where the range starts; it is the sort key and the point where
			/// InsertElements inserts and DeleteElements deletes.
			/// </summary>
			int fCursor;
			/// <summary>
			/// Text removed from or inserted at Cursor; its Length is the span DeleteElements
			/// deletes.
			/// </summary>
			TextRange fRange;
			/// <summary>
			/// A single paragraph-break range, set only when a deleted range starts at offset 0 and
			/// takes its paragraph break; DeleteElements appends it before deleting, and
			/// InsertElements removes the end character after reinserting the range.
			/// </summary>
			TextRange fTail;
			/// <summary>
			/// Box width of the element when the range was recorded; on replay it is written back
			/// to the element when AutoWidth is false.
			/// </summary>
			int fWidth;
			bool fAutoWidth;
			/// <summary>
			/// Zero or negative column change recorded for a deletion; DeleteElements passes it to
			/// ShiftColumn after deleting, InsertElements passes its negation before reinserting.
			/// </summary>
			int fColumnShift;
			/// <summary>
			/// Number of characters after the range end that belong to the shifted column block,
			/// passed to ShiftColumn as the extent.
			/// </summary>
			int fColumnMax;
			/// <summary>
			/// Level counterpart of ColumnShift, applied through ShiftLevel in the same order.
			/// </summary>
			int fLevelShift;
			/// <summary>
			/// Level counterpart of ColumnMax, the extent passed to ShiftLevel.
			/// </summary>
			int fLevelMax;

			public RangeInfo(int cursor)
			{
				fCursor = cursor;
				fRange = null;
				fTail = null;
				fWidth = 0;
				fAutoWidth = false;
				fColumnShift = 0;
				fColumnMax = 0;
				fLevelShift = 0;
				fLevelMax = 0;
			}

			public int Cursor
			{
				get { return fCursor; }
			}

			public TextRange Range
			{
				get { return fRange; }
				set { fRange = value; }
			}

			public TextRange Tail
			{
				get { return fTail; }
				set { fTail = value; }
			}

			public int Width
			{
				get { return fWidth; }
				set { fWidth = value; }
			}

			public bool AutoWidth
			{
				get { return fAutoWidth; }
				set { fAutoWidth = value; }
			}

			public int ColumnShift
			{
				get { return fColumnShift; }
				set { fColumnShift = value; }
			}

			public int ColumnMax
			{
				get { return fColumnMax; }
				set { fColumnMax = value; }
			}
			
			public int LevelShift
			{
				get { return fLevelShift; }
				set { fLevelShift = value; }
			}

			public int LevelMax
			{
				get { return fLevelMax; }
				set { fLevelMax = value; }
			}

			#region IComparable Members

			public int CompareTo(object obj)
			{
				if (obj is RangeInfo)
				{
					// Orders ranges by start offset, so DeleteElements removes them from the
					// highest offset down and InsertElements restores them from the lowest up,
					// keeping the other recorded offsets valid.
					return fCursor - ((RangeInfo)obj).fCursor;
				}
				return 0;
			}

			#endregion
		}

		//-------------------------------------------------------------------
		// fields
		//-------------------------------------------------------------------
		
		Scribble fScribble;						// scribble
		ScribbleSelection fOldSelection;		// original selection
		ScribbleSelection fNewSelection;		// new selection
		ScribbleSelection fOldEmptySelection;	// original selection as empty
		ScribbleSelection fNewEmptySelection;	// new selection as empty
		CascadeElements fCascade;				// cascade after enlarge
		/// <summary>
		/// True when the recorded edit added content: Redo then calls InsertElements and Undo
		/// DeleteElements; false reverses both.
		/// </summary>
		bool fInsert;							// insert or delete elements
		/// <summary>
		/// True makes Undo and Redo return the full old or new selection; false makes them return
		/// the caret-only forms.
		/// </summary>
		bool fSelect;							// select or not

		/// <summary>
		/// PageInfo records in the order they were added; both replay methods walk them in this
		/// order, and Paste checks the count to see whether anything was loaded.
		/// </summary>
		ArrayList fPages;						// array of page ranges

		//-------------------------------------------------------------------
		// constructor
		//-------------------------------------------------------------------
		
		public EditElements(Scribble scribble) : base(scribble)
		{
			// fPages starts empty; an entry point that records nothing leaves it empty.
			fScribble = scribble;
			fPages = new ArrayList();
		}
	
		//-------------------------------------------------------------------
		// undo/redo methods
		//-------------------------------------------------------------------

		public override Selection Undo(Selection selection)
		{
			// The cascade is reversed first, while the element is still enlarged, then the
			// recorded content is removed or restored; Redo does the same two steps in the
			// opposite order.
			if (fCascade != null)
			{
				fCascade.Undo(selection);
			}
			// An insert is undone by deleting and a delete by inserting; the returned selection
			// comes from the replay method.
			return fInsert ? DeleteElements() : InsertElements();
		}

		//-------------------------------------------------------------------

		public override Selection Redo(Selection selection)
		{
			// The cascade is redone with the selection returned by the replay, after the content
			// is back in place.
			Selection newSelection = fInsert ? InsertElements() : DeleteElements();
			if (fCascade != null)
			{
				fCascade.Redo(newSelection);
			}
			return newSelection;
		}

		//-------------------------------------------------------------------

		public Selection StrokeInserted(Selection selection, Stroke stroke)
		{
			// Wraps the single stroke in a Strokes collection of its own ink so it can be selected
			// and saved like any stroke set.
			Strokes stokeElements = stroke.Ink.CreateStrokes();
			stokeElements.Add(stroke);

			// The old selection selects the stroke at the current caret; with fInsert true and
			// fSelect false, Undo deletes the stroke and returns the caret form.
			fOldSelection = ElementSelection.CreateSelection(
				((ScribbleSelection)selection).CursorPage,
				((ScribbleSelection)selection).CaretLocation,
				stokeElements);
			fInsert = true;
			fSelect = false;

			// Only the stroke is saved, with no element entries, and the page itself is not
			// changed by this method.
			PageInfo page = new PageInfo(fOldSelection.CursorPage);
			page.SaveStrokes(stokeElements);
			fPages.Add(page);

			fScribble.InternalChanged();

			// The caret for both old and new caret forms is the stroke's last point;
			// StrokeDeleting uses the first point instead.
			Point[] points = stroke.GetPoints();
			fNewSelection = ElementSelection.CreateSelection(
				page.Page,
				fOldSelection.CaretLocation,
				stokeElements);
			fNewEmptySelection = ScribbleSelection.CreateSelection(
				page.Page,
				points[points.Length - 1]);
			fOldEmptySelection = fNewEmptySelection;
			return fNewEmptySelection;
		}

		//-------------------------------------------------------------------

		public Selection StrokeDeleting(Selection selection, Stroke stroke)
		{
			// Same recording as StrokeInserted but with fInsert false, so Redo deletes the stroke
			// and Undo recreates it from the saved copy.
			Strokes stokeElements = stroke.Ink.CreateStrokes();
			stokeElements.Add(stroke);

			fOldSelection = ElementSelection.CreateSelection(
				((ScribbleSelection)selection).CursorPage,
				((ScribbleSelection)selection).CaretLocation,
				stokeElements);
			fInsert = false;
			fSelect = false;

			PageInfo page = new PageInfo(fOldSelection.CursorPage);
			page.SaveStrokes(stokeElements);
			fPages.Add(page);

			fScribble.InternalChanged();

			Point[] points = stroke.GetPoints();
			fNewSelection = ElementSelection.CreateSelection(
				page.Page,
				fOldSelection.CaretLocation,
				stokeElements);
			// The caret goes to the first point of the stroke.
			fNewEmptySelection = ScribbleSelection.CreateSelection(
				page.Page,
				points[0]);
			fOldEmptySelection = fNewEmptySelection;
			return fNewEmptySelection;
		}

		//-------------------------------------------------------------------

		public Selection Insert(Selection selection, int index, DrawElement element)
		{
			// Wraps the element in a one-element array, so the group-element restriction of the
			// array overload applies.
			return Insert(selection, index, new DrawElement[] { element });
		}

		public Selection Insert(Selection selection, int index, DrawElement[] elements)
		{
			// The selection is cast with as, so it must be a ScribbleSelection; its cursor page
			// receives the elements.
			fOldSelection = selection as ScribbleSelection;
			fInsert = true;
			fSelect = false;

			PageInfo page = new PageInfo(fOldSelection.CursorPage);

			// Clamps the insert index to the end of the list. Example: with 3 elements on the page
			// and index 10, the new elements go in at 3, 4 and so on.
			index = Math.Min(page.Page.DrawElements.Count, index);
		
			Point iPoint = Point.Empty;

			for (int i = 0; i < elements.Length; i++)
			{
				if (elements[i] is GroupElement)
				{
					// Group elements are rejected before the page record is added to fPages, so a
					// failing call records and changes nothing.
					throw (new ArgumentException("Insert can not insert Group elements."));
				}

				// Consecutive indices keep the array order when InsertElements inserts them from
				// first to last.
				ElementInfo ei = new ElementInfo(index+i, elements[i]);
				page.Elements.Add(ei);
				if (i == 0)
				{
					// iPoint becomes the top-left of the union of the boxes, taking minimum X and
					// minimum Y separately. Example: boxes at (50,80) and (30,120) give (30,80);
					// an empty array leaves (0,0).
					iPoint = ei.Element.BoundingBox.Location;
				}
				else
				{
					Point eiLocation = ei.Element.BoundingBox.Location;
					iPoint.X = Math.Min(eiLocation.X, iPoint.X);
					iPoint.Y = Math.Min(ei.Element.BoundingBox.Location.Y, iPoint.Y);
				}
			}

			fPages.Add(page);

			// The new selection selects every inserted element; both caret forms sit at iPoint.
			fNewSelection = ElementSelection.CreateSelection(
				page.Page,
				iPoint,
				null,
				elements);
			fNewEmptySelection = ScribbleSelection.CreateSelection(
				page.Page,
				iPoint);
			fOldEmptySelection = fNewEmptySelection;

			// Performs the insertion now; with fSelect false the caller gets fNewEmptySelection.
			return InsertElements();
		}

		//-------------------------------------------------------------------

		public Selection Insert(Selection selection, TextRange range)
		{
			// Inserts one text range either inside the caret's text element or into a new text
			// element at the caret.
			fOldSelection = selection as ScribbleSelection;
			fInsert = true;
			fSelect = false;

			PageInfo page = new PageInfo(fOldSelection.CursorPage);

			int eIndex;
			TextElement eText;
			int eCursor;
		
			// With a caret inside text, the range goes into that element at the caret, and the old
			// caret form is the old selection itself.
			if (fOldSelection.CursorElement != null)
			{
				eIndex = page.Page.DrawElements.IndexOf(fOldSelection.CursorElement);
				eText = fOldSelection.CursorElement;
				eCursor = fOldSelection.Cursor;

				fOldEmptySelection = fOldSelection;
			}
			else
			{
				// No text under the caret: a new empty text element of width 0 at the caret with
				// the current attributes is prepared at the end of the list; InsertElements adds
				// it to the page because it is empty.
				eIndex = page.Page.DrawElements.Count;

				Point cPoint = fOldSelection.CaretLocation;
				eText = new TextElement(
					page.Page,
					cPoint.X, cPoint.Y,
					0,
					fScribble.CurrentAttributes);
				eCursor = 0;

				fOldEmptySelection = ScribbleSelection.CreateSelection(
					page.Page,
					cPoint);
			}
		
			// Box before insertion, compared with the box afterwards to decide on a cascade.
			Rectangle eBoundingBox = eText.BoundingBox;

			ElementInfo ei = new ElementInfo(eIndex, eText);

			// Width and AutoWidth are recorded before the text goes in, so undoing restores the
			// element's earlier width.
			RangeInfo ri = new RangeInfo(eCursor);
			ri.Range = range;
			ri.Width = eText.BoundingBox.Width;
			ri.AutoWidth = eText.AutoWidth;

			ei.Ranges.Add(ri);
			page.Elements.Add(ei);
			fPages.Add(page);

			page.Page.UpdateSize();

			// The new selection spans the inserted text and the caret form sits right after it.
			// Example: cursor 4 and a 6-character range select 4 to 10 and put the caret at 10.
			fNewSelection = ElementSelection.CreateSelection(
				page.Page,
				ei.Element as TextElement,
				eCursor,
				eCursor + ri.Range.Length);
			fNewEmptySelection = ScribbleSelection.CreateSelection(
				page.Page,
				ei.Element as TextElement,
				eCursor + ri.Range.Length);

			Selection selectionInsert = InsertElements();

			Rectangle newBoundingBox = eText.BoundingBox;
			// Only growth in height starts a cascade; it is stored so Undo and Redo replay it.
			if (newBoundingBox.Height > eBoundingBox.Height)
			{
				fCascade = new CascadeElements(fScribble);
				fCascade.Do(fNewSelection, eText, eBoundingBox, newBoundingBox);
			}

			return selectionInsert;
		}

		//-------------------------------------------------------------------

		public Selection Delete(Selection selection, int repeat)
		{
			// repeat counts characters for a caret delete: negative deletes before the caret,
			// positive after it.
			fOldSelection = selection as ScribbleSelection;
			// Caret form of the old selection at its caret location; replaced below when a text
			// element decides the caret.
			fOldEmptySelection = ScribbleSelection.CreateSelection(
				fOldSelection.CursorPage,
				fOldSelection.CaretLocation);

			// These describe the text element that places the caret after deletion; they stay null
			// or zero when only whole elements or strokes are deleted.
			Page   nPage    = null;
			TextElement nElement = null;
			int    nCursor  = 0;
			int    nLength  = 0;

			// Element selection: every selected element, text range and stroke is deleted, and
			// with fSelect true Undo returns the full old selection.
			if (fOldSelection is ElementSelection)
			{
				fInsert = false;
				fSelect = true;

				ElementSelection oElements = selection as ElementSelection;
				foreach (ElementSelectionPage oElementsPage in oElements)
				{
					PageInfo page = new PageInfo(oElementsPage.Page);

					// Strokes starts as the page's selected strokes; group elements add their own
					// strokes below so they are saved and recreated with the group.
					Strokes strokes = oElementsPage.GetStrokes();

					foreach (ElementSelectionElement oElement in oElementsPage)
					{
						//------------------------------------
						// no info, delete entire element
						//------------------------------------

						if (oElement.Count == 0)
						{
							// A whole element is recorded at its current index; sorting later lets
							// DeleteElements remove the highest index first.
							int index = page.Page.DrawElements.IndexOf(oElement.Element);
							ElementInfo ei = new ElementInfo(index, oElement.Element);
							page.Elements.Add(ei);

							if (ei.Element is GroupElement)
							{
								Strokes groupElements = (ei.Element as GroupElement).GetStrokes(true);
								if (groupElements != null && groupElements.Count > 0)
								{
									strokes.Add(groupElements);
								}
							}
						}

						//------------------------------------
						// must be text range, add text range
						//------------------------------------

						else
						{
							TextElement text = oElement.Element as TextElement;
							int index = page.Page.DrawElements.IndexOf(oElement.Element);
							ElementInfo ei = new ElementInfo(index, text);

							foreach (ElementSelectionRange oTextRange in oElement)
							{
								// Anchor and cursor can be in either order; the range always runs
								// from the smaller to the larger offset.
								int cursor = Math.Min(oTextRange.Anchor, oTextRange.Cursor);
								int anchor= Math.Max(oTextRange.Anchor, oTextRange.Cursor);

								RangeInfo ri = new RangeInfo(cursor);

								// A range that starts a paragraph and ends just before a paragraph
								// break takes the break too, removing the whole paragraph.
								// Example: in "ab\rcd\ref", selecting "cd" (3 to 5) grows to 3 to
								// 6. When the range starts at 0, a single break is also kept as
								// Tail.
								if ((cursor == 0 || text[cursor-1] == '\r') && text[anchor] == '\r')
								{
									if (cursor == 0)
									{
										ri.Tail = TextElement.CreateTextRangeFromRawText(new String('\r', 1), fScribble.CurrentAttributes, 0, 0);
									}
									++anchor;
								}
								ri.Range = text.GetTextRange(cursor, anchor - cursor);
								ri.Width = text.BoundingBox.Width;
								ri.AutoWidth = text.AutoWidth;

								// Column and level shifts are recorded only when the range starts
								// at the beginning of a paragraph.
								TextIndex cPar = text.GetCursorParagraph(ri.Cursor);

								if (cPar.Offset == 0)
								{
									int ePar = text.GetCursorParagraph(Math.Min(ri.Cursor + ri.Range.Length, text.Length)).Index;
									// Start paragraph column minus end paragraph column, capped at
									// 0, so it is nonzero only when the end paragraph is deeper.
									// Example: start column 1 and end column 3 give -2;
									// DeleteElements then calls ShiftColumn with -2 after deleting
									// and InsertElements with 2 before reinserting.
									ri.ColumnShift = Math.Min(text.GetParagraphColumn(cPar.Index) - text.GetParagraphColumn(ePar), 0);
									ri.LevelShift = Math.Min(text.GetParagraphLevel(cPar.Index) - text.GetParagraphLevel(ePar), 0);
								}

								if (ri.ColumnShift != 0)
								{
									// Measures the block that moves with the shift: from the
									// paragraph holding the range end, following paragraphs are
									// taken while their column is not below its column. Example:
									// range end at 20 in a column-3 paragraph ending at 30, next
									// paragraph column 4 ending at 45, then column 2, gives
									// ColumnMax 45 - 20 = 25.
									int rangeEnd = Math.Min(ri.Cursor + ri.Range.Length, text.Length);
									int par = text.GetCursorParagraph(rangeEnd).Index;
									int column = text.GetParagraphColumn(par);
									par++;
									while (par < text.Paragraphs && text.GetParagraphColumn(par) >= column)
									{
										par++;
									}
									ri.ColumnMax = text.GetEndOfParagraphCursor(par-1) - rangeEnd;
								}

								// Same measurement by level, giving LevelMax.
								if (ri.LevelShift != 0)
								{
									int rangeEnd = Math.Min(ri.Cursor + ri.Range.Length, text.Length);
									int par = text.GetCursorParagraph(rangeEnd).Index;
									int level = text.GetParagraphLevel(par);
									par++;
									while (par < text.Paragraphs && text.GetParagraphLevel(par) >= level)
									{
										par++;
									}
									ri.LevelMax = text.GetEndOfParagraphCursor(par-1) - rangeEnd;
								}

								ei.Ranges.Add(ri);
							}

							// Sorted by start offset so DeleteElements can delete the highest
							// range first.
							ei.Ranges.Sort();
							page.Elements.Add(ei);
						}
					}
					// Elements sorted by index for reverse removal; strokes, group strokes
					// included, are saved while they still exist.
					page.Elements.Sort();
					page.SaveStrokes(strokes);

					fPages.Add(page);
				}

				//------------------------------------
				// save element used to determine form
				//------------------------------------

				if (fOldSelection.CursorElement != null)
				{
					// With a caret element, the caret after deletion goes to the first range of
					// the lowest-index element on the first page.
					PageInfo page = fPages[0] as PageInfo;
					ElementInfo ei = page.Elements[0] as ElementInfo;
					RangeInfo ri = ei.Ranges[0] as RangeInfo;

					nPage = page.Page;
					nElement = ei.Element as TextElement;
					// nCursor is clamped to the length left after removing that range. Example:
					// length 10 and a 2-character range at 8 give min(8, 8) = 8.
					nCursor = Math.Min(ri.Cursor, nElement.Length - ri.Range.Length);
					nLength= ri.Range.Length;

					fOldEmptySelection = ScribbleSelection.CreateSelection(
						nPage,
						nElement,
						nCursor);
				}
			}

			//------------------------------------
			// element form, delete specified range
			//------------------------------------
	
			else if (fOldSelection.CursorElement != null)
			{
				// Caret form: deletes repeat characters around the caret in its text element; with
				// fSelect false the replays return caret forms.
				fInsert = false;
				fSelect = false;

				PageInfo page = new PageInfo(fOldSelection.CursorPage);
				int index = page.Page.DrawElements.IndexOf(fOldSelection.CursorElement);
				TextElement text = fOldSelection.CursorElement;
				ElementInfo ei = new ElementInfo(index, text);

				int cursor = fOldSelection.Cursor;

				// Clamps the count to the text. Example: caret 3 with repeat -5 gives -3, deleting
				// 0 to 3; caret 8 in 10 characters with repeat 5 gives 2, deleting 8 to 10.
				if (repeat < 0)
				{
					repeat = Math.Max(-cursor, repeat);
				}
				else
				{
					repeat = Math.Min(text.Length - cursor, repeat);
				}
				// The range starts at the lower of caret and caret plus repeat, so backward and
				// forward deletes both become a forward range.
				RangeInfo ri = new RangeInfo(Math.Min(cursor,cursor+repeat));
				int anchor= Math.Max(cursor,cursor+repeat);

				ri.Range = text.GetTextRange(ri.Cursor, anchor - ri.Cursor);
				ri.Width = text.BoundingBox.Width;
				ri.AutoWidth = text.AutoWidth;

				// Column and level shifts are recorded exactly as in the element-selection branch.
				TextIndex cPar = text.GetCursorParagraph(ri.Cursor);

				if (cPar.Offset == 0)
				{
					int ePar = text.GetCursorParagraph(Math.Min(ri.Cursor + ri.Range.Length, text.Length)).Index;
					ri.ColumnShift = Math.Min(text.GetParagraphColumn(cPar.Index) - text.GetParagraphColumn(ePar), 0);
					ri.LevelShift = Math.Min(text.GetParagraphLevel(cPar.Index) - text.GetParagraphLevel(ePar), 0);
				}

				if (ri.ColumnShift != 0)
				{
					int rangeEnd = Math.Min(ri.Cursor + ri.Range.Length, text.Length);
					int par = text.GetCursorParagraph(rangeEnd).Index;
					int column = text.GetParagraphColumn(par);
					par++;
					while (par < text.Paragraphs && text.GetParagraphColumn(par) >= column)
					{
						par++;
					}
					ri.ColumnMax = text.GetEndOfParagraphCursor(par-1) - rangeEnd;
				}

				if (ri.LevelShift != 0)
				{
					int rangeEnd = Math.Min(ri.Cursor + ri.Range.Length, text.Length);
					int par = text.GetCursorParagraph(rangeEnd).Index;
					int level = text.GetParagraphLevel(par);
					par++;
					while (par < text.Paragraphs && text.GetParagraphLevel(par) >= level)
					{
						par++;
					}
					ri.LevelMax = text.GetEndOfParagraphCursor(par-1) - rangeEnd;
				}

				ei.Ranges.Add(ri);
				page.Elements.Add(ei);
				fPages.Add(page);

				nPage = page.Page;
				nElement = ei.Element as TextElement;
				nCursor = ri.Cursor;
				nLength = ri.Range.Length;

				// For a backward delete the old caret is the range end, nCursor minus repeat.
				// Example: a range at 0 with repeat -3 restores the caret to 3 on Undo.
				fOldEmptySelection = ScribbleSelection.CreateSelection(
					nPage,
					nElement,
					repeat < 0 ? nCursor - repeat : nCursor);
			}

			else
			{
				// Neither an element selection nor a caret in text: nothing is recorded and the
				// selection comes back unchanged.
				return selection;
			}
		

			//------------------------------------
			// figure out new selection
			//------------------------------------

			if (nPage != null && nElement != null)
			{
				// If text remains, the caret goes to nCursor in the element; otherwise the element
				// becomes empty and DeleteElements removes it, so the caret is a page point taken
				// from GetCursorCaret.
				if (nElement.Length - nLength > 0)
				{
					fNewSelection = ScribbleSelection.CreateSelection(
						nPage,
						nElement,
						nCursor);
				}
				else
				{
					// Combines object and view transforms; Elements[0] and Elements[3] are the
					// matrix's horizontal and vertical scale terms, which GetCursorCaret receives.
					Matrix transform = new Matrix();
					transform.Multiply(fScribble.Overlay.ObjectTransform, MatrixOrder.Prepend);
					transform.Multiply(fScribble.Overlay.ViewTransform, MatrixOrder.Prepend);
					float mx = transform.Elements[0];
					float my = transform.Elements[3];
					fNewSelection = ScribbleSelection.CreateSelection(
						nPage,
						nElement.GetCursorCaret(nCursor, mx, my).Location);
				}
			}
			else
			{
				// Only whole elements or strokes were deleted, so the caret stays at the old caret
				// location.
				fNewSelection = ScribbleSelection.CreateSelection(
					fOldSelection.CursorPage,
					fOldSelection.CaretLocation);
			}
			fNewEmptySelection = fNewSelection;

			// Performs the deletion; the returned selection follows fSelect.
			return DeleteElements();
		}

		//-------------------------------------------------------------------

		public Selection Delete(Selection selection)
		{
			// One character forward from the caret.
			return Delete(selection, 1);
		}

		//-------------------------------------------------------------------
		// Paste will figure out the form of the data and load it into
		// the cursor page
		// NOTE: it is assumed that the selection is empty
		//-------------------------------------------------------------------

		public Selection Paste(Selection selection, int x, int y, Rectangle rectangle, System.Windows.Forms.IDataObject data)
		{
			//----------------------------------------------------------
			// if can't paste, just return original selection
			//----------------------------------------------------------

			if (CanPaste(data) == false || !selection.IsEmpty)
			{
				// Unsupported data or a non-empty selection leaves everything unchanged and
				// records nothing.
				return selection;
			}


			//----------------------------------------------------------
			// empty selection, set up initial state
			//----------------------------------------------------------

			fOldSelection = selection as ScribbleSelection;
			// Caret form of the old selection; Undo returns it because fInsert is set true below.
			fOldEmptySelection = ScribbleSelection.CreateSelection(
				fOldSelection.CursorPage,
				fOldSelection.CaretLocation);

			//----------------------------------------------------------

			Rectangle initRectangle = Rectangle.Empty;
			// Box of the caret's text element before pasting, compared afterwards for a cascade;
			// Rectangle.Empty when there is no such element.
			if (fOldSelection.CursorElement != null)
			{
				initRectangle = fOldSelection.CursorElement.BoundingBox;
			}

			//----------------------------------------------------------
			// process clipboard data
			//----------------------------------------------------------

			Page page = fOldSelection.CursorPage;
			int index = fScribble.Document.Pages.IndexOf(page);

			// Formats are tried in a fixed priority and only the first present one is used;
			// DoesPasteAsText follows the same order.
			if (data.GetDataPresent(TextData.ClipboardFormat.Name))
			{
				// Scribble Text format

				TextReader reader = new StringReader((string)data.GetData(TextData.ClipboardFormat.Name));
				// Each loader changes the page at once and appends PageInfo records to fPages; the
				// text loaders also set fNewSelection.
				LoadRangesFromStream(reader, selection as ScribbleSelection, x, y, rectangle);
			}
			else if (data.GetDataPresent(ElementData.ClipboardFormat.Name))
			{
				// Scribble Element format

				TextReader reader = new StringReader((string)data.GetData(ElementData.ClipboardFormat.Name));
				LoadElementsFromStream(reader, page, x, y, rectangle);
			}
			else if (HasInkSerializedFormat(data))
			{
				// Scribble is told before the paste creates strokes in the page ink; the strokes
				// land at (x, y) and are saved for replay.
				fScribble.InternalStrokesAdding(page);
				Strokes strokes = page.Ink.ClipboardPaste(new Point(x, y), data);
				PageInfo pInfo = new PageInfo(page);
				pInfo.SaveStrokes(strokes);
				fPages.Add(pInfo);
			}
			else if (data.GetDataPresent(System.Windows.Forms.DataFormats.Html))
			{
				string html = (string)data.GetData(System.Windows.Forms.DataFormats.Html, false);

				// Check if the source url. Different applications will denote this differently.
				// Since I don't have example of Word, I don't know if this covers it all.
				// For Internet Explorer, SourceURL is used.

				Regex regex = new Regex(@"SourceURL:(?<source>.*)", RegexOptions.Compiled);
				// The source address, when present, follows "SourceURL:" in the HTML header; it is
				// the base for relative links and the attribution line.
				Match match = regex.Match(html);

				Regex wordExp = new Regex(@"(?<msword>urn:schemas-microsoft-com:office:word)", RegexOptions.Compiled);
				wordExp.Match(html);
                    
				string source = "";
				if (match.Success)
				{
					source = match.Groups["source"].Value;
					source = source.Trim();
					try
					{
						Uri uri = new Uri(source);
					}
					catch (UriFormatException)
					{
					}
				}
				// An empty source leaves links and image sources as written and adds no
				// attribution.
				LoadRangesFromHtml(
					html,
					source,
					fOldSelection, x, y, rectangle);
			}
			else if (data.GetDataPresent(System.Windows.Forms.DataFormats.Rtf))
			{
				object o = data.GetData(System.Windows.Forms.DataFormats.Rtf);
				LoadRangesFromRtf((string)o, 
					fOldSelection, x, y, rectangle);
			}
			else if (data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
			{
				// Each dropped path is inserted as linked text.
				string[] files = (string[])data.GetData(System.Windows.Forms.DataFormats.FileDrop);
				LoadRangesFromFiles(files, 
					fOldSelection, x, y, rectangle);
			}
			else if (data.GetDataPresent(System.Windows.Forms.DataFormats.UnicodeText))
			{
				// Unicode Text format
				LoadRangesFromString((string)data.GetData(System.Windows.Forms.DataFormats.UnicodeText),
					fOldSelection, x, y, rectangle);
			}
			else if (data.GetDataPresent(System.Windows.Forms.DataFormats.StringFormat))
			{
				// Text format
				LoadRangesFromString((string)data.GetData(System.Windows.Forms.DataFormats.StringFormat),
					fOldSelection, x, y, rectangle);
			}
			else if (data.GetDataPresent(System.Windows.Forms.DataFormats.Bitmap))
			{
				// Bitmap format. Add a picture element. Add it as a separate paragraph if there is a current
				// selection, otherwise just start the picture at the current mouse position.
				PageInfo pinfo = new PageInfo(page);
				// Bitmap data may be a stream or an Image; an Image is saved into a memory stream
				// as BMP so the picture element always gets a stream.
				object o = data.GetData(System.Windows.Forms.DataFormats.Bitmap);

				Image image = null;
				Stream stream = null;
				if (o is Stream)
				{
					stream = (Stream)o;
					image = Image.FromStream(stream);
				}
				else if (o is Image)
				{
					image = o as Image;
					stream = new MemoryStream();
					image.Save(stream, System.Drawing.Imaging.ImageFormat.Bmp);
				}

				if (image != null)
				{
					// The picture goes at (x, y), its size converted from the image's dimensions
					// by P2H with a screen graphics context.
					Rectangle pictSize = Rectangle.Empty;
					pictSize.X = x;
					pictSize.Y = y;
					using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero))
					{
						PixelMapX pxm = new PixelMapX(graphics);
						PixelMapY pym = new PixelMapY(graphics);
						pictSize.Width = pxm.P2H(image.Width);
						pictSize.Height = pym.P2H(image.Height);
					}
					PictureElement picture = new PictureElement(
						page,
						pictSize,
						stream);

					// Appended at the end of the list, so the recorded index is the count before
					// adding; it is added and drawn right here.
					ElementInfo ei = new ElementInfo(page.DrawElements.Count, picture);
					pinfo.Elements.Add(ei);
					fPages.Add(pinfo);
					page.DrawElements.Add(picture);
					fScribble.InternalInvalidate(page, picture.BoundingBoxWithAdornments);
				}
			}

			// Nothing loaded, for example bitmap data that is neither a stream nor an Image, means
			// no edit is recorded.
			if (fPages.Count == 0)
			{
				return selection;
			}

			// From here the paste is an insertion with full selections: Undo deletes and returns
			// the old selection, Redo inserts and returns the new one.
			fInsert = true;
			fSelect = true;

			//----------------------------------------------------------
			// create element selection for doing "snaps"
			//----------------------------------------------------------
			
			ArrayList eSelection = new ArrayList();
			// Builds an element selection of everything pasted, used to find where it should snap.
			foreach (PageInfo pinfo in fPages)
			{
				ArrayList iSelection = new ArrayList();
				Strokes strokes = pinfo.GetStrokes();
				if (strokes == null)
				{
					// A page with no saved strokes gets an empty collection so stroke ids can
					// still be created.
					strokes = pinfo.Page.Ink.CreateStrokes();
				}
				foreach (ElementInfo eInfo in pinfo.Elements)
				{
					ArrayList tSelection = new ArrayList();
					foreach (RangeInfo rInfo in eInfo.Ranges)
					{
						// A range covering the whole element is left out so the element counts as
						// wholly selected. Example: 12 characters pasted into a new empty element
						// give cursor 0 and length 12, equal to its length.
						if (rInfo.Cursor != 0 || rInfo.Range.Length != (eInfo.Element as TextElement).Length)
						{
							tSelection.Add(new ElementSelectionRange(
								rInfo.Cursor,
								rInfo.Range.Length));
						}
					}
					// Group strokes are removed so only loose strokes are listed for the page.
					if (eInfo.Element is GroupElement)
					{
						strokes.Remove((eInfo.Element as GroupElement).GetStrokes(true));
					}
					iSelection.Add(new ElementSelectionElement(
						eInfo.Element,
						tSelection.ToArray(typeof(ElementSelectionRange)) as ElementSelectionRange[]));
				}
				eSelection.Add(new ElementSelectionPage(
					pinfo.Page,
					pinfo.Page.InkIds.CreateStrokeIds(strokes),
					iSelection.ToArray(typeof(ElementSelectionElement)) as ElementSelectionElement[]));
			}

			ElementSelection eSelectionPages =
				ElementSelection.CreateSelection(
				fOldSelection.CursorPage,
				eSelection.ToArray(typeof(ElementSelectionPage)) as ElementSelectionPage[]);

			//----------------------------------------------------------
			// calculate where desired rectangle will be
			//----------------------------------------------------------

			Rectangle desiredRectangle = fScribble.GetSnapRectangle(eSelectionPages);

			// Snap picks the best position; the offset is the difference between its top-left and
			// the desired one. Example: desired at (100, 200), snapped to (90, 210), offset (-10,
			// 10).
			Scribble.SnapInfo snapInfo = fScribble.Snap(
				eSelectionPages,
				desiredRectangle,
				Scribble.SnapLocations.All,
				Scribble.SnapLocations.Left | Scribble.SnapLocations.Bottom);
			Point snapOffset = new Point(
				snapInfo.SourceRectangle.Left - desiredRectangle.Left,
				snapInfo.SourceRectangle.Top - desiredRectangle.Top);

			//----------------------------------------------------------
			// and add everything
			//----------------------------------------------------------

			foreach (ElementSelectionPage pSelection in eSelectionPages)
			{
				// Only loose strokes and wholly selected elements move by the offset; text pasted
				// inside an existing element keeps its place in the flow.
				Strokes strokes = pSelection.GetStrokes();
				if (strokes != null && strokes.Count > 0)
				{
					strokes.Move(snapOffset.X, snapOffset.Y);
					fScribble.InternalStrokesAdded(pSelection.Page, strokes);
				}
				foreach (ElementSelectionElement sElement in pSelection)
				{
					if (sElement.Count == 0)
					{
						Rectangle r = sElement.Element.BoundingBox;
						r.Offset(snapOffset);
						sElement.Element.BoundingBox = r;
					}
				}
			}

			//----------------------------------------------------------
			// make sure we have a new selection to return
			//----------------------------------------------------------

			if (fNewSelection == null)
			{
				// Loaders that set a caret keep it; otherwise the selection of everything pasted
				// becomes the new selection.
				fNewSelection = eSelectionPages;
			}

			//-------------------------------------------------------
			// then for each page involved in edit, recalculate page size
			//-------------------------------------------------------
			foreach (PageInfo pInfo in fPages)
			{
				pInfo.Page.UpdateSize();
				// Saving again records strokes at their snapped positions, so a Redo recreates
				// them where they are now rather than where they were first pasted.
				pInfo.SaveStrokes(pInfo.GetStrokes());
			}

			//-------------------------------------------------------
			// new empty selection to pass back as new selection
			//-------------------------------------------------------

			fNewEmptySelection = ScribbleSelection.CreateSelection(
				fOldSelection.CursorPage,
				fOldSelection.CaretLocation);

			//-------------------------------------------------------
			// fire off change event, movement of strokes may not
			// cause any events in our part of code
			//-------------------------------------------------------

			fScribble.InternalChanged();

			//-------------------------------------------------------

			if (fOldSelection.CursorElement != null)
			{
				// If pasting made the caret's text element taller, the elements affected by its
				// growth are cascaded and the cascade is kept for replay.
				Rectangle newRectangle = fOldSelection.CursorElement.BoundingBox;
				if (newRectangle.Height > initRectangle.Height)
				{
					fCascade = new CascadeElements(fScribble);
					fCascade.Do(fNewSelection, fOldSelection.CursorElement, initRectangle, newRectangle);
				}
			}

			return fNewSelection;
		}

		//-------------------------------------------------------
		//-------------------------------------------------------

		public static bool CanPaste(System.Windows.Forms.IDataObject data)
		{
			// True for any format Paste handles; the test order does not matter because any match
			// returns true.
			if (data.GetDataPresent(ElementData.ClipboardFormat.Name))
			{
				return true;
			}

			if (data.GetDataPresent(TextData.ClipboardFormat.Name))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.Rtf))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.UnicodeText) ||
				data.GetDataPresent(System.Windows.Forms.DataFormats.StringFormat))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.Html))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.Bitmap))
			{
				return true;
			}

			return HasInkSerializedFormat(data);
		}

		public static bool DoesPasteAsText(System.Windows.Forms.IDataObject data)
		{
			// Tested in Paste's priority order, so the first present format decides; element, ink,
			// file-drop and bitmap-only data report false.
			if (data.GetDataPresent(TextData.ClipboardFormat.Name))
			{
				return true;
			}

			if (data.GetDataPresent(ElementData.ClipboardFormat.Name))
			{
				return false;
			}

			if (HasInkSerializedFormat(data))
			{
				return false;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.Html))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.Rtf))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
			{
				return false;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.UnicodeText))
			{
				return true;
			}

			if (data.GetDataPresent(System.Windows.Forms.DataFormats.StringFormat))
			{
				return true;
			}

			return false;
		}

		//-------------------------------------------------------
		//-------------------------------------------------------

		public static System.Windows.Forms.IDataObject Copy(
			Selection selection,
			ElementData.MetaData metaData)
		{
			//----------------------------------------------------------
			// make sure we have an element selection
			//----------------------------------------------------------

			if (selection is ElementSelection)
			{
				// Anything other than an element selection copies nothing and returns null.
				ElementSelection es = selection as ElementSelection;

				//----------------------------------------------------------
				// all text ranges? if so, save as text only
				//----------------------------------------------------------

				if (es.IsAllTextRanges)
				{
					// When every selected item is a text range, the ranges are copied as scribble
					// text.
					ArrayList tRange = new ArrayList();
					foreach (ElementSelectionPage page in es)
					{
						foreach (ElementSelectionElement element in page)
						{
							if (element.Element is TextElement)
							{
								TextElement text = element.Element as TextElement;
								foreach (ElementSelectionRange range in element)
								{
									int cursor = Math.Min(range.Anchor, range.Cursor);
									int anchor = Math.Max(range.Anchor, range.Cursor);

									// Same paragraph-break rule as Delete: a range from a
									// paragraph start to just before a break also takes the break.
									if ((cursor == 0 || text.GetRawText()[cursor-1] == '\r') &&
										text.GetRawText()[anchor] == '\r')
									{
										++anchor;
									}
									tRange.Add(text.GetTextRange(cursor, anchor - cursor));
								}
							}
						}
					}

					TextData data = new TextData((TextRange[])tRange.ToArray(typeof(TextRange)));
					return data;
				}

				//----------------------------------------------------------
				// everything else, save as scribble element format
				//----------------------------------------------------------

				else
				{
					// Mixed content is copied in element format with the caller's metadata.
					ElementSelectionPage[] elements = es.ToArray();
					ElementData data = new ElementData(elements, metaData);
					return data;
				}
			}

			return null;
		}

		//-------------------------------------------------------------------
		// private methods
		//-------------------------------------------------------------------

		private Selection InsertElements()
		{
			Page page = fInsert ? fNewSelection.CursorPage : fOldSelection.CursorPage;

			// Pages are replayed in recorded order.
			foreach (PageInfo pInfo in fPages)
			{
				//-------------------------------------------------------
				// first, get and scale strokes
				//-------------------------------------------------------

				Strokes strokes = pInfo.LoadStrokes();

				//-------------------------------------------------------
				// then, insert strokes into page first, so if something
				// calls back to object base doing a hittest we don't
				// run into problems
				//-------------------------------------------------------

				if (strokes != null && strokes.Count > 0)
				{
					fScribble.InternalStrokesAdding(pInfo.Page);

					// Scribble is notified only of strokes not owned by a group element of this
					// record, while the whole stroke set is redrawn.
					Strokes buddies = strokes.Ink.CreateStrokes();
					buddies.Add(strokes);
					foreach (ElementInfo eInfo in pInfo.Elements)
					{
						if (eInfo.Element is GroupElement)
						{
							buddies.Remove((eInfo.Element as GroupElement).GetStrokes(true));
						}
					}

					fScribble.InternalStrokesAdded(pInfo.Page, buddies);

					//----------------------------------------
					// make sure strokes are redrawn
					//----------------------------------------
				
					fScribble.InternalInvalidate(pInfo.Page, strokes.GetBoundingBox());
				}

				//-------------------------------------------------------
				// then, insert elements
				//-------------------------------------------------------
				
				for (int a = 0; a < pInfo.Elements.Count; a++)
				{
					// Forward order reinserts at ascending indices, restoring the positions
					// DeleteElements removed from. Example: elements removed from 5 and then 2
					// come back at 2 and then 5.
					ElementInfo eInfo = pInfo.Elements[a] as ElementInfo;

					if (eInfo.Ranges.Count > 0)
					{
						//----------------------------------------
						// get text element
						//----------------------------------------

						TextElement eText = eInfo.Element as TextElement;

						//----------------------------------------
						// if text element is empty, then it needs
						// to be replace, and invalid area is empty
						// rectangle
						//----------------------------------------
					
						Rectangle oldRect;
						// An empty text element is not in the page, removed earlier or never
						// added, so it is inserted at its index before text goes back in, and its
						// old area is empty.
						if (eText.IsEmpty)
						{
							pInfo.Page.DrawElements.Insert(eInfo.Index, eText);
							oldRect = Rectangle.Empty;
						}

						//----------------------------------------
						// otherwise, get original area
						//----------------------------------------

						else
						{
							oldRect = eText.BoundingBoxWithAdornments;
						}

						// Paragraph count before, to catch changes the box comparison misses.
						int oldPars = eText.Paragraphs;

						//----------------------------------------
						// insert each text range, first adjusting
						// for depth and level changes
						//----------------------------------------

						for (int b = 0; b < eInfo.Ranges.Count; b++)
						{
							RangeInfo rInfo = eInfo.Ranges[b] as RangeInfo;

							// When undoing a delete, the fixed width and AutoWidth flag recorded
							// with the range are put back.
							if (fInsert == false)
							{
								if (rInfo.AutoWidth == false)
								{
									Rectangle r = eText.BoundingBox;
									r.Width = rInfo.Width;
									eText.BoundingBox = r;
								}
								eText.AutoWidth = rInfo.AutoWidth;
							}

							// The shifts are reversed before the text is inserted, undoing what
							// DeleteElements applied after deleting.
							if (rInfo.ColumnShift != 0)
							{
								eText.ShiftColumn(rInfo.Cursor, rInfo.ColumnMax, -rInfo.ColumnShift);
								fScribble.InternalInvalidate(pInfo.Page, eText.BoundingBoxWithAdornments);
							}

							if (rInfo.LevelShift != 0)
							{
								eText.ShiftLevel(rInfo.Cursor, rInfo.LevelMax, -rInfo.LevelShift);
								fScribble.InternalInvalidate(pInfo.Page, eText.BoundingBoxWithAdornments);
							}

							eText.Insert(rInfo.Cursor, rInfo.Range);

							// Removes the end character that pairs with the Tail appended when the
							// range was deleted.
							if (rInfo.Tail != null)
							{
								eText.Delete(eText.Length, 1);
							}

							// Redraws the paragraph containing the range start.
							fScribble.InternalInvalidate(
								pInfo.Page,
								eText.GetParagraphBoundingBox(eText.GetCursorParagraph(rInfo.Cursor).Index));

						}

						//----------------------------------------
						// and make sure to redraw new area
						//----------------------------------------

						Rectangle newRect = eText.BoundingBoxWithAdornments;
						int newPars = eText.Paragraphs;

						// Both areas are redrawn and the page resized only when the element's area
						// or paragraph count changed.
						if (!Equals(oldRect, newRect) || oldPars != newPars)
						{
							fScribble.InternalInvalidate(pInfo.Page, oldRect);
							fScribble.InternalInvalidate(pInfo.Page, newRect);
							pInfo.Page.UpdateSize();
						}
					}
					else
					{
						// Whole elements go back at their recorded index and are drawn.
						pInfo.Page.DrawElements.Insert(eInfo.Index, eInfo.Element);
						fScribble.InternalInvalidate(pInfo.Page, eInfo.Element.BoundingBoxWithAdornments);
					}
				}
				pInfo.Page.UpdateSize();
			}

			fScribble.InternalChanged();

			// fSelect picks full or caret forms; fInsert picks the new forms for a redone insert
			// and the old forms for an undone delete.
			return fSelect ? (fInsert ? fNewSelection : fOldSelection) :
							(fInsert ? fNewEmptySelection : fOldEmptySelection);
		}

		//-------------------------------------------------------------------

		private Selection DeleteElements()
		{
			Page page = fInsert ? fNewSelection.CursorPage : fOldSelection.CursorPage;

			foreach (PageInfo pInfo in fPages)
			{
				//-------------------------------------------------------
				// first, save current strokes
				//-------------------------------------------------------

				Strokes strokes = pInfo.GetStrokes();

				if (strokes != null && strokes.Count > 0)
				{
					// Notification covers only strokes outside group elements of this record, but
					// all the strokes are deleted from the ink.
					Strokes buddies = strokes.Ink.CreateStrokes();
					buddies.Add(strokes);
					foreach (ElementInfo eInfo in pInfo.Elements)
					{
						if (eInfo.Element is GroupElement)
						{
							buddies.Remove((eInfo.Element as GroupElement).GetStrokes(true));
						}
					}

					fScribble.InternalStrokesDeleting(pInfo.Page, buddies);

					// Box taken before deleting, since the strokes no longer exist afterwards.
					Rectangle bounds = strokes.GetBoundingBox();
					pInfo.Page.Ink.DeleteStrokes(strokes);

					//----------------------------------------
					// make sure to tell scribble that strokes
					// were deleted.
					//----------------------------------------

					fScribble.InternalStrokesDeleted(pInfo.Page);

					//----------------------------------------
					// make sure deleted strokes are removed
					// from the screen
					//----------------------------------------

					fScribble.InternalInvalidate(pInfo.Page, bounds);
				}

				//-------------------------------------------------------
				// then, remove elements
				//-------------------------------------------------------

				for (int a = pInfo.Elements.Count - 1; a >= 0; a--)
				{
					// Reverse order removes higher indices first so the lower recorded indices
					// still point at their elements. Example: indices 2 and 5 are removed as 5,
					// then 2.
					ElementInfo eInfo = pInfo.Elements[a] as ElementInfo;

					//----------------------------------------
					// if to be cut by range, start working on it
					//----------------------------------------
				
					if (eInfo.Ranges.Count > 0)
					{
						//----------------------------------------
						// get text element
						//----------------------------------------

						TextElement eText = eInfo.Element as TextElement;
											
						//----------------------------------------
						// get rectangle first
						//----------------------------------------
										
						Rectangle oldRect = eText.BoundingBoxWithAdornments;

						int oldPars = eText.Paragraphs;

						//----------------------------------------
						// delete each element, figuring out shift
						// before you delete the text range
						//----------------------------------------

						for (int b = eInfo.Ranges.Count - 1; b >= 0; b--)
						{
							// Ranges are removed from the highest offset down so earlier offsets
							// stay valid.
							RangeInfo rInfo = eInfo.Ranges[b] as RangeInfo;
						
							// Invalidates the paragraph before deleting so its old extent is
							// redrawn.
							fScribble.InternalInvalidate(
								pInfo.Page,
								eText.GetParagraphBoundingBox(eText.GetCursorParagraph(rInfo.Cursor).Index));

							// When undoing an insert, the width recorded with the range is put
							// back.
							if (fInsert)
							{
								if (rInfo.AutoWidth == false)
								{
									Rectangle r = eText.BoundingBox;
									r.Width = rInfo.Width;
									eText.BoundingBox = r;
								}
								eText.AutoWidth = rInfo.AutoWidth;
							}

							// The Tail is appended before the range is deleted.
							if (rInfo.Tail != null)
							{
								eText.Insert(eText.Length + 1, rInfo.Tail);
							}
							eText.Delete(rInfo.Cursor, rInfo.Range.Length);

							// Shifts apply after the deletion at the range start, where the text
							// that followed the range now begins.
							if (rInfo.ColumnShift != 0)
							{
								eText.ShiftColumn(rInfo.Cursor, rInfo.ColumnMax, rInfo.ColumnShift);
								fScribble.InternalInvalidate(pInfo.Page, eText.BoundingBoxWithAdornments);
							}

							if (rInfo.LevelShift != 0)
							{
								eText.ShiftLevel(rInfo.Cursor, rInfo.LevelMax, rInfo.LevelShift);
								fScribble.InternalInvalidate(pInfo.Page, eText.BoundingBoxWithAdornments);
							}

							fScribble.InternalInvalidate(
								pInfo.Page,
								eText.GetParagraphBoundingBox(eText.GetCursorParagraph(rInfo.Cursor).Index));

						}

						//----------------------------------------
						// if element is now empty, remove it
						//----------------------------------------

						Rectangle newRect;
						// A text element left empty is removed; InsertElements puts it back at the
						// same index.
						if (eText.IsEmpty)
						{
							pInfo.Page.DrawElements.RemoveAt(eInfo.Index);
							newRect = Rectangle.Empty;
						}

						//----------------------------------------
						// otherwise get new area
						//----------------------------------------

						else
						{
							newRect = eText.BoundingBoxWithAdornments;
						}

						int newPars = eText.Paragraphs;

						//----------------------------------------
						// and redraw new area
						//----------------------------------------

						if (!Equals(oldRect, newRect) || oldPars != newPars)
						{
							fScribble.InternalInvalidate(pInfo.Page, oldRect);
							fScribble.InternalInvalidate(pInfo.Page, newRect);
							pInfo.Page.UpdateSize();
						}
					}

					//----------------------------------------
					// otherwise, just completely remove element
					//----------------------------------------

					else
					{
						pInfo.Page.DrawElements.RemoveAt(eInfo.Index);
						fScribble.InternalInvalidate(pInfo.Page, eInfo.Element.BoundingBoxWithAdornments);
					}
				}
				pInfo.Page.UpdateSize();
			}

			//-------------------------------------------------------
			// finally, since we changed the ink, reset the scribble
			//-------------------------------------------------------

			fScribble.InternalChanged();

			// Mirror of InsertElements: an undone insert returns the old forms and a redone delete
			// the new forms.
			return fSelect ? (fInsert ? fOldSelection : fNewSelection) :
				(fInsert ? fOldEmptySelection : fNewEmptySelection);
		}

		//-------------------------------------------------------------------

		private void LoadElementsFromStream(TextReader reader, Page cursorPage, int x, int y, Rectangle rectangle)
		{
			// Reads XML whose root is "elements"; another root or an empty root loads nothing and
			// records no page.
			XmlTextReader xml = new XmlTextReader(reader);
			xml.MoveToContent();

			bool strokesAdding = false;
			if (xml.IsEmptyElement == false && xml.Name == "elements")
			{
				PageInfo pInfo = new PageInfo(cursorPage);
				// New elements get consecutive indices after the page's current last element.
				int cIndex = cursorPage.DrawElements.Count;
                
				xml.Read();

				Strokes strokes = cursorPage.Ink.CreateStrokes();
				Rectangle bounds = Rectangle.Empty;

				// Holds the strokes loaded by the most recent strokes element read.
				Strokes linkedStrokes = null;

				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						if (xml.Name == "strokes")
						{
							Rectangle iBounds = Rectangle.Empty;
							// The x, y, width and height attributes, parsed in invariant culture,
							// give the box the ink was stored in; missing ones stay 0.
							while (xml.MoveToNextAttribute())
							{
								switch (xml.Name)
								{
									case "x":
										iBounds.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
										break;
									case "y":
										iBounds.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
										break;
									case "width":
										iBounds.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
										break;
									case "height":
										iBounds.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
										break;
								}
							}

							xml.MoveToElement();
							xml.Read();

							// load ink now may create strokes, so invalidate area first
							if (strokesAdding == false)
							{
								// Scribble is told before loading ink creates strokes in the page.
								fScribble.InternalStrokesAdding(cursorPage);
							}

							// Strokes load into the page ink inside iBounds and are collected for
							// saving.
							linkedStrokes = InkElement.LoadInk(xml, cursorPage.Ink, iBounds);
							strokes.Add(linkedStrokes);

							// bounds becomes the union of every strokes box and element box, whose
							// top-left is the origin of the pasted content.
							bounds = bounds.IsEmpty ? iBounds : Rectangle.Union(bounds, iBounds);

							xml.Read();
						}
						else
						{
							// The page factory builds the element from the reader; results that
							// are not DrawElements are skipped.
							DrawElement element = cursorPage.Factory(xml) as DrawElement;
							if (element != null)
							{
								ElementInfo eInfo = new ElementInfo(cIndex++, element);
								pInfo.Elements.Add(eInfo);

								bounds = bounds.IsEmpty ? element.BoundingBox : Rectangle.Union(bounds, element.BoundingBox);
								
								if (element is GroupElement)
								{
									// Group strokes are collected so they are saved with the other
									// strokes.
									Strokes groupElements = (element as GroupElement).GetStrokes(true);
									if (groupElements != null && groupElements.Count > 0)
									{
										strokes.Add(groupElements);
									}
								}
							}
						}
					}
					else
					{
						// Text and other node types are skipped.
						xml.Skip();
					}
				}

				if (linkedStrokes != null && linkedStrokes.Count > 0)
				{
					// Moves content so the top-left of bounds lands at (x, y). Example: bounds at
					// (500, 300) and drop point (100, 100) give (-400, -200). Only linkedStrokes
					// is moved here.
					linkedStrokes.Move(x - bounds.X, y - bounds.Y);
				}

				foreach (ElementInfo eInfo in pInfo.Elements)
				{
					Rectangle eBounds = eInfo.Element.BoundingBox;
					eBounds.Offset(x - bounds.X, y - bounds.Y);
					eInfo.Element.BoundingBox = eBounds;
					// Elements are offset and appended to the page now, in read order, matching
					// their recorded indices.
					cursorPage.DrawElements.Add(eInfo.Element);
				}
				cursorPage.UpdateSize();

				fPages.Add(pInfo);

				// Strokes are saved after the move so replays use the final positions.
				pInfo.SaveStrokes(strokes);
			}
		}

		//-------------------------------------------------------------------

		void LoadRangesFromStream(
			TextReader reader,
			ScribbleSelection selection,
			int x, int y,
			Rectangle rectangle)
		{
			// Reads a "textranges" root; each "textrange" child becomes a TextRange and other
			// nodes are skipped.
			XmlTextReader xml = new XmlTextReader(reader);
			xml.MoveToContent();

			ArrayList strings = new ArrayList();
			if (xml.IsEmptyElement == false && xml.Name == "textranges")
			{
				xml.Read();

				Rectangle resetRectangle = Rectangle.Empty;
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element && xml.Name == "textrange")
					{
						strings.Add(TextElement.LoadTextRange(xml));
					}
					else
					{
						xml.Skip();
					}
				}
			}

			// No ranges: nothing is inserted and no page is recorded.
			if (strings.Count == 0)
			{
				return;
			}

			Page cursorPage = selection.CursorPage;

			//----------------------------------------
			// create new page range and figure out if we
			// are starting from a element or empty
			//----------------------------------------

			PageInfo pInfo = new PageInfo(cursorPage);

			int eIndex;
			TextElement eText;
			int eCursor;
			int ePar;
			int eColumn = 0;
			int eLevel = 0;
		
			// With a caret in text, its paragraph's column and level are read so pasted ranges can
			// be made relative to them; a new element starts at column 0, level 0.
			if (selection.CursorElement != null)
			{
				eIndex = pInfo.Page.DrawElements.IndexOf(selection.CursorElement);
				eText = selection.CursorElement;
				eCursor = selection.Cursor;

				// Determine the column and level of the cursor paragraph.
				ePar = eText.GetCursorParagraph(eCursor).Index;
				eColumn = eText.GetParagraphColumn(ePar);
				eLevel = eText.GetParagraphLevel(ePar);
			}
			else
			{
				// New element at the caret, width 0, indexed at the end of the list.
				eIndex = pInfo.Page.DrawElements.Count;

				Point cPoint = selection.CaretLocation;
				eText = new TextElement(
					pInfo.Page,
					cPoint.X, cPoint.Y,
					0,
					fScribble.CurrentAttributes);
				eCursor = 0;
			}

			// Formatting is suspended during the inserts and resumed once afterwards.
			eText.SuspendFormatter = true;

			ElementInfo ei = new ElementInfo(eIndex, eText);

			// calculate textrange using column & level from curor paragraph

			ArrayList calculatedStrings = new ArrayList();
			foreach (TextRange textRange in strings)
			{
				// Each range is rebuilt relative to the target paragraph's column and level.
				calculatedStrings.Add(TextElement.CreateRelativeRange(textRange, eColumn, eLevel));
			}
			strings = calculatedStrings;

			int orgCursor = eCursor;
			int length = 0;

			foreach (TextRange textRange in strings)
			{
				// Ranges go in one after another and each RangeInfo records its start. Example:
				// ranges of 4 and 6 characters at cursor 10 are recorded at 10 and 14, ending at
				// 20.
				eText.Insert(eCursor, textRange);

				RangeInfo ri = new RangeInfo(eCursor);
				ri.Range = textRange;
				ri.Width = eText.BoundingBox.Width;
				ri.AutoWidth = eText.AutoWidth;

				ei.Ranges.Add(ri);
				eCursor += textRange.Length;

				// Keeps the first range's length for the caret below.
				if (ei.Ranges.Count == 1)
				{
					length = textRange.Length;
				}
			}

			eText.SuspendFormatter = false;

			// A new element is added to the page only now, with its text in place; its position
			// matches eIndex.
			if (selection.CursorElement == null)
			{
				cursorPage.DrawElements.Add(eText);
			}

			pInfo.Elements.Add(ei);
			fPages.Add(pInfo);

			fScribble.InternalInvalidate(cursorPage, eText.BoundingBoxWithAdornments);

			// A caret is set only for a single range; with several, fNewSelection stays unset and
			// Paste selects everything pasted.
			if (strings.Count == 1)
			{
				fNewSelection = ScribbleSelection.CreateSelection(
					cursorPage,
					eText,
					orgCursor + length);
			}
		}

		//-------------------------------------------------------------------

		void LoadRangesFromString(string data,
			ScribbleSelection selection,
			int x, int y,
			Rectangle rectangle)
		{

			// Pastes plain text at the caret or into a new text element there.
			Page cursorPage = selection.CursorPage;
			PageInfo pInfo = new PageInfo(cursorPage);

			int eIndex;
			TextElement eText;
			int eCursor;
		
			if (selection.CursorElement != null)
			{
				eIndex = pInfo.Page.DrawElements.IndexOf(selection.CursorElement);
				eText = selection.CursorElement;
				eCursor = selection.Cursor;
			}
			else
			{
				eIndex = pInfo.Page.DrawElements.Count;

				Point cPoint = selection.CaretLocation;
				eText = new TextElement(
					pInfo.Page,
					cPoint.X, cPoint.Y,
					0,
					fScribble.CurrentAttributes);
				eCursor = 0;
			}

			eText.SuspendFormatter = true;

			ElementInfo ei = new ElementInfo(eIndex, eText);

			// Insert returns the caret after the inserted text, so the recorded length comes from
			// it rather than the string length, and the range is read back from the element.
			int actualCursor = eText.Insert(eCursor, data, fScribble.CurrentAttributes);
			int length = actualCursor - eCursor;

			RangeInfo ri = new RangeInfo(eCursor);
			ri.Range = eText.GetTextRange(eCursor, length);
			ri.Width = eText.BoundingBox.Width;
			ri.AutoWidth = eText.AutoWidth;

			ei.Ranges.Add(ri);

			eText.SuspendFormatter = false;

			if (selection.CursorElement == null)
			{
				cursorPage.DrawElements.Add(eText);
			}

			pInfo.Elements.Add(ei);
			fPages.Add(pInfo);

			fScribble.InternalInvalidate(cursorPage, eText.BoundingBoxWithAdornments);
			fNewSelection = ScribbleSelection.CreateSelection(
				cursorPage,
				eText,
				actualCursor);
		}

		//-------------------------------------------------------------------

		void LoadRangesFromRtf(string data,
			ScribbleSelection selection,
			int x, int y,
			Rectangle rectangle)
		{
			Page cursorPage = selection.CursorPage;
			PageInfo pInfo = new PageInfo(cursorPage);

			int eIndex;
			TextElement eText;
			int eCursor;
		
			if (selection.CursorElement != null)
			{
				eIndex = pInfo.Page.DrawElements.IndexOf(selection.CursorElement);
				eText = selection.CursorElement;
				eCursor = selection.Cursor;
			}
			else
			{
				eIndex = pInfo.Page.DrawElements.Count;

				Point cPoint = selection.CaretLocation;
				eText = new TextElement(
					pInfo.Page,
					cPoint.X, cPoint.Y,
					0,
					fScribble.CurrentAttributes);
				eCursor = 0;
			}

			eText.SuspendFormatter = true;

			ElementInfo ei = new ElementInfo(eIndex, eText);

			// A RichTextBox parses the RTF; its plain text is walked one character at a time,
			// selecting each character to read its formatting.
			System.Windows.Forms.RichTextBox rtf = new System.Windows.Forms.RichTextBox();
			rtf.Rtf = data;
			int rtfLength = rtf.TextLength;
			String rtfText = rtf.Text;

			int len = eCursor;
			for (int i = 0; i < rtfLength; i++)
			{
				rtf.Select(i, 1);
				String ch = rtfText.Substring(i, 1);
				// Tabs are replaced by four spaces.
				if (ch.Equals("\t"))
				{
					ch = "    ";
				}
				// If the selection did not cover exactly one character, a collapsed selection
				// after it is used to read formatting.
				if (rtf.SelectionLength != 1)
				{
					rtf.Select(i + 1, 0);
				}

				Baseline baseline = Baseline.Normal;
				// Positive character offset becomes superscript, negative subscript, zero normal.
				if (rtf.SelectionCharOffset > 0)
				{
					baseline = Baseline.Superscript;
				}
				else if (rtf.SelectionCharOffset < 0)
				{
					baseline = Baseline.Subscript;
				}

				// Only center and right map directly; any other alignment becomes left.
				Alignment alignment = Alignment.Left;
				switch (rtf.SelectionAlignment)
				{
					case System.Windows.Forms.HorizontalAlignment.Center:
						alignment = Alignment.Center;
						break;

					case System.Windows.Forms.HorizontalAlignment.Right:
						alignment = Alignment.Right;
						break;
				}

				ListFormat listFormat = rtf.SelectionBullet ? ListFormat.Bullet : ListFormat.None;

                // At a paragraph start in the element, alignment and list format are applied to
                // the paragraph before the character goes in.
                if (eText.GetCursorParagraph(len).Offset == 0)
                {
                    Format f = new Format();
                    f.Alignment = alignment;
                    f.ListFormat = listFormat;

                    ParagraphRange pr = eText.GetParagraphRange(len, 0, f);
                    eText.ApplyParagraphRange(pr);
                }

				// len follows the caret returned by each insert, so eCursor to len is the pasted
				// range.
				len = eText.Insert(len, ch,
					new TextAttributes(
						rtf.SelectionFont,
						rtf.SelectionColor,
						null,
						baseline,
						alignment,
						listFormat,
						0,
						0));
			}
			eText.SuspendFormatter = false;

			int actualCursor = len;
			int length = actualCursor - eCursor;

			RangeInfo ri = new RangeInfo(eCursor);
			ri.Range = eText.GetTextRange(eCursor, length);
			ri.Width = eText.BoundingBox.Width;
			ri.AutoWidth = eText.AutoWidth;

			ei.Ranges.Add(ri);

			if (selection.CursorElement == null)
			{
				cursorPage.DrawElements.Add(eText);
			}

			pInfo.Elements.Add(ei);
			fPages.Add(pInfo);

			fScribble.InternalInvalidate(cursorPage, eText.BoundingBoxWithAdornments);
			fNewSelection = ScribbleSelection.CreateSelection(
				cursorPage,
				eText,
				actualCursor);
		}

		//-------------------------------------------------------------------

		void LoadRangesFromFiles(string[] files,
			ScribbleSelection selection,
			int x, int y,
			Rectangle rectangle)
		{
			Page cursorPage = selection.CursorPage;
			PageInfo pInfo = new PageInfo(cursorPage);

			int eIndex;
			TextElement eText;
			int eCursor;
		
			if (selection.CursorElement != null)
			{
				eIndex = pInfo.Page.DrawElements.IndexOf(selection.CursorElement);
				eText = selection.CursorElement;
				eCursor = selection.Cursor;
			}
			else
			{
				eIndex = pInfo.Page.DrawElements.Count;

				Point cPoint = selection.CaretLocation;
				eText = new TextElement(
					pInfo.Page,
					cPoint.X, cPoint.Y,
					0,
					fScribble.CurrentAttributes);
				eCursor = 0;
			}

			eText.SuspendFormatter = true;

			ElementInfo ei = new ElementInfo(eIndex, eText);
			
			// Starts at the insert point; each Insert returns the caret after its text.
			int cursor = eCursor;
			int i;

			for (i = 0; i < files.Length; ++i)
			{
				String file = files[i];

				// Attributes are taken at the caret each time, and paths after the first get a
				// paragraph break first. Example: two paths become "first\rsecond", both linked.
				TextAttributes attributes = eText.GetCursorAttributes(cursor);
				if (i > 0)
				{
					cursor = eText.Insert(cursor, '\r'.ToString(), attributes);
				}

				// The link target is the path itself.
				attributes.Link = file;
				cursor = eText.Insert(cursor, file, attributes);
			}

			eText.SuspendFormatter = false;

			int actualCursor = cursor;
			int actualLength = actualCursor - eCursor;

			RangeInfo ri = new RangeInfo(eCursor);
			ri.Range = eText.GetTextRange(eCursor, actualLength);
			ri.Width = eText.BoundingBox.Width;
			ri.AutoWidth = eText.AutoWidth;

			ei.Ranges.Add(ri);

			if (selection.CursorElement == null)
			{
				cursorPage.DrawElements.Add(eText);
			}

			pInfo.Elements.Add(ei);
			fPages.Add(pInfo);

			fScribble.InternalInvalidate(cursorPage, eText.BoundingBoxWithAdornments);
			fNewSelection = ScribbleSelection.CreateSelection(
				cursorPage,
				eText,
				actualCursor);
		}


		//-------------------------------------------------------------------

		private void LoadRangesFromHtml(
			string data,
			string sourceUrl,
			ScribbleSelection selection,
			int x, int y,
			Rectangle rectangle)
		{
			// The whole parse runs in a try; any exception is written to the console and the paste
			// stops there.
			try
			{
				Page cursorPage = selection.CursorPage;
				PageInfo pInfo = new PageInfo(cursorPage);

				// Graphics context for the P2H converters used for image sizes and line spacing.
				Graphics graphics = fScribble.CreateGraphics();
				PixelMapX pxm = new PixelMapX(graphics);
				PixelMapY pym = new PixelMapY(graphics);

				//----------------------------------------
				// get current insert location, format and column/level
				//----------------------------------------

				int eIndex;
				TextElement eText;
				int eCursor;

				bool insertingPicture = false;

				if (selection.CursorElement != null)
				{
					eIndex = pInfo.Page.DrawElements.IndexOf(selection.CursorElement);
					eText = selection.CursorElement;
					eCursor = selection.Cursor;
				}
				else
				{
					eIndex = pInfo.Page.DrawElements.Count;

					Point cPoint = selection.CaretLocation;
					eText = new TextElement(
						pInfo.Page,
						cPoint.X, cPoint.Y,
						0,
						fScribble.CurrentAttributes);
					eCursor = 0;
					// Marks that eText is not yet in the page and must be added when its text is
					// recorded.
					insertingPicture = true;
				}

				eText.SuspendFormatter = true;

				ElementInfo ei = new ElementInfo(eIndex, eText);

				//----------------------------------------

				Regex startFragmentRe = new Regex("StartFragment:(?<start>\\d*)", RegexOptions.Compiled);
				Regex endFragmentRe = new Regex("EndFragment:(?<end>\\d*)", RegexOptions.Compiled);

				Match startFragment = startFragmentRe.Match(data);
				Match endFragment = endFragmentRe.Match(data);

				HtmlParser parser = new HtmlParser();
				parser.Source = data;

				// The header's StartFragment and EndFragment values are character offsets; when
				// present the parser sees only that part. Example: start 150 and end 400 keep 250
				// characters.
				if (startFragment.Success)
				{
					int start = Int32.Parse(startFragment.Groups["start"].Value, CultureInfo.InvariantCulture);
					if (endFragment.Success)
					{
						int end = Int32.Parse(endFragment.Groups["end"].Value, CultureInfo.InvariantCulture);
						parser.Source = data.Substring(start, end - start);
					}
					else
					{
						parser.Source = data.Substring(start);
					}
				}

				// The source is turned into bytes with the UI culture's ANSI code page and those
				// bytes decoded as UTF-8, so UTF-8 text that was read as ANSI characters becomes
				// proper characters.
				int currentCodePage = CultureInfo.CurrentUICulture.TextInfo.ANSICodePage;

				// Right-to-left cultures paste nothing from HTML; the return comes before anything
				// is recorded.
				if (CultureInfo.CurrentCulture.TextInfo.IsRightToLeft)
				{
					return;
				}

				// Convert to Unicode

				parser.Source = Encoding.UTF8.GetString(Encoding.GetEncoding(currentCodePage).GetBytes(parser.Source));

				//----------------------------------------

				int cursor = eCursor;

				// Buffers text not yet inserted so a run of characters goes in with one Insert
				// under the current attributes.
				StringBuilder str = new StringBuilder();

				TextAttributes fontAttrib;
				// Base attributes come from the caret in existing text or a default 12-point font.
				if (selection.CursorElement != null)
				{
					fontAttrib = selection.CursorElement.GetCursorAttributes(selection.Cursor);
				}
				else
				{
					fontAttrib = new TextAttributes(new Font("Times New Roman", 12));
				}

										
				System.Collections.Stack fontStack = new Stack();
				// The base entry stays at the bottom: every pop checks Count > 1, and after style
				// tags fontAttrib is reset to the top entry.
				fontStack.Push(fontAttrib);

				// topMargin is the bottom of the last picture (0 before any); skip marks that the
				// current block pushed an entry; preformat is set inside pre.
				int topMargin = 0;
				bool skip = false;
				bool normal = false;
				bool preformat = false;

				while (!parser.Eof())
				{
					// Parse returns '\0' at a tag and a text character otherwise.
					char ch = parser.Parse();
					if (ch == '\0')
					{
						// Buffered text is flushed before each tag so it keeps the attributes in
						// force before that tag.
						if (str.Length > 0)
						{
							cursor = eText.Insert(cursor, str.ToString(), fontAttrib);
							str = new StringBuilder();
						}

						Converters.RtfParser.AttributeList tag = parser.GetTag();
						string tagname = tag.Name.ToLower(CultureInfo.InvariantCulture);

						// A leading slash marks an end tag; a trailing slash, as in a self-closing
						// tag, is handled as an end tag too.
						bool closeTag = false;
						if (tagname[0] == '/')
						{
							closeTag = true;
							tagname = tagname.Substring(1);
						}
						if ((tagname[tagname.Length-1] == '/'))
						{
							closeTag = true;
							tagname = tagname.Substring(0, tagname.Length - 1);
						}

						switch (tagname)
						{
							case "h1":
							case "h2":
							case "h3":
							case "h4":
							case "h5":
							case "h6":
								// Paragraph-break rule used by many tags below: a '\r' is added
								// only when the element already has non-blank text and the caret
								// is not at the start of a paragraph.
								if (!closeTag && eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}

								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									float size = fontAttrib.Font.SizeInPoints;
									// Size from the heading digit: h1 19, h2 14.5, h3 13, h4 12,
									// h5 11, h6 9.5 points, always bold in the current family.
									switch (tagname[1])
									{
										case '6':
											size = 9.5f;
											break;
										case '5':
											size = 11f;
											break;
										case '4':
											size = 12f;
											break;
										case '3':
											size = 13f;
											break;
										case '2':
											size = 14.5f;
											break;
										default:
											size = 19f;
											break;
									}
									newEntry.Font = new Font(fontAttrib.Font.FontFamily, size, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Bold));
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "big":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									// big and small change the current size by 1.5 points either
									// way.
									newEntry.Font = new Font(fontAttrib.Font.FontFamily, fontAttrib.Font.SizeInPoints + 1.5f, fontAttrib.Font.Style);
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "small":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									newEntry.Font = new Font(fontAttrib.Font.FontFamily, fontAttrib.Font.SizeInPoints - 1.5f, fontAttrib.Font.Style);
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "tt":
							case "code":
							case "samp":
							case "kbd":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									// Monospace generic family at 10 points, keeping the current
									// style.
									FontFamily fontFamily = new FontFamily(System.Drawing.Text.GenericFontFamilies.Monospace);
									newEntry.Font = new Font(fontFamily, 10, Format.GetSafeFontStyle(fontFamily, fontAttrib.Font.Style));
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "optgroup":
								// The label text is inserted before the break.
								if (tag["label"] != null)
								{
									cursor = eText.Insert(cursor, tag["label"].Value, fontAttrib);
								}
								if (eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}

								if (closeTag)
								{
									// Closing resets the level to 0 by subtracting the current
									// level; opening adds 1. Example: closing at level 2 shifts by
									// -2.
									int pIndex = eText.GetParagraphLevel(eText.GetCursorParagraph(cursor).Index);
									eText.ShiftLevel(cursor, 0, -pIndex);
								}
								else
								{
									eText.ShiftLevel(cursor, 0, 1);
								}
								break;
							case "dd":
								if (eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}

								if (closeTag)
								{
									int pIndex = eText.GetParagraphLevel(eText.GetCursorParagraph(cursor).Index);
									eText.ShiftLevel(cursor, 0, -pIndex);
								}
								else
								{
									eText.ShiftLevel(cursor, 0, 1);
								}
								break;
							case "dt":
								if (!closeTag)
								{
									if (eText.GetPlainText().Trim().Length > 0)
									{
										if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
										{
											cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										}
									}
									// A term starts its own paragraph at level 0.
									int pIndex = eText.GetParagraphLevel(eText.GetCursorParagraph(cursor).Index);
									eText.ShiftLevel(cursor, 0, -pIndex);
								}
								break;
							case "legend":
								if (closeTag)
								{
									if (eText.GetPlainText().Trim().Length > 0)
									{
										if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
										{
											cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										}
									}
								}
								break;
							case "form":
							case "li":
							case "option":
								if (!closeTag)
								{
									if (eText.GetPlainText().Trim().Length > 0)
									{
										if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
										{
											cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										}
									}
								}
								break;
							case "hr":
								if (eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}
								// A line of dashes followed by a paragraph break.
								cursor = eText.Insert(cursor, "------------------------------------------------------------", fontAttrib);
								cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
								break;
							case "center":
								if (closeTag)
								{
									// Closing returns to left alignment and ends the paragraph;
									// opening starts a new paragraph and centers.
									fontAttrib.Alignment = Alignment.Left;
									cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
								}
								else
								{
									if (eText.GetPlainText().Trim().Length > 0)
									{
										if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
										{
											cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										}
									}
									fontAttrib.Alignment = Alignment.Center;
								}
								break;
							case "dir":
							case "menu":
							case "ul":
								if (eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}
								if (closeTag)
								{
									// The list format is set on the attributes and applied to the
									// paragraph at the caret.
									fontAttrib.ListFormat = ListFormat.None;
								}
								else
								{
									fontAttrib.ListFormat = ListFormat.Bullet;
								}
								{
									Format f = new Format();
									f.ListFormat = fontAttrib.ListFormat;

									ParagraphRange pr = eText.GetParagraphRange(cursor, 0, f);
									eText.ApplyParagraphRange(pr);
								}
								break;
							case "ol":
								if (eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}

								if (closeTag)
								{
									fontAttrib.ListFormat = ListFormat.None;
								}
								else
								{
									fontAttrib.ListFormat = ListFormat.Numbered;
								}

								{
									Format f = new Format();
									f.ListFormat = fontAttrib.ListFormat;

									ParagraphRange pr = eText.GetParagraphRange(cursor, 0, f);
									eText.ApplyParagraphRange(pr);
								}
								break;
							case "table":
								// Closing a table returns the caret paragraph to column 0; opening
								// one starts a new paragraph.
								normal = !closeTag;
								if (normal == false)
								{
									int cParagraph = eText.GetCursorParagraph(cursor).Index;
									int column = eText.GetParagraphColumn(cParagraph);

									eText.ShiftColumn(cursor, 0, -column);
								}

								{
									if (normal && eText.GetPlainText().Trim().Length > 0)
									{
										if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
										{
											cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										}
									}
								}
								break;
							case "tr":
								if (!closeTag)
								{
									break;
								}
								{
									// A row end returns the new paragraph to column 0 so the next
									// row starts in the first column.
									int cParagraph = eText.GetCursorParagraph(cursor).Index;
									int column = eText.GetParagraphColumn(cParagraph);

									eText.ShiftColumn(cursor, 0, -column);
								}
								break;
							case "td":
							case "th":
								if (closeTag)
								{
									if (tagname == "th")
									{
										if (fontStack.Count > 1)
										{
											fontStack.Pop();
										}
									}
									// Each cell end adds a break and shifts the new paragraph one
									// column deeper. Example: a row of three cells gives
									// paragraphs at columns 0, 1 and 2, and the row end moves back
									// to 0.
									cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									eText.ShiftColumn(cursor, 0, 1);
								}
								else
								{
									if (tagname == "th")
									{
										TextAttributes newEntry = fontAttrib;
										newEntry.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Bold));
										fontStack.Push(newEntry);
									}
									// A percentage is taken of the stationery's MinWidth, or 8 *
									// 2540 when that is 0, minus the element's left edge; other
									// values are integers with an optional "px". Example: 20320
									// with left 320 and "25%" gives 5000. Unparsable or
									// non-positive widths are ignored.
									if (tag["width"] != null)
									{
										String wstr = tag["width"].Value;
										int colWidth = -1;
										if (wstr.EndsWith("%"))
										{
											int w = fScribble.Stationery.MinWidth;
											if (w == 0)
											{
												w = 8 * 2540;
											}
											w -= eText.BoundingBox.Left;

											try
											{
												float fw = Single.Parse(wstr.Substring(0, wstr.Length - 1), CultureInfo.InvariantCulture);
												fw /= 100f;

												colWidth = (int)(w * fw);
											}
											catch (FormatException) {}
										}
										else
										{
											if (wstr.EndsWith("px"))
											{
												wstr = wstr.Substring(0, wstr.Length - 2);
											}
											
											try
											{
												colWidth = Int32.Parse(wstr, CultureInfo.InvariantCulture);
											}
											catch (Exception) {}
										}

										if (colWidth > 0)
										{
											// The width is set for the column of the caret's
											// paragraph.
											eText.SetColumnWidth(eText.GetParagraphColumn(eText.GetCursorParagraph(cursor).Index), colWidth);
										}
									}
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "blockquote":
								if (eText.GetPlainText().Trim().Length > 0)
								{
									if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
									{
										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
									}
								}
								if (closeTag)
								{
									int pIndex = eText.GetParagraphLevel(eText.GetCursorParagraph(cursor).Index);
									eText.ShiftLevel(cursor, 0, -pIndex);
								}
								else
								{
									eText.ShiftLevel(cursor, 0, 1);
								}
								break;
							case "a":
								if (closeTag)
								{
									// Closing ends the link; opening without href changes nothing.
									fontAttrib.Link = String.Empty;
								}
								else
								{
									if (tag["href"] == null)
									{
										break;
									}
									fontAttrib.Link = ResolveHref(sourceUrl, tag["href"].Value);
								}
								break;
							case "b":
							case "strong":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									newEntry.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Bold));
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "i":
							case "em":
							case "dfn":
							case "var":
							case "cite":
							case "address":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									newEntry.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Italic));
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "u":
							case "ins":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									newEntry.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Underline));
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							case "s":
							case "strike":
							case "del":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
								}
								else
								{
									TextAttributes newEntry = fontAttrib;
									newEntry.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Strikeout));
									fontStack.Push(newEntry);
								}
								fontAttrib = (TextAttributes)fontStack.Peek();
								break;
							// sup and sub set the baseline directly on the current attributes
							// without pushing; closing returns to normal.
							case "sup":
								if (closeTag)
								{
									fontAttrib.Baseline = Baseline.Normal;
								}
								else
								{
									fontAttrib.Baseline = Baseline.Superscript;
								}
								break;
							case "sub":
								if (closeTag)
								{
									fontAttrib.Baseline = Baseline.Normal;
								}
								else
								{
									fontAttrib.Baseline = Baseline.Subscript;
								}
								break;
							case "input":
								if (tag["value"] != null)
								{
									// An input's value text is added to the buffer.
									str.Append(tag["value"].Value);
								}
								break;
							case "font":
								if (closeTag)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
									fontAttrib = (TextAttributes)fontStack.Peek();
								}
								else
								{
									// The current attributes are pushed before changes so the
									// closing tag restores them.
									fontStack.Push(fontAttrib);
									// last min check: we don't want face/color changes to mess up our original font style/size

									String face = fontAttrib.Font.Name;
									float size = fontAttrib.Font.SizeInPoints;

									if (tag["face"] != null)
									{
										face = tag["face"].Value;
										// Only the first family name before a comma is used.
										if (face.IndexOf(",") != -1)
										{
											face = face.Substring(0, face.IndexOf(","));
										}
									}

									if (tag["color"] != null)
									{										
										String s = tag["color"].Value;

										// "#" values go through ColorTranslator, "rgb(r, g, b)" is
										// parsed, and anything else is taken as a color name; rgb
										// parse errors keep the previous color.
										if (s[0] == '#')
										{
											fontAttrib.Color = ColorTranslator.FromHtml(tag["color"].Value);
										}
										else if (s.IndexOf("rgb") == 0)
										{
											int r;
											int g;
											int b;
											try
											{
												s = s.Substring(s.IndexOf("(") + 1).Trim();
												r = Int32.Parse(s.Substring(0, s.IndexOf(',')).Trim(), CultureInfo.InvariantCulture);
												s = s.Substring(s.IndexOf(',') + 1).Trim();
												g = Int32.Parse(s.Substring(0, s.IndexOf(',')).Trim(), CultureInfo.InvariantCulture);
												s = s.Substring(s.IndexOf(',') + 1).Trim();
												s = s.Substring(0, s.IndexOf(')')).Trim();
												b = Int32.Parse(s, CultureInfo.InvariantCulture);
												fontAttrib.Color = Color.FromArgb(r, g, b);
											}
											catch (Exception)
											{
											}
										}
										else
										{
											fontAttrib.Color = Color.FromName(s);
										}
									}

									// last minute: only use point size if font size was not
									// specified. 

									if (tag["point-size"] != null)
									{
										size = Single.Parse(tag["point-size"].Value, CultureInfo.InvariantCulture);
									}

									// "-n" subtracts 2n points with a floor of 8, "+n" adds 2n
									// with a cap of 72, and 1 to 7 maps to 8 + 2(n - 1). Example:
									// from 12, "+3" gives 18, "-3" gives 8, "5" gives 16. It runs
									// after point-size, so it wins.
									if (tag["size"] != null)
									{
										String sizeText = tag["size"].Value;
										if (sizeText.Length > 0)
										{
											if (sizeText[0] == '-')
											{
												int baseSize = Int32.Parse(sizeText.Substring(1), CultureInfo.InvariantCulture);
												size = Math.Max(size - (baseSize * 2), 8);
											}
											else if (sizeText[0] == '+')
											{
												int baseSize = Int32.Parse(sizeText.Substring(1), CultureInfo.InvariantCulture);
												size = Math.Min(size + (baseSize * 2), 72);
											}
											else
											{
												int baseSize = Int32.Parse(sizeText, CultureInfo.InvariantCulture);
												if (1 <= baseSize && baseSize <= 7)
												{
													size = (baseSize - 1) * 2 + 8;
												}
											}
										}
									}

									// An unknown face throws ArgumentException, which is caught,
									// leaving the previous font.
									try
									{
										FontFamily family = new FontFamily(face);
										fontAttrib.Font = new Font(family, size, Format.GetSafeFontStyle(family, fontAttrib.Font.Style));
									}
									catch (System.ArgumentException)
									{
									}
								}
								break;
							// Only an opening tag whose src resolves, downloads and decodes as an
							// image adds a picture.
							case "img":
								if (closeTag)
								{
									break;
								}
								if (tag["src"] == null)
								{
									break;
								}

								String src = ResolveHref(sourceUrl, tag["src"].Value);

								if (src.Length == 0)
								{
									break;
								}

								Stream stream = GetStreamFromUrl(src);
								if (stream == null)
								{
									break;
								}
							
								Image img = null;
								try
								{
									img = Image.FromStream(stream);
								}
								catch (System.Exception)
								{
								}

								if (img == null)
								{
									break;
								}
								
								if (str.Length > 0)
								{
									cursor = eText.Insert(cursor, str.ToString(), fontAttrib);
									str = new StringBuilder();
								}

								// The caret paragraph returns to column 0 and formatting resumes
								// so the element's layout can be measured for placing the picture.
								int iPar = eText.GetCursorParagraph(cursor).Index;
								int iColumn = eText.GetParagraphColumn(iPar);
								eText.ShiftColumn(cursor, 0, -iColumn);

								eText.SuspendFormatter = false;

								// Left edge from the snap rectangle; eY is the baseline of the
								// caret's line, bottom minus that line's descent.
								int bottom = eText.BoundingBox.Bottom;
								int left = eText.GetSnapRectangle().Left;
								int eY = bottom - eText.GetLineDescent(eText.GetCursorLine(cursor).Index);

								// With text present, the text so far becomes a recorded range and
								// the element is finished, added to the page first if new.
								if (eText.GetPlainText().Trim().Length > 0)
								{
									RangeInfo ri = new RangeInfo(eCursor);
									ri.Range = eText.GetTextRange(eCursor, cursor - eCursor);
									ri.Width = eText.BoundingBox.Width;
									ri.AutoWidth = eText.AutoWidth;

									ei.Ranges.Add(ri);

									if (insertingPicture)
									{
										pInfo.Page.DrawElements.Add(eText);
									}

									pInfo.Elements.Add(ei);
									fScribble.InternalInvalidate(cursorPage, eText.BoundingBoxWithAdornments);
								}
								else if (topMargin > 0)
								{
									// Without text the picture goes below the previous picture, or
									// 317 below the element's top for the first one.
									bottom = topMargin;
								}
								else
								{
									bottom = eText.BoundingBox.Top + 317;
								}

								Rectangle imgRect = new Rectangle(left, bottom, pxm.P2H(img.Width), pym.P2H(img.Height));

								PictureElement imgElement = new PictureElement(
									pInfo.Page,
									imgRect,
									stream);

								// The picture is appended at the end of the list and recorded at
								// that index.
								ei = new ElementInfo(pInfo.Page.DrawElements.Count, imgElement);
								pInfo.Page.DrawElements.Add(imgElement);
								pInfo.Elements.Add(ei);
								fScribble.InternalInvalidate(cursorPage, imgElement.BoundingBoxWithAdornments);

								// Bottom of this picture, where the next picture without text
								// before it will go.
								topMargin = bottom + imgElement.BoundingBox.Height;
								int linespacing = fontAttrib.LineSpacing;
								if (linespacing == 0)
								{
									linespacing = pym.P2H((int)fontAttrib.Font.GetHeight());
								}

								// Moves eY below the picture by whole line spacings plus two
								// lines. Example: eY 1000, bottom 1100, height 500, spacing 400:
								// (1100 - 1000 + 500) / 400 = 1, plus 2 is 3, so eY becomes 2200.
								eY = eY + (((bottom - eY + imgElement.BoundingBox.Height) / linespacing) + 2) * linespacing;

								fontAttrib.LineSpacingAscent = eText.LineSpacingAscent;
								fontAttrib.LineSpacingDescent = eText.LineSpacingDescent;
								// Text after the picture goes into a new element at (left, eY)
								// with the same line spacing; it is added to the page when its
								// text is recorded.
								eText = new TextElement(
									pInfo.Page,
									left, eY,
									0,
									fontAttrib);
								eCursor = 0;
								cursor = 0;
								insertingPicture = true;
								ei = new ElementInfo(pInfo.Page.DrawElements.Count, eText);
								eText.SuspendFormatter = true;
								break;
							case "script":
							case "head":
							case "style":
								if (closeTag)
								{
									break;
								}

								{
									// Everything up to the matching end tag, text included, is
									// read and discarded.
									String tempCloseTag = "/" + tagname;
									while (!parser.Eof())
									{
										char t = parser.Parse();
										if (t == '\0')
										{
											Converters.RtfParser.AttributeList tType = parser.GetTag();
											string type = tType.Name.ToLower(CultureInfo.InvariantCulture);
											if (type == tempCloseTag)
											{
												break;
											}
										}
									}
								}
								break;
								
							case "pre":
							case "p":
							case "br":
							case "div":
							case "span":
							case "q":
								// On close, an entry pushed by the block's opening tag is popped,
								// and pre mode ends.
								if (closeTag)
								{
									if (skip)
									{
										if (fontStack.Count > 1)
										{
											fontStack.Pop();
										}
										fontAttrib = (TextAttributes)fontStack.Peek();
										skip = false;
									}
									if (tagname == "pre")
									{
										preformat = false;
									}
									break;
								}
								// An entry still pushed by an earlier block is popped before this
								// block pushes its own.
								if (skip)
								{
									if (fontStack.Count > 1)
									{
										fontStack.Pop();
									}
									fontAttrib = (TextAttributes)fontStack.Peek();
									skip = false;
								}
								if (tagname == "pre")
								{
									// pre pushes the current attributes, then switches to the
									// monospace family at the same size.
									fontStack.Push(fontAttrib);
									skip = true;
									FontFamily family = new FontFamily(System.Drawing.Text.GenericFontFamilies.Monospace);
									fontAttrib.Font = new Font(family, fontAttrib.Font.SizeInPoints, Format.GetSafeFontStyle(family, fontAttrib.Font.Style));
								}
								if (tag["style"] != null)
								{
									// The style attribute pushes the attributes, then declarations
									// are split on ";" and ":", lowercased and stripped of quotes;
									// a malformed declaration is skipped by the catch below.
									fontStack.Push(fontAttrib);

									skip = true;
									String[] attribs = tag["style"].Value.Split(';');
									foreach (String a in attribs)
									{
										if (a.Length == 0)
										{
											continue;
										}
										try
										{
											String[] ta = a.Split(':');
											String tstr = ta[0].Trim().ToLower(CultureInfo.InvariantCulture);
											String tvalue = ta[1].Trim().ToLower(CultureInfo.InvariantCulture);

											if (tvalue[0] == '\"')
											{
												tvalue = tvalue.Substring(1);
											}
											if (tvalue[tvalue.Length-1] == '\"')
											{
												tvalue = tvalue.Substring(0, tvalue.Length - 1);
											}

											switch (tstr)
											{
												case "color":
													if (tvalue[0] == '#')
													{
														fontAttrib.Color = ColorTranslator.FromHtml(tvalue);
													}
													else if (tvalue.IndexOf("rgb") == 0)
													{
														int r;
														int g;
														int b;
														try
														{
															tvalue = tvalue.Substring(tvalue.IndexOf("(") + 1).Trim();
															r = Int32.Parse(tvalue.Substring(0, tvalue.IndexOf(',')).Trim(), CultureInfo.InvariantCulture);
															tvalue = tvalue.Substring(tvalue.IndexOf(',') + 1).Trim();
															g = Int32.Parse(tvalue.Substring(0, tvalue.IndexOf(',')).Trim(), CultureInfo.InvariantCulture);
															tvalue = tvalue.Substring(tvalue.IndexOf(',') + 1).Trim();
															tvalue = tvalue.Substring(0, tvalue.IndexOf(')')).Trim();
															b = Int32.Parse(tvalue, CultureInfo.InvariantCulture);
															fontAttrib.Color = Color.FromArgb(r, g, b);
														}
														catch (Exception)
														{
														}
													}
													else
													{
														fontAttrib.Color = Color.FromName(tvalue);
													}
													break;
												case "font-size":
												{
													float size = fontAttrib.Font.SizeInPoints;
													// The unit is the last two characters: em
													// multiplies, ex multiplies by half, pt is absolute,
													// pc is divided by 12, and px, in, cm and mm leave
													// the size alone. Otherwise a percentage is of 12
													// points and 1 to 7 map to 8, 10, 12, 14, 18, 24,
													// 36, other integers to 12. Example: "150%" gives
													// 18.
													string szUnit = tvalue.Length > 0 ? tvalue.Substring(Math.Max(0, tvalue.Length - 2)) : string.Empty;
													switch (szUnit)
													{
														case "em":
														case "ex":
															tvalue = tvalue.Substring(0, tvalue.Length - 2);
															size = size * Single.Parse(tvalue, CultureInfo.InvariantCulture) * (szUnit == "ex" ? 0.5f : 1f);
															break;
														case "pt":
															tvalue = tvalue.Substring(0, tvalue.Length - 2);
															size = Single.Parse(tvalue, CultureInfo.InvariantCulture);
															break;
														case "pc":
															tvalue = tvalue.Substring(0, tvalue.Length - 2);
															size = Single.Parse(tvalue, CultureInfo.InvariantCulture) / 12;
															break;
														case "px":
														case "in":
														case "cm":
														case "mm":
															break;
														default:
														{
															if (tvalue.Length > 1 && tvalue[tvalue.Length-1] == '%')
															{
																size = 12 * Int32.Parse(tvalue.Substring(0, tvalue.Length - 1), CultureInfo.InvariantCulture) / 100f;
															}
															else
															{
																int baseSize = Int32.Parse(tvalue, CultureInfo.InvariantCulture);
																switch (baseSize)
																{
																	case 1:
																		size = 8;
																		break;
																	case 2:
																		size = 10;
																		break;
																	case 3:
																	default:
																		size = 12;
																		break;
																	case 4:
																		size = 14;
																		break;
																	case 5:
																		size = 18;
																		break;
																	case 6:
																		size = 24;
																		break;
																	case 7:
																		size = 36;
																		break;
																}
															}
														}
														break;
													}

													fontAttrib.Font = new Font(fontAttrib.Font.FontFamily, size, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style));
												}
												break;
												case "top":
													// A top value applies only with position relative:
													// negative becomes superscript and positive
													// subscript.
													foreach (String p in attribs)
													{
														String[] ba = p.Split(':');
														String bstr = ba[0].Trim().ToLower(CultureInfo.InvariantCulture);
														if (bstr == "position")
														{
															String bvalue = ba[1].Trim().ToLower(CultureInfo.InvariantCulture);

															if (bvalue[0] == '\"')
															{
																bvalue = bvalue.Substring(1);
															}
															if (bvalue[bvalue.Length-1] == '\"')
															{
																bvalue = bvalue.Substring(0, bvalue.Length - 1);
															}

															if (bvalue == "relative")
															{
																if (tvalue.EndsWith("pt"))
																{
																	tvalue = tvalue.Substring(0, tvalue.Length - 2);
																}
																float index = Single.Parse(tvalue, CultureInfo.InvariantCulture);
																if (index < 0)
																{
																	fontAttrib.Baseline = Baseline.Superscript;
																}
																else if (index > 0)
																{
																	fontAttrib.Baseline = Baseline.Subscript;
																}
															}
														}
													}
													break;
												case "font-family":
												case "mso-symbol-font-family":
												{
													// Quotes are trimmed and only the first family is
													// used; an unknown family is ignored.
													tvalue = tvalue.Trim('\'', '\"');
													tvalue = tvalue.Split(',')[0];
													tvalue = tvalue.Trim();

													try
													{
														FontFamily family = new FontFamily(tvalue);
														fontAttrib.Font = new Font(family, fontAttrib.Font.Size, Format.GetSafeFontStyle(family, fontAttrib.Font.Style));
													}
													catch (System.ArgumentException)
													{
													}
												}
												break;
												case "text-decoration":
													switch (tvalue)
													{
														case "underline":
															fontAttrib.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Underline));
															break;
														case "line-through":
															fontAttrib.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Strikeout));
															break;
													}
													break;
												case "text-align":
													switch (tvalue)
													{
														case "center":
															fontAttrib.Alignment = Alignment.Center;
															break;
														case "right":
															fontAttrib.Alignment = Alignment.Right;
															break;
													}
													break;
												case "font-style":
													if (tvalue == "italic")
													{
														fontAttrib.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Italic));
													}
													break;
												case "font-weight":
													// normal and lighter clear bold; any other weight
													// value sets bold.
													if (tvalue == "normal" || tvalue == "lighter")
													{
														fontAttrib.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style & ~FontStyle.Bold));
													}
													else
													{
														fontAttrib.Font = new Font(fontAttrib.Font, Format.GetSafeFontStyle(fontAttrib.Font.FontFamily, fontAttrib.Font.Style | FontStyle.Bold));
													}
													break;
											}
										}
										catch // whatever problems we have, just skip to the next attribute
										{
										}
									}
								}

								// Block effects after styles: pre starts a paragraph and switches
								// preformat, p and div start a paragraph when needed, br always
								// adds a break, span and q only apply styles.
								switch (tagname)
								{
									case "pre":
										if (!closeTag && eText.GetPlainText().Trim().Length > 0 && cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
										{
											cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										}

										preformat = !closeTag;
										break;

									case "p":
									case "div":
										if (closeTag)
										{
											break;
										}

										if (eText.GetPlainText().Trim().Length > 0)
										{
											if (cursor != 0 && eText.GetRawText()[cursor-1] != '\r')
											{
												cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
											}
										}
										break;

									case "br":
										if (closeTag)
										{
											break;
										}

										cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
										break;
								}
								break;
						}
					}
					else
					{
						if (preformat)
						{
							// Inside pre characters are kept unchanged.
							str.Append(ch);
						}
						else
						{
							if (Char.IsWhiteSpace(ch))
							{
								// Whitespace collapses to one space and is dropped at a paragraph
								// start unless the buffer already has non-blank text. Example: "
								// a \n  b" at a paragraph start buffers "a b".
								if ((cursor > 0 && eText.GetRawText()[cursor-1] != '\r' || str.ToString().Trim().Length > 0) && (str.Length == 0 || !Char.IsWhiteSpace(str[str.Length-1])))
								{
									str.Append(' ');
								}
							}
							else
							{
								str.Append(ch);
							}
						}
					}
				}

				// Flushes text left after the last tag.
				if (str.Length > 0)
				{
					cursor = eText.Insert(cursor, str.ToString(), fontAttrib);
				}

				// The final paragraph returns to column 0.
				int cPar = eText.GetCursorParagraph(cursor).Index;
				int co = eText.GetParagraphColumn(cPar);
				eText.ShiftColumn(cursor, 0, -co);
				

				//----------------------------------------

				if (sourceUrl.Length > 0)
				{
					Uri uri = null; 

					try
					{
						uri = new Uri(sourceUrl);
					}
					catch (UriFormatException)
					{
					}

					// For a non-file source an attribution paragraph is added: 8-point gray text
					// from the "PastedFrom" resource with the current date and time, then the
					// source as a link in angle brackets, then a break in the restored attributes.
					if (uri != null && uri.Scheme != Uri.UriSchemeFile)
					{
						if (eText.GetPlainText().Trim().Length > 0)
						{
							cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
						}
						
						// Copy of the attributes, restored after the attribution text.
						TextAttributes oldText = new TextAttributes(fontAttrib, fontAttrib.Font);

						fontAttrib.Font = new Font(fontAttrib.Font.Name, 8, fontAttrib.Font.Style);
						fontAttrib.Color = Color.Gray;

						DateTime now = DateTime.Now;
						string pastedFrom = String.Format(CultureInfo.CurrentCulture, Strings.Load("PastedFrom"), now.ToShortDateString(), now.ToShortTimeString());
						cursor = eText.Insert(cursor, pastedFrom + " <", fontAttrib);

						fontAttrib.Link = sourceUrl;
						cursor = eText.Insert(cursor, sourceUrl, fontAttrib);
						fontAttrib.Link = String.Empty;
						
						cursor = eText.Insert(cursor, ">", fontAttrib);
						
						fontAttrib = oldText;

						cursor = eText.Insert(cursor, '\r'.ToString(), fontAttrib);
					}
				}
				eText.SuspendFormatter = false;

				// Remaining text is recorded as a range, and a new element is added to the page
				// here.
				if (eText.GetPlainText().Trim().Length > 0)
				{
					RangeInfo ri = new RangeInfo(eCursor);
					ri.Range = eText.GetTextRange(eCursor, cursor - eCursor);
					ri.Width = eText.BoundingBox.Width;
					ri.AutoWidth = eText.AutoWidth;

					ei.Ranges.Add(ri);

					if (insertingPicture)
					{
						pInfo.Page.DrawElements.Add(eText);
					}

					pInfo.Elements.Add(ei);
				}
				// The page record is added even when it holds no elements.
				fPages.Add(pInfo);

				fScribble.InternalInvalidate(cursorPage, eText.BoundingBoxWithAdornments);

				//-------------------------------------------------------

				if (pInfo.Elements.Count > 1)
				{
					// With pictures as well as text, all pasted elements are selected; otherwise
					// the caret goes after the pasted text.
					ArrayList vectorElements = new ArrayList();
					foreach (ElementInfo eInfo in pInfo.Elements)
					{
						vectorElements.Add(eInfo.Element);
					}

					fNewSelection = ElementSelection.CreateSelection(pInfo.Page, null, vectorElements.ToArray(typeof(DrawElement)) as DrawElement[]);
				}
				else
				{
					fNewSelection = ScribbleSelection.CreateSelection(cursorPage, eText, cursor);
				}
			}
			catch (System.Exception e)
			{
				System.Console.WriteLine(e);
			}
		}

		//----------------------------------------
		// build resolved href
		//----------------------------------------
			
		private string ResolveHref(
			string sourceUrl,
			string href)
		{
			// With an empty source or href, href is returned as is.
			if (sourceUrl.Length == 0 || href.Length == 0)
			{
				return href;
			}

			try
			{
				UriBuilder uri = new UriBuilder(sourceUrl);

				// A rooted href replaces the source's path and clears its query. Example: source
				// path "/a/b.html" with "/img/c.png" gives path "/img/c.png".
				if (href[0] == '/')
				{
					uri.Path = href;
					uri.Query = "";

					href = uri.ToString();
				}
				else if (href.IndexOf(Uri.SchemeDelimiter) == -1)
				{
					// An href with no scheme is taken relative to the source's directory. Example:
					// source path "/a/b.html" with "c.png" gives "/a/c.png"; an href with a scheme
					// is returned unchanged.
					string path = uri.Path.Substring(0, uri.Path.LastIndexOf("/"));
					uri.Path = path + "/" + href;
					uri.Query = "";

					href = uri.ToString();
				}
			}
			catch (UriFormatException)
			{
				// An unparsable source gives an empty result, which the image tag handling skips.
				href = String.Empty;
			}

			return href;
		}

		private Stream GetStreamFromUrl(String url)
		{
			// Downloads the whole resource into memory and returns that copy; the network stream
			// and response are closed in finally, and the listed failures print and return null.
			WebResponse response = null;
			Stream stream = null;

			try
			{
				UriBuilder uri = new UriBuilder(url);
				uri.Scheme = Uri.UriSchemeFile;

				WebRequest request = WebRequest.Create(url);
				// Ten-second timeout.
				request.Timeout = 10000;

				response = request.GetResponse();
				stream = response.GetResponseStream();

				byte[] bytes = new byte[256];

				int dataRead = 0;
				
				Stream m = new MemoryStream();

				// Reads 256-byte blocks until ContentLength bytes arrive or, when the length is
				// unknown (negative), until Read returns 0. Example: 600 bytes arrive as 256, 256
				// and 88.
				while (response.ContentLength < 0 || dataRead < response.ContentLength)
				{
					int read = stream.Read(bytes, 0, 256);
					if (read <= 0)
					{
						break;
					}
					m.Write(bytes, 0, read);
					dataRead += read;
				}
				// Rewound so Image.FromStream reads from the start.
				m.Seek(0, SeekOrigin.Begin);

				return m;
			}
			catch(System.Security.SecurityException e){
				Console.WriteLine("Can\'t download:"+e);
				return null;
			}
			catch(System.NotSupportedException e){
				Console.WriteLine("Can\'t download:"+e);
				return null;
			}
			catch(System.Net.WebException e){
				Console.WriteLine("Can\'t download:"+e);
				return null;
			}
			catch(System.IO.IOException e){
				Console.WriteLine("Can\'t download:"+e);
				return null;
			}
			catch(System.UriFormatException e){
				Console.WriteLine("Can\'t download:"+e);
				return null;
			}
			finally
			{
				if (stream != null)
				{
					stream.Close();
				}
				if (response != null)
				{
					response.Close();
				}
			}
		}
		
		//----------------------------------------
		// test for ink
		//----------------------------------------

		private static bool HasInkSerializedFormat(System.Windows.Forms.IDataObject data)
		{
			// Scans the available format names for the ink serialized format by exact string
			// match.
			String[] formats = data.GetFormats();
			foreach (String format in formats)
			{
				if (format == Microsoft.Ink.Ink.InkSerializedFormat)
				{
					return true;
				}
			}
			return false;
		}
	}
}
