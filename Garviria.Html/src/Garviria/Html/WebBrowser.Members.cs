using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using WebBrowserHost;

namespace Garviria.Html
{
	public partial class WebBrowser
	{
		/// <summary>
		/// Creates the browser object inside the control.
		/// </summary>
		public unsafe WebBrowser()
		{
			frames = new WebBrowserCollection();
			m_pCtrlSite = Module.CreateSite(this);
		}

		/// <summary>
		/// The browser object is a window of its own, so the site goes on Dispose and not on the
		/// finalizer's thread. The site is cleared first: taking the browser's window out moves the
		/// focus, and focus changes reach the site.
		/// </summary>
		protected override unsafe void Dispose(bool disposing)
		{
			if (disposing && m_pCtrlSite != null)
			{
				CControlSite* site = m_pCtrlSite;
				m_pCtrlSite = null;
				Module.DestroySite(site);
			}
			base.Dispose(disposing);
		}

		private unsafe HostedBrowser Browser
		{
			get { return HostedBrowser.FromPointer(Module.GetBrowser(m_pCtrlSite)); }
		}

		/// <summary>
		/// Navigates to the specified URL
		/// </summary>
		/// <param name="url"></param>
		/// <param name="flags">BrowserNavigateConstants options</param>
		/// <param name="targetFrameName">Frame name</param>
		/// <param name="postData">Data sent with a POST request</param>
		/// <param name="headers">Extra HTTP headers, one a line</param>
		public virtual void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData, string headers)
		{
			Browser.Navigate2(url, flags, targetFrameName, postData, headers);
		}

		public virtual void Refresh(RefreshConstants level)
		{
			Browser.Refresh2(level);
		}

		public virtual void GoBack()
		{
			Browser.GoBack();
		}

		public virtual void GoForward()
		{
			Browser.GoForward();
		}

		public virtual void GoHome()
		{
			Browser.GoHome();
		}

		public virtual void GoSearch()
		{
			Browser.GoSearch();
		}

		public virtual void Stop()
		{
			Browser.Stop();
		}

		/// <summary>
		/// The source of the current document; null before a document is loaded.
		/// </summary>
		public virtual string GetSource()
		{
			HostedDocument document = Browser.Document;
			return (document != null) ? document.Source : null;
		}

		public virtual object GetProperty(string property)
		{
			return Browser.GetProperty(property);
		}

		public virtual void SetProperty(string property, object value)
		{
			Browser.PutProperty(property, value);
		}

		/// <summary>
		/// Executes a command affecting the current document
		/// </summary>
		public virtual object Execute(Command cmd, ExecuteOption option, object arg)
		{
			return Browser.ExecWB(cmd, option, arg);
		}

		public virtual CommandStatus QueryCommandStatus(Command cmd)
		{
			return Browser.QueryStatusWB(cmd);
		}

		private void CommandExec(uint cmd, int option)
		{
			Execute((Command) cmd, (ExecuteOption) option, null);
		}

		private bool CommandQueryStatus(uint cmd)
		{
			return (QueryCommandStatus((Command) cmd) & CommandStatus.Enabled) != 0;
		}

		/// <summary>
		/// In Offline mode the browser doesn't go to the network for pages.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool Offline
		{
			get { return Browser.Offline; }
			set { Browser.Offline = value; }
		}

		[return: MarshalAs(UnmanagedType.I1)]
		public virtual unsafe bool _BeforeNavigate2(IDispatch* pIDispatch, ushort* pwzUrl, ushort* pwzTargetFrameName,
			byte[] postData, ushort* pwzHeaders, [MarshalAs(UnmanagedType.I1)] bool bCancel)
		{
			// Handlers can cancel the navigation; the final value is returned to the browser.
			BeforeNavigateEventArgs e = new BeforeNavigateEventArgs(
				GetWebBrowserForRawPointer(this, (IWebBrowser2*) pIDispatch),
				new string((char*) pwzUrl), new string((char*) pwzTargetFrameName), postData,
				new string((char*) pwzHeaders), bCancel);
			OnBeforeNavigate(e);
			return e.Cancel;
		}

		public virtual unsafe void _NavigateComplete2(IDispatch* pIDispatch, ushort* pwzUrl)
		{
			// The browser has its new document now, so its frames are those of the new document.
			IWebBrowser browser = GetWebBrowserForRawPointer(this, (IWebBrowser2*) pIDispatch);
			if (browser != null)
			{
				browser.Frames.Clear();
				foreach (HostedBrowser frame in HostedBrowser.FromPointer((IWebBrowser2*) pIDispatch).Frames)
				{
					browser.Frames.Add(new WebBrowserWrapper(frame.Pointer, browser));
				}
			}
			OnNavigateComplete(new NavigateCompleteEventArgs(browser, new string((char*) pwzUrl)));
		}

		public virtual unsafe void _DocumentComplete(IDispatch* pIDispatch, ushort* pwzUrl)
		{
			OnDocumentComplete(new DocumentCompleteEventArgs(
				GetWebBrowserForRawPointer(this, (IWebBrowser2*) pIDispatch), new string((char*) pwzUrl)));
		}

		[return: MarshalAs(UnmanagedType.I1)]
		public virtual unsafe bool _NavigateError(IDispatch* pIDispatch, ushort* pwzUrl, ushort* pwzTargetFrameName,
			int nStatusCode, [MarshalAs(UnmanagedType.I1)] bool bCancel)
		{
			// Cancel keeps the browser from showing its error page.
			NavigateErrorEventArgs e = new NavigateErrorEventArgs(
				GetWebBrowserForRawPointer(this, (IWebBrowser2*) pIDispatch),
				new string((char*) pwzUrl), new string((char*) pwzTargetFrameName), nStatusCode, bCancel);
			OnNavigateError(e);
			return e.Cancel;
		}

		/// <summary>
		/// The object the page reaches as window.external: the dispatch pointer kept by External.
		/// </summary>
		public virtual unsafe IDispatch* _GetExternal()
		{
			return idispObj;
		}
	}
}
