/*
 * Finishes a stylus or mouse gesture on the ink overlay and acts according to the overlay's
 * current mode. Depending on that mode it toggles a checkable flag, shifts content for inserted
 * space, resizes a table column, places a new shape, completes a drag selection, or click-selects.
 * Click selection keeps a record of the previous click (its time, element, paragraph and word). A
 * quick repeat click can then grow into a word, paragraph, line or element selection. Edits are
 * pushed as undoable units, and several of them are wrapped in BeginEditBatch/EndEditBatch. The
 * remaining handlers relay document events, enable context menu items and replace the Find dialog
 * as it closes.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Xml.XPath;
using System.Security.Cryptography;
using System.Text.RegularExpressions;
using System.ComponentModel;
using Microsoft.Win32;
using Microsoft.Ink;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;
using Garviria.Common;
using Garviria.Ink;
using Garviria.Ink.Dialogs;
using Garviria.Ink.EditOperations;

namespace Garviria.Ink.Scribble
{
public partial class Scribble : Doodle
{
	#region Context Menu

	/// <summary>
	/// Runs at the end of each gesture. The page-selection case and the flag-click case return
	/// early, which skips the shared state reset and selection repaint at the bottom. Every other
	/// mode branch falls through to that reset.
	/// </summary>
	protected override void OnOverlayStylusUp(StylusUpData e)
	{
		base.OnOverlayStylusUp(e);

		// The packet array ends with the last packet's properties, and its first two values are
		// read as X and Y. For example, with 3 properties per packet and 9 values, start is 6 and
		// the point is data[6], data[7].
		int start = e.GetData().Length - e.PacketPropertyCount;
		Point point = new Point(e.GetData()[start], e.GetData()[start + 1]);

		// Select page if selection is lassoed with stylus up
		if (this.Selection is PageSelection)
		{
			// A page selection survives only if fKeepPageSelectionAfterClick was set beforehand;
			// otherwise it is rebuilt from the page. The flag is cleared either way, so it covers
			// a single stylus-up.
			if (!fKeepPageSelectionAfterClick)
			{
				this.Selection = CreateSelection(fPage);
			}
			fKeepPageSelectionAfterClick = false;
			return;
		}
		else
		{
			// Handling flag
			if (Overlay.CurrentMode is MouseMode || Overlay.CurrentMode is LassoMode)
			{
				// fClickFlag is the flag rectangle recorded earlier. The flag acts only when the
				// release point maps to that same rectangle, so sliding off the flag before
				// release does nothing.
				if (!fClickFlag.IsEmpty)
				{
					Rectangle rect = GetFlagRectangle(point.X, point.Y);
					if (rect == fClickFlag)
					{
						// Iterate through the elements from latest to earliest
						// so that the top element's flag is called first
						for (int i = fPage.DrawElements.Count - 1; i >= 0; i--)
						{
							DrawElement element = fPage.DrawElements[i] as DrawElement;

							Flag flag = null;
							Selection flagSelection = null;
							// Text elements have one flag per paragraph, so a hit selects that
							// paragraph's cursor range. Other elements have a single flag, and the
							// whole element becomes the selection.
							if (element is TextElement)
							{
								TextElement textElement = element as TextElement;
								for (int paragraph = 0; paragraph < textElement.Paragraphs; paragraph++)
								{
									flag = textElement.HitTestParagraphFlag(paragraph, point);
									if (flag != null)
									{
										int cursor = textElement.GetStartOfParagraphCursor(paragraph);
										int cursorEnd = textElement.GetEndOfParagraphCursor(paragraph);
										flagSelection = ElementSelection.CreateSelection(fPage, textElement, cursor, cursorEnd);
										break;
									}
								}
							}
							else
							{
								flag = element.HitTestFlag(point);
								flagSelection = CreateSelection(base.Selection, null, new DrawElement[] {element});
							}

							if (flag != null)
							{
								if (flag.IsCheckable)
								{
									Selection previousSelection = base.Selection;

									// Change selection and check flag for edit unit
									BeginEditBatch();

									ChangeSelection csEdit = new ChangeSelection(this);
									// The value returned by Do is not assigned back to Selection
									// here; the edit is only pushed.
									csEdit.Do(previousSelection, flagSelection);
									PushEdit(csEdit);

									EditFlags flagEdit = new EditFlags(this);
									// Toggles the flag, so a checked flag becomes unchecked and an
									// unchecked one becomes checked.
									flagEdit.Check(flagSelection, flag, !flag.Checked);
									PushEdit(flagEdit);
								 
									EndEditBatch();
								}

								// Don't call lasso-selected action, if lasso is still being used
								// and the element is lasso-selected
								if (Overlay.CurrentMode is LassoMode)
								{
									// OnOverlayLassoed consumes this flag and skips exactly one
									// following call.
									fIgnoreLassoed = true;
								}
								break;
							}
						}
					}

					// Tracking state is reset whether or not any element's flag was hit, because
					// the return below bypasses the common reset.
					fTrackingPoint = new Point(-1, -1);
					fSnapOffset = new Point(-1, -1);
					fClickFlag = Rectangle.Empty;

					return;
				}
			}
			// Content below mode.StartY is shifted by EndY - StartY: down when the delta is
			// positive, up when it is negative. The selection change, the move and the caret
			// placement are batched together.
			if (Overlay.CurrentMode is InsertSpaceMode)
			{
				InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
				// Move space UP/DOWN

				BeginEditBatch();

				Rectangle moveRect = Rectangle.Empty;
				if ((Ink.Strokes != null && Ink.Strokes.Count > 0) || fPage.DrawElements.Count > 0)
				{
					// The region runs from StartY to the greater of the page height and the
					// visible bottom in ink space. For example, page height 2000, visible bottom
					// 2500 and StartY 800 give a rectangle 1700 high.
					int maxElementY = Math.Max(fPage.Height, Overlay.PixelToInkSpaceY(ClientRectangle.Bottom));
					moveRect = new Rectangle(0, mode.StartY, fPage.Width, maxElementY - mode.StartY);
					// A zero page width is replaced by the client width converted to ink space, so
					// the region can still contain content.
					if (moveRect.Width == 0)
					{
						Size cursorSize = PixelToInkSpace(ClientSize);
						moveRect.Width = cursorSize.Width;
					}
				}

				// Nothing moves when the region is empty or when start and end coincide, but the
				// batch is still opened and closed.
				if (moveRect.Width > 0 && moveRect.Height > 0 && mode.StartY != mode.EndY)
				{
					// Only strokes lying wholly inside the region (100 percent) are taken.
					Microsoft.Ink.Strokes strokes = Ink.HitTest(moveRect, 100.0f);
					ArrayList drawElements = new ArrayList();
					foreach (DrawElement element in fPage.DrawElements)
					{
						Rectangle bounds = element.BoundingBox;
						// A draw element is taken only if its top is strictly below StartY, so an
						// element straddling the line stays where it is.
						if (bounds.Top > mode.StartY)
						{
							drawElements.Add(element);
						}

						// Remove from list of strokes to moves if they belong to a group
						if (element is GroupElement)
						{
							// Strokes owned by a group are removed from the loose set, so they are
							// not moved separately from their GroupElement.
							strokes.Remove((element as GroupElement).GetStrokes(true));
						}
					}

					if ((strokes != null && strokes.Count > 0) || drawElements.Count > 0)
					{
						// One bounding box covers everything being moved, and the target is that
						// box shifted by the drag delta. For example, StartY 800 and EndY 1100
						// move the bounds down by 300.
						Rectangle globalBounds = strokes.GetBoundingBox();
						foreach (Element element in drawElements)
						{
							globalBounds = Rectangle.Union(globalBounds, element.BoundingBox);
						}

						Rectangle newBounds = globalBounds;
						newBounds.Y += mode.EndY - mode.StartY;

						ChangeSelection changeSelection = new ChangeSelection(this);
						this.Selection = changeSelection.Do(this.Selection, CreateSelection(this.Selection));
						PushEdit(changeSelection);
   
						MoveElements moveElements = new MoveElements(this);
						this.Selection = moveElements.Do(
							CreateSelection(base.Selection, strokes, drawElements.ToArray(typeof(DrawElement)) as DrawElement[]), 
							new Rectangle[] { globalBounds }, new Rectangle[] { newBounds }
						);
						PushEdit(moveElements);

						changeSelection = new ChangeSelection(this);
						// After the move, the caret sits at the page's default caret X and at the
						// drag's end Y.
						Point caretPosition = DefaultCaretPosition(fPage);
						caretPosition.Y = mode.EndY;
						this.Selection = changeSelection.Do(this.Selection, ScribbleSelection.CreateSelection(fPage, caretPosition));
						PushEdit(changeSelection);
					}
				}

				EndEditBatch();

				// The repaint band covers the rows between StartY and EndY in ink space, widened
				// by one unit above and one below.
				int displayX = Overlay.PixelToInkSpaceX(0);
				int displayY = Math.Min(mode.EndY, mode.StartY) - 1;
				Rectangle area = new Rectangle(displayX, displayY, Overlay.PixelToInkSpaceX(ClientRectangle.Width), Math.Abs(mode.EndY - mode.StartY) + 2);

				// StartY of -1 marks the mode as idle, and OnOverlayModeChanging tests for this
				// value.
				mode.StartY = -1;
				mode.EndY = -1;
				mode.OffsetY = 0;

				Invalidate(fPage, area);

				// Insert-space mode is temporary: the last permanent mode is restored, and the
				// cursor is refreshed for the pointer's current position.
				StylusState.RestoreLastPermanentMode();
				Point mouse = PointToClient(Cursor.Position);
				UpdateCursor(mouse.X, mouse.Y);
			}
			else if (Overlay.CurrentMode is ColumnSizeMode)
			{
				// The focus rectangle drawn during the drag is erased by drawing it again, because
				// DrawFocusRect draws with XOR.
				ColumnSizeMode mode = Overlay.CurrentMode as ColumnSizeMode;

				// Erase rectangle
				Graphics graphics = CreateGraphics();
				IntPtr hdc = graphics.GetHdc();
     
				Rectangle rect = InkSpaceToPixel(mode.ColumnRectangle);
				Win32.RECT rc = new Win32.RECT();
				rc.left = rect.Left;
				rc.top = rect.Top;
				rc.right = rect.Right;
				rc.bottom = rect.Bottom;
				Win32.DrawFocusRect(hdc, ref rc);

				graphics.ReleaseHdc(hdc);

				// The new width is the old width plus the horizontal drag distance. For example,
				// width 300, initial X 1000 and tracking X 1150 give 450.
				int delta = mode.TrackingXPosition - mode.InitialXPosition;
				int width = mode.Element.GetColumnWidth(mode.Column);
				int newWidth = width + delta;

				ScribbleSelection currentSelection = base.Selection as ScribbleSelection;
				// SizeColumn acts on the selection's cursor element. If the caret is in another
				// element, it is first moved to offset 0 of the element being sized.
				if (currentSelection.CursorElement == null || currentSelection.CursorElement != mode.Element)
				{
					this.Selection = ScribbleSelection.CreateSelection(fPage, mode.Element, 0);
				}

				SizeColumn sizeColumn = new SizeColumn(this);
				this.Selection = sizeColumn.Do(base.Selection, mode.Column, newWidth);
				PushEdit(sizeColumn);

				// Column sizing returns directly to the stylus mode rather than restoring the last
				// permanent mode.
				Overlay.CurrentMode = Overlay.StylusMode;
			}
			else if (Overlay.CurrentMode is InsertShapeMode)
			{
				InsertShapeMode mode = Overlay.CurrentMode as InsertShapeMode;

				Rectangle oldBounds = mode.ShapeElement.BoundingBox;

				// A drag shorter than SHAPE_MIN_SIZE counts as a click. It produces a shape
				// reaching SHAPE_DEFAULT_SIZE right and down from the start point.
				double dx = mode.Start.X - point.X;
				double dy = mode.Start.Y - point.Y;
				int d = (int)Math.Sqrt(dx * dx + dy * dy);
				if (d < SHAPE_MIN_SIZE)
				{
					point = mode.Start;
					point.Offset(SHAPE_DEFAULT_SIZE, SHAPE_DEFAULT_SIZE);
				}

				mode.End = point;

				mode.ShapeElement.SetPage(fPage);
				mode.ShapeElement.AlignWithPage();

				// Alpha is forced to 255, which makes the final line colour opaque.
				mode.ShapeElement.LineColor = Color.FromArgb(255, mode.ShapeElement.LineColor);

				// The repaint covers both the bounds before the update and the final bounds
				// including adornments.
				oldBounds = Rectangle.Union(oldBounds, mode.ShapeElement.BoundingBoxWithAdornments);

				Invalidate(fPage, oldBounds);

				InsertElement(mode.ShapeElement);
				StylusState.RestoreLastPermanentMode();
				Point mouse = PointToClient(Cursor.Position);
				UpdateCursor(mouse.X, mouse.Y);
			}
			else if (Overlay.CurrentMode is SelectionMode)
			{
				// The overlay leaves SelectionMode immediately; everything after this works from
				// the captured mode object.
				SelectionMode mode = Overlay.CurrentMode as SelectionMode;
				Overlay.CurrentMode = Overlay.StylusMode;

				// With a cursor element, releasing inside that same text element either moves the
				// caret or selects text. Releasing elsewhere while in text state switches to
				// element selection.
				if (mode.CursorElement != null)
				{
					DrawElement element = fPage.DrawElementHitTest(point);

					// Move cursor within text element
					if (element is TextElement && element == mode.CursorElement)
					{
						if (mode.State == SelectionModeState.Element)
						{
							StopDrawingTrackingRectangle();
							mode.State = SelectionModeState.Text;
						}

						Scale2d scale = GetScale();
						// If the release cursor differs from the press cursor, the text between
						// them is selected. The same cursor counts as a click, which opens a
						// hyperlink unless the right button began the gesture.
						int cursor = mode.CursorElement.GetPointCursor(point, scale.X, scale.Y);
						if (cursor != mode.Cursor)
						{
							SetSelection(ElementSelection.CreateSelection(fPage, mode.CursorElement, mode.Cursor, cursor), true, true);
						}
						else
						{
							// Check to see if we are over a hyperlink first
							if (OverHyperlink() && !fRightButtonOnStylusDown)
							{
								LaunchHyperlink(point.X, point.Y);
							}
							else
							{
								ClickSelect(point);
							}
						}
					}
					else if (mode.State == SelectionModeState.Text)
					{
						mode.State = SelectionModeState.Element;
						// The anchor becomes the element corner opposite the release. Releasing
						// above or left of the element anchors at its bottom-right corner;
						// otherwise it anchors at its top-left.
						if (point.X < mode.CursorElement.BoundingBox.X || point.Y < mode.CursorElement.BoundingBox.Y)
						{
							mode.Anchor = new Point(mode.CursorElement.BoundingBox.Right, mode.CursorElement.BoundingBox.Bottom);
						}
						else
						{
							mode.Anchor = new Point(mode.CursorElement.BoundingBox.X, mode.CursorElement.BoundingBox.Y);
						}
					}
				}

				if (mode.State == SelectionModeState.Element)
				{
					// With no cursor element and a binder on the page, the binder resolves the
					// drag. If it returns no rectangles, the result is a caret at the release
					// point.
					if (mode.CursorElement == null && this.fPage.IBinder != null)
					{
						StopDrawingTrackingRectangle();

                        BinderSelectionInfo info = fPage.IBinder.GetSelectionInfo(mode.Anchor, point);
						if (info.Rectangles.Length > 0)
						{
							SetSelection(BinderSelection.CreateSelection(fPage, mode.Anchor, point, info), true, true);
						}
						else
						{
							SetSelection(ScribbleSelection.CreateSelection(fPage, point), true, true);
						}
						if (base.Selection.IsEmpty)
						{
							// Check to see if we are over a hyperlink first
							if (OverHyperlink() && !fRightButtonOnStylusDown)
							{
								LaunchHyperlink(point.X, point.Y);
							}
							else
							{
								ClickSelectWithAppend(point);
							}
						}
					}
					else
					{
						// Normalised rectangle built from the anchor and the release point. For
						// example, anchor (500,400) and point (200,700) give X 200, Y 400, width
						// 300 and height 300.
						TrackingRectangle = new Rectangle(
							Math.Min(mode.Anchor.X, point.X), Math.Min(mode.Anchor.Y, point.Y),
							Math.Abs(mode.Anchor.X - point.X), Math.Abs(mode.Anchor.Y - point.Y)
						);

						if (!TrackingRectangle.IsEmpty
							&& TrackingRectangle.Width > 0 && TrackingRectangle.Height > 0)
						{
							// Strokes and elements need 80 percent of their area inside the
							// rectangle to be selected.
							Microsoft.Ink.Strokes strokes = Ink.HitTest(TrackingRectangle, 80.0f);
							DrawElement[] elements = fPage.DrawElementsInRectangle(TrackingRectangle, 80.0f);

							// Filter out any strokes that belong to a group
							Microsoft.Ink.Strokes groupedStrokes = Ink.CreateStrokes();
							foreach (DrawElement element in fPage.DrawElements)
							{
								if (element is GroupElement)
								{
									groupedStrokes.Add((element as GroupElement).GetStrokes(true));
								}
							}
							// Strokes belonging to any group are removed, so grouped ink is
							// selected only through its group element.
							strokes.Remove(groupedStrokes);

							if ((strokes != null && strokes.Count > 0) || elements.Length > 0)
							{
								Selection = ElementSelection.CreateSelection(fPage, strokes, elements);
							}
							else
							{
								// Check to see if we are over a hyperlink first
								if (OverHyperlink() && !fRightButtonOnStylusDown)
								{
									LaunchHyperlink(point.X, point.Y);
								}
								else
								{
									ClickSelectWithAppend(point);
								}
							}
						}
						else
						{
							// A drag with zero width or zero height is handled as a click.
							ClickSelectWithAppend(point);
						}

						if (IsDrawingTrackingRectangle)
						{
							StopDrawingTrackingRectangle();
						}
					}
				}
				else if (base.Selection.IsEmpty && mode.CursorElement == null)
				{
					ClickSelect(point);
				}
			}
			else if (Overlay.CurrentMode is LassoMode || Overlay.CurrentMode is MouseMode)
			{
				// HitTestSelection expects client pixels, hence the conversion. Its return value
				// is ignored here.
				Point pixel = InkSpaceToPixel(point);
				HitTestSelection(pixel.X, pixel.Y);

				// Click selection is skipped for the right button, while dragging, and right after
				// a lasso, because OnOverlayLassoed sets fIgnoreClickSelect.
				if (!Overlay.RightButton && !fIgnoreClickSelect && !fDragging)
				{
					ClickSelect(point);
				}
			}
		}

		// Per-gesture state is cleared here; (-1, -1) marks a point as unset.
		fIgnoreClickSelect = false;
		fMoving = false;
		fStylusDownPoint = new Point(-1, -1);
		fTrackingPoint = new Point(-1, -1);
		fSnapOffset = new Point(-1, -1);

		// Invalidate selection, so that text osers disapear
		{
			Rectangle rect = SelectionBoundingBox;
			rect.Inflate(128, 128);
			Overlay.Invalidate(rect);
		}
	}

	/// <summary>
	/// A tap on a flag toggles it and deletes the tap's own strokes in one batch. The selection
	/// moves to the flag's target for the edits and is restored at the end.
	/// </summary>
	protected override void OnOverlayApplicationGesture(ApplicationGestureEventArgs e)
	{
		base.OnOverlayApplicationGesture(e);

		if (e.Gesture == Microsoft.Ink.ApplicationGesture.Tap)
		{
			// The tap's position is the top-left corner of its strokes' bounding box.
			Rectangle bounds = e.Strokes.GetBoundingBox();
			Point point = bounds.Location;
			Rectangle flagPoint = GetFlagRectangle(point.X, point.Y);

			// Unlike the stylus-up path, this checks only that a flag rectangle exists at the
			// point, not that it matches a rectangle recorded earlier.
			if (!flagPoint.IsEmpty)
			{
				// Iterate through the elements from latest to earliest
				// so that the top element's flag is called first
				for (int i = this.fPage.DrawElements.Count - 1; i >= 0; i--)
				{
					DrawElement element = this.fPage.DrawElements[i] as DrawElement;

					Flag flag = null;
					Selection flagSelection = null;
					if (element is TextElement)
					{
						TextElement textElement = element as TextElement;
						for (int paragraph = 0; paragraph < textElement.Paragraphs; paragraph++)
						{
							flag = textElement.HitTestParagraphFlag(paragraph, point);
							if (flag != null)
							{
								int cursor = textElement.GetStartOfParagraphCursor(paragraph);
								int cursorEnd = textElement.GetEndOfParagraphCursor(paragraph);
								flagSelection = ElementSelection.CreateSelection(this.fPage, textElement, cursor, cursorEnd);
								break;
							}
						}
					}
					else
					{
						flag = element.HitTestFlag(point);
						flagSelection = CreateSelection(base.Selection, null, new DrawElement[] { element });
					}

					if (flag != null)
					{
						if (flag.IsCheckable)
						{
							Selection previousSelection = base.Selection;

							// Change selection and check flag for edit unit
							BeginEditBatch();

							ChangeSelection csEdit = new ChangeSelection(this);
							csEdit.Do(previousSelection, flagSelection);
							PushEdit(csEdit);

							EditElements dsession = new EditElements(this);
							// The strokes that formed the tap are deleted inside the same batch as
							// the toggle.
							dsession.Delete(ElementSelection.CreateSelection(fPage, e.Strokes));
							PushEdit(dsession);

							EditFlags flagEdit = new EditFlags(this);
							flagEdit.Check(flagSelection, flag, !flag.Checked);
							PushEdit(flagEdit);

							// restore selection
							csEdit = new ChangeSelection(this);
							csEdit.Do(flagSelection, previousSelection);
							PushEdit(csEdit);

							EndEditBatch();
						}
						break;
					}
				}
			}
		}
	}

	/// <summary>
	/// Used by drag selection when nothing is picked. If HitTestAppend finds a text element, a
	/// carriage return is appended at the element's end and the result becomes the selection;
	/// otherwise a normal click selection runs. fCurrentAttributes is captured before the insert
	/// and written back afterwards, so this edit does not change it.
	/// </summary>
	private void ClickSelectWithAppend(Point point)
	{
		TextElement element = HitTestAppend(point);
		if (element != null)
		{
			TextAttributes attributes = fCurrentAttributes;

			EditElements dsession = new EditElements(this);
			// The new paragraph is built from the current attributes.
			SetSelection(dsession.Insert(
				ScribbleSelection.CreateSelection(this.fPage, element, element.Length),
				TextElement.CreateTextRangeFromRawText("\r", attributes, 0, 0)), 
				true, true
			);
			PushEdit(dsession);

			fCurrentAttributes = attributes;				
		}
		else
		{
			ClickSelect(point);
		}
	}

	/// <summary>
	/// A lasso that follows a flag toggle is skipped once. Otherwise, if the base handler leaves
	/// nothing selected, the lasso's last point is treated as a click. fIgnoreClickSelect then
	/// stops the next stylus-up from click-selecting again.
	/// </summary>
	protected override void OnOverlayLassoed(Point[] points)
	{
		if (fIgnoreLassoed)
		{
			fIgnoreLassoed = false;
			return;
		}

		base.OnOverlayLassoed(points);

		if (base.Selection.IsEmpty && points.Length > 0)
		{
			ClickSelect(points[points.Length - 1]);
		}

		fIgnoreClickSelect = true;
	}

	/// <summary>
	/// Snapshot of the previous click, which ClickSelect compares against the next one to grow
	/// single clicks into word, paragraph or line selections.
	/// </summary>
	private struct LastClickInfo
	{
		/// <summary>
		/// Element that the cursor was in last time the mouse was clicked
		/// </summary>
		public Element Element;
		/// <summary>
		/// Set only when the click selected a word, which arms a quick next click in this paragraph
		/// to select the whole paragraph; otherwise it is -1.
		/// </summary>
		public int Paragraph;
		/// <summary>
		/// Word under the click; a second quick click on a word with the same cursor and length
		/// selects that word.
		/// </summary>
		public CursorRange Word;
		/// <summary>
		/// Time of the click; a later click within SystemInformation.DoubleClickTime of it counts
		/// as a double click.
		/// </summary>
		public DateTime Time;
	}

	/// <summary>
	/// Walks the draw elements from topmost down, then ink words and lines, and finally falls back
	/// to snapping the caret in empty space. select stays true until some branch sets a selection,
	/// and only then is the fallback suppressed.
	/// </summary>
	private void ClickSelect(Point point)
	{
		DateTime now = DateTime.Now;
		Point clickPoint = Overlay.InkSpaceToPixel(point);

		// We want to call this again here anyway for mouse hover selection
		SelectionHitResult hit = HitTestSelection(clickPoint.X, clickPoint.Y);

		bool doubleClick = false;
		bool select = true;

		// Only the time is compared, not the position; the element, word and paragraph checks
		// below decide whether the two clicks belong together.
		if (now.Subtract(fLastClickInfo.Time).TotalMilliseconds < SystemInformation.DoubleClickTime)
		{
			doubleClick = true;
		}

		LastClickInfo info = new LastClickInfo();
		info.Time = now;
		info.Paragraph = -1;

		Scale2d scale = GetScale();

		// Check to see if we did not click on just the whitespace of a text element
		// Since TextElement hit tests iterate in a different order than non text elements
		// We have to do this first to work how we want.
		for (int i = fPage.DrawElements.Count - 1; i >= 0; i--)
		{
			DrawElement element = this.fPage.DrawElements[i] as DrawElement;
			Flag flag = element.HitTestFlag(point);

			if (flag != null || element.HitTest(point))
			{
				// For a flag or a non-text element, lasso mode selects the element at once, while
				// mouse mode selects it only on a quick second click on the same element.
				if (flag != null || !(element is TextElement))
				{
					if (Overlay.StylusMode is LassoMode)
					{
						SetSelection(ElementSelection.CreateSelection(fPage, point, null, new DrawElement[] { element }), true, true);
						select = false;
					}
					else if (Overlay.StylusMode is MouseMode)
					{
						if (doubleClick && fLastClickInfo.Element == element)
						{
							SetSelection(ElementSelection.CreateSelection(fPage, point, null, new DrawElement[] { element }), true, true);
							select = false;
						}
					}
				}
				else
				{
					TextElement textElement = element as TextElement;
					int cursor = textElement.GetPointCursor(point, scale.X, scale.Y);
					int cursorParagraph = textElement.GetCursorParagraph(cursor).Index;
					CursorRange word = textElement.GetCursorWord(cursor);
					if (Overlay.StylusMode is LassoMode)
					{
                        // In lasso mode, text is handled only when the click is off every
                        // selection or on a text selection.
                        if (hit == SelectionHitResult.None || OverTextSelection(point.X, point.Y))
						{
							int doubleParagraph = fLastClickInfo.Paragraph;
							CursorRange doubleWord = fLastClickInfo.Word;
							// A quick second click in the paragraph whose word was just selected
							// selects the whole paragraph. Otherwise the word is selected and its
							// paragraph recorded, which arms that.
							if (fLastClickInfo.Element == textElement && doubleClick != false && doubleParagraph != -1 && doubleParagraph == cursorParagraph)
							{
								int criteriaCursor = textElement.GetStartOfParagraphCursor(cursorParagraph);
								int criteriaCursorEnd = textElement.GetEndOfParagraphCursor(cursorParagraph);
								SetSelection(ElementSelection.CreateSelection(this.fPage, textElement, criteriaCursor, criteriaCursorEnd), true, true);
								select = false;
							}
							else
							{
								int wordCursor = word.Cursor;
								int wordCursorEnd = word.Cursor + word.Length;
								SetSelection(ElementSelection.CreateSelection(this.fPage, textElement, wordCursor, wordCursorEnd), true, true);
								info.Paragraph = cursorParagraph;
								select = false;
							}

							info.Word = word;
							if (select && BubbleHitTest(point.X, point.Y) == null)
							{
								SetSelection(ScribbleSelection.CreateSelection(this.fPage, textElement, cursor), true, true);
							}
						}
					}
					else
					{
						// In mouse mode the first click places the caret. A quick second click on
						// the same word selects the word and records its paragraph, and a quick
						// third click in that paragraph selects the paragraph.
						if (fLastClickInfo.Element == textElement)
						{
							if (doubleClick)
							{
								int doubleParagraph = fLastClickInfo.Paragraph;
								CursorRange doubleWord = fLastClickInfo.Word;
								if (doubleParagraph != -1 && doubleParagraph == cursorParagraph)
								{
									int criteriaCursor = textElement.GetStartOfParagraphCursor(cursorParagraph);
									int criteriaCursorEnd = textElement.GetEndOfParagraphCursor(cursorParagraph);
									SetSelection(ElementSelection.CreateSelection(fPage, textElement, criteriaCursor, criteriaCursorEnd), true, true);
									select = false;
								}
								else if (doubleWord.Cursor != -1 && doubleWord.Cursor == word.Cursor && doubleWord.Length == word.Length)
								{
									int wordCursor = word.Cursor;
									int wordCursorEnd = word.Cursor + word.Length;
									SetSelection(ElementSelection.CreateSelection(fPage, textElement, wordCursor, wordCursorEnd), true, true);
									info.Paragraph = cursorParagraph;
									select = false;
								}
							}
						}

						info.Word = word;
						// The caret goes to the clicked cursor unless a bubble lies under the
						// point.
						if (select && BubbleHitTest(point.X, point.Y) == null)
						{
							SetSelection(ScribbleSelection.CreateSelection(this.fPage, textElement, cursor), true, true);
						}
					}
					// Any text element hit suppresses the empty-space caret fallback below.
					select = false;
				}
				// Only the topmost element that was hit is handled.
				info.Element = element;
				break;
			}
		}

		// When no draw element was hit, ink words and lines are tried, except while dragging.
		if (info.Element == null && !fDragging)
		{
			if (Overlay.StylusMode is LassoMode)
			{
				// In lasso mode a click selects the ink word. A quick click on the same word as
				// last time selects its whole line instead.
				InkElement wordElement = HitTestWord(point, this.fPage.InkElements);
				if (doubleClick && wordElement == fLastClickInfo.Element)
				{
					InkElement line = HitTestLine(point, this.fPage.InkElements);
					if (line != null)
					{
						SetSelection(ElementSelection.CreateSelection(this.fPage, point, line.GetStrokes(), null), true, true);
						select = false;
					}
				}
                else if (wordElement != null && !(Overlay.StylusMode is MouseMode))
				{
					SetSelection(ElementSelection.CreateSelection(this.fPage, point, wordElement.GetStrokes(), null), true, true);
					select = false;
				}
				info.Element = wordElement;
			}
			else
			{
				// In mouse mode the first click selects no ink. A quick second click on the same
				// word selects it and records its line, so a quick third click on that line
				// selects the line.
				InkElement wordElement = HitTestWord(point, this.fPage.InkElements);
				info.Element = wordElement;

				if (doubleClick)
				{
					InkElement line = HitTestLine(point, this.fPage.InkElements);
					if (wordElement == fLastClickInfo.Element)
					{
						if (wordElement != null)
						{
							SetSelection(ElementSelection.CreateSelection(this.fPage, point, wordElement.GetStrokes(), null), true, true);
							select = false;
							info.Element = line;
						}
					}
					else if (line == fLastClickInfo.Element && line != null)
					{
						SetSelection(ElementSelection.CreateSelection(this.fPage, point, line.GetStrokes(), null), true, true);
						select = false;
						info.Element = line;
					}
				}
			}
		}

		// This fallback runs when nothing was selected and the click is off the current selection;
		// the caret snaps near the point. Y is lowered by a quarter of the cursor height in ink
		// space, so a cursor 800 units tall adds 200.
		if (select && hit == SelectionHitResult.None)
		{    
			Size mouseSize = PixelToInkSpace(Cursor.Current.Size);
			CaretPlacement placement = SnapCaret(this.fPage, point.X, point.Y + (int)(mouseSize.Height / 4.0));

			// The snapped line metrics become the attributes for text typed at a caret outside any
			// element.
			fNowhereAttributes.LineSpacingAscent = placement.Ascent;
			fNowhereAttributes.LineSpacingDescent = placement.Descent;
			SetSelection(ScribbleSelection.CreateSelection(this.fPage, placement.Location), true, true);
		}

		// The record is replaced on every click, including clicks that selected nothing.
		fLastClickInfo = info;
	}

	/// <summary>
	/// Tidies up the mode being left. Leaving mouse mode hides the caret. A pending insert-space
	/// band is erased and marked idle, and a shape preview is repainted.
	/// </summary>
	protected override void OnOverlayModeChanging()
	{
		base.OnOverlayModeChanging();

		if (Overlay.CurrentMode is MouseMode)
		{
			HideCaret();
		}
		if (Overlay.CurrentMode is InsertSpaceMode)
		{
			InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
			if (mode.StartY != -1)
			{
				// This band is computed in client pixels, converting the ink-space height with
				// PixelMapY, whereas the stylus-up path works in ink space.
				PixelMapY pixelMapY = new PixelMapY(CreateGraphics());
				Rectangle area = new Rectangle(0, Overlay.InkSpaceToPixelY(Math.Min(mode.EndY, mode.StartY)) - 1,
					ClientRectangle.Width, pixelMapY.H2P(Math.Abs(mode.EndY - mode.StartY)) + 2);
			
				mode.StartY = -1;
				mode.EndY = -1;
				Invalidate(area);
			}
		}
		else if (Overlay.CurrentMode is InsertShapeMode)
		{
			InsertShapeMode mode = Overlay.CurrentMode as InsertShapeMode;
			Rectangle rect = mode.ShapeElement.BoundingBox;
			Invalidate(fPage, rect);
		}
	}
	protected override void OnOverlayModeChanged()
	{
		base.OnOverlayModeChanged();
		if (Overlay.CurrentMode is MouseMode)
		{
			ShowCaret();
		}
	}
	#endregion

	#region Events

	/// <summary>
	/// When the shown page's stationery changes while there is a bare caret with no cursor element,
	/// the caret is re-snapped to the new layout and the nowhere attributes become current.
	/// </summary>
	private void Document_StationeryChanged(Object sender, PageEventArgs e)
	{
		ScribbleSelection selection = base.Selection as ScribbleSelection;

		if (e.Page == fPage && selection.IsEmpty && selection.CursorElement == null)
		{
			CaretPlacement placement = SnapCaret(this.fPage, selection.CaretLocation.X, selection.CaretLocation.Y);
			fNowhereAttributes.LineSpacingAscent = placement.Ascent;
			fNowhereAttributes.LineSpacingDescent = placement.Descent;
			fCurrentAttributes = fNowhereAttributes;

			SetCaretPlacement(selection.CaretLocation);
		}
	}

	private void Document_RecognitionChanged(Object sender, PageEventArgs e)
	{
		Modified = true;
	}

	/// <summary>
	/// Size changes may arrive off the UI thread, so they are marshalled there with BeginInvoke on
	/// SizeUpdated. They are ignored before the handle exists and after disposal.
	/// </summary>
	private void Document_SizeChanged(Object sender, PageEventArgs e)
	{
		if (IsDisposed)
		{
			return;
		}
		
		if (IsHandleCreated)
		{
			if (InvokeRequired)
			{
                BeginInvoke(SizeUpdated, new object[] { sender, e });
                return;
			}
			else
			{
				This_SizeUpdated(sender, e);	
			}
		}
	}

	private void This_SizeUpdated(Object sender, PageEventArgs e)
	{
		// Checked again because a call queued by BeginInvoke may run after the control was
		// disposed.
		if (IsDisposed || !IsHandleCreated)
		{
			return;
		}

		if (fPage == e.Page)
		{
            // A full repaint happens only when the size really changed and the stationery has a
            // background image not aligned with its minimum size. The scroll size is updated on
            // every call for this page.
            if (fPage.Size != fLastPageSize)
            {
                fLastPageSize = fPage.Size;
                if (fPage.Stationery.BackgroundImageStyle != StationeryImageStyle.None && !fPage.Stationery.AlignImageWithMinSize)
                {
                    Invalidate();
                }
            }
			UpdateScrollSize();
		}
	}

	private void CopyAsText_Clicked(Object sender, EventArgs e)
	{
		CopyAsText();
	}

	private void InsertPicture_Clicked(Object sender, EventArgs e)
	{
		// The picture is placed at the caret position, not at the mouse position.
		InsertPicture(fCaretPlacement.X, fCaretPlacement.Y);
	}

	private void Group_Clicked(Object sender, EventArgs e)
	{
		Group();
	}

	private void Ungroup_Clicked(Object sender, EventArgs e)
	{
		Ungroup();
	}

	private void Convert_Clicked(Object sender, EventArgs e)
	{
		ConvertToText();
	}

	private void Hyperlink_Clicked(Object sender, EventArgs e)
	{
		EditHyperlink();
	}

	private void Format_Clicked(Object sender, EventArgs e)
	{
		this.Format();
	}

	private void ContextMenu_Popup(Object sender, EventArgs e)
	{
		Point location = PointToClient(new Point(Cursor.Position.X, Cursor.Position.Y));
		location = Overlay.PixelToInkSpace(location);

		fCopyAsTextMenuItem.Enabled = CanCopyAsText();
		fGroupMenuItem.Enabled = CanGroup();
		fUngroupMenuItem.Enabled = CanUngroup();
		fConvertMenuItem.Enabled = CanConvertToText();
		fHyperlinkMenuItem.Enabled = CanEditHyperlink();

		// The label depends on the Enabled value assigned just above, so the two steps must stay
		// in this order.
		if (fHyperlinkMenuItem.Enabled && !this.Selection.IsEmpty)
		{
			fHyperlinkMenuItem.Text = Strings.Load("EditHyperlinkMenu");
		}
		else
		{
			fHyperlinkMenuItem.Text = Strings.Load("InsertHyperlinkMenu");
		}

		fFormatMenuItem.Enabled = true;
	}

	private void FindDialog_FindNext(object sender, System.EventArgs e)
	{
		FindNext(false);
		// Focus goes back to the dialog so the user can keep searching from it.
		fFindDialog.Focus();
	}

	private void FindDialog_Activated(object sender, System.EventArgs e)
	{
		// The selection is shown while the dialog is active so that found text stays visible, and
		// it is hidden again on deactivate; each change triggers a repaint.
		HideSelection = false;
		Invalidate();
	}

	private void FindDialog_Deactivate(object sender, System.EventArgs e)
	{
		HideSelection = true;
		Invalidate();
	}

	private void FindDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
	{
		// FindNext seems to cause an open Find dialog to close.
		// We much create a new Find dialog before it ultimately closes.

		bool down = fFindDialog.Down;
		string findWhat = fFindDialog.FindWhat;
		bool matchCase = fFindDialog.MatchCase;

		// The search state is copied into a fresh instance, and all four handlers are re-attached,
		// including this one, so every later close also prepares its own replacement.
		fFindDialog = new Garviria.Ink.Dialogs.Find();

		fFindDialog.Down = down;
		fFindDialog.FindWhat = findWhat;
		fFindDialog.MatchCase = matchCase;

		fFindDialog.Activated += new EventHandler(FindDialog_Activated);
		fFindDialog.Deactivate += new EventHandler(FindDialog_Deactivate);
		fFindDialog.FindNext += new EventHandler(FindDialog_FindNext);
		fFindDialog.Closing += new System.ComponentModel.CancelEventHandler(FindDialog_Closing);
	}

	#endregion
}
}
