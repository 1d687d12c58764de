/*
 * Event data holding a URL that a handler can replace.
 */
using System;
namespace Garviria.Html
{
    public class TranslateUrlEventArgs : EventArgs
    {
        
        private string url;
        
        public TranslateUrlEventArgs(string url)
        {
            this.url = url;
        }
        
        public string Url
        {
            get
            {
                return this.url;
            }
            // Any string, including null or empty, is stored without checks.
            set
            {
                this.url = value;
            }
        }
    }
}
