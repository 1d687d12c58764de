/*
 * The static constructor creates one shared WxLibrary, counting one library initialization, and
 * the private constructor keeps Excel from being instantiated.
 */
using System.Runtime.CompilerServices;

namespace Garviria.ComWrapper
{
	public class Excel
	{
		// FIELDS /////////////////////////////////////////////////////////////////
		
		
		private static WxLibrary sm_Library;

		// CONSTRUCTORS ///////////////////////////////////////////////////////////
		static Excel()
		{
			sm_Library = new WxLibrary();
		}
		
		private Excel()
		{
		}
	}

}
