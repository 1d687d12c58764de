/*
 * Holds a list of InkElement objects. The constructors and the Elements setter copy the given
 * entries into the class's own list, while the getter returns that list itself, so callers'
 * changes affect it.
 */
using System.Collections;

namespace Garviria.Ink.Note
{
	public class FindCursor
	{
		private ArrayList fElements = new ArrayList();

		public FindCursor()
		{
		}

		public FindCursor(InkElement element)
		{
			fElements.Add(element);
		}

		public FindCursor(ArrayList elements)
		{
			InkElement[] tempElements = (InkElement[]) elements.ToArray( typeof(InkElement) );
			fElements.AddRange( tempElements );
		}


		public ArrayList Elements
		{
			get
			{
				return fElements;
			}
			set
			{
				// ToArray throws InvalidCastException if any entry is not an InkElement, and it
				// runs before Clear, so a failed set leaves the list unchanged.
				InkElement[] tempElements = (InkElement[]) value.ToArray( typeof(InkElement) );
				fElements.Clear();
				fElements.AddRange( tempElements );
			}
		}
	}
}
