using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
  //  This class represents an operation that inserts or deletes strokes.
  // 
  internal class EditStrokes : EditOperation
  {
    // Selection of these strokes
    private Selection fSelection;
    // If True, strokes are inserted, else they are deleted.
    private bool fInsert;
    // If True, strokes are selected before delete, else they are not selected
    private bool fSelect;
    // Strokes ids of these strokes.
    private StrokeIds fStrokeIds;
    // Stores the data of the the strokes for insertion.
    private IDataObject fStrokeData;
    // Stores the rectangle of the strokes.
    private Rectangle fStrokeRectangle;

    /// <summary>
    /// One shared ink object serves only to ask whether data can be pasted as ink, so no document
    /// ink is needed.
    /// </summary>
    static private Microsoft.Ink.Ink fCanPasteInk = new Microsoft.Ink.Ink();

    public EditStrokes( Doodle doodle ) : base( doodle ) { }

    // Undo the operation.  Returns the selection to make after the undo.
    public override Selection Undo( Selection selection )
    {
      // If inserted, then delete, else insert.
      if( fInsert ) return DeleteStrokes();
      return InsertStrokes();
    }

    // Redo the operation.  Returns the selection to make after the undo.
    public override Selection Redo( Selection selection )
    {
      // If inserted, then insert, else delete.
      if( fInsert ) return InsertStrokes();
      return DeleteStrokes();
    }

    // Record an inserted stroke.
    public Selection Inserted( Stroke stroke )
    {
      // Recording an insert after it happens; undo removes it and redo restores it with an empty
      // selection, since fSelect is false.
      fInsert = true;
      fSelect = false;
      fSelection = Selection.CreateSelection();
      // Get the stroke ids.
      fStrokeIds = Doodle.InkIds.CreateStrokeIds( stroke );
      Strokes strokes = fStrokeIds.GetStrokes();

      SaveStrokes( strokes );

      Doodle.InternalChanged();

      return StrokeSelection.CreateSelection( Doodle.InkIds, strokes );
    }

    // Record a stroke about to be deleted.
    public Selection Deleting( Stroke stroke )
    {
      // Called before deletion so the stroke data can be saved while the stroke still exists.
      fInsert = false;
      fSelect = false;
      fSelection = Selection.CreateSelection();
      // Get the stroke ids.
      fStrokeIds = Doodle.InkIds.CreateStrokeIds( stroke );
      Strokes strokes = fStrokeIds.GetStrokes();

      SaveStrokes( strokes );

      Doodle.InternalChanged();

      return StrokeSelection.CreateSelection( Doodle.InkIds, strokes );
    }

    // Delete strokes in a stroke selection.
    public Selection Delete( Selection selection )
    {
      fInsert = false;
      fSelect = true;
      fSelection = selection;
      // Get the strokes.
      Strokes strokes = ( fSelection as StrokeSelection ).GetStrokes();
      // Save the stroke ids.
      fStrokeIds = Doodle.InkIds.CreateStrokeIds( strokes );

      SaveStrokes( strokes );

      // Unlike Deleting, this method both records the strokes and deletes them.
      return DeleteStrokes();
    }

    // Paste strokes into a region (Data must be ISF).
    public Selection Paste( Selection selection, int x, int y, Rectangle rectangle, IDataObject data )
    {
      fInsert = true;
      fSelect = true;
      fSelection = selection;
      // This notice has to come before the paste, so listeners see strokes-adding before any new
      // strokes are in the ink.
      Doodle.InternalStrokesAdding();

      // Load the strokes.
      Strokes strokes = Doodle.Ink.ClipboardPaste( new Point( x, y ), data );

      // To get it to fit, compute bounding box, scale so it is smaller than the
      // rectangle (if necessary), then center in the item.
      Rectangle oldBounds = strokes.GetBoundingBox();
      Rectangle newBounds = oldBounds;

      float sx = 1.0f;
      if( oldBounds.Width > rectangle.Width )
      {
        sx = rectangle.Width / (float)oldBounds.Width;
      }

      float sy = 1.0f;
      if( oldBounds.Height > rectangle.Height )
      {
        sy = rectangle.Height / (float)oldBounds.Height;
      }

      // One factor scales both axes so the shape keeps its proportions; a 200×100 drawing into a
      // 100×100 box scales by 0.5 to 100×50.
      float s = Math.Min( sx, sy );
      newBounds.Width = (int)( newBounds.Width * s );
      newBounds.Height = (int)( newBounds.Height * s );
      // Strokes are centered only when their new box is not fully inside the target box; strokes
      // that already fit stay at the paste point.
      if( newBounds.Left < rectangle.Left || newBounds.Top < rectangle.Top ||
          newBounds.Right >= rectangle.Right || newBounds.Bottom >= rectangle.Bottom )
      {
        newBounds.Offset( rectangle.X + ( rectangle.Width - newBounds.Width ) / 2 - newBounds.X,
            rectangle.Y + ( rectangle.Height - newBounds.Height ) / 2 - newBounds.Y );
      }

      // Scale the new strokes to the rectangle
      strokes.ScaleToRectangle( newBounds );

      // Get the stroke ids.
      StrokeIds strokeIds = Doodle.InkIds.CreateStrokeIds( strokes );
      fStrokeIds = strokeIds;

      // Strokes are saved after scaling so redo brings back the size that was placed.
      SaveStrokes( strokes );
      // Select the strokes
      selection = StrokeSelection.CreateSelection( Doodle.InkIds, strokes );

      // Insert the strokes.
      Doodle.InternalStrokesAdded( strokes );
      Doodle.InternalInvalidate( newBounds );
      Doodle.InternalChanged();

      return selection;
    }

    // Copy strokes to a data object for the clipboard
    public static IDataObject Copy( Selection selection )
    {
      if( selection is StrokeSelection )
      {
        Strokes strokes = ( selection as StrokeSelection ).GetStrokes();
        if( strokes != null && strokes.Count > 0 )
        {
          // Copy the strokes
          return strokes.Ink.ClipboardCopy( strokes, InkClipboardFormats.CopyMask, InkClipboardModes.ExtractOnly );
        }
      }

      return null;
    }

    // Test if we can paste the data object as strokes
    public static bool CanPaste( IDataObject data )
    {
      return fCanPasteInk.CanPaste( data );
    }

    private void SaveStrokes( Strokes strokes )
    {
      if( strokes != null && strokes.Count > 0 )
      {
        // The strokes are saved as serialized ink so undo and redo can rebuild them after the
        // originals are deleted.
        fStrokeData = strokes.Ink.ClipboardCopy( strokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly );

        fStrokeRectangle = strokes.GetBoundingBox();
      }
      else
      {
        fStrokeData = null;
      }
    }

    // Load the strokes.
    private Strokes LoadStrokes()
    {
      if( fStrokeData != null )
      {
        Strokes strokes = fStrokeIds.Ink.ClipboardPaste( new Point( 0, 0 ), fStrokeData );

        // The paste is placed at the origin, so scaling to the saved box puts the strokes back in
        // their old place and size.
        strokes.ScaleToRectangle( fStrokeRectangle );

        // Remapping ties the new strokes to the saved ids, so later undo steps that hold those ids
        // still find them.
        Doodle.InkIds.Remap( strokes, fStrokeIds );

        return strokes;
      }
      else
      {
        return fStrokeIds.Ink.CreateStrokes();
      }
    }

    // Insert the strokes.
    private Selection InsertStrokes()
    {
      // Insert the strokes.
      Doodle.InternalStrokesAdding();
      Strokes strokes = LoadStrokes();
      Rectangle rectangle = strokes.GetBoundingBox();
      Selection selection = StrokeSelection.CreateSelection( Doodle.InkIds, strokes );
      Doodle.InternalStrokesAdded( strokes );
      Doodle.InternalInvalidate( rectangle );
      Doodle.InternalChanged();

      // A restored delete gives back the selection it came from; a redone insert selects the
      // strokes only if it was a paste.
      if( !fInsert )
      {
        return fSelection;
      }
      else
      {
        if( !fSelect )
        {
          return Selection.CreateSelection();
        }
        else
        {
          return selection;
        }
      }
    }

    // Delete strokes.
    private Selection DeleteStrokes()
    {
      Strokes strokes = fStrokeIds.GetStrokes();
      Rectangle rectangle = strokes.GetBoundingBox();
      Selection selection = StrokeSelection.CreateSelection( Doodle.InkIds, strokes );

      // The deleting notice is sent before the strokes are removed so listeners can still read
      // them.
      Doodle.InternalStrokesDeleting( strokes );
      fStrokeIds.Ink.DeleteStrokes( strokes );
      Doodle.InternalStrokesDeleted();
      Doodle.InternalInvalidate( rectangle );
      Doodle.InternalChanged();

      if( fInsert )
      {
        return fSelection;
      }
      else
      {
        return Selection.CreateSelection();
      }
    }
  }
}
