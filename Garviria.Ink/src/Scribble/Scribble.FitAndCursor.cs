/*
 * Fits the page's zoom to the visible client area, chooses the mouse cursor and flag or hyperlink
 * tooltip for the point under the pointer, and tells Windows Forms which keys and characters this
 * control handles itself. PerformFitOperation converts the client size to page units through
 * PixelMapX and PixelMapY, allows for scroll bars, then resets the scroll position before calling
 * SetZoom. UpdateCursor maps the pixel point into ink space through Overlay and branches on the
 * current overlay mode. The shared fFlagToolTip is switched on in the flag and hyperlink branches
 * and switched off on the page-selection, bubble and fall-through paths.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Microsoft.Ink;
using Math = System.Math;

namespace Garviria.Ink.Scribble {
    public partial class Scribble : Doodle
    {
        private void PerformFitOperation(FitOperation operation) {
            Graphics g = CreateGraphics();
            PixelMapX xmap = new PixelMapX(g);
            PixelMapY ymap = new PixelMapY(g);

            // Fixed padding in page units, added below to any page dimension that differs from the
            // effective stationery minimum.
            int sbGap = 317;
            int pageWidth = Page.Width;
            int pageHeight = Page.Height;
            // The effective minimum is the stationery minimum, raised to the binder's size when a
            // binder is attached.
            int stWidth = Stationery.MinWidth;
            int stHeight = Stationery.MinHeight;
            if (Page.IBinder != null) {
                stWidth = Math.Max(stWidth, Page.IBinder.Width);
                stHeight = Math.Max(stHeight, Page.IBinder.Height);
            }
            // When a dimension equals that minimum, no padding is added, and the scroll bar is
            // subtracted below only if the other axis overflows.
            bool noHWidth = (pageWidth == stWidth);
            bool noVHeight = (pageHeight == stHeight);

            // extra width for scroll bar when no binder present
            if (!noHWidth)
                pageWidth += sbGap;// 727 - 410;

            // extra height for scroll bar when no binder present
            if (!noVHeight)
                pageHeight += sbGap;// 727 - 410;

            // extra width and height for scroll bar when binder present
            Size sbSize = new Size(
                xmap.P2H(SystemInformation.VerticalScrollBarWidth),
                ymap.P2H(SystemInformation.HorizontalScrollBarHeight));

            // Calculate clientsize (assume no scroll bar present).
            int clientWidthInDoodlePixel = xmap.P2H(ClientSize.Width + (fVScrollVisible ? (SystemInformation.VerticalScrollBarWidth - 2) : 0) - 2);
            // The visible scroll bars' size is added back, so both values measure the client area
            // as if no scroll bar were shown.
            int clientHeightInDoodlePixel = ymap.P2H(ClientSize.Height + (fHScrollVisible ? (SystemInformation.HorizontalScrollBarHeight - 2) : 0) - 2);

            // Preliminary ratios
            float pwr = clientWidthInDoodlePixel / (float)pageWidth;
            // Preliminary ratio, for example a client width of 1000 and a page width of 2000 gives
            // pwr 0.5.
            float phr = clientHeightInDoodlePixel / (float)pageHeight;

            // Reduce x scale if the y needs to scroll
            if (!noHWidth || clientHeightInDoodlePixel < pwr * pageHeight) {
                // Remove size of vertical scrollbar and redo.
                clientWidthInDoodlePixel -= sbSize.Width;
                // At pwr 0.5 a 2000-high page needs 1000 units, and a client height of 800 is
                // less, so a vertical bar will appear and its width is removed before recomputing.
                pwr = clientWidthInDoodlePixel / (float)pageWidth;
            }

            // Reduce y scale if the x needs to scroll
            if (!noVHeight || clientWidthInDoodlePixel < phr * pageWidth) {
                // Remove size of horizontal scrollbar and redo.
                clientHeightInDoodlePixel -= sbSize.Height;
                // This check uses the client width as already reduced above, so the vertical bar
                // decision feeds into the horizontal one.
                phr = clientHeightInDoodlePixel / (float)pageHeight;
            }

            // Check zeros
            if (pwr <= 0 || (pageWidth == 0 && stWidth == 0))
                pwr = 1;
            // A non-positive ratio, for example a client smaller than the scroll bar, falls back
            // to a zoom of 1.
            if (phr <= 0 || (pageHeight == 0 && stHeight == 0))
                phr = 1;

            float ratio;
            // Without a binder, fit-width and fit-height never zoom above 1. With a binder they
            // may enlarge. The default fits the whole page by taking the smaller ratio.
            switch (operation) {
                case FitOperation.Width:
                    if (Page.IBinder == null) 
                        pwr = Math.Min(pwr, 1);
                    ratio = pwr;
                    break;
                case FitOperation.Height:
                    if (Page.IBinder == null) 
                        phr = Math.Min(phr, 1);
                    ratio = phr;
                    break;
                default:
                    ratio = Math.Min(pwr, phr);
                    break;
            }
            // Scrolling returns to the top-left corner before the new zoom is applied.
            ScrollPosition = new Point(0, 0);
            SetZoom(ratio);
        }

        protected override void UpdateCursor(int x, int y) {
            if (fWaitCursor)
                Cursor = Cursors.WaitCursor;
            // A page selection always shows the arrow, hides the tooltip and skips every
            // mode-specific cursor.
            if (Selection is PageSelection) {
                Cursor = Cursors.Arrow;
                if (fFlagToolTip.Active)
                    fFlagToolTip.Active = false;
                return;
            }
            Point pt = Overlay.PixelToInkSpace(new Point(x, y));
            if ((Overlay.CurrentMode is MouseMode) || (Overlay.CurrentMode is LassoMode)) {
                // A bubble's resize handle or column edge gets the horizontal sizing cursor, and
                // the rest of the bubble gets the move cursor.
                BubbleInfo bubble = BubbleHitTest(pt.X, pt.Y);
                if (bubble != null) {
                    if (bubble.SizeHit || bubble.ColumnHit != -1)
                        Cursor = Cursors.SizeWE;
                    else
                        Cursor = Cursors.SizeAll;
                    if (fFlagToolTip.Active)
                        fFlagToolTip.Active = false;
                    return;
                }
                // Elements are searched from the last in the list backward, stopping at the first
                // flag hit. For text, each paragraph whose adorned box contains the point is
                // tested, and a hit selects that whole paragraph from its start cursor to its end
                // cursor.
                if (OverFlag()) {
                    Flag flag = null;
                    GetFlagRectangle(pt.X, pt.Y);
                    for (int i = Page.DrawElements.Count - 1; i >= 0; i--) {
                        DrawElement element = Page.DrawElements[i] as DrawElement;
                        if (element is TextElement) {
                            TextElement text = element as TextElement;
                            for (int p = 0; p < text.Paragraphs; p++) {
                                if (text.GetParagraphBoundingBoxWithAdornments(p).Contains(pt)) {
                                    flag = text.HitTestParagraphFlag(p, pt);
                                    if (flag != null) {
                                        int start = text.GetStartOfParagraphCursor(p);
                                        int end = text.GetEndOfParagraphCursor(p);
                                        ElementSelection.CreateSelection(Page,
                                            text,
                                            start,
                                            end
                                            );
                                        // This break leaves only the paragraph loop, and the check
                                        // below then leaves the element loop.
                                        break;
                                    }
                                }
                            }
                        } else {
                            flag = element.HitTestFlag(pt);
                            if (flag != null)
                            CreateSelection(Selection,
                                null,
                                element
                                );
                        }
                        if (flag != null) break;
                    }
                    if (flag != null) {
                        // The tooltip text is set only when it changes, so repeated mouse moves
                        // over the same flag keep the existing text.
                        if (fFlagToolTip.GetToolTip(this) != flag.TypeName) {
                            fFlagToolTip.SetToolTip(this, flag.TypeName);
                        }
                        if (!fFlagToolTip.Active) {
                            fFlagToolTip.Active = true;
                        }
                    }
                    // The arrow is shown over a flag area even when no element reports a flag.
                    Cursor = Cursors.Arrow;
                    return;
                }
            }
            if (Overlay.CurrentMode is InsertSpaceMode) {
                Cursor = Cursors.HSplit;
            } else if (Overlay.CurrentMode is ColumnSizeMode) {
                Cursor = Cursors.SizeWE;
            } else if (Overlay.CurrentMode is InsertShapeMode) {
                Cursor = Cursors.Cross;
            } else if (Overlay.CurrentMode is SelectionMode) {
                SelectionMode selectmode = Overlay.CurrentMode as SelectionMode;
                // A hand is shown only when the point's text cursor position matches the mode's
                // current cursor over a hyperlink. Otherwise the text cursor is the I-beam.
                if (selectmode.CursorElement != null && OverHyperlink()) {
                    Scale2d scale = GetScale();
                    int cursor = selectmode.CursorElement.GetPointCursor(pt, scale.X, scale.Y);
                    if (selectmode.Cursor == cursor)
                        Cursor = Cursors.Hand;
                    else
                        Cursor = Cursors.IBeam;
                } else {
                    Cursor = Cursors.IBeam;
                }
            } else if ((Overlay.CurrentMode is MouseMode) || (Overlay.CurrentMode is LassoMode)) {
                // The selection is hit-tested with the raw pixel coordinates, while the checks
                // that follow use the ink-space point.
                SelectionHitResult result = HitTestSelection(x, y);
                if (OverTextSelection(pt.X, pt.Y) || OverBinderSelection(pt.X, pt.Y))
                    Cursor = Cursors.Arrow;
                else if (OverHyperlink() && result == SelectionHitResult.None) {
                    // The tooltip shows the hyperlink of the element under the point when it is
                    // non-empty. The hand cursor is shown either way.
                    DrawElement element = Page.DrawElementHitTest(pt);
                    if (element != null) {
                        string hyperlink = GetHyperlink(element, pt);
                        if (hyperlink.Length > 0) {
                            if (fFlagToolTip.GetToolTip(this) != hyperlink) {
                                fFlagToolTip.SetToolTip(this, hyperlink);
                            }
                            if (!fFlagToolTip.Active) {
                                fFlagToolTip.Active = true;
                            }
                        }
                    }
                    Cursor = Cursors.Hand;
                    return;
                } // let the selection determine the mouse cursor on this MouseMode.
                else if (Overlay.CurrentMode is MouseMode &&
                    !Overlay.IsStylusDown) {
                    // In mouse mode with the stylus up, empty space gets the I-beam and a
                    // selection hit leaves the choice to the base class.
                    if (result == SelectionHitResult.None)
                        Cursor = Cursors.IBeam;
                    else
                        base.UpdateCursor(x, y);
                }
                else if (fMoving && !fDragging)
                        Cursor = System.Windows.Forms.Cursor.Current;
                else
                    base.UpdateCursor(x, y);
            } else
                base.UpdateCursor(x, y);
            // Every path that reaches this point leaves the tooltip hidden.
            if (fFlagToolTip.Active)
                fFlagToolTip.Active = false;
        }

        protected override void ScaleCore(float dx, float dy) {
            // Only the horizontal factor scales the zoom, for example a zoom of 1.0 and dx 1.5
            // give 1.5. dy has no effect.
            Zoom = Zoom * dx;
        }

     protected override bool IsInputKey(Keys keyData)
     {
         // These keys and their Shift combinations are reported as input keys, so they reach this
         // control's key handling instead of dialog navigation. Shift with PageUp or PageDown, and
         // all other keys, go to the base class.
         switch (keyData)
         {
	         case Keys.Tab:
	         case Keys.Return:
	         case Keys.Prior:
	         case Keys.Next:
	         case Keys.Left:
             case Keys.Up:
             case Keys.Right:
             case Keys.Down:
		         return true;
	         case Keys.Shift|Keys.Tab:
	         case Keys.Shift|Keys.Return:
             case Keys.Shift|Keys.Left:
             case Keys.Shift|Keys.Up:
             case Keys.Shift|Keys.Right:
	         case Keys.Shift|Keys.Down:
                return true;
         }
         return base.IsInputKey(keyData);
     }

     protected override bool IsInputChar(char charCode)
     {
         // Every character is treated as input for this control.
         return true;
     }

    }
}
