using System;
using System.IO;

// Every test of this assembly runs against its own machine registry, application data and stand-in state,
// set before any of them touches Mono's registry or Spitfile's store, which read these once.
static class Isolation
{
	public static readonly string Work = Path.Combine(Path.GetTempPath(), "parts-tests-" + Guid.NewGuid().ToString("N"));

	static Isolation()
	{
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Work, "registry"));
		Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Work, "config"));
		Environment.SetEnvironmentVariable("PRINTER_STUB_DIR", Path.Combine(Work, "stub"));
		string root = AppDomain.CurrentDomain.BaseDirectory;
		while (!File.Exists(Path.Combine(root, "Garviria.sln")))
			root = Path.GetDirectoryName(root);
		Environment.SetEnvironmentVariable("PATH", Path.Combine(root, "stubs", "WindowsTools") + ":" + Environment.GetEnvironmentVariable("PATH"));
	}

	public static void Ensure()
	{
	}
}
