/*
 * Declares a class holding only a private static WxLibrary instance.
 */
namespace Garviria.Palm
{
	public class Notifiers
	{
		private static WxLibrary sm_Library = new WxLibrary();
	}
}
