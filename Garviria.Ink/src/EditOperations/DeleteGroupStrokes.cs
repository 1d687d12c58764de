using System;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Ink.Scribble;
using Microsoft.Ink;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// Undoable removal of one stroke from a group element. StrokeSplitting must run before
	/// StrokeSplit, which applies the edit; Undo and Redo replay it from the stored ids and
	/// serialized ink.
	/// </summary>
	internal class DeleteGroupStrokes : EditOperation
	{
		private Scribble.Scribble fScribble;
		private ScribbleSelection fSelection;
		private Page    fPage;
		private GroupElement fOldGroup;
		private GroupElement fNewGroup;
		private StrokeIds   fOldIds;
		private StrokeIds   fNewIds;
		private IDataObject   fOldStrokeData;
		private IDataObject   fNewStrokeData;
		private Point   fOldDataPoint;
		private Point   fNewDataPoint;
		private int     fGroupIndex = -1;

		public DeleteGroupStrokes(Scribble.Scribble scribble) : base (scribble)
		{
			fScribble = scribble;
		}

		/// <summary>
		/// Restores the state captured by StrokeSplitting: the split strokes and the new group go,
		/// the old group returns at its recorded index and the deleted stroke is pasted back under
		/// its old ids.
		/// </summary>
		public override Selection Undo(Selection selection)
		{
			// Remove the split strokes
			Strokes split = fNewIds.GetStrokes();
			if(split != null && split.Count > 0)
				fPage.Ink.DeleteStrokes(split);

			// Remove the split group element
			if(fNewGroup != null)
			{
				fPage.DrawElements.Remove(fNewGroup);
				fScribble.InternalInvalidate(fPage,fNewGroup.BoundingBoxWithAdornments);
			}

			// Add the original group element
			fPage.DrawElements.Insert(fGroupIndex,fOldGroup);
			fScribble.InternalInvalidate(fPage,fOldGroup.BoundingBoxWithAdornments);

			// Paste the deleted part of a stroke from the clipboard
            if (fOldStrokeData != null)
            {
                Strokes pasted = fPage.Ink.ClipboardPaste(fOldDataPoint, fOldStrokeData);
                // Remapping gives the pasted strokes the ids recorded before deletion, so fOldIds
                // and the old group's ink elements resolve again.
                fPage.InkIds.Remap(pasted, fOldIds);
            }

			fPage.UpdateSize();
			fScribble.InternalChanged();
			return fSelection;
		}

		public override Selection Redo(Selection selection)
		{
			// Remove the original stroke
			Strokes original = fOldIds.GetStrokes();
			if(original != null && original.Count > 0)
				fPage.Ink.DeleteStrokes(original);

			// Remove the original group element
			fPage.DrawElements.Remove(fOldGroup);
			fScribble.InternalInvalidate(fPage,fOldGroup.BoundingBoxWithAdornments);

			// Add the split group element
			if(fNewGroup != null)
			{
				fPage.DrawElements.Insert(fGroupIndex,fNewGroup);
				fScribble.InternalInvalidate(fPage,fNewGroup.BoundingBoxWithAdornments);
			}
			
			// Paste the split strokes from the clipboard
			if(fNewStrokeData != null)
			{
				Strokes pasted = fPage.Ink.ClipboardPaste(fNewDataPoint,fNewStrokeData);
			    // The pasted split strokes are remapped with fNewIds, so the new group's ink elements resolve.
			    fPage.InkIds.Remap(pasted,fNewIds);
			}

			fPage.UpdateSize();
			fScribble.InternalChanged();
			return fSelection;
		}

		/// <summary>
		/// Deleting a whole stroke is a split into zero pieces: the group is rebuilt with an empty
		/// stroke collection in its place.
		/// </summary>
		public Selection StrokeDeleting(Selection selection, GroupElement group, Stroke stroke)
		{
			StrokeSplitting(selection,group,stroke);

			return StrokeSplit(stroke.Ink.CreateStrokes());
		}

		/// <summary>
		/// Captures the state before the split. Call it before the stroke is removed from the ink,
		/// since the stroke is copied out here for Undo to paste back.
		/// </summary>
		public void StrokeSplitting(Selection selection,GroupElement group,Stroke stroke)
		{
			fPage = ((ScribbleSelection) selection).CursorPage;
			fSelection = ScribbleSelection.CreateSelection(fPage,((ScribbleSelection) selection).CaretLocation);

			fOldGroup = group;
			fOldIds  = fPage.InkIds.CreateStrokeIds(stroke);
			// The deleted stroke is serialized on its own; its bounding box location is the paste
			// point that puts it back in place.
			Strokes deleted = stroke.Ink.CreateStrokes(new int[] { stroke.Id });
			fOldDataPoint = deleted.GetBoundingBox().Location;
			fOldStrokeData = deleted.Ink.ClipboardCopy(deleted,InkClipboardFormats.InkSerializedFormat,InkClipboardModes.ExtractOnly);
		}

		/// <summary>
		/// Applies the split. strokes holds the pieces replacing the stroke captured by
		/// StrokeSplitting; it may be empty when the whole stroke is deleted.
		/// </summary>
		public Selection StrokeSplit(Strokes strokes)
		{
			fNewIds = fPage.InkIds.CreateStrokeIds(strokes);

			// Create the strokes buffer that were copied to the clipboard
			if(strokes != null && strokes.Count > 0)
			{
				fNewDataPoint = strokes.GetBoundingBox().Location;
				fNewStrokeData = strokes.Ink.ClipboardCopy(strokes,InkClipboardFormats.InkSerializedFormat,InkClipboardModes.ExtractOnly);
			}

			// Remove the deleted stroke from the group
			// Replace it with splits from the deleted stroke

			// The groups is just a pointer to the stroke collection, copy the collection to avoid changing the original
			Elements groupElements = new Elements(fOldGroup.Elements.SyncRoot,typeof(Element));
			Rectangle  groupBoundingBox = Rectangle.Empty;

			foreach(Element element in fOldGroup.Elements)
			{
				Element copyElement = element;

				// If we have an ink element, copy it without the stroke we are deleting
				if(element is InkElement)
				{
					InkElement ink = element as InkElement;

					StrokeIds ids =  ink.GetStrokeIds();
					// Only ink elements that hold the deleted stroke are rebuilt; every other
					// element is reused as it is.
					if(ids.Contains(fOldIds[0]))
					{
						StrokeIds originalStrokeIds = fPage.InkIds.CreateStrokeIds();
						foreach(StrokeId id in ids)
						{
							int value = id.Id;
							if(value == fOldIds[0].Id)
							{
								// The replacement pieces take the deleted stroke's place in the id
								// order.
								foreach(StrokeId split in fNewIds)
									originalStrokeIds.Add(split);
							}
							else
								originalStrokeIds.Add(value);
						}
						// An ink element left with no strokes is dropped from the group.
						if(originalStrokeIds.Count > 0)
							copyElement = new InkDrawingElement(element.SyncRoot,originalStrokeIds.GetStrokes().GetBoundingBox(),originalStrokeIds);
						else
							copyElement = null;
					}
				}

				// Add element copy to list
				if (copyElement != null)
				{
					groupElements.Add(copyElement); 
					if (groupBoundingBox.IsEmpty)
						groupBoundingBox = copyElement.BoundingBox;
					else
						groupBoundingBox = Rectangle.Union(groupBoundingBox,copyElement.BoundingBox);
				}
			}

			// The new list has less members (strokes) create a new group element...
			if(groupElements.Count > 0)
				fNewGroup = new GroupElement(fPage,groupBoundingBox, groupElements);
			
			// The index must be taken before Remove; Undo and Redo reuse it to keep the same
			// drawing order.
			fGroupIndex = fPage.DrawElements.IndexOf(fOldGroup);

			// Remove the original group element
			fPage.DrawElements.Remove(fOldGroup);
			fScribble.InternalInvalidate(fPage,fOldGroup.BoundingBoxWithAdornments);

			// Add the new group element
			if(fNewGroup != null)
			{
				fPage.DrawElements.Insert(fGroupIndex,fNewGroup);
				fScribble.InternalInvalidate(fPage,fNewGroup.BoundingBoxWithAdornments);
			}

			fPage.UpdateSize();
			fScribble.InternalChanged();
			return fSelection;
		}
	}
}
