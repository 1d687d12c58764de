/*
 * Keyboard handling for the ink editing control. A Ctrl+arrow press over an element selection
 * first starts a keyboard-driven move. While that move mode is active, arrow keys become simulated
 * drag-over events at snapped positions. Otherwise exact key-and-modifier combinations map onto
 * navigation, editing, formatting, paging, hyperlink, find and zoom operations. Edits go through
 * PushEdit, word deletes are wrapped between BeginEditBatch and EndEditBatch, and keys matching no
 * case are marked unhandled before reaching the base handler.
 */
using System;
using Garviria.Ink.EditOperations;
using Microsoft.Ink;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.ComponentModel;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Control for display and editing of ink.
	/// </summary>
	public partial class Scribble : Doodle
	{
		/// <summary>
		/// Handle key navigation, formatting, and zoom.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			// The rest of the method reads cursor state (CursorElement, Cursor, CursorPage,
			// IsEmpty) through this cast.
			ScribbleSelection scribble = Selection as ScribbleSelection;

			// initiate ctrl + arrow movements
			if (e.Control && !(Overlay.CurrentMode is SelectionMode) && scribble.CursorElement == null)
			{
				// A keyboard move starts only with Ctrl held, the overlay not in selection mode
				// and no text cursor inside an element; otherwise Ctrl+arrow falls through to the
				// word and line navigation cases below.
				if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Right || e.KeyCode == Keys.Down || e.KeyCode == Keys.Up)
				{
					// The move mode is entered once; while it is active, later arrow presses go to
					// the mode section below instead of starting a new drag.
					if (!(Overlay.CurrentMode is KeyboardMoveMode) && Selection is ElementSelection)
					{
						// ensure current page
						if (Page != (Selection as ScribbleSelection).CursorPage)
						{
							// When the selection's cursor page is not the displayed page, the
							// selection is re-set, scrolled into view and its bounding box
							// refreshed before the drag coordinates are taken from it.
							SetSelection(Selection, true, true);
							EnsureSelectionVisible();
							UpdateSelectionBoundingBox();
						}

						// lead off
						CancelEventArgs cancelArgs = new CancelEventArgs();
						// A handler can cancel through OnSelectionDragging; then no move mode is
						// entered and the key continues to the navigation switch.
						OnSelectionDragging(cancelArgs);
						if (!cancelArgs.Cancel)
						{
							// Element data carries the move's starting point in its metadata as
							// OriginalPoint; any other data object starts from the caret location.
							IDataObject data = GetDataObject(GetSelectionBoundingBox(Selection, false).Location);
							Point point = Point.Empty;
							if (data is ElementData)
							{
								ElementData element = data as ElementData;
								ElementData.MetaData metaData = ElementData.MetaData.FromString((string)element.GetData(ElementData.MetaDataFormat.Name));
								point = metaData.OriginalPoint;
							}
							else
							{
								point = fCaretPlacement.Location;
							}

							// drag
							KeyboardMoveMode mode = new KeyboardMoveMode(point, data);
							// The mode is installed before the point is computed, so the same key
							// press also falls into the mode section below, taking one step and
							// raising OnDragOver right after OnDragEnter.
							Overlay.CurrentMode = mode;
							Point screenPoint = PointToScreen(InkSpaceToPixel(mode.MovePoint));
							// DragEventArgs expect screen coordinates, so MovePoint goes ink space
							// to client pixels to screen; key state 8 is the WinForms Ctrl flag,
							// and both allowed and current effects are Move.
							DragEventArgs dragArgs = new DragEventArgs(
								mode.Data,
								8,
								screenPoint.X,
								screenPoint.Y,
								DragDropEffects.Move,
								DragDropEffects.Move);

							// force events
							OnDragEnter(dragArgs);
						}
					}
				}
			}

			// handle mode controls
			if (Overlay.CurrentMode is KeyboardMoveMode)
			{
				// update mode (and snap) to a direction
				KeyboardMoveMode mode = Overlay.CurrentMode as KeyboardMoveMode;
				// Horizontal steps use the vertical line spacing and vertical steps the horizontal
				// spacing, so the selection snaps along the stationery lines; a spacing of zero
				// falls back to DEFAULT_SNAP.
				int stepX = Page.Stationery.VerticalLineSpaceBetween;
				int stepY = Page.Stationery.HorizontalLineSpaceBetween;
				if (stepX == 0)
				{
					stepX = DEFAULT_SNAP;
				}
				if (stepY == 0)
				{
					stepY = DEFAULT_SNAP;
				}
				if (e.Shift)
				{
					// pixel-by-pixel
					stepX = PixelToInkSpaceX(1);
					// Shift replaces both steps with the ink-space size of one screen pixel for
					// fine positioning.
					stepY = PixelToInkSpaceY(1);
				}
				// Only arrow keys change the position; any other key still re-sends a drag-over at
				// the unchanged point.
				switch (e.KeyCode)
				{
					case Keys.Left:
						mode.X -= stepX;
						break;
					case Keys.Right:
						mode.X += stepX;
						break;
					case Keys.Up:
						mode.Y -= stepY;
						break;
					case Keys.Down:
						mode.Y += stepY;
						break;
				}

				// The new position is reported as a drag-over so drop feedback follows the
				// keyboard.
				Point screenPoint = PointToScreen(InkSpaceToPixel(mode.MovePoint));
				DragEventArgs dragArgs = new DragEventArgs(
					mode.Data,
					8,
					screenPoint.X,
					screenPoint.Y,
					DragDropEffects.Move,
					DragDropEffects.Move);

				// force events
				OnDragOver(dragArgs);
				// Every key is consumed while the move mode is active, and the method returns
				// before any text editing or formatting case can run.
				e.Handled = true;
				base.OnKeyDown(e);
				return;
			}

			// The command object is shared by the formatting cases; Handled starts true and is
			// cleared only by the explicit unhandled cases.
			FormatCommand command = new FormatCommand();
			e.Handled = true;
			// KeyData includes the modifiers, so each case matches one exact combination;
			// Left+Alt, for example, reaches default and is left unhandled.
			switch (e.KeyData)
			{
				#region Navigation
				case Keys.Left:
					PreviousCharacter(false, 1);
					break;
				case Keys.Left | Keys.Shift:
					PreviousCharacter(true, 1);
					break;
				case Keys.Left | Keys.Control:
					PreviousWord(true, false);
					break;
				case Keys.Left | Keys.Shift | Keys.Control:
					PreviousWord(false, true);
					break;
				case Keys.Right:
					NextCharacter(false, 1);
					break;
				case Keys.Right | Keys.Shift:
					NextCharacter(true, 1);
					break;
				case Keys.Right | Keys.Control:
					NextWord(true, false);
					break;
				case Keys.Right | Keys.Shift | Keys.Control:
					NextWord(false, true);
					break;
				case Keys.Up:
					LineUp(false, false);
					break;
				// Shift+Up and Ctrl+Shift+Up behave identically; the same holds for Down below.
				case Keys.Up | Keys.Shift:
				case Keys.Up | Keys.Shift | Keys.Control:
					LineUp(false, true);
					break;
				case Keys.Up | Keys.Control:
					LineUp(true, false);
					break;
				case Keys.Down:
					LineDown(false, false);
					break;
				case Keys.Down | Keys.Shift:
				case Keys.Down | Keys.Shift | Keys.Control:
					LineDown(false, true);
					break;
				case Keys.Down | Keys.Control:
					LineDown(true, false);
					break;
				case Keys.Home:
					StartOfLine(false);
					break;
				case Keys.Home | Keys.Shift:
					StartOfLine(true);
					break;
				case Keys.Home | Keys.Control:
					StartOfPage(false);
					break;
				case Keys.Home | Keys.Shift | Keys.Control:
					StartOfPage(true);
					break;
				case Keys.End:
					EndOfLine(false);
					break;
				case Keys.End | Keys.Shift:
					EndOfLine(true);
					break;
				case Keys.End | Keys.Control:
					EndOfPage(false);
					break;
				case Keys.End | Keys.Shift | Keys.Control:
					EndOfPage(true);
					break;
				case Keys.Prior | Keys.Shift:
					PageUp(true);
					break;
				case Keys.Next | Keys.Shift:
					PageDown(true);
					break;
				// Plain PageUp, PageDown and Ctrl+Shift+A do nothing but stay marked handled, so
				// they are not reported as unhandled.
				case Keys.Prior:
				case Keys.Next:
				case Keys.A | Keys.Shift | Keys.Control:
					break;
				#endregion

				#region Editing
				case Keys.Back:
				case Keys.Back | Keys.Shift:
					Backspace(1);
					break;
				// The selection change and the following Backspace are pushed inside one edit
				// batch.
				case Keys.Back | Keys.Control:
					BeginEditBatch();
					if (scribble.CursorElement != null && scribble.Cursor > 0)
					{
						// select backwards
						CursorRange word = scribble.CursorElement.GetCursorWord(scribble.Cursor - 1);
						int startIndex = word.Cursor;
						int endIndex = Math.Min(word.Cursor + word.Length, scribble.Cursor);
						while (endIndex < scribble.CursorElement.Length - 1 && Char.IsWhiteSpace(scribble.CursorElement[endIndex]))
						{
							endIndex++;
						}
						Selection selection = ElementSelection.CreateSelection(scribble.CursorPage, scribble.CursorElement, startIndex, endIndex);
						ChangeSelection change = new ChangeSelection(this);
						Selection = change.Do(Selection, selection);
						PushEdit(change);
					}
					// With the range selected, Backspace removes it; with no cursor element or the
					// cursor at 0, only a one-character Backspace runs.
					Backspace(1);
					EndEditBatch();
					break;
				case Keys.Delete:
					Delete(1);
					break;
				case Keys.Delete | Keys.Control:
					BeginEditBatch();
					// Only runs when the cursor is before the element's last index (Length - 1).
					if (scribble.CursorElement != null && scribble.Cursor < scribble.CursorElement.Length - 1)
					{
						// select forwards
						CursorRange word = scribble.CursorElement.GetCursorWord(scribble.Cursor);
						int startIndex = word.Cursor;
						int endIndex = word.Cursor + word.Length;
						// With the cursor at the word's start the whole word is selected;
						// otherwise the range starts at the cursor.
						if (scribble.Cursor > word.Cursor)
						{
							startIndex = scribble.Cursor;
							bool trim = true;
							// When the cursor sits on whitespace and the word ends before Length,
							// the range extends through the next word found at endIndex + 1; at
							// the end of the element trimming is skipped.
							if (Char.IsWhiteSpace(scribble.CursorElement[scribble.Cursor]))
							{
								if (endIndex < scribble.CursorElement.Length)
								{
									word = scribble.CursorElement.GetCursorWord(endIndex + 1);
									endIndex = word.Cursor + word.Length;
								}
								else
								{
									trim = false;
								}
							}
							if (trim)
							{
								// drop trailing whitespace
								endIndex = Math.Max(0, endIndex - 1);
								// The exclusive end is stepped back, walked left over whitespace,
								// then made exclusive again. Example: end 8 with whitespace at 7
								// and 6 gives 7, 6, stops at 5, and ends at 6.
								while (endIndex > 0 && Char.IsWhiteSpace(scribble.CursorElement[endIndex]))
								{
									endIndex--;
								}
								endIndex++;
							}
						}
						Selection selection = ElementSelection.CreateSelection(scribble.CursorPage, scribble.CursorElement, startIndex, endIndex);
						ChangeSelection change = new ChangeSelection(this);
						Selection = change.Do(Selection, selection);
						PushEdit(change);
					}
					// Delete removes the selected range, or one character when no range was set.
					Delete(1);
					EndEditBatch();
					break;
				// Shift+Return in selection mode is left unhandled for other handlers; otherwise
				// it inserts a line break rather than a paragraph break.
				case Keys.Return | Keys.Shift:
					if (Overlay.CurrentMode is SelectionMode)
					{
						e.Handled = false;
						break;
					}
					InsertLineBreak();
					break;
				case Keys.Return:
					InsertParagraphBreak();
					break;
				// Without a cursor element, Tab moves to the next word for an element selection
				// and to the next character otherwise.
				case Keys.Tab:
					if ((Selection as ScribbleSelection).CursorElement == null)
					{
						if (Selection is ElementSelection)
						{
							NextWord(true, false);
						}
						else
						{
							NextCharacter(false, 1);
						}
						break;
					}
					if (scribble.IsEmpty)
					{
						// An empty selection in a paragraph whose Offset is above zero gets a
						// column break instead of an indent.
						TextIndex p = scribble.CursorElement.GetCursorParagraph(scribble.Cursor);
						if (p.Offset > 0)
						{
							InsertColumnBreak();
							break;
						}
					}
					{
						// take a snapshot of active selection before modifying the column
						TextAttributes attributes = fCurrentAttributes;
						// fCurrentAttributes is restored after the level change, so typing
						// continues with the attributes in effect before Tab.
						EditLevel edit = new EditLevel(this);
						Selection = edit.Do(Selection, +1);
						PushEdit(edit);
						fCurrentAttributes = attributes;
						EnsureSelectionVisible();
					}
					break;
				case Keys.Tab | Keys.Shift:
					// Shift+Tab at level 0 with an empty selection edits the column instead of
					// outdenting; otherwise it lowers the level, and without a cursor element it
					// navigates back, except in selection mode, where it does nothing.
					if (scribble.IsEmpty && scribble.CursorElement != null)
					{
						int level = scribble.CursorElement.GetParagraphLevel(scribble.CursorElement.GetCursorParagraph(scribble.Cursor).Index);
						if (level == 0)
						{
							EditColumn edit = new EditColumn(this);
							Selection = edit.Do(scribble, -1);
							PushEdit(edit);
							EnsureSelectionVisible();
							break;
						}
					}
					if (scribble.CursorElement != null)
					{
						// take a snapshot of active selection before modifying the column
						TextAttributes attributes = fCurrentAttributes;
						EditLevel edit = new EditLevel(this);
						Selection = edit.Do(Selection, -1);
						PushEdit(edit);
						fCurrentAttributes = attributes;
						EnsureSelectionVisible();
						break;
					}
					if (Selection is ElementSelection)
					{
						PreviousWord(true, false);
						break;
					}
					if (Overlay.CurrentMode is SelectionMode)
					{
						break;
					}
					PreviousCharacter(false, 1);
					break;
				case Keys.C | Keys.Shift | Keys.Control:
				case Keys.Insert | Keys.Shift | Keys.Control:
					CopyAsText();
					break;
				#endregion

				// The toggle reads the selection's state first; an invalid (mixed) state counts as
				// off, so mixed bold becomes bold. Mask limits ExecuteCommand to this one
				// property.
				case Keys.Control | Keys.B:
					GetCommandStatus(command);
					command.State.Bold = !(command.State.BoldValid && command.State.Bold);
					command.State.Mask = FormatFlags.Bold;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.I:
					GetCommandStatus(command);
					command.State.Italic = !(command.State.ItalicValid && command.State.Italic);
					command.State.Mask = FormatFlags.Italic;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.U:
					GetCommandStatus(command);
					command.State.Underline = !(command.State.UnderlineValid && command.State.Underline);
					command.State.Mask = FormatFlags.Underline;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.Shift | Keys.Oemplus:
					GetCommandStatus(command);
					// Pressing the shortcut again on subscript text returns it to Normal; a mixed
					// baseline is set to Subscript.
					if (command.State.BaselineValid && command.State.Baseline == Baseline.Subscript)
					{
						command.State.Baseline = Baseline.Normal;
					}
					else
					{
						command.State.Baseline = Baseline.Subscript;
					}
					command.State.Mask = FormatFlags.Baseline;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.Oemplus:
					GetCommandStatus(command);
					if (command.State.BaselineValid && command.State.Baseline == Baseline.Superscript)
					{
						command.State.Baseline = Baseline.Normal;
					}
					else
					{
						command.State.Baseline = Baseline.Superscript;
					}
					command.State.Mask = FormatFlags.Baseline;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.B | Keys.Shift:
				case Keys.Control | Keys.L | Keys.Shift:
				case Keys.Control | Keys.Decimal:
					GetCommandStatus(command);
					// A mixed or different list format becomes Bullet; an existing bullet list is
					// cleared to None.
					if (!command.State.ListFormatValid || command.State.ListFormat != ListFormat.Bullet)
					{
						command.State.ListFormat = ListFormat.Bullet;
					}
					else
					{
						command.State.ListFormat = ListFormat.None;
					}
					command.State.Mask = FormatFlags.ListFormat;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.N | Keys.Shift:
				case Keys.Control | Keys.O | Keys.Shift:
					GetCommandStatus(command);
					if (!command.State.ListFormatValid || command.State.ListFormat != ListFormat.Numbered)
					{
						command.State.ListFormat = ListFormat.Numbered;
					}
					else
					{
						command.State.ListFormat = ListFormat.None;
					}
					command.State.Mask = FormatFlags.ListFormat;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.L:
					GetCommandStatus(command);
					// No command is issued when the whole selection already has this alignment.
					if (command.State.AlignmentValid && command.State.Alignment == Alignment.Left)
					{
						break;
					}
					command.State.Alignment = Alignment.Left;
					command.State.Mask = FormatFlags.Alignment;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.R:
					GetCommandStatus(command);
					if (command.State.AlignmentValid && command.State.Alignment == Alignment.Right)
					{
						break;
					}
					command.State.Alignment = Alignment.Right;
					command.State.Mask = FormatFlags.Alignment;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.E:
					GetCommandStatus(command);
					if (command.State.AlignmentValid && command.State.Alignment == Alignment.Center)
					{
						break;
					}
					command.State.Alignment = Alignment.Center;
					command.State.Mask = FormatFlags.Alignment;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.OemCloseBrackets:
				case Keys.Control | Keys.Shift | Keys.OemPeriod:
					GetCommandStatus(command);
					// Font size moves by one point, clamped to 8 through 72; 72 stays 72 and 8.5
					// shrinks to 8.
					command.State.FontSize = Math.Min(72f, command.State.FontSize + 1f);
					command.State.Mask = FormatFlags.FontSize;
					ExecuteCommand(command);
					break;
				case Keys.Control | Keys.OemOpenBrackets:
				case Keys.Control | Keys.Shift | Keys.Oemcomma:
					GetCommandStatus(command);
					command.State.FontSize = Math.Max(8f, command.State.FontSize - 1f);
					command.State.Mask = FormatFlags.FontSize;
					ExecuteCommand(command);
					break;
				#region Paging
				case Keys.PageUp | Keys.Control:
				// Ctrl+Shift+Tab lands here rather than in the Shift+Tab case, because the exact
				// modifier set differs.
				case Keys.Tab | Keys.Shift | Keys.Control:
				case Keys.F6 | Keys.Shift | Keys.Control:
					PreviousPage(false);
					break;
				case Keys.PageUp | Keys.Shift | Keys.Control:
					PreviousPage(true);
					break;
				case Keys.PageDown | Keys.Control:
				case Keys.Tab | Keys.Control:
				case Keys.F6 | Keys.Control:
					NextPage(false);
					break;
				case Keys.PageDown | Keys.Shift | Keys.Control:
					NextPage(true);
					break;
				#endregion
				#region Hyperlinking
				case Keys.K | Keys.Control:
					EditHyperlink();
					break;
				#endregion

				// find
				case Keys.F | Keys.Control:
				case Keys.BrowserSearch:
					Find();
					break;
				case Keys.F3:
					FindNext(false);
					break;
				case Keys.F3 | Keys.Shift:
					FindNext(true);
					break;

				// zoom in
				case Keys.Add | Keys.Control | Keys.Alt:
					ZoomIn();
					break;

				// zoom out
				case Keys.Subtract | Keys.Control | Keys.Alt:
					ZoomOut();
					break;

				// reset zoom
				case Keys.Multiply | Keys.Control | Keys.Alt:
					// Setting Zoom to 1 restores the unscaled view.
					Zoom = 1;
					break;

				// These combinations are marked unhandled like any unknown key, so the base class
				// and other handlers still see them.
				case Keys.C | Keys.Control:
				case Keys.D | Keys.Control:
				case Keys.G | Keys.Control:
				case Keys.H | Keys.Control:
				case Keys.J | Keys.Control:
				case Keys.OemPipe | Keys.Control:
				case Keys.M | Keys.Shift | Keys.Control:
				case Keys.OemMinus | Keys.Shift | Keys.Control:
				case Keys.Separator | Keys.Alt | Keys.Control:
				default:
					e.Handled = false;
					break;
			}
			// The base handler runs for handled and unhandled keys alike, with Handled set by the
			// chosen case.
			base.OnKeyDown(e);
		}
	}
}
