/*
 * Handles keyboard, focus, selection, text insertion, stroke notifications and drag-and-drop for
 * the Scribble control. Typed characters and breaks go through InsertText. InsertText moves the
 * selection onto the viewed page, deletes any selected content and inserts the new text inside one
 * edit batch, pushing the edit with PushEdit. The CreateSelection overloads choose between caret,
 * page and element selections, and the Select methods build on them. Overlay stroke callbacks
 * record edits and then call the Internal* methods, which notify the page where needed and raise
 * events only for the viewed page. The drag handlers share fDragging, fTrackingPoint and
 * fSnapOffset: OnSelectionDragging sets them, OnDragOver reads them to draw a tracking rectangle,
 * and OnSelectionDragged resets them.
 */
using System.Drawing;
using System.Drawing.Design;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Web;
using System.Windows.Forms;
using System;
using Microsoft.Ink;
using Garviria.Common;
using Garviria.Ink.EditOperations;
namespace Garviria.Ink.Scribble
{
    public partial class Scribble : Doodle
    {
		#region Keys

		/// <summary>
		/// Releasing Ctrl ends a keyboard move by delivering a synthetic drop. Releasing Shift ends
		/// keyboard selection. Both return the overlay to stylus mode. Every other key, and these
		/// keys in other modes, reach only base.OnKeyUp.
		/// </summary>
		protected override void OnKeyUp(KeyEventArgs e)
		{
			switch(e.KeyCode)
			{
				case Keys.ControlKey:
					if(Overlay.CurrentMode is KeyboardMoveMode)
					{
						KeyboardMoveMode mode = Overlay.CurrentMode as KeyboardMoveMode;
						// MovePoint is in ink space, so it is converted to client pixels and then
						// to screen coordinates, the same space OnDragOver expects when it calls
						// PointToClient on drag event positions.
						Point p = PointToScreen(InkSpaceToPixel(mode.MovePoint));
						DragEventArgs d = new DragEventArgs(mode.Data,
							8,
							p.X, p.Y,
							DragDropEffects.Move,
							DragDropEffects.Move);
						// The drop is handed straight to OnDragDrop rather than through a system
						// drag. OnSelectionDragged then clears fDragging and resets the tracking
						// and snap points.
						this.OnDragDrop(d);

						Overlay.CurrentMode = Overlay.StylusMode;
						OnSelectionDragged(new EventArgs());

						e.Handled = true;
					}
					break;

				case Keys.ShiftKey:
					if(Overlay.CurrentMode is SelectionMode
						&& (Overlay.CurrentMode as SelectionMode).KeyboardMode)
					{
						SelectionMode mode = Overlay.CurrentMode as SelectionMode;
						if(mode.State == SelectionModeState.Element)
						{
							// An element selection with no cursor element is rebuilt from its own
							// contents on its cursor page before the mode ends.
							if(this.Selection is ElementSelection
								&& (this.Selection as ElementSelection).CursorElement == null)
							{
								ElementSelection current = this.Selection as ElementSelection;
								this.Selection = ElementSelection.CreateSelection(
									current.CursorPage, current.ToArray());
							}
							// Removes the rectangle drawn while extending the selection with Shift
							// held.
							StopDrawingTrackingRectangle();
						}

						Overlay.CurrentMode = Overlay.StylusMode;
						e.Handled = true;
					}
					break;

				case Keys.Alt:
					break;
			}
			base.OnKeyUp(e);
		}
		protected override void  OnKeyPress(KeyPressEventArgs e)
		{
			// While ignorIMEChars is set the method returns before base.OnKeyPress, so the base
			// handler also sees nothing.
			if( ignorIMEChars )
				return;

			// Characters below space and DEL (127) are not inserted, so Enter (13) or Backspace
			// (8) produce no text here.
			if(e.KeyChar >= ' ' && e.KeyChar != 127)
			{
				InsertText(new string(e.KeyChar, 1));
			}
			base.OnKeyPress(e);
		}
		#endregion
		#region Size, Focus
		protected override void  OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);

			// fLargeChange holds the client size in ink space and is recomputed only once
			// fInitialized is set, followed by a scroll size refresh.
			if(fInitialized)
			{
				fLargeChange = PixelToInkSpace(this.ClientSize);
				UpdateScrollSize();
			}
		}
		protected override void OnGotFocus(EventArgs e)
		{
			ShowCaret();
			base.OnGotFocus(e);
		}
		protected override void OnLostFocus(EventArgs e)
		{
			HideCaret();
			base.OnLostFocus(e);
		}
		#endregion
		#region Selection

		/// <summary>
		/// Replaces the selection with a caret on the current page, placed as CreateSelection(Page)
		/// decides.
		/// </summary>
		public override void SelectNone()
		{
			this.Selection = CreateSelection(this.Page);
		}

		/// <summary>
		/// Selects no strokes on the specified page
		/// </summary>
		/// <param name="page">The page on which you want the selection</param>
		public void SelectNone(Page page)
		{
			this.Selection = CreateSelection(page);
		}


		/// <summary>
		/// Empties the current selection and selects all elements on the specified page
		/// </summary>
		/// <param name="page">Page to select</param>
		public void SelectPage(Page page)
		{
			SelectPages(new Page[]{page});
		}

		/// <summary>
		/// Empties the current selection and selects all elements on the specified pages
		/// </summary>
		/// <param name="pages">Pages to select</param>
		public void SelectPages(Page[] pages)
		{
			this.Selection = CreateSelection(pages);
		}

		/// <summary>
		/// Each call widens the selection one step. A page selection becomes all pages. With a
		/// caret in a text element it goes paragraph, then whole text, then the element as an
		/// object. Without a text cursor it selects every stroke and element on the page, then the
		/// page itself.
		/// </summary>
		public override void SelectAll()
		{
			ScribbleSelection selection = this.Selection as ScribbleSelection;
			if(selection is PageSelection)
			{
				this.Selection = CreateSelection(this.Document.Pages.ToArray());
			}
			else if(selection.CursorElement != null)
			{
				if(selection.IsEmpty)
				{
					// An empty selection, meaning just a caret, expands to the paragraph holding
					// the caret.
					int paragraphIndex = selection.CursorElement.GetCursorParagraph(selection.Cursor).Index;

					int start = selection.CursorElement.GetStartOfParagraphCursor(paragraphIndex);
					int end = selection.CursorElement.GetEndOfParagraphCursor(paragraphIndex);

					this.Selection = ElementSelection.CreateSelection(
						selection.CursorPage, selection.CursorElement, start, end);
				}
				else if(selection is ElementSelection)
				{
					ElementSelection current = selection as ElementSelection;
					// Paragraph and whole-text widening apply only when exactly one page, one
					// element and one range are selected. Anything else selects the cursor element
					// as a whole object.
					if(current.Count == 1 && current[0].Count == 1 && current[0][0].Count == 1)
					{
						ElementSelectionRange range = current[0][0][0];
						int fromParagraphIndex = selection.CursorElement.GetCursorParagraph(Math.Min(range.Anchor, range.Cursor)).Index;
						int toParagraphIndex = selection.CursorElement.GetCursorParagraph(Math.Max(range.Anchor, range.Cursor)).Index;

						int fromParagraphStart = selection.CursorElement.GetStartOfParagraphCursor(fromParagraphIndex);
						int toParagraphEnd = selection.CursorElement.GetEndOfParagraphCursor(toParagraphIndex);

						// Example: text of length 100 whose paragraph 1 spans 40 to 100, with
						// anchor 55 and cursor 45. The minimum 45 is not the paragraph start 40,
						// so the range widens to 40..100. On the next call 40..100 matches, but 40
						// is not 0, so 0..100 is chosen. On the call after that 0..100 equals the
						// length and the element itself is selected.
						if(fromParagraphStart == Math.Min(range.Anchor, range.Cursor) 
							&& toParagraphEnd == Math.Max(range.Anchor, range.Cursor))
						{
							if(Math.Min(range.Anchor, range.Cursor) == 0 
								&& selection.CursorElement.Length == Math.Max(range.Anchor, range.Cursor))
							{
								this.Selection = ElementSelection.CreateSelection(selection.CursorPage,
									null,
									new DrawElement[] {selection.CursorElement} );
							}
							else
							{
								this.Selection = ElementSelection.CreateSelection(
									selection.CursorPage, selection.CursorElement, 0, selection.CursorElement.Length);
							}
						}
						else
						{
							this.Selection = ElementSelection.CreateSelection(
								selection.CursorPage, selection.CursorElement,fromParagraphStart,toParagraphEnd);		
						}

					}
					else
					{
						this.Selection = ElementSelection.CreateSelection(
							selection.CursorPage, null, new DrawElement[] {selection.CursorElement});
					}
				}
				else
				{
					this.Selection = ElementSelection.CreateSelection(
						selection.CursorPage, null, new DrawElement[] {selection.CursorElement});
				}
			}
			else
			{
				//8/18/2005: Changed selection such that if there are no objects on the page, the whole page gets selected
				if(	selection.CursorPage.Ink.Strokes.Count > 0
					||
					selection.CursorPage.DrawElements.Count > 0)
				{
					// If the current selection's first page holds fewer strokes or elements than
					// the cursor page, everything on the page is selected. If the counts already
					// match, the selection widens to the page itself.
					if( !( this.Selection is ElementSelection) || ( this.Selection as ElementSelection)[0].GetStrokes().Count !=
						selection.CursorPage.Ink.Strokes.Count || 
						(this.Selection as ElementSelection)[0].Count != selection.CursorPage.DrawElements.Count)
					{
						// The ArrayList converts the page's element collection into the
						// DrawElement[] that CreateSelection takes.
						ArrayList gATL = new ArrayList();
						gATL.AddRange( selection.CursorPage.DrawElements.ToArray());
						this.Selection = ElementSelection.CreateSelection(selection.CursorPage, selection.CursorPage.Ink.Strokes, (DrawElement[])gATL.ToArray(typeof(DrawElement))); 
					}
					else
					{
					    this.Selection = CreateSelection(new Page[] {selection.CursorPage});
					}
				}
				else
				{
					this.Selection = CreateSelection(new Page[] {selection.CursorPage});
				}
			}

			// The pointer may now be over a different kind of selection, so its cursor is
			// recomputed at its current client position.
			Point p = PointToClient(Cursor.Position);
			UpdateCursor(p.X, p.Y);
		}

        /// <summary>
        /// An empty or null stroke collection falls back to a caret selection on the current cursor
        /// page.
        /// </summary>
        public override void SelectStrokes(Strokes strokes)
        {
            this.Selection = CreateSelection(this.Selection, strokes);
        }

		public virtual void SelectElements(Strokes strokes, DrawElement[] elements)
		{
            this.Selection = CreateSelection(this.Selection, strokes, elements);
		}

		/// <summary>
		/// Every text insertion ends here. Insertion and selection changes happen between
		/// BeginEditBatch and EndEditBatch, and the view then scrolls to the new selection.
		/// </summary>
		private void InsertText(TextRange range)
		{
			this.BeginEditBatch();

			// A page selection, or a caret on a page other than the viewed one, is replaced by a
			// caret on the viewed page, so text always lands on the visible page.
			if(this.Selection is PageSelection || this.Page != (this.Selection as ScribbleSelection).CursorPage)
			{
				this.Selection = CreateSelection(this.Page);
			}

			// Selected content is deleted first, so typed text replaces it.
			if(this.Selection.IsEmpty == false)
			{
				this.Selection = Delete(this.Selection, 1);
			}

			if(!(this.StylusMode is MouseMode))
			{
				this.StylusMode = new MouseMode();
            }

            // Column and level default to 0 when the caret is not inside a text element. Otherwise
            // they come from the paragraph holding the caret, and the range is rebased to them.
            int column = 0;
            int level = 0;
		    ScribbleSelection selection = (this.Selection as ScribbleSelection);
		    if( selection.CursorElement != null)
		    {
		        int paragraphIndex = selection.CursorElement.GetCursorParagraph( selection.Cursor).Index;
		        column = selection.CursorElement.GetParagraphColumn(paragraphIndex);
		        level  = selection.CursorElement.GetParagraphLevel(paragraphIndex);
		    }

		    range = TextElement.CreateRelativeRange(range, column, level);

			// fCurrentAttributes is saved and restored around the insert, so whatever the insert
			// or the new selection does to it is undone afterward.
			TextAttributes previousAttributes = fCurrentAttributes;

			EditElements edit = new EditElements(this);
			// Insert returns the selection after the inserted text, which becomes the caret
			// position.
			this.Selection = edit.Insert(this.Selection, range);
			PushEdit(edit);

			fCurrentAttributes = previousAttributes;

			this.EndEditBatch();
			this.EnsureSelectionVisible();
		}
		public void InsertText(string newText)
		{
			InsertText(TextElement.CreateTextRangeFromPlainText(newText, fCurrentAttributes, 0, 0));
		}

		/// <summary>
		/// A paragraph break is the raw '\r' character and a line break is '\f'. Both are inserted
		/// with the current attributes.
		/// </summary>
		public void InsertParagraphBreak()
		{
			InsertText(TextElement.CreateTextRangeFromRawText(new string('\r', 1), fCurrentAttributes, 0, 0));
		}
		public void InsertLineBreak()
		{
			InsertText(TextElement.CreateTextRangeFromRawText(new string('\f', 1), fCurrentAttributes, 0, 0));
		}
		/// <summary>
		/// Prepares the page and selection the same way InsertText does. It then inserts a '\r'
		/// paragraph break placed one column to the right at the same level, without
		/// CreateRelativeRange. Example: a caret in column 0 at level 2 yields a new paragraph in
		/// column 1 at level 2.
		/// </summary>
		public void InsertColumnBreak()
		{
			this.BeginEditBatch();

			if(this.Selection is PageSelection || this.Page != (this.Selection as ScribbleSelection).CursorPage)
			{
				this.Selection = CreateSelection(this.Page);
			}

			if(this.Selection.IsEmpty == false)
			{
				this.Selection = Delete(this.Selection, 1);
			}

			if(!(this.StylusMode is MouseMode))
			{
				this.StylusMode = new MouseMode();
            }

            int column = 0;
            int level = 0;
		    ScribbleSelection selection = (this.Selection as ScribbleSelection);
		    if( selection.CursorElement != null)
		    {
		        int paragraphIndex = selection.CursorElement.GetCursorParagraph( selection.Cursor).Index;
		        column = selection.CursorElement.GetParagraphColumn(paragraphIndex);
		        level  = selection.CursorElement.GetParagraphLevel(paragraphIndex);
		    }

			TextAttributes previousAttributes = fCurrentAttributes;

			EditElements edit = new EditElements(this);
			this.Selection = edit.Insert(this.Selection, 
				TextElement.CreateTextRangeFromRawText(new string('\r', 1), fCurrentAttributes, 
				column + 1, level));
			PushEdit(edit);

			fCurrentAttributes = previousAttributes;

			this.EndEditBatch();
			this.EnsureSelectionVisible();
		}


		internal CaretPlacement CaretPlacement
		{
			get { return fCaretPlacement; }
		}

		internal TextAttributes CurrentAttributes
		{
			get { return fCurrentAttributes; }
		}
		#endregion

		#region Internal methods

		/// <summary>
		/// The Internal* methods raise control events only when the page is the one being viewed.
		/// Page notifications and starting background analysis happen for any page.
		/// </summary>
		internal void InternalStrokesAdding(Page page)
		{
			if(page == this.Page)
			{
				OnStrokesAdding(new EventArgs());
            }
		}
		internal void InternalStrokesAdded(Page page, Strokes strokes)
		{
			// Background analysis starts only when fBackgroundAnalyze is on and the document is
			// not already analyzing, so repeated stroke changes don't restart it.
			if(fBackgroundAnalyze && !fDocument.AnalysisRunning)
			{
				fDocument.StartBackgroundAnalysis();
			}

			page.StrokesAdded(strokes);

			if(page == this.Page)
			{
                // Event arguments wrap the strokes in a StrokeSelection keyed by this control's
                // InkIds.
                StrokeSelection selection = StrokeSelection.CreateSelection(this.InkIds, strokes);
                OnStrokesAdded(new StrokeSelectionEventArgs(selection));
            }
		}
		internal void InternalStrokesDeleting(Page page, Strokes strokes)
		{
			if(fBackgroundAnalyze && !fDocument.AnalysisRunning)
			{
				fDocument.StartBackgroundAnalysis();
			}

			page.StrokesDeleting(strokes);

			if(page == this.Page)
			{
				StrokeSelection selection = StrokeSelection.CreateSelection(this.InkIds, strokes);
				OnStrokesDeleting(new StrokeSelectionEventArgs(selection));
            }
		}
		internal void InternalStrokesDeleted(Page page)
		{
			if(fBackgroundAnalyze && !fDocument.AnalysisRunning)
			{
				fDocument.StartBackgroundAnalysis();
			}

			if(page == this.Page)
			{
				OnStrokesDeleted(new EventArgs());
			}
		}
		internal void InternalStrokesMoving(Page page, Strokes strokes)
		{
			if(page == this.Page)
			{
                StrokeSelection selection = StrokeSelection.CreateSelection(this.InkIds, strokes);
                OnStrokesMoving(new StrokeSelectionEventArgs(selection));
            }
		}
		internal void InternalStrokesMoved(Page page, Strokes strokes)
		{
			// The page is told about moved strokes even when it is not on screen.
			page.StrokesMoved(strokes);

			if(page == this.Page)
			{
                StrokeSelection selection = StrokeSelection.CreateSelection(this.InkIds, strokes);
                OnStrokesMoved(new StrokeSelectionEventArgs(selection));
            }
		}

		/// <summary>
		/// The caret goes to the page's default position. If a text element lies there, the caret
		/// is snapped to the nearest character position at the current scale. Otherwise it is a
		/// free point caret.
		/// </summary>
		internal Selection CreateSelection(Page page)
		{
			Point at = DefaultCaretPosition(page);
			DrawElement element = page.DrawElementHitTest(at);

			if(element is TextElement)
			{
				Scale2d scale = this.GetScale();

				TextElement text = element as TextElement;
				int cursor = text.GetPointCursor(at, scale.X, scale.Y);
				return ScribbleSelection.CreateSelection(page, text, cursor);
			}

			return ScribbleSelection.CreateSelection(page, at);
		}

        internal Selection CreateSelection(Selection selection)
        {
            return CreateSelection((selection as ScribbleSelection).CursorPage);
        }

		internal Selection CreateSelection(Page page, int x, int y)
		{
			return ScribbleSelection.CreateSelection(page, new Point(x, y));
		}
		/// <summary>
		/// The viewed page becomes the cursor page if it is among the pages. Otherwise the first
		/// page is used, so the array must hold at least one page.
		/// </summary>
		internal Selection CreateSelection(Page[] pages)
		{
			Page cursorPage = pages[0];
			foreach(Page p in pages)
			{
				if(this.Page == p)
				{
					cursorPage = this.Page;
					break;
				}
			}

			return PageSelection.CreateSelection(cursorPage, pages);
		}

		internal Selection CreateSelection(Selection selection, Strokes strokes)
		{
			if(strokes != null && strokes.Count > 0)
			{
				return ElementSelection.CreateSelection(
					(selection as ScribbleSelection).CursorPage, strokes);
			}
			return CreateSelection(selection);
		}
        internal Selection CreateSelection(Selection selection, Strokes strokes, DrawElement element)
        {
            return CreateSelection(selection, strokes, new DrawElement[] { element });
        }
        internal Selection CreateSelection(Selection selection, Strokes strokes, DrawElement[] elements)
        {
            // The elements array is read even when strokes are present, so it must not be null.
            // When both the strokes and the elements are empty, a caret on the same cursor page is
            // returned.
            if ((strokes != null && strokes.Count > 0) || elements.Length > 0)
            {
                return ElementSelection.CreateSelection(
                    (selection as ScribbleSelection).CursorPage, strokes, elements);
            }
            return CreateSelection(selection);
        }

        internal Selection CreateSelection(Selection selection, ElementSelectionPage[] pages)
        {
            return ElementSelection.CreateSelection(
                (selection as ScribbleSelection).CursorPage, pages);
        }

		/// <summary>
		/// This is basically just a wrapper for Invalidate() except it checks first to
		/// make sure that the invalidated page is the one the user's viewing.
		/// </summary>
		protected void Invalidate(Page page, Rectangle rectangle)
		{
			// Only the viewed page's overlay is invalidated. Rectangles on other pages are
			// ignored.
			if(page == this.Page)
			{
				Overlay.Invalidate(rectangle);
			}
		}
		internal void InternalInvalidate(Page page, Rectangle rectangle)
		{
			Invalidate(page, rectangle);
		}

		/// <summary>
		/// Before base.OnChanged raises the change, bubbles are cleared and highlighting is
		/// recomputed from scratch. The find box's area is redrawn once and then emptied, so a
		/// stale find highlight disappears.
		/// </summary>
		protected override void OnChanged(EventArgs e)
		{
			ClearBubbles();

			if(fHighlightObjects != null)
			{
				fHighlightObjects = null;
			}
			UpdateHighlighting();

			if(fFindCursor != null)
			{
				if(!fFindCursor.Box.IsEmpty)
				{
					Invalidate(this.Page, fFindCursor.Box);
					fFindCursor.Box = Rectangle.Empty;
				}
			}

			base.OnChanged(e);
		}

		#endregion
		#region Stylus and mouse events

		/// <summary>
		/// The new stroke is recorded as an edit that also yields the updated selection. It is then
		/// wrapped in a one-stroke collection so InternalStrokesAdded can notify the page and
		/// listeners.
		/// </summary>
		public override void OnOverlayStrokeAdded(Stroke stroke)
		{
			EditElements edit = new EditElements(this);
			this.Selection = edit.StrokeInserted(this.Selection, stroke);
			PushEdit(edit);

			Strokes strokes = this.Page.Ink.CreateStrokes();
			strokes.Add(stroke);
			InternalStrokesAdded(this.Page, strokes);
		}
		protected override void OnOverlayStrokeDeleting(Stroke stroke)
		{
			// Strokes inside a group are removed through DeleteGroupStrokes. That path neither
			// reassigns the selection nor raises InternalStrokesDeleting.
			GroupElement group = GetContainingGroup(this.Page.DrawElements, stroke);
			if(group != null)
			{
				DeleteGroupStrokes edit = new DeleteGroupStrokes(this);
				edit.StrokeDeleting(this.Selection, group, stroke);
				PushEdit(edit);
			}
			else
			{
				EditElements edit = new EditElements(this);
				this.Selection = edit.StrokeDeleting(this.Selection, stroke);
				PushEdit(edit);

				Strokes strokes = this.Page.Ink.CreateStrokes();
				strokes.Add(stroke);
				InternalStrokesDeleting(this.Page, strokes);
			}
		}
		/// <summary>
		/// For a grouped stroke the edit is kept in fDeleteGroupStrokesEdit and finished in
		/// OnOverlayStrokeSplit. For a loose stroke the deletion is pushed now, and the deleting
		/// and adding notifications fire so that the pieces arrive later as added strokes.
		/// </summary>
		protected override void OnOverlayStrokeSplitting(Stroke stroke)
		{
			GroupElement group = GetContainingGroup(this.Page.DrawElements, stroke);
			if(group != null)
			{
				fDeleteGroupStrokesEdit = new DeleteGroupStrokes(this);
				fDeleteGroupStrokesEdit.StrokeSplitting(this.Selection, group, stroke);
			}
			else
			{
				EditElements edit = new EditElements(this);
				edit.StrokeDeleting(this.Selection, stroke);
				PushEdit(edit);

				Strokes strokes = this.Page.Ink.CreateStrokes();
				strokes.Add(stroke);
				InternalStrokesDeleting(this.Page, strokes);
				InternalStrokesAdding(this.Page);
			}
		}
		protected override void OnOverlayStrokeSplit(Strokes strokes)
		{
			// A pending group edit receives the pieces and is pushed as one edit. Otherwise
			// Deleted is raised, each piece is inserted as its own edit inside one batch, and a
			// single Added notification covers all pieces.
			if(fDeleteGroupStrokesEdit != null)
			{
				fDeleteGroupStrokesEdit.StrokeSplit(strokes);
				PushEdit(fDeleteGroupStrokesEdit);
			}
			else
			{
				InternalStrokesDeleted(this.Page);
				if(strokes.Count > 0)
				{
					BeginEditBatch();
					foreach(Stroke stroke in strokes)
					{
						EditElements edit = new EditElements(this);
						edit.StrokeInserted(this.Selection, stroke);
						PushEdit(edit);
					}
					InternalStrokesAdded(this.Page, strokes);
					EndEditBatch();
				}
			}
			// Cleared after every split, so a later split of a loose stroke does not reuse a group
			// edit.
			fDeleteGroupStrokesEdit = null;
		}


		protected override void OnOverlayErasing()
		{
			// Background analysis is suspended for the whole erase and resumed in OnOverlayErased
			// after the base handler runs. The two calls must stay paired.
			fDocument.SuspendBackgroundAnalysis();

			base.OnOverlayErasing();
		}
		protected override void OnOverlayErased(Rectangle[] rectangles)
		{
			base.OnOverlayErased(rectangles);

			fDocument.ResumeBackgroundAnalysis();
		}
		
		/// <summary>
		/// Page selections cannot be dragged, so the drag is cancelled. Otherwise the drag flags
		/// are set and the pointer position is recorded in ink space. Selections made only of text
		/// ranges skip snapping. Snap offsets are computed only with SnapToLine on and Shift not
		/// held, or during a keyboard move.
		/// </summary>
		protected override void OnSelectionDragging(System.ComponentModel.CancelEventArgs e)
		{
			base.OnSelectionDragging(e);

			if(this.Selection is PageSelection)
			{
				e.Cancel = true;
				return;
			}

			fDragging = true;
			fMoving = true;

			fTrackingPoint = PixelToInkSpace(PointToClient(Cursor.Position));
			ElementSelection elementSelection = this.Selection as ElementSelection;
			if(elementSelection != null)
			{
				if(elementSelection.IsAllTextRanges)
				{
					return;
				}
				else if(SnapToLine)
				{
					if((Control.ModifierKeys & Keys.Shift) == 0
						|| Overlay.CurrentMode is KeyboardMoveMode)
					{
						Rectangle selectionRectangle = this.GetSnapRectangle(elementSelection);
						SnapInfo snapInfo = Snap(this.Selection,
							selectionRectangle,
							SnapLocations.None,
							SnapLocations.Left | SnapLocations.Bottom);
						if(snapInfo.HorizontalType != SnapType.Default
							&& snapInfo.HorizontalType != SnapType.Auto)
						{
							// When the snap target is more than half a cell away, the offset grows
							// by whole cells. Example: difference 30, width 50: 30 >= 25 and 30 /
							// 50 is 0, so 50 is added, giving 80. For difference -30, integer
							// division gives 0, so the result is 20.
							int difference = this.SelectionBoundingBox.Left - snapInfo.SourceRectangle.Left;
							int size = snapInfo.TargetHorizontalRectangle.Width;
							if(size > 0 && Math.Abs(difference) >= size / 2)
							{
								difference += (difference / size + 1) * size;
							}
							fSnapOffset.X = difference;
						}
						else
						{
							// With no real snap target, the offset is the gap between the bounding
							// box and the snap rectangle.
							fSnapOffset.X = this.SelectionBoundingBox.Left - selectionRectangle.Left;
						}

						if(snapInfo.VerticalType != SnapType.Default
							&& snapInfo.VerticalType != SnapType.Auto)
						{
							int difference = this.SelectionBoundingBox.Bottom - snapInfo.SourceRectangle.Bottom;
							int size = snapInfo.TargetVerticalRectangle.Height;
							if(size > 0 && Math.Abs(difference) >= size / 2)
							{
								difference += (difference / size + 1) * size;
							}
							fSnapOffset.Y = difference;
						}
						else
						{
							fSnapOffset.Y = this.SelectionBoundingBox.Bottom - selectionRectangle.Bottom;
						}
					}
				}
			}
		}
		/// <summary>
		/// Points are reset to (-1, -1), the marker OnDragOver treats as having no tracking point
		/// yet.
		/// </summary>
		protected override void OnSelectionDragged(EventArgs e)
		{
			base.OnSelectionDragged(e);

			fDragging = false;

			fSnapOffset = new Point(-1, -1);
			fTrackingPoint = new Point(-1, -1);
		}
		/// <summary>
		/// If a move effect is reported while this control is not dragging, the arrow cursor
		/// replaces the default drag cursors. Text-range moves keep the default cursors.
		/// </summary>
		protected override void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
		{
			if(gfbevent.Effect == DragDropEffects.Move && !fDragging)
			{
				gfbevent.UseDefaultCursors = false;
				this.Cursor = Cursors.Arrow;
			}
			else if(gfbevent.Effect == DragDropEffects.Move && fDragging 
				&& this.Selection is ElementSelection && (this.Selection as ElementSelection).IsAllTextRanges)
			{
				gfbevent.UseDefaultCursors = true;
			}
			else
			{
				base.OnGiveFeedback(gfbevent);
			}
		}

		/// <summary>
		/// fDragPoint keeps the latest screen position. The timer is started only if it is not
		/// already running, so repeated enters don't restart it.
		/// </summary>
		protected override void OnDragEnter(DragEventArgs drgevent)
		{
			fDragPoint = new Point(drgevent.X, drgevent.Y);

			if(!fDragTimer.Enabled)
			{
				fDragTimer.Start();
			}

			base.OnDragEnter(drgevent);
		}
		protected override void OnDragOver(DragEventArgs drgevent)
		{
			fDragPoint = new Point(drgevent.X, drgevent.Y);

			//timer handles auto-scroll
			base.OnDragOver(drgevent);
			bool bInserting = false;

		    Point point = new Point(drgevent.X, drgevent.Y);
            point = this.PointToClient(point);
            point = Overlay.PixelToInkSpace(point);   //returns Pixel to Ink space

            // The (-1, -1) marker means the first drag-over of this drag, which seeds the tracking
            // point.
            if (this.fTrackingPoint == new Point(-1, -1))
            {
	            this.fTrackingPoint = point;
            }

			// This control's own text format is always accepted. Foreign text formats are accepted
			// only when the drag did not start in this control.
			if(drgevent.Data.GetDataPresent(TextData.ClipboardFormat.Name)
				|| 
				(!fDragging 
				&& (drgevent.Data.GetDataPresent(DataFormats.UnicodeText)
				|| drgevent.Data.GetDataPresent(DataFormats.StringFormat)
				|| drgevent.Data.GetDataPresent(DataFormats.Html)
				|| drgevent.Data.GetDataPresent(DataFormats.Rtf))))
			{
				// Dropping a text drag onto its own selected text is refused: any tracking
				// rectangle is removed and the effect becomes None.
				if(OverTextSelection(point.X, point.Y) && fDragging)
				{
					Rectangle box = TrackingRectangle;
					if(!box.IsEmpty)
					{
						StopDrawingTrackingRectangle();
						TrackingRectangle = Rectangle.Empty;
					}

					drgevent.Effect = DragDropEffects.None;
					return;
				}

				// Over a text element the insertion caret comes from the character under the
				// point. Elsewhere the caret is snapped on the page and sized with the default
				// font's metrics.
				DrawElement element = this.Page.DrawElementHitTest(point);
				CaretPlacement caret;
				if(element is TextElement)
				{
					TextElement text = element as TextElement;
					Scale2d scale = this.GetScale();
					int cursor = text.GetPointCursor(point, scale.X, scale.Y);
					caret = text.GetCursorCaret(cursor, scale.X, scale.Y);
				}
				else
				{
					Scale2d scale = this.GetScale();
					// Font metrics are read on a screen device context. The previous font is
					// selected back in and the created font is deleted before the context is
					// released.
					using(Graphics g = Graphics.FromHwnd(IntPtr.Zero))
					{
						IntPtr temp = g.GetHdc();
						IntPtr hFont = Garviria.Common.Win32.SelectObject(temp, TextElement.CreateFont(temp, fNowhereAttributes.Font, scale.X, scale.Y));

						Garviria.Common.Win32.TEXTMETRIC tm = new Garviria.Common.Win32.TEXTMETRIC();
						Garviria.Common.Win32.GetTextMetrics(temp, ref tm);

						Garviria.Common.Win32.DeleteObject(Garviria.Common.Win32.SelectObject(temp, hFont));
						g.ReleaseHdc(temp);

						Size cursorSizePixels = PixelToInkSpace(Cursor.Current.Size);
						// The caret point is moved down by a quarter of the cursor height,
						// converted to ink space.
						caret = SnapCaret(this.Page, point.X, point.Y + (int)(cursorSizePixels.Height * .25));
						// Pixel metrics are scaled to 2540 units per inch. Example: an ascent of
						// 16 at 96 DPI gives 16 * 2540 / 96 = 423.
						caret.Ascent = (int)(tm.tmAscent * 2540 / g.DpiY);
						caret.Descent = (int)(tm.tmDescent * 2540 / g.DpiY);
					}
				}
				// The marker is a thin bar at the caret X that runs from the ascent above the
				// baseline Y to the descent below it.
				Rectangle rect = new Rectangle();
				rect.X = caret.X;
				rect.Y = caret.Y - caret.Ascent;
				rect.Width = new PixelMapX(CreateGraphics()).P2H(3);
				rect.Height = caret.Ascent + caret.Descent;
				TrackingRectangle = rect;
				StartDrawingTrackingRectangle();
			}
			else if(fDragging && this.Selection is ElementSelection && (this.Selection as ElementSelection).IsAllText 
				&& HitTestAppend(point) != null && !bInserting)
			{
				TextElement elementFull = HitTestAppend(point);
				ElementSelection elementSelection = this.Selection as ElementSelection;
				ArrayList gATLel = new ArrayList();
				foreach(ElementSelectionPage pageSelection in elementSelection)
				{
					foreach(ElementSelectionElement elSelEl in pageSelection)
					{
						TextElement textElement = (elSelEl.Element as TextElement);
						if(textElement != null)
						{							
							gATLel.Add(textElement);
						}
					}
				}

				gATLel.Sort();

				if(!gATLel.Contains(elementFull))
				{
					CaretPlacement caret;
					// Inside the target's bounds the caret goes to the character under the point.
					// Outside them it is snapped at the element's left edge, at the pointer's
					// height.
					if(elementFull != null && elementFull.BoundingBox.Contains(point))
					{
						TextElement text = elementFull;
						Scale2d scale = this.GetScale();
						int cursor = text.GetPointCursor(point, scale.X, scale.Y);
						caret = text.GetCursorCaret(cursor, scale.X, scale.Y);
					}
					else
					{
						Scale2d scale = this.GetScale();
						using(Graphics g = Graphics.FromHwnd(IntPtr.Zero))
						{
							IntPtr temp = g.GetHdc();
							IntPtr hFont = Garviria.Common.Win32.SelectObject(temp, TextElement.CreateFont(temp, fNowhereAttributes.Font, scale.X, scale.Y));

							Garviria.Common.Win32.TEXTMETRIC tm = new Garviria.Common.Win32.TEXTMETRIC();
							Garviria.Common.Win32.GetTextMetrics(temp, ref tm);

							Garviria.Common.Win32.DeleteObject(Garviria.Common.Win32.SelectObject(temp, hFont));
							g.ReleaseHdc(temp);

							Size cursorSizePixels = PixelToInkSpace(Cursor.Current.Size);
							caret = SnapCaret(this.Page, elementFull.BoundingBox.X, point.Y);
							caret.Ascent = (int)(tm.tmAscent * 2540 / g.DpiY);
							caret.Descent = (int)(tm.tmDescent * 2540 / g.DpiY);
						}
					}

					Rectangle rect = new Rectangle();
					rect.X = caret.X;
					rect.Y = caret.Y - caret.Ascent;
					rect.Width = new PixelMapX(CreateGraphics()).P2H(3);
					rect.Height = caret.Ascent + caret.Descent;
					TrackingRectangle = rect;
					StartDrawingTrackingRectangle();
					bInserting = true; 
				}

			}
			else if(!bInserting && drgevent.Data.GetDataPresent(ElementData.MetaDataFormat.Name))
			{
				fDragMetaData = 
					ElementData.MetaData.FromString((string)drgevent.Data.GetData(ElementData.MetaDataFormat.Name));
				fTrackingPoint = fDragMetaData.OriginalPoint;
				Rectangle rectTemp = fDragMetaData.BoundingBox;
				rectTemp.Offset(point.X - fDragMetaData.OriginalPoint.X, 
					point.Y - fDragMetaData.OriginalPoint.Y);

				if(this.SnapToLine && !fDragMetaData.BoundingBox.IsEmpty && 
					(Control.ModifierKeys & Keys.Shift) == 0)
				{
					// Line spacings of zero or less fall back to DEFAULT_SNAP. They serve only as
					// the movement thresholds below.
					int snap = fPage.Stationery.HorizontalLineSpaceBetween;
					if(snap <= 0)
					{
						snap = DEFAULT_SNAP;
					}
					int snapVertical = fPage.Stationery.VerticalLineSpaceBetween;
					if(snapVertical <= 0)
					{
						snapVertical = DEFAULT_SNAP;
					}

					SnapInfo snapInfo = Snap(this.Selection,
						rectTemp,
						SnapLocations.All,
						SnapLocations.Left | SnapLocations.Bottom);
					rectTemp = snapInfo.SourceRectangle;
					rectTemp.Offset(fSnapOffset.X, fSnapOffset.Y);
					// The snapped rectangle replaces the tracking rectangle only after the pointer
					// moves more than half a spacing. Example: with a spacing of 600, a move of
					// 300 or less leaves it unchanged.
					if(Math.Abs(point.X - fTrackingPoint.X) > snapVertical / 2
						|| Math.Abs(point.Y - fTrackingPoint.Y) > snap / 2)
					{
						TrackingRectangle = rectTemp;
					}
				}
				else
				{
					TrackingRectangle = rectTemp;
				}

				// Drawing starts here only for drags that did not begin in this control.
				if(!fDragging)
				{
					StartDrawingTrackingRectangle();
				}
			}
			else if(fDragging && this.Selection is BinderSelection)
			{
				drgevent.Effect = DragDropEffects.Copy;
			}
		}

		/// <summary>
		/// The timer is stopped so it does not keep running after the drag leaves.
		/// </summary>
		protected override void OnDragLeave(EventArgs e)
		{
			if(fDragTimer.Enabled)
			{
				fDragTimer.Stop();
			}
			base.OnDragLeave(e);
		}
		#endregion
	}
}
