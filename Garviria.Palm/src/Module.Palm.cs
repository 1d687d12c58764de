using System.Runtime.InteropServices;
using System.Text;

/// <summary>
/// The native structures that Module's imports and helpers point at. The string, buffer and handle
/// holders are the pointer slots the helpers read; CmConduitType is the conduit record of the
/// conduit manager (see stubs/ManagedPalmInternal), which hands it back in a global handle, and
/// CmConduitType2 the same record filled in for a system conduit.
/// </summary>
internal struct DLLShimInitialization
{
	public byte Unused;
}

internal struct StringA
{
	public int Buffer;
}

internal struct StringW
{
	public int Buffer;
}

internal struct WideBuffer
{
	public int Buffer;
}

internal struct _s__ThrowInfo
{
	public int Attributes;
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct CmConduitType
{
	public uint CreatorId;
	public int Type;
	public int Priority;
	public fixed sbyte Name[256];
	public fixed sbyte Title[256];
	public fixed sbyte Directory[256];
	public fixed sbyte File[256];
	public fixed sbyte Remote[256];
}

[StructLayout(LayoutKind.Sequential)]
internal unsafe struct CmConduitType2
{
	public uint CreatorId;
	public int Type;
	public int Priority;
	public fixed sbyte Name[256];
	public fixed sbyte Title[256];
	public fixed sbyte Directory[256];
	public fixed sbyte File[256];
	public fixed sbyte Remote[256];
}

namespace Garviria.Palm
{
	internal struct GlobalHandle
	{
		public int Handle;
		public int Pointer;
	}
}

internal static partial class Module
{
	/// <summary>
	/// A string as the libraries take it: ANSI, ending in a zero; null stays null.
	/// </summary>
	public static byte[] Ansi(string pString)
	{
		if (pString == null)
			return null;
		return Encoding.Default.GetBytes(pString + "\0");
	}
}
