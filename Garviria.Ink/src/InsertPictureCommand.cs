/*
 * Command type carrying no data; its constructor does nothing.
 */
using Microsoft.Ink;

namespace Garviria.Ink
{
	public class InsertPictureCommand : Command
	{
		public InsertPictureCommand()
		{

		}
	}
}
