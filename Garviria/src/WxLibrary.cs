/// <summary>
/// Reference-counted initialization and termination of the native runtime.
/// </summary>
internal class WxLibrary {
	/// <summary>
	/// Number of live holders across all instances, guarded by the lock on the WxLibrary type.
	/// </summary>
	private static int sm_inits = 0;

	public static void Initialize() {
		System.Threading.Monitor.Enter(typeof(WxLibrary));
		int previousInits = sm_inits;
		sm_inits = sm_inits + 1;
		if (previousInits == 0) {
			// Only the first holder initializes the native runtime.
			Module.__crt_dll_initialize();
		}
		System.Threading.Monitor.Exit(typeof(WxLibrary));
	}

	public static void Terminate() {
		System.Threading.Monitor.Enter(typeof(WxLibrary));
		sm_inits = sm_inits - 1;
		// Termination runs when the last holder leaves.
		if (sm_inits == 0) {
			Module.__crt_dll_terminate();
		}
		System.Threading.Monitor.Exit(typeof(WxLibrary));
	}

	/// <summary>
	/// Each instance counts as one holder.
	/// </summary>
	public WxLibrary() {
		Initialize();
	}
}
