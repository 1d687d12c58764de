/*
 * Declares Scribble's hyperlink-cancel delegate and the IBinder contract. An IBinder draws inside
 * a clip rectangle given the selection's two end points, reports its size, enumerates its terms
 * with their bounding boxes, and describes a selection. The file also holds the selection-mode,
 * selection-type and font-swap enums.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Garviria.Ink.Scribble {
  public delegate void HyperlinkCancelEventHandler(object sender, HyperlinkCancelEventArgs e);
  public interface IBinder {
    void Draw(Graphics graphics, Rectangle clipRectangle, Point selectionStart, Point selectionEnd);
    int Width  { get; }
    int Height { get; }    
    IBinderTermEnumerator GetTermEnumerator();
    BinderSelectionInfo GetSelectionInfo(Point selectionStart, Point selectionEnd);
  }
  public interface IBinderTermEnumerator : System.Collections.IEnumerator {
    string Term { get; }
    Rectangle BoundingBox { get; }
  }
  internal enum SelectionModeState {
    Text    = 0,
    Element = 1,
    Page    = 2
  }
  /// <summary>
  /// One bit per kind, so a mixed selection such as Ink|Text is 3. Bits 32 and 64 are unassigned,
  /// and Other uses 128.
  /// </summary>
  [Flags]
  public enum SelectionTypes {
    None    = 0,
    Ink     = 1,
    Text    = 2,
    Shape   = 4,
    Page    = 8,
    Picture = 16,
    Other   = 128
  }
  public enum FontSwapLevel
  {
    None        = 0,
    NameMatch   = 1,
    ClosestMatch= 2,
    ForceReplace = 3
  }
}
