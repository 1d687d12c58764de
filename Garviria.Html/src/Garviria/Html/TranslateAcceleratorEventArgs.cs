/*
 * Event data for a window message offered for accelerator translation. The window handle is
 * read-only, while a handler may rewrite the message number and both of its parameters.
 */
using System;
namespace Garviria.Html
{
    public class TranslateAcceleratorEventArgs : EventArgs
    {
        
        /// <summary>
        /// The handle is fixed after construction; the message, wParam and lParam are stored
        /// without checks.
        /// </summary>
        private IntPtr hwnd;
        
        private int message;
        
        private IntPtr wParam;
        
        private IntPtr lParam;
        
        public TranslateAcceleratorEventArgs(IntPtr hwnd, int message, IntPtr wParam, IntPtr lParam)
        {
            this.hwnd = hwnd;
            this.message = message;
            this.wParam = wParam;
            this.lParam = lParam;
        }
        
        public IntPtr HWnd
        {
            get
            {
                return this.hwnd;
            }
        }
        
        public int Message
        {
            get
            {
                return this.message;
            }
            // Any integer is accepted, and nothing here keeps the new message and the two
            // parameters consistent with each other.
            set
            {
                this.message = value;
            }
        }
        
        public IntPtr WParam
        {
            get
            {
                return this.wParam;
            }
            set
            {
                this.wParam = value;
            }
        }
        
        public IntPtr LParam
        {
            get
            {
                return this.lParam;
            }
            set
            {
                this.lParam = value;
            }
        }
    }
}
