/*
 * Supplies the Scribble control's document and page change events, its native scroll bars,
 * document replacement, ink hit testing, text and ink search, and rectangle snapping. CreateParams
 * gives the window scroll bars. WndProc sends their messages to OnHScroll and OnVScroll, which
 * clamp a new position and pass it to SetScrollPosition to shift the overlay view and move the
 * thumbs. UpdateScrollSize sets fScrollMax, the range those clamps use, so it must run before
 * scrolling when the page or client size changes. FindCursorsMatchingWords collects every match on
 * a page, and FindNext picks the match that follows a given cursor.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.Ink;
using Garviria.Common;
using static Garviria.Common.Win32;

namespace Garviria.Ink.Scribble
{
	public partial class Scribble : Doodle
	{
		#region DocumentChanging event
		/// <summary>
		/// The accessors store handlers in a backing delegate field; SetDocument raises this event
		/// before it touches the old document.
		/// </summary>
		public event EventHandler DocumentChanging
		{
			add { this.fDocumentChanging += value; }
			remove { this.fDocumentChanging -= value; }
		} // end DocumentChanging event
		/// <summary>
		/// Handlers run synchronously with this control as sender; the null check skips raising
		/// when no handler is attached.
		/// </summary>
		protected virtual void OnDocumentChanging(EventArgs e)
		{
			if (this.fDocumentChanging != null)
			{
				this.fDocumentChanging (this, e);
			} // end if
		} // end DocumentChanging method
		#endregion

		#region DocumentChanged event
		/// <summary>
		/// SetDocument raises this after the new page, selection, caret and scroll state are in
		/// place.
		/// </summary>
		public event EventHandler DocumentChanged
		{
			add { this.fDocumentChanged += value; }
			remove { this.fDocumentChanged -= value; }
		} // end DocumentChanged event
		protected virtual void OnDocumentChanged(EventArgs e)
		{
			if (this.fDocumentChanged != null)
			{
				this.fDocumentChanged (this, e);
			} // end if
		} // end DocumentChanged method
		#endregion

		#region PageChanging event
		/// <summary>
		/// SetDocument raises PageChanging first, even before DocumentChanging.
		/// </summary>
		public event EventHandler PageChanging
		{
			add { this.fPageChanging += value; }
			remove { this.fPageChanging -= value; }
		} // end PageChanging event
		protected virtual void OnPageChanging(EventArgs e)
		{
			if (this.fPageChanging != null)
			{
				this.fPageChanging (this, e);
			} // end if
		} // end PageChanging method
		#endregion

		#region PageChanged event
		/// <summary>
		/// SetDocument raises PageChanged just after DocumentChanged and before the general Changed
		/// event.
		/// </summary>
		public event EventHandler PageChanged
		{
			add { this.fPageChanged += value; }
			remove { this.fPageChanged -= value; }
		} // end PageChanged event
		protected virtual void OnPageChanged(EventArgs e)
		{
			if (this.fPageChanged != null)
			{
				this.fPageChanged (this, e);
			} // end if
		} // end PageChanged method
		#endregion

		#region LaunchingHyperlink event
		/// <summary>
		/// Handlers receive HyperlinkCancelEventArgs, so whoever raises this can read a handler's
		/// answer back from the args.
		/// </summary>
		public event HyperlinkCancelEventHandler LaunchingHyperlink
		{
			add { this.fLaunchingHyperlink += value; }
			remove { this.fLaunchingHyperlink -= value; }
		} // end LaunchingHyperlink event
		/// <summary>
		/// Handlers run synchronously, so a caller can inspect e as soon as this returns.
		/// </summary>
		protected virtual void OnLaunchingHyperlink(HyperlinkCancelEventArgs e)
		{
			if (this.fLaunchingHyperlink != null)
			{
				this.fLaunchingHyperlink (this, e);
			} // end if
		} // end LaunchingHyperlink method
		#endregion

		/// <summary>
		/// No clamping happens here; callers pass positions already limited to the scroll range.
		/// The view, the repaint and both scroll thumbs are updated together.
		/// </summary>
		private void SetScrollPosition(int horzPos, int vertPos)
		{
			this.fHScrollPos = horzPos;
			this.fVScrollPos = vertPos;

			Matrix m = this.Overlay.ViewTransform;
			// Appending a translation by the negated offset cancels the old scroll translation and
			// keeps the transform's scale.
			m.Translate( -m.OffsetX, -m.OffsetY, MatrixOrder.Append );
			// Prepending applies the scroll in ink units before scaling. With a scale of 0.5, a
			// scroll of 1000 moves the view 500 output units.
			m.Translate( -this.fHScrollPos, -this.fVScrollPos, MatrixOrder.Prepend );
			this.Overlay.ViewTransform = m;
			Invalidate();

			// The scroll bars show the new position.
			SCROLLINFO info = new SCROLLINFO();
			// Win32 rejects SCROLLINFO unless cbSize holds the struct size. SIF_POS changes only
			// the thumb positions, and the final 1 redraws the bars.
			info.cbSize = (uint)Marshal.SizeOf(info);
			info.fMask = ScrollInfoMask.SIF_POS;
			info.nPos = this.fHScrollPos;
			Win32.SetScrollInfo (this.Handle, ScrollBarStyles.SB_HORZ, ref info, 1);
			info.nPos = this.fVScrollPos;
			Win32.SetScrollInfo (this.Handle, ScrollBarStyles.SB_VERT, ref info, 1);
		}
		/// <summary>
		/// Adding WS_HSCROLL and WS_VSCROLL gives the window native scroll bars, which WndProc,
		/// OnHScroll and OnVScroll drive. The attributes require unmanaged-code permission from
		/// callers and subclasses.
		/// </summary>
		protected override CreateParams CreateParams
		{
			[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode = true)]
			[SecurityPermission(SecurityAction.InheritanceDemand, UnmanagedCode = true)]
			get
			{
				CreateParams cp = base.CreateParams;
				cp.Style |= WindowStyles.WS_HSCROLL;
				cp.Style |= WindowStyles.WS_VSCROLL;
				return cp;
			}
		} // end CreateParams accessor

		/// <summary>
		/// Scroll messages of the window's own bars (lParam zero) go to OnHScroll and OnVScroll
		/// with their request code; every other message goes to the base class.
		/// </summary>
		protected override void WndProc(ref Message m)
		{
			switch (m.Msg)
			{
				// A zero lParam marks the window's own scroll bar rather than a separate scroll
				// bar control.
				case WM_HSCROLL when m.LParam == IntPtr.Zero:
					// The low word of WParam is the request code. The 16-bit thumb position in the
					// high word is dropped, and OnHScroll reads the full track position from
					// GetScrollInfo instead.
					this.OnHScroll ((int)(m.WParam.ToInt64() & 0xFFFF));
					break;
				case WM_VSCROLL when m.LParam == IntPtr.Zero:
					this.OnVScroll ((int)(m.WParam.ToInt64() & 0xFFFF));
					break;
				default:
					base.WndProc (ref m);
					break;
			} // end switch
		} // end WndProc method

		/// <summary>
		/// Line and page moves are clamped to 0 through fScrollMax.Width minus fLargeChange.Width.
		/// With a max of 5000, a page of 1000 and a position of 3950, a page right gives min(4950,
		/// 4000) = 4000.
		/// </summary>
		private void OnHScroll(int code)
		{
			SCROLLINFO info = new SCROLLINFO();
			info.cbSize = (uint)Marshal.SizeOf(info);
			info.fMask = ScrollInfoMask.SIF_PAGE | ScrollInfoMask.SIF_RANGE | ScrollInfoMask.SIF_POS | ScrollInfoMask.SIF_TRACKPOS;
			// Only nTrackPos from this query is used, and only for thumb dragging.
			Win32.GetScrollInfo (this.Handle, ScrollBarStyles.SB_HORZ, ref info);

			int pos = this.fHScrollPos;
			switch (code)
			{
				case WM.SB_LINERIGHT:
					pos = Math.Min (this.fHScrollPos+this.fSmallChange.Width, this.fScrollMax.Width-this.fLargeChange.Width);
					break;
				case WM.SB_LINELEFT:
					pos = Math.Max (this.fHScrollPos-this.fSmallChange.Width, 0);
					break;
				case WM.SB_PAGERIGHT:
					pos = Math.Min (this.fHScrollPos+this.fLargeChange.Width, this.fScrollMax.Width-this.fLargeChange.Width);
					break;
				case WM.SB_PAGELEFT:
					pos = Math.Max (this.fHScrollPos-this.fLargeChange.Width, 0);
					break;
				case WM.SB_THUMBTRACK:
					// The dragged thumb position is used as given, without the clamp the line and
					// page moves get.
					pos = info.nTrackPos;
					break;
				// These codes leave the position unchanged; during a drag, THUMBTRACK has already
				// moved the view.
				case WM.SB_TOP:
				case WM.SB_BOTTOM:
				case WM.SB_ENDSCROLL:
				case WM.SB_THUMBPOSITION:
					// No-Op scroll bar event
					break;
			} // end switch

			// SetScrollPosition runs only on a real change, which avoids a repaint when a clamp
			// leaves the position where it was.
			if (pos != this.fHScrollPos)
			{
				this.SetScrollPosition (pos, this.fVScrollPos);
			} // end if
		} // end OnHScroll method

		/// <summary>
		/// Mirrors OnHScroll for the vertical axis, using the Height fields of fSmallChange,
		/// fLargeChange and fScrollMax.
		/// </summary>
		private void OnVScroll(int code)
		{
			SCROLLINFO info = new SCROLLINFO();
			info.cbSize = (uint)Marshal.SizeOf(info);
			info.fMask = ScrollInfoMask.SIF_PAGE | ScrollInfoMask.SIF_RANGE | ScrollInfoMask.SIF_POS | ScrollInfoMask.SIF_TRACKPOS;
			Win32.GetScrollInfo (this.Handle, ScrollBarStyles.SB_VERT, ref info);

			int pos = this.fVScrollPos;
			switch (code)
			{
				case WM.SB_LINEDOWN:
					// With a max height of 3000, a page of 800, a small change of 50 and a
					// position of 2180, a line down gives min(2230, 2200) = 2200.
					pos = Math.Min (this.fVScrollPos+this.fSmallChange.Height, this.fScrollMax.Height-this.fLargeChange.Height);
					break;
				case WM.SB_LINEUP:
					pos = Math.Max (this.fVScrollPos-this.fSmallChange.Height, 0);
					break;
				case WM.SB_PAGEDOWN:
					pos = Math.Min (this.fVScrollPos+this.fLargeChange.Height, this.fScrollMax.Height-this.fLargeChange.Height);
					break;
				case WM.SB_PAGEUP:
					pos = Math.Max (this.fVScrollPos-this.fLargeChange.Height, 0);
					break;
				case WM.SB_THUMBTRACK:
					pos = info.nTrackPos;
					break;
				case WM.SB_TOP:
				case WM.SB_BOTTOM:
				case WM.SB_ENDSCROLL:
				case WM.SB_THUMBPOSITION:
					// No-Op scroll bar event
					break;
			} // end switch

			if (pos != this.fVScrollPos)
			{
				this.SetScrollPosition (this.fHScrollPos, pos);
			} // end if
		} // end OnVScroll method

		/// <summary>
		/// Replaces the shown document, then resets page, undo history, selection, caret, fonts and
		/// scrolling to the new document's first page. The Changing events fire while the old
		/// document is still attached, and the Changed events fire after everything is rebuilt.
		/// </summary>
		private void SetDocument(Document document)
		{
			// Check if we are disposed
			if (this.IsDisposed)
			{
				return;
			} // end if

			// Invoke runs this same method synchronously on the UI thread and returns when it
			// finishes, so the rest of the method always runs on the control's thread.
			if (this.InvokeRequired)
			{
				this.Invoke( new SetDocumentDelegate(SetDocument), new object[] { document } );
				return;
			} // end if

			if (document == null)
			{
				throw new ArgumentNullException ();
			} // end if

			this.OnPageChanging(new EventArgs());
			this.OnDocumentChanging (new EventArgs());

			// Background analysis of the old document stops before the document is replaced.
			if (this.fBackgroundAnalyze && this.fDocument.AnalysisRunning)
			{
				this.fDocument.StopBackgroundAnalysis();
			} // end if

			// Detaching from the old document keeps its events from reaching this control.
			// Removing a new delegate works because delegates compare equal by target and method.
			this.fDocument.RecognitionChanged -= new PageEventHandler(this.Document_RecognitionChanged);
			this.fDocument.SizeChanged -= new PageEventHandler(this.Document_SizeChanged);
			this.fDocument.StationeryChanged -= new PageEventHandler(this.Document_StationeryChanged);

			this.fDocument = document;

			// An empty document gets one page that borrows the stationery of the current page,
			// which still belongs to the old document. Page index 0 is therefore always valid.
			if (this.fDocument.Pages.Count == 0)
			{
				this.fDocument.Pages.Add (new Page (this.fDocument, this.fPage.Stationery));
			} // end if
			this.fPageIndex = 0;
			this.fPage = this.fDocument.Pages[this.fPageIndex];

			// The base class takes the page's InkIds, and fLastPageSize records the size that
			// later size changes are compared with.
			base.InkIds = this.fPage.InkIds;
			this.fLastPageSize = this.fPage.Size;

			// Undo and redo history is cleared so earlier steps are not applied to the new
			// document.
			this.ClearUndoRedoBuffer ();

			// The new document's handlers attach only after fPage and the other state point at the
			// new page.
			this.fDocument.SizeChanged += new PageEventHandler(this.Document_SizeChanged);
			this.fDocument.RecognitionChanged += new PageEventHandler(this.Document_RecognitionChanged);
			this.fDocument.StationeryChanged += new PageEventHandler(this.Document_StationeryChanged);

			// The caret is snapped at the new selection's caret location. The line ascent and
			// descent found there become the nowhere attributes, which then become the current
			// typing attributes.
			base.Selection = this.CreateSelection(this.fPage);
			ScribbleSelection selection = base.Selection as ScribbleSelection;
			CaretPlacement cp = this.SnapCaret (this.Page, selection.CaretLocation.X, selection.CaretLocation.Y);
			this.fNowhereAttributes.LineSpacingAscent = cp.Ascent;
			this.fNowhereAttributes.LineSpacingDescent = cp.Descent;

			this.fCurrentAttributes = this.fNowhereAttributes;

			// fCaretGuide keeps the default caret location as the reference point for later caret
			// moves.
			this.SetCaretPlacement (this.DefaultCaretPosition (this.fPage));
			this.fCaretGuide = this.fCaretPlacement.Location;

			this.UpdateFontSwap();

			// The scroll range is recomputed for the new page before the position is reset to the
			// origin, so the bars match the new document.
			this.UpdateScrollSize();
			this.ScrollPosition = Point.Empty;

			this.Invalidate();

			// Dispatch the "DocumentChanged" event
			this.OnDocumentChanged (new EventArgs());
			// The general Changed event comes last, after the document and page events.
			this.OnPageChanged (new EventArgs());
			this.OnChanged (new EventArgs());
		} // end SetDocument method

		/// <summary>
		/// Each axis's scroll extent is the smaller of the document's minimum scroll size and the
		/// client anchor size. A bar appears only when that extent exceeds the client size and the
		/// direction is enabled in fScrollingDirections.
		/// </summary>
		private void UpdateScrollSize()
		{
			Size docSize = this.GetMinDocScrollSize();
			Size clientRect = this.GetInkSpaceClientAnchor();
			Size scrollSize = new Size(
				Math.Min(docSize.Width, clientRect.Width ),
				Math.Min (docSize.Height, clientRect.Height )
				);

			// The client size is converted to ink space so it can be compared with the extents,
			// which are in ink units.
			Size pixelClientSize = PixelToInkSpace(this.ClientSize);
			bool hscroll = (scrollSize.Width > pixelClientSize.Width);
			if ( (this.fScrollingDirections & Garviria.Ink.ScrollingDirections.Horizontal) == 0)
			{
				hscroll = false;
			} // end if

			bool vscroll = (scrollSize.Height > pixelClientSize.Height);
			if ((this.fScrollingDirections & Garviria.Ink.ScrollingDirections.Vertical) == 0)
			{
				vscroll = false;
			} // end if

			// A hidden axis gets a max equal to the page size, so the clamp max minus page is 0
			// and line or page moves on that axis stay at 0.
			this.fScrollMax.Width = hscroll ? scrollSize.Width : this.fLargeChange.Width;
			this.fScrollMax.Height = vscroll ? scrollSize.Height : this.fLargeChange.Height;
			this.fHScrollVisible = hscroll;
			this.fVScrollVisible = vscroll;

			Win32.ShowScrollBar(this.Handle, ScrollBarStyles.SB_HORZ, hscroll?1:0);
			Win32.ShowScrollBar(this.Handle, ScrollBarStyles.SB_VERT, vscroll?1:0);

			SCROLLINFO info = new SCROLLINFO();
			info.cbSize = (uint)Marshal.SizeOf(info);
			// The range runs from 0 to fScrollMax minus 1 inclusive, with nPage equal to
			// fLargeChange. Win32 then allows positions up to nMax minus nPage plus 1, which
			// equals the fScrollMax minus fLargeChange limit in OnHScroll. With a max of 5000 and
			// a page of 1000, the last position is 4000.
			info.fMask = ScrollInfoMask.SIF_RANGE | ScrollInfoMask.SIF_PAGE | ScrollInfoMask.SIF_POS | ScrollInfoMask.SIF_DISABLENOSCROLL | ScrollInfoMask.SIF_TRACKPOS;

			info.nMin = 0;
			info.nMax = this.fScrollMax.Width - 1;
			info.nPage = (uint)this.fLargeChange.Width;
			info.nPos = this.fHScrollPos;
			Win32.SetScrollInfo (this.Handle, ScrollBarStyles.SB_HORZ, ref info, 1);

			if (clientRect.Height <= 1000 * 24) // This would be ~2146122800 pixels when zoomed out fully, which is the limit for scrollbars, so this is hack to get around that and not enable it.
			{
				// When the check above fails, the vertical bar keeps whatever range and page it
				// had before.
				info.nMin = 0;
				info.nMax = this.fScrollMax.Height - 1;
				info.nPage = (uint)this.fLargeChange.Height;
				info.nPos = this.fVScrollPos;
				Win32.SetScrollInfo (this.Handle, ScrollBarStyles.SB_VERT, ref info, 1);
			}

			// When the client rectangle changes, reajust the target of the wrap
			this.fPage.WrapSize = scrollSize;

			//Refresh the caret or else we get a rendering mess:
			this.HideCaret();
			this.ShowCaret();
		} // end UpdateScrollSize

		/// <summary>
		/// Walks paragraphs and lines depth first in collection order and returns the first word
		/// element whose bounding box contains the point. Paragraph and line boxes are never
		/// returned themselves, elements that are not InkElement are skipped, and the result is
		/// null when nothing is hit.
		/// </summary>
		private InkElement HitTestWord(Point point, Elements units)
		{
			if ( units == null)
			{
				return null;
			} // end if

			foreach (Element e in units)
			{
				if (e is InkElement)
				{
					InkElement element = e as InkElement;

					if (element is InkParagraphElement)
					{
						InkElement sub = this.HitTestWord (point, (element as InkParagraphElement).Elements);

						if (sub == null)
						{
							// Continuing instead of returning lets later siblings still be tested
							// when a container holds no hit.
							continue;
						} // end if

						return sub;
					}
					else if (element is InkLineElement)
					{
						InkElement sub = this.HitTestWord (point, (element as InkLineElement).Elements);

						if (sub == null)
						{
							continue;
						} // end if

						return sub;
					}
					else if ( element is InkWordElement)
					{
						if (element.BoundingBox.Contains (point))
						{
							return element;
						} // end if
					} // end if
				} // end if
			} // end foreach e

			return null;
		} // end HitTestWord method

		/// <summary>
		/// Returns the first line element whose box contains the point and descends into
		/// paragraphs; a paragraph's own box is never tested, and nothing below line level is
		/// examined.
		/// </summary>
		private InkElement HitTestLine(Point point, Elements units)
		{
			if ( units == null)
			{
				return null;
			} // end if

			foreach (Element e in units)
			{
				if (e is InkParagraphElement)
				{
					InkElement sub = this.HitTestLine (point, (e as InkParagraphElement).Elements);

					if (sub == null)
					{
						continue;
					} // end if

					return sub;
				}
				else if (e is InkLineElement)
				{
					if (e.BoundingBox.Contains (point))
					{
						return e as InkLineElement;
					} // end if
				} // end if
			} // end foreach e

			return null;
		} // end HitTestLine method

		/// <summary>
		/// Gathers every match on the page in element order and walks forward, or backward with
		/// Reverse. It returns the match after the one equal to cursor, or the first one met when
		/// cursor or its element is null. With matches A, B and C and cursor on B, forward gives C
		/// and reverse gives A. Cursor on C going forward gives null, because there is no wrap
		/// around.
		/// </summary>
		private FindCursor FindNext(Page page, ArrayList elements, string words, FindCursor cursor, FindFlags options)
		{
			bool matchCase = (options & FindFlags.MatchCase) != 0;

			if ( (options & FindFlags.Reverse) != 0)
			{
				bool found = false;

				ArrayList list = new ArrayList ();
				this.FindCursorsMatchingWords (list, words, page, elements, matchCase);

				if (list.Count > 0)
				{
					for (int q = list.Count-1; q >= 0; q--)
					{
						FindCursor cur = (FindCursor)list[q];

						// Within the cursor's element, a match counts as the cursor's own when the
						// box, the text range or the stroke ids are equal. Once that match is
						// seen, the next entry in walk order is returned, whatever its element.
						if (!found && cursor != null && cursor.Element == cur.Element)
						{
							if (cur.Box == cursor.Box || ( (cursor.Element is TextElement) && (cursor.Range == cur.Range) ) || ( (cursor.Element is InkElement) && (cursor.StrokeIds == cur.StrokeIds) ) )
							{
								found = true;
							}
							else if (found)
							{
								return cur;
							} // end if
						}
						else if  (found || cursor == null || cursor.Element == null)
						{
							return cur;
						} // end if
					} // end for i
				} // end if
			}
			else
			{
				bool found = false;

				ArrayList list = new ArrayList ();
				this.FindCursorsMatchingWords (list, words, page, elements, matchCase);

				if (list.Count > 0)
				{
					for (int q = 0; q < list.Count; q++)
					{
						FindCursor cur = (FindCursor)list[q];

						// Matches before the cursor's own are skipped. If the cursor's match never
						// appears, the loop ends and null is returned.
						if (!found && cursor != null && cursor.Element == cur.Element)
						{
							if (cur.Box == cursor.Box || ( (cursor.Element is TextElement) && (cursor.Range == cur.Range) ) || ( (cursor.Element is InkElement) && (cursor.StrokeIds == cur.StrokeIds) ) )
							{
								found = true;
							}
							else if (found)
							{
								return cur;
							} // end if
						}
						else if (found || cursor == null || cursor.Element == null)
						{
							return cur;
						} // end if
					} // end for i
				} // end if
			} // end if

			return null;
		} // end FindNext method

		/// <summary>
		/// Recursively appends one FindCursor per match of words under units. Paragraph and group
		/// children are searched and their hits are re-pointed at the container. Lines match
		/// multi-word phrases across consecutive words. Ink words match on any recognition
		/// alternate. Text elements match word by word. A null or empty query adds nothing.
		/// </summary>
		private void FindCursorsMatchingWords(ArrayList cursorList, string words, Page page, ArrayList units, bool matchCase)
		{
			if (units == null || words == null || words.Length == 0)
			{
				return;
			} // end if

			foreach (Element u in units)
			{
				if ( (u is InkParagraphElement) || (u is GroupElement))
				{
					ArrayList list = new ArrayList ();

					ArrayList stroke = new ArrayList();

					// Children are copied and sorted by the elements' own comparison, so the hits
					// follow that order.
					stroke.AddRange(u.Elements.ToArray());
					stroke.Sort();
					this.FindCursorsMatchingWords (list, words, page, stroke, matchCase);
					foreach (FindCursor cursor in list)
					{
						// Re-pointing each hit at the container with an empty range lets FindNext
						// compare hits at the container level.
						cursor.Element = u;
						cursor.Range = new CursorRange (0, 0);
						cursorList.Add (cursor);
					} // end foreach cursor
				}
				else if (u is InkLineElement)
				{
					ArrayList list = new ArrayList ();
					ArrayList tmp = new ArrayList ();

					// The phrase is split on single spaces, and only the first part is tested
					// against each starting element.
					string[] parts = words.Split(' ');

					string word = parts[0];

					//Condense the search into any stroke sets that may match, by starting with "Phrase" as the initial word.
					for (int j = 0; j < u.Elements.Count; j++)
					{
						list.Clear ();
						tmp.Clear();

						tmp.Add (u.Elements[j]);
						// Each element is tested alone against the first word. On a hit, the
						// following parts must match elements j+1, j+2 and so on. For "red car" on
						// a line of [a, red, car], j = 1 hits "red", element 2 hits "car", and k
						// reaches 2.
						this.FindCursorsMatchingWords (list, word, page, tmp, matchCase);

						if (list.Count > 0)
						{
							ArrayList nextMatches = new ArrayList ();
							FindCursor cursor = (FindCursor)list[0];

							int k;
							for (k = 1; k < parts.Length && (j+k < u.Elements.Count); k++)
							{
								string self = parts[k];
								InkWordElement next = (InkWordElement)u.Elements[j+k];
								tmp.Clear ();
								tmp.Add (next);
								nextMatches.Clear ();

								this.FindCursorsMatchingWords (nextMatches, self, page, tmp, matchCase);

								if (nextMatches.Count == 0)
								{
									break;
								}
								else
								{
									FindCursor clone = (FindCursor)nextMatches[0];

									// Each following word's stroke ids and box are merged into the
									// first word's cursor, so one hit covers the whole phrase.
									cursor.StrokeIds.Add (clone.StrokeIds);
									cursor.Box = Rectangle.Union (cursor.Box, clone.Box);
								} // end if
							} // end for j

							// The phrase is recorded only if every part matched before the line
							// ran out of elements; a phrase that would run past the line's end is
							// dropped.
							if (k == parts.Length)
							{
								cursor.Element = u;
								cursor.Range = new CursorRange (0, 0);

								cursorList.Add (cursor);
							} // end if
						} // end if
					} // end for j
				}
				else if (u is InkWordElement)
				{
					InkWordElement word = u as InkWordElement;

					foreach (Alternate a in word.Alternates)
					{
						// Without MatchCase, both sides are lowercased with the current culture.
						// The break stops after the first matching alternate, so a word adds at
						// most one cursor.
						if ( !matchCase && a.Text.ToLower (CultureInfo.CurrentCulture) == words.ToLower (CultureInfo.CurrentCulture)
							|| matchCase && a.Text == words)
						{
							cursorList.Add ( new FindCursor (page, word, word.BoundingBox, word.GetStrokeIds ()));
							break;
						} // end if
					} // end foreach a
				}
				else if (u is TextElement)
				{
					TextElement te = u as TextElement;

					Scale2d scale = this.GetScale ();
					string text = te.GetRawText();
					int i = 0;
					string[] parts = words.Split(' ');
					string word = parts[0];

					// The text is walked one word range at a time. The ranges can include
					// surrounding whitespace, so each is trimmed before comparing, and i always
					// moves by the full range length.
					while (i < te.Length)
					{
						CursorRange range = te.GetCursorWord (i);
						string self;
						self = text.Substring (range.Cursor, range.Length).Trim ();

						if ( matchCase && self == word 
							|| !matchCase && self.ToLower (CultureInfo.CurrentCulture) == word.ToLower (CultureInfo.CurrentCulture))
						{
							int j = 1;
							int p;
							p = i + range.Length;

							CursorRange cr = new CursorRange (range.Cursor, range.Length);
							TextIndex index = te.GetCursorLine (i);
							int n = index.Index;

							Rectangle b = Rectangle.Empty;

							// The box runs from the caret at the word start to the caret at its
							// end, capped at the end of the line holding i, and its height is the
							// line's ascent plus descent. Begin X 100, Y 50, ascent 12, descent 4
							// and end X 160 give (100, 38, 60, 16).
							CaretPlacement begin = te.GetCursorCaret (cr.Cursor, scale.X, scale.Y);
							b.X = begin.X;

							CaretPlacement end = te.GetCursorCaret (Math.Min (cr.Cursor+cr.Length, te.GetEndOfLineCursor (n)), scale.X, scale.Y);
							b.Width = end.X - begin.X;
							b.Y = begin.Y - begin.Ascent;
							b.Height = begin.Ascent + begin.Descent;

							// Each following word that matches extends the range cr and grows the
							// box by union. The end of each added part is capped at the end of the
							// line holding the first word.
							for (j = 1; j < parts.Length && p < te.Length; j++)
							{
								CursorRange nextRange = te.GetCursorWord (p);
								string nextSelf = text.Substring (nextRange.Cursor, nextRange.Length).Trim ();
								string nextWord = parts[j];

								if ( matchCase && nextSelf != nextWord 
									|| !matchCase && nextSelf.ToLower (CultureInfo.CurrentCulture) != nextWord.ToLower (CultureInfo.CurrentCulture) )
								{
									break;
								} // end if

								cr.Length += nextRange.Length;
								p += nextRange.Length;

								int nextn = te.GetCursorLine (i).Index;

								Rectangle borders = Rectangle.Empty;

								CaretPlacement nextStart = te.GetCursorCaret (cr.Cursor, scale.X, scale.Y);
								borders.X = nextStart.X;

								borders.Width = te.GetCursorCaret (Math.Min (cr.Cursor+cr.Length, 
										te.GetEndOfLineCursor (nextn)), scale.X, scale.Y).X - nextStart.X;
								borders.Y = nextStart.Y - nextStart.Ascent;
								borders.Height = nextStart.Ascent + nextStart.Descent;

								b = Rectangle.Union (b, borders);
							} // end for j

							// j equals the part count only when every word matched; running out of
							// text earlier leaves j smaller and adds nothing.
							if (j == parts.Length)
							{
								cursorList.Add (new FindCursor (page, te, b, cr));
							} // end if
						} // end if

						i += range.Length;
					} // end while
				} // end if
			} // end for
		} // end FindCursorsMatchingWords method

		/// <summary>
		/// Line snapping wins on each axis. Element snapping fills an axis that line snapping left
		/// open, and any axis still open is rounded to the DEFAULT_SNAP grid. Left is tried before
		/// Right, and Top before Bottom. With both snap modes off, the source rectangle comes back
		/// unmoved.
		/// </summary>
		internal SnapInfo Snap(Selection selection, Rectangle sourceRectangle, SnapLocations allowedSourceLocationsWithElements, SnapLocations allowedSourceLocationsWithLines)
		{
			SnapInfo result = new SnapInfo();

			result.SourceRectangle = sourceRectangle;

			if (!this.SnapToLine && !this.SnapToElement)
			{
				return result;
			} // end if

			SnapInfo sigma1 = new SnapInfo();
			sigma1.SourceRectangle = sourceRectangle;
			if (allowedSourceLocationsWithElements != SnapLocations.None)
			{
				sigma1 = this.SnapToElements (selection, sourceRectangle, allowedSourceLocationsWithElements);
			} // end if

			SnapInfo sigma2 = new SnapInfo();
			sigma2.SourceRectangle = sourceRectangle;
			if (allowedSourceLocationsWithLines != SnapLocations.None)
			{
				sigma2 = this.SnapToLines (selection, sourceRectangle, allowedSourceLocationsWithLines);
			} // end if

			//Simply merge the best of 1 and 2 into result...
			result = sigma2;

			if ( (sigma2.SourceLocations & SnapLocations.Horizontal) == 0)
			{
				if ( (sigma1.SourceLocations & SnapLocations.Left) != 0 && ((allowedSourceLocationsWithElements & SnapLocations.Left) != 0))
				{
					result.TargetHorizontalElement = sigma1.TargetHorizontalElement;
					result.TargetHorizontalRectangle = sigma1.TargetHorizontalRectangle;
					result.HorizontalType = SnapType.Element;
					result.TargetLocations |= (sigma1.TargetLocations & SnapLocations.Horizontal);
					result.SourceLocations |= SnapLocations.Left;

					// The result is shifted by the same distance the element snap moved the source
					// rectangle's left edge.
					result.SourceRectangle.Offset (sigma1.SourceRectangle.X - sourceRectangle.Left, 0);
				}
				else if ( (sigma1.SourceLocations & SnapLocations.Right) != 0 && ((allowedSourceLocationsWithElements & SnapLocations.Right) != 0) )
				{
					result.TargetHorizontalElement = sigma1.TargetHorizontalElement;
					result.TargetHorizontalRectangle = sigma1.TargetHorizontalRectangle;
					result.HorizontalType = SnapType.Element;
					result.TargetLocations |= (sigma1.TargetLocations & SnapLocations.Horizontal);
					result.SourceLocations |= SnapLocations.Right;

					result.SourceRectangle.Offset (sigma1.SourceRectangle.Right - sourceRectangle.Right, 0);
				} // end if
			} // end if

			if ( (sigma2.SourceLocations & SnapLocations.Vertical) == 0)
			{
				if ( (sigma1.SourceLocations & SnapLocations.Top) != 0 && ((allowedSourceLocationsWithElements & SnapLocations.Top) != 0))
				{
					result.TargetVerticalElement = sigma1.TargetVerticalElement;
					result.TargetVerticalRectangle = sigma1.TargetVerticalRectangle;
					result.VerticalType = SnapType.Element;
					result.TargetLocations |= (sigma1.TargetLocations & SnapLocations.Vertical);
					result.SourceLocations |= SnapLocations.Top;

					result.SourceRectangle.Offset (0, sigma1.SourceRectangle.Y - sourceRectangle.Y);
				}
				else if ( (sigma1.SourceLocations & SnapLocations.Bottom) != 0 &&  ((allowedSourceLocationsWithElements & SnapLocations.Bottom) != 0) )
				{
					result.TargetVerticalElement = sigma1.TargetVerticalElement;
					result.TargetVerticalRectangle = sigma1.TargetVerticalRectangle;
					result.VerticalType = SnapType.Element;
					result.TargetLocations |= (sigma1.TargetLocations & SnapLocations.Vertical);
					result.SourceLocations |= SnapLocations.Bottom;

					result.SourceRectangle.Offset (0, sigma1.SourceRectangle.Bottom - sourceRectangle.Bottom);
				} // end if
			} // end if

			//Now for the default snapping of each rectangle:
			if ( (result.SourceLocations & SnapLocations.Horizontal) == 0 && (allowedSourceLocationsWithElements & SnapLocations.Left) != 0 )
			{
				// The left edge is rounded to the nearest grid multiple. If DEFAULT_SNAP were 10,
				// X 37 gives (37 + 5) / 10 * 10 = 40 and a shift of 3.
				int x = ( (sourceRectangle.X + DEFAULT_SNAP/2) / DEFAULT_SNAP) * DEFAULT_SNAP;
				int dx = x - sourceRectangle.X;

				result.HorizontalType = SnapType.Default;
				result.TargetLocations |= SnapLocations.Right;
				result.SourceLocations |= SnapLocations.Left;
				result.TargetHorizontalRectangle = Rectangle.FromLTRB(x, sourceRectangle.Top, x, sourceRectangle.Bottom);

				result.SourceRectangle.Offset (dx, 0);
			} // end if

			if ( (result.SourceLocations & SnapLocations.Vertical) == 0 && (allowedSourceLocationsWithElements & SnapLocations.Bottom) != 0)
			{
				// This step is gated on Bottom being allowed and flags Bottom, while the value
				// rounded is the rectangle's top Y. Math.Max keeps the snapped Y at 1 or more.
				int y = Math.Max (1,( (sourceRectangle.Y + DEFAULT_SNAP/2) / DEFAULT_SNAP) * DEFAULT_SNAP);
				int dy = y - sourceRectangle.Y;

				result.VerticalType = SnapType.Default;
				result.TargetLocations |= SnapLocations.Top;
				result.SourceLocations |= SnapLocations.Bottom;
				result.TargetVerticalRectangle = Rectangle.FromLTRB(sourceRectangle.Left, y, sourceRectangle.Right, y);

				result.SourceRectangle.Offset (0, dy);
			} // end if

			return result;
		} // end SnapTo method
	} // end Scribble class
} // end Garviria.Ink.Scribble namespace
