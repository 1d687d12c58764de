/*
 * Paints the Scribble control's foreground and handles selections, commands and zoom fitting for
 * it. PaintForeground draws the page's elements and then the base ink, and layers the find
 * highlights, the gripper bubbles and previews for the current overlay mode on top. The selection
 * helpers turn page or element selections into strokes, bounding boxes, size handles and clipboard
 * data, and turn a lasso into a new selection. GetCommandStatus and ExecuteCommand dispatch on the
 * command's runtime type, and any command they don't recognise goes to Doodle. Font and fore color
 * changes rebuild the text attributes used when no element holds the caret.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Design;
using System.Windows.Forms;

using Microsoft.Ink;

using Garviria;
using Garviria.Ink.EditOperations;

using InkDisp = Microsoft.Ink.Ink;

namespace Garviria.Ink.Scribble
{
	#region Scribble Control

	public partial class Scribble : Doodle
	{
		#region Painting

		/// <summary>
		/// Refresh the foreground, drawing our strokes and the
		/// selection bounding box if any.
		/// </summary>
		/// <param name="e">The <see cref="System.Windows.Forms.PaintEventArgs"/> object describing the refresh event.</param>
		protected override void PaintForeground(PaintEventArgs e)
		{
			// Antialiasing is set before anything is drawn, so the page elements and the base ink
			// below both use it.
			e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
			// The same args are reused for the list-format preview element at the end of this
			// method.
			DrawElementArgs args = new DrawElementArgs(e.Graphics, e.ClipRectangle, this.Selection, HighlightElementColor);
			// Elements are drawn first, so the strokes, highlights and bubbles painted below
			// appear on top of them.
			foreach (DrawElement elem in fPage.DrawElements)
			{
				elem.Draw(args);
			}

			// The mouse position is read in screen coordinates, converted to client pixels and
			// then to ink space, because BubbleHitTest works in ink units.
			Point localPt = Control.MousePosition;
			localPt = new Point(localPt.X, Control.MousePosition.Y);
			localPt = PointToClient(localPt);
			BubbleInfo bubbleHit = BubbleHitTest(PixelToInkSpaceX(localPt.X), PixelToInkSpaceY(localPt.Y));

			// Over a bubble, the strokes and the selection box are painted through two separate
			// base calls instead of the full base foreground.
			if (bubbleHit != null)
			{
				base.PaintStrokes(e);
				Rectangle selRect = SelectionBoundingBox;
				if (!selRect.IsEmpty)
					base.PaintSelectionBoundingBox(e);
			}
			else
			{
				base.PaintForeground(e);
			}

			// find-and-replace hilite
			// hilite rects are in client pixel coords
			if (fHighlightRectangles != null && fHighlightRectangles.Length > 0)
			{
				// An alpha of 100 out of 255 leaves the ink under each find-and-replace match
				// visible.
				SolidBrush highlightBrush = new SolidBrush(Color.FromArgb(100, fHighlightColor));
				foreach (Rectangle highlightRect in fHighlightRectangles)
				{
					e.Graphics.FillRectangle(highlightBrush, highlightRect);
				}

				// current highlight gets special painting for being the current highlight
				if (fLastHighlightIndex != -1)
				{
					e.Graphics.DrawRectangle(new Pen(ForeColor), fHighlightRectangles[fLastHighlightIndex]);
				}
			}

			if (fFindCursor != null)
			{
				// The find cursor box is filled only when it is non-empty and the element it
				// points to is a GroupElement.
				if (!fFindCursor.Box.IsEmpty && fFindCursor.Element is GroupElement)
				{
					SolidBrush highlightBrush = new SolidBrush(Color.FromArgb(100, fHighlightColor));
					e.Graphics.FillRectangle(highlightBrush, fFindCursor.Box);
				}
			}

			if (fBubbles.Count > 0)
			{
				e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

				// Every bubble colour uses an alpha of 180 so the content beneath shows through.
				Color transGrabColor = Color.FromArgb(180, GrabHandleColor);
				Color oppositeColor = Color.FromArgb(180, Color.White);
				Color shadowColor = Color.FromArgb(180, Color.Black);
				SolidBrush transGrabBrush = new SolidBrush(transGrabColor);
				SolidBrush oppositeBrush = new SolidBrush(oppositeColor);
				SolidBrush shadowBrush = new SolidBrush(shadowColor);

				foreach (BubbleInfo info in fBubbles)
				{
					// A whole-box bubble outlines the element's bounding box and fills a gradient
					// bar with arrows, column markers and a gripper; any other bubble is drawn as
					// a plain round gradient.
					if (info.WholeBox)
					{
						Pen tempPen = new Pen(transGrabColor);
						e.Graphics.DrawRectangle(tempPen, info.Element.BoundingBox);

						LinearGradientBrush edgeBrush = new LinearGradientBrush(info.BubbleRectangle, transGrabColor, oppositeColor, LinearGradientMode.Vertical);
						// The blend factors stop at 0.5, so the vertical gradient never blends
						// more than halfway from the grab colour to white, and reaches that
						// halfway mix at the bottom edge.
						Blend blend = new Blend(4);
						blend.Factors = new float[]{0.0f, 0.1f, 0.4f, 0.5f};
						blend.Positions = new float[]{0.0f, 0.35f, 0.75f, 1.0f};
						edgeBrush.Blend = blend;
						e.Graphics.FillRectangle(edgeBrush, info.BubbleRectangle);

						// Both arrows are triangles with width arrowWidth and height 2 *
						// arrowWidth. For arrowWidth w, arrow1 has its tip at Right - w/2 and its
						// base at Right - 3w/2. arrow2 has its tip at Right - 7w/2 and its base at
						// Right - 5w/2. With w = 8, the tips are at Right-4 and Right-28 and the
						// bases are at Right-12 and Right-20.
						int arrowWidth = ARROW_WIDTH;
						int arrowSize = arrowWidth * 2;
						int arrowY = info.BubbleRectangle.Y + info.BubbleRectangle.Height / 2;
						int arrowX = info.BubbleRectangle.Right - arrowWidth * 7 / 2;
						Point[] arrow1 = new Point[] {
							new Point(info.BubbleRectangle.Right - arrowWidth / 2, arrowY),
							new Point(info.BubbleRectangle.Right - arrowWidth * 3 / 2, arrowY - arrowSize / 2),
							new Point(info.BubbleRectangle.Right - arrowWidth * 3 / 2, arrowY + arrowSize / 2)
						};
						Point[] arrow2 = new Point[] {
							new Point(arrowX, arrowY),
							new Point(arrowX + arrowWidth, arrowY - arrowSize / 2),
							new Point(arrowX + arrowWidth, arrowY + arrowSize / 2)
						};

						e.Graphics.FillPolygon(oppositeBrush, arrow1);
						e.Graphics.FillPolygon(oppositeBrush, arrow2);

						// Each column break marks a position measured from the bubble's left edge.
						if (info.ColumnBreaks.Count > 0)
						{
							Color edgeColor2 = Color.FromArgb(230, GrabHandleColor);
							Color edgeColor3 = Color.FromArgb(230, BackColor);
							LinearGradientBrush edgeBrush2 = new LinearGradientBrush(info.BubbleRectangle, edgeColor2, edgeColor3, LinearGradientMode.Vertical);
							Blend blend2 = new Blend(4);
							blend2.Factors = new float[]{0.0f, 0.1f, 0.4f, 0.5f};
							blend2.Positions = new float[]{0.0f, 0.35f, 0.75f, 1.0f};
							edgeBrush2.Blend = blend2;

							Pen tempPen2 = new Pen(oppositeBrush);
							foreach (int colBreak in info.ColumnBreaks)
							{
								// Each marker is a strip 380 wide centred on X + colBreak. For X =
								// 1000 and colBreak = 2000, the strip spans 2810 to 3190 and has a
								// line drawn on each edge.
								Rectangle colRect = info.BubbleRectangle;
								colRect.X += colBreak;
								colRect.X -= 190;
								colRect.Width = 380;
								
								e.Graphics.FillRectangle(edgeBrush2, colRect);
								e.Graphics.DrawLine(tempPen2, colRect.Location, new Point(colRect.X, colRect.Bottom));
								e.Graphics.DrawLine(tempPen2, new Point(colRect.Right, colRect.Y), new Point(colRect.Right, colRect.Bottom));
							}

						}

						//now inside the rectangle.. draw the grab handle
						arrowY  = info.BubbleRectangle.Y + info.BubbleRectangle.Height / 3;
						arrowX  = info.BubbleRectangle.X + info.BubbleRectangle.Width / 2;
						int size   = GRIPPER_BUBBLE_SIZE;
						int height = GRIPPER_BUBBLE_SIZE;
						int offset   = GRIPPER_BUBBLE_SIZE / 2;
						int vertical = GRIPPER_BUBBLE_SIZE / 2;
						int horizontalOffset = GRIPPER_BUBBLE_SIZE * 3 / 2;
						// Pass 0 draws the centre dot once. Passes 1 and 2 draw a dot on each side
						// at 1.5 and 3 dot-sizes from the centre, giving five dots in all. Each
						// dot gets a shadow offset by half a dot down and to the right.
						for (int bubble = 0; bubble < 3; bubble++)
						{
							int spread = bubble * horizontalOffset;
							e.Graphics.FillEllipse(shadowBrush, new Rectangle(arrowX + offset - spread, arrowY + vertical, size, height));
							e.Graphics.FillEllipse(oppositeBrush, new Rectangle(arrowX          - spread, arrowY,           size, height));
							if (bubble != 0)
							{
								e.Graphics.FillEllipse(shadowBrush, new Rectangle(arrowX + offset + spread, arrowY + vertical, size, height));
								e.Graphics.FillEllipse(oppositeBrush, new Rectangle(arrowX          + spread, arrowY,           size, height));
							}
						}
					}
					else
					{
						// Bubbles that are not whole-box are ellipses whose path gradient runs
						// from white at the centre to the grab colour at the rim.
						GraphicsPath path = new GraphicsPath();
						path.AddEllipse(info.BubbleRectangle.X, info.BubbleRectangle.Y, info.BubbleRectangle.Width, info.BubbleRectangle.Height);
						PathGradientBrush gradientBrush = new PathGradientBrush(path);
						gradientBrush.CenterColor = oppositeColor;
						gradientBrush.SurroundColors = new Color[]{transGrabColor};
						e.Graphics.FillPath(gradientBrush, path);
					}
				}
				// Smoothing is reset to Default here, so the insert-space lines and the focus
				// rectangle below are drawn without antialiasing.
				e.Graphics.SmoothingMode = SmoothingMode.Default;
			}

			// StartY and EndY are ink-space Y values, and -1 means the line has not been placed
			// yet. The X span runs from the client's left edge to its width, converted to ink
			// units.
			if (base.Overlay.CurrentMode is InsertSpaceMode)
			{
				InsertSpaceMode mode = (InsertSpaceMode)base.Overlay.CurrentMode;
				Pen dottedPen = new Pen(Color.Black);
				dottedPen.DashStyle = DashStyle.Dash;
				if (mode.StartY != -1)
				{
					e.Graphics.DrawLine(dottedPen, new Point(this.Overlay.PixelToInkSpaceX(0), mode.StartY), new Point(this.Overlay.PixelToInkSpaceX(this.ClientRectangle.Width), mode.StartY));
				}
				if (mode.EndY != -1)
				{
					e.Graphics.DrawLine(dottedPen, new Point(this.Overlay.PixelToInkSpaceX(0), mode.EndY), new Point(this.Overlay.PixelToInkSpaceX(this.ClientRectangle.Width), mode.EndY));
				}
				// The band is filled only when the end line lies above the start line. The band is
				// the strip strictly between the two lines: for StartY 500 and EndY 300, the
				// rectangle starts at Y 301 with height 199.
				if (mode.StartY != -1 && mode.EndY != -1 && mode.EndY < mode.StartY)
				{
					Rectangle deleteRegion = new Rectangle(this.Overlay.PixelToInkSpaceX(0), mode.EndY + 1, this.Overlay.PixelToInkSpaceX(this.ClientRectangle.Width), mode.StartY - mode.EndY - 1);
					Color alphaBrush = Color.FromKnownColor(KnownColor.InactiveCaption);
					SolidBrush fillBrush = new SolidBrush(Color.FromArgb(100, alphaBrush.R, alphaBrush.G, alphaBrush.B));
					e.Graphics.FillRectangle(fillBrush, deleteRegion);
				}
			}
			else if (base.Overlay.CurrentMode is InsertShapeMode)
			{
				InsertShapeMode mode = (InsertShapeMode)base.Overlay.CurrentMode;
				// While a shape is being inserted, its element is drawn as a preview with fresh
				// args built from the same graphics, clip and selection.
				mode.ShapeElement.Draw(new DrawElementArgs(e.Graphics, e.ClipRectangle, this.Selection, HighlightElementColor));
			}
			else if (this.Selection is PageSelection)
			{
				// The focus frame is drawn only when this control's Page is one of the selected
				// pages, and the loop stops at the first match.
				PageSelection sel = (PageSelection)this.Selection;
				foreach (Page selectedPage in sel)
				{
					if (selectedPage == this.Page)
					{
						// The frame covers whichever is larger, the page or the visible client
						// area minus any visible scroll bars, and is then inset by 100 ink units
						// on each side.
						Size rectSize = this.ClientSize;
						if (fHScrollVisible)
						{
							rectSize.Height -= SystemInformation.HorizontalScrollBarHeight;
						}
						if (fVScrollVisible)
						{
							rectSize.Width -= SystemInformation.VerticalScrollBarWidth;
						}
						rectSize = this.PixelToInkSpace(rectSize);
						Rectangle pageFrameRect = new Rectangle(Point.Empty, new Size(Math.Max(this.Page.Width, rectSize.Width), Math.Max(this.Page.Height, rectSize.Height)));
						pageFrameRect.Inflate(-100, -100);
						// Drawn in pixels: Mono draws a scaled focus rectangle dot by dot over
						// its unscaled size.
						Matrix transform = e.Graphics.Transform;
						// Both corners are mapped through the current transform into device
						// pixels. The transform is saved and restored so that later drawing keeps
						// its ink-space mapping.
						Point[] corners = new Point[] { pageFrameRect.Location, new Point(pageFrameRect.Right, pageFrameRect.Bottom) };
						transform.TransformPoints(corners);
						e.Graphics.ResetTransform();
						ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.FromLTRB(corners[0].X, corners[0].Y, corners[1].X, corners[1].Y));
						e.Graphics.Transform = transform;
						break;
					}
				}
			}
			// The cast assumes Selection is a ScribbleSelection. When nothing is selected, no
			// element holds the caret and the pending attributes carry a list format, a zero-width
			// TextElement is built at the caret with fNowhereAttributes and drawn, so the list
			// formatting shows before any text is entered.
			if (base.Overlay.CurrentMode is MouseMode && this.Selection.IsEmpty &&
				((ScribbleSelection)this.Selection).CursorElement == null && fNowhereAttributes.ListFormat != ListFormat.None)
			{
				TextElement elem = new TextElement(this.Page, fCaretPlacement.Location.X, fCaretPlacement.Location.Y, 0, fNowhereAttributes);
				elem.SuspendFormatter = true;
				elem.SuspendFormatter = false;
				elem.Draw(args);
			}
		}

		#endregion

		#region UI Event Handlers

		/// <summary>
		/// Handle <c>Control.FontChanged</c> and set the new font.
		/// </summary>
		/// <param name="e">The event paramaters.</param>
		protected override void OnFontChanged(EventArgs e)
		{
			// The base handler runs first so that this.Font already holds the new font. The new
			// attributes are built from the previous ones plus that font and also become the
			// current attributes.
			base.OnFontChanged(e);
			fNowhereAttributes = new TextAttributes(fNowhereAttributes, this.Font);
			fCurrentAttributes = fNowhereAttributes;
		}

		/// <summary>
		/// Handle <c>Control.OnForeColorChanged</c> and set the new foreground color.
		/// </summary>
		/// <param name="e">The event paramaters.</param>
		protected override void OnForeColorChanged(EventArgs e)
		{
			// The new attributes are built from the previous ones, keeping their font and taking
			// the control's new ForeColor. They also replace the current attributes.
			base.OnForeColorChanged(e);
			fNowhereAttributes = new TextAttributes(fNowhereAttributes, fNowhereAttributes.Font, this.ForeColor);
			fCurrentAttributes = fNowhereAttributes;
		}

		#endregion

		#region Selection Helpers

		/// <summary>
		/// Return the selected strokes in a selection.
		/// </summary>
		/// <param name="selection">The selection to query.</param>
		/// <returns>The <see cref="Microsoft.Ink.Strokes"/>
		/// associated with the selection.</returns>
		protected override Microsoft.Ink.Strokes GetSelectionStrokes(Selection selection)
		{
			// Only the entry for this control's Page counts. A page selection yields all of that
			// page's ink strokes, and an element selection yields the strokes stored for that
			// page. Other pages, other selection types and a missing entry return null.
			if ((selection as PageSelection) != null)
			{
				PageSelection sel = selection as PageSelection;
				foreach (Page page in sel)
				{
					if (page == Page)
					{
						return page.Ink.Strokes;
					}
				}
				return null;
			}
			else if ((selection as ElementSelection) != null)
			{
				ElementSelection sel = selection as ElementSelection;
				foreach (ElementSelectionPage page in sel)
				{
					if (page.Page == Page)
					{
						return page.GetStrokes();
					}
				}
				return null;
			}
			return null;
		}

		/// <summary>
		/// Return the bounding box of a selection.
		/// </summary>
		/// <param name="selection">The selection to query.</param>
		/// <returns>The bounding <see cref="System.Drawing.Rectangle"/>.</returns>
		protected override Rectangle GetSelectionBoundingBox(Selection selection)
		{
			// The public override always restricts the box to the page currently shown.
			return GetSelectionBoundingBox(selection, true);
		}

		/// <summary>
		/// When visible is true, only the entry for the current Page is used; when it is false, the
		/// first page in the selection is used. For a page selection, the box is always built from
		/// this.Page and the client size, whichever page matched.
		/// </summary>
		private Rectangle GetSelectionBoundingBox(Selection selection, bool visible)
		{
			if (selection is PageSelection)
			{
				PageSelection sel = (PageSelection)selection;
				foreach (Page page in sel)
				{
					if (visible == false || page == Page)
					{
						Size rectSize = this.PixelToInkSpace(this.ClientSize);
						Rectangle pageFrameRect = new Rectangle(Point.Empty, new Size(Math.Max(this.Page.Width, rectSize.Width), Math.Max(this.Page.Height, rectSize.Height)));
						pageFrameRect.Inflate(-100, -100);
						return pageFrameRect;
					}
				}
				return Rectangle.Empty;
			}
			else if (selection is ElementSelection)
			{
				ElementSelection sel = (ElementSelection)selection;
				// When an element holds the caret, there is no box to show, so Empty is returned.
				if (sel.CursorElement != null)
				{
					return Rectangle.Empty;
				}
				foreach (ElementSelectionPage page in sel)
				{
					if (visible == false || page.Page == Page)
					{
						// The box starts from the union of the selected strokes and grows by each
						// selected element's bounds. For strokes spanning 0,0 to 100,100 and an
						// element spanning 200,200 to 300,300, the result spans 0,0 to 300,300.
						Rectangle box = Rectangle.Empty;
						Strokes strokes = page.GetStrokes();
						if (strokes != null && strokes.Count > 0)
						{
							box = strokes.GetBoundingBox();
						}
						foreach (ElementSelectionElement elementSel in page)
						{
							if (!box.IsEmpty)
							{
								box = Rectangle.Union(box, elementSel.Element.BoundingBox);
							}
							else
							{
								box = elementSel.Element.BoundingBox;
							}
						}
						return box;
					}
				}
				return Rectangle.Empty;
			}
			else
			{
				return Rectangle.Empty;
			}
		}

		/// <summary>
		/// Create a new selection based off the current selection, adding and
		/// removing the specified strokes and elements.  This is used
		/// when the selection rectangle has completed.
		/// </summary>
		/// <param name="points">The lasso points</param>
		/// <param name="lassoComplete">Whether the user release the stylus</param>
		/// <returns>The new <see cref="Selection"/> object.</returns>
		protected override Selection CreateSelectionFromLasso(Point[] points, bool lassoComplete)
		{
			// Fewer than three points cannot enclose an area, so that case is handled as a tap in
			// the else branch.
			if (points.Length > 2)
			{
				InkDisp selectionInk = new InkDisp();
				ArrayList elementList = new ArrayList();
				ArrayList boundPointList = new ArrayList();
				// boundStep is the spacing, in ink units, between the points traced along each
				// element's bounding box.
				int boundStep = 0x9E;
					Strokes strokes = this.Ink.CreateStrokes();
					Rectangle box;
                    int widthSegs;
                    int heightSegs;
                    int perimSegs;

				foreach (DrawElement elem in this.Page.DrawElements)
				{
					box = elem.BoundingBox;
					try
					{
						// Adding 1 makes every edge get at least one point, so even an element of
						// zero width or height produces a closed outline.
						widthSegs = Math.Abs(box.Right - box.X) / boundStep + 1;
						heightSegs = Math.Abs(box.Bottom - box.Y) / boundStep + 1;
						boundPointList.Clear();
						perimSegs = 0;
						for (int a = 0; a < widthSegs; a++)
						{
							boundPointList.Add(new Point(box.X + boundStep * a, box.Y));
							perimSegs++;
						}
						for (int b = 0; b < heightSegs; b++)
						{
							boundPointList.Add(new Point(box.Right, box.Y + boundStep * b));
							perimSegs++;
						}
						for (int c = 0; c < widthSegs; c++)
						{
							boundPointList.Add(new Point(box.Right - boundStep * c, box.Bottom));
							perimSegs++;
						}
						for (int d = 0; d < heightSegs; d++)
						{
							boundPointList.Add(new Point(box.X, box.Bottom - boundStep * d));
							perimSegs++;
						}
						// The closing point returns to the top-left corner and closes the outline
						// stroke.
						boundPointList.Add(new Point(box.X, box.Y));

						// Each element's outline becomes a temporary stroke in a scratch Ink. The
						// element is chosen when the lasso encloses at least 80 percent of that
						// outline.
						Microsoft.Ink.Stroke boundStroke = selectionInk.CreateStroke((Point[])boundPointList.ToArray(typeof(Point)));
						Strokes boundStrokes = selectionInk.HitTest(points, 80);
						if (boundStrokes != null && boundStrokes.Count > 0)
						{
							elementList.Add(elem);
						}
						// The outline stroke is deleted after each test so the scratch Ink holds
						// only one stroke, and HitTest cannot match an earlier element's outline.
						selectionInk.DeleteStroke(boundStroke);
					}
					catch (Exception){}
				}

				// Loose page strokes use the same 80 percent rule.
				strokes = this.Ink.HitTest(points, 80);
				Strokes groupStrokes = this.Ink.CreateStrokes();
				foreach (DrawElement elem in this.Page.DrawElements)
				{
					if (elem is GroupElement)
					{
						groupStrokes.Add(((GroupElement)elem).GetStrokes(true));
					}
				}
				// Strokes that belong to a GroupElement are removed, so grouped ink is selected
				// only through its group element.
				strokes.Remove(groupStrokes);
				if ((strokes != null && strokes.Count > 0) || elementList.Count > 0)
				{
					// The new selection is built from the current Selection plus the strokes and
					// elements found.
					return this.CreateSelection(this.Selection, strokes, (DrawElement[])elementList.ToArray(typeof(DrawElement)));
				}
				else
				{
					// A completed lasso that caught nothing places the caret, snapped from the
					// lasso's last point. An unfinished one yields a selection built from just the
					// Page.
					if (lassoComplete)
					{
						CaretPlacement caret = SnapCaret(Page, points[points.Length - 1].X, points[points.Length - 1].Y);
						return this.CreateSelection(this.Page, caret.X, caret.Y);
					}
					else
					{
						return this.CreateSelection(this.Page);
					}
				}
			}
			else
			{
				if (lassoComplete)
				{
					// A tap uses its last point as the caret position.
					CaretPlacement caret = SnapCaret(Page, points[points.Length - 1].X, points[points.Length - 1].Y);
					return this.CreateSelection(this.Page, caret.X, caret.Y);
				}
				else
				{
					return this.CreateSelection(this.Page);
				}
			}
		}

		/// <summary>
		/// Update the position of size handles.
		/// </summary>
		/// <param name="handles">The updated handles.</param>
		protected override void OnUpdateSizeHandles(ArrayList handles)
		{
			// The base fills the list first. A page selection then clears every handle, and an
			// element selection has each selected element add its own handles.
			base.OnUpdateSizeHandles(handles);
			if (this.Selection is PageSelection)
			{
				handles.Clear();
			}
			else if (this.Selection is ElementSelection)
			{
				ElementSelection sel = (ElementSelection)this.Selection;
				foreach (ElementSelectionPage page in sel)
				{
					foreach (ElementSelectionElement elementSel in page)
					{
						elementSel.Element.UpdateSizeHandles(handles);
					}
				}
			}
		}

		/// <summary>
		/// Return an IDataObject that represents the contents of the current selection.
		/// </summary>
		/// <returns>The DataObject.</returns>
		protected override IDataObject GetDataObject()
		{
			// The stylus-down point is recorded as the original point of the copied data.
			return GetDataObject(fStylusDownPoint);
		}

		private IDataObject GetDataObject(Point originalPoint)
		{
			if (Selection is PageSelection)
			{
				return EditPages.Copy(this.Selection);
			}
			else if (Selection is ElementSelection)
			{
				ElementData.MetaData metaData = new ElementData.MetaData();
				// The bounding box ignores which page is visible, so it covers the first selected
				// page. LineOffset measures the snap rectangle's left edge and bottom edge against
				// that box. For a box with X 1000 and Bottom 5000 and a snap rectangle with X 1200
				// and Bottom 4800, the offset is (200, 200).
				Rectangle snapRect = GetSnapRectangle(Selection as ElementSelection);
				metaData.BoundingBox = GetSelectionBoundingBox(Selection, false);
				metaData.OriginalPoint = originalPoint;
				metaData.LineOffset = new Size(snapRect.X - metaData.BoundingBox.X, metaData.BoundingBox.Bottom - snapRect.Bottom);
				return EditElements.Copy(this.Selection, metaData);
			}
			else if (Selection is BinderSelection)
			{
				// A binder selection is copied as its plain text only.
				return new PlainTextData(((BinderSelection)Selection).Info.Text);
			}
			else
			{
				return base.GetDataObject();
			}
		}

		#endregion Selection Helpers

		#region Command Handling

		/// <summary>
		/// Query the state of a command.
		/// </summary>
		/// <param name="command">The command to query.</param>
		/// <returns>True if the command is available.</returns>
		public override bool GetCommandStatus(Command command)
		{
			if (command is SelectNoneCommand
				|| command is SelectPageCommand
				|| command is SelectAllCommand)
			{
				return base.GetCommandStatus(command);
			}
			else if (command is ExtendPageCommand)
			{
				// Extending to the right needs horizontal scrolling; every other direction checks
				// vertical scrolling.
				ExtendPageDirection direction = ((ExtendPageCommand)command).Direction;
				if (direction == ExtendPageDirection.Right)
				{
					return ((fScrollingDirections & ScrollingDirections.Horizontal) != 0);
				}
				else
				{
					return ((fScrollingDirections & ScrollingDirections.Vertical) != 0);
				}
			}
			else if (command is FindCommand)
			{
				return true;
			}
			else if (command is FindNextCommand)
			{
				return this.CanFindNext();
			}
			else if (command is FindPreviousCommand)
			{
				return this.CanFindPrevious();
			}
			else if (command is HighlightCommand)
			{
				return true;
			}
			else if (command is GroupCommand)
			{
				return this.CanGroup();
			}
			else if (command is UngroupCommand)
			{
				return this.CanUngroup();
			}
			else if (command is CopyAsTextCommand)
			{
				return this.CanCopyAsText();
			}
			else if (command is ConvertToTextCommand)
			{
				return this.CanConvertToText();
			}
			else if (command is ZoomCommand)
			{
				ZoomCommand commandState = (ZoomCommand)command;
				commandState.CanZoom = true;
				// Zooming in is allowed below 8.0 and zooming out above 0.33. At Zoom 8.0, only
				// zooming out stays enabled.
				commandState.CanZoomIn = (this.Zoom < 8.0f);
				commandState.CanZoomOut = (this.Zoom > 0.33);
				commandState.Scale = this.Zoom;
				return commandState.CanZoom;
			}
			else if (command is FormatCommand)
			{
				// An empty or page selection whose cursor page is not the page shown is replaced
				// by a fresh selection on the current Page. This makes the reported format
				// describe what is on screen.
				ScribbleSelection selection = Selection as ScribbleSelection;
				if (selection is PageSelection || selection.IsEmpty)
				{
					if (this.Page != selection.CursorPage)
					{
						selection = this.CreateSelection(this.Page) as ScribbleSelection;
					}
				}
				((FormatCommand)command).State = this.GetFormatFromSelection(selection);
				// Ink and shape flags add together, but a text or other element switches on every
				// property. Ink plus shapes gives Bold, Italic, Size, Color, PenTip and FillColor;
				// adding text gives All.
				SelectionTypes types = selection.SelectionTypes;
				FormatFlags properties = FormatFlags.None;
				if (selection is PageSelection)
				{
					properties = FormatFlags.None;
				}
				else if (selection.IsEmpty)
				{
					// With nothing selected, the enabled properties depend on the active overlay
					// mode. A mode not listed here leaves them at None.
					if (Overlay.CurrentMode is MouseMode)
					{
						properties = FormatFlags.All;
					}
					else if (Overlay.CurrentMode is ShapeMode)
					{
						properties = FormatFlags.Color | FormatFlags.FillColor;
					}
					else if (Overlay.CurrentMode is WritingInstrumentMode)
					{
						properties = FormatFlags.Size | FormatFlags.Color | FormatFlags.PenTip;
					}
				}
				else
				{
					if ((types & SelectionTypes.Ink) != 0)
					{
						properties |= FormatFlags.Bold | FormatFlags.Italic | FormatFlags.Size | FormatFlags.Color | FormatFlags.PenTip;
					}
					if ((types & SelectionTypes.Shape) != 0)
					{
						properties |= FormatFlags.Color | FormatFlags.FillColor;
					}
					if ((types & SelectionTypes.Text) != 0)
					{
						properties = FormatFlags.All;
					}
					if ((types & SelectionTypes.Other) != 0)
					{
						properties = FormatFlags.All;
					}
				}
				((FormatCommand)command).EnabledProperties = properties;
				// The format command is enabled only for an empty selection or an element
				// selection, never for a page selection.
				return selection.IsEmpty || selection is ElementSelection;
			}
			else if (command is EditHyperlinkCommand)
			{
				return this.CanEditHyperlink();
			}
			else if (command is ApplyFlagCommand)
			{
				return this.CanApplyFlag();
			}
			else if (command is BringToFrontCommand)
			{
				return this.CanBringElementsToFront();
			}
			else if (command is SendToBackCommand)
			{
				return this.CanSendElementsToBack();
			}
			else if (command is InsertPageCommand)
			{
				return true;
			}
			else if (command is InsertPictureCommand || 
				command is RotateInkCommand ||
				command is InsertTextCommand || 
				command is InsertElementCommand ||
				command is FitToPageCommand ||
				command is FitToWidthCommand ||
				command is FitToHeightCommand)
			{
				return true;
			}
			else if (command is SnapToGridCommand)
			{
				((SnapToGridCommand)command).State = this.SnapToLine;
				// The reported snap state comes from SnapToLine alone.
				return true;
			}
			else if (command is ChangeStationeryCommand)
			{
				((ChangeStationeryCommand)command).Stationery = this.Stationery;
				return true;
			}
			else
			{
				return base.GetCommandStatus(command);
			}
		}

		/// <summary>
		/// Execute a command.
		/// </summary>
		/// <param name="command">The command to execute.</param>
		public override void ExecuteCommand(Command command)
		{
			if (command is SelectNoneCommand
				|| command is SelectPageCommand
				|| command is SelectAllCommand)
			{
				base.ExecuteCommand(command);
			}
			else if (command is ExtendPageCommand)
			{
				ExtendPageCommand commandState = (ExtendPageCommand)command;
				this.Extend(commandState.Direction);
			}
			else if (command is ConvertToTextCommand)
			{
				this.ConvertToText();
			}
			else if (command is CopyAsTextCommand)
			{
				this.CopyAsText();
			}
			else if (command is ZoomCommand)
			{
				// Scale is written back after the operation so the caller sees the zoom that
				// actually resulted.
				ZoomCommand commandState = (ZoomCommand)command;
				if (commandState.Operation == ZoomCommand.Operations.In)
				{
					ZoomIn();
				}
				else if (commandState.Operation == ZoomCommand.Operations.Out)
				{
					ZoomOut();
				}
				else if (commandState.Operation == ZoomCommand.Operations.Scale)
				{
					Zoom = commandState.Scale;
				}
				commandState.Scale = Zoom;
			}
			else if (command is FormatCommand)
			{
				this.Format(((FormatCommand)command).State);
			}
			else if (command is FindCommand)
			{
				this.Find();
			}
			else if (command is FindNextCommand)
			{
				this.FindNext();
			}
			else if (command is FindPreviousCommand)
			{
				this.FindPrevious();
			}
			else if (command is HighlightCommand)
			{
				this.Highlight(((HighlightCommand)command).Objects.ToArray());
			}
			else if (command is SelectPageCommand)
			{
				this.SelectPage(Page);
			}
			else if (command is GroupCommand)
			{
				this.Group();
			}
			else if (command is UngroupCommand)
			{
				this.Ungroup();
			}
			else if (command is EditHyperlinkCommand)
			{
				this.EditHyperlink();
			}
			else if (command is ApplyFlagCommand)
			{
				this.ApplyFlag(((ApplyFlagCommand)command).Flag);
			}
			else if (command is BringToFrontCommand)
			{
				this.BringElementsToFront();
			}
			else if (command is SendToBackCommand)
			{
				this.SendElementsToBack();
			}
			else if (command is InsertPictureCommand)
			{
				this.InsertPicture();
			}
			else if (command is InsertElementCommand)
			{
				this.InsertElement(((InsertElementCommand)command).Element);
			}
			else if (command is InsertTextCommand)
			{
				this.InsertText(((InsertTextCommand)command).Text);
			}
			else if (command is SnapToGridCommand)
			{
				// One toggle sets both line snapping and element snapping.
				bool snapToGrid = ((SnapToGridCommand)command).State;
				this.SnapToLine = snapToGrid;
				this.SnapToElement = snapToGrid;
			}
			else if (command is InsertPageCommand)
			{
				// The new page is inserted at the current page index.
				InsertPage(this.PageIndex);
			}
			else if (command is RotateInkCommand)
			{
				// Rotation applies only to the page currently shown.
				this.RotateInk(((RotateInkCommand)command).Angle, new ArrayList(new int[] { this.PageIndex }));
			}
			else if (command is ChangeStationeryCommand)
			{
				Stationery stationery = ((ChangeStationeryCommand)command).Stationery;
				// A null stationery leaves the current one unchanged.
				if (stationery != null)
				{
					this.Stationery = stationery;
				}
			}
			else if (command is FitToPageCommand)
			{
				this.FitToPage();
			}
			else if (command is FitToWidthCommand)
			{
				this.FitToWidth();
			}
			else if (command is FitToHeightCommand)
			{
				this.FitToHeight();
			}
			else
			{
				base.ExecuteCommand(command);
			}
		}

		#endregion

		#region Zooming Methods

		/// <summary>
		/// Update the zoom factor to fit width.
		/// </summary>
		public void FitToWidth()
		{
			// Each of the three fit methods delegates to PerformFitOperation with its own
			// FitOperation value.
			PerformFitOperation(FitOperation.Width);
		}

		/// <summary>
		/// Update the zoom factor to fit height.
		/// </summary>
		public void FitToHeight()
		{
			PerformFitOperation(FitOperation.Height);
		}

		/// <summary>
		/// Update the zoom factor to fit the page.
		/// </summary>
		public void FitToPage()
		{
			PerformFitOperation(FitOperation.Page);
		}

		#endregion
	}
	
	#endregion
}
