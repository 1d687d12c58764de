/*
 * Event data carrying the new status text as a read-only string, kept as passed.
 */
using System;
namespace Garviria.Html
{
    public class StatusTextChangedEventArgs : EventArgs
    {
        
        private string text;
        
        public StatusTextChangedEventArgs(string text)
        {
            this.text = text;
        }
        
        public string Text
        {
            get
            {
                return this.text;
            }
        }
    }
}
