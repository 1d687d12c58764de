using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Garviria.Html;
using WebBrowserHost;

/// <summary>
/// The site that holds the browser object inside the control. Only the fields the managed files
/// read are kept.
/// </summary>
internal unsafe struct CControlSite
{
	public IWebBrowser2* browser;
	public uint dwDownloadOptions;
	public byte uiActive;
	public byte userMode;
}

/// <summary>
/// The site functions that the control's managed files call.
/// </summary>
internal static partial class Module
{
	/// <summary>
	/// Start of the module's shared state: the browser object is created per site, so there is
	/// nothing shared to start.
	/// </summary>
	public static void InitializeModule()
	{
	}

	public static void TerminateModule()
	{
	}

	public static unsafe IWebBrowser2* GetBrowser(CControlSite* site)
	{
		return site->browser;
	}

	/// <summary>
	/// The control lost the focus: the browser's UI is no longer active. A control whose site is
	/// gone (while it is disposed) has nothing to tell.
	/// </summary>
	public static unsafe void DeactivateUI(CControlSite* site)
	{
		if (site != null)
		{
			site->uiActive = 0;
		}
	}

	/// <summary>
	/// The control got the focus: the browser's UI becomes active and its window takes the focus.
	/// </summary>
	public static unsafe void ActivateUI(CControlSite* site)
	{
		if (site != null)
		{
			site->uiActive = 1;
			HostedBrowser.FromPointer(site->browser).Focus();
		}
	}

	/// <summary>
	/// Creates the browser object in the control's window and the site that holds it. The control
	/// receives the browser's events and host calls.
	/// </summary>
	public static unsafe CControlSite* CreateSite(Garviria.Html.WebBrowser control)
	{
		HostedBrowser browser = new HostedBrowser(control, null);
		browser.Dock = DockStyle.Fill;
		control.Controls.Add(browser);
		// Mono's text box takes back its one-line height when its window is made: the control lays
		// it out again once it is shown.
		browser.VisibleChanged += delegate { control.PerformLayout(); };

		CControlSite* site = (CControlSite*) Marshal.AllocHGlobal(sizeof(CControlSite)).ToPointer();
		site->browser = browser.Pointer;
		site->dwDownloadOptions = 0;
		site->uiActive = 0;
		site->userMode = 1;
		return site;
	}

	public static unsafe void DestroySite(CControlSite* site)
	{
		HostedBrowser.FromPointer(site->browser).Dispose();
		Marshal.FreeHGlobal(new IntPtr(site));
	}
}

internal partial class ModuleUsageTracker
{
	/// <summary>
	/// The tracker's finalizer, run by Close: gives back the use taken when it was made.
	/// </summary>
	void Finalize()
	{
		Release();
	}
}

internal partial class ModuleReference
{
	void Finalize()
	{
		Release();
	}
}
