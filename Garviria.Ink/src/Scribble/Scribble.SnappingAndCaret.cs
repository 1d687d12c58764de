/*
 * Snaps rectangles and the text caret to nearby drawing elements and to the stationery's ruling
 * lines, and drives the Win32 caret for the Scribble control. SnapToElements and SnapToLines each
 * take a source rectangle and return a SnapInfo that records which source edges moved, to which
 * target edges, and the shifted SourceRectangle. SnapCaret feeds a zero-size rectangle through
 * Snap and turns the result into a CaretPlacement with ascent and descent. SetSelection is the
 * central path: it repaints what the old selection covered, assigns the new selection, and
 * recomputes fCaretPlacement. It balances HideCaret and ShowCaret around the shared fShowCaret
 * counter. The remaining helpers size the scroll area, find groups and hit-test bubbles.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Collections;

using Microsoft.Ink;

using Garviria.Common;
using Garviria.Ink;
using Garviria.Ink.EditOperations;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	///	Represents a Scribble control.
	/// </summary>
	public partial class Scribble : Doodle
	{
		/// <summary>
		/// SnapToElements
		/// </summary>
		/// <param name="selection"></param>
		/// <param name="sourceRectangle"></param>
		/// <param name="allowedSourceLocations"></param>
		/// <returns></returns>
		private SnapInfo SnapToElements(Selection selection, Rectangle sourceRectangle, SnapLocations allowedSourceLocations)
		{
			// The result starts with SourceRectangle equal to the input, so when element snapping
			// is off or the selection is not a ScribbleSelection, the caller gets an unmoved
			// rectangle with default snap types.
			SnapInfo info = new SnapInfo();
			info.SourceRectangle = sourceRectangle;

			if (!SnapToElement || !(selection is ScribbleSelection))
			{
				return info;
			}

			ScribbleSelection s = selection as ScribbleSelection;
			// Candidates are copied into a separate list so that selected elements can be removed
			// without touching the page's own DrawElements collection.
			ArrayList rectList = new ArrayList();

			// copy everything
			
			foreach (DrawElement d in s.CursorPage.DrawElements)
			{
				rectList.Add(d);
			}

			// we don't want elements that are selected (with the exception of a move)

			if (s is ElementSelection)
			{
				// Only selected elements on the cursor page are removed, because only that page's
				// elements were copied; this keeps a moved selection from snapping to itself.
				ElementSelection e = s as ElementSelection;

				foreach (ElementSelectionPage p in e)
				{
					if (p.Page != s.CursorPage)
					{
						continue;
					}

					foreach (ElementSelectionElement l in p)
					{
						if (rectList.Contains(l.Element))
						{
							rectList.Remove(l.Element);
						}
					}
				}
			}

			// Horizontal pass, walking the list from its end. The first element with a qualifying
			// edge wins, and break ends the pass, so at most one horizontal snap is recorded. The
			// proximity test requires the element's vertical extent to overlap the source's, or
			// lie within MAX_SNAP_DISTANCE of it. Closeness is measured against BoundingBox, but
			// the offset moves the source onto GetSnapRectangle's edge.
			for (int i = rectList.Count - 1; i >= 0; i--)
			{
				// get element
				DrawElement element = rectList[i] as DrawElement;

				// make sure it offers a valid rectangle
				if (element == null)
				{
					continue;
				}

				Rectangle bounding = element.BoundingBox;
				Rectangle snap = element.GetSnapRectangle();

				// see if we are close
				if ((bounding.Y < sourceRectangle.Y) ? (sourceRectangle.Y < bounding.Bottom + MAX_SNAP_DISTANCE) : (bounding.Y - MAX_SNAP_DISTANCE < sourceRectangle.Bottom))
				{
					// check to see if left is aligned with left

					if ((allowedSourceLocations & SnapLocations.Left) == SnapLocations.Left && (Math.Abs(bounding.X - sourceRectangle.X) < MAX_SNAP_DISTANCE))
					{
						info.TargetHorizontalElement = element;
						info.HorizontalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Left;
						info.TargetLocations |= SnapLocations.Left;
						info.TargetHorizontalRectangle = snap;
						// The offset is computed from the original sourceRectangle parameter.
						// Example: snap.X 1000 and source X 1040 give an offset of -40, which
						// lands the source's left edge on 1000.
						info.SourceRectangle.Offset(snap.X - sourceRectangle.X, 0);
						break;
					}
					
					// check to see if right is aligned with right
					
					if ((allowedSourceLocations & SnapLocations.Right) == SnapLocations.Right && (Math.Abs(bounding.Right - sourceRectangle.Right) < MAX_SNAP_DISTANCE))
					{
						info.TargetHorizontalElement = element;
						info.HorizontalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Right;
						info.TargetLocations |= SnapLocations.Right;
						info.TargetHorizontalRectangle = snap;
						info.SourceRectangle.Offset(snap.Right - sourceRectangle.Right, 0);
						break;
					}

					// check to see if left is aligned with right
					
					if ((allowedSourceLocations & SnapLocations.Left) == SnapLocations.Left && (Math.Abs(sourceRectangle.X - bounding.Right) < MAX_SNAP_DISTANCE))
					{
						info.TargetHorizontalElement = element;
						info.HorizontalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Left;
						info.TargetLocations |= SnapLocations.Right;
						info.TargetHorizontalRectangle = snap;
						// Places the source just right of the element. Example: snap.Right 2000
						// and source X 1980 give an offset of +20.
						info.SourceRectangle.Offset(snap.Right - sourceRectangle.X, 0);
						break;
					}

					// check to see if right is aligned with left
					
					if ((allowedSourceLocations & SnapLocations.Right) == SnapLocations.Right && (Math.Abs(bounding.X - sourceRectangle.Right) < MAX_SNAP_DISTANCE))
					{
						info.TargetHorizontalElement = element;
						info.HorizontalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Right;
						info.TargetLocations |= SnapLocations.Left;
						info.TargetHorizontalRectangle = snap;
						info.SourceRectangle.Offset(snap.X - sourceRectangle.Right, 0);
						break;
					}
				}
			}

			// Vertical pass, mirroring the horizontal one: proximity is tested on the X extents,
			// and top and bottom edges are compared. Its offsets also use the original
			// sourceRectangle, so a horizontal and a vertical shift add together independently in
			// info.SourceRectangle.
			for (int i = rectList.Count - 1; i >= 0; i--)
			{
				// get element
				DrawElement element = rectList[i] as DrawElement;

				// make sure it offers a valid rectangle
				if (element == null)
				{
					continue;
				}

				Rectangle bounding = element.BoundingBox;
				Rectangle snap = element.GetSnapRectangle();

				// see if we are close
				if ((bounding.X < sourceRectangle.X) ? (sourceRectangle.X < bounding.Right + MAX_SNAP_DISTANCE) : (bounding.X - MAX_SNAP_DISTANCE < sourceRectangle.Right))
				{
					// check to see if top is aligned with top

					if ((allowedSourceLocations & SnapLocations.Top) == SnapLocations.Top && (Math.Abs(bounding.Y - sourceRectangle.Y) < MAX_SNAP_DISTANCE))
					{
						info.TargetVerticalElement = element;
						info.VerticalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Top;
						info.TargetLocations |= SnapLocations.Top;
						info.TargetVerticalRectangle = snap;
						info.SourceRectangle.Offset(0, snap.Y - sourceRectangle.Y);
						break;
					}

					// check to see if bottom is aligned with bottom
					
					if ((allowedSourceLocations & SnapLocations.Bottom) == SnapLocations.Bottom && (Math.Abs(bounding.Bottom - sourceRectangle.Bottom) < MAX_SNAP_DISTANCE))
					{
						info.TargetVerticalElement = element;
						info.VerticalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Bottom;
						info.TargetLocations |= SnapLocations.Bottom;
						info.TargetVerticalRectangle = snap;
						info.SourceRectangle.Offset(0, snap.Bottom - sourceRectangle.Bottom);
						break;
					}

					// check to see if top is aligned with bottom

					if ((allowedSourceLocations & SnapLocations.Top) == SnapLocations.Top && (Math.Abs(sourceRectangle.Y - bounding.Bottom) < MAX_SNAP_DISTANCE))
					{
						info.TargetVerticalElement = element;
						info.VerticalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Top;
						info.TargetLocations |= SnapLocations.Bottom;
						info.TargetVerticalRectangle = snap;
						info.SourceRectangle.Offset(0, snap.Bottom - sourceRectangle.Y);
						break;
					}

					// check to see if bottom is aligned with top
					
					if ((allowedSourceLocations & SnapLocations.Bottom) == SnapLocations.Bottom && (Math.Abs(bounding.Y - sourceRectangle.Bottom) < MAX_SNAP_DISTANCE))
					{
						info.TargetVerticalElement = element;
						info.VerticalType = SnapType.Element;
						info.SourceLocations |= SnapLocations.Bottom;
						info.TargetLocations |= SnapLocations.Top;
						info.TargetVerticalRectangle = snap;
						info.SourceRectangle.Offset(0, snap.Y - sourceRectangle.Bottom);
						break;
					}
				}
			}

			return info;
		}

		/// <summary>
		/// SnapToLines
		/// </summary>
		/// <param name="selection"></param>
		/// <param name="sourceRectangle"></param>
		/// <param name="allowedSourceLocations"></param>
		/// <returns></returns>
		private SnapInfo SnapToLines(Selection selection, Rectangle sourceRectangle, SnapLocations allowedSourceLocations)
		{
			// Like SnapToElements, this returns the unmoved rectangle when line snapping is off or
			// the selection is not a ScribbleSelection.
			SnapInfo info = new SnapInfo();
			info.SourceRectangle = sourceRectangle;

			if (!SnapToLine || !(selection is ScribbleSelection))
			{
				return info;
			}

			ScribbleSelection s = selection as ScribbleSelection;
			Page p = s.CursorPage;

			// The vertical-line spacing values drive the X snapping below, and the horizontal-line
			// spacing values drive the Y snapping.
			int rSpaceBetween = p.Stationery.VerticalLineSpaceBetween;
			int cSpaceBetween = p.Stationery.HorizontalLineSpaceBetween;
			int rSpaceBefore = p.Stationery.VerticalLineSpaceBefore;
			int cSpaceBefore = p.Stationery.HorizontalLineSpaceBefore;
			
			// adjustedTitle is a Y coordinate: the title rectangle's bottom minus the baseline
			// space after it. It is reset to 0, which disables title snapping, unless the title
			// style is not None, this is the document's first page and RenderStationeryTitle is
			// true.
			int adjustedTitle = p.Stationery.TitleRectangle.Bottom - p.Stationery.TitleBaselineSpaceAfter;

			if (p.Stationery.TitleRectangleStyle == StationeryRectangleStyle.None || p != fDocument.Pages[0] || RenderStationeryTitle == false)
			{
				adjustedTitle = 0;
			}

			int snapRowUp;
			int snapRowDown;
			int snapColLeft;
			int snapColRight;

			// X snapping is considered when the stationery has vertical ruling lines or either
			// margin line spacing is positive.
			if (rSpaceBetween > 0 || p.Stationery.LeftMarginLineSpacing > 0 || p.Stationery.RightMarginLineSpacing > 0)
			{
				if ((allowedSourceLocations & SnapLocations.Horizontal) != 0)
				{
					snapColLeft = 0;
					snapColRight = 0;
					int marginSnapRow1 = p.Stationery.RightMarginLineSpacing;
					int marginSnapRow2 = p.Stationery.LeftMarginLineSpacing;

					// calc left and right
					if (rSpaceBetween > 0)
					{
						// Rounds each edge to the nearest line index. Example: before 100, spacing
						// 500 and Left 380 give (380+250-100)/500 = 1, so snapColLeft is 600; Left
						// 340 gives 490/500 = 0, so it is 100. Math.Max clamps positions left of
						// the first line onto that line.
						int up2 = (sourceRectangle.Left + rSpaceBetween/2 - rSpaceBefore)/rSpaceBetween;
						int down2 = (sourceRectangle.Right + rSpaceBetween/2 - rSpaceBefore)/rSpaceBetween;

						snapColLeft = rSpaceBefore + Math.Max(0, up2)*rSpaceBetween;
						snapColRight = rSpaceBefore + Math.Max(0, down2)*rSpaceBetween;
					}

					int marginPlacementRow1 = 0;
					int marginPlacementRow2 = 0;

					// Picks whichever margin value lies closer to the source's left edge, with
					// ties going to the left margin. The right-edge choice below uses a strict
					// comparison, so there ties go to the right margin.
					if (Math.Abs(marginSnapRow2 - sourceRectangle.Left) <= Math.Abs(marginSnapRow1 - sourceRectangle.Left))
					{
						marginPlacementRow1 = marginSnapRow2;
					}
					else
					{
						marginPlacementRow1 = marginSnapRow1;
					}

					if (Math.Abs(marginSnapRow2 - sourceRectangle.Right) < Math.Abs(marginSnapRow1 - sourceRectangle.Right))
					{
						marginPlacementRow2 = marginSnapRow2;
					}
					else
					{
						marginPlacementRow2 = marginSnapRow1;
					}

					// A margin candidate replaces the grid candidate only when it is strictly
					// closer. When there is no grid (rSpaceBetween 0), the grid candidate stays at
					// 0.
					if (Math.Abs(marginPlacementRow1 - sourceRectangle.Left) < Math.Abs(snapColLeft - sourceRectangle.Left))
					{
						snapColLeft = marginPlacementRow1;
					}

					if (Math.Abs(marginPlacementRow2 - sourceRectangle.Right) < Math.Abs(snapColRight - sourceRectangle.Right))
					{
						snapColRight = marginPlacementRow2;
					}

					int diff1 = snapColLeft - sourceRectangle.Left;
					int diff2 = snapColRight - sourceRectangle.Right;
					

					// left
					if ((allowedSourceLocations & SnapLocations.Left) == SnapLocations.Left && Math.Abs(diff1) <= MAX_SNAP_DISTANCE)
					{
						info.HorizontalType = SnapType.Line;
						info.SourceLocations |= SnapLocations.Left;
						info.TargetHorizontalRectangle = Rectangle.FromLTRB(snapColLeft, sourceRectangle.Top, snapColLeft + rSpaceBetween, sourceRectangle.Bottom);
						info.TargetLocations |= SnapLocations.Right;
						info.SourceRectangle.Offset(diff1, 0);
					}

					if ((allowedSourceLocations & SnapLocations.Horizontal) == 0 && (allowedSourceLocations & SnapLocations.Right) == SnapLocations.Right && Math.Abs(diff2) <= MAX_SNAP_DISTANCE)
					{
						info.HorizontalType = SnapType.Line;
						info.SourceLocations |= SnapLocations.Right;
						info.TargetHorizontalRectangle = Rectangle.FromLTRB(snapColRight - rSpaceBetween, sourceRectangle.Top, snapColRight, sourceRectangle.Bottom);
						info.TargetLocations |= SnapLocations.Left;
						info.SourceRectangle.Offset(diff2, 0);
					}
				}
			}

			// horz

			if (cSpaceBetween > 0 || adjustedTitle > 0)
			{
				if ((allowedSourceLocations & SnapLocations.Vertical) != 0)
				{
					// calc up and down

					snapRowUp = 0;
					snapRowDown = 0;

					if (cSpaceBetween > 0)
					{
						// Rows use the same nearest-line rounding as columns, clamped at the first
						// row.
						int left2 = (sourceRectangle.Top + cSpaceBetween/2 - cSpaceBefore)/cSpaceBetween;
						int right2 = (sourceRectangle.Bottom + cSpaceBetween/2 - cSpaceBefore)/cSpaceBetween;

						snapRowUp = cSpaceBefore + Math.Max(0, left2)*cSpaceBetween;
						snapRowDown = cSpaceBefore + Math.Max(0, right2)*cSpaceBetween;
					}

					// The title baseline replaces the row candidate only when it is strictly
					// closer to the edge.
					if (adjustedTitle > 0)
					{
						if (Math.Abs(sourceRectangle.Top - adjustedTitle) < Math.Abs(sourceRectangle.Top - snapRowUp))
						{
							snapRowUp = adjustedTitle;
						}

						if (Math.Abs(sourceRectangle.Bottom - adjustedTitle) < Math.Abs(sourceRectangle.Bottom - snapRowDown))
						{
							snapRowDown = adjustedTitle;
						}
					}

					int diff1 = snapRowUp - sourceRectangle.Top;
					int diff2 = snapRowDown - sourceRectangle.Bottom;
					
					// bottom
					if ((allowedSourceLocations & SnapLocations.Bottom) == SnapLocations.Bottom && Math.Abs(diff2) <= MAX_SNAP_DISTANCE)
					{
						info.VerticalType = SnapType.Line;
						info.SourceLocations |= SnapLocations.Bottom;
						info.TargetVerticalRectangle = Rectangle.FromLTRB(sourceRectangle.Left, snapRowUp - cSpaceBetween, sourceRectangle.Right, snapRowUp);
						info.TargetLocations |= SnapLocations.Bottom;
						info.SourceRectangle.Offset(0, diff2);
					}

					if ((allowedSourceLocations & SnapLocations.Vertical) == 0 && (allowedSourceLocations & SnapLocations.Top) == SnapLocations.Top && Math.Abs(diff1) <= MAX_SNAP_DISTANCE)
					{
						info.VerticalType = SnapType.Line;
						info.SourceLocations |= SnapLocations.Top;
						info.TargetVerticalRectangle = Rectangle.FromLTRB(sourceRectangle.Left, snapRowUp, sourceRectangle.Right, snapRowUp + cSpaceBetween);
						info.TargetLocations |= SnapLocations.Top;
						info.SourceRectangle.Offset(0, diff1);
					}
				}
			}

			return info;
		}

		/// <summary>
		/// Snaps the anchor for the specified location.
		/// </summary>
		internal CaretPlacement SnapCaret(Page page, int x, int y)
		{
			// By default, element snapping may align the caret's left, top or bottom, and line
			// snapping its left, right or bottom.
			return SnapCaret(page, x, y, SnapLocations.Left | SnapLocations.Top | SnapLocations.Bottom, SnapLocations.Left | SnapLocations.Right | SnapLocations.Bottom);
		}
		
		internal CaretPlacement SnapCaret(Page page, int x, int y, SnapLocations allowedElementLocations, SnapLocations allowedLineLocations)
		{
			int ascent = 0;
			int descent = 0;
			
			// neither snapping is enabled
			
			if (SnapToLine == false && SnapToElement == false)
			{
				// With both snapping modes off, the caret stays at the exact point with zero
				// height.
				return new CaretPlacement(x, y, 0, 0);
			}

			SnapInfo info = new SnapInfo();
			
			// calculate rectangles

			Rectangle rectangle = Rectangle.FromLTRB(x, y, x, y);

			// calculate cursor line

			Selection selection = CreateSelection(page);
			
			// A zero-size rectangle at the point makes all four edges equal, so whichever edge
			// Snap matches places the point itself.
			info = Snap(selection, rectangle, allowedElementLocations, allowedLineLocations);

			// hard core snap
			
			if (info.VerticalType == SnapType.Element && info.TargetVerticalElement != null && info.TargetVerticalElement is TextElement)
			{
				// When the vertical target is a text element, the caret takes that element's line
				// ascent and descent so its height matches the text.
				TextElement e = info.TargetVerticalElement as TextElement;
				ascent = e.LineSpacingAscent;
				descent = e.LineSpacingDescent;
			}

			// update x and y
			
			if (info.HorizontalType == SnapType.Line || info.HorizontalType == SnapType.Default)
			{
				// For element snaps, the Right target is checked after Left, so Right wins when
				// both bits are set.
				x = info.TargetHorizontalRectangle.X;
			}
			else if (info.HorizontalType == SnapType.Element)
			{
				if ((info.TargetLocations & SnapLocations.Left) != 0)
				{
					x = info.TargetHorizontalRectangle.X;
				}
				if ((info.TargetLocations & SnapLocations.Right) != 0)
				{
					x = info.TargetHorizontalRectangle.Right;
				}
			}
			
			// update ascent and y
			
			if ((info.TargetLocations & SnapLocations.Bottom) != 0)
			{
				if (info.VerticalType == SnapType.Line || info.VerticalType == SnapType.Default)
				{
					ascent = (int) (info.TargetVerticalRectangle.Height*0.75f);
					descent = info.TargetVerticalRectangle.Height - ascent;
					y = info.TargetVerticalRectangle.Bottom;
				}
				else if (info.VerticalType == SnapType.Element)
				{
					y = info.TargetVerticalRectangle.Bottom;
				}
			}
			else if ((info.TargetLocations & SnapLocations.Top) != 0)
			{
				if (info.VerticalType == SnapType.Line || info.VerticalType == SnapType.Default)
				{
					ascent = (int) (info.TargetVerticalRectangle.Height*0.75f);
					descent = info.TargetVerticalRectangle.Height - ascent;
					y = info.TargetVerticalRectangle.Y;
				}
				else if (info.VerticalType == SnapType.Element)
				{
					y = info.TargetVerticalRectangle.Y;
				}
			}

			// A y of 0 or 1 is treated as an unsnapped top. The caret is pushed down by its own
			// height, or by DEFAULT_SNAP when that height is zero, so it is not drawn above the
			// page.
			if (y <= 1) // defaulted to top
			{
				int caretHeight = ascent + descent;
				
				if (caretHeight == 0)
				{
					y += DEFAULT_SNAP;
				}
				else
				{
					y += caretHeight;
				}
			}

			return new CaretPlacement(x, y, ascent, descent);
		}

		/// <summary>
		/// GetSnapRectangle
		/// </summary>
		/// <param name="selection"></param>
		/// <returns></returns>
		internal Rectangle GetSnapRectangle(ElementSelection selection)
		{
			// Unions the snap rectangles of every selected element and the bounding boxes of the
			// selected strokes across all selection pages; Rectangle.Empty marks that nothing has
			// been found yet.
			Rectangle rectangle = Rectangle.Empty;
			
			// check to see if there are any elements in the selection

			foreach (ElementSelectionPage page in selection)
			{
				// iterate through the elements in the page

				foreach (ElementSelectionElement e in page)
				{
					Rectangle rectangle2 = e.Element.GetSnapRectangle();

					// Uniting a rectangle with an identical one changes nothing, so the union is
					// skipped in that case.
					if (rectangle2 != rectangle)
					{
						rectangle = rectangle.IsEmpty ? rectangle2 : Rectangle.Union(rectangle, rectangle2);
					}
				}

				// get the page strokes

				Microsoft.Ink.Strokes strokes = page.GetStrokes();
				
				// iterate through the page strokes

				if (strokes != null && strokes.Count > 0)
				{
					rectangle = rectangle.IsEmpty ? strokes.GetBoundingBox() : Rectangle.Union(strokes.GetBoundingBox(), rectangle);
				}
			}
			
			// no elements found or no strokes found -- use whole thing

			if (rectangle.IsEmpty)
			{
				// With nothing found, the selection's bounding box is used instead, snapped only
				// to lines at its left and bottom; element snapping is disallowed.
				rectangle = SelectionBoundingBox;
				SnapInfo si = Snap(selection, rectangle, SnapLocations.None, SnapLocations.Left | SnapLocations.Bottom);
				rectangle = si.SourceRectangle;
			}

			return rectangle;
		}

		/// <summary>
		/// Deletes the ink object that the selection defines.
		/// </summary>
		/// <param name="selection">The selection to delete.</param>
		/// <param name= "repeat">How many characters to delete.</param>
		/// <returns>A new selection.</returns>
		private Selection Delete(Selection selection, int repeat)
		{
			if (selection is PageSelection)
			{
				// Page selections are converted to page indexes and deleted as a batch. The method
				// then returns the control's Selection property rather than the argument.
				ArrayList list = new ArrayList();

				foreach (Page page in selection as PageSelection)
				{
					list.Add(Document.Pages.IndexOf(page));
				}

				DeletePages((int[]) list.ToArray(typeof(int)));

				return Selection;
			}
			else
			{
				ScribbleSelection s = selection as ScribbleSelection;

				// top level delete

				if ((s is ElementSelection) || (s.CursorElement != null && s.Cursor + Math.Min(repeat, 0) < s.CursorElement.Length))
				{
					EditElements e = new EditElements(this);
				
					selection = e.Delete(selection, repeat);

					PushEdit(e);
				
					return selection;
				}
				else
				{
					return selection;
				}
			}
		}

		/// <summary>
		/// Shows the caret and tracks the number of times the caret has been shown.
		/// </summary>
		private void ShowCaret()
		{
			// fShowCaret counts outstanding shows; the Win32 caret is created only on the 0 to 1
			// transition. Its top is the placement's Y minus Ascent, converted to pixels. When the
			// control's page is not the cursor page, the caret is placed at the client's
			// bottom-right corner.
			if (fShowCaret++ == 0)
			{
				Point p = Overlay.InkSpaceToPixel(new Point(fCaretPlacement.X, fCaretPlacement.Y - fCaretPlacement.Ascent));

				if (fPage != (Selection as ScribbleSelection).CursorPage)
				{
					Rectangle client = ClientRectangle;

					p = new Point(client.Right, ClientRectangle.Bottom);
				}

				Size s = Overlay.InkSpaceToPixel(new Size(0, fCaretPlacement.Ascent + fCaretPlacement.Descent));

				// The caret is two system border widths wide; its height comes from the ink-space
				// ascent plus descent.
				s.Width = Win32.GetSystemMetrics(Win32.SM_CXBORDER)*2;
				
				Win32.CreateCaret(this.Handle, (IntPtr)0, s.Width, s.Height);
				Win32.SetCaretPos(p.X, p.Y);
				Win32.ShowCaret(this.Handle);
			}
		}

		/// <summary>
		/// Hides the caret and tracks the number of times the caret has been shown.
		/// </summary>
		private void HideCaret()
		{
			// The caret is destroyed only when the counter drops back to 0, so every ShowCaret
			// must be paired with a HideCaret.
			if (--fShowCaret == 0)
			{
				Win32.HideCaret(this.Handle);
				Win32.DestroyCaret();
			}
		}

		/// <summary>
		/// GetScale
		/// </summary>
		/// <returns></returns>
		private Scale2d GetScale()
		{
			// Combines the object and view transforms. Elements[0] and Elements[3] are M11 and
			// M22, the X and Y scale factors of the combined matrix.
			Matrix matrix = new Matrix();

			matrix.Multiply(Overlay.ObjectTransform, MatrixOrder.Prepend);
			matrix.Multiply(Overlay.ViewTransform, MatrixOrder.Prepend);

			return new Scale2d(matrix.Elements[0], matrix.Elements[3]);
		}

		/// <summary>
		/// SetCaretPlacement
		/// </summary>
		/// <param name="location"></param>
		private void SetCaretPlacement(Point location)
		{
			// The caret is hidden before its placement changes and shown afterwards, which keeps
			// fShowCaret balanced.
			HideCaret();

			using (Graphics g = Graphics.FromHwnd(IntPtr.Zero))
			{
				IntPtr dc = g.GetHdc();
				// Selects the font of fNowhereAttributes into a screen DC to read its metrics. The
				// created font is swapped back out and deleted, and the DC is released before the
				// metrics are used.
				IntPtr oldFont = Win32.SelectObject(dc, TextElement.CreateFont(dc, fNowhereAttributes.Font, 1.0f, 1.0f));
			
				Win32.TEXTMETRIC tm = new Win32.TEXTMETRIC();

				Win32.GetTextMetrics(dc, ref tm);

				Win32.DeleteObject(Win32.SelectObject(dc, oldFont));

				g.ReleaseHdc(dc);

				fCaretPlacement.Location = location;
				// Converts pixel metrics to units of 2540 per inch. Example: tmAscent 16 at 96 DPI
				// gives 16*2540/96 = 423.
				fCaretPlacement.Ascent = (int)((tm.tmAscent*2540)/g.DpiY);
				fCaretPlacement.Descent = (int)((tm.tmDescent*2540)/g.DpiY);
			}

			ShowCaret();

			if (fPage == (Selection as ScribbleSelection).CursorPage && Overlay.CurrentMode is MouseMode)
			{
				// Repaints a strip 508 units wide ending at the caret, covering its full height.
				Rectangle rect = Rectangle.FromLTRB(location.X - 508, location.Y - fCaretPlacement.Ascent, location.X, location.Y + fCaretPlacement.Descent);

				Invalidate(Page, rect);
			}
		}

		/// <summary>
		/// SetSelection
		/// </summary>
		/// <param name="selection"></param>
		private void SetSelection(Selection selection, bool guideX, bool guideY)
		{
			// make sure we are scribblin'

			if (!(selection is ScribbleSelection))
			{
				if (selection is StrokeSelection)
				{
					selection = ElementSelection.CreateSelection(Page, (selection as StrokeSelection).GetStrokes());
				}
				else
				{
					selection = CreateSelection(Page);
				}
			}

			// document analysis -- validate that we are /not/ in an empty document
			
			ScribbleSelection old = (Selection as ScribbleSelection);
			ScribbleSelection s = selection as ScribbleSelection;

			// Background analysis is suspended when the selection goes from empty to non-empty and
			// resumed on the reverse transition, so the two calls stay paired.
			if (old.IsEmpty && !s.IsEmpty)
			{
				fDocument.SuspendBackgroundAnalysis();
			}

			if (!old.IsEmpty && s.IsEmpty)
			{
				fDocument.ResumeBackgroundAnalysis();
			}

			// -- what's invalid

			if (old.CursorElement != null)
			{
				if (old.CursorElement != s.CursorElement || (old.IsEmpty == false) || (s.IsEmpty == false))
				{
					// see if this is a new cursor

					if (old is ElementSelection && s is ElementSelection && s.CursorElement == old.CursorElement)
					{
						// check that it is a element select cursor

						ElementSelection ess = old as ElementSelection;

						// An unchanged anchor on the first selected item means only the cursor
						// moved. In that case only the affected paragraphs are repainted, rather
						// than the whole fSelectionBox.
						if (ess[0][0][0].Anchor == (s as ElementSelection)[0][0][0].Anchor)
						{
							if (old.Cursor != s.Cursor)
							{
								TextIndex oI = old.CursorElement.GetCursorParagraph(old.Cursor);
								int oldIndex = oI.Index;
							
								TextIndex sI = s.CursorElement.GetCursorParagraph(s.Cursor);
								int newIndex = sI.Index;

								// determine the box

								Rectangle invalidBox;

								// Across paragraphs, every paragraph from the lower to the higher
								// index is united. Example: old 2 and new 5 cover paragraphs 2, 3,
								// 4 and 5. Within one paragraph, only the old and new cursor lines
								// are repainted.
								if (oldIndex != newIndex)
								{
									int min = Math.Min(oldIndex, newIndex);
									int max = Math.Max(oldIndex, newIndex);

									// loop between
				
									invalidBox = old.CursorElement.GetParagraphBoundingBox(min++);

									while (min <= max)
									{
										invalidBox = Rectangle.Union(old.CursorElement.GetParagraphBoundingBox(min++), invalidBox);
									}
								}
								else
								{
									invalidBox = Rectangle.Union(old.CursorElement.GetLineBoundingBox(old.CursorElement.GetCursorLine(old.Cursor).Index), s.CursorElement.GetLineBoundingBox(s.CursorElement.GetCursorLine(s.Cursor).Index));
								}
	
								// invalid the page
								
								InternalInvalidate(old.CursorPage, invalidBox);				
							}
						}
						else
						{
							InternalInvalidate(old.CursorPage, fSelectionBox);										
						}
					}
					else
					{
						InternalInvalidate(old.CursorPage, fSelectionBox);										
					}
				}
			}
			else if (old.IsEmpty)
			{
				// With an empty old selection and no cursor element, the caret's strip is erased
				// in mouse or selection mode.
				if (Overlay.CurrentMode is MouseMode || Overlay.CurrentMode is SelectionMode)
				{
					Rectangle rect = Rectangle.FromLTRB(fCaretPlacement.X - 508, fCaretPlacement.Y - fCaretPlacement.Ascent, fCaretPlacement.X, fCaretPlacement.Y + fCaretPlacement.Descent);

					Invalidate(Page, rect);
				}
			}

			// -- ok, let's finish up with the assignment

			base.Selection = selection;
			
			// update "fSelectionBox"
			
			if (s is PageSelection || (s is ElementSelection && s.CursorElement == null))
			{
				fSelectionBox = SelectionBoundingBox;
			}
			else if (s.CursorElement != null)
			{
				fSelectionBox = s.CursorElement.BoundingBox;
			}
			else
			{
				fSelectionBox = Rectangle.Empty;
			}

			// invalidate the page
			if (s.CursorElement != null && old.CursorElement != s.CursorElement)
			{
				InternalInvalidate(s.CursorPage, fSelectionBox);
			}

			// update the page number and call invalidate just in case it changed

			PageIndex = Document.Pages.IndexOf(s.CursorPage);

			// caret

			HideCaret();

			// page cursor

			if ((!Selection.IsEmpty && s.CursorElement == null) || s.CursorPage != Page)
			{
				if (fHideCaret == false)
				{
					HideCaret();
					fHideCaret = true;
				}
			}
			else
			{
				if (fHideCaret == true)
				{
					ShowCaret();
					fHideCaret = false;
				}
			}
			
			// fFindCursor
			
			if (Selection.IsEmpty && fFindCursor != null)
			{
				if (fFindCursor.Box.IsEmpty == false)
				{
					Invalidate(Page, fFindCursor.Box);

					fFindCursor = new FindCursor();
				}
			}

			// update the cursor

			ScribbleSelection ss = s;

			if (ss.CursorElement != null)
			{
				// Inside text, the caret comes from the cursor element, scaled by the current
				// view. Otherwise the snapped placement supplies only the ascent and descent
				// stored in fNowhereAttributes, and SetCaretPlacement positions the caret at
				// ss.CaretLocation using the font's metrics.
				Scale2d scale = GetScale();

				TextElement e = ss.CursorElement;

				fCaretPlacement = e.GetCursorCaret(ss.Cursor, scale.X, scale.Y);
				fCurrentAttributes = e.GetCursorAttributes(ss.Cursor);
			}
			else
			{
				CaretPlacement placement = SnapCaret(fPage, ss.CaretLocation.X, ss.CaretLocation.Y);

				fNowhereAttributes.LineSpacingAscent = placement.Ascent;
				fNowhereAttributes.LineSpacingDescent = placement.Descent;
				fCurrentAttributes = fNowhereAttributes;
				SetCaretPlacement(ss.CaretLocation);
			}
			
			// update the doc size

			if (old == null || s.CursorPage != old.CursorPage)
			{
				// The scroll size is recomputed only when the cursor moves to a different page.
				UpdateScrollSize();
			}

			// binder's have special selections

			if (old.CursorPage == Page && old is BinderSelection && Page.IBinder != null)
			{
				// Binder selections carry their own rectangles; those of both the old and the new
				// selection are repainted when they sit on the current page.
				foreach (Rectangle r in (old as BinderSelection).Info.Rectangles)
				{
					Invalidate(Page, r);
				}
			}

			if (s.CursorPage == Page && s is BinderSelection && Page.IBinder != null)
			{
				foreach (Rectangle r in (s as BinderSelection).Info.Rectangles)
				{
					Invalidate(Page, r);
				}
			}

			// delete out drawing buffers

			if (fCachedCompatBitmap != IntPtr.Zero)
			{
				// The cached compatible bitmap is deleted so the next paint builds a fresh one.
				Win32.DeleteObject(fCachedCompatBitmap);
				fCachedCompatBitmap = IntPtr.Zero;
			}

			if (guideX)
			{
				// guideX and guideY choose which coordinates of fCaretGuide follow the new caret;
				// the other coordinate keeps its previous value.
				fCaretGuide.X = fCaretPlacement.X;
			}

			if (guideY)
			{
				fCaretGuide.Y = fCaretPlacement.Y;
			}

			ShowCaret();
		}

		/// <summary>
		/// Gets the minimum page size
		/// </summary>
		private Size PageMinSize
		{
			get
			{
				// The stationery's minimum size is enlarged, dimension by dimension, to fit a
				// binder when one is present.
				Size size = Page.Stationery.MinSize;

				if (Page.IBinder != null)
				{
					size.Width = Math.Max(size.Width, Page.IBinder.Width);
					size.Height = Math.Max(size.Height, Page.IBinder.Height);
				}

				return size;
			}
		}
	
		/// <summary>
		/// GetMinDocScrollSize
		/// </summary>
		/// <returns></returns>
		private Size GetMinDocScrollSize()
		{
			Size size = Page.Size;
			Size min = PageMinSize;			

			// A dimension that differs from the minimum gets 317 units of padding, and the result
			// is then clamped to the minimum. Example: width 21590 with minimum 20000 gives 21907.
			if (size.Width != min.Width)
				size.Width += 317;
			if (size.Height != min.Height)
				size.Height += 317;
			
			return new Size(Math.Max(size.Width, min.Width), Math.Max(size.Height, min.Height));
		}

		/// <summary>
		/// GetInkSpaceClientAnchor
		/// </summary>
		/// <returns></returns>
		private Size GetInkSpaceClientAnchor()
		{
			Size size = ClientSize;
			Point anchor = new Point(size.Width, ClientSize.Height);
			// The client's bottom-right corner in ink space, extended so that the caret plus a
			// 317-unit margin fits when the caret is on this page.
			anchor = Overlay.PixelToInkSpace(anchor);
			
			if (fPage == (Selection as ScribbleSelection).CursorPage)
			{
				Point p = new Point(fCaretPlacement.X + 317, fCaretPlacement.Y + fCaretPlacement.Descent + 317);
				anchor.X = Math.Max(p.X, anchor.X);
				anchor.Y = Math.Max(p.Y, anchor.Y);
			}

			return new Size(anchor.X, anchor.Y);
		}

		/// <summary>
		/// GetContainingGroup
		/// </summary>
		/// <param name="elements"></param>
		/// <param name="stroke"></param>
		/// <returns></returns>
		private GroupElement GetContainingGroup(Elements elements, Stroke stroke)
		{
			// Returns the first GroupElement in the given collection whose GetStrokes(true)
			// contains the stroke, or null when none does.
			foreach (Element e in elements)
			{
				if (e is GroupElement)
				{
					GroupElement ge = e as GroupElement;
					Strokes ss = ge.GetStrokes(true);

					if (ss.Contains(stroke))
					{
						return ge;
					}
				}
			}

			return null;
		}

		/// <summary>
		/// BubbleHitTest
		/// </summary>
		/// <param name="x"></param>
		/// <param name="y"></param>
		/// <returns></returns>
		private BubbleInfo BubbleHitTest(int x, int y)
		{
			Point o = new Point(x, y);

			foreach (BubbleInfo info in fBubbles)
			{
				if (info.BubbleRectangle.Contains(o))
				{
					// The first bubble containing the point is returned as a copy with a cloned
					// ColumnBreaks list, so the caller can change it without affecting fBubbles.
					BubbleInfo i = new BubbleInfo();
				
					i.BubbleRectangle = info.BubbleRectangle;
					i.Element = info.Element;
					i.TextParagraph = info.TextParagraph;
					i.WholeBox = info.WholeBox;
					i.ColumnBreaks = (ArrayList) info.ColumnBreaks.Clone();
					i.SizeHit = false;
				
					// For whole-box bubbles, a 380-wide strip at the right edge counts as a size
					// hit, and each column break has a 380-wide handle centered on it (±190). When
					// handles overlap, the last matching column wins.
					if (info.WholeBox)
					{
						Rectangle test = info.BubbleRectangle;
						test.Width = 380;
						test.X = info.BubbleRectangle.Right - test.Width;

						if (test.Contains(o))
						{
							i.SizeHit = true;
						}

						for (int c = 0; c < i.ColumnBreaks.Count; c++)
						{
							int hScroll = (int) i.ColumnBreaks[c];
							Rectangle testC = info.BubbleRectangle;
							testC.X = testC.X + hScroll - 190;
							testC.Width = 380;

							if (testC.Contains(o))
							{
								i.ColumnHit = c;
							}
						}
					}

					return i;
				}
			}

			return null;
		}

		/// <summary>
		/// ClearBubbles
		/// </summary>
		private void ClearBubbles()
		{
			// clear itself

			foreach (BubbleInfo info in fBubbles)
			{
				// Each bubble, and the whole element box for whole-box bubbles, is repainted
				// before the list is emptied, so no stale bubble stays on screen.
				Overlay.Invalidate(info.BubbleRectangle);

				if (info.WholeBox)
				{
					Overlay.Invalidate(info.Element.BoundingBox);
				}
			}

			fBubbles.Clear();
		}
	}
}
