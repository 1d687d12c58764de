/*
 * Adds the editing commands of the Scribble ink canvas: inserting, deleting, moving, copying and
 * pasting pages; inserting, formatting, grouping, moving, rotating and deleting elements; copying
 * as text; inserting pictures; find; and scrolling to keep the caret in view. Most commands follow
 * the same pattern: build an operation object bound to this control, run it on the current
 * Selection, store the selection it returns, record it with PushEdit, and finish with
 * EnsureSelectionVisible. Commands with several steps are placed between BeginEditBatch and
 * EndEditBatch. The methods share the Selection, the caret in fCaretPlacement, the caret text
 * attributes in fCurrentAttributes and fNowhereAttributes, and the last find result in
 * fFindCursor.
 */
namespace Garviria.Ink.Scribble
{
    using Microsoft.Ink;
    using System;
    using System.Collections;
    using System.ComponentModel.Design;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Drawing.Imaging;
    using System.Drawing.Text;
    using System.Windows.Forms;    
    using Garviria.Ink;
    using Garviria.Ink.Dialogs;
    using Garviria.Ink.EditOperations;


    public partial class Scribble : Doodle
    {
        /// <summary>
        /// Inserts one blank page before index, using the count overload.
        /// </summary>
        public void InsertPage( int index )
        {
            InsertPages( index, 1 );
        }

        public void InsertPage( int index, Page page )
        {
            InsertPages( index, new Page[] { page } );
        }

        /// <summary>
        /// Every new page gets the Stationery of the page being shown, so inserted pages look like
        /// the current page.
        /// </summary>
        public void InsertPages( int index, int count )
        {
            ArrayList newPages = new ArrayList();
            for ( int i = 0; i < count; i++ )
            {
                Page newPage = new Page( Document, fPage.Stationery );
                newPages.Add( newPage );
            }
            InsertPages( index, (Page[]) newPages.ToArray( typeof( Page ) ) );
        }

        /// <summary>
        /// Every page insertion ends here. EditPages.Insert gives back the selection to use after
        /// the insert, and PushEdit records the operation.
        /// </summary>
        public void InsertPages( int index, Page[] pages )
        {
            Selection oldSelection = this.Selection;
            EditPages editOperation = new EditPages( this );
            this.Selection = editOperation.Insert( Selection, index, pages );
            PushEdit( editOperation );

            EnsureSelectionVisible();

            // PageIndex is read after the insert and the scroll. During a drag the old selection
            // is put back, and PageIndex is then set again to this saved value, so the view stays
            // on the same page even though the selection changes.
            int pageIndex = PageIndex;
            if ( fDragging )
            {
                this.Selection = oldSelection;
                PageIndex = pageIndex;
            }
        }


        public void DeletePage( int index )
        {
            DeletePages( new int[] { index } );
        }

        /// <summary>
        /// Array.Sort sorts the caller's array in place. Pages are collected in ascending index
        /// order, and an index that is out of range throws when Document.Pages is read.
        /// </summary>
        public void DeletePages( int[] indexes )
        {
            Array.Sort( indexes );

            ArrayList pages = new ArrayList();
            foreach ( int i in indexes )
            {
                pages.Add( Document.Pages[ i ] );
            }

            // An empty index array makes no edit and does not scroll.
            if ( pages.Count > 0 )
            {
                EditPages editOperation = new EditPages( this );
                Selection = editOperation.Delete( CreateSelection( (Page[]) pages.ToArray( typeof( Page ) ) ) );
                PushEdit( editOperation );

                EnsureSelectionVisible();
            }
        }


        public void MovePage( int sourceIndex, int destinationIndex )
        {
            MovePages( new int[] { sourceIndex }, destinationIndex );
        }

        /// <summary>
        /// Moves the pages by deleting them and inserting them again at a destination index that is
        /// adjusted for the pages removed before it. All steps sit in one edit batch.
        /// </summary>
        public void MovePages( int[] sourceIndexes, int destinationIndex )
        {
            Array.Sort( sourceIndexes );

            ArrayList sourcePages = new ArrayList();
            foreach ( int sourceIndex in sourceIndexes )
            {
                Page page = Document.Pages[ sourceIndex ];
                sourcePages.Add( page );

                // Each source page that lies before the destination shifts the destination down by
                // one, because removing it moves later pages up. Example: sources 1 and 3 with
                // destination 5; source 1 gives 4, and source 3 is less than 4, so it gives 3.
                if ( sourceIndex < destinationIndex )
                {
                    destinationIndex = Math.Max( 0, destinationIndex - 1 );
                }
            }

            Page localPage = Document.Pages[ sourceIndexes[ 0 ] ];

            // The selection is first moved onto the first source page and recorded as an edit in
            // the same batch, so the delete and the insert both start from that page.
            BeginEditBatch();

            ChangeSelection changeSelectionOperation = new ChangeSelection( this );
            changeSelectionOperation.Do( Selection, CreateSelection( new Page[] { localPage } ) );
            PushEdit( changeSelectionOperation );

            // The Page objects are collected again in sorted order. The same objects then go back
            // in after DeletePages has taken them out of the document.
            Array.Sort( sourceIndexes );
            sourcePages.Clear();
            foreach ( int sourceIndex in sourceIndexes )
            {
                Page page = Document.Pages[ sourceIndex ];
                sourcePages.Add( page );
            }

            if ( sourceIndexes.Length > 0 )
            {
                // DeletePages pushes its own EditPages operation inside this batch, and the insert
                // below pushes another one.
                DeletePages( sourceIndexes );

                EditPages editPagesOperation = new EditPages( this );
                this.Selection = editPagesOperation.Insert( this.Selection, destinationIndex, (Page[]) sourcePages.ToArray( typeof( Page ) ) );
                PushEdit( editPagesOperation );
            }

            EndEditBatch();

            EnsureSelectionVisible();
        }

        /// <summary>
        /// Indexes outside 0..Count-1 are skipped without error. Pages are added in the order the
        /// caller gives, and duplicates are kept.
        /// </summary>
        public IDataObject CopyPages( int[] indexes )
        {
            ArrayList pages = new ArrayList();

            foreach ( int index in indexes )
            {
                if ( index >= 0 && index < Document.Pages.Count )
                {
                    pages.Add( Document.Pages[ index ] );
                }
            }

            // The result is null when no index was valid, so callers must check for null before
            // using it.
            return ( pages.Count == 0 ) ?
                null :
                EditPages.Copy( CreateSelection( pages.ToArray( typeof( Page ) ) as Page[] ) );
        }


        public bool CanPastePages( IDataObject data )
        {
            return EditPages.CanPaste( data );
        }

        /// <summary>
        /// A paste inserts before Document.Pages[index]. An index at or past the end can't name
        /// such a page, so it is moved onto the last page and fixed afterward inside a batch.
        /// </summary>
        public void PastePages( IDataObject data, int index )
        {
            if ( CanPastePages( data ) )
            {
                // Example: with 3 pages and index 3, move is true and index becomes 2.
                bool move = index >= Document.Pages.Count;
                if ( move )
                {
                    BeginEditBatch();
                    index = Math.Max( 0, index - 1 );
                }

                // oldCount is kept so the number of pasted pages is known afterward. Continuing
                // the example, pasting 2 pages gives 5 pages, so the old last page is now at 2 + 5
                // - 3 = 4, and MovePage(4, 2) gives the order 0, 1, old last, pasted, pasted.
                int oldCount = Document.Pages.Count;
                EditPages editOperation = new EditPages( this );
                Selection = editOperation.Paste( CreateSelection( Document.Pages[ index ] ), data );
                PushEdit( editOperation );

                if ( move )
                {
                    // The page that was last before the paste now follows the pasted pages, because
                    // they went in before it. Moving it to index puts it back before them.
                    MovePage( index + Document.Pages.Count - oldCount, index );

                    EndEditBatch();
                }

                EnsureSelectionVisible();
            }
        }


        /// <summary>
        /// A null element is ignored.
        /// </summary>
        public void InsertElement( DrawElement element )
        {
            if ( element != null )
            {
                // If the whole page is selected, or the caret is on a different page from the one
                // shown, the selection is reset to a caret on the shown page, so the element goes
                // onto the visible page.
                if ( Selection is PageSelection || Page != ( Selection as ScribbleSelection ).CursorPage )
                {
                    Selection = CreateSelection( Page );
                }

                EditElements insertOperation = new EditElements( this );
                // Inserting at DrawElements.Count places the element after every draw element
                // already on the cursor page.
                Selection = insertOperation.Insert( Selection, ( Selection as ScribbleSelection ).CursorPage.DrawElements.Count, new DrawElement[] { element } );
                PushEdit( insertOperation );

                EnsureSelectionVisible();
            }
        }


        /// <summary>
        /// Formatting has two effects. With an empty selection it changes the attributes for what
        /// is written next, and with selected elements, or a caret inside an element, it runs a
        /// FormatElements edit. A caret inside a text element gets both.
        /// </summary>
        public override void Format( Format format )
        {
            // fNowhereAttributes is kept unless the text branch below builds new attributes. It is
            // saved only when updateAttributes is true.
            TextAttributes newAttributes = fNowhereAttributes;
            bool updateAttributes = false;

            if ( Selection is PageSelection )
            {
                Selection = CreateSelection( Page );
            }

            if ( Selection.IsEmpty )
            {
                if ( Page != ( Selection as ScribbleSelection ).CursorPage )
                {
                    Selection = CreateSelection( Page );
                }

                // In a writing-instrument mode only the color applies, and it changes the default
                // drawing attributes used for new ink. Font, list, link, baseline and alignment
                // settings are ignored.
                if ( Overlay.CurrentMode is WritingInstrumentMode )
                {
                    if ( format.ColorValid )
                    {
                        Overlay.DefaultDrawingAttributes.Color = format.Color;
                    }
                }
                else
                {
                    // The new caret attributes start from the font and color currently in effect,
                    // and only the parts the Format marks as valid are replaced.
                    Font font = fCurrentAttributes.Font;
                    Color color = fCurrentAttributes.Color;

                    if ( format.ColorValid )
                    {
                        color = format.Color;
                    }

                    if ( format.FontNameValid )
                    {
                        FontFamily family;
                        // The FontFamily constructor throws ArgumentException for a family it
                        // can't find. The generic sans-serif family is used in that case, so
                        // formatting still goes ahead.
                        try
                        {
                            family = new FontFamily( format.FontName );
                        }
                        catch ( ArgumentException )
                        {
                            family = new FontFamily( GenericFontFamilies.SansSerif );
                        }

                        // GetSafeFontStyle is passed the family and the wanted style each time a
                        // Font is built. The point size is kept when only the family changes.
                        font = new Font( family, font.SizeInPoints, Garviria.Ink.Format.GetSafeFontStyle( family, font.Style ) );
                    }

                    if ( format.FontSizeValid )
                    {
                        font = new Font( font.FontFamily, format.FontSize, Garviria.Ink.Format.GetSafeFontStyle( font.FontFamily, font.Style ) );
                    }

                    if ( ( format.Mask & FormatFlags.AllStyles ) != 0 )
                    {
                        // Style bits inside Mask come from format.Style, and the rest come from
                        // the current font. Example: current style Bold and format Italic. With
                        // Mask covering Bold and Italic the result is Italic alone; with Mask
                        // covering only Italic it is Bold and Italic.
                        FontStyle style = (FontStyle) ( ( (int) format.Style & (int) format.Mask ) | ( (int) font.Style & ~(int) format.Mask ) );
                        font = new Font( font.FontFamily, font.SizeInPoints, Garviria.Ink.Format.GetSafeFontStyle( font.FontFamily, style ) );
                    }

                    updateAttributes = true;
                    // The new attributes copy fNowhereAttributes and replace the font and color.
                    // The optional list, link, baseline and alignment values are then laid over
                    // them.
                    newAttributes = new TextAttributes( fNowhereAttributes, font, color );

                    if ( format.ListFormatValid )
                    {
                        newAttributes.ListFormat = format.ListFormat;
                    }

                    if ( format.LinkValid )
                    {
                        newAttributes.Link = format.Link;
                    }

                    if ( format.BaselineValid )
                    {
                        newAttributes.Baseline = format.Baseline;
                    }

                    if ( format.AlignmentValid )
                    {
                        newAttributes.Alignment = format.Alignment;
                    }
                }
            }

            // Runs for any element selection, or for a caret inside an element. An empty caret on
            // open page space skips this and only updates the attributes.
            if ( Selection is ElementSelection || ( Selection as ScribbleSelection ).CursorElement != null )
            {
                FormatElements formatOperation = new FormatElements( this );
                Selection = formatOperation.Do( Selection, format );
                PushEdit( formatOperation );

                EnsureSelectionVisible();
            }

            // Both attribute fields get the new value, and the caret is placed again at its
            // current location, so its look reflects the new font.
            if ( updateAttributes )
            {
                fNowhereAttributes = newAttributes;
                fCurrentAttributes = fNowhereAttributes;
                SetCaretPlacement( fCaretPlacement.Location );
            }
        }


        /// <summary>
        /// Grouping needs an element selection on exactly one page. Selecting a single element that
        /// is already a group, with no loose strokes, is refused, because grouping it again would
        /// change nothing.
        /// </summary>
        public bool CanGroup()
        {
            ElementSelection eSelection = Selection as ElementSelection;

            if ( eSelection == null || eSelection.Count != 1 ||
                ( eSelection[ 0 ].Count == 1 && eSelection[ 0 ].GetStrokes().Count == 0 && eSelection[ 0 ][ 0 ].Element is GroupElement ) )
            {
                return false;
            }

            return true;
        }


        public void Group()
        {
            if ( CanGroup() )
            {
                EditGroups groupOperation = new EditGroups( this );
                Selection = groupOperation.Group( Selection );
                PushEdit( groupOperation );

                EnsureSelectionVisible();
            }
        }


        /// <summary>
        /// Page data is checked before element data, and both before the base class formats,
        /// matching the order in which Paste tries them.
        /// </summary>
        public override bool CanPaste( IDataObject dataObject )
        {
            if ( EditPages.CanPaste( dataObject ) )
            {
                return true;
            }
            
            if ( EditElements.CanPaste( dataObject ) )
            {
                return true;
            }

            return base.CanPaste( dataObject );
        }


        /// <summary>
        /// The caret is stored in ink space, but Paste(data, x, y) expects client pixels, so it is
        /// converted here and converted back there.
        /// </summary>
        public override void Paste()
        {
            if ( CanPaste() )
            {
                Point localCaretLocation = InkSpaceToPixel( fCaretPlacement.Location );
                Paste( System.Windows.Forms.Clipboard.GetDataObject(), localCaretLocation.X, localCaretLocation.Y );
            }
        }


        public override void Paste( IDataObject data, int x, int y )
        {
            // fWaitCursor is set and the cursor is refreshed at the current mouse position, so the
            // wait cursor shows while the paste runs. Both are undone at the end.
            fWaitCursor = true;
            Point point = PointToClient( Cursor.Position );
            UpdateCursor( point.X, point.Y );

            // Page and binder selections, or a caret on a page other than the shown one, are reset
            // to a caret on the shown page before anything is pasted.
            if ( Selection is PageSelection ||
                Selection is BinderSelection || 
                Page != ( Selection as ScribbleSelection ).CursorPage )
            {
                Selection = CreateSelection( Page );
            }

            if ( EditPages.CanPaste( data ) )
            {
                BeginEditBatch();

                // A non-empty selection is swapped for the selection its CreateSelection returns
                // before the pages are pasted, in the same batch.
                if ( !Selection.IsEmpty )
                {
                    Selection = Selection.CreateSelection();
                }

                EditPages editOperation = new EditPages( this );
                Selection = editOperation.Paste( Selection, data );
                PushEdit( editOperation );

                EndEditBatch();
            }
            else if ( EditElements.CanPaste( data ) )
            {
                BeginEditBatch();

                // When text is pasted onto selected text, the selection is deleted first, so the
                // paste replaces it. Any other non-empty selection is swapped for its
                // CreateSelection result and the selected content stays.
                if ( PastingTextOnTextSelection( Selection, data ) )
                {
                    Selection = Delete( Selection, 1 );
                }
                else if ( !Selection.IsEmpty )
                {
                    Selection = Selection.CreateSelection();
                }

                EditElements editOperation = new EditElements( this );

                // The visible client area in ink space is passed to EditElements.Paste along with
                // the drop point.
                Rectangle bounds = Overlay.PixelToInkSpace( ClientRectangle );
                Point location;
                // While the stylus is down, fTrackingPoint (already in ink space) gives the drop
                // point, unless it holds the sentinel (-1, -1). Otherwise the pixel x, y are
                // converted.
                if ( Overlay.IsStylusDown && fTrackingPoint != new Point( -1, -1 ) )
                {
                    location = fTrackingPoint;
                }
                else
                {
                    location = PixelToInkSpace( new Point( x, y ) );
                }

                Selection = editOperation.Paste( Selection, location.X, location.Y, bounds, data );
                PushEdit( editOperation );

                EndEditBatch();
            }
            else
            {
                base.Paste( data, x, y );
            }

            EnsureSelectionVisible();

            fWaitCursor = false;
            point = PointToClient( Cursor.Position );
            UpdateCursor( point.X, point.Y );
        }


        /// <summary>
        /// Decides whether a paste should replace the selected text. The data must paste as text
        /// and the selection must be a non-empty element selection of text ranges or of one whole
        /// text element.
        /// </summary>
        private bool PastingTextOnTextSelection( Selection selection, IDataObject data )
        {
            if ( selection.IsEmpty )
            {
                return false;
            }

            if ( !EditElements.DoesPasteAsText( data ) )
            {
                return false;
            }

            if ( !( selection is ElementSelection ) )
            {
                return false;
            }

            ElementSelection eSelection = selection as ElementSelection;

            if ( eSelection.IsAllTextRanges )
            {
                return true;
            }

            // A selected whole text element is turned into a range from 0 to its Length. This
            // Selection is set as a side effect, so the caller's Delete removes the text instead
            // of the element.
            if ( eSelection.IsAllText && eSelection.Count == 1 && eSelection[ 0 ].Count == 1 && eSelection[ 0 ][ 0 ].Element is TextElement )
            {
                TextElement textElement = eSelection[ 0 ][ 0 ].Element as TextElement;
                Selection = ElementSelection.CreateSelection( eSelection.CursorPage, textElement, 0, textElement.Length );
                return true;
            }

            return false;
        }


        /// <summary>
        /// Page selections are not moved, and only element selections are handled. Moving elements
        /// onto another page is done as a move followed by copy, delete and paste, all in one
        /// batch.
        /// </summary>
        public override void MoveSelection( Rectangle oldBoundingBox, Rectangle newBoundingBox )
        {
            if ( Selection is PageSelection )
            {
                return;
            }

            if ( Selection is ElementSelection )
            {
                Page oldPage = Page;

                // When the selected elements are on a page other than the one shown, the old
                // bounding box is computed again from the selection, in place of the one passed
                // in, and a batch is opened for the transfer below.
                if ( oldPage != ( Selection as ScribbleSelection ).CursorPage )
                {
                    BeginEditBatch();

                    oldBoundingBox = GetSelectionBoundingBox( Selection, false );
                }

                MoveElements moveOperation = new MoveElements( this );

                Selection = moveOperation.Do( Selection, new Rectangle[] { oldBoundingBox }, new Rectangle[] { newBoundingBox } );
                PushEdit( moveOperation );

                // If a selection was saved before the operation, it is put back as a recorded edit
                // and then cleared, so it is used once.
                if ( fPreOperationSelection != null )
                {
                    ChangeSelection changeSelectionOperation = new ChangeSelection( this );
                    Selection = changeSelectionOperation.Do( Selection, fPreOperationSelection );
                    PushEdit( changeSelectionOperation );

                    fPreOperationSelection = null;

                    EndEditBatch();
                }

                // If the selection still belongs to another page after the move, its contents are
                // copied at the new location, deleted, and pasted onto the page that was shown
                // when the move began.
                if ( oldPage != ( Selection as ScribbleSelection ).CursorPage )
                {
                    System.Windows.Forms.IDataObject data = GetDataObject(newBoundingBox.Location);
                    Delete();

                    ChangeSelection changeSelectionOperation = new ChangeSelection(this);
                    Selection = changeSelectionOperation.Do(Selection, ScribbleSelection.CreateSelection(oldPage, newBoundingBox.Location));
                    PushEdit(changeSelectionOperation);

                    Point localBoundsPoint = InkSpaceToPixel(newBoundingBox.Location);
                    // fTrackingPoint is set to the ink-space drop point, so Paste uses that exact
                    // location when the stylus is still down, in place of converting the pixel
                    // point.
                    fTrackingPoint = newBoundingBox.Location;
                    Paste(data, localBoundsPoint.X, localBoundsPoint.Y);

                    EndEditBatch();
                }

                // fIgnoreClickSelect is set while the stylus is still down after the move.
                if ( Overlay.IsStylusDown )
                {
                    fIgnoreClickSelect = true;
                }
            }
        }

        /// <summary>
        /// Works like MoveSelection: RotateInk applies the angle to the given rectangles, and then
        /// any saved pre-operation selection is put back once as its own edit.
        /// </summary>
        public void RotateInk(float angleToRotate,System.Collections.ArrayList recToRotate)
        {
            RotateInk rotateOperation = new RotateInk(this);
            Selection = rotateOperation.Do(Selection, angleToRotate, recToRotate);
            PushEdit(rotateOperation);


            if (fPreOperationSelection != null)
            {
                ChangeSelection changeSelectionOperation = new ChangeSelection(this);
                Selection = changeSelectionOperation.Do(Selection, fPreOperationSelection);
                PushEdit(changeSelectionOperation);

                fPreOperationSelection = null;

                EndEditBatch();
            }

            if (Overlay.IsStylusDown)
            {
                fIgnoreClickSelect = true;
            }
        }

        /// <summary>
        /// Text attributes at the caret are captured before deleting, because the deletion can
        /// remove the text they came from. They are then set as fCurrentAttributes, so the next
        /// typed text keeps that formatting.
        /// </summary>
        public override void Delete( int repeat )
        {
            TextAttributes localCurrentAttributes = new TextAttributes();

            ScribbleSelection scribbleSelection = Selection as ScribbleSelection;
            if ( scribbleSelection.CursorElement != null )
            {
                localCurrentAttributes = scribbleSelection.CursorElement.GetCursorAttributes( scribbleSelection.Cursor );
            }

            Selection = Delete( Selection, repeat );

            // scribbleSelection still points to the selection from before the delete, so this test
            // matches the earlier one.
            if ( scribbleSelection.CursorElement != null )
            {
                fCurrentAttributes = localCurrentAttributes;
            }

            EnsureSelectionVisible();
        }


        /// <summary>
        /// A negative repeat makes Delete remove content backward from the caret.
        /// </summary>
        public void Backspace( int repeat )
        {

            Delete( -repeat );
        }


        public override void Undo()
        {
            base.Undo();

            EnsureSelectionVisible();
        }


        public override void Redo()
        {
            base.Redo();

            EnsureSelectionVisible();
        }


        /// <summary>
        /// A binder selection can be neither cut nor deleted.
        /// </summary>
        public override bool CanCut()
        {
            if ( Selection is BinderSelection )
            {
                return false;
            }

            return base.CanCut();
        }


        public virtual bool CanCopyAsText()
        {
            return CanCopy();
        }


        public void CopyAsText()
        {
            CopyAsText( true );
        }


        /// <summary>
        /// Copies the selection as plain text in one of three ways: reuse the normal data object
        /// for pure text, build text from the selected text elements, or convert ink through
        /// ConvertInkToText.
        /// </summary>
        public void CopyAsText( bool showDialog )
        {
            if ( CanCopyAsText() && !Selection.IsEmpty )
            {
                // Waits for background analysis before reading text from the document.
                Document.WaitForBackgroundAnalysis();

                if ( Selection is BinderSelection || 
                    ( Selection is ElementSelection &&
                    ( Selection as ElementSelection ).IsAllTextRanges ) )
                {
                    System.Windows.Forms.Clipboard.SetDataObject( PlainDataObject( GetDataObject() ) );
                }
                else
                {
                    // onlyText is true only when the selection is an element selection with no
                    // loose strokes on any page and no group that holds strokes.
                    bool onlyText = false;

                    if ( Selection is ElementSelection )
                    {
                        onlyText = true;

                        ElementSelection eSelection = Selection as ElementSelection;
                        foreach ( ElementSelectionPage page in eSelection )
                        {
                            if ( page.GetStrokes().Count > 0 )
                            {
                                onlyText = false;
                                break;
                            }

                            foreach ( ElementSelectionElement element in page )
                            {
                                if ( element.Element is GroupElement && ( element.Element as GroupElement ).GetStrokes( true ).Count > 0 )
                                {
                                    // This break leaves only the inner loop. The outer loop goes
                                    // on, but onlyText stays false.
                                    onlyText = false;
                                    break;
                                }
                            }
                        }
                    }

                    if ( onlyText )
                    {
                        ArrayList trArray = new ArrayList();

                        ElementSelection eSelection = Selection as ElementSelection;
                        foreach ( ElementSelectionPage page in eSelection )
                        {
                            // Elements on each page are sorted before their text is read, so the
                            // text follows the elements' sort order and not the selection order.
                            // Elements that are not TextElement are skipped.
                            ArrayList elements = new ArrayList();
                            elements.AddRange( page.ToArray() );
                            elements.Sort();

                            foreach ( ElementSelectionElement selectionElement in elements )
                            {
                                TextElement textElement = selectionElement.Element as TextElement;
                                if ( textElement != null )
                                {
                                    if ( selectionElement.Count > 0 )
                                    {
                                        foreach ( ElementSelectionRange selectionRange in selectionElement )
                                        {
                                            // A range can run backward, with Anchor after Cursor,
                                            // so the start is the smaller end and the length the
                                            // absolute difference. Example: anchor 10, cursor 4
                                            // gives start 4, length 6.
                                            trArray.Add( textElement.GetTextRange( Math.Min( selectionRange.Anchor, selectionRange.Cursor ), Math.Abs( selectionRange.Anchor - selectionRange.Cursor ) ) );
                                        }
                                    }
                                    else
                                    {
                                        // A text element with no ranges counts as fully selected
                                        // and is read from 0 with length Length + 1.
                                        trArray.Add( textElement.GetTextRange( 0, textElement.Length + 1 ) );
                                    }
                                }
                            }
                        }

                        TextData rData = new TextData( (TextRange[]) trArray.ToArray( typeof( TextRange ) ) );
                        System.Windows.Forms.Clipboard.SetDataObject( PlainDataObject( rData ) );
                    }
                    else
                    {
                        ConvertInkToText dialog = new ConvertInkToText( Selection as ScribbleSelection, this, true );
                        dialog.Text = Strings.Load( "CopyAsText" );

                        // When shown, the dialog controls whether anything is copied; Cancel
                        // leaves the clipboard unchanged. HideSelection is turned off during the
                        // dialog and fInModalDialog marks the modal state.
                        if ( showDialog )
                        {
                            HideSelection = false;

                            fInModalDialog = true;
                            DialogResult result = dialog.ShowDialog( Parent );
                            fInModalDialog = false;

                            if ( result == DialogResult.OK )
                            {
                                System.Windows.Forms.Clipboard.SetDataObject( PlainDataObject( new TextData( dialog.ConvertedRtf, dialog.ConvertedText ) ) );
                            }

                            HideSelection = true;
                        }
                        else
                        {
                            // Without the dialog, ConvertedRtf and ConvertedText are read straight
                            // from the dialog object, and it is never shown.
                            System.Windows.Forms.Clipboard.SetDataObject( PlainDataObject( new TextData( dialog.ConvertedRtf, dialog.ConvertedText ) ) );
                        }
                    }
                }
            }
        }


        public override bool CanDelete()
        {
            if ( Selection is BinderSelection )
            {
                return false;
            }

            return base.CanDelete();
        }


        public void InsertPicture()
        {
            InsertPicture( fCaretPlacement.X, fCaretPlacement.Y );
        }

        /// <summary>
        /// x and y are in ink space; the overload without arguments passes the caret location.
        /// Nothing is inserted if the user cancels the file dialog.
        /// </summary>
        public void InsertPicture( int x, int y )
        {
            OpenFileDialog openFileDialog = new OpenFileDialog();

            openFileDialog.InitialDirectory = Environment.GetFolderPath( Environment.SpecialFolder.MyPictures );

            // Each Filter entry is a description and a pattern separated by a vertical bar, and
            // the entries are added one after another with the same separator.
            openFileDialog.Filter = "All Images (*.bmp;*.dib;*.gif;*.jpg;*.jpeg;*.jfif;*.emf;*.wmf;*.png;*.ico;*.tif;*.tiff)|*.bmp;*.dib;*.gif;*.jpg;*.jpeg;*.jfif;*.emf;*.wmf;*.png;*.ico;*.tif;*.tiff";
            openFileDialog.Filter += "|Bitmaps (*.bmp;*.dib)|*.bmp;*.dib";
            openFileDialog.Filter += "|Gif Images (*.gif)|*.gif";
            openFileDialog.Filter += "|JPEG Images (*.jpg;*.jpeg;*.jfif)|*.jpg;*.jpeg;*.jfif";
            openFileDialog.Filter += "|Metafiles (*.emf;*.wmf)|*.emf;*.wmf";
            openFileDialog.Filter += "|Icons (*.ico)|*.ico";
            openFileDialog.Filter += "|Tagged Image Files (*.tif;*.tiff)|*.tif;*.tiff";
            openFileDialog.Filter += "|Portable Network Graphics (*.png)|*.png";
            
            openFileDialog.FilterIndex = 0;

            fInModalDialog = true;
            DialogResult dialogResult = openFileDialog.ShowDialog( this );
            fInModalDialog = false;

            if ( dialogResult == DialogResult.OK )
            {
                Image image = Image.FromFile( openFileDialog.FileName );

                if ( image != null )
                {
                    Rectangle bounds = Rectangle.Empty;

                    RectangleMap map = new RectangleMap( CreateGraphics() );

                    GraphicsUnit pixel = GraphicsUnit.Pixel;
                    // The image's pixel bounds are converted with map.P2H and then offset so the
                    // top-left corner lands on x, y.
                    bounds = Rectangle.Round( image.GetBounds( ref pixel ) );
                    bounds = map.P2H( bounds );

                    bounds.Offset( x, y );

                    Rectangle penSpace = PixelToInkSpace( ClientRectangle );
                    // Only the right edge is checked. A picture past the visible right edge is
                    // narrowed to fit, and its height is scaled to keep the aspect ratio, with a
                    // minimum width of PixelMapX P2H(10). Example: left 1000, width 4000, height
                    // 2000 and a visible right edge of 3000 give width 2000 and height 2000 +
                    // (2000 - 4000) * 0.5 = 1000.
                    if ( bounds.Right > penSpace.Right )
                    {
                        int newWidth = Math.Max( new PixelMapX( CreateGraphics() ).P2H( 10 ), penSpace.Right - bounds.Left );
                        double ratio = bounds.Height / (double) bounds.Width;
                        bounds = new Rectangle( bounds.Left, bounds.Top, newWidth, (int) ( bounds.Height + ( newWidth - bounds.Width ) * ratio ) );
                    }

                    // The picture element keeps the file name and the final bounds.
                    PictureElement pictureElement = new PictureElement( Page, bounds, openFileDialog.FileName );

                    // The insert and the selection of the new picture are recorded in one batch.
                    BeginEditBatch();

                    if ( Selection is PageSelection || Page != ( Selection as ScribbleSelection ).CursorPage )
                    {
                        Selection = CreateSelection( Page );
                    }

                    EditElements insertOperation = new EditElements( this );
                    Selection = insertOperation.Insert( Selection, ( Selection as ScribbleSelection ).CursorPage.DrawElements.Count, new DrawElement[] { pictureElement } );
                    PushEdit( insertOperation );

                    // After insertion the selection becomes the new picture, so it can be moved or
                    // resized at once.
                    ChangeSelection changeSelectionOperation = new ChangeSelection( this );
                    Selection = changeSelectionOperation.Do( Selection, CreateSelection( Selection, null, new DrawElement[] { pictureElement } ) );
                    PushEdit( changeSelectionOperation );

                    EndEditBatch();
                }
            }

            EnsureSelectionVisible();
        }


        public void Find()
        {
            fFindDialog.Show();
        }


        /// <summary>
        /// Find Next and Find Previous are enabled whenever the find dialog holds some text.
        /// </summary>
        public bool CanFindNext()
        {
            return fFindDialog.FindWhat.Length > 0;
        }


        public bool CanFindPrevious()
        {
            return fFindDialog.FindWhat.Length > 0;
        }


        public void FindNext()
        {
            FindNext( false );
        }


        public void FindPrevious()
        {
            FindNext( true );
        }


        /// <summary>
        /// reverse turns over the direction set in the dialog. Find Next with Down searches
        /// forward; Find Next with Up, or Find Previous with Down, searches backward; Find Previous
        /// with Up searches forward.
        /// </summary>
        private void FindNext( bool reverse )
        {
            if ( fFindDialog != null )
            {
                FindFlags options = FindFlags.None;

                if ( fFindDialog.MatchCase )
                {
                    options |= FindFlags.MatchCase;
                }

                if ( ( !reverse && !fFindDialog.Down ) ||
                    ( reverse && fFindDialog.Down ) )
                {
                    options |= FindFlags.Reverse;
                }

                // Passing the previous fFindCursor as the start makes each call continue after the
                // last match.
                fFindCursor = Find( fFindDialog.FindWhat, fFindCursor, options );
            }
        }


        public FindCursor Find( string searchText )
        {
            return Find( searchText, null, FindFlags.None );
        }


        public FindCursor Find( string searchText, FindFlags options )
        {
            return Find( searchText, null, options );
        }


        public FindCursor Find( string searchText, FindCursor start )
        {
            return Find( searchText, start, FindFlags.None );
        }


        /// <summary>
        /// Searches the start page from the start cursor, then the other pages in order with
        /// wrap-around, and selects the match unless NoHighlight is set. An empty or null
        /// searchText clears the dialog's text and returns null.
        /// </summary>
        public FindCursor Find( string searchText, FindCursor start, FindFlags options )
        {
            if ( searchText == null || searchText.Length == 0 )
            {
                fFindDialog.FindWhat = String.Empty;
                return null;
            }

            // The dialog fields are set to match this search, so later FindNext calls repeat it
            // with the same options.
            fFindDialog.FindWhat = searchText;
            fFindDialog.MatchCase = ( options & FindFlags.MatchCase ) != 0;
            fFindDialog.Down = ( options & FindFlags.Reverse ) == 0;

            Page localPage = Page;
            if ( start != null && start.Page != null )
            {
                localPage = start.Page;
            }

            // Draw elements and ink elements are merged and sorted, so a page is searched in one
            // combined element order.
            ArrayList pageElements = new ArrayList();
            pageElements.AddRange( localPage.DrawElements.ToArray() );
            pageElements.AddRange( localPage.InkElements.ToArray() );
            pageElements.Sort();

            FindCursor findCursor = FindNext( localPage, pageElements, searchText, start, options );

            int pageIndex = Document.Pages.IndexOf( localPage );

            // Pages after the first one are searched from their beginning, with a null start. In
            // reverse the order wraps below 0 to the last page. Example: 4 pages, starting at 1,
            // reverse gives 0, 3, 2, 1. The final pass reaches the starting page again from its
            // beginning.
            if ( findCursor == null )
            {
                int index = pageIndex;
                do
                {
                    if ( ( options & FindFlags.Reverse ) != 0 )
                    {
                        if ( index == 0 )
                        {
                            index = Document.Pages.Count - 1;
                        }
                        else
                        {
                            index--;
                        }
                    }
                    else
                    {
                        index = ( index + 1 ) % Document.Pages.Count;
                    }

                    localPage = Document.Pages[ index ];
                    pageElements.Clear();
                    pageElements.AddRange( localPage.DrawElements.ToArray() );
                    pageElements.AddRange( localPage.InkElements.ToArray() );
                    pageElements.Sort();

                    findCursor = FindNext( localPage, pageElements, searchText, null, options );
                }
                while ( findCursor == null && index != pageIndex );
            }

            if ( findCursor == null )
            {
                localPage = Document.Pages[ pageIndex ];
                pageElements.Clear();
                pageElements.AddRange( localPage.DrawElements.ToArray() );
                pageElements.AddRange( localPage.InkElements.ToArray() );
                pageElements.Sort();

                findCursor = FindNext( localPage, pageElements, searchText, null, options );
            }

            // With no match and no NoPrompt flag, a message is shown. It is owned by the find
            // dialog when that dialog is visible, so it shows above the dialog.
            if ( findCursor == null )
            {
                if ( ( options & FindFlags.NoPrompt ) == 0 )
                {
                    IWin32Window window = this;
                    if ( fFindDialog != null && fFindDialog.Visible )
                    {
                        window = fFindDialog;
                    }
                    MessageBox.Show( window, "Could not find \"" + searchText + "\"", "Find", MessageBoxButtons.OK, MessageBoxIcon.Information );
                }
            }
            else if ( ( options & FindFlags.NoHighlight ) == 0 )
            {
                // The view moves to the page of the match. Ink matches select the found strokes,
                // text matches select the found range, and any other element is selected whole.
                PageIndex = this.Document.Pages.IndexOf( findCursor.Page );
                if ( findCursor.Element is InkElement )
                {
                    Selection = ElementSelection.CreateSelection( findCursor.Page, findCursor.StrokeIds.GetStrokes() );
                }
                else if ( findCursor.Element is TextElement )
                {
                    Selection = ElementSelection.CreateSelection( findCursor.Page, findCursor.Element as TextElement, findCursor.Range.Cursor, findCursor.Range.Cursor + findCursor.Range.Length );
                }
                else
                {
                    Selection = ElementSelection.CreateSelection( findCursor.Page, null, new DrawElement[] { findCursor.Element as DrawElement } );
                }

                EnsureSelectionVisible();

                ClearBubbles();
            }

            // fFindCursor gets the result even when it is null, so after a miss the next FindNext
            // starts again from the current page.
            fFindCursor = findCursor;
            return findCursor;
        }


        /// <summary>
        /// Scrolls so the caret, and any selection, is visible with a margin of 200 on every side,
        /// working in ink space. Listeners get OnVisibilityEnsuring before and OnVisibilityEnsured
        /// after, each with the target rectangle.
        /// </summary>
        public override void EnsureSelectionVisible()
        {
            // The caret box is one unit wide and runs from the caret baseline minus its ascent
            // down through its descent.
            Rectangle caretBounds = new Rectangle( fCaretPlacement.X, fCaretPlacement.Y - fCaretPlacement.Ascent, 1, fCaretPlacement.Ascent + fCaretPlacement.Descent );
            Rectangle bounds = caretBounds;

            if ( !Selection.IsEmpty )
            {
                bounds = Rectangle.Union( GetSelectionBoundingBox( Selection, false ), bounds );
            }

            caretBounds.Inflate( 200, 200 );
            bounds.Inflate( 200, 200 );

            OnVisibilityEnsuring( new RectangleEventArgs( bounds ) );

            Rectangle viewBounds = Overlay.PixelToInkSpace( ClientRectangle );

            // No scrolling happens when the target rectangle already fits entirely in the view.
            if ( !Rectangle.Intersect( viewBounds, bounds ).Equals( bounds ) )
            {
                // On each axis where the target is larger than the view, it is reduced to the
                // caret box, so the caret is what gets shown.
                if ( bounds.Width > viewBounds.Width )
                {
                    bounds.X = caretBounds.X;
                    bounds.Width = caretBounds.Width;
                }

                if ( bounds.Height > viewBounds.Height )
                {
                    bounds.Y = caretBounds.Y;
                    bounds.Height = caretBounds.Height;
                }

                int x = fHScrollPos;

                // Scrolling right lines up the target's right edge with the view's right edge,
                // within 0 and fScrollMax minus fLargeChange. Example: view width 5000, target
                // right 7000, maximum 10000, large change 5000 gives x = 2000.
                if ( bounds.Right > viewBounds.Right )
                {
                    x = Math.Max( Math.Min( bounds.Right - viewBounds.Width, fScrollMax.Width - fLargeChange.Width ), 0 );
                }

                // The left-edge check comes after the right-edge check, so when both edges stick
                // out the target's left edge is chosen.
                if ( bounds.Left < viewBounds.Left )
                {
                    x = Math.Max( bounds.X, 0 );
                }

                int y = fVScrollPos;

                if ( bounds.Bottom > viewBounds.Bottom )
                {
                    y = Math.Max( Math.Min( bounds.Bottom - viewBounds.Height, fScrollMax.Height - fLargeChange.Height ), 0 );
                }

                if ( bounds.Top < viewBounds.Top )
                {
                    y = Math.Max( bounds.Y, 0 );
                }

                SetScrollPosition( x, y );
            }

            OnVisibilityEnsured( new RectangleEventArgs( bounds ) );
        }


        /// <summary>
        /// Grows the scroll range by EXTEND_AMOUNT in one direction and scrolls to its new far end.
        /// Any value other than Right is handled as Down.
        /// </summary>
        public void Extend( ExtendPageDirection direction )
        {
            switch ( direction )
            {
                case ExtendPageDirection.Right :
                {
                    fScrollMax.Width += EXTEND_AMOUNT;
                    SetScrollPosition( fScrollMax.Width - fLargeChange.Width, fVScrollPos );
                    // When the whole page is selected its bounding box is updated, so the
                    // selection box takes in the added area.
                    if ( Selection is PageSelection )
                    {
                        UpdateSelectionBoundingBox();
                    }
                    break;
                }

                case ExtendPageDirection.Down :
                default :
                {
                    fScrollMax.Height += EXTEND_AMOUNT;
                    SetScrollPosition( fHScrollPos, fScrollMax.Height - fLargeChange.Height );
                    if ( Selection is PageSelection )
                    {
                        UpdateSelectionBoundingBox();
                    }
                    break;
                }
            }
        }
    }
}
