/// <summary>
/// Holds static app-domain and two flag fields; both constructors are empty.
/// </summary>
internal class AssemblyResolution {
    private static System.AppDomain s_pAppDomain;
    private static bool s_bDebugLoad;
    private static bool s_bInitialized;
    public AssemblyResolution() {
    }
    static AssemblyResolution() {
    }
}
