/*
 * Creates one shared WxLibrary when the type initializes, registering one library use; the private
 * constructor blocks instantiation.
 */
using System.Runtime.CompilerServices;

namespace Garviria.ComWrapper
{
	public class PowerPoint
	{
		// FIELDS /////////////////////////////////////////////////////////////////
	
		
		private static WxLibrary sm_Library;
		

		// CONSTRUCTORS ///////////////////////////////////////////////////////////
		static PowerPoint()
		{
			sm_Library = new WxLibrary();
		}
		
		private PowerPoint()
		{
		}
	}

}
