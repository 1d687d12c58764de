/*
 * Event data for a navigation about to start. The browser, URL, target frame, POST body and
 * headers are fixed at construction. A handler can change only the inherited Cancel flag, which
 * starts from the constructor's cancel argument.
 */
using System.Runtime.InteropServices;
using System.ComponentModel;
namespace Garviria.Html
{
    public class BeforeNavigateEventArgs : CancelEventArgs
    {
        
        private IWebBrowser webBrowser;
        
        private string url;
        
        private string targetFrameName;
        
        /// <summary>
        /// Holds the same array reference the caller passed, so PostData returns that array and a
        /// change made through it is seen by every holder; null stays null.
        /// </summary>
        private byte[] postData;
        
        private string headers;
        
        /// <summary>
        /// The cancel argument is marshalled as a one-byte boolean and only seeds Cancel; no
        /// argument is checked.
        /// </summary>
        public BeforeNavigateEventArgs(IWebBrowser webBrowser, string url, string targetFrameName, byte[] postData, string headers, [MarshalAs(UnmanagedType.U1)] bool cancel) : 
                base(cancel)
        {
            this.webBrowser = webBrowser;
            this.url = url;
            this.targetFrameName = targetFrameName;
            this.postData = postData;
            this.headers = headers;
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
        
        public byte[] PostData
        {
            get
            {
                return this.postData;
            }
        }
        
        public string Headers
        {
            get
            {
                return this.headers;
            }
        }
    }
}
