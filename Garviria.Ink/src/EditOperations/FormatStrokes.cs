/*
 * Changes the drawing attributes of a set of ink strokes as an undoable edit. Do clones the target
 * attributes, records each selected stroke's current attributes and then applies the change
 * through Redo. ApplyFont and RestoreFont resolve the stored stroke ids and split the strokes into
 * segment and drawing units with the ink Divider. They pass each stroke to ChangeStroke along with
 * its unit's bounding box. Only properties in the target's format mask are touched, so Undo
 * reverses just what the change set.
 */
using System;
using System.Collections;
using System.Drawing;

using Microsoft.Ink;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// Applies a Format (Font) to strokes
	/// </summary>
	internal class FormatStrokes : EditOperation
	{
		/// <summary>
		/// Ids of the strokes being formatted, resolved back to live strokes on every apply or
		/// restore.
		/// </summary>
		private StrokeIds fStrokeIds;
		private Selection fSelection;
		private Microsoft.Ink.DrawingAttributes fNewAttributes;
		/// <summary>
		/// Clones of each stroke's attributes from before the change, in selection order; they are
		/// looked up by the stroke's index in the resolved stroke set, so that set must come back
		/// in the same order.
		/// </summary>
		private ArrayList fOldAttributes = new ArrayList();

		public FormatStrokes(Doodle doodle) : base(doodle)
		{
		}

		public override Selection Undo(Selection selection)
		{
			return StrokeSelection.CreateSelection(this.Doodle.InkIds, RestoreFont());
		}
		
		public override Selection Redo(Selection selection)
		{
			return StrokeSelection.CreateSelection(this.Doodle.InkIds, ApplyFont());
		}

		public Selection Do(Selection selection, Microsoft.Ink.DrawingAttributes attributes)
		{
			// Cloning keeps later changes to the caller's attributes object from altering what
			// Redo applies.
			this.fNewAttributes = attributes.Clone();
			LoadAttributes(selection);
			return Redo(selection);
		}

		/// <summary>
		/// True only when there is at least one stroke and every stroke uses MaskPen; null or empty
		/// input gives false, and so does a mix such as two highlighters and one pen stroke.
		/// </summary>
		private bool IsAllHighlighters(Microsoft.Ink.Strokes strokes)
		{
			bool normal = false;
			bool highlighter = false;
			if (strokes != null)
			{
				foreach (Stroke stroke in strokes)
				{
					if (stroke.DrawingAttributes.RasterOperation != RasterOperation.MaskPen)
					{
						normal = true;
					}
					else
					{
						highlighter = true;
					}
				}
			}

			return !normal && highlighter;
		}

		/// <summary>
		/// Swaps roles for undo: each stroke's current attributes act as the old ones and its
		/// recorded attributes as the new ones, while the mask still comes from the applied
		/// attributes, so only formatted properties revert.
		/// </summary>
		private Strokes RestoreFont()
		{
			Strokes strokes = this.fStrokeIds.GetStrokes();
			if (strokes == null)
				return null;

			Rectangle originalBox = strokes.GetBoundingBox();
			bool allHighlighters = IsAllHighlighters(strokes);
			// Each unit's bounding box becomes the shear anchor for its strokes, so all strokes of
			// one unit lean together.
			Microsoft.Ink.Divider divider = new Microsoft.Ink.Divider(strokes);
			Microsoft.Ink.DivisionResult result = divider.Divide();
			Microsoft.Ink.DivisionUnits units = result.ResultByType(Microsoft.Ink.InkDivisionType.Segment);
			foreach (Microsoft.Ink.DivisionUnit unit in units)
			{
				Rectangle bounds = unit.Strokes.GetBoundingBox();
				for (int i = 0; i < unit.Strokes.Count; i++)
				{
					int index = strokes.IndexOf(unit.Strokes[i]);
					ChangeStroke(unit.Strokes[i], bounds, unit.Strokes[i].DrawingAttributes, (Microsoft.Ink.DrawingAttributes)this.fOldAttributes[index], allHighlighters, true);
				}
			}
			units = result.ResultByType(Microsoft.Ink.InkDivisionType.Drawing);
			foreach(Microsoft.Ink.DivisionUnit unit in units)
			{
				Rectangle bounds = unit.Strokes.GetBoundingBox();
				for (int i = 0; i < unit.Strokes.Count; i++)
				{
					int index = strokes.IndexOf(unit.Strokes[i]);
					ChangeStroke(unit.Strokes[i], bounds, unit.Strokes[i].DrawingAttributes, (Microsoft.Ink.DrawingAttributes)this.fOldAttributes[index], allHighlighters, true);
				}
			}
			divider.Dispose();

			// Union of the boxes before and after the change, so areas a stroke has left, for
			// example after a shear or a width reduction, are repainted too.
			originalBox = Rectangle.Union(originalBox, strokes.GetBoundingBox());
			this.Doodle.InternalInvalidate(originalBox);
			this.Doodle.InternalChanged();

			return strokes;
		}

		private Strokes ApplyFont()
		{
			Strokes strokes = this.fStrokeIds.GetStrokes();
			if (strokes == null)
				return null;

			Rectangle originalBox = strokes.GetBoundingBox();
			bool allHighlighters = IsAllHighlighters(strokes);
			Microsoft.Ink.Divider divider = new Microsoft.Ink.Divider(strokes);
			Microsoft.Ink.DivisionResult result = divider.Divide();
			Microsoft.Ink.DivisionUnits units = result.ResultByType(Microsoft.Ink.InkDivisionType.Segment);
			foreach (Microsoft.Ink.DivisionUnit unit in units)
			{
				Rectangle bounds = unit.Strokes.GetBoundingBox();
				for (int i = 0; i < unit.Strokes.Count; i++)
				{
					int index = strokes.IndexOf(unit.Strokes[i]);
					ChangeStroke(unit.Strokes[i], bounds, (Microsoft.Ink.DrawingAttributes)this.fOldAttributes[index], this.fNewAttributes, allHighlighters, false);
				}
			}
			units = result.ResultByType(InkDivisionType.Drawing);
			foreach(Microsoft.Ink.DivisionUnit unit in units)
			{
				Rectangle bounds = unit.Strokes.GetBoundingBox();
				for (int i = 0; i < unit.Strokes.Count; i++)
				{
					int index = strokes.IndexOf(unit.Strokes[i]);
					ChangeStroke(unit.Strokes[i], bounds, (Microsoft.Ink.DrawingAttributes)this.fOldAttributes[index], this.fNewAttributes, allHighlighters, false);
				}
			}
			divider.Dispose();

			originalBox = Rectangle.Union(originalBox, strokes.GetBoundingBox());
			this.Doodle.InternalInvalidate(originalBox);
			this.Doodle.InternalChanged();

			return strokes;
		}

		/// <summary>
		/// Style merge: flags inside the mask come from newAttributes and the rest from
		/// oldAttributes, so with mask Bold, old Italic and new Bold the result is Bold and Italic.
		/// </summary>
		private void ChangeStroke(Microsoft.Ink.Stroke stroke, Rectangle boundingBox, Microsoft.Ink.DrawingAttributes oldAttributes, Microsoft.Ink.DrawingAttributes newAttributes, bool allHighlighters, bool undo)
		{
			FormatFlags mask = Format.GetMask(this.fNewAttributes);
			FormatFlags oldStyle = Format.GetStyle(oldAttributes);
			FormatFlags newStyle = Format.GetStyle(newAttributes);
			FormatFlags style  = (Format.GetStyle(newAttributes) & mask) | (Format.GetStyle(oldAttributes) & ~mask);
			// Highlighter strokes keep their size and pen tip unless every stroke is a
			// highlighter, and they never take style changes.
			bool highlighter = stroke.DrawingAttributes.RasterOperation == RasterOperation.MaskPen;

			if ((mask & FormatFlags.Color) != 0)
			{
				stroke.DrawingAttributes.Color = newAttributes.Color;
			}
			if ((mask & FormatFlags.Size) != 0)
			{
				if (!highlighter || allHighlighters)
				{
					float width = newAttributes.Width;
					// A stroke that is already bold gets the new width times 1.5, so a width of
					// 100 becomes 150; height is not scaled here.
					if ((Format.GetStyle(stroke.DrawingAttributes) & FormatFlags.Bold) != 0)
					{
						width *= 1.5f;
					}
					stroke.DrawingAttributes.Width = width;
					stroke.DrawingAttributes.Height = newAttributes.Height;
				}
			}
			if ((mask & FormatFlags.PenTip) != 0)
			{
				if (!highlighter || allHighlighters)
				{
					stroke.DrawingAttributes.PenTip = newAttributes.PenTip;
				}
			}
			if (!highlighter && style != Format.GetStyle(oldAttributes))
			{
				// Turning bold on multiplies both dimensions by 1.5 and turning it off divides by
				// 1.5, so 60 becomes 90 and returns to 60.
				if ((style & FormatFlags.Bold) != (Format.GetStyle(oldAttributes) & FormatFlags.Bold)
					&& (mask & FormatFlags.Bold) != 0)
				{
					float width = stroke.DrawingAttributes.Width;
					float height = stroke.DrawingAttributes.Height;
					if ((style & FormatFlags.Bold) != 0)
					{
						width *= 1.5f;
						height *= 1.5f;
					}
					else
					{
						width /= 1.5f;
						height /= 1.5f;
					}
					stroke.DrawingAttributes.Width = width;
					stroke.DrawingAttributes.Height = height;
				}

				// Shears about the unit's bottom-left corner: the stroke is moved so that corner
				// is the origin, sheared by -0.35 to italicise or +0.35 to reverse it, then moved
				// back.
				if ((style & FormatFlags.Italic) != (Format.GetStyle(oldAttributes) & FormatFlags.Italic)
					 && (mask & FormatFlags.Italic) != 0)
				{
					bool italic = (style & FormatFlags.Italic) != 0;
					float shearX = italic ? -0.35f : 0.35f;

					float x = boundingBox.Left;
					float y = boundingBox.Bottom;

					stroke.Move(-x, -y);
					stroke.Shear(shearX, 0);
					stroke.Move( x, y);
				}

				style = style | (Format.GetStyle(oldAttributes) & ~mask); // Combine styles
				style &= ~(FormatFlags.Underline | FormatFlags.Strikeout); // Remove flags that Ink does not support

				// The style is written into a clone, which then replaces the stroke's attributes
				// with the full mask set.
				Microsoft.Ink.DrawingAttributes newStrokeAttributes = stroke.DrawingAttributes.Clone();
				Format.SetStyle(newStrokeAttributes, style);
				Format.SetMask(newStrokeAttributes, FormatFlags.All);
				stroke.DrawingAttributes = newStrokeAttributes;
			}
		}

		/// <summary>
		/// An empty selection yields stroke ids created without strokes and records no old
		/// attributes; otherwise ids and old attributes come from the same selection strokes in the
		/// same order.
		/// </summary>
		private void LoadAttributes(Selection selection)
		{
			this.fSelection = selection;
			if (selection.IsEmpty)
			{
				this.fStrokeIds = this.Doodle.InkIds.CreateStrokeIds();
			}
			else
			{
				this.fStrokeIds = this.Doodle.InkIds.CreateStrokeIds(this.Doodle.InternalGetSelectionStrokes(selection));
				foreach (Stroke stroke in this.Doodle.InternalGetSelectionStrokes(selection))
				{
					this.fOldAttributes.Add(stroke.DrawingAttributes.Clone());
				}
			}
		}
	}
}
