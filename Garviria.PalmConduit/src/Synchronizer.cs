internal partial class Synchronizer : System.IDisposable {
    private bool m_bDisposed;
    private PalmRemotingConnector m_pConnector;
    private uint m_dwUserId;
    private unsafe CSyncProperties* m_pProps;
    private System.Exception m_pException;
    /// <summary>
    /// True exactly when an exception has been stored in m_pException.
    /// </summary>
    public bool Failed() {
        bool failed;
        if (null == this.m_pException) {
            failed = false;
        }
        else {
            failed = true;
        }
        return failed;
    }
    public void SetInterrupted() {
        this.m_pConnector.SetInterrupted();
    }
    public void SetCancelled() {
        this.m_pConnector.SetCancelled();
    }
    public System.Exception Exception() {
        return this.m_pException;
    }
    /// <summary>
    /// Off the Palm thread, this boxes the six arguments and re-invokes itself through PalmThread.
    /// The rerun then takes the else branch on that thread, so Module.GetUserSettings is reached
    /// there. PalmThread's 60-second timeouts apply, and its exceptions surface here.
    /// </summary>
    public System.Collections.IDictionary InvokeGetUserSettings(uint dwUserId, uint dwCreatorId, uint dwCardNumber, bool bFirstDeviceSync, bool bFirstDeviceDesktopSync, bool bGetUserInfo) {
        object[] invokeArguments;
        if (Garviria.PalmThread.GetThread().InvokeRequired) {
            // DynamicInvoke binds by position, so this order must match the delegate's parameter
            // order.
            invokeArguments = new object[6];
            invokeArguments[0] = dwUserId;
            invokeArguments[1] = dwCreatorId;
            invokeArguments[2] = dwCardNumber;
            invokeArguments[3] = bFirstDeviceSync;
            invokeArguments[4] = bFirstDeviceDesktopSync;
            invokeArguments[5] = bGetUserInfo;
            // The as-cast yields null if the result is not an IDictionary.
            return Garviria.PalmThread.GetThread().Invoke(new Synchronizer.GetUserSettingsDelegate(this.InvokeGetUserSettings), invokeArguments) as System.Collections.IDictionary;
        }
        else {
            return Module.GetUserSettings(dwUserId, dwCreatorId, dwCardNumber, bFirstDeviceSync, bFirstDeviceDesktopSync, bGetUserInfo);
        }
    }
    public delegate System.Collections.IDictionary GetUserSettingsDelegate(uint dwUserId, uint dwCreatorId, uint dwCardNumber, bool bFirstDeviceSync, bool bFirstDeviceDesktopSync, bool bGetUserInfo);
}
