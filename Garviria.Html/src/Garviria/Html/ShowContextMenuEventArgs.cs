/*
 * Event data for a context menu request: the context kind, the point, the object the menu is over
 * and a Handled flag. Every value except Handled is read-only. A handler sets Handled, which
 * starts from the constructor's argument.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
namespace Garviria.Html
{
    public class ShowContextMenuEventArgs : EventArgs
    {
        
        private ContextMenuContext context;
        
        private System.Drawing.Point point;
        
        /// <summary>
        /// Typed as object, so a reader must cast it; it may be null, since nothing checks it.
        /// </summary>
        private object over;
        
        private bool handled;
        
        public ShowContextMenuEventArgs(ContextMenuContext context, System.Drawing.Point point, object over, [MarshalAs(UnmanagedType.U1)] bool handled)
        {
            this.context = context;
            this.point = point;
            this.over = over;
            this.handled = handled;
        }
        
        public ContextMenuContext Context
        {
            get
            {
                return this.context;
            }
        }
        
        public System.Drawing.Point Point
        {
            get
            {
                return this.point;
            }
        }
        
        public object Over
        {
            get
            {
                return this.over;
            }
        }
        
        /// <summary>
        /// The getter and setter both marshal the flag as a one-byte boolean, matching the
        /// constructor parameter.
        /// </summary>
        public bool Handled
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.handled;
            }
            [param: MarshalAs(UnmanagedType.U1)]
            set
            {
                this.handled = value;
            }
        }
    }
}
