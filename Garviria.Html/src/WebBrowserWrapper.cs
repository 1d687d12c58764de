/*
 * Wraps a native IWebBrowser2 pointer as the library's IWebBrowser, keeping the parent it was
 * created under and a collection of child frames. The Navigate, Refresh and Execute overloads fill
 * in defaults and hand off to fuller overloads, with navigation ending in Browser.Navigate2.
 * GetSource reads the hosted document's source, and WebBrowserHandle exposes the raw pointer.
 */
using System;
using Garviria.Html;

partial class WebBrowserWrapper : IWebBrowser
{
    /// <summary>
    /// Stored as given and returned unchanged by WebBrowserHandle.
    /// </summary>
    unsafe IWebBrowser2* browser;

    IWebBrowser parent;

    /// <summary>
    /// Starts empty; the constructor does not fill it.
    /// </summary>
    WebBrowserCollection frames;

    public unsafe WebBrowserWrapper(IWebBrowser2* browser, IWebBrowser parent)
    {
        this.browser = browser;
        this.parent = parent;
        this.frames = new WebBrowserCollection();
    }

    public virtual void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData, string headers)
    {
        Browser.Navigate2(url, flags, targetFrameName, postData, headers);
    }

    /// <summary>
    /// Each shorter overload passes null for the trailing argument it lacks, so Navigate(url,
    /// flags, frame) reaches Navigate2 with null postData and null headers.
    /// </summary>
    public virtual void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData)
    {
        Navigate(url, flags, targetFrameName, postData, null);
    }

    public virtual void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName)
    {
        Navigate(url, flags, targetFrameName, null);
    }

    /// <summary>
    /// Passes BrowserNavigateConstants.None as flags.
    /// </summary>
    public virtual void Navigate(string url)
    {
        Navigate(url, BrowserNavigateConstants.None);
    }

    public virtual void Refresh()
    {
        Refresh(RefreshConstants.Normal);
    }

    public virtual IWebBrowser Parent
    {
        get
        {
            return parent;
        }
    }

    public virtual object Execute(Command cmd, ExecuteOption option)
    {
        return Execute(cmd, option, null);
    }

    /// <summary>
    /// Defaults to ExecuteOption.DoDefault and a null argument, the same as calling Execute(cmd,
    /// option) with DoDefault.
    /// </summary>
    public virtual object Execute(Command cmd)
    {
        return Execute(cmd, ExecuteOption.DoDefault, null);
    }

    /// <summary>
    /// Returns null when the browser has no document rather than reading Source from null.
    /// </summary>
    public virtual string GetSource()
    {
        WebBrowserHost.HostedDocument document = Browser.Document;
        return (document != null) ? document.Source : null;
    }

    public virtual unsafe IntPtr WebBrowserHandle
    {
        get
        {
            return new IntPtr(browser);
        }
    }

    public virtual WebBrowserCollection Frames
    {
        get
        {
            return frames;
        }
    }

    /// <summary>
    /// Follows the same pattern as ModuleReference.Dispose: suppress finalization, then run
    /// Finalize's cleanup at once on the caller's thread.
    /// </summary>
    public void Dispose()
    {
        GC.SuppressFinalize(this);
        Finalize();
    }
}
