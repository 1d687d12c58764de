using System;
using System.Collections;
using System.Drawing;

using StringBuilder = System.Text.StringBuilder;

using Garviria.Ink.Scribble;
using Microsoft.Ink;
using IComparer = System.Collections.IComparer;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// Shifts text elements below a grown element down by whole lines, then repeats the step for
	/// each moved element so the push cascades. Every move is recorded in fBatch for undo and redo.
	/// </summary>
	internal class CascadeElements : EditOperation
	{
		private const int FUDGE_FACTOR = 952;	// Based on line spacing setting
		private Scribble.Scribble fScribble;

		private EditBatch	fBatch;


		private ScribbleSelection fSelection;


		public CascadeElements( Scribble.Scribble scribble ) : base( scribble )
		{
			fScribble = scribble;
			fBatch = new EditBatch( scribble );
		}


		private struct Info
		{
			public Element Element;
			public Rectangle OldRectangle;
			public Rectangle NewRectangle;
		}



		public override Selection Undo( Selection selection )
		{
			return fBatch.Undo( selection );
		}


		public override Selection Redo( Selection selection )
		{
			fBatch.Redo( selection );
			// Returns the selection recorded by Do, not the one passed in.
			return fSelection;
		}


		public Selection Do( Selection selection, Element changedElement, Rectangle oldRectangle, Rectangle newRectangle )
		{
			return Do( selection, changedElement, oldRectangle, newRectangle, new ArrayList() );
		}


		private Selection Do( Selection selection, Element changedElement, Rectangle oldRectangle,
			Rectangle newRectangle, ArrayList changedElements )
		{
			fSelection = selection as ScribbleSelection;
			Page page = fSelection.CursorPage;
			
			// Decreasing
			if ( oldRectangle.Bottom >= newRectangle.Bottom || page == null)
			{
				// Nothing is moved or recorded when the element did not grow downward or no page
				// holds the cursor.
				return fSelection;
			}


			ArrayList textElements = new ArrayList();

			// Extract the square that we need to edit
			Rectangle r = newRectangle;
			// r covers only the added strip, from the old bottom to the new bottom.
			r.Y = oldRectangle.Bottom;
			r.Height = newRectangle.Bottom - oldRectangle.Bottom;

			if ( r.Width < 1904 ) r.Width = 1904;

			int lineHeight = page.Stationery.HorizontalLineSpaceBetween;

			int lineIncrement = r.Height - 2;
			if ( lineHeight != 0 )
			{
				// Rounds the growth up to whole lines. Growth 700 with line height 600 gives
				// (698/600+1)*600 = 1200, and growth of exactly 600 gives 600, which is why 2 is
				// taken off first.
				lineIncrement = (lineIncrement / lineHeight + 1 ) * lineHeight;
			}

			r.Height = Math.Max( lineIncrement, r.Height );

			// Retrieve all elements lower right of the square
			foreach ( DrawElement elem in page.DrawElements )
			{
				// We don't need to move the original rectangle.  It's gone anyway, I think.
				if ( r.IntersectsWith( elem.BoundingBox ) )
				{
					// The changed element skips these position checks, so it is always collected
					// and later recorded in changedElements.
					if ( elem != changedElement )
					{
						if ( elem.BoundingBox.Y < oldRectangle.Bottom )
						{
							// if strokes fall within the old rectangle, don't
							// do any shifting!  That end case sucketh.
							if (elem.BoundingBox.Y < oldRectangle.Top)
							{
								continue;
							}
							if (elem.BoundingBox.Y >= oldRectangle.Bottom)
							{
								continue;
							}
						}

						if ( elem.BoundingBox.Y >= newRectangle.Bottom )
						{
							continue;
						}
					}

					if ( elem is TextElement )
					{
						textElements.Add( elem );
					}
				}
			}

			int dy = r.Height;

			ArrayList info = new ArrayList();

			foreach ( TextElement te in textElements )
			{
				Info i = new Info();
				i.Element = te;
				i.OldRectangle = te.BoundingBox;
				i.NewRectangle = i.OldRectangle;

				// The changed element keeps its rectangle, and the rest move down by dy.
				if ( i.Element != changedElement )
				{
					i.NewRectangle.Offset( 0, dy );
				}

				info.Add( i );
			}

			#region Move textElements

			// Move all DrawElements that are NOT the changed elements to their new locations, and add MoveElements
			// to the edit operation

			for ( int i = 0; i < textElements.Count; )
			{
				DrawElement te = (DrawElement) textElements[i];
				// changedElements is shared across the whole cascade, so each element is moved at
				// most once and the recursion ends. info is trimmed in step with textElements, and
				// i only advances when an element is kept.
				bool bAlreadyChanged = changedElements.Contains( te );
				if ( te == changedElement )
				{
					changedElements.Add( te );
					textElements.RemoveAt(i);
					info.RemoveAt(i);
				}
				else if (bAlreadyChanged)
				{
					// already moved this element --
					// find the end of the tree.
					textElements.RemoveAt(i);
					info.RemoveAt(i);
				}
				else
				{
					changedElements.Add (te);
					i += 1;
				}
			}

			// Are there any elements to move?
			if ( textElements.Count > 0 )
			{
				Rectangle bb = Rectangle.Empty;

				foreach ( DrawElement elem in textElements )
				{
					// A single MoveElements shifts the union box of all kept elements, so they
					// move together by lineIncrement.
					bb = bb.IsEmpty ? elem.BoundingBox : Rectangle.Union( elem.BoundingBox, bb );
				}

				Rectangle bb2 = bb;
				bb2.Offset( 0, lineIncrement );

				// The first operation is going to shift the elements down, or apart.                
				MoveElements move = new MoveElements( fScribble );
				move.Do( ElementSelection.CreateSelection( page, null, (DrawElement[])textElements.ToArray(typeof(DrawElement))),
					new Rectangle[] { bb }, new Rectangle[] { bb2 } );
				fBatch.PushBack( move );
			}
			#endregion


			#region Recurse

			if ( info.Count > 0 )
			{
				foreach ( Info i in info )
				{
					// Make sure we don't edit this one again
					if ( i.Element != changedElement )
					{
						CascadeElements ce = new CascadeElements( fScribble );
						// The moved element's old and new rectangles act as a fresh growth of dy,
						// which pushes down whatever lies under it.
						ce.Do( selection, i.Element, i.OldRectangle, i.NewRectangle, changedElements );
						// Nested operations go into this batch, so one undo reverts the whole
						// cascade.
						fBatch.PushBack( ce );
					}
				}
			}
			#endregion
			return fSelection;
		}
	}
}
