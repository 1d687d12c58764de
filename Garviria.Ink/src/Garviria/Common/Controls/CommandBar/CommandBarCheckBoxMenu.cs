namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Represents a displayed <see cref="CommandBarCheckBox"/> option with <see cref="CommandBarButton"/> children.
	/// </summary>
	internal class CommandBarCheckBoxMenu : CommandBarCheckBox 
	{
		/// <summary>
		/// Created with the menu and never replaced, so the collection reference returned by Items
		/// stays stable.
		/// </summary>
		private CommandBarItemCollection items = new CommandBarItemCollection();
		
		private EventHandler dropDown;
		/// <summary>
		/// Occurs when the <b>CommandBarCheckBoxMenu</b> is displayed.
		/// </summary>
		public event EventHandler DropDown
		{
			add
			{
				dropDown += value;
			}
			remove
			{
				dropDown -= value;
			}
		}

		public CommandBarCheckBoxMenu(string text) 
			: base(text)
		{
		}

		public CommandBarCheckBoxMenu(System.Drawing.Image image, string text) 
			: base(image, text)
		{
		}


		/// <summary>
		/// Gets the collection of items associated with this <b>CommandBarCheckBoxMenu</b> object.
		/// </summary>
		public CommandBarItemCollection Items 
		{
			get
			{
				return items;
			}
		}

		protected virtual void OnDropDown(EventArgs e)
		{
			if ( dropDown != null )
				dropDown( this, e );
		}

		/// <summary>
		/// Lets code in this assembly raise DropDown when the menu is shown; unlike a click it does
		/// not toggle IsChecked.
		/// </summary>
		internal void PerformDropDown(EventArgs e)
		{
			OnDropDown(e);
		}
	}
}
