using System;
using Microsoft.Ink;

namespace Garviria.Ink
{
    /// <summary>
    /// Abstract representation of an application selection.
    /// All current selections are stroke selections, but this
    /// supports adding a text selection later.
    /// </summary>
    public class Selection 
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        protected Selection()
        {
        }

        /// <summary>
        /// Create an empty selection
        /// </summary>
        public static Selection CreateSelection()
        {
            // The base type is always empty.
            return new Selection();
        }

        /// <summary>
        /// Returns whether or not the selection is empty
        /// </summary>
        public virtual bool IsEmpty
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Any base Selection equals any other base Selection. Together with a constant hash code, this makes all base
        /// selections interchangeable.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj != null && obj.GetType() == typeof(Selection))
            {
                return true;
            }

            return false;
        }

        public override int GetHashCode()
        {
            return 0;
        }
    }

    /// <summary>
    /// A selection of ink strokes held as stroke ids instead of Stroke objects.
    /// </summary>
    public sealed class StrokeSelection : Selection
    {
        private StrokeIds fStrokeIds;

        private StrokeSelection(StrokeIds strokeIds)
        {
            fStrokeIds = strokeIds;
        }

        /// <summary>
        /// Converts the given strokes to ids through inkIds.
        /// </summary>
        public static StrokeSelection CreateSelection(InkIds inkIds, Strokes strokes)
        {
            return new StrokeSelection(inkIds.CreateStrokeIds(strokes));
        }

        /// <summary>
        /// Returns true if the selection is empty.
        /// </summary>
        public override bool IsEmpty
        {
            get 
            {
                // A null or zero-count id set counts as empty.
                return fStrokeIds == null || fStrokeIds.Count == 0;
            }
        }

        /// <summary>
        /// Compares this StrokeSelection object with another object to determine equality.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj is StrokeSelection)
            {
                StrokeSelection o = obj as StrokeSelection;
                // Equal when both sets have the same count and every id here is in the other.
                // Order is ignored.
                if (fStrokeIds.Count == o.fStrokeIds.Count)
                {
                    foreach (int id in fStrokeIds)
                    {
                        if (!o.fStrokeIds.Contains(id))
                            return false;
                    }
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Returns the hashcode of the selection.
        /// </summary>
        /// <returns>The count of strokes in the selection.</returns>
        public override int GetHashCode()
        {
            // Equal selections have equal counts, so this hash stays consistent with Equals.
            return fStrokeIds.Count;
        }

        /// <summary>
        /// Returns the strokes in the selection
        /// </summary>
        /// <returns>The strokes.</returns>
        public Strokes GetStrokes()
        {
            return fStrokeIds.GetStrokes();
        }

        /// <summary>
        /// Returns the bounding box for the selection.
        /// </summary>
        /// <returns>The bounding box.</returns>
        public System.Drawing.Rectangle GetBoundingBox()
        {
            // An empty selection returns Rectangle.Empty instead of asking the strokes for bounds.
            if (fStrokeIds != null && fStrokeIds.Count > 0)
            {
                return fStrokeIds.GetStrokes().GetBoundingBox();
            }
            return System.Drawing.Rectangle.Empty;
        }
    }

    /// <summary>
    /// Represents a selection changed event
    /// </summary>
    public class SelectionEventArgs : EventArgs
    {
        /// <summary>
        /// May hold any Selection subtype, including an empty base selection.
        /// </summary>
        private Selection fSelection;

        public SelectionEventArgs(Selection selection)
        {
            fSelection = selection;
        }

        public Selection Selection
        {
            get
            {
                return fSelection;
            }
        }
    }

    public class StrokeSelectionEventArgs : EventArgs
    {
        private StrokeSelection fSelection;

        public StrokeSelectionEventArgs(StrokeSelection selection)
        {
            fSelection = selection;
        }

        public StrokeSelection Selection
        {
            get
            {
                return fSelection;
            }
        }
    }
}
