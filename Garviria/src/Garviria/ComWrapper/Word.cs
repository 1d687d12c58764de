/*
 * Keeps a WxLibrary shared by the type and created once in the static constructor; no instances
 * can be made.
 */
namespace Garviria.ComWrapper
{
    public class Word
    {
        static private WxLibrary sm_Library;

        static Word()
        {
            sm_Library = new WxLibrary();
        }

        private Word()
        {
        }
    }
}
