namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// One bar of items. It is shown by a <see cref="CommandBarManager"/> as a WinForms tool strip
	/// that follows the items' properties.
	/// </summary>
	[ToolboxItem(false)]
	internal class CommandBar : Component
	{
		private CommandBarStyle style;
		private CommandBarItemCollection items = new CommandBarItemCollection();
		private bool newLine;
		private object tag;
		private ToolStrip strip;

		/// <summary>
		/// Raised when the shown strip has been rebuilt.
		/// </summary>
		internal event EventHandler Rebuilt;

		public CommandBar(CommandBarStyle style)
		{
			this.style = style;
			items.Changed += new EventHandler(Items_Changed);
		}

		public CommandBarStyle Style
		{
			get { return style; }
		}

		public CommandBarItemCollection Items
		{
			get { return items; }
		}

		/// <summary>
		/// True if the bar starts a new row in its manager.
		/// </summary>
		public bool NewLine
		{
			get { return newLine; }
			set { newLine = value; }
		}

		public object Tag
		{
			get { return tag; }
			set { tag = value; }
		}

		/// <summary>
		/// The tool strip that shows this bar, built on first use.
		/// </summary>
		internal ToolStrip Strip
		{
			get
			{
				if (strip == null)
				{
					strip = new ToolStrip();
					strip.GripStyle = ToolStripGripStyle.Hidden;
					strip.Dock = DockStyle.None;
					strip.AutoSize = true;
					strip.CanOverflow = false;
					Rebuild();
				}
				return strip;
			}
		}

		private void Items_Changed(object sender, EventArgs e)
		{
			if (strip != null)
				Rebuild();
		}

		private void Rebuild()
		{
			strip.SuspendLayout();
			strip.Items.Clear();
			foreach (CommandBarItem item in items)
				strip.Items.Add(CreateStripItem(item));
			strip.ResumeLayout(true);
			if (Rebuilt != null)
				Rebuilt(this, EventArgs.Empty);
		}

		/// <summary>
		/// Makes the tool strip item that shows the given command bar item and keeps it in step.
		/// </summary>
		internal static ToolStripItem CreateStripItem(CommandBarItem item)
		{
			if (item is CommandBarSeparator)
				return new ToolStripSeparator();

			ToolStripItem stripItem;
			if (item is CommandBarComboBox)
			{
				ToolStripControlHost host = new ToolStripControlHost(((CommandBarComboBox)item).ComboBox);
				host.AutoSize = false;
				host.Width = ((CommandBarComboBox)item).ComboBox.Width;
				stripItem = host;
			}
			else if (item is CommandBarCheckBoxMenu)
			{
				CommandBarCheckBoxMenu menu = (CommandBarCheckBoxMenu)item;
				ToolStripSplitButton split = new ToolStripSplitButton();
				split.ButtonClick += delegate { menu.PerformClick(EventArgs.Empty); };
				split.DropDownOpening += delegate
				{
					menu.PerformDropDown(EventArgs.Empty);
					FillDropDown(split.DropDownItems, menu.Items);
				};
				FillDropDown(split.DropDownItems, menu.Items);
				stripItem = split;
			}
			else if (item is CommandBarMenu)
			{
				CommandBarMenu menu = (CommandBarMenu)item;
				ToolStripDropDownButton drop = new ToolStripDropDownButton();
				drop.DropDownOpening += delegate
				{
					menu.PerformDropDown(EventArgs.Empty);
					FillDropDown(drop.DropDownItems, menu.Items);
				};
				FillDropDown(drop.DropDownItems, menu.Items);
				stripItem = drop;
			}
			else
			{
				ToolStripButton button = new ToolStripButton();
				CommandBarControl control = item as CommandBarControl;
				if (control != null)
					button.Click += delegate { control.PerformClick(EventArgs.Empty); };
				stripItem = button;
			}

			Update(stripItem, item);
			item.PropertyChanged += delegate { Update(stripItem, item); };
			return stripItem;
		}

		private static void FillDropDown(ToolStripItemCollection stripItems, CommandBarItemCollection items)
		{
			stripItems.Clear();
			foreach (CommandBarItem item in items)
			{
				if (item is CommandBarSeparator)
				{
					stripItems.Add(new ToolStripSeparator());
					continue;
				}
				ToolStripMenuItem menuItem = new ToolStripMenuItem(item.Text, item.Image);
				CommandBarItem current = item;
				menuItem.Click += delegate
				{
					CommandBarControl control = current as CommandBarControl;
					if (control != null)
						control.PerformClick(EventArgs.Empty);
				};
				menuItem.Enabled = item.IsEnabled;
				menuItem.Visible = item.IsVisible;
				if (item is CommandBarCheckBox)
					menuItem.Checked = ((CommandBarCheckBox)item).IsChecked;
				stripItems.Add(menuItem);
			}
		}

		private static void Update(ToolStripItem stripItem, CommandBarItem item)
		{
			stripItem.Enabled = item.IsEnabled;
			stripItem.Visible = item.IsVisible;
			if (item is CommandBarComboBox)
				return;
			stripItem.Image = item.Image;
			stripItem.ToolTipText = item.Text;
			stripItem.DisplayStyle = item.Image != null ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.Text;
			stripItem.Text = item.Text;
			if (stripItem is ToolStripButton && item is CommandBarCheckBox)
				((ToolStripButton)stripItem).Checked = ((CommandBarCheckBox)item).IsChecked;
		}
	}
}
