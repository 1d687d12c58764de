using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Windows.Forms;
using Microsoft.Ink;
using Garviria.Common;
using Garviria.Ink;
using Garviria.Ink.Dialogs;
using Garviria.Ink.EditOperations;

namespace Garviria.Ink.Scribble {
    /// <summary>
    /// Public interface to the scribble control.
    /// </summary>
    /// <remarks>
    /// The scribble control is build on top of the Tablet PC editing control
    /// (<see cref="Doodle"/>) to provide a fully functional editor for handwritten
    /// documents.  Among other features, this control provides a common document
    /// model for Tablet PC and non-Tablet PC platforms, as well as public interfaces
    /// to hook in to the undo/redo queues and to manipulate selections.
    /// </remarks>
    /// <seealso cref="Document"/>
    /// <seealso cref="Page"/>
    /// <seealso cref="Edit"/>
    /// <seealso cref="Selection"/>
    /// <seealso cref="Element"/>
    public partial class Scribble : Doodle {

        /// <summary>
        /// Test whether the currently selected element can be ungrouped.
        /// </summary>
        /// <returns>Returns true if the selection holds a group that can be ungrouped, false otherwise.</returns>
        public bool CanUngroup() {

            ElementSelection selection = Selection as ElementSelection;
            // Ungrouping is offered only when exactly one page entry is selected; the element loop
            // then accepts that page if any selected element on it is a group.
            if (selection == null || selection.Count != 1) {
                return false;
            }
            foreach (ElementSelectionPage selpage in selection) {
                foreach (ElementSelectionElement selelem in selpage) {
                    if (selelem.Element is GroupElement) {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Ungroup the currently selected elements.
        /// </summary>
        public void Ungroup() {
            if (CanUngroup()) {
                EditGroups editGroups = new EditGroups(this);
                Selection = editGroups.Ungroup(Selection);
                PushEdit(editGroups);
                EnsureSelectionVisible();
            }
        }

        /// <summary>
        /// Test whether we can apply the specified flag to the currently selected elements.
        /// </summary>
        /// <returns>
        /// Returns true if the specified flag can be applied to the 
        /// selection, false otherwise.
        /// </returns>
        public bool CanApplyFlag() {
            if (Selection is PageSelection || Selection is BinderSelection) {
                return false;
            }
            // With nothing selected, flags can still be applied to the page when it has drawn
            // elements, ink elements, or ink still waiting for analysis.
            if (Selection.IsEmpty && 
                Page.DrawElements.Count == 0 && 
                Page.InkElements.Count == 0 &&
                !Page.AnalysisNeeded) {
                return false;
            }
            return true;
        }
        
        /// <summary>
        /// Apply a flag to the currently selected elements, if possible.
        /// </summary>
        public void ApplyFlag(Flag flag) {            
            if (CanApplyFlag()) {
                // This check counts raw strokes rather than ink elements, so a page whose ink has
                // not yet been analysed into elements and that has no strokes returns without any
                // edit.
                if (Selection.IsEmpty && Page.DrawElements.Count == 0 && Page.Ink.Strokes.Count == 0) {
                    return;
                }
                ScribbleSelection selection = Selection as ScribbleSelection;
                // An empty selection on a page other than the current one is replaced by a
                // whole-page selection of the current page before flagging.
                if (Selection is PageSelection || selection.IsEmpty) {
                    if (Page != (Selection as ScribbleSelection).CursorPage) {
                        selection = CreateSelection(Page) as ScribbleSelection;
                        Selection = selection;
                    }                    
                }
                // The batch groups the flag edit and any selection restore into a single undoable
                // step.
                BeginEditBatch();

                EditFlags applyFlag = new EditFlags(this);
                Selection = applyFlag.Do(Selection, flag);
                PushEdit(applyFlag);

                // selection still points to the earlier, possibly empty, selection; restoring it
                // inside the same batch lets one undo step revert both the flag and the selection
                // change.
                if (selection.IsEmpty) {
                    ChangeSelection changeSelection = new ChangeSelection(this);
                    Selection = changeSelection.Do(Selection, selection);
                    PushEdit(changeSelection);
                }

                EndEditBatch();
                EnsureSelectionVisible();
            }
        }

        /// <summary>
        /// Test whether we can bring the current element to the front of the stack.
        /// </summary>
        /// <returns>Returns true if element can be brought to the front, false otherwise.</returns>
        public bool CanBringElementsToFront() {
            return !Selection.IsEmpty && 
                Selection is ElementSelection && 
                (Selection as ElementSelection).Count == 1;
        }

        /// <summary>
        /// Test whether we can send the current element to the back of the stack.
        /// </summary>
        /// <returns>Returns true if element can be sent to the back, false otherwise.</returns>
        public bool CanSendElementsToBack() {
            return !Selection.IsEmpty && 
                Selection is ElementSelection && 
                (Selection as ElementSelection).Count == 1;
        }

        /// <summary>
        /// Bring the currently selected elements to the front, if possible.
        /// </summary>
        public void BringElementsToFront() {
            if (CanBringElementsToFront()) {
                OrderElements orderElements = new OrderElements(this);
                orderElements.BringToFront(Selection as ElementSelection);
                PushEdit(orderElements);
            }
        }
        
        /// <summary>
        /// Send the currently selected elements to the back, if possible.
        /// </summary>
        public void SendElementsToBack() {
            if (CanSendElementsToBack()) {
                OrderElements orderElements = new OrderElements(this);
                orderElements.SendToBack(Selection as ElementSelection);
                PushEdit(orderElements);
            }
        }

        /// <summary>
        /// Test whether we can convert the currently selected elements to text.
        /// </summary>
        /// <returns>Returns true if elements can be converted to text, false otherwise.</returns>
        public bool CanConvertToText() {
            // A page selection or empty selection converts the whole page; for element selections,
            // either raw strokes or an automatic group is enough.
            if (Selection is PageSelection || Selection.IsEmpty) {
                return true;
            }
            if (Selection is ElementSelection) {
                foreach (ElementSelectionPage selpage in Selection as ElementSelection) {
                    if (selpage.GetStrokes().Count > 0) {
                        return true;
                    } else {
                        foreach (ElementSelectionElement selelem in selpage) {
                            if (selelem.Element is GroupElement &&
                                (selelem.Element as GroupElement).Automatic) {
                                return true; 
                            }
                        }
                    }
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// Convert the currently selected elements to text, replacing ink with text.
        /// </summary>
        public void ConvertToText() {
            if (CanConvertToText()) {
                if (Selection.IsEmpty && (Selection as ScribbleSelection).CursorPage.Ink.Strokes.Count == 0) {
                    return; // an absence of ink can't be converted to text
                }

                fWaitCursor = true;
                Point pt = PointToClient(Cursor.Position);
                UpdateCursor(pt.X, pt.Y);

                // Recognition results come from background analysis, so conversion has to wait for
                // it to finish; the wait cursor is shown first because this can take a while.
                Document.WaitForBackgroundAnalysis();
                 
                // An empty selection on another page is replaced by a selection of the current
                // page so that this page gets converted.
                if (Selection.IsEmpty && Page != (Selection as ScribbleSelection).CursorPage) {
                    Selection = 
                        CreateSelection(Page);
                }                

                ConvertToText conversion = new ConvertToText(this);
                Selection = conversion.Do(Selection);
                PushEdit(conversion);
                EnsureSelectionVisible();
                fWaitCursor = false;
                pt = PointToClient(Cursor.Position);
                UpdateCursor(pt.X, pt.Y);
            }
        }

        /// <summary>
        /// Increase the zoom level to the next available level, if possible.
        /// </summary>
        public void ZoomIn() {
            // fZoomLevels must be in ascending order. ZoomIn moves to the first level above the
            // current zoom, so a zoom between levels snaps up to the next one.
            if (Zoom < fZoomLevels[fZoomLevels.Length - 1]) {
                for (int i = 0; i < fZoomLevels.Length; ++i) {
                    if (fZoomLevels[i] > Zoom) {
                        Zoom = fZoomLevels[i];
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Decrease the zoom level to the next lowest level, if possible.
        /// </summary>
        public void ZoomOut() {
            // Scans downward for the largest level below the current zoom; for example, levels 50,
            // 100, 200 at zoom 150 give 100.
            if (Zoom > fZoomLevels[0]) {
                for (int i = (fZoomLevels.Length - 1); i >= 0; --i) {
                    if (fZoomLevels[i] < Zoom) {
                        Zoom = fZoomLevels[i];
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Display formatting properties available for the current selection.
        /// </summary>
        public void Format() {
            SelectionTypes types = (Selection as ScribbleSelection).SelectionTypes;
            
            // The selection is kept visible while the dialog is open and the earlier setting is
            // restored at the end whatever the result.
            bool oldHideSelection = HideSelection;
            HideSelection = false;
            Command command = null;
            DialogResult result;
            switch(types) {
                case SelectionTypes.Ink: {
                    FormatInk dlg = new FormatInk();
                    dlg.WritingInstruments = fWritingInstruments;
                    dlg.Colors = fColorCollection;
                    FormatCommand cmd = new FormatCommand();
                    GetCommandStatus(cmd);
                    dlg.Format = cmd.State;
                    fInModalDialog = true;
                    result = dlg.ShowDialog(this);
                    fInModalDialog = false;
                    cmd.State = dlg.Format;
                    command = cmd;
                    break;
                }
                case SelectionTypes.Shape: {
                    FormatShape dlg = new FormatShape();
                    dlg.Colors = fColorCollection;
                    FormatCommand cmd = new FormatCommand();
                    GetCommandStatus(cmd);
                    dlg.Format = cmd.State;
                    fInModalDialog = true;
                    result = dlg.ShowDialog(this);
                    fInModalDialog = false;
                    cmd.State = dlg.Format;
                    command = cmd;
                    break;
                }
                case SelectionTypes.None:
                case SelectionTypes.Text:
                case SelectionTypes.Ink | SelectionTypes.Text:
                case SelectionTypes.Ink | SelectionTypes.Shape:
                case SelectionTypes.Ink | SelectionTypes.Text | SelectionTypes.Shape:
                case SelectionTypes.Page:
                default: {
                    FormatCommand cmd = new FormatCommand();
                        GetCommandStatus(cmd);
                    Format format = cmd.State;
                    FormatFont dlg = new FormatFont();
                    dlg.Style = format.Style;
                    dlg.Baseline = format.Baseline;
                    dlg.Color = format.Color;
                    dlg.Colors = fColorCollection;
                    dlg.FontName = format.FontName;
                    dlg.FontSize = format.FontSize;
                    // The link flag is cleared from the mask so the font dialog never edits
                    // hyperlinks; those are handled by EditHyperlink.
                    dlg.Mask = format.Mask & ~FormatFlags.Link;
                    fInModalDialog = true;
                    result = dlg.ShowDialog(this);
                    fInModalDialog = false;
                        if (result == DialogResult.OK) {
                            format.Style = dlg.Style;
                            format.Baseline = dlg.Baseline;
                            format.Color = dlg.Color;
                            format.FontName = dlg.FontName;
                        format.FontSize = dlg.FontSize;
                        format.Mask = dlg.Mask;
                        cmd.State = format;
                        command = cmd;
                    }
                    break;
                }
            }

            // The ink and shape dialogs always set command, so the OK result is what prevents a
            // cancelled dialog from taking effect.
            if (result == DialogResult.OK && command != null) {
                ExecuteCommand(command);
            }
            HideSelection = oldHideSelection;
        }
        
        /// <summary>
        /// Test whether we can edit, add, or remove a hyperlink on the current selection.
        /// </summary>
        /// <returns>Returns true if the associated hyperlink can be manipulated, false otherwise.</returns>
        public bool CanEditHyperlink() {
            ScribbleSelection selection = Selection as ScribbleSelection;
            // A text cursor element is enough to edit a link; otherwise only a page selection or
            // empty selection qualifies.
            if (selection.CursorElement != null) {
                return true;
            }
            if (Selection is PageSelection || selection.IsEmpty) {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Associate a hyperlink with the current selection, if possible.
        /// </summary>
        public void EditHyperlink() {
            if (!CanEditHyperlink()) {
                return;
            }

            string text = "";
            string link = "";
            ScribbleSelection selection = Selection as ScribbleSelection;
            if (Selection is PageSelection || Page != selection.CursorPage) {
                selection = CreateSelection(Page) as ScribbleSelection;
                Selection = selection;
            }
            if (selection.CursorElement != null) {
                TextElement textElement = selection.CursorElement;
                if (selection is ElementSelection) {
                    // Only the first page and first element of the selection are read; with more
                    // than one range on that element, placeholder text stands in for the real
                    // text.
                    ElementSelectionElement selelem = (selection as ElementSelection)[0][0];
                    int start = Math.Min(selelem[0].Anchor, selelem[0].Cursor);
                    int length = Math.Abs(selelem[0].Anchor - selelem[0].Cursor);
                    if (selelem.Count == 1) {
                        text = textElement.GetTextRange(start, length).PlainText;
                    } else {
                        text = Strings.Load("SelectedText");
                    }
                    Format format = textElement.GetCursorFormat(start, length);
                    if (format.LinkValid) {
                        link = format.Link;
                    }
                } else {
                    int characterIndex = textElement.GetCursorCharacter(selection.Cursor).Index;

                    Format format = textElement.GetCharacterFormat(characterIndex);
                    if (format.Link != null && format.Link.Length > 0) {
                        
                        // Expand range to union of matching hyperlinks

                        int startChar = characterIndex;
                        while (true) {
                            // Walks left until a character with a different link is found, then
                            // steps back onto the last matching one; it stops at index 0 when the
                            // link starts the text.
                            if (textElement.GetCharacterFormat(startChar).Link != format.Link) {
                                ++startChar;
                                break;
                            }
                            if (startChar == 0) {
                                break;
                            }
                            --startChar;
                        }

                        int endChar = characterIndex;
                        while (true) {
                            // Walks right the same way, stopping at the last character of the
                            // element.
                            if (textElement.GetCharacterFormat(endChar).Link != format.Link) {
                                --endChar;
                                break;
                            }
                            if (endChar == textElement.Characters - 1) {
                                break;
                            }
                            ++endChar;
                        }

                        // trim trailing line breaks

                        int start = textElement.GetStartOfCharacterCursor(startChar);
                        // The end of the character's cursor range is inclusive, hence plus one to
                        // make it exclusive.
                        int end = textElement.GetEndOfCharacterCursor(endChar) + 1;
                        // Trailing line breaks are kept out of the link range, so the display text
                        // and the new selection end before them.
                        while (end > 0 && (textElement[end-1] == '\r' || textElement[end-1] == '\n')) {
                            --end;
                        }

                        text = textElement.GetTextRange(start, end - start).PlainText;
                        link = format.Link;
                        Selection = ElementSelection.CreateSelection(selection.CursorPage, textElement, start, end);
                    }
                }
            }

            EditHyperlink dlg = new EditHyperlink();
            if (Selection.IsEmpty) {
                dlg.Text = Strings.Load("InsertHyperlink");
            } else {    
                dlg.Text = Strings.Load("EditHyperlink");
            }
            dlg.DisplayText = text;
            dlg.Url = link;
            fInModalDialog = true;
            DialogResult result = dlg.ShowDialog(this);
            fInModalDialog = false;
            switch (result) {
                case DialogResult.OK: {
                    // Empty display text with OK does nothing, including leaving any existing link
                    // unchanged.
                    if (dlg.DisplayText.Length > 0) {
                        BeginEditBatch();
                        // The placeholder text means the user kept a multi-range selection, so the
                        // text is left alone and only the link is applied.
                        if (dlg.DisplayText != Strings.Load("SelectedText")) {
                            if (!(StylusMode is MouseMode)) {
                                StylusMode = new MouseMode();
                            }
                            if (!Selection.IsEmpty) {
                                EditElements eraseSelection = new EditElements(this);
                                Selection = eraseSelection.Delete(Selection);
                                PushEdit(eraseSelection);
                            }
                            EditElements changeText = new EditElements(this);
                            Selection = changeText.Insert(Selection, TextElement.CreateTextRangeFromPlainText(dlg.DisplayText, fCurrentAttributes, 0, 0));

                            PushEdit(changeText);
                            TextElement textElement = (Selection as ScribbleSelection).CursorElement;
                            int cursor = (Selection as ScribbleSelection).Cursor;
                            ChangeSelection changeSelection = new ChangeSelection(this);
                            // The inserted text ends at the cursor, so it starts
                            // DisplayText.Length characters earlier; reselecting it makes the link
                            // apply to exactly that text.
                            Selection = changeSelection.Do(Selection, ElementSelection.CreateSelection((Selection as ScribbleSelection).CursorPage, textElement, cursor - dlg.DisplayText.Length, cursor));
                            PushEdit(changeSelection);
                        }
                        FormatCommand cmd = new FormatCommand();
                        cmd.State.Link = dlg.Url;
                        ExecuteCommand(cmd);
                        EndEditBatch();
                    }
                    break;
                }
                // Abort from the dialog removes the link by applying an empty link value.
                case DialogResult.Abort: {
                    FormatCommand cmd = new FormatCommand();
                    cmd.State.Link = "";
                    ExecuteCommand(cmd);
                    break;
                }
            }
        }

        /// <summary>
        /// Get whether the control is waiting on a modal dialog.
        /// </summary>
        /// <value>
        /// Returns true if this control is in the middle of showing a modal dialog, false otherwise.
        /// </value>
        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual bool InModalDialog {
            get {
                return fInModalDialog;
            }
        }
        
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            this.fFlagToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // fFlagToolTip
            // 
            this.fFlagToolTip.Active = false;
            //
            // Scribble
            // 
            this.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.fFlagToolTip.SetToolTip(this, "XXXX");
            this.ResumeLayout(false);
        }

        #region External Interface

        /// <inheritdoc/>
        public override ISite Site {
            set { 
                base.Site = value;
                if (DesignMode) {
                    // Background analysis is stopped in the designer as soon as a design-mode site
                    // is assigned.
                    Document.StopBackgroundAnalysis();
                }
            }
            get { 
                return base.Site; 
            }
        }

        #endregion 
        #region Rendering

        /// <inheritdoc/>
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);

            // mark off any column that is being resized with a drag rectangle
            if (Overlay.CurrentMode is ColumnSizeMode) {
                ColumnSizeMode mode = Overlay.CurrentMode as ColumnSizeMode;
                // The HDC must be released before the Graphics object is used again, so GetHdc and
                // ReleaseHdc stay paired around the GDI call.
                IntPtr hdc = e.Graphics.GetHdc();
                Rectangle columnRect = mode.ColumnRectangle;
                Rectangle dragRect = InkSpaceToPixel(columnRect);
                Win32.RECT rect = new Win32.RECT();
                rect.left = dragRect.Left;
                rect.top = dragRect.Top;
                rect.right = dragRect.Right;
                rect.bottom = dragRect.Bottom;
                // DrawFocusRect uses XOR, so drawing the same rectangle again erases it.
                Win32.DrawFocusRect(hdc, ref rect);
                e.Graphics.ReleaseHdc(hdc);
            }
        }

        /// <inheritdoc/>
        protected override void PaintBackground(PaintEventArgs e) {
            base.PaintBackground(e);

            Size documentSize = Page.Size;

            // when scaling the region of a page we paint, use the full page size
            // since the BitBlt can blit the entire scaled region when the offset matrix
            // is set correctly
            
            StationeryRenderer renderer = new StationeryRenderer(Page.Stationery, Document.Date);
            // The stationery title is drawn only on the first page and only when enabled.
            renderer.RenderTitle = RenderStationeryTitle && PageIndex == 0;
            renderer.Draw(e.Graphics, e.ClipRectangle, documentSize);
                    
            if (Page.IBinder != null) {
                Matrix m = e.Graphics.Transform;
                int dpix = (int)e.Graphics.DpiX;
                int dpiy = (int)e.Graphics.DpiY;

                // xscale is device pixels per ink unit times ink units per pixel; 1.0 means the
                // page is drawn at one pixel per pixel. Above 1 the binder is drawn directly,
                // because a cached bitmap would need upscaling.
                float xscale = m.Elements[0] * (2540.0f / dpix);
                float yscale = m.Elements[3] * (2540.0f / dpiy);

                if (xscale > 1 || yscale > 1) {
                    BinderSelection selection = Selection as BinderSelection;
                    // When a binder range is selected on this page, its anchor and cursor points
                    // are passed so the selection gets drawn; otherwise empty points mean nothing
                    // is highlighted.
                    if (selection != null && selection.CursorPage == Page) {
                        Page.IBinder.Draw(e.Graphics, e.ClipRectangle, selection.AnchorPoint, selection.CursorPoint);
                    } else {
                        Page.IBinder.Draw(e.Graphics, e.ClipRectangle, Point.Empty, Point.Empty);
                    }
                } else if (Selection is BinderSelection && (Selection as BinderSelection).CursorPage == Page) {
                    BinderSelection selection = Selection as BinderSelection;
                    Page.IBinder.Draw(e.Graphics, e.ClipRectangle, selection.AnchorPoint, selection.CursorPoint);
                } else if (!Page.Stationery.IsBlank) {
                    Page.IBinder.Draw(e.Graphics, e.ClipRectangle, Point.Empty, Point.Empty);
                } else {      
                    // When scaling, we need to know what part of the offscreen buffer is updated so we can draw
                    // a 1 inch picture and scale it (which is the cost of doing transparency since drawing transforms
                    // apparently don't honor alpha blending).
                    
                    e.Graphics.Transform = new Matrix();
                    // Elements[4] and Elements[5] are the translation part of the original
                    // transform, and they become the blit's destination offset.
                    Point shift = new Point((int)m.Elements[4], (int)m.Elements[5]);
                    IntPtr hdcOutput = e.Graphics.GetHdc();
                    IntPtr hdcBuffer = Win32.CreateCompatibleDC(hdcOutput);
                    // The cached bitmap is rebuilt only when the binder object or either scale
                    // factor changes; otherwise earlier pixels are reused. Scale factors are
                    // compared as exact floats, so any change in zoom causes a rebuild.
                    if (Page.IBinder != fCachedBinder || xscale != fCachedBinderScaleX || yscale != fCachedBinderScaleY) {
                        if (fCachedBinderBitmap != IntPtr.Zero) {
                            Win32.DeleteObject(fCachedBinderBitmap);
                            fCachedBinderBitmap = IntPtr.Zero;
                        }
                        // Binder size is in ink units (2540 per inch). Example: a width of 21590
                        // at xscale 1 and 96 dpi gives 21590 * 96 / 2540 = 816 pixels.
                        fCachedBinderBitmap = Win32.CreateCompatibleBitmap(hdcOutput, (int)(Page.IBinder.Width * xscale * dpix / 2540), (int)(Page.IBinder.Height * yscale * dpiy / 2540));
                        // The first SelectObject puts the new bitmap into the memory DC and hands
                        // back the DC's previous bitmap, so the field briefly holds that previous
                        // one; the second SelectObject below swaps them back. The calls must stay
                        // paired or the cached bitmap is left selected into a DC that gets
                        // deleted.
                        fCachedBinderBitmap = Win32.SelectObject(hdcBuffer, fCachedBinderBitmap);
                        using (Graphics tempGraphics = Graphics.FromHdc(hdcBuffer)) {
                            tempGraphics.ScaleTransform(xscale * tempGraphics.DpiX / 2540, yscale * tempGraphics.DpiY / 2540);
                            Color c = this.BackColor;
                            // Only a solid stationery background fills the cache; any other style
                            // falls back to the control's BackColor.
                            if (Page.Stationery.BackgroundColorStyle == StationeryColorStyle.Solid) {
                                c = Page.Stationery.BackgroundColor;
                            }
                            tempGraphics.FillRectangle(new SolidBrush(c), 0, 0, Page.IBinder.Width, Page.IBinder.Height);
                            Page.IBinder.Draw(tempGraphics, new Rectangle(new Point(0, 0), new Size(Page.IBinder.Width, Page.IBinder.Height)),
                                Point.Empty, Point.Empty);
                        }                    
                        fCachedBinderBitmap = Win32.SelectObject(hdcBuffer, fCachedBinderBitmap);
                        fCachedBinder = Page.IBinder;
                        fCachedBinderScaleX = xscale;
                        fCachedBinderScaleY = yscale;
                    }
                    // Clip rectangle converted from ink units to cached-bitmap pixels using the
                    // same factor as the bitmap size, so source coordinates line up with the
                    // cache.
                    Rectangle clipRect = Rectangle.FromLTRB((int)(e.ClipRectangle.X * xscale * dpix / 2540), (int)(e.ClipRectangle.Y * yscale * dpiy / 2540),
                                                            (int)(e.ClipRectangle.Right * xscale * dpix / 2540), (int)(e.ClipRectangle.Bottom * yscale * dpiy / 2540));
                    // Truncation to int can drop a partly invalidated edge pixel; growing by one
                    // pixel on each side covers it.
                    clipRect.Inflate(1, 1); // we need to round up in case there were partially invalidated pixels

                    // Select the cached bitmap into the fresh memory DC for the blit, then swap
                    // the previous bitmap back afterwards so the cached handle outlives DeleteDC
                    // and can be reused on the next paint.
                    fCachedBinderBitmap = Win32.SelectObject(hdcBuffer, fCachedBinderBitmap);
                    Win32.BitBlt(hdcOutput, clipRect.X + shift.X, clipRect.Y + shift.Y, clipRect.Width, clipRect.Height, 
                        hdcBuffer, clipRect.X, clipRect.Y, 13369376); // SRCCOPY
                    fCachedBinderBitmap = Win32.SelectObject(hdcBuffer, fCachedBinderBitmap);
                    Win32.DeleteDC(hdcBuffer);
                    e.Graphics.ReleaseHdc(hdcOutput);                    
                }
            }
        }
        #endregion
    }
}
