using System.Drawing.Text;
using System.Drawing.Printing;
using System.Web;
using System.Windows.Forms;

namespace Garviria.Ink
{
	/// <summary>
	/// Command for opening a find dialog.
	/// </summary>
	public class FindCommand : Command
	{
        /// <summary>
        /// Create a new instance of a FindCommand
        /// </summary>
		public FindCommand()
		{
		}
    }
    
	/// <summary>
	/// Comand for repeating a search in a forward direction.
	/// </summary>
	public class FindNextCommand : Command
	{
        /// <summary>
        /// Create a new instance of a FindNextCommand
        /// </summary>
		public FindNextCommand()
		{
		}
    }

	/// <summary>
	/// Comand for repeating a search in a backward direction.
	/// </summary>
	public class FindPreviousCommand : Command
	{
        /// <summary>
        /// Create a new instance of a FindPreviousCommand
        /// </summary>
		public FindPreviousCommand()
		{
		}
    }
}
