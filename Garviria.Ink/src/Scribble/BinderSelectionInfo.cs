using System.Drawing;

namespace Garviria.Ink.Scribble
{
    /// <summary>
    /// Provides structural information about a selection of ink which
    /// has been recognized.
    /// </summary>
    public struct BinderSelectionInfo
    {
        /// <summary>
        /// The text of the selection.
        /// </summary>
        public string Text;

        /// <summary>
        /// The line rectangles of the selection.
        /// </summary>
        public Rectangle[] Rectangles;

        /// <summary>
        /// Construct a new selection info structure.
        /// </summary>
        /// <param name="text">Text of the selection.</param>
        /// <param name="rectangles">Rectangles of the selection.</param>
        public BinderSelectionInfo(string text, Rectangle[] rectangles)
        {
            // Stores the array reference; the caller's array is not copied.
            Text = text;
            Rectangles = rectangles;
        }
    }
}
