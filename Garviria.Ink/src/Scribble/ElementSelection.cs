/*
 * Represents a selection of ink strokes and drawing elements spread over one or more pages, with
 * one ElementSelectionPage per page. The factory overloads normalise their input: a null element
 * array becomes an empty one, and null or empty strokes become null stroke ids. Most overloads
 * then funnel into the two page-array overloads, one of which derives the caret from the
 * selection's bounds. IsEmpty, SelectionTypes and the text checks walk the pages and their
 * elements. Equals matches pages regardless of order.
 */
using System;
using System.Collections;
using System.Drawing;
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	public sealed class ElementSelection : ScribbleSelection, ICollection, IEnumerable
	{
		/// <summary>
		/// One entry per page. Count, the indexer, the enumerator, CopyTo and ToArray all read this
		/// array.
		/// </summary>
		public ElementSelectionPage[] fPages;

		private ElementSelection(Page cursorPage,
			TextElement cursorElement,
			int cursor,
			Point caretLocation,
			ElementSelectionPage[] pages
			)
			: base(cursorPage, cursorElement, cursor, caretLocation)
		{
			fPages = pages;
		}

		public static ElementSelection CreateSelection(Page cursorPage,
			Strokes strokes
			)
		{
			// The cast is needed because a bare null would match both the single-element and the
			// array overloads, and the call would be ambiguous.
			return CreateSelection(cursorPage, strokes, (DrawElement[])null);
		}

		internal static ElementSelection CreateSelection(Page cursorPage,
			Point caretLocation,
			Strokes strokes
			)
		{
			// The four-argument overload turns the null element list into an empty one.
			return CreateSelection(cursorPage, caretLocation, strokes, null);
		}

		public static ElementSelection CreateSelection(Page cursorPage,
			Strokes strokes,
			DrawElement element
			)
		{
			// A null element is wrapped as a one-entry array; it is not treated as having no
			// elements.
			return CreateSelection(cursorPage, strokes, new DrawElement[] { element });
		}

		public static ElementSelection CreateSelection(Page cursorPage,
			Strokes strokes,
			DrawElement[] elements
			)
		{
			// Null means no elements, so the loop below yields an empty array instead of failing.
			if (elements == null)
			{
				elements = new DrawElement[0];
			}
			ElementSelectionElement[] selectionElements
				= new ElementSelectionElement[elements.Length];
			for (int index = 0; index < elements.Length; index++)
			{
				// Each element gets an empty range list, so HasTextRanges stays false for
				// selections built this way.
				selectionElements[index] = new ElementSelectionElement(
					elements[index]);
			}
			StrokeIds strokeIds = null;
			// Strokes are kept as ids made by the page's InkIds. Null or empty strokes leave
			// strokeIds null, which IsEmpty treats the same as an empty id set.
			if (strokes != null && strokes.Count > 0)
			{
				strokeIds = cursorPage.InkIds.CreateStrokeIds(strokes);
			}

			// The result always has exactly one page, the cursor page. The page-array overload
			// then computes the caret from that page's bounds.
			return CreateSelection(cursorPage,
				new ElementSelectionPage[] 
				{
					new ElementSelectionPage(cursorPage, strokeIds, selectionElements)
				}
				);
		}

		/// <summary>
		/// Built the same way as the overload above, except that the caller's caret location is
		/// kept instead of being computed from bounds.
		/// </summary>
		internal static ElementSelection CreateSelection(Page cursorPage,
			Point caretLocation,
			Strokes strokes,
			DrawElement[] elements
			)
		{
			if (elements == null)
			{
				elements = new DrawElement[0];
			}
			ElementSelectionElement[] selectionElements
				= new ElementSelectionElement[elements.Length];
			for (int index = 0; index < elements.Length; index++)
			{
				selectionElements[index] = new ElementSelectionElement(
					elements[index]);
			}
			StrokeIds strokeIds = null;
			if (strokes != null && strokes.Count > 0)
			{
				strokeIds = cursorPage.InkIds.CreateStrokeIds(strokes);
			}

			return CreateSelection(cursorPage, caretLocation,
				new ElementSelectionPage[] 
				{
					new ElementSelectionPage(cursorPage, strokeIds, selectionElements)
				}
				);
		}

		/// <summary>
		/// Unlike the other factories, this one records cursorElement and cursor on the base, and
		/// stores the anchor-to-cursor span as the element's only range.
		/// </summary>
		public static ElementSelection CreateSelection(Page cursorPage,
			TextElement cursorElement,
			int anchor,
			int cursor
			)
		{
			// The caret goes to the centre of the element's box using integer division. For
			// example, a box at (10,20) sized 100x40 gives (60,40).
			Rectangle rect = cursorElement.BoundingBox;
			Point caret = new Point(
				rect.X + rect.Width / 2,
				rect.Y + rect.Height / 2
				);

			//
			//We are going to create a selection fragment with just this
			//	range.
			//

			return new ElementSelection(cursorPage, cursorElement, cursor, caret,
				new ElementSelectionPage[]
				{
					new ElementSelectionPage(
						cursorPage,
						null,
						new ElementSelectionElement[] 
						{
							new ElementSelectionElement(cursorElement,
								new ElementSelectionRange[] 
								{
									new ElementSelectionRange(anchor, cursor)
								}
							)
						}
					)
				}
			);
		}

		internal static ElementSelection CreateSelection(Page cursorPage,
			ElementSelectionPage[] pages
			)
		{
			// The page centre is the fallback caret, used when no listed page is the cursor page.
			Point caret = new Point(cursorPage.Width / 2, cursorPage.Height / 2);
			foreach (ElementSelectionPage selection in pages)
			{
				// Pages are matched by reference. If several entries hold the cursor page, the
				// last one sets the caret.
				if (object.ReferenceEquals(selection.Page, cursorPage))
				{
					// An empty rect marks that nothing has been gathered yet, so the first
					// element's box is taken as is rather than unioned with an empty box at the
					// origin.
					Rectangle rect = Rectangle.Empty;

					Microsoft.Ink.Strokes strokes = selection.GetStrokes();
					if (strokes != null && strokes.Count > 0)
					{
						rect = strokes.GetBoundingBox();
					}
					foreach (ElementSelectionElement element in selection)
					{
						rect = rect.IsEmpty ?
							element.Element.BoundingBox
							: Rectangle.Union(element.Element.BoundingBox, rect);
					}
					// The caret goes to the top-left corner of the combined box. A cursor page
					// entry with neither strokes nor elements gives (0,0), not the centre.
					caret = rect.Location;
				}
			}

			// No cursor element and cursor 0: selections built from a page array carry no text
			// cursor.
			return new ElementSelection(cursorPage, null, 0, caret, pages);
		}

		internal static ElementSelection CreateSelection(Page cursorPage,
			Point caretLocation,
			ElementSelectionPage[] pages
			)
		{
			return new ElementSelection(cursorPage, null, 0, caretLocation, pages);
		}

		public override bool IsEmpty
		{
			get
			{
				// A single page is empty only when it has no elements and no stroke ids. Otherwise
				// only a zero-length page array counts as empty, so two or more pages always
				// report non-empty.
				if (fPages.Length == 1)
				{
					if (fPages[0].Count == 0)
					{
						if (fPages[0].StrokeIds == null ||
							fPages[0].StrokeIds.Count == 0)
						{
							return true;
						}
					}
				}

				return fPages.Length == 0;
			}
		}

		public override SelectionTypes SelectionTypes
		{
			get
			{
				// Flags are OR-ed across every page and element; for example, ink plus a text
				// element gives Ink | Text. None means nothing was found.
				SelectionTypes selectionTypes = SelectionTypes.None;
				foreach (ElementSelectionPage page in fPages)
				{
					Strokes strokes = page.GetStrokes();
					if (strokes != null && strokes.Count > 0)
					{
						selectionTypes = selectionTypes | SelectionTypes.Ink;
					}
					foreach (ElementSelectionElement element in page)
					{
						if (element.Element is ShapeElement)
						{
							selectionTypes = selectionTypes | SelectionTypes.Shape;
						}
						else if (element.Element is PictureElement)
						{
							selectionTypes = selectionTypes | SelectionTypes.Picture;
						}
						else if (element.Element is TextElement)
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

		#region ICollection Members

		public int Count
		{
			// This counts pages, not elements or strokes.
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

		/// <summary>
		/// True as soon as any element on any page carries at least one range.
		/// </summary>
		internal bool HasTextRanges
		{
			get
			{
				foreach (ElementSelectionPage page in fPages)
				{
					foreach (ElementSelectionElement element in page)
					{
						if (element.Count > 0)
						{
							return true;
						}
					}
				}
				return false;
			}
		}

		/// <summary>
		/// False if any page has strokes or any element lacks ranges. A selection with no elements
		/// at all also returns true.
		/// </summary>
		internal bool IsAllTextRanges
		{
			get
			{
				foreach (ElementSelectionPage page in fPages)
				{
					Strokes strokes = page.GetStrokes();
					if (strokes != null && strokes.Count > 0)
					{
						return false;
					}
					foreach (ElementSelectionElement element in page)
					{
						if (element.Count == 0)
						{
							return false;
						}
					}
				}
				return true;
			}
		}

		/// <summary>
		/// Like IsAllTextRanges, but it tests the element type instead of ranges; a selection with
		/// no elements also counts as all text.
		/// </summary>
		internal bool IsAllText
		{
			get
			{
				foreach (ElementSelectionPage page in fPages)
				{
					Strokes strokes = page.GetStrokes();
					if (strokes != null && strokes.Count > 0)
					{
						return false;
					}
					foreach (ElementSelectionElement element in page)
					{
						if (!(element.Element is TextElement))
						{
							return false;
						}
					}
				}
				return true;
			}
		}

		public ElementSelectionPage this[int index]
		{
			get { return fPages[index]; }
		}

		/// <summary>
		/// The cursor page and cursor element must be the same objects and the cursor index must
		/// match. The page arrays must have equal length, and each page here must equal some page
		/// there, in any order. The caret location is not compared.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj is ElementSelection)
			{
				ElementSelection selection = obj as ElementSelection;

				if (!object.ReferenceEquals(this.CursorPage, selection.CursorPage))
				{
					return false;
				}
				if (!object.ReferenceEquals(this.CursorElement, selection.CursorElement))
				{
					return false;
				}
				if (this.Cursor != selection.Cursor)
				{
					return false;
				}
				if (fPages.Length != selection.fPages.Length)
				{
					return false;
				}

				foreach (ElementSelectionPage page in fPages)
				{
					bool pageFound = false;
					foreach (ElementSelectionPage selectionPage in selection.fPages)
					{
						if (object.Equals(page, selectionPage))
						{
							pageFound = true;
							break;
						}
					}
					if (!pageFound)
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
			// This uses ScribbleSelection's hash of the cursor page. Equal selections hold the
			// same cursor page, so they share a hash.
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

		/// <summary>
		/// Routes through the explicit interface member, so the typed and untyped copies share one
		/// path.
		/// </summary>
		public void CopyTo(ElementSelectionPage[] array, int index)
		{
			((ICollection)this).CopyTo(array, index);
		}

		public ElementSelectionPage[] ToArray()
		{
			// Returns a shallow copy: changing the returned array leaves this selection unchanged,
			// but the page objects are shared.
			return fPages.Clone() as ElementSelectionPage[];
		}

	}
}
