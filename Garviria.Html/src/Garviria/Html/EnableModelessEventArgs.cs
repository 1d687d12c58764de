/*
 * Event data carrying one read-only flag for whether modeless UI should be enabled, marshalled as
 * a one-byte boolean into the constructor and out of the getter.
 */
using System;
using System.Runtime.InteropServices;
namespace Garviria.Html
{
    public class EnableModelessEventArgs : EventArgs
    {
        
        private bool enable;
        
        public EnableModelessEventArgs([MarshalAs(UnmanagedType.U1)] bool enable)
        {
            this.enable = enable;
        }
        
        public bool Enable
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.enable;
            }
        }
    }
}
