/*
 * Type initialization creates a shared WxLibrary, adding one to its init count; the private
 * constructor prevents outside instantiation.
 */
using System.Runtime.CompilerServices;

namespace Garviria.ComWrapper
{
	public class Word
	{
		// FIELDS /////////////////////////////////////////////////////////////////

		private static WxLibrary sm_Library;
		

		// CONSTRUCTORS ///////////////////////////////////////////////////////////
		static Word()
		{
			sm_Library = new WxLibrary();
		}
		
		private Word()
		{
		}
	}

}
