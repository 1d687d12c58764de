/*
 * Command carrying a DrawElement, which can be read and replaced through Element.
 */
using Microsoft.Ink;

namespace Garviria.Ink
{	
	public class InsertElementCommand : Command
	{
		private DrawElement fElement;

		public InsertElementCommand(DrawElement element)
		{
			this.fElement = element;
		}
		
		public DrawElement Element
		{
			get { return this.fElement; }
			set { this.fElement = value; }
		}
	}
}
