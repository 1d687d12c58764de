using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Garviria.Common.Controls.CommandBar
{
	/// <summary>
	/// A command bar item that serves only as a separator.
	/// </summary>
	[ToolboxItem(false)]
	internal class CommandBarSeparator : CommandBarItem
	{
		#region Public methods

		/// <summary>
		/// Passes "-" as the item's text and adds nothing else.
		/// </summary>
		public CommandBarSeparator() : base("-")
		{
		}

		#endregion
	}
}
