/*
 * Reference-counts initialization of the native runtime: the first Initialize starts it and the
 * Terminate that brings the count back to zero shuts it down, both under a lock on the type.
 */
using System.Threading;

internal class WxLibrary
{
	private static int sm_inits = 0;

	public static void Initialize()
	{
		Monitor.Enter(typeof(WxLibrary));
		int nPrevious = sm_inits;
		sm_inits = sm_inits + 1;
		if (nPrevious == 0)
		{
			Module.__crt_dll_initialize();
		}
		Monitor.Exit(typeof(WxLibrary));
	}

	public static void Terminate()
	{
		Monitor.Enter(typeof(WxLibrary));
		sm_inits = sm_inits - 1;
		if (sm_inits == 0)
		{
			Module.__crt_dll_terminate();
		}
		Monitor.Exit(typeof(WxLibrary));
	}

	/// <summary>
	/// Each construction counts as one Initialize, so static instances in other classes keep the
	/// runtime started.
	/// </summary>
	public WxLibrary()
	{
		Initialize();
	}
}
