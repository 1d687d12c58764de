/*
 * Handles drops, selection hit tests, mouse-leave cleanup and stylus-down selection for the
 * Scribble ink page. OnDragDrop maps the drop point into ink space and picks a branch from the
 * offered clipboard formats and from fDragging, which tells whether the drag started in this
 * control. Text drops run between BeginEditBatch and EndEditBatch, so the delete, selection
 * changes and inserts are pushed as edits in one batch. HitTestAppend lets a drop or press just
 * below a text element's last line still target that element. ShouldDeactivateOverlay and
 * HitTestSelection share the bubble, text-selection and binder-selection hit tests.
 * OnOverlayStylusDown records press state in fields such as fStylusDownPoint, fClickFlag and
 * fIgnoreClickSelect, then starts a bubble action, a selection-mode drag or a tracking rectangle.
 */
using System;
using System.Collections;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.Ink;
using Microsoft.StylusInput.PluginData;
using Microsoft.StylusInput;

using Garviria.Common;

using Garviria.Ink.EditOperations;

namespace Garviria.Ink.Scribble
{
	public partial class Scribble : Doodle
	{
		/// <summary>
		/// Each branch that handles the drop itself returns early after calling the base handler;
		/// the other branches fall through to the base call at the end with the original event.
		/// </summary>
		protected override void OnDragDrop(DragEventArgs drgevent)
		{
			if (fDragTimer.Enabled)
			{
				fDragTimer.Stop();
			}
			// DragEventArgs reports screen coordinates, so the point goes to client pixels and
			// then to ink space. Hit tests use inkspace, while Paste is given the client-pixel
			// point.
			Point client = new Point(drgevent.X, drgevent.Y);
			Point mapped = this.PointToClient(client);
			Point inkspace = Overlay.PixelToInkSpace(mapped);

			// The control's own text format always takes this branch. Plain text, HTML and RTF
			// take it only when the drag came from outside the control.
			if (drgevent.Data.GetDataPresent(TextData.ClipboardFormat.Name) ||
				(!fDragging &&
				(drgevent.Data.GetDataPresent(DataFormats.UnicodeText) ||
				drgevent.Data.GetDataPresent(DataFormats.StringFormat) ||
				drgevent.Data.GetDataPresent(DataFormats.Html) ||
				drgevent.Data.GetDataPresent(DataFormats.Rtf)))) // we are pasting into text
			{
				// A drag from this control is a move, so the dragged selection is deleted below. A
				// drag from outside is a copy.
				drgevent.Effect = fDragging ? DragDropEffects.Move : DragDropEffects.Copy;

				// Moving text onto its own selection would delete the drop target, so the drop is
				// refused.
				if (OverTextSelection(inkspace.X, inkspace.Y) && fDragging) // we can't delete ourselves from ourselves
				{
					drgevent.Effect = DragDropEffects.None;
				}
				else
				{
					BeginEditBatch();

					// The pre-delete selection is kept so its ranges can still shift the drop
					// cursor after the delete.
					ElementSelection selection = this.Selection as ElementSelection;
					if (fDragging)
					{
						EditElements delete = new EditElements(this);
						delete.Delete(this.Selection);
						PushEdit(delete);
					}

					TextElement element = Page.DrawElementHitTest(inkspace) as TextElement;
					Scale2d scale = GetScale();

					int cursor= 0;

					if (element != null) // get a cursor a char position within the text
					{
						// The scale lets GetPointCursor turn the ink-space point into a character
						// index within the element.
						cursor = element.GetPointCursor(inkspace, scale.X, scale.Y);
					}
					else // append
					{
						// No element lies directly under the point. A point within one line height
						// below an element's last line still appends to that element.
						element = this.HitTestAppend(inkspace);

						if (element != null)
						{
							ChangeSelection changeSelection = new ChangeSelection(this);
							this.Selection = changeSelection.Do(this.Selection, ElementSelection.CreateSelection(this.Page, element, element.Length, element.Length));
							PushEdit(changeSelection);
							
							// fCurrentAttributes is saved before the selection and insert calls
							// and written back afterwards, so the attributes in effect before the
							// inserted return stay current.
							TextAttributes atts = fCurrentAttributes;

							EditElements borderingInsert = new EditElements(this);
							// A single carriage return is inserted at the end, so dropped text
							// starts on a new line of the element.
							this.SetSelection(borderingInsert.Insert(ScribbleSelection.CreateSelection(this.Page, element, element.Length),
								TextElement.CreateTextRangeFromRawText(new String('\r', 1), atts, 0, 0)), true, true);
							PushEdit(borderingInsert);

							fCurrentAttributes = atts;

							// element.Length now includes the inserted return, so the caret lands
							// after it.
							cursor = element.Length;
						}
					}

					// Each deleted range in the target element that ends at or before the cursor
					// moves the cursor left by its length. For example, cursor 20 with a deleted
					// range from anchor 5 to cursor 9 gives 20 − 4 = 16. A range overlapping the
					// cursor, such as 18–25, is not subtracted.
					if (fDragging && element != null) // adjust the cursor to accomodate deletions
					{
						foreach (ElementSelectionPage page in selection)
						{
							foreach (ElementSelectionElement range in page)
							{
								if (range.Element is TextElement)
								{
									TextElement other = range.Element as TextElement;
									if (other == element) // we want the cursor just before the last deleted spot
									{
										foreach (ElementSelectionRange section in range)
										{
											if (Math.Max(section.Anchor, section.Cursor) <= cursor)
											{
												cursor -= Math.Abs(section.Anchor - section.Cursor);
											}
										}
									}
								}
							}
						}
					}

					if (element != null)
					{
						this.Selection = ScribbleSelection.CreateSelection(this.Page, element, cursor);
						this.Paste(drgevent.Data, mapped.X, mapped.Y);
					}
					else // create a caret, let them position the text
					{
						// The cursor size is converted to ink space, and the caret is snapped a
						// quarter of that height below the drop point. This places the text under
						// the mouse pointer rather than at its hotspot.
						Size size = this.PixelToInkSpace(System.Windows.Forms.Cursor.Current.Size); // paste the text below the mouse
						CaretPlacement caret = SnapCaret(this.Page, inkspace.X, inkspace.Y + (int)(size.Height * .25));
						this.Selection = ScribbleSelection.CreateSelection(this.Page, new Point(caret.X, caret.Y));
						this.Paste(drgevent.Data, mapped.X, mapped.Y);
					}

					this.EndEditBatch();
				}

				this.StopDrawingTrackingRectangle();
				// The base handler gets a new event with allowed and current effects both None.
				// The Effect set above stays on the original event.
				base.OnDragDrop(new DragEventArgs(drgevent.Data, drgevent.KeyState, drgevent.X, drgevent.Y, DragDropEffects.None, DragDropEffects.None));
				return;
			}
			else if (!fDragging && drgevent.Data.GetDataPresent(ElementData.ClipboardFormat.Name))	// we are not pasting into text
			{
				// Element data from outside leaves a caret at the tracking rectangle's top-left
				// corner. The base handler then processes the drop with the original event.
				this.Selection = ScribbleSelection.CreateSelection(this.Page, new Point(this.TrackingRectangle.X, this.TrackingRectangle.Y));
				StopDrawingTrackingRectangle();
			}
			else if (!fDragging)	// we are moving something at this time (ScribbleSelection now is a cursor at new location)
			{
				// Other outside data only positions the caret here; the drop itself goes to the
				// base handler at the end.
				TextElement element = Page.DrawElementHitTest(inkspace) as TextElement;
				if (element != null)
				{
					Scale2d scale = GetScale();
					int cursor = element.GetPointCursor(inkspace, scale.X, scale.Y);
					this.Selection = ScribbleSelection.CreateSelection(this.Page, element, cursor);
				}
				else // create a caret, let them position the text
				{
					Size size = this.PixelToInkSpace(System.Windows.Forms.Cursor.Current.Size); // paste the text below the mouse
					CaretPlacement caret = SnapCaret(this.Page, inkspace.X, inkspace.Y + (int)(size.Height * .25));
					this.Selection = ScribbleSelection.CreateSelection(this.Page, new Point(caret.X, caret.Y));
				}
			}
			else if (fDragging && this.Selection is ElementSelection && ((ElementSelection)this.Selection).IsAllText) // append all text selections
			{
				// For an internal move of an all-text selection, every dragged TextElement is
				// moved whole to the append target.
				TextElement element = HitTestAppend(inkspace);
				if (element != null)
				{
					ElementSelection selection = this.Selection as ElementSelection;
					ArrayList others = new ArrayList();
					foreach (ElementSelectionPage page in selection)
					{
						foreach (ElementSelectionElement range in page)
						{
							TextElement add = range.Element as TextElement;
							if (add != null)
								others.Add(add);
						}
					}

					// The dragged elements are sorted by their default ordering, and they are
					// re-inserted in that order.
					others.Sort();

					// If the target is one of the dragged elements, nothing is done here and the
					// base handler receives the drop.
					if (!others.Contains(element)) // can't drop onto one of the dragged elements
					{
						BeginEditBatch();

						EditElements delete = new EditElements(this);
						delete.Delete(this.Selection);
						PushEdit(delete);
						
						Scale2d scale = GetScale();

						int cursor = element.GetPointCursor(inkspace, scale.X, scale.Y);

						// insert a return if we are after the last character
						// this matches normal insert behavior
						if (!element.BoundingBox.Contains(inkspace))
						{
							ChangeSelection changeSelection = new ChangeSelection(this);
							this.Selection = changeSelection.Do(selection, ElementSelection.CreateSelection(this.Page, element, element.Length, element.Length));
							PushEdit(changeSelection);
							TextAttributes atts = fCurrentAttributes;
							EditElements borderingInsert = new EditElements(this);
							this.SetSelection(borderingInsert.Insert(Selection,
								TextElement.CreateTextRangeFromRawText(new String('\r', 1), atts, 0, 0)), true, true);
							PushEdit(borderingInsert);
							fCurrentAttributes = atts;
							// The cursor goes after the return just inserted at the end of the
							// element.
							cursor = element.Length;
						}
						else // not in the same place, we don't split a return
						{
							ChangeSelection changeSelection = new ChangeSelection(this);
							// The point falls inside the element's box, so the caret goes at the
							// hit character and no return is added.
							this.Selection = changeSelection.Do(selection, ElementSelection.CreateSelection(this.Page, element, cursor, cursor));
							PushEdit(changeSelection);
						}

						
						// Each entry inserts its full text from 0 to Length, not just the selected
						// ranges, followed by a return. Each SetSelection moves the caret past the
						// insert, so the next entry follows it.
						this.Selection = ScribbleSelection.CreateSelection(this.Page, element, cursor);
						foreach (TextElement entry in others)
						{
							EditElements add = new EditElements(this);
							this.SetSelection(add.Insert(Selection, entry.GetTextRange(0, entry.Length)), true, true);
							PushEdit(add);
							TextAttributes atts = fCurrentAttributes;
							EditElements borderingInsert = new EditElements(this);
							this.SetSelection(borderingInsert.Insert(Selection,
								TextElement.CreateTextRangeFromRawText(new String('\r', 1), atts, 0, 0)), true, true);
							PushEdit(borderingInsert);
							fCurrentAttributes = atts;
						}

						EndEditBatch();

						StopDrawingTrackingRectangle();
						base.OnDragDrop(new DragEventArgs(drgevent.Data, drgevent.KeyState, drgevent.X, drgevent.Y, DragDropEffects.None, DragDropEffects.None));
						return;
					}
				}
			}
			else if (this.fDragging && this.Selection is BinderSelection)
			{
				if (!this.Selection.IsEmpty)
					SelectNone();

				// A binder selection is pasted as a copy at a snapped caret. Paste here receives
				// the ink-space point, not client pixels.
				drgevent.Effect = DragDropEffects.Copy;

				Size size = this.PixelToInkSpace(System.Windows.Forms.Cursor.Current.Size); // paste the text below the mouse
				CaretPlacement caret = SnapCaret(this.Page, inkspace.X, inkspace.Y + (int)(size.Height * .25));
				this.Selection = ScribbleSelection.CreateSelection(this.Page, new Point(caret.X, caret.Y));
				this.Paste(drgevent.Data, inkspace.X, inkspace.Y);
				base.OnDragDrop(new DragEventArgs(drgevent.Data, drgevent.KeyState, drgevent.X, drgevent.Y, DragDropEffects.None, DragDropEffects.None));
				return;
			}

			base.OnDragDrop(drgevent);
		}

		/// <summary>
		/// Scans Page.DrawElements in order and returns the first text element whose box, extended
		/// downward by its last line's ascent plus descent, contains the point. It returns null
		/// when none matches. For example, a box 100 tall with ascent 30 and descent 10 tests 140,
		/// so a point 20 below the bottom still matches.
		/// </summary>
		private TextElement HitTestAppend(Point point)
		{
			TextElement last = null;

			foreach (DrawElement element in Page.DrawElements)
			{
				if (element is TextElement)
				{
					TextElement test = element as TextElement;
					Rectangle testbox = test.BoundingBox;
					// Rectangle is a value type, so growing testbox leaves the element's
					// BoundingBox unchanged.
					testbox.Height += test.GetLineAscent(test.Lines - 1) + test.GetLineDescent(test.Lines - 1);
					if (testbox.Contains(point))
					{
						last = test;
						break;
					}
				}
			}

			return last;
		}

		/// <summary>
		/// Returns true when this page is part of a page selection. In mouse or lasso mode, it also
		/// returns true over a bubble, flag, text selection, binder selection or hyperlink;
		/// otherwise the base decides.
		/// </summary>
		protected override bool ShouldDeactivateOverlay(Point point)
		{
			if (this.Selection is PageSelection)
			{
				foreach (Page page in this.Selection as PageSelection)
				{
					if (page == this.Page)
						return true;
				}
			}

			if (Overlay.CurrentMode is MouseMode || Overlay.CurrentMode is LassoMode)
			{
				BubbleInfo hit = this.BubbleHitTest(point.X, point.Y);
				if (hit != null)
				{
					return true;
				}
				else if (OverFlag())
				{
					return true;
				}
				else if (OverTextSelection(point.X, point.Y))
				{
					return true;
				}
				else if (OverBinderSelection(point.X, point.Y))
				{
					return true;
				}
				else if (OverHyperlink())
				{
					return true;
				}
			}

			return base.ShouldDeactivateOverlay(point);
		}

		/// <summary>
		/// Takes pixel coordinates, converts them for its own hit tests, and passes the original
		/// pixels to the base. A result of 0 means no hit, which OnOverlayStylusDown checks.
		/// </summary>
		public override SelectionHitResult HitTestSelection(int x, int y)
		{
			Point test = new Point(this.PixelToInkSpaceX(x), this.PixelToInkSpaceY(y));
			SelectionHitResult result = 0;

			BubbleInfo hit = BubbleHitTest(test.X, test.Y);
			if (hit != null)
			{
				// The bubble's size handle reports East, meaning a horizontal resize; any other
				// part of a bubble counts as the selection.
				if (hit.SizeHit)
				{
					result = SelectionHitResult.East;
				}
				else
				{
					result = SelectionHitResult.Selection;
				}
			}
			else if (OverTextSelection(test.X, test.Y))
			{
				result = SelectionHitResult.Selection;
			}
			else if (OverBinderSelection(test.X, test.Y))
			{
				result = SelectionHitResult.Selection;
			}
			else
			{
				result = base.HitTestSelection(x, y);
			}

			return result;
		}
		
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);

			// The base handler runs first, so the control may already be disposed at this point.
			if (this.IsDisposed)
				return;

			if (!this.fDragging)
				this.ClearBubbles();

			if (Overlay.CurrentMode is InsertSpaceMode)
			{
				InsertSpaceMode space = Overlay.CurrentMode as InsertSpaceMode;
				// A StartY of -1 means no insert-space drag is pending. Resetting both ends
				// removes the guide, and Invalidate plus Update repaints immediately.
				if (space.StartY != -1)
				{
					space.StartY = -1;
					space.EndY = -1;

					base.Invalidate();
					this.Update();
				}
			}
			else if (Overlay.CurrentMode is InsertShapeMode)
			{
				base.Invalidate();
				this.Update();
			}
		}

		protected override void OnOverlayStylusDown(StylusDownData e)
		{
			// The first two stylus values are the ink-space X and Y. The pixel copy is needed
			// because HitTestSelection expects pixels.
			Point point = new Point(e.GetData()[0], e.GetData()[1]);
			Point pointpixel = Overlay.InkSpaceToPixel(point);

			fStylusDownPoint = point;

			// The right-button state and whether a page selection should survive are recorded at
			// press time for later handlers.
			fRightButtonOnStylusDown = Overlay.RightButton;
			if (Overlay.RightButton && this.Selection is PageSelection)
			{
				fKeepPageSelectionAfterClick = true;
			}

			if (Overlay.CurrentMode is MouseMode || Overlay.CurrentMode is LassoMode)
			{
				BubbleInfo bubble = BubbleHitTest(point.X, point.Y);
				if (bubble != null)
				{
					// A paragraph bubble selects the paragraph and its nested children. The scan
					// keeps later paragraphs in a later column, or in the same column at a deeper
					// level. It stops at the first one in an earlier column, or in the same column
					// at the same or a shallower level. For example, levels 0,1,1,0 in one column,
					// clicked at 0, select paragraphs 0–2.
					if (bubble.TextParagraph != -1 && bubble.Element is TextElement)
					{
						TextElement element = bubble.Element as TextElement;
						int start = element.GetStartOfParagraphCursor(bubble.TextParagraph);
						int pindex = bubble.TextParagraph;
						int level = element.GetParagraphLevel(bubble.TextParagraph);
						int column = element.GetParagraphColumn(bubble.TextParagraph);

						while (pindex < element.Paragraphs)
						{
							pindex++;

							if (pindex < element.Paragraphs)
							{
								int checklevel = element.GetParagraphLevel(pindex);
								int checkcolumn = element.GetParagraphColumn(pindex);

								if ((checkcolumn < column ||
									(checkcolumn == column && checklevel <= level)))
								{
									pindex--;
									break;
								}
							}
						}

						int end = element.GetEndOfParagraphCursor(pindex);

						this.Selection = ElementSelection.CreateSelection(this.Page, element, start, end);
					}
					else
					{
						ElementSelection selection = this.Selection as ElementSelection;
						// Ctrl-click toggles the bubble's element within a single-page element
						// selection. The selection is rebuilt without the element, and the element
						// is added back only if it was absent. The page's selected strokes are
						// kept.
						if ((Control.ModifierKeys & Keys.Control) == Keys.Control &&
							selection != null && selection.Count == 1 && selection[0].Page == this.Page)
						{
							// control click runs
							ElementSelectionPage sepage = selection[0];
							ArrayList list = new ArrayList();
							bool found = false;
							foreach (ElementSelectionElement elem in sepage)
							{
								if (elem.Element != bubble.Element)
								{
									list.Add(new ElementSelectionElement(elem.Element));
								}
								else
								{
									found = true;
								}
							}

							if (!found)
							{
								list.Add(new ElementSelectionElement(bubble.Element));
							}

							ElementSelectionPage[] pages = new ElementSelectionPage[]
							{
									new ElementSelectionPage(sepage.Page,
										new StrokeIds(sepage.Page.InkIds, sepage.GetStrokes()),
										(ElementSelectionElement[])list.ToArray(typeof(ElementSelectionElement)))
							};

							this.Selection = ElementSelection.CreateSelection(this.Page, pages);
						}
						else if (bubble.ColumnHit != -1)
						{
							// A column-break bubble starts ColumnSizeMode. The box is two pixels
							// wide, converted to ink units, and starts one pixel left of the
							// break. Its outline is drawn with Win32 DrawFocusRect on the
							// control's device context, which is released afterwards.
							Graphics graphics = CreateGraphics();
							PixelMapX pixel = new PixelMapX(graphics);
							IntPtr hdc = graphics.GetHdc();

							Rectangle box = PixelToInkSpace(ClientRectangle);
							
							Rectangle bounding = bubble.Element.BoundingBox;

							box.X = bounding.X + (int)bubble.ColumnBreaks[bubble.ColumnHit] - pixel.P2H(1);
							box.Width = pixel.P2H(2);

							ColumnSizeMode mode = new ColumnSizeMode(bubble.Element as TextElement, bubble.ColumnHit, point.X, box); ;
							Overlay.CurrentMode = mode;

							Rectangle pixelsize = this.InkSpaceToPixel(mode.ColumnRectangle);

							Win32.RECT rect = new Win32.RECT();
							rect.left = pixelsize.Left;
							rect.top = pixelsize.Top;
							rect.right = pixelsize.Right;
							rect.bottom = pixelsize.Bottom;

							Win32.DrawFocusRect(hdc, ref rect);

							graphics.ReleaseHdc(hdc);
						}
						else if (bubble.SizeHit)
						{
							// A resize opens an edit batch that this method does not close. It
							// saves the selection before the operation and pushes the change to
							// whole-element selection as an edit.
							this.BeginEditBatch();
							fPreOperationSelection = this.Selection;
							ChangeSelection changeSelection = new ChangeSelection(this);
							this.Selection = changeSelection.Do(
								this.Selection,
								ElementSelection.CreateSelection(this.Page,
																	null,
																	bubble.Element)
															);
							this.PushEdit(changeSelection);
						}
						else
						{
							this.Selection = ElementSelection.CreateSelection(this.Page,
																				null,
																				bubble.Element);
						}
					}

					this.Update();
					// This marks the press as handled by a bubble, so the later click does not
					// reselect.
					this.fIgnoreClickSelect = true;
				}
				// flag hit testing
				else
				{
					Rectangle rect = this.GetFlagRectangle(point.X, point.Y);
					if (rect.IsEmpty == false)
					{
						// On a flag hit, the press only records the flag rectangle and returns,
						// skipping all selection handling below.
						this.fClickFlag = rect;
						return;
					}
				}
			}

			SelectionHitResult result = HitTestSelection(pointpixel.X, pointpixel.Y);

			// Shift extends only when the current caret is on this page.
			bool appendShift = (Control.ModifierKeys & Keys.Shift) == Keys.Shift &&
				this.Page == (this.Selection as ScribbleSelection).CursorPage;

			if (result == 0)
			{
				// On a miss, an empty caret already on this page, or a Shift-extend in mouse mode,
				// keeps the selection. Any other miss replaces it with a selection at the point.
				if (this.Selection.IsEmpty && (this.Selection as ScribbleSelection).CursorPage == this.Page ||
					((Overlay.CurrentMode is MouseMode && appendShift))) // We are trying to extend an element selection, don't change the selection
				{
				}
				else
				{
					this.Selection = CreateSelection(this.Page, point.X, point.Y);
					this.Update();
				}
			}
			else if (!(Overlay.CurrentMode is ColumnSizeMode))
			{
				base.OnOverlayStylusDown(e);
			}

			// Right-button and inverted-stylus presses go back to the last permanent mode. A
			// right-click on a selection also suppresses click selection.
			if (Overlay.RightButton || Overlay.Inverted)
			{
				if (Overlay.RightButton && result != 0)
				{
					fIgnoreClickSelect = true;
				}

				this.StylusState.RestoreLastPermanentMode();
			}

			if (Overlay.CurrentMode is InsertSpaceMode)
			{
				InsertSpaceMode space = Overlay.CurrentMode as InsertSpaceMode;
				// A zero-height line across the client width at StartY is snapped vertically.
				// OffsetY stores the distance from the snapped source rectangle's bottom to
				// StartY.
				space.EndY = space.StartY;

				Rectangle test = Rectangle.FromLTRB(0, space.StartY, Overlay.PixelToInkSpaceX(this.ClientRectangle.Right), space.StartY);
				SnapInfo snap = Snap(this.Selection, test, Scribble.SnapLocations.Vertical, Scribble.SnapLocations.Vertical);
				space.OffsetY = space.StartY - snap.SourceRectangle.Bottom;
			}
			else if (Overlay.CurrentMode is InsertShapeMode)
			{
				InsertShapeMode shape = Overlay.CurrentMode as InsertShapeMode;

				// Point is a value type, so Start keeps the pressed point while End gets the copy
				// offset by SHAPE_DEFAULT_SIZE on both axes.
				shape.Start = point;
				point.Offset(SHAPE_DEFAULT_SIZE, SHAPE_DEFAULT_SIZE);
				shape.End = point;
			}
			else if (Overlay.CurrentMode is MouseMode)
			{
				if (this.Selection is PageSelection)
				{
					if (!Overlay.RightButton)
					{
						// A left press replaces the page selection through CreateSelection and
						// refreshes the cursor at the current mouse position.
						this.Selection = this.CreateSelection(this.Selection);
						Point mousePos = this.PointToClient(System.Windows.Forms.Cursor.Position);
						this.UpdateCursor(mousePos.X, mousePos.Y);
					}
				}
				else if (result == 0)
				{
					// On a miss in mouse mode, SelectionMode starts with its anchor at the press
					// point.
					ScribbleSelection selection = this.Selection as ScribbleSelection;
					SelectionMode mode = new SelectionMode();
					Overlay.CurrentMode = mode;

					mode.Anchor = point;

					DrawElement hitElement = this.Page.DrawElementHitTest(point);
					if (hitElement is TextElement)
					{
						if (!appendShift || hitElement == selection.CursorElement)
						{
							TextElement element = hitElement as TextElement;
							Scale2d scale = this.GetScale();

							int cursor = element.GetPointCursor(point, scale.X, scale.Y);

							mode.CursorElement = element;
							// When extending, the anchor stays at the old selection's start: the
							// first range's Anchor for an element selection, or the caret's Cursor
							// otherwise.
							if (appendShift)
							{
								if (selection is ElementSelection)
								{
									mode.Cursor = (selection as ElementSelection)[0][0][0].Anchor;
								}
								else
								{
									mode.Cursor = selection.Cursor;
								}
							}
							else
							{
								mode.Cursor = cursor;
							}
							mode.State = SelectionModeState.Text;

							DateTime time = DateTime.Now;
							// The selection is left unchanged when this press comes within the
							// system double-click time of the last click.
							if (time.Subtract(this.fLastClickInfo.Time).TotalMilliseconds >= SystemInformation.DoubleClickTime)
							{
								if (appendShift)
								{
									this.MoveToCursor(this.Page, element, cursor, true, true, true);
								}
								else
								{
									this.SetSelection(ScribbleSelection.CreateSelection(this.Page,
															element,
															cursor),
															true, true);
								}
							}
							return;
						}
					}

					if (this.Page.IBinder != null)
					{
						if (appendShift && selection is BinderSelection)
						{
							mode.Anchor = (selection as BinderSelection).AnchorPoint;
						}
						// Min and Abs normalize the drag to a positive-size rectangle. For
						// example, anchor (100,50) and point (40,80) give X 40, Y 50, width 60,
						// height 30.
						this.TrackingRectangle = new Rectangle(Math.Min(mode.Anchor.X, point.X), Math.Min(mode.Anchor.Y, point.Y),
							Math.Abs(mode.Anchor.X - point.X), Math.Abs(mode.Anchor.Y - point.Y));

						BinderSelectionInfo info =
							this.Page.IBinder.GetSelectionInfo(mode.Anchor, point);

						// If the binder reports selectable rectangles, a binder selection is made;
						// otherwise a caret is placed at the point.
						if (info.Rectangles.Length > 0)
						{
							this.SetSelection(BinderSelection.CreateSelection(this.Page, mode.Anchor, point, info), true, true);
						}
						else
						{
							this.SetSelection(ScribbleSelection.CreateSelection(this.Page, point), true, true);
						}


						this.StartDrawingTrackingRectangle();
						return;
					}

					if (appendShift && selection is ElementSelection)
					{
						Rectangle bounds = this.SelectionBoundingBox;

						Point newAnchor = Point.Empty;

						// The anchor moves to the bounds edge on the far side from the point. For
						// example, bounds (10,10,50,50) and point (70,5) give an anchor of
						// (10,60).
						if (point.X >= bounds.X)
						{
							newAnchor.X = bounds.X;
						}
						else
						{
							newAnchor.X = bounds.Right;
						}

						if (point.Y <= bounds.Y)
						{
							newAnchor.Y = bounds.Bottom;
						}
						else
						{
							newAnchor.Y = bounds.Top;
						}

						mode.Anchor = newAnchor;
						this.TrackingRectangle = new Rectangle(Math.Min(mode.Anchor.X, point.X), Math.Min(mode.Anchor.Y, point.Y),
							Math.Abs(mode.Anchor.X - point.X), Math.Abs(mode.Anchor.Y - point.Y));
					}
					else
					{
						this.TrackingRectangle = new Rectangle(point, new Size(1, 1));
					}

					// Strokes and draw elements are hit-tested against the tracking rectangle with
					// an 80 percent intersection threshold.
					if (this.TrackingRectangle.IsEmpty == false && this.TrackingRectangle.Width > 0 && this.TrackingRectangle.Height > 0)
					{
						Microsoft.Ink.Strokes tracking = this.Ink.HitTest(this.TrackingRectangle, 80.0f);
						DrawElement[] tracked = this.Page.DrawElementsInRectangle(this.TrackingRectangle, 80.0f);

						Microsoft.Ink.Strokes groupelements = Ink.CreateStrokes();

						foreach (DrawElement search in this.Page.DrawElements)
						{
							if (search is GroupElement)
								groupelements.Add((search as GroupElement).GetStrokes(true));
						}

						// Strokes owned by a GroupElement are removed from the stroke hits, so
						// they are not selected as loose strokes.
						tracking.Remove(groupelements);

						this.SetSelection(ElementSelection.CreateSelection(this.Page,
																			point,
																			tracking,
																			tracked
																			), true, true);
					}

					// Tracking-rectangle drawing starts for the drag that follows.
					this.StartDrawingTrackingRectangle();
				}
			}
		}
	}
}
