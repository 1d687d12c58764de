/*
 * Defines the public surface of an HTML browser wrapper. Its enums name the numeric codes that
 * cross the COM boundary, IWebBrowser sets the contract for navigation, refresh, property access
 * and command execution, and the delegates type the events. In most [Flags] enums each member is a
 * separate bit, so options combine with bitwise OR. IHTMLElementRender is the only COM-imported
 * interface here.
 */
using System;
using System.Runtime.InteropServices;

namespace Garviria.Html
{
    /// <summary>
    /// Each member after None is a distinct power of two, so OpenInNewWindow | NoHistory is 3 and
    /// each option can be tested on its own.
    /// </summary>
    [Flags]
    public enum BrowserNavigateConstants
    {
        None = 0,
        OpenInNewWindow = 1,
        NoHistory = 2,
        NoReadFromCache = 4,
        NoWriteToCache = 8,
        AllowAutoSearch = 16,
        BrowserBar = 32,
        Hyperlink = 64,
    }

    /// <summary>
    /// Members are listed out of numeric order: Open = 1 and Save = 3 come last, and Find = 32
    /// follows ShowFind = 42. Values 25–31, 34–41 and 47–50 have no name, so casting one of them
    /// gives an unnamed Command.
    /// </summary>
    public enum Command
    {
        New = 2,
        SaveAs = 4,
        SaveCopyAs = 5,
        Print = 6,
	    PrintPreview = 7,
        PageSetup = 8,
        Spell = 9,
        Properties = 10,
        Cut = 11,
        Paste = 13,
        PasteSpecial = 14,
        Undo = 15,
        Redo = 16,
        SelectAll = 17,
        ClearSelection = 18,
        Zoom = 19,
        GetZoomRange = 20,
        UpdateCommands = 21,
        HideToolbars = 24,
        ShowFind = 42,
        Find = 32,
        ShowPageSetup = 43,
        ShowPrint = 44,
        Close = 45,
        AllowUILessSaveAs = 46,
        SetPrintTemplate = 51,
        GetPrintTemplate = 52,
        Open = 1,
        Save = 3,
        Copy = 12,
        Refresh = 22,
        Stop = 23,
        Delete = 33,
    }

    [Flags]
    public enum CommandStateChangedConstants
    {
        /// <summary>
        /// -1 has every bit set, so a test such as (value &amp; NavigateBack) != 0 is also true for
        /// UpdateCommands; compare with -1 first to tell it apart from NavigateForward (1) or
        /// NavigateBack (2).
        /// </summary>
        UpdateCommands = -1,
		NavigateForward = 1,

	    NavigateBack = 2,
    }

    [Flags]
    public enum CommandStatus
    {
        Supported = 1,
        Enabled = 2,
        Latched = 4,
    }

    public enum ConnectedState
    {
        None = 0,
        Lan = 1,
        Modem = 2,
    }

    public enum ContextMenuContext
    {
        Default = 0,
        Image = 1,
        Control = 2,
        Table = 3,
        TextSelection = 4,
        Anchor = 5,
        Unknown = 6,
    }
        
    /// <summary>
    /// The values 1 to 8 have no name, and the values jump from 524288 (2^19) to 268435456 (2^28).
    /// </summary>
    [Flags]
    public enum DownloadControl
    {
	    Images = 16,	

	    Videos = 32,
	
	    BackgroundSounds = 64,

	    NoScripts = 128,

	    NoJava = 256,                                                                                  
	
	    NoRunActiveXControls = 512,                                                                          
	
	    NoDownloadActiveXControls = 1024,                                                                        

	    DownloadOnly = 2048,                                                                            
	
	    NoFrameDownload = 4096,                                                                    
	
	    Resynchronize = 8192,

	    PragmaNoCache = 16384,

	    NoBehaviors = 32768,

	    NoMetaCharset = 65536,

	    UrlEncodingDisableUtf8 = 131072,

	    UrlEncodingEnableUtf8 = 262144,

	    NoFrames = 524288,

	    ForceOffline = 268435456,

	    NoClientPull = 536870912,

	    Silent = 1073741824,

	    /// <summary>
	    /// OfflineIfNotConnected and Offline share the same sign-bit value, so once stored they
	    /// cannot be told apart, and ToString shows only one of the two names.
	    /// </summary>
	    OfflineIfNotConnected = -2147483648,

	    Offline = -2147483648,
    }

    public delegate void EnableModelessEventHandler(object sender, EnableModelessEventArgs e);

    public enum ExecuteOption
    {
        DoDefault = 0,
        PromptUser = 1,
        DontPromptUser = 2,
        ShowHelp = 3,
    }

    /// <summary>
    /// Each member is a single bit from 1 up to 2097152, except that 32768 is skipped between
    /// EnableFormsAutoComplete and EnableInplaceNavigation.
    /// </summary>
    [Flags]
    public enum HostFlags
    {
        None = 0,
        Dialog = 1,
        DisableHelpMenu = 2,
        No3dBorder = 4,
        NoScroll = 8,
        DisableScript = 16,
        OpenNewWindow = 32,
        DisableOffScreen = 64,
        FlatScrollBar = 128,
        DivBlockDefault = 256,
        ActivateClientHitOnly = 512,
        OverrideBehaviorFactory = 1024,
        CodePageLinkedFonts = 2048,
        UrlEncodingDisableUtf8 = 4096,
        UrlEncodingEnableUtf8 = 8192,
        EnableFormsAutoComplete = 16384,
        EnableInplaceNavigation = 65536,
        ImeEnableReconversion = 131072,
        Theme = 262144,
        NoTheme = 524288,
        NoPictures = 1048576,
        No3dOuterBorder = 2097152,
    }

    /// <summary>
    /// As an imported IUnknown-based interface, its methods map to vtable slots in declaration
    /// order, so DrawToDC must stay before SetDocumentPrinter and no member may be inserted or
    /// reordered.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("3050f669-98b5-11cf-bb82-00aa00bdce0b"), ComVisible(true)]
    public interface IHTMLElementRender
    {
        void DrawToDC([In]IntPtr hDC);
        void SetDocumentPrinter([In, MarshalAs(UnmanagedType.BStr)] String bstrPrinterName, [In]IntPtr hDC);
    }

    public interface IProtocolFactory
    {
        Protocol CreateProtocol();
    }

    /// <summary>
    /// The Navigate, Refresh and Execute overloads each drop trailing parameters; the contract
    /// leaves it to implementers what the shorter forms use for the omitted ones.
    /// </summary>
    public interface IWebBrowser
    {
        void GoBack();

        void GoForward();

        void GoHome();

        void GoSearch();

        void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData, string headers);

        void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData);

        void Navigate(string url, BrowserNavigateConstants flags, string targetFrameName);

        void Navigate(string url, BrowserNavigateConstants flags);

        void Navigate(string url);

        void Refresh(RefreshConstants level);

        void Refresh();

        void Stop();

        object GetProperty(string property);

        void SetProperty(string property, object value);

        object Execute(Command cmd, ExecuteOption option, object arg);

        object Execute(Command cmd, ExecuteOption option);

        object Execute(Command cmd);

        CommandStatus QueryCommandStatus(Command cmd);

        string GetSource();

        IntPtr WebBrowserHandle { get; }

        WebBrowserCollection Frames { get; }
    }

    /// <summary>
    /// Only Success is non-negative, so result &gt;= 0 singles it out among the named codes.
    /// </summary>
    public enum ProtocolResult : int
    {
        Success = 0,
        ObjectNotFound = -2146697210,
        UseDefaultProtocolHandler = -2146697199,
    }

    public enum ReadyState
    {
        Uninitialized = 0,
        Loading = 1,
        Loaded = 2,
        Interactive = 3,
        Complete = 4,
    }

    /// <summary>
    /// No member has the value 2, so the levels are 0, 1 and 3, and casting 2 gives an unnamed
    /// level.
    /// </summary>
    public enum RefreshConstants : int
    {
        Normal = 0,
        IfExpired = 1,
        Completely = 3,
    }

    public enum SecureLockIcon
    {
        Unsecure = 0,
        Mixed = 1,
        SecureUnknownBits = 2,
        Secure40Bit = 3,
        Secure56Bit = 4,
        SecureFortezza = 5,
        Secure128Bit = 6,
    }

    public delegate void SetSecureLockIconEventHandler(object sender, SetSecureLockIconEventArgs e);

    /// <summary>
    /// The members are distinct bits, but the enum has no [Flags], so FirstDataNotification |
    /// LastDataNotification (5) prints as "5" rather than as member names.
    /// </summary>
    public enum BindStatusCallback
    {
        FirstDataNotification = 1,
        IntermediateDataNotification = 2,
        LastDataNotification = 4,
    }

    public enum BindStatus
    {
        MimeTypeAvailable = 13,
        CacheFileNameAvailable = 14,
        VerifiedMimeTypeAvailable = 22,
        RawMimeType = 31,
    }

    /// <summary>
    /// ShowHelp (0x10) is listed last but fills the gap between OverrideKey (0x8) and HtmlDialog
    /// (0x20), so each bit from 0x1 through 0x100 is used exactly once.
    /// </summary>
    [Flags]
    public enum NewWindowFlags
    {
        Unloading = 0x1,
        UserInited = 0x2,
        First = 0x4,
        OverrideKey = 0x8,
        HtmlDialog = 0x20,
        FromDialogChild = 0x40,
        UserRequested = 0x80,
        UserAllowed = 0x100,
        ShowHelp = 0x10,
    }

    #region Delegates

    /// <summary>
    /// Every delegate in this region takes (object sender, XxxEventArgs e), so a handler receives
    /// the raising object and an argument class specific to that event.
    /// </summary>
    public delegate void BeforeNavigateEventHandler(object sender, BeforeNavigateEventArgs e);

    public delegate void CommandStateChangedEventHandler(object sender, CommandStateChangedEventArgs e);

    public delegate void DocumentCompleteEventHandler(object sender, DocumentCompleteEventArgs e);

    public delegate void NavigateCompleteEventHandler(object sender, NavigateCompleteEventArgs e);

    public delegate void NavigateErrorEventHandler(object sender, NavigateErrorEventArgs e);

    public delegate void NewWindowEventHandler(object sender, NewWindowEventArgs e);

    public delegate void PositionEventHandler(object sender, PositionEventArgs e);

    public delegate void PrivacyImpactedStateChangedEventHandler(object sender, PrivacyImpactedStateChangedEventArgs e);

    public delegate void ProgressChangedEventHandler(object sender, ProgressChangedEventArgs e);

    public delegate void PropertyChangedEventHandler(object sender, PropertyChangedEventArgs e);

    public delegate void ShowContextMenuEventHandler(object sender, ShowContextMenuEventArgs e);

    public delegate void StatusTextChangedEventHandler(object sender, StatusTextChangedEventArgs e);

    public delegate void TitleChangedEventHandler(object sender, TitleChangedEventArgs e);

    public delegate void TranslateAcceleratorEventHandler(object sender, TranslateAcceleratorEventArgs e);

    public delegate void TranslateUrlEventHandler(object sender, TranslateUrlEventArgs e);

    #endregion
}
