// Stand-in for the Palm HotSync manager: the program that, when a handheld is in its cradle, loads
// each installed conduit and calls its entry points. This one runs one HotSync for one conduit:
//   HotSyncManager <creator id>
// The handheld is the folder PALM_HANDHELD names (see SyncManager.c; its file "user" holds the
// handheld user's name); the desktop's users, conduits and sync preferences are those of the
// Palm desktop stand-in (PALM_DESKTOP_STATE, read through Garviria.Palm); the users' desktop data
// lies under PALM_DESKTOP_DATA (default ~/PalmDesktop), one folder per user. The conduit's
// assembly is its registered DLL name, beside this program unless the name is a full path. The
// exit code is OpenConduit's result.
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Garviria.Palm;

static class HotSyncManager
{
	/// <summary>
	/// CSyncProperties as the conduit reads it.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	struct SyncProperties
	{
		public int SyncType;
		public uint Creator;
		public ushort CardNo;
		public int FirstDevice;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)] public string UserName;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)] public string LocalName;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)] public string PathName;
	}

	const int eFast = 0, eHHtoPC = 2, ePCtoHH = 3, eDoNothing = 6;

	[UnmanagedFunctionPointer(CallingConvention.Cdecl)]
	delegate void ProgressFunction([MarshalAs(UnmanagedType.LPStr)] string text);

	static int Main(string[] args)
	{
		if (args.Length != 1) {
			Console.Error.WriteLine("usage: HotSyncManager <creator id>");
			return 2;
		}
		string creator = args[0];
		string handheld = Environment.GetEnvironmentVariable("PALM_HANDHELD");
		if (string.IsNullOrEmpty(handheld))
			handheld = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".palmhandheld");
		string user = File.ReadAllLines(Path.Combine(handheld, "user"))[0].Split('\t')[0];

		Conduits.ConduitInfo info = Conduits.GetConduitInfo(creator);
		if (info == null && Conduits.AreSystemConduitsSupported)
			info = Conduits.GetSystemConduitInfo(creator);
		if (info == null) {
			Console.Error.WriteLine("No conduit is installed for '{0}'.", creator);
			return 1;
		}

		Conduits.SyncPreference preference = Conduits.GetTemporarySyncPreference(Desktop.IdOfUser(user), Conduits.CreatorCode(creator));
		if (preference == Conduits.SyncPreference.None)
			preference = Conduits.GetPermanentSyncPreference(Desktop.IdOfUser(user), Conduits.CreatorCode(creator));

		string data = Environment.GetEnvironmentVariable("PALM_DESKTOP_DATA");
		if (string.IsNullOrEmpty(data))
			data = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PalmDesktop");
		SyncProperties properties = new SyncProperties();
		properties.SyncType = preference == Conduits.SyncPreference.DoNothing ? eDoNothing
			: preference == Conduits.SyncPreference.HandheldOverwritesDesktop ? eHHtoPC
			: preference == Conduits.SyncPreference.DesktopOvewritesHandheld ? ePCtoHH : eFast;
		properties.Creator = unchecked((uint)Conduits.CreatorCode(creator));
		properties.UserName = user;
		properties.PathName = Path.Combine(Path.Combine(data, user), info.DataSubdirectory ?? "");
		properties.LocalName = info.DataFilename ?? "";
		Directory.CreateDirectory(properties.PathName);

		string dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, info.DllName);
		Type conduit = Assembly.LoadFrom(dll).GetType("Conduit", true);

		IntPtr name = Marshal.AllocHGlobal(256);
		IntPtr length = Marshal.AllocHGlobal(2);
		Marshal.WriteInt16(length, 256);
		conduit.GetMethod("GetConduitName").Invoke(null, new object[] { name, length });
		Console.WriteLine("HotSync of {0} for {1}: {2} {3:X}", Marshal.PtrToStringAnsi(name), user, properties.PathName, conduit.GetMethod("GetConduitVersion").Invoke(null, null));

		ProgressFunction progress = delegate(string text) { Console.WriteLine(text); };
		IntPtr pProperties = Marshal.AllocHGlobal(Marshal.SizeOf(typeof(SyncProperties)));
		Marshal.StructureToPtr(properties, pProperties, false);
		int result = (int)conduit.GetMethod("OpenConduit").Invoke(null, new object[] { Marshal.GetFunctionPointerForDelegate(progress), pProperties });
		GC.KeepAlive(progress);
		Console.WriteLine("OpenConduit: 0x{0:X}", result);
		return result;
	}
}
