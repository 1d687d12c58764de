// Stand-in for the C runtime's DLL start-up and shut-down entry points (__crt_dll_initialize /
// __crt_dll_terminate), which every part's WxLibrary calls through Module. The native runtime of the
// mixed assemblies is not built here, so there is nothing to start: both entry points report success.
// Each project links this file; a part that builds other Module functions declares Module partial too.
internal static partial class Module
{
	internal static int __crt_dll_initialize()
	{
		return 1;
	}

	internal static int __crt_dll_terminate()
	{
		return 1;
	}
}
