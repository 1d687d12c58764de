/*
 * Rotates all ink strokes on a chosen set of pages by one angle about a fixed point, as an
 * undoable edit. Do packs the page indexes and angle into a single RotateElementInfo and applies
 * it through Redo; Undo turns the same pages back by the complementary angle. After each page it
 * marks the scribble changed, refreshes it and, when m_UpdateThumbnail is set, passes it the page
 * index.
 */
using System;
using System.Collections;
using System.Drawing;

using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
    internal class RotateInk : EditOperation
    {
        private Scribble.Scribble fScribble;
        private ElementSelection fSelection;
        private RotateElementInfo[] fMoveInfos;

        public RotateInk(Scribble.Scribble scribble)
            : base(scribble)
        {
            fScribble = scribble;
        }

        public override Selection Undo(Selection selection)
        {
            return RotateToOld();
        }

        public override Selection Redo(Selection selection)
        {
            return RotateToNew();
        }

        public Selection Do(Selection selection, float angleToRotate, ArrayList pagesToRotate)
        {
            ArrayList _moveInfos = new ArrayList();

            RotateElementInfo info = new RotateElementInfo(pagesToRotate, angleToRotate);
            _moveInfos.Add(info);

            fMoveInfos = (RotateElementInfo[])_moveInfos.ToArray(typeof(RotateElementInfo));

            return Redo(selection);
        }

        /// <summary>
        /// Rotating by 360 minus the angle undoes the forward turn: 90 becomes 270, the same as
        /// turning back by 90.
        /// </summary>
        private Selection RotateToOld()
        {
            foreach (RotateElementInfo info in fMoveInfos)
            {
                for (int i = 0; i < info.PagesToRotate.Count; i++)
                {
                	// An index is used only when index + 1 <= page count, that is, below
                	// Pages.Count, so pages removed since Do are skipped.
                	if ((int)info.PagesToRotate[i] + 1 <= fScribble.Document.Pages.Count)
                	{
                    	fScribble.Document.Pages[(int)info.PagesToRotate[i]].Ink.Strokes.Rotate(360 - info.AngleToRotate, this.getCenterPoint());
                    	fScribble.InternalChanged();
                    	fScribble.Refresh();
                    	if (this.m_UpdateThumbnail != null)
						{
							this.m_UpdateThumbnail((int)info.PagesToRotate[i]);
						}
                	}
                }
            }
            return fSelection;
        }

        private Selection RotateToNew()
        {
            foreach (RotateElementInfo info in fMoveInfos)
            {
                for (int i = 0; i < info.PagesToRotate.Count; i++)
                {
                	if ((int)info.PagesToRotate[i] + 1 <= fScribble.Document.Pages.Count)
                	{
                    	fScribble.Document.Pages[(int)info.PagesToRotate[i]].Ink.Strokes.Rotate(info.AngleToRotate, this.getCenterPoint());
                    	fScribble.InternalChanged();
                    	fScribble.Refresh();
                    	if (this.m_UpdateThumbnail != null)
						{
							this.m_UpdateThumbnail((int)info.PagesToRotate[i]);
						}
                	}
                }
            }
            return fSelection;
        }

        /// <summary>
        /// The center is half of the scribble's LargeChange size, so 800 by 600 gives (400, 300);
        /// it is the same for every page.
        /// </summary>
        private Point getCenterPoint()
        {
            Size size = fScribble.LargeChange;
            return new Point(size.Width / 2, fScribble.LargeChange.Height / 2);
        }
    }
    
    internal class RotateElementInfo
    {
        private ArrayList fpagesToRotate;
        private float fangleRotated;

        public RotateElementInfo(ArrayList pagesToRotate, float angleRotated)
        {
        	// The list is copied, so later changes the caller makes to pagesToRotate do not change
        	// what Undo and Redo rotate.
        	this.fpagesToRotate = new ArrayList(pagesToRotate);
        	this.fangleRotated = angleRotated;
        }

        public float AngleToRotate
        {
            get
            {
                return fangleRotated;
            }
        }

        public ArrayList PagesToRotate
        {
            get
            {
                return fpagesToRotate;
            }
        }
    }
}
