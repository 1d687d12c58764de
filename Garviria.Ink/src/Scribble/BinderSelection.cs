/*
 * A selection described by an anchor point, a cursor point and an info object rather than by pages
 * or elements. It is built only through CreateSelection and always classifies itself as Other. Its
 * base gets no cursor element, cursor index 0, and the cursor point as caret location.
 */
using System.Drawing;

namespace Garviria.Ink.Scribble
{
	internal class BinderSelection : ScribbleSelection
	{
		private Point fAnchorPoint;
		private Point fCursorPoint;
		private BinderSelectionInfo fInfo;

		private BinderSelection(Page cursorPage,
			Point anchorPoint,
			Point cursorPoint,
			BinderSelectionInfo info)
			: base(cursorPage, null, 0, cursorPoint)
		{
			fAnchorPoint = anchorPoint;
			fCursorPoint = cursorPoint;
			fInfo = info;
		}

		public static BinderSelection CreateSelection(Page cursorPage,
			Point anchorPoint,
			Point cursorPoint,
			BinderSelectionInfo info
			)
		{
			return new BinderSelection(cursorPage, anchorPoint, cursorPoint, info);
		}

		public override bool IsEmpty
		{
			// It never reports empty, so the inherited ScribbleSelection.Equals, which needs both
			// sides empty, never matches a binder selection.
			get { return false; }
		}

		public override SelectionTypes SelectionTypes
		{
			get { return SelectionTypes.Other; }
		}

		public Point AnchorPoint
		{
			get { return fAnchorPoint; }
		}

		public Point CursorPoint
		{
			get { return fCursorPoint; }
		}

		public BinderSelectionInfo Info
		{
			get { return fInfo; }
		}
	}
}
