/*
 * A selection of whole pages with a cursor page and a caret fixed at (0,0). The array factory
 * clones its input, so later edits to the caller's array don't change the selection. The type
 * flags come from each page's full ink and draw elements. Equality compares the cursor page by
 * reference and the page list regardless of order.
 */
using System;
using System.Collections;
using System.Drawing;

namespace Garviria.Ink.Scribble
{
	public sealed class PageSelection : ScribbleSelection, ICollection, IEnumerable
	{
		private Page[] fPages;

		private PageSelection(Page cursorPage,
			Point caretLocation,
			Page[] pages
			)
			: base(cursorPage, null, 0, caretLocation)
		{
			fPages = pages;
		}

		public override bool IsEmpty
		{
			// Reports non-empty even when the page array has no entries.
			get { return false; }
		}

		public override SelectionTypes SelectionTypes
		{
			get
			{
				SelectionTypes selectionTypes = SelectionTypes.None;
				foreach (Page page in fPages)
				{
					// Any stroke on the page counts, since the whole page is selected.
					if (page.Ink.Strokes.Count > 0)
					{
						selectionTypes = selectionTypes | SelectionTypes.Ink;
					}
					foreach (Element element in page.DrawElements)
					{
						if (element is ShapeElement)
						{
							selectionTypes = selectionTypes | SelectionTypes.Shape;
						}
						else if (element is PictureElement)
						{
							selectionTypes = selectionTypes | SelectionTypes.Picture;
						}
						else if (element is TextElement)
						{
							selectionTypes = selectionTypes | SelectionTypes.Text;
						}
						else
						{
							selectionTypes = selectionTypes | SelectionTypes.Other;
						}
					}
				}
				return selectionTypes;
			}
		}

		public static PageSelection CreateSelection(Page cursorPage)
		{
			// Selects only the cursor page.
			return CreateSelection(cursorPage, new Page[] { cursorPage });
		}

		public static PageSelection CreateSelection(Page cursorPage, Pages pages)
		{
			Point caret = new Point(0, 0);
			return new PageSelection(cursorPage, caret, pages.ToArray());
		}

		public static PageSelection CreateSelection(Page cursorPage, Page[] pages)
		{
			Point caret = new Point(0, 0);
			// Cloning keeps the stored array separate from the caller's array; the pages
			// themselves are shared.
			return new PageSelection(cursorPage, caret, pages.Clone() as Page[]);
		}

		#region ICollection Members

		public int Count
		{
			get { return fPages.Length; }
		}

		bool ICollection.IsSynchronized
		{
			get { return false; }
		}

		object ICollection.SyncRoot
		{
			get { return null; }
		}

		#endregion

		public Page this[int index]
		{
			get { return fPages[index]; }
		}

		public override bool Equals(object obj)
		{
			if (obj is PageSelection)
			{
				PageSelection selection = obj as PageSelection;

				if (!object.ReferenceEquals(this.CursorPage, selection.CursorPage))
				{
					return false;
				}

				if (fPages.Length != selection.fPages.Length)
				{
					return false;
				}

				foreach (Page page in fPages)
				{
					// Array.IndexOf uses each page's Equals, whereas the cursor page check above
					// uses reference equality.
					if (Array.IndexOf(selection.fPages, page) < 0)
					{
						return false;
					}
				}
				return true;
			}
			return false;
		}

		public override int GetHashCode()
		{
			// Uses the base hash of the cursor page; equal selections share that page, so they
			// share a hash.
			return base.GetHashCode();
		}

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return fPages.GetEnumerator();
		}

		#endregion

		#region ICollection Members

		void ICollection.CopyTo(Array array, int index)
		{
			fPages.CopyTo(array, index);
		}

		#endregion

		public void CopyTo(Page[] array, int index)
		{
			((ICollection)this).CopyTo(array, index);
		}

		public Page[] ToArray()
		{
			// Shallow copy of the page array.
			return fPages.Clone() as Page[];
		}
	}
}
