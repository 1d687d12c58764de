/*
 * Event data holding a single integer position that a handler may overwrite.
 */
using System;
namespace Garviria.Html
{
    public class PositionEventArgs : EventArgs
    {
        
        private int position;
        
        public PositionEventArgs(int position)
        {
            this.position = position;
        }
        
        public int Position
        {
            get
            {
                return this.position;
            }
            // No range check, so a negative or out-of-range position is stored as given.
            set
            {
                this.position = value;
            }
        }
    }
}
