using System.Collections;

namespace Garviria.Ink.EditOperations
{
  // This class represents a group of edit operations.
  // 
  internal class EditBatch : EditOperation
  {
    // The list of edit operations
    private ArrayList fEdits;

    public EditBatch( Doodle doodle ) : base( doodle )
    {
      fEdits = new ArrayList();
    }

    // Undo the operation.  Returns the selection to make after the undo.
    public override Selection Undo( Selection selection )
    {
      // For all edit operations, undo in opposite order they were added.
      for( int i = fEdits.Count - 1; i >= 0; i-- )
      {
        // Undo runs in reverse so each step sees the state its own later steps left behind.
        EditOperation edit = fEdits[ i ] as EditOperation;

        // Each undo gets the selection left by the previous one.
        selection = edit.Undo( selection );
      }

      return selection;
    }

    // Redo the operation.  Returns the selection to make after the undo.
    public override Selection Redo( Selection selection )
    {
      // For all edit operations, redo in order they were added.
      for( int i = 0; i < fEdits.Count; i++ )
      {
        // Redo runs in the order added, replaying the original sequence.
        EditOperation edit = fEdits[ i ] as EditOperation;

        // Each redo gets the selection left by the previous one.
        selection = edit.Redo( selection );
      }

      return selection;
    }

    // Add edit to the back.  (Does not verify anything.)
    // 
    public void PushBack( EditOperation cmd )
    {
      fEdits.Add( cmd );
    }

    // Peek at last edit on the back.  (Does not verify anything.)
    // 
    public EditOperation Back()
    {
      if( fEdits.Count == 0 )
      {
        return null;
      }

      EditOperation cmd = fEdits[ fEdits.Count - 1 ] as EditOperation;

      return cmd;
    }

    // Remove the last edit on the back.  (Does not verify anything.)
    // 
    public EditOperation PopBack()
    {
      if( fEdits.Count == 0 )
      {
        return null;
      }

      EditOperation cmd = fEdits[ fEdits.Count - 1 ] as EditOperation;

      fEdits.RemoveAt( fEdits.Count - 1 );

      return cmd;
    }

    // Remove the first edit on the front.  (Does not verify anything.)
    // 
    internal EditOperation Dequeue()
    {
      // Removing from the front shifts every remaining entry, so this is linear in the batch size.
      if( fEdits.Count == 0 )
      {
        return null;
      }

      EditOperation cmd = fEdits[ 0 ] as EditOperation;

      fEdits.RemoveAt( 0 );

      return cmd;
    }

    /// <summary>
    /// The number of edit operations.  (Does not verify anything.)
    /// </summary>
    public int Count
    {
      get
      {
        return fEdits.Count;
      }
    }

    public void Clear()
    {
      fEdits.Clear();
    }
  }
}
