/// <summary>
/// The static constructor creates one WxLibrary, whose constructor calls WxLibrary.Initialize; this
/// class's own Initialize does nothing.
/// </summary>
internal class ExportedFunctionInitialization {
    private static WxLibrary sm_Library;
    public static void Initialize() {
    }
    public ExportedFunctionInitialization() {
    }
    static ExportedFunctionInitialization() {
        ExportedFunctionInitialization.sm_Library = new WxLibrary();
    }
}
