// Stand-in for the Palm HotSync manager: the program that, when a handheld is in its cradle, loads
// each installed conduit and calls its entry points. This one runs one HotSync for one conduit:
//   HotSyncManager <creator id>
// The handheld is the folder PALM_HANDHELD names (see SyncManager.c; its file "user" holds the
// handheld user's name); the desktop's users, conduits and sync preferences are those of the
// Palm desktop stand-in (PALM_DESKTOP_STATE), read through its library as the manager does, so
// this program carries none of the suite's assemblies; the users' desktop data lies under
// PALM_DESKTOP_DATA (default ~/PalmDesktop), one folder per user. The conduit's assembly is its
// registered DLL name, beside this program unless the name is a full path (an installed conduit's
// folder, with the assemblies it uses). The exit code is OpenConduit's result.
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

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

	/// <summary>
	/// A conduit's registration (CmConduitType of the Palm desktop's library).
	/// </summary>
	[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Ansi)]
	struct ConduitRecord
	{
		public uint Creator;
		public int Type;
		public int Priority;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)] public string Name;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)] public string Title;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)] public string Directory;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)] public string File;
		[MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)] public string Remote;
	}

	const string Desktop = "ManagedPalmInternal.dll";
	[DllImport(Desktop)] static extern int UmGetIDFromName(string name, out uint id);
	[DllImport(Desktop)] static extern int UmGetUserTempSyncPreferences(uint id, uint creator, out int action);
	[DllImport(Desktop)] static extern int UmGetUserPermSyncPreferences(uint id, uint creator, out int action);
	[DllImport(Desktop)] static extern int UmRemoveUserTempSyncPreferences(uint id, uint creator);
	[DllImport(Desktop)] static extern int CmConvertStringToCreatorID(string text, out uint creator);
	[DllImport(Desktop)] static extern ushort CmGetLibVersion();
	[DllImport(Desktop)] static extern int CmGetConduitByCreator(string creator, out IntPtr handle);
	[DllImport(Desktop)] static extern int CmGetSystemConduitByCreator(string creator, out ConduitRecord info);
	[DllImport(Desktop)] static extern IntPtr GlobalFree(IntPtr handle);

	const int eFast = 0, eHHtoPC = 2, ePCtoHH = 3, eDoNothing = 6;
	// The user manager's sync actions.
	const int aDesktopOverwritesHandheld = 1, aHandheldOverwritesDesktop = 2, aDoNothing = 3;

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

		ConduitRecord info;
		IntPtr handle;
		uint creatorId, userId;
		if (CmGetConduitByCreator(creator, out handle) >= 0) {
			info = (ConduitRecord)Marshal.PtrToStructure(handle, typeof(ConduitRecord));
			GlobalFree(handle);
		} else if (CmGetLibVersion() < 3 || CmGetSystemConduitByCreator(creator, out info) < 0) {
			Console.Error.WriteLine("No conduit is installed for '{0}'.", creator);
			return 1;
		}
		CmConvertStringToCreatorID(creator, out creatorId);
		if (UmGetIDFromName(user, out userId) < 0) {
			Console.Error.WriteLine("The handheld's user '{0}' is no user of this desktop.", user);
			return 1;
		}

		int action;
		if (UmGetUserTempSyncPreferences(userId, creatorId, out action) < 0 && UmGetUserPermSyncPreferences(userId, creatorId, out action) < 0)
			action = 0;

		string data = Environment.GetEnvironmentVariable("PALM_DESKTOP_DATA");
		if (string.IsNullOrEmpty(data))
			data = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PalmDesktop");
		SyncProperties properties = new SyncProperties();
		properties.SyncType = action == aDoNothing ? eDoNothing
			: action == aHandheldOverwritesDesktop ? eHHtoPC
			: action == aDesktopOverwritesHandheld ? ePCtoHH : eFast;
		properties.Creator = creatorId;
		properties.UserName = user;
		properties.PathName = Path.Combine(Path.Combine(data, user), info.Directory);
		properties.LocalName = info.File;
		Directory.CreateDirectory(properties.PathName);

		string dll = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, info.Name);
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
		// An action for the next HotSync only is used up.
		UmRemoveUserTempSyncPreferences(userId, creatorId);
		Console.WriteLine("OpenConduit: 0x{0:X}", result);
		return result;
	}
}
