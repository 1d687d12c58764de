using System.Windows.Forms;

namespace Garviria.Ink
{
	/// <summary>
	/// A command target that handles no commands.
	/// </summary>
	internal class TargetNull : ICommandTarget
	{
		public void ExecuteCommand( Command command )
		{
			return;
		}
		
		/// <summary>
		/// Reports every command as unavailable, so none is executed.
		/// </summary>
		public bool GetCommandStatus( Command command )
		{
			return false;
		}
    }
}
