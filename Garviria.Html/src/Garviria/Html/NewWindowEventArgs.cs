/*
 * Event data for a new window request, holding the IDispatch pointer and the inherited Cancel
 * flag.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
namespace Garviria.Html
{
    public class NewWindowEventArgs : CancelEventArgs
    {
        
        private IntPtr dispatch;
        
        public NewWindowEventArgs(IntPtr pIDispatch, [MarshalAs(UnmanagedType.U1)] bool cancel) : 
                base(cancel)
        {
            this.dispatch = pIDispatch;
        }
        
        /// <summary>
        /// A handler can replace the pointer; nothing here checks it, so IntPtr.Zero is accepted.
        /// </summary>
        public IntPtr IDispatch
        {
            get
            {
                return this.dispatch;
            }
            set
            {
                this.dispatch = value;
            }
        }
    }
}
