/*
 * Moves and resizes selected elements and ink strokes as one undoable edit. Do builds a
 * MoveElementInfo for each page of an element selection, pairing it with the old and new rectangle
 * at the same index, and then applies the change through Redo. Redo maps every element box and
 * each page's strokes from the old rectangle onto the new one; Undo runs the same mapping from new
 * back to old. Each pass repaints the affected areas, updates the size of every page and finally
 * signals a single change on the scribble.
 */
using System.Collections;
using System.Drawing;
using Microsoft.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
    // ------------------------------------------------------------------------
    internal class MoveElements : EditOperation
    {
        private Scribble.Scribble   fScribble;
        /// <summary>
        /// Set by Do and returned by both Undo and Redo, which ignore the selection they are
        /// passed.
        /// </summary>
        private ElementSelection    fSelection;
        /// <summary>
        /// One entry per selection page, filled by Do, so Undo and Redo can only work after Do has
        /// run.
        /// </summary>
        private MoveElementInfo[]   fMoveInfos;
        
        // --------------------------------------------------------------------
        public MoveElements(Scribble.Scribble scribble) : base(scribble)
        {
            fScribble = scribble;
        }
        
        // --------------------------------------------------------------------
        public override Selection Undo(Selection selection)
        {
            return ScaleToOld();
        }
        
        // --------------------------------------------------------------------
        public override Selection Redo(Selection selection)
        {
            return ScaleToNew();
        }
        
        // --------------------------------------------------------------------
        public Selection Do(Selection selection, Rectangle[] oldRectangles, 
            Rectangle[] newRectangles)
        {
            // The selection must be an ElementSelection; any other type leaves this field null,
            // and the loop below then fails on Count.
            fSelection = selection as ElementSelection;
            
            ArrayList infos = new ArrayList();
            
            for (int i = 0; i < fSelection.Count; ++i)
            {
                ElementSelectionPage page = fSelection[i];
                
                // Page i takes oldRectangles[i] and newRectangles[i], so both arrays need at least
                // as many entries as the selection has pages.
                MoveElementInfo info = new MoveElementInfo(page.Page,
                    page.GetStrokes(), page.ToArray(), oldRectangles[i], 
                    newRectangles[i]);
                    
                infos.Add(info);
            }
            
            fMoveInfos = (MoveElementInfo[]) infos.ToArray(
                typeof(MoveElementInfo));
                            
            // Applies the move at once, by the same path a later redo takes.
            return Redo(selection);
        }
        
        // --------------------------------------------------------------------
        private Selection ScaleToOld()
        {
            foreach (MoveElementInfo info in fMoveInfos)
            {
                // These factors shrink the new size back to the old one. Both rectangles need
                // nonzero width and height, because a zero divisor makes the factor infinite or
                // NaN.
                double scaleX = (double) info.OldRectangle.Width / info.NewRectangle.Width;
                double scaleY = (double) info.OldRectangle.Height / info.NewRectangle.Height;

                // Scaling is anchored at the target rectangle's top-left corner.
                Point center = new Point(info.OldRectangle.X, info.OldRectangle.Y);

                foreach (ElementSelectionElement element in info.Elements)
                {
                    Rectangle box = element.Element.BoundingBox; 
                        
                    // Shifts the box by the difference between the two corners; together with the
                    // next offset this makes it relative to the new rectangle's corner.
                    box.Offset(info.OldRectangle.X - info.NewRectangle.X,
                        info.OldRectangle.Y - info.NewRectangle.Y);
                        
                    box.Offset(-center.X, -center.Y);
                    box.Width = (int) (box.Width * scaleX);
                    box.Height = (int) (box.Height * scaleY);
                    box.X = (int) (box.X * scaleX);
                    box.Y = (int) (box.Y * scaleY);
                    box.Offset(center.X, center.Y);
                    
                    fScribble.InternalInvalidate(info.Page, 
                        element.Element.BoundingBoxWithAdornments);

                    element.Element.BoundingBox = box;

                    fScribble.InternalInvalidate(info.Page,
                        element.Element.BoundingBoxWithAdornments);
                }
                
                Microsoft.Ink.Strokes strokes = info.GetStrokes();
                if (strokes != null && strokes.Count > 0)
                {
                    fScribble.InternalStrokesMoving(info.Page, strokes);
                    
                    Rectangle rectangle = strokes.GetBoundingBox();
                    
                    rectangle.Offset(info.OldRectangle.X - info.NewRectangle.X,
                        info.OldRectangle.Y - info.NewRectangle.Y);

                    rectangle.Offset(-center.X, -center.Y);
                    rectangle.Width = (int) (rectangle.Width * scaleX);
                    rectangle.Height = (int) (rectangle.Height * scaleY);
                    rectangle.X = (int) (rectangle.X * scaleX);
                    rectangle.Y = (int) (rectangle.Y * scaleY);
                    rectangle.Offset(center.X, center.Y);
                    
                    fScribble.InternalInvalidate(info.Page, 
                        strokes.GetBoundingBox());
                    
                    strokes.ScaleToRectangle(rectangle);
                    
                    fScribble.InternalInvalidate(info.Page, 
                        strokes.GetBoundingBox());

                    fScribble.InternalStrokesMoved(info.Page, strokes);
                }
                info.Page.UpdateSize();
            }
            
            fScribble.InternalChanged();
            
            return fSelection;
        }
        
        // --------------------------------------------------------------------
        private Selection ScaleToNew()
        {
            foreach (MoveElementInfo info in fMoveInfos)
            {
                // Example: an old rectangle (100,100,200,100) and a new one (50,50,400,200) give
                // scaleX = 2 and scaleY = 2.
                double scaleX = (double) info.NewRectangle.Width / info.OldRectangle.Width;
                double scaleY = (double) info.NewRectangle.Height / info.OldRectangle.Height;

                Point center = new Point(info.NewRectangle.X, info.NewRectangle.Y);

                foreach (ElementSelectionElement element in info.Elements)
                {
                    Rectangle box = element.Element.BoundingBox; 
                        
                    // Together with the next offset this makes the box relative to the old
                    // rectangle's corner. A box at (150,120,40,20) goes to (100,70) here and to
                    // (50,20) after the next line.
                    box.Offset(info.NewRectangle.X - info.OldRectangle.X,
                        info.NewRectangle.Y - info.OldRectangle.Y);
                        
                    box.Offset(-center.X, -center.Y);
                    // Size and offset are scaled separately, so the example box becomes 80 by 40
                    // at (100,40). Adding the corner back gives (150,90), and the box keeps its
                    // relative place inside the resized rectangle. Each cast truncates toward
                    // zero.
                    box.Width = (int) (box.Width * scaleX);
                    box.Height = (int) (box.Height * scaleY);
                    box.X = (int) (box.X * scaleX);
                    box.Y = (int) (box.Y * scaleY);
                    box.Offset(center.X, center.Y);
                    
                    // The area is invalidated before and after the bounds change, adornments
                    // included, so both the region the element leaves and the region it now covers
                    // are repainted.
                    fScribble.InternalInvalidate(info.Page, 
                        element.Element.BoundingBoxWithAdornments);

                    element.Element.BoundingBox = box;

                    fScribble.InternalInvalidate(info.Page,
                        element.Element.BoundingBoxWithAdornments);
                }
                
                Microsoft.Ink.Strokes strokes = info.GetStrokes();
                if (strokes != null && strokes.Count > 0)
                {
                    // The moving and moved notifications bracket the stroke change on this page.
                    fScribble.InternalStrokesMoving(info.Page, strokes);
                    
                    // All of a page's strokes are mapped as one group through their combined
                    // bounding box, with the same arithmetic as the element boxes.
                    // ScaleToRectangle then fits the strokes into the result.
                    Rectangle rectangle = strokes.GetBoundingBox();
                    
                    rectangle.Offset(info.NewRectangle.X - info.OldRectangle.X,
                        info.NewRectangle.Y - info.OldRectangle.Y);

                    rectangle.Offset(-center.X, -center.Y);
                    rectangle.Width = (int) (rectangle.Width * scaleX);
                    rectangle.Height = (int) (rectangle.Height * scaleY);
                    rectangle.X = (int) (rectangle.X * scaleX);
                    rectangle.Y = (int) (rectangle.Y * scaleY);
                    rectangle.Offset(center.X, center.Y);
                    
                    fScribble.InternalInvalidate(info.Page, 
                        strokes.GetBoundingBox());
                    
                    strokes.ScaleToRectangle(rectangle);
                    
                    fScribble.InternalInvalidate(info.Page, 
                        strokes.GetBoundingBox());

                    fScribble.InternalStrokesMoved(info.Page, strokes);
                }
                // Page size is recomputed once per page, after all of its elements and strokes are
                // in place.
                info.Page.UpdateSize();
            }
            
            // Raised once after all pages, not once per element.
            fScribble.InternalChanged();
            
            return fSelection;
        }
    }
}
