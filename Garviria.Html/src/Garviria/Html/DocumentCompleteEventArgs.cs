/*
 * Event data for a finished document load, pairing the browser that loaded it with its URL; both
 * are read-only and stored as passed, with no null checks.
 */
using System;
namespace Garviria.Html
{
    public class DocumentCompleteEventArgs : EventArgs
    {
        
        private IWebBrowser webBrowser;
        
        private string url;
        
        public DocumentCompleteEventArgs(IWebBrowser webBrowser, string url)
        {
            this.webBrowser = webBrowser;
            this.url = url;
        }
        
        public IWebBrowser WebBrowser
        {
            get
            {
                return this.webBrowser;
            }
        }
        
        public string Url
        {
            get
            {
                return this.url;
            }
        }
    }
}
