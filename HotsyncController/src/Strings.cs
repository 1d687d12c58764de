/*
 * Looks up localized strings by name, returning "Unknown string: '<name>'" instead of null when a
 * key is missing.
 */
using System.Resources;

namespace HotsyncController
{
    class Strings 
    {
        private Strings() {}

        public static string Load(string name)
        {
            string s = sResourceManager.GetString(name);
            if(s == null)
            {
                s = "Unknown string: '" + name + "'";
            }
            return s;
        }

        /// <summary>
        /// Base name and assembly come from the Strings type itself.
        /// </summary>
        static private ResourceManager sResourceManager = new ResourceManager(typeof(HotsyncController.Strings));
    }
}
