using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Runtime.InteropServices;
using Microsoft.Ink;
using System.Resources;
using System.Diagnostics;
using System.Web;

using Garviria.Ink;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Provides a Writing Instrument control.
	/// </summary>
	public partial class Scribble : Doodle
	{
		/// <summary>
		/// Hittest for pointer is over the current text selection.
		/// </summary>
		bool OverTextSelection(int x, int y)
		{
			Point point = new Point(x, y);
			ElementSelection selection = Selection as ElementSelection;
			Scale2d scale = GetScale();

			if (selection == null)
				return false;

			foreach (ElementSelectionPage page in selection)
			foreach (ElementSelectionElement record in page)
			if (record.Count > 0 && 
				record.Element is TextElement)
			{
				TextElement text = record.Element as TextElement;
				if (text.HitTest(point))
				{
					// The point is mapped to a character index using the current view scale.
					int cursor = text.GetPointCursor(point, scale.X, scale.Y);

					// A range may run either way, so it is normalized; the end is exclusive, so a
					// point on the last selected character's right side does not count.
					foreach (ElementSelectionRange range in record)
					if (cursor >= Math.Min(range.Anchor, range.Cursor) &&
						cursor < Math.Max(range.Anchor, range.Cursor))
					if (text.GetLineBoundingBox(text.GetCursorLine(cursor).Index).Contains(point))
						return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Hittest for pointer is over the current binder selection.
		/// </summary>
		bool OverBinderSelection(int x, int y)
		{
			BinderSelection selection = Selection as BinderSelection;

			if (selection != null &&
				Page.IBinder != null &&
				selection.CursorPage == Page)
			{
				foreach (Rectangle rectangle in selection.Info.Rectangles)
					if (rectangle.Contains(x, y))
						return true;
			}

			return false;
		}

		/// <summary>
		/// Determine if mouse hover/click is over flag.
		/// </summary>
		bool OverFlag()
		{
			return (fHotSpot && !fHyperlinkHotSpot);
		}

		/// <summary>
		/// Gets the rectangle representing the flag at the mouse position.
		/// </summary>
		Rectangle GetFlagRectangle(int x, int y)
		{
			Point point = new Point(x, y);

			// Elements are walked from last to first, so the topmost drawn element wins when
			// several overlap the point.
			for (int i = Page.DrawElements.Count - 1; i >= 0; i--)
			{
				DrawElement drawElement = Page.DrawElements[i] as DrawElement;
				Rectangle boundingBoxWithAdornments = drawElement.BoundingBoxWithAdornments;

				if (boundingBoxWithAdornments.Contains(point))
				{
					Rectangle[] flags = new Rectangle[0];

					if (drawElement is TextElement)
					{
						TextElement text = drawElement as TextElement;

						// When paragraphs overlap the point, the flags of the last matching
						// paragraph are used.
						for (int j = 0; j < text.Paragraphs; j++)
						if (text.GetParagraphBoundingBoxWithAdornments(j).Contains(point))
						{
							flags = text.GetParagraphFlagBoundingBoxes(j);
						}
					}
					else
					{
						flags = drawElement.GetFlagBoundingBoxes();
					}
					int count = flags.Length;

					for (int j = 0; j < count; j++)
					{
						Rectangle flag = flags[j];

						if (flag.Contains(point))
							return flag;
					}
				}
			}

			return Rectangle.Empty;
		}
		/// <summary>
		/// Determine if mouse hover/click is over hyperlink.
		/// </summary>
		bool OverHyperlink()
		{
			return (fHotSpot && fHyperlinkHotSpot && !Overlay.RightButton);
		}
		/// <summary>
		/// Launch the specified hyperlink.
		/// </summary>
		void LaunchHyperlink(string url)
		{
			if (InvokeRequired)
			{
				// The call is marshalled to the UI thread, returns at once, and may run after the
				// control was disposed, hence the check below.
				BeginInvoke(new HyperlinkDelegate(LaunchHyperlink), new Object[] { url });

				return;
			}
			if (IsDisposed)
				return;
			try
			{
				Uri uri = new UriBuilder(url).Uri;

				// File URIs are never launched; only non-file links reach the event and the shell.
				if (uri.IsFile)
					return;

				url = uri.AbsoluteUri;

				HyperlinkCancelEventArgs ea = new HyperlinkCancelEventArgs(url);

				// Handlers may cancel the launch or replace the URL that gets started.
				OnLaunchingHyperlink(ea);

				if (!ea.Cancel)
				{
					Process.Start(ea.Url);
				}
			}
			catch (UriFormatException)
			{
			}
		}

		/// <summary>
		/// Determine hyperlink at mouse hover/click position and launch.
		/// </summary>
		void LaunchHyperlink(int x, int y)
		{
			Point point = new Point(x, y);
			DrawElement drawElement = Page.DrawElementHitTest(point);

			if (drawElement != null)
			{
				string url = GetHyperlink(drawElement, point);

				// GetHyperlink returns an empty string, never null, when no link is found.
				if (url.Length > 0)
					LaunchHyperlink(url);
			}
		}

		/// <summary>
		/// Determine hyperlink at point in an element.
		/// Recursively search subelements if element has no valid hyperlink.
		/// </summary>
		string GetHyperlink(DrawElement element, Point point)
		{
			if (element is TextElement)
			{
				Scale2d scale = GetScale();
				TextElement text = element as TextElement;
				string link = text.GetPointLink(point, scale.X, scale.Y);

				if (link != null && link.Length > 0)
					return link;
			}
			else if (element.Elements.Count > 0)
			{
				// If element has subelements, go through each hit subelement recursively
				for (int i = 0; i < element.Elements.Count; i++)
				{
					Element subelement = element.Elements[i];

					if (subelement is DrawElement)
					{
						DrawElement drawElement = subelement as DrawElement;

						if (drawElement.HitTest(point))
						{
							string url = GetHyperlink(subelement as DrawElement, point);

							if (url.Length > 0)
								return url;
						}
					}
				}
			}

			return String.Empty;
		}

		/// <summary>
		/// Gets the current format of the selection.
		/// </summary>
		internal Format GetFormatFromSelection(Selection selection)
		{
			Format format = new Format();
			// Style and Mask start as All so that later merges can only clear flags.
			format.Style = FormatFlags.All;
			format.Mask = FormatFlags.All;
			FormatFlags initialized = FormatFlags.None;

			// Gather information from the selection
			if (selection is ElementSelection)
			{
				foreach (ElementSelectionPage page in selection as ElementSelection)
				{
					foreach (ElementSelectionElement record in page)
					{
						if (record.Count > 0 &&
							record.Element is TextElement)
						{
							foreach (ElementSelectionRange range in record)
							{
								GetFormatFromRange(ref initialized, format, record.Element as TextElement, range.Anchor, range.Cursor);
							}
						}
						else
						{
							GetFormatFromElement(ref initialized, format, record.Element);
						}
					}

					// Loose strokes on each page are merged into the same format as the elements.
					Microsoft.Ink.Strokes strokes = page.GetStrokes();

					if (strokes != null && strokes.Count > 0)
					{
						GetFormatFromStrokes(ref initialized, format, strokes);
					}
				}
			}
			else if (selection is PageSelection)
			{
				foreach (Page page in selection as PageSelection)
				{
					foreach (DrawElement element in page.DrawElements)
					{
						GetFormatFromElement(ref initialized, format, element);
					}

					Microsoft.Ink.Strokes strokes = page.Ink.Strokes;

					if (strokes != null && strokes.Count > 0)
					{
						GetFormatFromStrokes(ref initialized, format, strokes);
					}
				}
			}

			// If all strokes are the same color, the color is valid and it exists
			// Default to cursor color if all strokes were not the same or no strokes were found
			if ((initialized & FormatFlags.Color) == 0)
			{
				// If the selection is empty and we have a default drawing color, return it
				// Otherwise, return the text color
				if (this.Selection.IsEmpty && Overlay.CurrentMode is WritingInstrumentMode)
				{
					format.Color = Overlay.DefaultDrawingAttributes.Color;
				}
				else 
				{
					format.Color = fCurrentAttributes.Color;
				}
				// Otherwise, leave format.ColorValid unchanged so it stays false
			}

			if ((initialized & FormatFlags.Size) == 0)
			{
				format.Size = new Size(
					(int)Overlay.DefaultDrawingAttributes.Width, 
					(int)Overlay.DefaultDrawingAttributes.Height
					);
			}

			if ((initialized & FormatFlags.PenTip) == 0)
			{
				format.PenTip = Overlay.DefaultDrawingAttributes.PenTip;
			}

			// Fill of the rectangle should be off by default
			if ((initialized & FormatFlags.FillColor) == 0)
			{
				format.FillColor = Color.Empty;
			}

			if ((initialized & FormatFlags.FontName) == 0)
			{
				format.FontName = fCurrentAttributes.Font.FontFamily.Name;
			}

			if ((initialized & FormatFlags.FontSize) == 0)
			{
				format.FontSize = fCurrentAttributes.Font.SizeInPoints;
			}

			if ((initialized & FormatFlags.Link) == 0)
			{
				format.Link = fCurrentAttributes.Link;
			}

			if ((initialized & FormatFlags.Baseline) == 0)
			{
				format.Baseline = fCurrentAttributes.Baseline;
			}

			if ((initialized & FormatFlags.Alignment) == 0)
			{
				format.Alignment = fCurrentAttributes.Alignment;
			}

			if ((initialized & FormatFlags.ListFormat) == 0)
			{
				format.ListFormat = fCurrentAttributes.ListFormat;
			}

			if ((initialized & FormatFlags.AllStyles) == 0)
			{
				format.Style = (FormatFlags)fCurrentAttributes.Font.Style;
			}
			
			// GetCursorFormat and GetFormatFromStrokes will set FormatFlags.Style, 
			// so we should make sure we don't "see" any flag that isn't available
			// on the current OS, even though we can set it.
			if ((format.Mask & FormatFlags.AllStyles) != 0)
			{
				FontStyle fstyle = FontStyle.Regular; 
				fstyle |= (FontStyle)format.Style;

				FormatFlags flags = format.Mask;

				if (format.FontNameValid)
				{
					try
					{
						using (FontFamily fam = new FontFamily(format.FontName))
						{
							fstyle = Garviria.Ink.Format.GetSafeFontStyle(fam,fstyle);
						}
					}
					catch (Exception)
					{
						//Doesn't exist on this system.
					}
				}
				format.Style = (FormatFlags)fstyle;
				format.Mask = flags;
			}
			return format; 
		}
	
		/// <summary>
		/// Get format information from the element; recursively get format from sub-elements.
		/// </summary>
		private void GetFormatFromRange(ref FormatFlags initialized, Format format, 
			TextElement text, int anchor, int cursor)
		{
			Format elementFormat = text.GetCursorFormat(Math.Min(anchor, cursor), Math.Abs(anchor - cursor));

			if ((initialized & FormatFlags.Color) == 0)
			{
				format.Color = elementFormat.Color;
				format.ColorValid = elementFormat.ColorValid;
				initialized |= FormatFlags.Color;
			}
			else if (format.Color != elementFormat.Color || elementFormat.ColorValid == false)
			{
				format.ColorValid = false;
			}

			if ((initialized & FormatFlags.Link) == 0)
			{
				format.Link = elementFormat.Link;
				format.LinkValid = elementFormat.LinkValid;
				initialized |= FormatFlags.Link;
			}
			else if (format.Link != elementFormat.Link || elementFormat.LinkValid == false)
			{
				format.LinkValid = false;
			}

			if ((initialized & FormatFlags.Baseline) == 0)
			{
				format.Baseline = elementFormat.Baseline;
				format.BaselineValid = elementFormat.BaselineValid;
				initialized |= FormatFlags.Baseline;
			}
			else if (format.Baseline != elementFormat.Baseline || elementFormat.BaselineValid == false)
			{
				format.BaselineValid = false;
			}

			if ((initialized & FormatFlags.ListFormat) == 0)
			{
				format.ListFormat = elementFormat.ListFormat;
				format.ListFormatValid = elementFormat.ListFormatValid;
				initialized |= FormatFlags.ListFormat;
			}
			else if (format.ListFormat != elementFormat.ListFormat || elementFormat.ListFormatValid == false)
			{
				format.ListFormatValid = false;
			}

			if ((initialized & FormatFlags.Alignment) == 0)
			{
				format.Alignment = elementFormat.Alignment;
				format.AlignmentValid = elementFormat.AlignmentValid;
				initialized |= FormatFlags.Alignment;
			}
			else if (format.Alignment != elementFormat.Alignment || elementFormat.AlignmentValid == false)
			{
				format.AlignmentValid = false;
			}

			if ((initialized & FormatFlags.FontName) == 0)
			{
				format.FontName = elementFormat.FontName;
				format.FontNameValid = elementFormat.FontNameValid;
				initialized |= FormatFlags.FontName;
			}
			else if (format.FontName != elementFormat.FontName || elementFormat.FontNameValid == false)
			{
				format.FontNameValid = false;
			}

			if ((initialized & FormatFlags.FontSize) == 0)
			{
				format.FontSize = elementFormat.FontSize;
				format.FontSizeValid = elementFormat.FontSizeValid;
				initialized |= FormatFlags.FontSize;
			}
			else if (format.FontSize != elementFormat.FontSize || elementFormat.FontSizeValid == false)
			{
				format.FontSizeValid = false;
			}

			FormatFlags style = FormatFlags.None;
			if (elementFormat.Bold)
				style |= FormatFlags.Bold;
			if (elementFormat.Italic)
				style |= FormatFlags.Italic;
			if (elementFormat.Underline)
				style |= FormatFlags.Underline;
			if (elementFormat.Strikeout)
				style |= FormatFlags.Strikeout;

			// Update style.
			format.Mask = (format.Mask & ~FormatFlags.AllStyles) | 
				(format.Mask & elementFormat.Mask);

			FormatFlags oldMask = format.Mask & FormatFlags.AllStyles;

			if ((initialized & FormatFlags.AllStyles) == 0)
			{
				format.Style = style;
				initialized |= FormatFlags.AllStyles;
			}
			else
			{
				// Intersecting with this range's styles keeps a style only if every range so far
				// has it; for example Bold|Italic then Bold leaves Bold.
				format.Style &= style;
			}

			// The style bits of Mask are put back to their value after the first merge, so the
			// later Style update cannot change which style flags are reported as known.
			format.Mask = (format.Mask & ~FormatFlags.AllStyles) | oldMask;
		}

		/// <summary>
		/// Get format information from the element; recursively get format from sub-elements.
		/// </summary>
		private void GetFormatFromElement(ref FormatFlags initialized, Format format, Element element)
		{
			if (element is InkWordElement ||
				element is InkDrawingElement)
			{
				Microsoft.Ink.Strokes strokes = (element as InkElement).GetStrokes();

				GetFormatFromStrokes(ref initialized, format, strokes);
			}
			else if (element is TextElement)
			{
				TextElement text = element as TextElement;

				// The whole text element is measured, from the start of its first paragraph to the
				// end of its last.
				GetFormatFromRange(ref initialized, format, text, 
					text.GetStartOfParagraphCursor(0), 
					text.GetEndOfParagraphCursor(text.Paragraphs - 1));
			}
			else if (element is ShapeElement)
			{
				Color color = (element as ShapeElement).LineColor;

				if ((initialized & FormatFlags.Color) == 0)
				{
					format.Color = color;
					initialized |= FormatFlags.Color;
				}
				else if (format.Color != color)
				{
					format.ColorValid = false;
				}

				Color fillColor = (element as ShapeElement).FillColor;

				if ((initialized & FormatFlags.FillColor) == 0)
				{
					format.FillColor = fillColor;
					initialized |= FormatFlags.FillColor;
				}
				else if (format.FillColor != fillColor)
				{
					format.FillColorValid = false;
				}
			}

			// Subelements are always merged too, after the element's own format.
			foreach (Element subelement in element.Elements)
			{
				GetFormatFromElement(ref initialized, format, subelement);
			}
		}

		/// <summary>
		/// Gets the format of the strokes.
		/// </summary>
		internal Format GetFormatFromStrokes(Microsoft.Ink.Strokes strokes)
		{
			Format format = new Format();
			format.Style = FormatFlags.All;
			format.Mask = FormatFlags.All;
			FormatFlags initialized = FormatFlags.None;

			GetFormatFromStrokes(ref initialized, format, strokes);

			// If all strokes are the same color, the color is valid and it exists
			// Default to cursor color if all strokes were not the same or no strokes were found
			if ((initialized & FormatFlags.Color) == 0)
			{
				// If the selection is empty and we have a default drawing color, return it
				// Otherwise, return the text color
				if (this.Selection.IsEmpty && Overlay.CurrentMode is WritingInstrumentMode)
				{
					format.Color = Overlay.DefaultDrawingAttributes.Color;
				}
				else 
				{
					format.Color = fCurrentAttributes.Color;
				}
				// Otherwise, leave format.ColorValid unchanged so it stays false
			}

			if ((initialized & FormatFlags.Size) == 0)
			{
				format.Size = new Size(
					(int)Overlay.DefaultDrawingAttributes.Width, 
					(int)Overlay.DefaultDrawingAttributes.Height
					);
			}

			if ((initialized & FormatFlags.PenTip) == 0)
			{
				format.PenTip = Overlay.DefaultDrawingAttributes.PenTip;
			}

			// Fill of the rectangle should be off by default
			if ((initialized & FormatFlags.FillColor) == 0)
			{
				format.FillColor = Color.Empty;
			}

			if ((initialized & FormatFlags.FontName) == 0)
			{
				format.FontName = fCurrentAttributes.Font.FontFamily.Name;
			}

			if ((initialized & FormatFlags.FontSize) == 0)
			{
				format.FontSize = fCurrentAttributes.Font.SizeInPoints;
			}

			if ((initialized & FormatFlags.Link) == 0)
			{
				format.Link = fCurrentAttributes.Link;
			}

			if ((initialized & FormatFlags.Baseline) == 0)
			{
				format.Baseline = fCurrentAttributes.Baseline;
			}

			if ((initialized & FormatFlags.Alignment) == 0)
			{
				format.Alignment = fCurrentAttributes.Alignment;
			}

			if ((initialized & FormatFlags.ListFormat) == 0)
			{
				format.ListFormat = fCurrentAttributes.ListFormat;
			}

			if ((initialized & FormatFlags.AllStyles) == 0)
			{
				format.Style = (FormatFlags)fCurrentAttributes.Font.Style;
			}
			
			// GetCursorFormat and GetFormatFromStrokes will set FormatFlags.Style, 
			// so we should make sure we don't "see" any flag that isn't available
			// on the current OS, even though we can set it.
			if ((format.Mask & FormatFlags.AllStyles) != 0)
			{
				FontStyle fstyle = FontStyle.Regular; 
				fstyle |= (FontStyle)format.Style;

				FormatFlags flags = format.Mask;

				if (format.FontNameValid)
				{
					try
					{
						FontFamily fam = new FontFamily(format.FontName);
						fstyle = Garviria.Ink.Format.GetSafeFontStyle(fam,fstyle);
					}
					catch (Exception)
					{
						//Doesn't exist on this system.
					}
				}
				format.Style = (FormatFlags)fstyle;
				format.Mask = flags;
			}
			return format; 
		}

		/// <summary>
		/// Gets the format for the strokes.
		/// </summary>
		private void GetFormatFromStrokes(ref FormatFlags initialized, Format format, 
			Microsoft.Ink.Strokes strokes)
		{
			// Above 100 strokes, the per-stroke scan is skipped. The stroke-based fields are
			// marked as mixed and flagged as initialized so later defaults do not overwrite them.
			if (strokes.Count > 100)
			{	// If too many strokes selected then mark the stroke formats as not valid.
				format.ColorValid = false;
				format.BoldValid = false;
				format.ItalicValid = false;
				format.SizeValid = false;
				format.PenTipValid = false;
				initialized |= FormatFlags.Bold | FormatFlags.Italic | FormatFlags.Underline |
					FormatFlags.Strikeout | FormatFlags.Size | FormatFlags.Color | FormatFlags.PenTip;
				return;
			}

			foreach (Microsoft.Ink.Stroke stroke in strokes)
			{
				if ((initialized & FormatFlags.Color) == 0)
				{
					format.Color = stroke.DrawingAttributes.Color;
					initialized |= FormatFlags.Color;
				}
				else if (format.Color != stroke.DrawingAttributes.Color)
				{
					format.ColorValid = false;
				}

				FormatFlags style = Garviria.Ink.Format.GetStyle(stroke.DrawingAttributes);

				if ((initialized & FormatFlags.AllStyles) == 0)
				{
					format.Style = style;
					initialized |= FormatFlags.AllStyles;
				}
				else
				{
					// If settings don't match, then set valid to false.
					FormatFlags diff = (style ^ format.Style) & (FormatFlags.Bold | FormatFlags.Italic);

					format.Mask &= ~diff;
					// Bold and Italic stay set only if this stroke also has them; other style bits
					// pass through unchanged.
					format.Style &= style | ~(FormatFlags.Bold | FormatFlags.Italic);
				}

				Size size = new Size((int)stroke.DrawingAttributes.Width, (int)stroke.DrawingAttributes.Height);

				//Normalize size if bold attribute is on.
				if ((style & FormatFlags.Bold) != 0)
					size.Width = (int)(size.Width / 1.5f);
					

				if ((initialized & FormatFlags.Size) == 0)
				{
					format.Size = size;
					initialized |= FormatFlags.Size;
				}
				else if (format.Size != size)
				{
					format.SizeValid = false;
				}

				if ((initialized & FormatFlags.PenTip) == 0)
				{
					format.PenTip = stroke.DrawingAttributes.PenTip;
					initialized |= FormatFlags.PenTip;
				}
				else if (format.PenTip != stroke.DrawingAttributes.PenTip)
				{
					// A stroke whose tip differs from the first marks the pen tip as mixed.
					format.PenTipValid = false;
				}
			}
		}

		/// <summary>
		/// Move the current selection to a point on the page.
		/// </summary>
		bool MoveToPoint(Page cursorPage, Point point, bool select, bool guideX, bool guideY, bool ensureSelectionVisible)
		{
			// Point is over text element
			TextElement cursorElement = null;
			int cursor = 0;
			DrawElement drawElement = cursorPage.DrawElementHitTest(point);

			// Only the part of a text element at least 317 units below its top counts as a text
			// hit; a point in the band above that falls through to the caret snapping below, so no
			// text cursor is taken from it.
			if (drawElement is TextElement &&
				point.Y >= drawElement.BoundingBox.Y + 317 &&
				point.Y < drawElement.BoundingBox.Bottom)
			{
				cursorElement = drawElement as TextElement;
				Scale2d scale = GetScale();
				cursor = cursorElement.GetPointCursor(point, scale.X, scale.Y);
			}

			// Adjust caret position to nearest snap rectangle if any.
			CaretPlacement caretPlacement = SnapCaret(cursorPage, point.X, point.Y);

			// Set CaretPlacement.Descent to LineSpacingDescent for elements with no lines
			fNowhereAttributes.LineSpacingAscent = caretPlacement.Ascent;
			fNowhereAttributes.LineSpacingDescent = caretPlacement.Descent;

			if (select)
			{
				ScribbleSelection selection = Selection as ScribbleSelection;
			
				// Check if point is over cursor element.
				if (cursorElement != null &&
					(cursorElement == selection.CursorElement ||
					Overlay.CurrentMode is SelectionMode && cursorElement == (Overlay.CurrentMode as SelectionMode).CursorElement))
				{
					// Clear tracking rectangle.
					if (Overlay.CurrentMode is SelectionMode)
						StopDrawingTrackingRectangle();

					// Get current cursor position if the point is over the cursor element.
					if (Overlay.CurrentMode is SelectionMode)
					{
						// Change mode if in SelectionMode
						SelectionMode mode = Overlay.CurrentMode as SelectionMode;

						// A cursor equal to the anchor makes an empty range, so a caret-only
						// ScribbleSelection is created instead of an ElementSelection.
						if (mode.Cursor != cursor)
							SetSelection(ElementSelection.CreateSelection(
								cursorPage,
								cursorElement,
								mode.Cursor,
								cursor),
								guideX,
								guideY);
						else
							// Create a ScribbleSelection from cursor position.
							SetSelection(ScribbleSelection.CreateSelection(
								cursorPage,
								cursorElement,
								cursor),
								guideX,
								guideY);

						// Once the click lands back in the cursor element, selection mode ends and
						// the overlay returns to the stylus mode.
						Overlay.CurrentMode = Overlay.StylusMode;
					}
					else
					{
						// Create a new selection with an updated cursor.
						if (selection is ElementSelection)
						{
							// The anchor of the first range of the first element on the first page
							// is kept, so extending the selection preserves where it began.
							int anchor = (selection as ElementSelection)[0][0][0].Anchor;

							if (anchor != cursor)
								SetSelection(ElementSelection.CreateSelection(
									cursorPage,
									cursorElement,
									(selection as ElementSelection)[0][0][0].Anchor,
									cursor),
									guideX,
									guideY);
							else
								// Create a ScribbleSelection from cursor position.
								SetSelection(ScribbleSelection.CreateSelection(
									cursorPage,
									cursorElement,
									cursor),
									guideX,
									guideY);
						}
						else if (selection.Cursor != cursor)
							SetSelection(ElementSelection.CreateSelection(
								cursorPage,
								cursorElement,
								selection.Cursor,
								cursor),
								guideX,
								guideY);
						else
							// Create a ScribbleSelection from cursor position.
							SetSelection(ScribbleSelection.CreateSelection(
								cursorPage,
								cursorElement,
								cursor),
								guideX,
								guideY);
					}
				}
				else
				{
					// Check if we're selecting without a newly made selection mode.
					if (!(Overlay.CurrentMode is SelectionMode))
					{
						SelectionMode mode = new SelectionMode();

						if ((selection as PageSelection) != null)
							mode.CursorPage = (selection as PageSelection)[0];
						else if ((selection as ElementSelection) != null)
							mode.CursorPage = (selection as ElementSelection)[0].Page;
						else
							mode.CursorPage = selection.CursorPage;
							
						mode.KeyboardMode = true;

						if (selection.CursorElement != null)
						{
							mode.CursorElement = selection.CursorElement;
							
							if (selection is ElementSelection)
								mode.Cursor = (selection as ElementSelection)[0][0][0].Anchor;
							else
								mode.Cursor = selection.Cursor;

							// We need the corner away from the cursor point. 
							if (point.X < selection.CursorElement.BoundingBox.X || point.Y < selection.CursorElement.BoundingBox.Y)
								mode.Anchor = new System.Drawing.Point(
									selection.CursorElement.BoundingBox.Right, 
									selection.CursorElement.BoundingBox.Bottom);
							else
								mode.Anchor = new System.Drawing.Point(
									selection.CursorElement.BoundingBox.X, 
									selection.CursorElement.BoundingBox.Y);
						}
						else if (selection is ElementSelection)
						{
							// Find the anchor based off the current cursor point and the current bounding box
							Rectangle rectangle = SelectionBoundingBox;
							Point anchor = Point.Empty;

							if (point.X >= rectangle.X)
								anchor.X = rectangle.Left;
							else
								anchor.X = rectangle.Right;

							// NOTE: In this context, Y is flipped!  Therefore, we need the upper location
							// when the point's value is greater than the bounding box's value.
							if (point.Y <= rectangle.Y)
								anchor.Y = rectangle.Bottom;
							else
								anchor.Y = rectangle.Top;

							mode.Anchor = anchor;
						}
						else
						{
							mode.Anchor = selection.CaretLocation;
						}

						Overlay.CurrentMode = mode	;
					}
					
					// Get SelectionMode from stylus mode.
					SelectionMode selectionMode = Overlay.CurrentMode as SelectionMode;

					if (cursorPage == selectionMode.CursorPage)
					{
						// Go into element selection mode when drawing rectangle around page selection area.
						selectionMode.State = SelectionModeState.Element;
						ScribbleSelection newSelection = null;

						// Stroke strokes and shape elements needs to be selected with any part of them in side rectangel.
						TrackingRectangle = new Rectangle(
							Math.Min(selectionMode.Anchor.X, point.X),
							Math.Min(selectionMode.Anchor.Y, point.Y),
							Math.Max(Math.Abs(selectionMode.Anchor.X - point.X), 60),
							Math.Max(Math.Abs(selectionMode.Anchor.Y - point.Y), 60)
							);
						
						if (!TrackingRectangle.IsEmpty && TrackingRectangle.Width > 0 && TrackingRectangle.Height > 0)
						{
							// The 80f argument is the percent of each stroke or element that must
							// lie inside the rectangle for it to be hit.
							Microsoft.Ink.Strokes strokes = Ink.HitTest(TrackingRectangle, 80f);
							DrawElement[] drawElements = Page.DrawElementsInRectangle(TrackingRectangle, 80f);
							
							// Remove group elements from hit strokes
							Microsoft.Ink.Strokes groupStrokes = Ink.CreateStrokes();

							foreach (DrawElement element in cursorPage.DrawElements)
							{
								if (element is GroupElement)
									groupStrokes.Add((element as GroupElement).GetStrokes(true));
							}

							// Strokes that belong to group elements are taken out so that groups
							// are selected as elements rather than as loose strokes.
							strokes.Remove(groupStrokes);

							// A new ElementSelection is created only when at least one stroke or
							// element was hit; otherwise a caret-only selection is made below.
							if (strokes != null && strokes.Count > 0 || drawElements.Length > 0)
							{
								newSelection = ElementSelection.CreateSelection(
									cursorPage, 
									caretPlacement.Location, 
									strokes, 
									drawElements);
							}

							StartDrawingTrackingRectangle();
						}

						if (newSelection == null)
							newSelection = ScribbleSelection.CreateSelection(
								cursorPage, 
								caretPlacement.Location);

						SetSelection(
							newSelection,
							guideX,
							guideY);
					}
					else
					{
						// Clear tracking rectangle.
						if (selectionMode.State == SelectionModeState.Element)
							StopDrawingTrackingRectangle();
						
						// We aren't on the page of the text cursor, so start selecting pages
						selectionMode.State = SelectionModeState.Page;
						// On another page the selection spans whole pages from the anchor page to
						// the pointer page, in either direction, and both ends are included.
						int anchorPage = Document.Pages.IndexOf(selectionMode.CursorPage);
						int cursorPageIndex = Document.Pages.IndexOf(cursorPage);
						ArrayList selectedPages = new ArrayList();

						if (cursorPageIndex > anchorPage)
						{
							for (int i = anchorPage; i <= cursorPageIndex; i++)
								selectedPages.Add(Document.Pages[i]);
						}
						else
						{
							// When dragging upward the pages are collected from the anchor down to
							// the pointer page, so the array runs in reverse document order.
							for (int i = anchorPage; i >= cursorPageIndex; i--)
								selectedPages.Add(Document.Pages[i]);
						}

						SetSelection(
							PageSelection.CreateSelection(cursorPage, (selectedPages.ToArray(typeof(Page)) as Page[])),
							false,
							false);
					}
				}
			}
			else
			{
				if (cursorElement != null)
				{
					// Create a ScribbleSelection from cursor position.
					SetSelection(ScribbleSelection.CreateSelection(
						cursorPage,
						cursorElement,
						cursor),
						guideX,
						guideY);
				}
				else
				{
					SetSelection(ScribbleSelection.CreateSelection(
						cursorPage,
						caretPlacement.Location),
						guideX,
						guideY);
				}
			}

			{
				// The caret placement is offset by 317 on both axes (and by the descent on Y)
				// before it is compared with the scroll extent, so the scroll size only grows when
				// the offset caret passes fScrollMax.
				Point realCaret = new Point(fCaretPlacement.X + 317, 
					fCaretPlacement.Y + fCaretPlacement.Descent + 317);

				// Update scrollbars.
				if (realCaret.X > fScrollMax.Width || realCaret.Y > fScrollMax.Height)
					UpdateScrollSize();

				if (ensureSelectionVisible)
					EnsureSelectionVisible();

				return !Selection.IsEmpty;
			}
		}

		/// <summary>
		/// Move selection to a position in an element.
		/// </summary>
		bool MoveToCursor(Page cursorPage, TextElement cursorElement, int cursor, bool select, bool guideX, bool guideY)
		{
			if (select)
			{
				// Create an ElementSelection from any possible strokes with each keystroke
				ScribbleSelection selection = Selection as ScribbleSelection;

				// Extending within the same element keeps the old anchor; moving into a different
				// element starts a fresh caret there.
				if (selection.CursorElement == cursorElement)
				{
					int anchor;

					if (selection is ElementSelection)
						anchor = (selection as ElementSelection)[0][0][0].Anchor;
					else
						anchor = selection.Cursor;

					SetSelection(ElementSelection.CreateSelection(
						cursorPage,
						cursorElement,
						anchor,
						cursor),
						guideX,
						guideY);
				}
				else
				{
					SetSelection(ScribbleSelection.CreateSelection(
						cursorPage,
						cursorElement,
						cursor),
						guideX,
						guideY);
				}
			}
			else
			{
				SetSelection(ScribbleSelection.CreateSelection(
					cursorPage,
					cursorElement,
					cursor),
					guideX,
					guideY);
			}

			// Ensure selection visible 
			if (StylusMode is MouseMode)
			{
				EnsureSelectionVisible();
			}
			
			return !Selection.IsEmpty;
		}

		/// <summary>
		/// Move the selection backward repeat Characters.
		/// </summary>
		/// <param name="select">True if this is a select operation.</param>
		/// <param name="repeat">Number of Characters to move.</param>
		bool PreviousCharacter(bool select, int repeat)
		{
			// Pan the page back to the left one snap unit.
			if (StylusMode is WritingInstrumentMode || 
				StylusMode is LassoMode ||
				StylusMode is EraserMode)
			{
				// In drawing, lasso and eraser modes the key scrolls left by one small change,
				// never below 0, and never moves the caret.
				if (fHScrollPos > 0)
				{
						int hpos = Math.Max(fHScrollPos - fSmallChange.Width, 0);
						SetScrollPosition(hpos, fVScrollPos);
				}
				return true; // Consume to void hotkey processing.
			}

			Page cursorPage = (Selection as ScribbleSelection).CursorPage;
			
			if (Selection is PageSelection)
			{
				if (select)
				{
					// With a page selection, extending moves a page up; otherwise the caret
					// collapses to the page's default position.
					return PageUp(select);
				}
				else
				{
					return MoveToPoint(cursorPage, DefaultCaretPosition(cursorPage), false, true, true, true);
				}	
			}
			
			// Move one stationery rule or to the last Character position in the moused element, if any.
			int snap = cursorPage.Stationery.VerticalLineStyle != StationeryLineStyle.None ? 
				cursorPage.Stationery.VerticalLineSpaceBetween : DEFAULT_SNAP;
			int x = fCaretPlacement.X - snap;
			int y = fCaretGuide.Y;
			ScribbleSelection selection = Selection as ScribbleSelection;

			if (selection.CursorElement != null)
			{
				if (selection is ElementSelection && !select)
				{
					ElementSelectionPage selPage = (selection as ElementSelection)[0];
					ElementSelectionElement selElement = selPage[0];
					ElementSelectionRange selRange = selElement[0];

					// Without select, a left move on a text selection collapses it to its start,
					// the smaller of anchor and cursor, instead of stepping back.
					return MoveToCursor(selPage.Page, selElement.Element as TextElement, Math.Min(selRange.Anchor, selRange.Cursor), select, true, true);
				}
				else if (selection.Cursor > 0)
				{
					// The step is clamped to the cursor position, so the cursor never moves below
					// 0.
					repeat = Math.Min(selection.Cursor, repeat);
					return MoveToCursor(selection.CursorPage, selection.CursorElement, selection.Cursor - repeat, select, true, true);
				}
				else
				{
					// At cursor 0 the caret leaves the element and is placed one snap unit left of
					// its bounding box.
					x = selection.CursorElement.BoundingBox.Left - snap;
				}
			}
			
			return MoveToPoint(selection.CursorPage, new Point(x, y), select, true, true, true);
		}
	}
}
