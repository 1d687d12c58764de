/*
 * Holds the objects a command applies to, in a list that starts empty and can be filled from an
 * array or replaced whole.
 */
using System.Windows.Forms;
using System.Collections;

namespace Garviria.Ink
{
    public class HighlightCommand : Command
    {
        /// <summary>
        /// Holds the objects the command applies to; starts empty.
        /// </summary>
        ArrayList fObjects = new ArrayList();

        public HighlightCommand()
        {
        }

        public HighlightCommand(object[] objects)
        {
            // Copies the array's elements into the list, so later changes to the array do not
            // reach the command; a null array throws.
            fObjects.AddRange(objects);
        }

        public ArrayList Objects
        {
            get
            {
                // Returns the live list, so callers' additions and removals change the command's
                // objects directly.
                return fObjects;
            }
            set
            {
                // Stores the assigned list by reference, so the caller and the command share it
                // afterwards.
                fObjects = value;
            }
        }
    }
}
