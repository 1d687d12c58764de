/*
 * A command bar item that owns a child item collection and exposes a DropDown event.
 * PerformDropDown raises the event through the virtual OnDropDown, so subclasses can act before or
 * instead of handlers. The collection is created once per menu and never replaced.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Garviria.Common.Controls.CommandBar
{
	[ToolboxItem(false)]
	internal class CommandBarMenu : CommandBarItem
	{
    public event EventHandler DropDown;

    private CommandBarItemCollection items = new CommandBarItemCollection();

    public CommandBarMenu(string text) : base(text)
    {
    }
    
    public CommandBarItemCollection Items
    { 
      get
      {
        return items;
      }
    }

    protected virtual void OnDropDown(EventArgs e)
    {
      if(DropDown != null) DropDown(this, e);
    }

    public void PerformDropDown(EventArgs e)
    {
      OnDropDown(e);
    }
	}
}
