/*
 * Handles keyboard caret movement in the Scribble ink view: by character, word and line, to the
 * start or end of a line or page, page up and down, and switching pages. Each move returns a bool
 * and branches on the selection. A PageSelection collapses to the default caret position, or pages
 * when extending. A caret inside a text element moves by cursor index through MoveToCursor.
 * Otherwise the caret moves as a page point through MoveToPoint, stepping by stationery line
 * spacing or DEFAULT_SNAP. The methods share the caret fields fCaretPlacement and fCaretGuide and
 * the scroll fields fHScrollPos, fVScrollPos, fScrollMax, fLargeChange and fSmallChange, reading
 * and updating them in turn.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using Microsoft.Ink;


namespace Garviria.Ink.Scribble
{
	public partial class Scribble : Doodle
	{
		/// <summary>
		/// Moves the caret right. In writing, lasso or eraser mode it only scrolls the view. Inside
		/// a text element it advances repeat characters; otherwise it steps one snap column across
		/// the page.
		/// </summary>
		private bool NextCharacter(bool select, int repeat)
		{
			if (StylusMode is WritingInstrumentMode || StylusMode is LassoMode || StylusMode is EraserMode)
			{
				// Scrolls only while the right edge is not yet visible. With fHScrollPos 1000,
				// fLargeChange.Width 5000 and fScrollMax.Width 8000, the check 6000 < 8000 passes
				// and newX is capped at 3000.
				if (fHScrollPos + fLargeChange.Width < fScrollMax.Width)
				{
					int newX = Math.Min(fHScrollPos + fSmallChange.Width, fScrollMax.Width - fLargeChange.Width);
					SetScrollPosition(newX, fVScrollPos);
				}

				return true;
			}

			Page curPage = (Selection as ScribbleSelection).CursorPage;

			if (Selection is PageSelection)
			{
				if (select)
					return PageDown(select);
				else
					return MoveToPoint(curPage, DefaultCaretPosition(curPage), false, true, true, true);
			}

			// Steps by the vertical ruling pitch when the stationery draws vertical lines, and by
			// DEFAULT_SNAP otherwise.
			int snap = curPage.Stationery.VerticalLineStyle != StationeryLineStyle.None ? curPage.Stationery.VerticalLineSpaceBetween : DEFAULT_SNAP;
			int newCaretX = fCaretPlacement.X + snap;
			// Y comes from the caret guide rather than from fCaretPlacement, so horizontal moves
			// stay on the guide row.
			int newCaretY = fCaretGuide.Y;

			ScribbleSelection sel = Selection as ScribbleSelection;

			if (sel.CursorElement != null)
			{
				// A plain right arrow with a range selected collapses to the later end of the
				// first range of the first element, Math.Max(anchor, cursor).
				if (sel is ElementSelection && !select)
				{
					ElementSelectionPage eselpage = (sel as ElementSelection)[0];
					ElementSelectionElement eselel = eselpage[0];
					ElementSelectionRange eselran = eselel[0];
					return MoveToCursor(eselpage.Page, eselel.Element as TextElement, Math.Max(eselran.Anchor, eselran.Cursor), select, true, true);
				}
				else if (sel.Cursor < sel.CursorElement.Length)
				{
					// Clamps repeat so the cursor never passes Length. Length 10, Cursor 8 and
					// repeat 5 give repeat 2 and cursor 10.
					repeat = Math.Min(sel.CursorElement.Length - sel.Cursor, repeat);
					return MoveToCursor(sel.CursorPage, sel.CursorElement, sel.Cursor + repeat, select, true, true);
				}

				// At the end of the element, the caret leaves it and lands one snap column past
				// its bounding box.
				Rectangle br = sel.CursorElement.BoundingBox;
				newCaretX = br.Right + snap;
			}
			else if (sel is ElementSelection)
			{
				if (select)
				{
					// When extending an element selection whose caret sits on the selection's left
					// edge, the caret jumps to the right edge plus one snap and to the bottom
					// edge.
					if (fCaretPlacement.X == SelectionBoundingBox.X)
					{
						Rectangle brect = SelectionBoundingBox;
						newCaretX = brect.Right + snap;
						newCaretY = SelectionBoundingBox.Bottom;
					}
				}
			}

			return MoveToPoint(sel.CursorPage, new Point(newCaretX, newCaretY), select, true, true, true);
		}

		/// <summary>
		/// Moves left by a word inside text. When move is set and a selection exists without a
		/// cursor element, it shifts the selected content left instead. In every other case it
		/// falls back to a single character.
		/// </summary>
		private bool PreviousWord(bool move, bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Selection is PageSelection)
			{
				if (select)
					return PageUp(select);
				else
					return MoveToPoint(sel.CursorPage, DefaultCaretPosition(sel.CursorPage), false, true, true, true);
			}

			if (sel.CursorElement != null)
			{
				int pos = sel.Cursor;

				// At the start of the element there is no word to its left, so it steps one
				// character out of the element.
				if (pos == 0)
					return PreviousCharacter(select, 1);

				// A plain move first collapses to the earlier end of the first selected range.
				if (!select && sel is ElementSelection)
					pos = Math.Min((sel as ElementSelection)[0][0][0].Anchor, pos);

				// Querying the word at pos - 1 inspects the character left of the caret, and that
				// word's start cursor becomes the new position.
				pos = sel.CursorElement.GetCursorWord(Math.Max(0, pos - 1)).Cursor;
				return MoveToCursor(sel.CursorPage, sel.CursorElement, pos, select, true, true);
			}

			if (!sel.IsEmpty && move)
			{
				// Uses VerticalLineSpaceBetween whatever the line style, and maps zero to
				// DEFAULT_SNAP.
				int snap = sel.CursorPage.Stationery.VerticalLineSpaceBetween;
				if (snap == 0)
					snap = DEFAULT_SNAP;

				Rectangle seloldrect = SelectionBoundingBox, selnewrect = seloldrect;
				selnewrect.Offset(-snap, 0);

				int lOrR = 0;

				if (sel is ElementSelection)
				{
					Rectangle snapRectangle = GetSnapRectangle(sel as ElementSelection);
					// lOrR keeps the gap between the bounding box and the snap rectangle. After
					// snapping, the box is restored by the same gap: a gap of 20 with a snapped X
					// of 1000 gives 1020.
					lOrR = seloldrect.Left - snapRectangle.Left;
				}

				SnapInfo snapInfo = Snap(Selection, selnewrect, SnapLocations.All, SnapLocations.Left | SnapLocations.Bottom);
				selnewrect.X = snapInfo.SourceRectangle.X + lOrR;

				MoveSelection(seloldrect, selnewrect);
				return true;
			}

			return PreviousCharacter(select, 1);
		}

		/// <summary>
		/// Mirrors PreviousWord going right. The word's end is its start cursor plus its length.
		/// </summary>
		private bool NextWord(bool move, bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Selection is PageSelection)
			{
				if (select)
					return PageDown(select);
				else
					return MoveToPoint(sel.CursorPage, DefaultCaretPosition(sel.CursorPage), false, true, true, true);
			}

			if (sel.CursorElement != null)
			{
				int pos = sel.Cursor;

				if (pos == sel.CursorElement.Length)
					return NextCharacter(select, 1);

				if (!select && sel is ElementSelection)
					pos = Math.Max((sel as ElementSelection)[0][0][0].Anchor, pos);

				CursorRange range = sel.CursorElement.GetCursorWord(Math.Min(sel.CursorElement.Length, pos));
				// A word range with Cursor 4 and Length 5 moves the caret to 9.
				pos = range.Cursor + range.Length;
				return MoveToCursor(sel.CursorPage, sel.CursorElement, pos, select, true, true);
			}

			if (!sel.IsEmpty && move)
			{
				int snap = sel.CursorPage.Stationery.VerticalLineSpaceBetween;
				if (snap == 0)
					snap = DEFAULT_SNAP;

				Rectangle seloldrect = SelectionBoundingBox, selnewrect = seloldrect;
				selnewrect.Offset(snap, 0);

				int lOrR = 0;

				if (sel is ElementSelection)
				{
					Rectangle snapRectangle = GetSnapRectangle(sel as ElementSelection);
					lOrR = seloldrect.Left - snapRectangle.Left;
				}

				SnapInfo snapInfo = Snap(Selection, selnewrect, SnapLocations.All, SnapLocations.Left | SnapLocations.Bottom);
				selnewrect.X = snapInfo.SourceRectangle.X + lOrR;

				MoveSelection(seloldrect, selnewrect);
				return true;
			}

			return NextCharacter(select, 1);
		}

		/// <summary>
		/// Moves the caret up a line. Without move in writing, lasso or eraser mode, it scrolls
		/// instead and switches to the previous page once already at the top.
		/// </summary>
		private bool LineUp(bool move, bool select)
		{
			if (!move && (StylusMode is WritingInstrumentMode || StylusMode is LassoMode || StylusMode is EraserMode))
			{
				if (fVScrollPos <= 0)
				{
					if (PageIndex > 0) PageIndex--;
				}
				else
				{
					int newY = Math.Max(fVScrollPos - fSmallChange.Height, 0);
					SetScrollPosition(fHScrollPos, newY);
				}

				return true;
			}

			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Selection is PageSelection)
			{
				if (select)
					return PageUp(select);
				else
					return MoveToPoint(sel.CursorPage, DefaultCaretPosition(sel.CursorPage), false, true, true, true);
			}

			// Steps by the horizontal ruling pitch when lines are drawn, and by DEFAULT_SNAP
			// otherwise.
			int snap = sel.CursorPage.Stationery.HorizontalLineStyle != StationeryLineStyle.None ? sel.CursorPage.Stationery.HorizontalLineSpaceBetween : DEFAULT_SNAP;

			int newCaretX = fCaretGuide.X;
			int newCaretY = fCaretPlacement.Y - snap;

			if (sel.CursorElement != null)
			{
				if (sel is ElementSelection && !select)
				{
					ElementSelectionPage eselpage = (sel as ElementSelection)[0];
					ElementSelectionElement eselel = eselpage[0];
					ElementSelectionRange eselran = eselel[0];
					// A plain move collapses to the earlier end of the first selected range.
					return MoveToCursor(eselpage.Page, eselel.Element as TextElement, Math.Min(eselran.Anchor, eselran.Cursor), select, true, true);
				}
				else
				{
					int line = sel.CursorElement.GetCursorLine(sel.Cursor).Index;
					Rectangle lrect = sel.CursorElement.GetLineBoundingBox(line);

					// If the current line's top lies more than 317 below the element's top, the
					// target is one unit above that line, which falls in the line before.
					// Otherwise the target is the element's snap rectangle top, so the caret
					// leaves the element upward.
					if (lrect.Top > sel.CursorElement.BoundingBox.Top + 317)
						newCaretY = lrect.Top - 1;
					else
						newCaretY = sel.CursorElement.GetSnapRectangle().Top;
				}
			}
			else if (!sel.IsEmpty)
			{
				if (move)
				{
					int snap2 = sel.CursorPage.Stationery.HorizontalLineSpaceBetween;
					if (snap2 == 0)
						snap2 = DEFAULT_SNAP;

					Rectangle seloldrect = SelectionBoundingBox, selnewrect = seloldrect;
					selnewrect.Offset(0, -snap2);

					int tOrB = 0;

					if (sel is ElementSelection)
					{
						Rectangle snapRectangle = GetSnapRectangle(sel as ElementSelection);
						// tOrB keeps the bottom gap between the bounding box and the snap
						// rectangle, so snapping aligns the snap rectangle and the box follows by
						// the same offset.
						tOrB = seloldrect.Bottom - snapRectangle.Bottom;
					}

					SnapInfo snapInfo = Snap(Selection, selnewrect, SnapLocations.All, SnapLocations.Left | SnapLocations.Bottom);
					selnewrect.Y = snapInfo.SourceRectangle.Y + tOrB;

					MoveSelection(seloldrect, selnewrect);
					return true;
				}
			}

			return MoveToPoint(sel.CursorPage, new Point(newCaretX, newCaretY), select, false, true, true);
		}

		/// <summary>
		/// Moves the caret down a line, mirroring LineUp. It moves to the next page when scrolled
		/// to the bottom, and it may reset the caret guide.
		/// </summary>
		private bool LineDown(bool move, bool select)
		{
			if (!move && (StylusMode is WritingInstrumentMode || StylusMode is LassoMode || StylusMode is EraserMode))
			{
				if (fVScrollPos + fLargeChange.Height >= fScrollMax.Height)
				{
					if (PageIndex < Document.Pages.Count - 1) PageIndex++;
				}
				else
				{
					int newY = Math.Min(fVScrollPos + fSmallChange.Height, fScrollMax.Height - fLargeChange.Height);
					SetScrollPosition(fHScrollPos, newY);
				}

				return true;
			}

			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Selection is PageSelection)
			{
				if (select)
					return PageDown(select);
				else
					return MoveToPoint(sel.CursorPage, DefaultCaretPosition(sel.CursorPage), false, true, true, true);
			}

			int snap = sel.CursorPage.Stationery.HorizontalLineStyle != StationeryLineStyle.None ? sel.CursorPage.Stationery.HorizontalLineSpaceBetween : DEFAULT_SNAP;
			int newCaretX = fCaretGuide.X;
			int newCaretY = fCaretPlacement.Y + snap;
			// Passed as the fourth MoveToPoint argument. It is true only in the
			// extend-from-top-edge case below.
			bool newCaretGuide = false;

			if (sel.CursorElement != null)
			{
				if (sel is ElementSelection && !select)
				{
					ElementSelectionPage eselpage = (sel as ElementSelection)[0];
					ElementSelectionElement eselel = eselpage[0];
					ElementSelectionRange eselran = eselel[0];
					return MoveToCursor(eselpage.Page, eselel.Element as TextElement, Math.Max(eselran.Anchor, eselran.Cursor), select, true, true);
				}
				else
				{
					int line = sel.CursorElement.GetCursorLine(sel.Cursor).Index;
					Rectangle lrect = sel.CursorElement.GetLineBoundingBox(line);

					// A line above the element's last line steps one unit below its bottom into
					// the next line. The last line instead targets the snap rectangle bottom,
					// leaving the element.
					if (lrect.Bottom < sel.CursorElement.BoundingBox.Bottom)
						newCaretY = lrect.Bottom + 1;
					else
					{
						Rectangle snapRect = sel.CursorElement.GetSnapRectangle();
						newCaretY = snapRect.Bottom;
					}
				}
			}
			else
			{
				if (!sel.IsEmpty)
				{
					if (move)
					{
						int snap2 = sel.CursorPage.Stationery.HorizontalLineSpaceBetween;
						if (snap2 == 0)
							snap2 = DEFAULT_SNAP;

						Rectangle seloldrect = SelectionBoundingBox, selnewrect = seloldrect;
						selnewrect.Offset(0, snap2);

						int tOrB = 0;

						if (sel is ElementSelection)
						{
							Rectangle snapRectangle = GetSnapRectangle(sel as ElementSelection);
							tOrB = seloldrect.Bottom - snapRectangle.Bottom;
						}

						SnapInfo snapInfo = Snap(Selection, selnewrect, SnapLocations.All, SnapLocations.Left | SnapLocations.Bottom);
						selnewrect.Y = snapInfo.SourceRectangle.Y + tOrB;

						MoveSelection(seloldrect, selnewrect);
						return true;
					}
				}

				// Reached when move is false or the selection is empty. Extending an element
				// selection from its top edge moves the caret to the bottom-right, one snap row
				// lower.
				if (sel is ElementSelection)
				{
					if (select)
					{
						if (fCaretPlacement.Y == SelectionBoundingBox.Y)
						{
							Rectangle brect = SelectionBoundingBox;
							newCaretX = brect.Right;
							newCaretY = SelectionBoundingBox.Bottom + snap;
							newCaretGuide = true;
						}
					}
				}
			}

			return MoveToPoint(sel.CursorPage, new Point(newCaretX, newCaretY), select, newCaretGuide, true, true);
		}

		private bool StartOfLine(bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			// Extending a page selection to the line start does nothing and returns false.
			if (Selection is PageSelection)
			{
				if (select)
					return false;
				else
					return MoveToPoint(sel.CursorPage, DefaultCaretPosition(sel.CursorPage), false, true, true, true);
			}

			if (sel.CursorElement != null)
			{
				int pos = sel.Cursor;

				// A plain move collapses to the earlier end before the line is looked up, so the
				// line used is the one holding that end.
				if (!select && sel is ElementSelection)
					pos = Math.Min((sel as ElementSelection)[0][0][0].Anchor, pos);

				int linenum = sel.CursorElement.GetCursorLine(pos).Index;
				pos = sel.CursorElement.GetStartOfLineCursor(linenum);
				return MoveToCursor(sel.CursorPage, sel.CursorElement, pos, select, true, true);
			}

			// Off text, X comes from the page's left default position and Y stays on the guide
			// row.
			int caretX = DefaultCaretPosition(sel.CursorPage, false, false).X;
			int caretY = fCaretGuide.Y;

			return MoveToPoint(sel.CursorPage, new Point(caretX, caretY), select, true, true, true);
		}

		private bool EndOfLine(bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Selection is PageSelection)
			{
				if (select)
					return false;
				else
					return MoveToPoint(sel.CursorPage, DefaultCaretPosition(sel.CursorPage), false, true, true, true);
			}

			if (sel.CursorElement != null)
			{
				int pos = sel.Cursor;

				// A plain move collapses to the later end before the line end is found.
				if (!select && sel is ElementSelection)
					pos = Math.Max((sel as ElementSelection)[0][0][0].Anchor, pos);

				int linenum = sel.CursorElement.GetCursorLine(pos).Index;
				pos = sel.CursorElement.GetEndOfLineCursor(linenum);
				return MoveToCursor(sel.CursorPage, sel.CursorElement, pos, select, true, true);
			}

			// Off text, X comes from the right-hand default position, aligned to the ruling or to
			// DEFAULT_SNAP.
			int caretX = DefaultCaretPosition(sel.CursorPage, true, true).X;
			int caretY = fCaretGuide.Y;

			return MoveToPoint(sel.CursorPage, new Point(caretX, caretY), select, true, true, true);
		}

		private bool StartOfPage(bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			// A plain move on a page selection falls through and places the caret at the page
			// start.
			if (Selection is PageSelection)
			{
				if (select)
					return false;
			}

			Point newPoint = DefaultCaretPosition(sel.CursorPage, false, false);

			// Raises Y by one ascent when extending, or when at least one ascent stays above it. Y
			// 600 with ascent 250 becomes 350. Y 400 stays, since 150 < 250.
			if (select || newPoint.Y - fNowhereAttributes.LineSpacingAscent >= fNowhereAttributes.LineSpacingAscent)
				newPoint.Y -= fNowhereAttributes.LineSpacingAscent;

			// Scrolls to the origin before placing the caret, so the target is in view.
			SetScrollPosition(0, 0);
			return MoveToPoint(sel.CursorPage, newPoint, select, true, true, false);
		}

		private bool EndOfPage(bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Selection is PageSelection)
			{
				if (select)
					return false;
			}

			Point newPoint = DefaultCaretPosition(sel.CursorPage, true, true);

			// Pushes the point one descent lower, then scrolls to the far right and bottom.
			newPoint.Y += fNowhereAttributes.LineSpacingDescent;
			SetScrollPosition(fScrollMax.Width - fLargeChange.Width, fScrollMax.Height - fLargeChange.Height);

			return MoveToPoint(sel.CursorPage, newPoint, select, true, true, false);
		}

		private bool PageUp(bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			// Brings the shown page in line with the caret's page, so the PageIndex checks below
			// refer to the caret's page.
			if (Page != sel.CursorPage)
				PageIndex = Document.Pages.IndexOf(sel.CursorPage);

			if (PageIndex > 0)
			{
				// At the top of the view, or on a page selection, it goes to the previous page,
				// scrolls to its bottom and places the caret at its lower-left default.
				if (fVScrollPos <= 0 || Selection is PageSelection)
				{
					PageIndex--;
					SetScrollPosition(0, fScrollMax.Height - fLargeChange.Height);
					return MoveToPoint(Page, DefaultCaretPosition(Page, false, true), select, true, true, false);
				}
			}

			// Scrolls by 85% of the visible height.
			int pageDelta = (int)(fLargeChange.Height * 0.85);
			int newVScrollPos = Math.Max(fVScrollPos - pageDelta, 0);
			// The guide moves by the distance actually scrolled, so the caret keeps its place on
			// screen. With fVScrollPos 1000 and a delta of 3400, the scroll is clamped to 0 and
			// the guide rises by 1000.
			fCaretGuide.Y -= (fVScrollPos - newVScrollPos);
			SetScrollPosition(fHScrollPos, newVScrollPos);
			return MoveToPoint(Page, new Point(fCaretGuide.X, fCaretGuide.Y), select, false, false, false);
		}

		private bool PageDown(bool select)
		{
			ScribbleSelection sel = Selection as ScribbleSelection;

			if (Page != sel.CursorPage)
				PageIndex = Document.Pages.IndexOf(sel.CursorPage);

			if (PageIndex < Document.Pages.Count - 1)
			{
				if (fVScrollPos + fLargeChange.Height >= fScrollMax.Height || Selection is PageSelection)
				{
					PageIndex++;
					SetScrollPosition(0, 0);
					return MoveToPoint(Page, DefaultCaretPosition(Page, false, false), select, true, true, false);
				}
			}

			int pageDelta = (int)(fLargeChange.Height * 0.85);
			// Clamps to the last scroll position and to zero. With fVScrollPos 0, Height 4000 and
			// fScrollMax.Height 6000, the delta of 3400 is capped to 2000.
			int newVScrollPos = Math.Max(Math.Min(fVScrollPos + pageDelta, fScrollMax.Height - fLargeChange.Height), 0);
			fCaretGuide.Y += (newVScrollPos - fVScrollPos);
			SetScrollPosition(fHScrollPos, newVScrollPos);
			return MoveToPoint(Page, new Point(fCaretGuide.X, fCaretGuide.Y), select, false, false, false);
		}

		private bool PreviousPage(bool select)
		{
			if (PageIndex > 0)
			{
				PageIndex--;
				// The new page gets a fresh selection from CreateSelection.
				Selection = CreateSelection(Page);
			}

			return true;
		}

		private bool NextPage(bool select)
		{
			// On the last page it does not change PageIndex here. It only inserts at the end when
			// the current page has content.
			if (PageIndex == Document.Pages.Count - 1)
			{
				 // Conditionally creates a new page here
				if (!Page.IsEmpty)
					InsertPage(Document.Pages.Count);
			}
			else if (PageIndex < Document.Pages.Count - 1)
			{
				PageIndex++;
				// The new page gets a fresh selection from CreateSelection.
				Selection = CreateSelection(Page);
			}

			return true;
		}

		/// <summary>
		/// Returns the top-left starting caret position of the page.
		/// </summary>
		internal Point DefaultCaretPosition(Page page)
		{
			return DefaultCaretPosition(page, false, false);
		}

		/// <summary>
		/// Computes the caret start in page coordinates, at the left or right and the top or
		/// bottom. Integer division rounds down onto the ruling grid.
		/// </summary>
		internal Point DefaultCaretPosition(Page page, bool right, bool bottom)
		{
			Stationery stationery = page.Stationery;

			int caretX = DEFAULT_SNAP;

			if (right)
			{
				int maxX = fScrollMax.Width - 1270;
				// Rounds maxX down to a DEFAULT_SNAP multiple. With vertical lines it uses the
				// grid instead: SpaceBefore 500, SpaceBetween 1000 and maxX 7800 give 7*1000+500 =
				// 7500.
				caretX = (maxX / DEFAULT_SNAP) * DEFAULT_SNAP;

				if (stationery.VerticalLineStyle != StationeryLineStyle.None)
					caretX = ((maxX - stationery.VerticalLineSpaceBefore) / stationery.VerticalLineSpaceBetween) * stationery.VerticalLineSpaceBetween + stationery.VerticalLineSpaceBefore;
			}
			else
			{
				// The left position prefers the margin line, then the first vertical line. A zero
				// SpaceBefore falls back to one SpaceBetween, and with neither the value stays
				// DEFAULT_SNAP.
				if (stationery.LeftMarginLineStyle != StationeryLineStyle.None)
					caretX = stationery.LeftMarginLineSpacing;
				else if (stationery.VerticalLineStyle != StationeryLineStyle.None)
				{
					caretX = stationery.VerticalLineSpaceBefore;
					if (caretX == 0)
						caretX = stationery.VerticalLineSpaceBetween;
				}
			}

			int caretY = DEFAULT_SNAP;

			if (bottom)
			{
				int maxY = fScrollMax.Height - 317;
				// Bottom uses the same rounding down as the right edge, against fScrollMax.Height
				// minus 317 and the horizontal ruling.
				caretY = (maxY / DEFAULT_SNAP) * DEFAULT_SNAP;

				if (stationery.HorizontalLineStyle != StationeryLineStyle.None)
					caretY = ((maxY - stationery.HorizontalLineSpaceBefore) / stationery.HorizontalLineSpaceBetween) * stationery.HorizontalLineSpaceBetween + stationery.HorizontalLineSpaceBefore;
			}
			else if (fRenderTitle && stationery.TitleRectangleStyle != StationeryRectangleStyle.None && page == fDocument.Pages[0])
			{
				// On the first page with a title shown, the caret starts on the title baseline,
				// TitleBaselineSpaceAfter above the title rectangle's bottom.
				caretY = stationery.TitleRectangle.Bottom - stationery.TitleBaselineSpaceAfter;
			}
			else
			{
				if (stationery.HorizontalLineStyle != StationeryLineStyle.None)
				{
					caretY = stationery.HorizontalLineSpaceBefore;
					if (caretY == 0)
						caretY = stationery.HorizontalLineSpaceBetween;
				}
			}

			return new Point(caretX, caretY);
		}
	}
}
