using System;
using Garviria.Html;
using WebBrowserHost;

/// <summary>
/// The rest of the frame wrapper's IWebBrowser members: they go to the frame's browser.
/// </summary>
partial class WebBrowserWrapper
{
    unsafe HostedBrowser Browser
    {
        get
        {
            return HostedBrowser.FromPointer(browser);
        }
    }

    public virtual void Navigate(string url, BrowserNavigateConstants flags)
    {
        Navigate(url, flags, null);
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

    public virtual object GetProperty(string property)
    {
        return Browser.GetProperty(property);
    }

    public virtual void SetProperty(string property, object value)
    {
        Browser.PutProperty(property, value);
    }

    public virtual object Execute(Command cmd, ExecuteOption option, object arg)
    {
        return Browser.ExecWB(cmd, option, arg);
    }

    public virtual CommandStatus QueryCommandStatus(Command cmd)
    {
        return Browser.QueryStatusWB(cmd);
    }

    /// <summary>
    /// The wrapper's finalizer, run by Dispose: the browser pointer was never counted, so it is
    /// only dropped.
    /// </summary>
    unsafe void Finalize()
    {
        browser = null;
    }
}
