internal partial class ModuleUsageTracker {
    private static int usageCount;
    public static void Acquire() {
        System.Threading.Monitor.Enter(typeof(ModuleUsageTracker));
        int previousCount = usageCount;
        usageCount = usageCount + 1;
        // Only the first Acquire, from a count of zero, calls Module.InitializeModule.
        if (previousCount == 0) {
            Module.InitializeModule();
        }
        System.Threading.Monitor.Exit(typeof(ModuleUsageTracker));
    }
    public static void Release() {
        System.Threading.Monitor.Enter(typeof(ModuleUsageTracker));
        usageCount = usageCount - 1;
        // Module.TerminateModule runs only when the count drops back to zero, so each Acquire needs
        // exactly one matching Release.
        if (usageCount == 0) {
            Module.TerminateModule();
        }
        System.Threading.Monitor.Exit(typeof(ModuleUsageTracker));
    }
    public ModuleUsageTracker() {
        Acquire();
    }
    public void Close() {
        System.GC.SuppressFinalize(this);
        Finalize();
    }
    static ModuleUsageTracker() {
        usageCount = 0;
    }
}
