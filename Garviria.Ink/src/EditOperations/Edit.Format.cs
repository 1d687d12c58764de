/*
 * Applies one Format to a selection and keeps what is needed to undo and redo it. Do picks a
 * loader for the kind of selection (whole pages, selected elements or a bare text cursor). The
 * loader builds one PageInfo per page. While loading, stroke formatting is run at once through
 * FormatStrokes operations, and old and new text or shape formats are captured. Do, Redo and Undo
 * then apply the stored formats, refresh the bounding boxes of container elements and resize the
 * pages. Undo and Redo use the fSelection and fPageInfos filled by Do, so Do must run first.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Collections;
using Microsoft.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	internal class FormatElements : EditOperation
	{
		/// <summary>
		/// Base record naming the element whose format is stored; subclasses add the before and
		/// after values.
		/// </summary>
		private class ElementInfo
		{
			public DrawElement Element;
		}

		/// <summary>
		/// Captures both the character and the paragraph formatting of one text range before and
		/// after the change, so Undo and Redo can reapply either state directly instead of
		/// recomputing it.
		/// </summary>
		private class TextInfo : ElementInfo
		{
			public CharacterRange OldFormat;
			public CharacterRange NewFormat;
			public ParagraphRange OldParaFormat;
			public ParagraphRange NewParaFormat;
		}

		/// <summary>
		/// The Color.Empty defaults never survive for an element loaded through LoadElement,
		/// because it assigns all four colors.
		/// </summary>
		private class ShapeInfo : ElementInfo
		{
			public Color OldColor = Color.Empty;
			public Color OldFillColor = Color.Empty;
			public Color NewColor = Color.Empty;
			public Color NewFillColor = Color.Empty;
		}

		/// <summary>
		/// Per-page undo data: stroke formatting operations in the order they ran, text and shape
		/// format records, and container elements whose bounding boxes depend on their children.
		/// </summary>
		private class PageInfo
		{
			public Page Page;
			public ArrayList FormatStrokes = new ArrayList();
			public ArrayList Elements = new ArrayList();
			public ArrayList UpdateBoundingBoxElements = new ArrayList();
		}

		private Scribble.Scribble fScribble;
		private Scribble.ScribbleSelection fSelection;
		private Garviria.Ink.Format fFormat;
		/// <summary>
		/// Filled once by Do in the order the selection enumerates pages; Undo walks it backwards
		/// and Redo forwards.
		/// </summary>
		private ArrayList fPageInfos = new ArrayList();
		
		public FormatElements(Scribble.Scribble scribble)
			: base(scribble)
		{
			fScribble = scribble;
		}

		public override Selection Undo(Selection selection)
		{
			// Pages are restored in reverse order of application, so the last change is undone
			// first.
			for (int p = fPageInfos.Count - 1; p >= 0; p--)
			{
				PageInfo pageInfo = (PageInfo)fPageInfos[p];

				foreach (ElementInfo elementInfo in pageInfo.Elements)
				{
					//force a repaint
					fScribble.InternalInvalidate(pageInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);

					if (elementInfo is TextInfo)
					{
						(elementInfo.Element as TextElement).ApplyCharacterRange((elementInfo as TextInfo).OldFormat);
						(elementInfo.Element as TextElement).ApplyParagraphRange((elementInfo as TextInfo).OldParaFormat);
					}
					else if (elementInfo is ShapeInfo)
					{
						(elementInfo.Element as ShapeElement).LineColor = (elementInfo as ShapeInfo).OldColor;
						(elementInfo.Element as ShapeElement).FillColor = (elementInfo as ShapeInfo).OldFillColor;
					}

					//force a repaint
					fScribble.InternalInvalidate(pageInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);
				}
				
				// FormatStrokes operations are undone in reverse of the order they were recorded,
				// in case several of them touched the same strokes.
				for (int i = pageInfo.FormatStrokes.Count - 1; i >= 0; i--)
				{
					FormatStrokes formatStrokes = (FormatStrokes)pageInfo.FormatStrokes[i];
					formatStrokes.Undo(fSelection);
				}

				// Containers are refreshed only after their children's formats are restored,
				// because their bounding boxes are computed from the children.
				foreach (Element element in pageInfo.UpdateBoundingBoxElements)
				{
					if (element is GroupElement)
						(element as GroupElement).UpdateBoundingBox();
					else if (element is InkElement)
						(element as InkElement).UpdateBoundingBox();

					fScribble.InternalInvalidate(pageInfo.Page, element.BoundingBox);
				}
				pageInfo.Page.UpdateSize();
			}
			
			fScribble.InternalChanged();
			return fSelection;
		}

		public override Selection Redo(Selection selection)
		{
			// Stroke formatting is replayed before element formats, the same order Do produces,
			// because the loaders run FormatStrokes.Do before Do applies any element format.
			foreach (PageInfo pageInfo in fPageInfos)
			{
				foreach (FormatStrokes formatStrokes in pageInfo.FormatStrokes)
					formatStrokes.Redo(fSelection);

				foreach (ElementInfo elementInfo in pageInfo.Elements)
				{
					//force a repaint
					fScribble.InternalInvalidate(pageInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);

					if (elementInfo is TextInfo)
					{
						(elementInfo.Element as TextElement).ApplyCharacterRange((elementInfo as TextInfo).NewFormat);
						(elementInfo.Element as TextElement).ApplyParagraphRange((elementInfo as TextInfo).NewParaFormat);
					}
					else if (elementInfo is ShapeInfo)
					{
						(elementInfo.Element as ShapeElement).LineColor = (elementInfo as ShapeInfo).NewColor;
						(elementInfo.Element as ShapeElement).FillColor = (elementInfo as ShapeInfo).NewFillColor;
					}

					//force a repaint
					fScribble.InternalInvalidate(pageInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);
				}

				foreach (Element element in pageInfo.UpdateBoundingBoxElements)
				{
					if (element is GroupElement)
						(element as GroupElement).UpdateBoundingBox();
					else if (element is InkElement)
						(element as InkElement).UpdateBoundingBox();

					fScribble.InternalInvalidate(pageInfo.Page, element.BoundingBox);
				}
				pageInfo.Page.UpdateSize();
			}

			fScribble.InternalChanged();
			return fSelection;
		}

		public Selection Do(Selection selection, Garviria.Ink.Format format)
		{
			// The cast throws if the selection is not a ScribbleSelection; the checks below are
			// tried in order, so a cursor is used only when the selection is neither kind.
			fSelection = (Scribble.ScribbleSelection)selection;
			fFormat = format;

			if (fSelection is Scribble.PageSelection)
				LoadFromPageSelection();
			else if (fSelection is Scribble.ElementSelection)
				LoadFromElementSelection();
            else if (fSelection.CursorElement != null)
				LoadFromCursorElement();
			else
				throw new InvalidOperationException("You can only apply formatting to a PageSelection or an ElementSelection");

			// Stroke formatting has already been applied while loading; this loop applies only the
			// text and shape formats that were captured.
			foreach (PageInfo pageInfo in fPageInfos)
			{
				foreach (ElementInfo elementInfo in pageInfo.Elements)
				{
					//force a repaint
					fScribble.InternalInvalidate(pageInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);

					if (elementInfo is TextInfo)
					{
						(elementInfo.Element as TextElement).ApplyCharacterRange((elementInfo as TextInfo).NewFormat);
						(elementInfo.Element as TextElement).ApplyParagraphRange((elementInfo as TextInfo).NewParaFormat);
					}
					else if (elementInfo is ShapeInfo)
					{
						(elementInfo.Element as ShapeElement).LineColor = (elementInfo as ShapeInfo).NewColor;
						(elementInfo.Element as ShapeElement).FillColor = (elementInfo as ShapeInfo).NewFillColor;
					}

					//force a repaint
					fScribble.InternalInvalidate(pageInfo.Page, elementInfo.Element.BoundingBoxWithAdornments);
				}

				// Group, paragraph and line elements are refreshed here because formatting their
				// ink or text children may have changed their extent.
				foreach (Element element in pageInfo.UpdateBoundingBoxElements)
				{
					if (element is GroupElement)
						(element as GroupElement).UpdateBoundingBox();
					else if (element is InkElement)
						(element as InkElement).UpdateBoundingBox();

					fScribble.InternalInvalidate(pageInfo.Page, element.BoundingBox);
				}
				pageInfo.Page.UpdateSize();
			}

			fScribble.InternalChanged();
			return fSelection;
		}

		private void LoadFromPageSelection()
		{
			Scribble.PageSelection pageSelection = fSelection as Scribble.PageSelection;

			foreach (Scribble.Page page in pageSelection)
			{
				PageInfo pageInfo = new PageInfo();
				pageInfo.Page = page;

				Selection selection = fScribble.CreateSelection(page);

				// Only the attributes the Format marks as valid are set; the others keep
				// DrawingAttributes defaults. Style and mask are passed on unconditionally.
				DrawingAttributes da = new DrawingAttributes();
				if (fFormat.ColorValid)
					da.Color = fFormat.Color;
				if (fFormat.SizeValid)
				{
					da.Width = fFormat.Size.Width;
					da.Height = fFormat.Size.Height;
				}
				if (fFormat.PenTipValid)
					da.PenTip = fFormat.PenTip;
				Garviria.Ink.Format.SetStyle(da, fFormat.Style);
				Garviria.Ink.Format.SetMask(da, fFormat.Mask);
				
				FormatStrokes formatStrokes = new FormatStrokes(fScribble);
				// Formats every stroke of the page's ink, not only those inside elements.
				formatStrokes.Do(fScribble.CreateSelection(selection, page.Ink.Strokes), da);
				pageInfo.FormatStrokes.Add(formatStrokes);

				foreach (DrawElement element in page.DrawElements)
					LoadElement(pageInfo, element);

				fPageInfos.Add(pageInfo);
			}
		}

		private void LoadFromElementSelection()
		{
			Scribble.ElementSelection elementSelection = fSelection as Scribble.ElementSelection;

			foreach (Scribble.ElementSelectionPage elementSelectionPage in elementSelection)
			{
				PageInfo pageInfo = new PageInfo();
				pageInfo.Page = elementSelectionPage.Page;

				Selection selection = fScribble.CreateSelection(elementSelectionPage.Page);

				DrawingAttributes da = new DrawingAttributes();
				if (fFormat.ColorValid)
					da.Color = fFormat.Color;
				if (fFormat.SizeValid)
				{
					da.Width = fFormat.Size.Width;
					da.Height = fFormat.Size.Height;
				}
				if (fFormat.PenTipValid)
					da.PenTip = fFormat.PenTip;
				Garviria.Ink.Format.SetStyle(da, fFormat.Style);
				Garviria.Ink.Format.SetMask(da, fFormat.Mask);

				FormatStrokes formatStrokes = new FormatStrokes(fScribble);
				// Only the strokes the element selection holds for this page are formatted.
				formatStrokes.Do(fScribble.CreateSelection(selection, elementSelectionPage.GetStrokes()), da);
				pageInfo.FormatStrokes.Add(formatStrokes);

				foreach (Scribble.ElementSelectionElement selectionElement in elementSelectionPage)
				{
					// A text element with selected ranges is formatted one range at a time. A text
					// element with no ranges, and any other element, is formatted as a whole.
					if (selectionElement.Count > 0 && selectionElement.Element is TextElement)
					{
						foreach (Scribble.ElementSelectionRange range in selectionElement)
							LoadTextRange(pageInfo, selectionElement.Element as TextElement, range.Anchor, range.Cursor);
					}
					else
						LoadElement(pageInfo, selectionElement.Element);
				}

				fPageInfos.Add(pageInfo);
			}
		}

		private void LoadFromCursorElement()
		{
			PageInfo pageInfo = new PageInfo();
			pageInfo.Page = fSelection.CursorPage;
			// A bare cursor gives an empty range (anchor equals cursor), so only the paragraph
			// format and the cursor's insertion format take effect.
			LoadTextRange(pageInfo, fSelection.CursorElement, fSelection.Cursor, fSelection.Cursor);
			fPageInfos.Add(pageInfo);
		}

		private void LoadTextRange(PageInfo pageInfo, TextElement text, int anchor, int cursor)
		{
			TextInfo textInfo = new TextInfo();
			textInfo.Element = text;

			// Anchor and cursor may be in either order; anchor 10 and cursor 4 give start 4 and
			// length 6.
			int start = Math.Min(anchor, cursor);
			int length = Math.Abs(anchor - cursor);

			//if the text is not selected include the next line if on the last line of the paragraph
			int firstParagraphStart = text.GetStartOfParagraphCursor(text.GetCursorParagraph(start).Index);
			int lastParagraphEnd = text.GetEndOfParagraphCursor(text.GetCursorParagraph(start + length).Index);
			int lastParagraphLength = lastParagraphEnd - firstParagraphStart;
			// When the range covers exactly whole paragraphs, the character range is widened by
			// one. For example, a cursor at the start of an empty paragraph gives start equal to
			// firstParagraphStart and length 0 equal to lastParagraphLength, so length becomes 1.
			if (start == firstParagraphStart && length == lastParagraphLength)
				length += 1;

			textInfo.OldFormat = text.GetCharacterRange(start, length);
			textInfo.NewFormat = text.GetCharacterRange(start, length, fFormat);

			// Paragraph formatting uses the unwidened span from the first paragraph's start to the
			// last paragraph's end.
			textInfo.OldParaFormat = text.GetParagraphRange(firstParagraphStart, lastParagraphLength);
			textInfo.NewParaFormat = text.GetParagraphRange(firstParagraphStart, lastParagraphLength, fFormat);

			pageInfo.Elements.Add(textInfo);
		}

		private void LoadElement(PageInfo pageInfo, Element element)
		{
			ElementInfo elementInfo = null;

			if (element is TextElement)
			{
				TextInfo textInfo = new TextInfo();
				TextElement text = element as TextElement;
				textInfo.Element = text;
				// A whole text element is formatted from position 0 through its full length, for
				// both characters and paragraphs.
				textInfo.OldFormat = text.GetCharacterRange(0, text.Length);
				textInfo.NewFormat = text.GetCharacterRange(0, text.Length, fFormat);
				textInfo.OldParaFormat = text.GetParagraphRange(0, text.Length);
				textInfo.NewParaFormat = text.GetParagraphRange(0, text.Length, fFormat);
				elementInfo = textInfo;
			}
			else if (element is ShapeElement)
			{
				ShapeInfo shapeInfo = new ShapeInfo();
				ShapeElement shape = element as ShapeElement;
				shapeInfo.Element = shape;
				shapeInfo.OldColor = shape.LineColor;
				shapeInfo.OldFillColor = shape.FillColor;
				// Colors the Format does not carry keep the shape's current values, so Undo and
				// Redo reassign them unchanged.
				if (fFormat.ColorValid)
					shapeInfo.NewColor = fFormat.Color;
				else
					shapeInfo.NewColor = shape.LineColor;
				if (fFormat.FillColorValid)
					shapeInfo.NewFillColor = fFormat.FillColor;
				else
					shapeInfo.NewFillColor = shape.FillColor;
				elementInfo = shapeInfo;
			}
			else if (element is InkDrawingElement || element is InkWordElement)
			{
				// Ink words and drawings get their own FormatStrokes operation over just their
				// strokes, recorded on this page.
				Selection selection = fScribble.CreateSelection(pageInfo.Page);

				DrawingAttributes da = new DrawingAttributes();
				if (fFormat.ColorValid)
					da.Color = fFormat.Color;
				if (fFormat.SizeValid)
				{
					da.Width = fFormat.Size.Width;
					da.Height = fFormat.Size.Height;
				}
				if (fFormat.PenTipValid)
					da.PenTip = fFormat.PenTip;
				Garviria.Ink.Format.SetStyle(da, fFormat.Style);
				Garviria.Ink.Format.SetMask(da, fFormat.Mask);

				FormatStrokes formatStrokes = new FormatStrokes(fScribble);
				formatStrokes.Do(fScribble.CreateSelection(selection, (element as InkElement).GetStrokes()), da);
				pageInfo.FormatStrokes.Add(formatStrokes);
			}
			else if (element is GroupElement || element is InkParagraphElement || element is InkLineElement)
			{
				// Containers are not formatted themselves. Their children are loaded recursively,
				// and the container is queued so its bounding box is refreshed afterward. Other
				// element kinds add nothing.
				foreach (Element subElement in element.Elements)
					LoadElement(pageInfo, subElement);
				pageInfo.UpdateBoundingBoxElements.Add(element);
			}
			
			if (elementInfo != null)
				pageInfo.Elements.Add(elementInfo);
		}
	}
}
