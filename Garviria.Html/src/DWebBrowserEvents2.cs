/*
 * Declares the browser event callbacks as an internal interface: status and title text, progress,
 * command state, navigation and download stages, errors, window geometry, privacy and lock-icon
 * changes, and window closing. Each bool parameter and bool return is marshaled as a one-byte
 * value, and frame objects arrive as IDispatch references typed object.
 */
using System.Runtime.InteropServices;

internal interface DWebBrowserEvents2
{
    void _StatusTextChange(string pwzText);

    void _ProgressChange(int nProgress, int nProgressMax);

    void _CommandStateChanged(int nCommand, [MarshalAs(UnmanagedType.U1)] bool bEnable);

    void _DownloadBegin();

    void _NavigateComplete2(
        [MarshalAs(UnmanagedType.IDispatch)] object pIDispatch,
        string pwzUrl);

    void _PropertyChange(string pwzProperty);

    void _TitleChange(string pwzText);

    void _DocumentComplete(
        [MarshalAs(UnmanagedType.IDispatch)] object pIDispatch,
        string pwzUrl);

    /// <summary>
    /// bCancel is passed by value, so an implementation can report a cancel decision only through
    /// the returned bool; _NavigateError, _BeforeNavigate2 and _WindowClosing follow the same
    /// pattern.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    bool _FileDownload([MarshalAs(UnmanagedType.U1)] bool bCancel);

    [return: MarshalAs(UnmanagedType.U1)]
    bool _NavigateError(
        [MarshalAs(UnmanagedType.IDispatch)] object pIDispatch,
        string pwzUrl,
        string pwzTargetFrameName,
        int nStatusCode,
        [MarshalAs(UnmanagedType.U1)] bool bCancel);

    void _PrivacyImpactedStateChange([MarshalAs(UnmanagedType.U1)] bool bPrivacyImpacted);

    void _DownloadComplete();

    void _WindowSetHeight(int nHeight);

    void _WindowSetLeft(int nLeft);

    void _WindowSetTop(int nTop);

    /// <summary>
    /// pPostData is the only by-reference parameter in this interface, so an implementation can
    /// replace the posted data object that the caller sees.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    bool _BeforeNavigate2(
        [MarshalAs(UnmanagedType.IDispatch)] object pIDispatch,
        string pwzUrl,
        string pwzTargetFrameName,
        ref object pPostData,
        string pwzHeaders,
        [MarshalAs(UnmanagedType.U1)] bool bCancel);

    void _SetSecureLockIcon(int nSecureLockIcon);

    void _WindowSetWidth(int nWidth);

    [return: MarshalAs(UnmanagedType.U1)]
    bool _WindowClosing([MarshalAs(UnmanagedType.U1)] bool bIsChildWindow, [MarshalAs(UnmanagedType.U1)] bool bCancel);
}
