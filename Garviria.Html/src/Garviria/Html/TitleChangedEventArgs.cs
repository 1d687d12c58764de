/*
 * Event data carrying the new title text as a read-only string, kept as passed.
 */
using System;
namespace Garviria.Html
{
    public class TitleChangedEventArgs : EventArgs
    {
        
        private string text;
        
        public TitleChangedEventArgs(string text)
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
