/*
 * Holds one WxLibrary shared by the type and created by the static constructor; the private
 * constructor prevents instances.
 */
namespace Garviria.ComWrapper
{
    public class PowerPoint
    {
        static private WxLibrary sm_Library;

        static PowerPoint()
        {
            sm_Library = new WxLibrary();
        }

        private PowerPoint()
        {
        }
    }
}
