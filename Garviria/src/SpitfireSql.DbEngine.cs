/*
 * Holds a static library instance and a B-tree test hook that only exists in DEBUG builds.
 */
using System.Diagnostics;

using Garviria.PlugIn;
using Garviria.Base;
using Garviria.Data;

public class LowLevelSpitfire
{
   /// <summary>
   /// Because of the Conditional attribute, the compiler removes calls to this method unless DEBUG
   /// is defined.
   /// </summary>
   [Conditional("DEBUG")]
   public static void TestBTreeStructures()
   {
   }

   static WxLibrary sm_Library = new WxLibrary();
}
