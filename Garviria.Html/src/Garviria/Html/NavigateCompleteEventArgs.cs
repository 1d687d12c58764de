/*
 * Event data for a completed navigation, pairing the browser with the URL it reached; both values
 * are read-only and stored without checks.
 */
using System;
namespace Garviria.Html
{
    public class NavigateCompleteEventArgs : EventArgs
    {
        
        private IWebBrowser webBrowser;
        
        private string url;
        
        public NavigateCompleteEventArgs(IWebBrowser webBrowser, string url)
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
