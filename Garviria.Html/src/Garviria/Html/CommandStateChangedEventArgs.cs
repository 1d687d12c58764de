/*
 * Event data reporting that a command's enabled state changed, holding the command and its new
 * state, both read-only after construction.
 */
using System;
using System.Runtime.InteropServices;
namespace Garviria.Html
{
    public class CommandStateChangedEventArgs : EventArgs
    {
        
        private CommandStateChangedConstants command;
        
        private bool enable;
        
        public CommandStateChangedEventArgs(CommandStateChangedConstants command, [MarshalAs(UnmanagedType.U1)] bool enable)
        {
            this.command = command;
            this.enable = enable;
        }
        
        public CommandStateChangedConstants Command
        {
            get
            {
                return this.command;
            }
        }
        
        public bool Enable
        {
            // Marshalled as a one-byte boolean, the same form the constructor's enable parameter
            // takes.
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.enable;
            }
        }
    }
}
