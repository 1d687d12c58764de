using System.Runtime.InteropServices;

// The native types that the control's managed files name, declared as far as those files use them.
// Interface pointers are opaque: a pointer only says which object is meant.

public struct IUnknown
{
}

public struct IDispatch
{
}

public struct IWebBrowser2
{
}

public struct IOleInPlaceActiveObject
{
}

public struct IOleCommandTarget
{
}

public struct IOleInPlaceFrame
{
}

public struct IOleInPlaceUIWindow
{
}

public struct IDropTarget
{
}

public struct IDataObject
{
}

public struct _GUID
{
}

public struct tagRECT
{
}

public struct tagMSG
{
}

public struct tagPOINT
{
	public int x;
	public int y;
}

public unsafe struct _DOCHOSTUIINFO
{
	public uint dwFlags;
	public ushort* pchHostCss;
}

/// <summary>
/// What the browser's site asks of its host: Module's site functions call these on the control.
/// </summary>
internal unsafe interface IBrowserHost
{
	[return: MarshalAs(UnmanagedType.I1)]
	bool _ShowContextMenu(uint dwID, tagPOINT* ppt, IUnknown* pcmdtReserved, IDispatch* pdispReserved);

	void _GetHostInfo(_DOCHOSTUIINFO* pInfo);

	[return: MarshalAs(UnmanagedType.I1)]
	bool _ShowUI(uint dwID, IOleInPlaceActiveObject* pActiveObject,
		IOleCommandTarget* pCommandTarget, IOleInPlaceFrame* pFrame, IOleInPlaceUIWindow* pDoc);

	void _HideUI();

	void _UpdateUI();

	void _EnableModeless(int fEnable);

	void _OnDocWindowActivate(int fActivate);

	void _OnFrameWindowActivate(int fActivate);

	void _ResizeBorder(tagRECT* prcBorder, IOleInPlaceUIWindow* pUIWindow, int fRameWindow);

	[return: MarshalAs(UnmanagedType.I1)]
	bool _TranslateAccelerator(tagMSG* lpMsg, _GUID* pguidCmdGroup, uint nCmdID);

	string _GetOptionKeyPath();

	IDropTarget* _GetDropTarget(IDropTarget* pDropTarget);

	IDispatch* _GetExternal();

	string _TranslateUrl(ushort* pchURLIn);

	IDataObject* _FilterDataObject(IDataObject* pDO);
}

/// <summary>
/// The browser's events as the control receives them. pIDispatch names the browser (the page's or
/// a frame's) the event is about.
/// </summary>
internal unsafe interface IBrowserEvents
{
	[return: MarshalAs(UnmanagedType.I1)]
	bool _BeforeNavigate2(IDispatch* pIDispatch, ushort* pwzUrl, ushort* pwzTargetFrameName,
		byte[] postData, ushort* pwzHeaders, [MarshalAs(UnmanagedType.I1)] bool bCancel);

	void _NavigateComplete2(IDispatch* pIDispatch, ushort* pwzUrl);

	void _DocumentComplete(IDispatch* pIDispatch, ushort* pwzUrl);

	[return: MarshalAs(UnmanagedType.I1)]
	bool _NavigateError(IDispatch* pIDispatch, ushort* pwzUrl, ushort* pwzTargetFrameName,
		int nStatusCode, [MarshalAs(UnmanagedType.I1)] bool bCancel);

	void _TitleChange(ushort* pwzText);

	void _DownloadBegin();

	void _DownloadComplete();

	void _CommandStateChanged(int nCommand, [MarshalAs(UnmanagedType.I1)] bool bEnable);

	void _PropertyChange(ushort* property);
}
