/*
 * Three nested holders describe an element selection: a page with optional stroke ids and an array
 * of selected elements, each element with an array of anchor/cursor ranges. All three define
 * structural equality: arrays are compared by length and then by membership, ignoring order.
 * Hashes use only the page or element reference, so equal instances hash alike. The page type also
 * has private helpers that map strokes to the ink elements that contain them, creating drawing
 * elements for strokes that no element claims.
 */
using System;
using System.Collections;
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	#region ElementSelectionPage

	public sealed class ElementSelectionPage
		//
		// Provide for IEnumerable to avoid having to
		//	extract out the array if all we need
		//	is IENumerable
		//
		: IEnumerable
	{
		private Page fPage;
		/// <summary>
		/// Null when the page selection has no strokes; GetStrokes and Equals both handle that
		/// case.
		/// </summary>
		private StrokeIds fStrokeIds;
		private ElementSelectionElement[] fElements;

		internal ElementSelectionPage(Page page,
			StrokeIds strokeIds,
			ElementSelectionElement[] elements
			)
		{
			fPage = page;
			fStrokeIds = strokeIds;
			fElements = elements;
		}

		public Page Page
		{
			get { return fPage; }
		}

		/// <summary>
		/// Returns a new strokes object that contains the strokes in this
		/// selection.
		/// </summary>
		/// <returns>A Strokes object</returns>
		public Strokes GetStrokes()
		{
			// With no ids, an empty Strokes collection from the page's ink is returned instead of
			// null, so callers can test Count directly.
			if (fStrokeIds != null)
			{
				return fStrokeIds.GetStrokes();
			}
			return fPage.Ink.CreateStrokes();
		}

		public StrokeIds StrokeIds
		{
			get
			{
				return fStrokeIds;
			}
		}

		public ElementSelectionElement this[int index]
		{
			get { return fElements[index]; }
		}

		public int Count
		{
			get { return fElements.Length; }
		}

		public override bool Equals(object obj)
		{
			if (obj is ElementSelectionPage)
			{
				ElementSelectionPage selection = obj as ElementSelectionPage;
				// Pages compare by reference, not by content.
				if (!object.ReferenceEquals(this.fPage, selection.fPage))
				{
					return false;
				}
				if (fElements.Length != selection.fElements.Length)
				{
					return false;
				}

				// Each element here must equal some element there, in any order, using
				// ElementSelectionElement.Equals.
				foreach (ElementSelectionElement element in fElements)
				{
					bool elementFound = false;
					foreach (ElementSelectionElement selectionElement in selection.fElements)
					{
						if (object.Equals(element, selectionElement))
						{
							elementFound = true;
							break;
						}
					}
					if (!elementFound)
					{
						return false;
					}
				}

				//
				//If both strokeIds are null, then just pass through to
				//	end of function.  Just need to make sure we do not
				//	access the fStrokeIds fields unless it is not null
				//
				if ((fStrokeIds == null && selection.fStrokeIds != null)
					|| (fStrokeIds != null && selection.fStrokeIds == null))
				{
					return false;
				}
				// A count check followed by a containment check compares the two id collections
				// without regard to order.
				if (fStrokeIds != null)
				{
					// The check above guarantees the other side's ids are also non-null here.
					if (fStrokeIds.Count != selection.fStrokeIds.Count)
					{
						return false;
					}
					foreach (StrokeId id in fStrokeIds)
					{
						if (!selection.fStrokeIds.Contains(id))
						{
							return false;
						}
					}
				}

				return true;
			}
			return false;
		}

		public override int GetHashCode()
		{
			// Equal page selections hold the same page object, so hashing only the page agrees
			// with Equals.
			return fPage.GetHashCode();
		}

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return fElements.GetEnumerator();
		}

		#endregion

		public ElementSelectionElement[] ToArray()
		{
			return fElements.Clone() as ElementSelectionElement[];
		}

		/// <summary>
		/// Maps strokes to elements. Strokes belonging to existing ink word or ink drawing elements
		/// yield those elements, and each leftover stroke becomes a new InkDrawingElement bounded
		/// by that stroke. For example, three strokes where two belong to one word give that word
		/// plus one new drawing element.
		/// </summary>
		private static Element[] ElementsFromStrokes(Page page, Strokes strokes)
		{
			if (strokes == null || strokes.Count <= 0)
			{
				// Null or empty input yields an empty array, never null.
				return new Element[] { };
			}

			// The recursive helper fills this with every stroke of each matched element. Input
			// strokes missing from it are the leftovers handled below.
			Strokes usedStrokes = strokes.Ink.CreateStrokes();
			ArrayList elements = ElementsFromStrokes(
				page.InkElements, strokes, usedStrokes);

			//
			//	See if there are some avaiable stroke that are left over
			//	that we can put in a drawing element
			//

			foreach (Stroke stroke in strokes)
			{
				if (!usedStrokes.Contains(stroke))
				{
					// Each leftover stroke gets its own single-stroke element; leftovers are not
					// grouped into one element.
					Strokes strokes1 = stroke.Ink.CreateStrokes(new int[] { stroke.Id });
					System.Drawing.Rectangle rect = strokes1.GetBoundingBox();
					elements.Add(new InkDrawingElement(page.Document, rect,
						page.InkIds.CreateStrokeIds(strokes1))
						);
				}
			}

			return elements.ToArray(typeof(Element)) as Element[];
		}

		private static ArrayList ElementsFromStrokes(Elements elements, Strokes strokes,
			Strokes usedStrokes)
		{
			ArrayList foundElements = new ArrayList();
			foreach (Element element in elements)
			{
				// Ink words and ink drawings are matched by their strokes; any other element is
				// searched through its child elements.
				if (element is InkWordElement || element is InkDrawingElement)
				{
					//
					//We need to find out if there is any intersection, and
					//	where they interest with the selection
					//
					InkElement inkElement = element as InkElement;

					Strokes checkStrokes = inkElement.GetStrokes();
					foreach (Stroke stroke in checkStrokes)
					{
						if (strokes.Contains(stroke))
						{
							// One shared stroke is enough to take the whole element, and the break
							// keeps the element from being added once per matching stroke.
							foundElements.Add(inkElement);
							usedStrokes.Add(checkStrokes);
							break;
						}
					}
				}
				else
				{
					// Elements without children are skipped, so the recursion ends at leaves that
					// are neither ink words nor ink drawings.
					if (element.Elements.Count > 0)
					{
						foundElements.AddRange(
							ElementsFromStrokes(element.Elements,
							strokes,
							usedStrokes
							)
						);
					}
				}
			}

			return foundElements;
		}
	}

	#endregion

	#region ElementSelectionElement

	public sealed class ElementSelectionElement
		//
		// Provide for IEnumerable to avoid having to
		//	extract out the array if all we need
		//	is IENumerable
		//
		: IEnumerable, IComparable
	{
		private DrawElement fElement;
		/// <summary>
		/// Empty for elements created without ranges; ElementSelection's HasTextRanges and
		/// IsAllTextRanges read only its length.
		/// </summary>
		private ElementSelectionRange[] fRanges;

		internal ElementSelectionElement(DrawElement element)
			: this(element, new ElementSelectionRange[] { })
		{
		}

		internal ElementSelectionElement(DrawElement element,
			ElementSelectionRange[] ranges
			)
		{
			fElement = element;
			fRanges = ranges;
		}

		public DrawElement Element
		{
			get { return fElement; }
		}

		public override bool Equals(object obj)
		{
			if (obj is ElementSelectionElement)
			{
				ElementSelectionElement selection = obj as ElementSelectionElement;
				// Elements compare by reference. Ranges are compared by count and then by
				// membership, ignoring order.
				if (!object.ReferenceEquals(fElement, selection.fElement))
				{
					return false;
				}
				if (fRanges.Length != selection.fRanges.Length)
				{
					return false;
				}
				foreach (ElementSelectionRange range in fRanges)
				{
					bool rangeFound = false;
					foreach (ElementSelectionRange selectionRange in selection.fRanges)
					{
						if (object.Equals(range, selectionRange))
						{
							rangeFound = true;
							break;
						}
					}
					if (!rangeFound)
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
			// Equal instances wrap the same element, so hashing only the element agrees with
			// Equals.
			return fElement.GetHashCode();
		}

		#region IEnumerable Members

		public int Count
		{
			get { return fRanges.Length; }
		}

		public ElementSelectionRange this[int index]
		{
			get { return fRanges[index]; }
		}

		public IEnumerator GetEnumerator()
		{
			return fRanges.GetEnumerator();
		}

		#endregion

		public ElementSelectionRange[] ToArray()
		{
			// Shallow copy; the range objects are shared with this instance.
			return fRanges.Clone() as ElementSelectionRange[];
		}

		#region IComparable Members

		public int CompareTo(object obj)
		{
			// Anything of another type, including null, throws. Ordering is decided by the wrapped
			// elements' own CompareTo.
			if (!(obj is ElementSelectionElement))
			{
				throw new ArgumentException("obj is not the same type as this instance.");
			}
			ElementSelectionElement element = obj as ElementSelectionElement;

			return fElement.CompareTo(element.Element);
		}

		#endregion
	}

	#endregion

	#region ElementSelectionRange

	/// <summary>
	/// Anchor and cursor are stored as given, with no reordering, so the anchor may come after the
	/// cursor.
	/// </summary>
	public sealed class ElementSelectionRange
	{
		private int fAnchor;
		private int fCursor;

		internal ElementSelectionRange(int anchor,
			int cursor
			)
		{
			fAnchor = anchor;
			fCursor = cursor;
		}

		public int Anchor
		{
			get { return fAnchor; }
		}

		public int Cursor
		{
			get { return fCursor; }
		}

		public override bool Equals(object obj)
		{
			if (obj is ElementSelectionRange)
			{
				ElementSelectionRange range = obj as ElementSelectionRange;
				// Order matters here: (2,5) and (5,2) are not equal.
				return
					fAnchor == range.fAnchor
					&& fCursor == range.fCursor;
			}
			return false;
		}

		public override int GetHashCode()
		{
			// XOR gives (2,5) and (5,2) the same hash of 7; that is allowed, because unequal
			// values may collide.
			return fAnchor.GetHashCode() ^ fCursor.GetHashCode();
		}
	}

	#endregion
}
