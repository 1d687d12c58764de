/*
 * Records one page's share of a move or resize so that it can be replayed in both directions. It
 * holds the page, the moved elements, the bounding rectangle before and after, and the page's
 * strokes kept as ids rather than as a Strokes collection. The ids are turned back into strokes
 * only when GetStrokes is called.
 */
using Garviria.Ink.Scribble;
using System.Drawing;
using Microsoft.Ink;

namespace Garviria.Ink.EditOperations
{
    internal class MoveElementInfo
    {
        private Page        fPage;
        private StrokeIds   fStrokeIds;
        private ElementSelectionElement[] fElements;
        private Rectangle   fOldRectangle;
        private Rectangle   fNewRectangle;
        
        // --------------------------------------------------------------------
        public MoveElementInfo(Page page, Microsoft.Ink.Strokes strokes,
            ElementSelectionElement[] elements, Rectangle oldRectangle,
            Rectangle newRectangle)
        {
            fPage = page;
            // The strokes become ids through the page's own InkIds when the record is built. Later
            // undo and redo then look the strokes up again instead of holding on to the collection
            // that was passed in.
            fStrokeIds = fPage.InkIds.CreateStrokeIds(strokes);
            fElements = elements;
            fOldRectangle = oldRectangle;
            fNewRectangle = newRectangle;
        }
        
        // --------------------------------------------------------------------
        public Page Page
        {
            get
            {
                return fPage;
            }
        }
        
        // --------------------------------------------------------------------
        public bool AnyStrokes
        {
            get
            {
                // True when at least one stroke id was captured; a page with no selected strokes
                // gives false.
                return fStrokeIds.Count > 0;
            }
        }
        
        // --------------------------------------------------------------------
        public Microsoft.Ink.Strokes GetStrokes()
        {
            // Asks the stored ids for their strokes on every call; nothing is cached here.
            return fStrokeIds.GetStrokes();
        }
        
        // --------------------------------------------------------------------
        public ElementSelectionElement[] Elements
        {
            get
            {
                return fElements;
            }
        }
        
        // --------------------------------------------------------------------
        public Rectangle OldRectangle
        {
            get
            {
                return fOldRectangle;
            }
        }

        // --------------------------------------------------------------------
        public Rectangle NewRectangle
        {
            get
            {
                return fNewRectangle;
            }
        }
    }
}
