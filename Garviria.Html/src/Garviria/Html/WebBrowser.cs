using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Drawing;
using System.IO;

namespace Garviria.Html
{
	/// <summary>
	/// Windows Forms control hosting the web browser.
	/// </summary>
	public partial class WebBrowser : Control, IWebBrowser, IBrowserEvents, IBrowserHost
	{
		/// <summary>
		/// These command ids are passed to CommandExec and CommandQueryStatus as they stand.
		/// </summary>
		private const uint CmdCut = 11;
		private const uint CmdCopy = 12;
		private const uint CmdPaste = 13;
		private const uint CmdUndo = 15;
		private const uint CmdRedo = 16;

		private static ModuleUsageTracker s_moduleHelper;

		private System.ComponentModel.Container components;
		private unsafe CControlSite* m_pCtrlSite;
		private object extobj;
		private unsafe IDispatch* idispObj;
		private HostFlags m_HostFlags;
		private unsafe ushort* m_HostCss;
		private string m_OptionKeyPath;
		private Stream m_Stream;
		private bool m_Focus;
		private WebBrowserCollection frames;

		static WebBrowser()
		{
			s_moduleHelper = new ModuleUsageTracker();
		}

		/// <summary>
		/// Release unmanaged code.
		/// </summary>
		public void __dtor()
		{
			// Finalization is suppressed before Dispose runs, so the finalizer never repeats this
			// cleanup.
			GC.SuppressFinalize(this);
			Dispose(false);
		}

		private void Release()
		{
		}

		/// <summary>
		/// Navigates to the specified URL. Overloads.
		/// </summary>
		/// <param name="url"></param>
		/// <param name="flags">BrowserNavigateConstants options</param>
		/// <param name="targetFrameName">Frame name</param>
		/// <param name="postData">Object/array of data</param>
		public virtual void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData)
		{
			Navigate(url, flags, targetFrameName, postData, null);
		}

		/// <summary>
		/// Navigates to the specified URL
		/// </summary>
		/// <param name="url"></param>
		/// <param name="flags">BrowserNavigateConstants options</param>
		/// <param name="targetFrameName">Frame name</param>
		public virtual void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName)
		{
			Navigate(url, flags, targetFrameName, null);
		}

		/// <summary>
		/// Navigates to the specified URL. Overloads
		/// </summary>
		/// <param name="url"></param>
		/// <param name="flags">BrowserNavigateConstants options</param>
		public virtual void Navigate(string url, BrowserNavigateConstants flags)
		{
			Navigate(url, flags, null);
		}

		/// <summary>
		/// Navigate to the URL
		/// </summary>
		/// <param name="url"></param>
		public virtual void Navigate(string url)
		{
			Navigate(url, BrowserNavigateConstants.None);
		}

		/// <summary>
		/// Reloads the current document
		/// </summary>
		public override void Refresh()
		{
			Refresh(RefreshConstants.Normal);
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public new virtual IWebBrowser Parent
		{
			get
			{
				// Always null, so a top-level browser has no parent browser.
				return null;
			}
		}

		public new virtual int Left
		{
			get
			{
				return base.Left;
			}
		}

		public new virtual int Top
		{
			get
			{
				return base.Top;
			}
		}

		public new virtual int Width
		{
			get
			{
				return base.Width;
			}
		}

		public new virtual int Height
		{
			get
			{
				return base.Height;
			}
		}

		/// <summary>
		/// Processes Windows messages
		/// </summary>
		/// <param name="m">Windows message</param>
		protected override void WndProc(ref Message m)
		{
			// When a child window of this control is destroyed, its WM_PARENTNOTIFY has the low
			// word of wParam set to 2. That notice is the only place Closed is raised.
			if (m.Msg == 528) // WM_PARENTNOTIFY
			{
				IntPtr wparam = m.WParam;
				// ToInt32 reads the whole wParam. The child's id sits in the high word, so the
				// test matches only when that id is zero.
				if (wparam.ToInt32() == 2) // WM_DESTROY
				{
					OnClosed(new EventArgs());
				}
			}

			// WM_MOUSEWHEEL is not passed on
			if (m.Msg != 522)
			{
				base.WndProc(ref m);
			}
		}

		/// <summary>
		/// Executes a command with the given option and no inputs affecting the current document
		/// </summary>
		/// <param name="cmd">Command</param>
		public virtual object Execute(Garviria.Html.Command cmd, ExecuteOption option)
		{
			return Execute(cmd, option, null);
		}

		/// <summary>
		/// Executes a command with no options and no inputs affecting the current document
		/// </summary>
		/// <param name="cmd">Command</param>
		public virtual object Execute(Garviria.Html.Command cmd)
		{
			return Execute(cmd, ExecuteOption.DoDefault, null);
		}

		/// <summary>
		/// The WebBrowser handle.
		/// </summary>

		public virtual IntPtr WebBrowserHandle
		{
			get
			{
				IntPtr web_browser = new IntPtr();
				// Module.GetBrowser is given the site pointer without a null check, so this getter must
				// only be read while m_pCtrlSite is valid.
				unsafe { web_browser = new IntPtr(Module.GetBrowser(m_pCtrlSite)); }
				return web_browser;
			}
		}

		public virtual WebBrowserCollection Frames
		{
			get
			{
				return frames;
			}
		}


		public void Cut()
		{ CommandExec(CmdCut, 0); }

		public void Copy()
		{ CommandExec(CmdCopy, 0); }

		public void Paste()
		{ CommandExec(CmdPaste, 0); }

		public void Undo()
		{ CommandExec(CmdUndo, 0); }

		public void Redo()
		{ CommandExec(CmdRedo, 0); }
		

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool CanCut
		{
			get
			{
				return CommandQueryStatus(CmdCut);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool CanCopy
		{
			get
			{
				return CommandQueryStatus(CmdCopy);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool CanPaste
		{
			get
			{
				return CommandQueryStatus(CmdPaste);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool CanUndo
		{
			get
			{
				return CommandQueryStatus(CmdUndo);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public bool CanRedo
		{
			get
			{
				return CommandQueryStatus(CmdRedo);
			}
		}

		/// <summary>
		/// Object to allow the HTML page to communicate with back .NET.
		/// </summary>
		/// <remarks>
		/// <para>https://msdn.microsoft.com/en-us/library/aa753260%28v=vs.85%29.aspx</para>
		/// </remarks>

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public object External
		{
			get
			{ return extobj; }
			set
			{
				extobj = value;

				if (extobj != null)
				{
					// The pointer from GetIDispatchForObject is kept in idispObj, so the browser's
					// window.external calls can reach the managed object. Setting External to null
					// clears the pointer but doesn't release the one taken before, and neither
					// does setting a new object.
					IntPtr ptr = Marshal.GetIDispatchForObject(extobj);
					unsafe { idispObj = (IDispatch*) ptr.ToPointer(); }
				}
				else
				{
					unsafe { idispObj = null; }
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public HostFlags HostFlags
		{
			get
			{ return m_HostFlags; }
			set
			{ m_HostFlags = value; }
		}
		

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public unsafe string HostCss
		{
			get
			{
				// The CSS is read as a null-terminated UTF-16 string.
				return ((m_HostCss != null) ? new string((char*) m_HostCss) : null);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public string OptionKeyPath
		{
			get
			{ return m_OptionKeyPath; }
			set
			{ m_OptionKeyPath = value; }
		}

		public unsafe DownloadControl DownloadControl
		{
			get
			{ return (DownloadControl) m_pCtrlSite->dwDownloadOptions; }
		}

		public unsafe bool UserMode
		{
			get
			{ return (0 != m_pCtrlSite->userMode); }
		}


		//////
		// Control implementation
		//

		/// <summary>
		/// Evalutates a key
		/// </summary>
		/// <param name="keyData"></param>
		/// <returns></returns>
		[return: MarshalAs(UnmanagedType.I1)]
		protected override bool IsInputKey(Keys keyData)
		{
			// Tab, Enter, paging, arrow and Delete keys, with or without Shift, are kept as input
			// for the control. This way the page gets them instead of the form using them for
			// focus moves or default buttons.
			switch(keyData)
			{
				case Keys.Tab: // any tab stoppable control on this form
				case Keys.Enter:
				case Keys.PageUp:
				case Keys.PageDown:
				case Keys.Left:
				case Keys.Up:
				case Keys.Right:
				case Keys.Down:
				case Keys.Delete:
				case Keys.Shift | Keys.Tab:
				case Keys.Shift | Keys.Enter:
				case Keys.Shift | Keys.Left:
				case Keys.Shift | Keys.Up:
				case Keys.Shift | Keys.Right:
				case Keys.Shift | Keys.Down:
					return true;

				default:
					return base.IsInputKey(keyData);
			}
		}

		//	bool
		// IsInputChar
		//
		// Given a character code, determine if we should
		// pre process it before passing it on to the web browser
		//


		[return: MarshalAs(UnmanagedType.I1)]
		protected virtual bool IsInputChar(ushort charCode)
		{
			// Every character code is treated as input for the browser.
			return true;
		}

		protected override unsafe void OnEnter(EventArgs e)
		{
			base.OnEnter(e);
			m_Focus = true;
			// The site is told about the focus change only after base.OnEnter has raised Enter.
			// OnLeave reverses the order, so the site is told before Leave is raised.
			Module.ActivateUI(m_pCtrlSite);
		}

		protected override unsafe void OnLeave(EventArgs e)
		{
			Module.DeactivateUI(m_pCtrlSite);
			m_Focus = false;
			base.OnLeave(e);
		}



		//////
		// Events
		//
		// The designer will automatically add and remove these events to
		// code added to the control at design time. Event handlers are connected
		// to these events the same as in the usual case.
		//
		// read about using these on MSDN here: http://support.microsoft.com/?kbid=814188
		//




		public event BeforeNavigateEventHandler BeforeNavigate;


		//	void
		// OnBeforeNavigate
		//
		// Fires the BeforeNavigate event to any listeners.
		//


		protected void OnBeforeNavigate(BeforeNavigateEventArgs e)
		{
			// Before each navigation, global offline mode is turned back off unless this control
			// is itself in Offline mode. Otherwise pages would load from the cache only.
			if (!Offline && InternetSession.GetGlobalOffline())
			{// XP SP2, make sure we're online
				InternetSession.SetGlobalOffline(false);
			}

			raise_BeforeNavigate(this, e);
		}

		protected void raise_BeforeNavigate(object sender, BeforeNavigateEventArgs e)
		{
			BeforeNavigateEventHandler handler = BeforeNavigate;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event CommandStateChangedEventHandler CommandStateChanged;


		protected void OnCommandStateChanged(CommandStateChangedEventArgs e)
		{
			raise_CommandStateChanged(this, e);
		}

		protected void raise_CommandStateChanged(object sender, CommandStateChangedEventArgs e)
		{
			CommandStateChangedEventHandler handler = CommandStateChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event DocumentCompleteEventHandler DocumentComplete;

		//	void
		// OnDocumentComplete
		//
		// Fires the DocumentComplete event to any listeners.
		//

		protected void OnDocumentComplete(DocumentCompleteEventArgs e)
		{
			raise_DocumentComplete(this, e);
		}

		protected void raise_DocumentComplete(object sender, DocumentCompleteEventArgs e)
		{
			DocumentCompleteEventHandler handler = DocumentComplete;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event EventHandler DownloadBegin;


		protected void OnDownloadBegin(EventArgs e)
		{
			raise_DownloadBegin(this, e);
		}

		protected void raise_DownloadBegin(object sender, EventArgs e)
		{
			EventHandler handler = DownloadBegin;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event EventHandler DownloadComplete;


		protected void OnDownloadComplete(EventArgs e)
		{
			raise_DownloadComplete(this, e);
		}

		protected void raise_DownloadComplete(object sender, EventArgs e)
		{
			EventHandler handler = DownloadComplete;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event CancelEventHandler FileDownload;


		protected void OnFileDownload(CancelEventArgs e)
		{
			raise_FileDownload(this, e);
		}

		protected void raise_FileDownload(object sender, CancelEventArgs e)
		{
			CancelEventHandler handler = FileDownload;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event NavigateCompleteEventHandler NavigateComplete;

		//	void
		// OnNavigateComplete
		//
		// Fires the NavigateComplete event to any listeners.
		//


		protected void OnNavigateComplete(NavigateCompleteEventArgs e)
		{
			raise_NavigateComplete(this, e);
		}

		protected void raise_NavigateComplete(object sender, NavigateCompleteEventArgs e)
		{
			NavigateCompleteEventHandler handler = NavigateComplete;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event NavigateErrorEventHandler NavigateError;

		//	void
		// OnNavigateError
		//
		// Fires the NavigateError event to any listeners.
		//

		protected void OnNavigateError(NavigateErrorEventArgs e)
		{
			raise_NavigateError(this, e);
		}

		protected void raise_NavigateError(object sender, NavigateErrorEventArgs e)
		{
			NavigateErrorEventHandler handler = NavigateError;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event NewWindowEventHandler NewWindow;


		protected void OnNewWindow(NewWindowEventArgs e)
		{
			raise_NewWindow(this, e);
		}

		protected void raise_NewWindow(object sender, NewWindowEventArgs e)
		{
			NewWindowEventHandler handler = NewWindow;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event PrivacyImpactedStateChangedEventHandler PrivacyImpactedStateChanged;


		protected void OnPrivacyImpactedStateChanged(PrivacyImpactedStateChangedEventArgs e)
		{
			raise_PrivacyImpactedStateChanged(this, e);
		}

		protected void raise_PrivacyImpactedStateChanged(object sender, PrivacyImpactedStateChangedEventArgs e)
		{
			PrivacyImpactedStateChangedEventHandler handler = PrivacyImpactedStateChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event ProgressChangedEventHandler ProgressChanged;


		protected void OnProgressChanged(ProgressChangedEventArgs e)
		{
			raise_ProgressChanged(this, e);
		}

		protected void raise_ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			ProgressChangedEventHandler handler = ProgressChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event PropertyChangedEventHandler PropertyChanged;


		protected void OnPropertyChanged(PropertyChangedEventArgs e)
		{
			raise_PropertyChanged(this, e);
		}

		protected void raise_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			PropertyChangedEventHandler handler = PropertyChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event SetSecureLockIconEventHandler SetSecureLockIcon;


		protected void OnSetSecureLockIcon(SetSecureLockIconEventArgs e)
		{
			raise_SetSecureLockIcon(this, e);
		}

		protected void raise_SetSecureLockIcon(object sender, SetSecureLockIconEventArgs e)
		{
			SetSecureLockIconEventHandler handler = SetSecureLockIcon;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event StatusTextChangedEventHandler StatusTextChanged;


		protected void OnStatusTextChanged(StatusTextChangedEventArgs e)
		{
			raise_StatusTextChanged(this, e);
		}

		protected void raise_StatusTextChanged(object sender, StatusTextChangedEventArgs e)
		{
			StatusTextChangedEventHandler handler = StatusTextChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event TitleChangedEventHandler TitleChanged;


		protected void OnTitleChanged(TitleChangedEventArgs e)
		{
			raise_TitleChanged(this, e);
		}

		protected void raise_TitleChanged(object sender, TitleChangedEventArgs e)
		{
			TitleChangedEventHandler handler = TitleChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event PositionEventHandler HeightChanged;


		protected void OnHeightChanged(PositionEventArgs e)
		{
			raise_HeightChanged(this, e);
		}

		protected void raise_HeightChanged(object sender, PositionEventArgs e)
		{
			PositionEventHandler handler = HeightChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event PositionEventHandler LeftChanged;


		protected void OnLeftChanged(PositionEventArgs e)
		{
			raise_LeftChanged(this, e);
		}

		protected void raise_LeftChanged(object sender, PositionEventArgs e)
		{
			PositionEventHandler handler = LeftChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event PositionEventHandler TopChanged;


		protected void OnTopChanged(PositionEventArgs e)
		{
			raise_TopChanged(this, e);
		}

		protected void raise_TopChanged(object sender, PositionEventArgs e)
		{
			PositionEventHandler handler = TopChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event PositionEventHandler WidthChanged;


		protected void OnWidthChanged(PositionEventArgs e)
		{
			raise_WidthChanged(this, e);
		}

		protected void raise_WidthChanged(object sender, PositionEventArgs e)
		{
			PositionEventHandler handler = WidthChanged;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event ShowContextMenuEventHandler ShowContextMenu;


		protected void OnShowContextMenu(ShowContextMenuEventArgs e)
		{
			raise_ShowContextMenu(this, e);
		}

		protected void raise_ShowContextMenu(object sender, ShowContextMenuEventArgs e)
		{
			ShowContextMenuEventHandler handler = ShowContextMenu;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event EventHandler UpdateUI;


		//	void
		// OnUpdateUI
		//
		// Fires the UpdateUI event to any listeners.
		//


		protected void OnUpdateUI(EventArgs e)
		{
			raise_UpdateUI(this, e);
		}

		protected void raise_UpdateUI(object sender, EventArgs e)
		{
			EventHandler handler = UpdateUI;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event EnableModelessEventHandler EnableModeless;


		//	void
		// OnEnableModeless
		//
		// Fires the EnableModeless event to any listeners.
		//


		protected void OnEnableModeless(EnableModelessEventArgs e)
		{
			raise_EnableModeless(this, e);
		}

		protected void raise_EnableModeless(object sender, EnableModelessEventArgs e)
		{
			EnableModelessEventHandler handler = EnableModeless;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event TranslateAcceleratorEventHandler TranslateAcceleratorW;


		//	void
		// OnTranslateAccelerator
		//
		// Fires the TranslateAccelerator event to any listeners.
		//


		protected void OnTranslateAccelerator(TranslateAcceleratorEventArgs e)
		{
			raise_TranslateAcceleratorW(this, e);
		}

		protected void raise_TranslateAcceleratorW(object sender, TranslateAcceleratorEventArgs e)
		{
			TranslateAcceleratorEventHandler handler = TranslateAcceleratorW;
			if (handler != null)
			{
				handler(sender, e);
			}
		}



		public event TranslateUrlEventHandler TranslateUrl;


		//	void
		// OnTranslateUrl
		//
		// Fires the TranslateUrl event to any listeners.
		//


		protected void OnTranslateUrl(TranslateUrlEventArgs e)
		{
			raise_TranslateUrl(this, e);
		}

		protected void raise_TranslateUrl(object sender, TranslateUrlEventArgs e)
		{
			TranslateUrlEventHandler handler = TranslateUrl;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		///////////////////////////
		///////////////////////////

		public event EventHandler Closed;

		//	void
		// OnClosed
		//
		// Fires the Closed event to any listeners.
		//


		protected void OnClosed(EventArgs e)
		{
			raise_Closed(this, e);
		}

		protected void raise_Closed(object sender, EventArgs e)
		{
			EventHandler handler = Closed;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		public event CancelEventHandler Closing;

		//	void
		// OnClosing
		//
		// Fires the Closing event to any listeners.
		//


		protected void OnClosing(CancelEventArgs e)
		{
			raise_Closing(this, e);
		}

		protected void raise_Closing(object sender, CancelEventArgs e)
		{
			CancelEventHandler handler = Closing;
			if (handler != null)
			{
				handler(sender, e);
			}
		}


		//	IWebBrowser
		// GetWebBrowserForRawPointer
		//
		// Given a raw browser pointer, drill down into the browser
		// and its frames to find the matching Garviria.Html.IWebBrowser,
		// using a depth-first algorithm.
		//

		private unsafe IWebBrowser GetWebBrowserForRawPointer(
			IWebBrowser browser, IWebBrowser2 *lookFor)
		{
			// Depth-first search: this browser is checked first, then each frame's subtree in
			// index order. The first match wins, and null means no frame at any depth holds the
			// pointer.
			IWebBrowser found = null;
			int numFrames;
			
			// Handles are compared as raw addresses. A match needs WebBrowserHandle to return the
			// very interface pointer being looked for.
			if ((IntPtr) lookFor == browser.WebBrowserHandle)
			{
				return browser;
			}

			for (
				numFrames = 0;
				numFrames < browser.Frames.Count;
				++numFrames)
			{
				found = GetWebBrowserForRawPointer (
					browser.Frames[numFrames], lookFor);

				if (found != null)
				{
					return found;
				}
			}

			return null;
		}


		////////////////////////////////////////////////////////////
		///
		/// CControlSite events & progress reports
		///
		////////////////////////////////////////////////////////////
		///

		public virtual void _CommandStateChanged(int nCommand, [MarshalAs(UnmanagedType.I1)] bool bEnable)
		{
			// The native command number is cast straight to the enum, so values it doesn't define
			// pass through unchecked.
			OnCommandStateChanged(new CommandStateChangedEventArgs((CommandStateChangedConstants) nCommand, bEnable));
		}

		public virtual void _DownloadBegin()
		{
			OnDownloadBegin(new EventArgs());
		}

		public virtual void _DownloadComplete()
		{
			OnDownloadComplete(new EventArgs());
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I1)]
		public virtual bool _FileDownload([MarshalAs(UnmanagedType.I1)] bool cancel)
		{
			// The browser's incoming cancel flag is the starting value. Every FileDownload handler
			// sees and can change the same CancelEventArgs, and the final value is returned.
			CancelEventArgs e = new CancelEventArgs(cancel);
			OnFileDownload(e);
			return e.Cancel;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.I1)]
		public virtual unsafe bool _NewWindow3(IDispatch ** ppIDispatch, [MarshalAs(UnmanagedType.I1)] bool bCancel,
			uint dwFlags, ushort* pwzUrlContext, ushort* pwzUrl)
		{
			// The browser passes the new window's dispatch pointer in and reads it back out.
			// Handlers can swap e.IDispatch to pick which browser object gets the new window, and
			// whatever they leave there is written back through ppIDispatch.
			IntPtr idispatch = new IntPtr(*ppIDispatch);

			NewWindowEventArgs e = new NewWindowEventArgs(idispatch, bCancel);

			OnNewWindow(e);

			// If a handler sets e.IDispatch to IntPtr.Zero, the browser gets a null pointer back.
			IntPtr edispatch = e.IDispatch;
			*ppIDispatch = (IDispatch*) edispatch.ToPointer();

			// Returning true cancels the new window. The incoming bCancel is only the starting
			// value that handlers can change.
			return (e.Cancel);
		}

		public virtual void _PrivacyImpactedStateChange([MarshalAs(UnmanagedType.I1)] bool bPrivacyImpacted)
		{
			OnPrivacyImpactedStateChanged(new PrivacyImpactedStateChangedEventArgs(bPrivacyImpacted));
		}

		public virtual void _ProgressChange(int nProgress, int nProgressMax)
		{
			OnProgressChanged(new ProgressChangedEventArgs(nProgress, nProgressMax));
		}


		public virtual unsafe void _PropertyChange(ushort* property)
		{
			// The native string is read up to its terminating null. A null pointer here gives an
			// empty string, not null.
			OnPropertyChanged(new PropertyChangedEventArgs(new string((char*) property)));
		}

		public virtual void _SetSecureLockIcon(int nSecureLockIcon)
		{
			OnSetSecureLockIcon(new SetSecureLockIconEventArgs((SecureLockIcon) nSecureLockIcon));
		}

		public virtual unsafe void _StatusTextChange(ushort* pwzText)
		{
			OnStatusTextChanged(new StatusTextChangedEventArgs(new string((char*) pwzText)));
		}

		public virtual unsafe void _TitleChange(ushort* pwzText)
		{
			OnTitleChanged(new TitleChangedEventArgs(new string ((char*) pwzText)));
		}

		[return: MarshalAs(UnmanagedType.I1)]
		public virtual bool _WindowClosing([MarshalAs(UnmanagedType.I1)] bool bIsChildWindow, [MarshalAs(UnmanagedType.I1)] bool bCancel)
		{
			// bIsChildWindow is not passed on to the handlers. Any Closing handler can veto the
			// close by setting Cancel.
			CancelEventArgs e = new CancelEventArgs(bCancel);
			OnClosing(e);
			return e.Cancel;
		}

		public virtual void _WindowSetHeight(int nHeight)
		{
			OnHeightChanged(new PositionEventArgs(nHeight));
		}

		public virtual void _WindowSetLeft(int nLeft)
		{
			OnLeftChanged(new PositionEventArgs(nLeft));
		}

		public virtual void _WindowSetTop(int nTop)
		{
			OnTopChanged(new PositionEventArgs(nTop));
		}

		public virtual void _WindowSetWidth(int nWidth)
		{
			OnWidthChanged(new PositionEventArgs(nWidth));
		}

		//	bool
		// _ShowContextMenu
		//
		// Callback to indicate that the UI has a context menu
		// that we have the option of handling or not.
		// Return true if you handled the event, false
		// if you're just listening.
		//
		// Parameters:
		// @dwID Context menu type identifier.
		// @ppt The location at which the menu was requested. This location is
		// specified in screen coordinates.
		// @pcmdtReserved Pointer to IUnknown interface.
		//
		// @pdispReserved Pointer to IDispatch interface representing the script object model of the element
		//	for which to show the context menu. This parameter can point to one of the following objects:
		//
		//		IHTMLElement
		//		IHTMLSelectionObject
		//		IHTMLTxtRange
		//		IHTMLControlRange
		//		IHTMLImgElement.
		//
		// If an ActiveX control is hosting the shell view, this parameter is NULL.


		[return: MarshalAs(UnmanagedType.I1)]
		public virtual unsafe bool _ShowContextMenu(
			uint dwID, tagPOINT* ppt, IUnknown* pcmdtReserved, IDispatch* pdispReserved)
		{
			// Wrap the dispatch pointer
			IntPtr wrapper = new IntPtr(pdispReserved);

			// ppt is in screen coordinates. It must be turned into client coordinates before
			// ContextMenu.Show, which takes a point relative to this control.
			Point p = new Point(ppt->x, ppt->y);
			ShowContextMenuEventArgs e = new ShowContextMenuEventArgs(
				(ContextMenuContext) (int) dwID,
				p,
				(wrapper != IntPtr.Zero) ? Marshal.GetObjectForIUnknown(wrapper) : null,
				false);

			OnShowContextMenu(e);

			// if the event wasn't handled by the client application,
			// and we happen to have a .Net context menu
			if (!e.Handled && (ContextMenu != null))
			{
				p = new Point(ppt->x, ppt->y);
				Point c = PointToClient(p);
				this.ContextMenu.Show(this, c);
			}

			// A true result tells the browser its own context menu must not be shown.
			return (e.Handled ? true : false);
		}


		//	void
		// _GetHostInfo
		//
		// Provides the UI with our host information - the
		// host flags and the host CSS.
		//


		public virtual unsafe void _GetHostInfo(_DOCHOSTUIINFO* pInfo)
		{
			// The host flags are sent with bit 18 always set, so callers can't clear it through
			// HostFlags. The CSS pointer is handed over as is, with no copy, and stays null unless
			// m_HostCss has been set.
			pInfo->dwFlags = (uint) ((int) HostFlags | (1 << 18)); // 0x00040000
			pInfo->pchHostCss = m_HostCss;
		}

		/// <summary>
		/// Replaces the toolbars and menus with our custom UI.
		/// </summary>
		/// <para>Parameters:</para>
		/// <param name="dwID">Button or menu identifier.</param>
		/// <param name="pActiveObject">
		/// Pointer to IOleInPlaceActiveObject interface of the active (selected) object.
		/// This parameter can be NULL if no object is active.
		/// </param>
		/// <param name="pCommandTarget">
		/// Pointer to IOleCommandTarget interface of the object given by pActiveObject.
		/// This parameter can be NULL if pActiveObject is NULL.
		/// </param>
		/// <param name="pFrame">Pointer to IOleInPlaceFrame interface of the frame.</param>
		/// <param name="pDoc">Pointer to IOleInPlaceUIWindow interface of the document.</param>
		/// <returns>Return true to hide the default host UI, or false to show it.</returns>

		[return: MarshalAs(UnmanagedType.I1)]
		public virtual unsafe bool _ShowUI(uint dwID, IOleInPlaceActiveObject* pActiveObject,
			IOleCommandTarget* pCommandTarget, IOleInPlaceFrame* pFrame, IOleInPlaceUIWindow* pDoc)
		{
			// Returning false keeps the browser's own default UI.
			return false;
		}

		//	void
		// HideUI
		//
		// Called when the host's UI elements should be hidden, since
		// the browser object is about to display its own UI
		// elements. Nothing is done here.
		//

		public virtual void _HideUI()
		{
		}



		//	void
		// UpdateUI
		//
		// Fires the UpdateUI event when the browser asks the host
		// to update its UI.
		//

		public virtual void _UpdateUI()
		{
			OnUpdateUI(new EventArgs());
		}


		public virtual void _EnableModeless(int fEnable)
		{
			// Any non-zero value means enabled.
			OnEnableModeless(new EnableModelessEventArgs(fEnable != 0));
		}

		public virtual void _OnDocWindowActivate(int fActivate)
		{
		}

		public virtual void _OnFrameWindowActivate(int fActivate)
		{
		}

		public virtual unsafe void _ResizeBorder(tagRECT* prcBorder,
			IOleInPlaceUIWindow* pUIWindow, int fRameWindow)
		{
		}

		[return: MarshalAs(UnmanagedType.I1)]
		public virtual unsafe bool _TranslateAccelerator(tagMSG* lpMsg, _GUID* pguidCmdGroup, uint nCmdID)
		{
			// Returning false lets the browser handle every accelerator itself.
			// TranslateAcceleratorW is never raised from here.
			return false;
		}

		public virtual string _GetOptionKeyPath()
		{
			return m_OptionKeyPath;
		}

		public virtual unsafe IDropTarget* _GetDropTarget(IDropTarget *pDropTarget)
		{
			// Returning null makes the browser keep its own drop target.
			return null;
		}

		public virtual unsafe string _TranslateUrl(ushort* pchURLIn)
		{
            // The handler may replace e.Url, and its value is returned as the translated URL. If
            // the handlers leave it alone, the incoming URL comes back unchanged.
            TranslateUrlEventArgs e = new TranslateUrlEventArgs(new string((char*) pchURLIn));
            OnTranslateUrl(e);
            return e.Url;
		}

		public virtual unsafe IDataObject* _FilterDataObject(IDataObject *pDO)
		{
            // we don't do anything with this
			return null;
		}
	}
}
