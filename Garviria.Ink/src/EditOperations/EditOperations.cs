/*
 * Declares UpdateThumbnail, a callback that takes an integer identifier.
 */
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations {
  public delegate void UpdateThumbnail(int in_ID);
}
