/*
 * A command type that only declares an empty constructor and adds nothing else.
 */
namespace Garviria.Ink
{
	public class EditHyperlinkCommand : Command
	{
		public EditHyperlinkCommand()
		{
		}

	}
}
