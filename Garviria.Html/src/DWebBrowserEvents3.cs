/*
 * Declares the host-side UI callbacks: context menus, host info, showing and hiding UI,
 * activation, border resizing and accelerator translation, plus hooks that can substitute a drop
 * target, external object, URL or data object. COM interface pointers are typed object and
 * marshaled as IUnknown or IDispatch, and bool returns are marshaled as one-byte values.
 */
using System.Runtime.InteropServices;

internal interface DWebBrowserEvents3
{
    [return: MarshalAs(UnmanagedType.U1)]
    bool _ShowContextMenu(
        uint dwID,
        tagPOINT ppt,
        [MarshalAs(UnmanagedType.IUnknown)] object pcmdtReserved,
        [MarshalAs(UnmanagedType.IDispatch)] object pdispReserved);

    void _GetHostInfo(
        _DOCHOSTUIINFO pInfo);

    [return: MarshalAs(UnmanagedType.U1)]
    bool _ShowUI(
        uint dwID,
        [MarshalAs(UnmanagedType.IUnknown)] object pActiveObject,
        [MarshalAs(UnmanagedType.IUnknown)] object pCommandTarget,
        [MarshalAs(UnmanagedType.IUnknown)] object pFrame,
        [MarshalAs(UnmanagedType.IUnknown)] object pDoc);

    void _HideUI();

    void _UpdateUI();

    void _EnableModeless(int fEnable);

    void _OnDocWindowActivate(int fActivate);

    void _OnFrameWindowActivate(int fActivate);

    void _ResizeBorder(tagRECT prcBorder,
            [MarshalAs(UnmanagedType.IUnknown)] object pUIWindow,
            int fRameWindow);

    [return: MarshalAs(UnmanagedType.U1)]
    bool _TranslateAccelerator(tagMSG lpMsg,
            _GUID pguidCmdGroup,
            uint nCmdID);

    string _GetOptionKeyPath();

    /// <summary>
    /// Receives the proposed drop target and returns the one to use, so the return value can put a
    /// different object in its place.
    /// </summary>
    [return: MarshalAs(UnmanagedType.IUnknown)]
    object _GetDropTarget([MarshalAs(UnmanagedType.IUnknown)] object pDropTarget);

    [return: MarshalAs(UnmanagedType.IDispatch)]
    object _GetExternal();

    string _TranslateUrl(string pchURLIn);

    [return: MarshalAs(UnmanagedType.IUnknown)]
    object _FilterDataObject([MarshalAs(UnmanagedType.IUnknown)] object pDO);
}
