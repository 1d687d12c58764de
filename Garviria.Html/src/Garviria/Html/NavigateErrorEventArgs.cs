/*
 * Event data for a failed navigation. The browser, URL, target frame and numeric status code are
 * read-only. The inherited Cancel flag starts from the constructor's cancel argument and is the
 * one value a handler can change.
 */
using System.Runtime.InteropServices;
using System.ComponentModel;
namespace Garviria.Html
{
    public class NavigateErrorEventArgs : CancelEventArgs
    {
        
        private IWebBrowser webBrowser;
        
        private string url;
        
        private string targetFrameName;
        
        /// <summary>
        /// Stored as given with no range check, so any integer, including zero or a negative value,
        /// reaches StatusCode.
        /// </summary>
        private int statusCode;
        
        public NavigateErrorEventArgs(IWebBrowser webBrowser, string url, string targetFrameName, int statusCode, [MarshalAs(UnmanagedType.U1)] bool cancel) : 
                base(cancel)
        {
            this.webBrowser = webBrowser;
            this.url = url;
            this.targetFrameName = targetFrameName;
            this.statusCode = statusCode;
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
        
        public string TargetFrameName
        {
            get
            {
                return this.targetFrameName;
            }
        }
        
        public int StatusCode
        {
            get
            {
                return this.statusCode;
            }
        }
    }
}
