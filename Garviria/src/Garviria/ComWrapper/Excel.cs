/*
 * Holds one WxLibrary shared by the type and created once by the static constructor; the private
 * constructor means no instances can be made.
 */
namespace Garviria.ComWrapper
{
    public class Excel
    {
        static private WxLibrary sm_Library;

        static Excel()
        {
            sm_Library = new WxLibrary();
        }

        private Excel()
        {
        }
    }
}
