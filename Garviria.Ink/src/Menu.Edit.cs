using System.Drawing.Text;
using System.Drawing.Printing;
using System.Web;
using System.Windows.Forms;

namespace Garviria.Ink
{
	/// <summary>
	/// Command for deselecting all selected elements.
	/// </summary>
	public class SelectNoneCommand : Command
	{
        /// <summary>
        /// Create a new instance of a SelectNoneCommand
        /// </summary>
		public SelectNoneCommand()
		{
		}
    }

	/// <summary>
	/// Command for selecting everything on current page.
	/// </summary>
	public class SelectPageCommand : Command
	{
        /// <summary>
        /// Create a new instance of a SelectPageCommand
        /// </summary>
		public SelectPageCommand()
		{
		}
    }

	/// <summary>
	/// Command for selecting everything.
	/// </summary>
	public class SelectAllCommand : Command
	{
        /// <summary>
        /// Create a new instance of a SelectAllCommand
        /// </summary>
		public SelectAllCommand()
		{
		}
    }

}
