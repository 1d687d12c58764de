/*
 * Chooses whether a command bar behaves as a menu or toolbar.
 */
namespace Garviria.Common.Controls.CommandBar
{
	internal enum CommandBarStyle
	{
		Menu,
		ToolBar
	}
}
