using Garviria.Ink.Scribble;

namespace Garviria.Ink
{
	/// <summary>Move selected objects to the front.</summary>
	public class BringToFrontCommand : Command
	{
		public BringToFrontCommand()
		{
		}
	}

	/// <summary>Move selected objects to the back.</summary>
	public class SendToBackCommand : Command
	{
		public SendToBackCommand()
		{
		}
	}
}
