using System;
using System.IO;
using System.Reflection;
using Microsoft.Win32;

// Every test of this assembly, and each Binder.exe it starts, runs against its own registry and
// application data, set before anything reads them. Mono keeps HKEY_CURRENT_USER under
// $HOME/.mono/registry (MONO_REGISTRY_PATH moves only HKEY_LOCAL_MACHINE): the processes started
// get another HOME, and this process's store is moved where Mono keeps its path.
static class Isolation
{
	public static readonly string Work = Path.Combine(Path.GetTempPath(), "binder-tests-" + Guid.NewGuid().ToString("N"));

	static Isolation()
	{
		Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Work, "registry"));
		Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Work, "config"));
		Environment.SetEnvironmentVariable("HOME", Path.Combine(Work, "home"));
		FieldInfo userStore = typeof(RegistryKey).Assembly.GetType("Microsoft.Win32.KeyHandler").GetField("user_store", BindingFlags.NonPublic | BindingFlags.Static);
		userStore.SetValue(null, Path.Combine(Work, "home", ".mono", "registry"));
	}

	public static void Ensure()
	{
	}
}
