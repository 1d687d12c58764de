/// <summary>
/// Calls to the empty TestBTreeStructures are kept only in builds defining DEBUG.
/// </summary>
public class LowLevelSpitfire
{
	private static	WxLibrary	sm_Library				= new WxLibrary();

	[System.Diagnostics.Conditional("DEBUG")]
	public static void TestBTreeStructures()
	{
	}
}
