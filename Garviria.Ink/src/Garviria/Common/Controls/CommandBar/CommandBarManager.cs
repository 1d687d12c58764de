namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Shows command bars in rows. A bar with NewLine set starts a new row; the manager's height
	/// follows the rows, so a host docked around it grows as bars are added.
	/// </summary>
	[ToolboxItem(false)]
	internal class CommandBarManager : Control
	{
		private CommandBarCollection commandBars;

		public CommandBarManager()
		{
			commandBars = new CommandBarCollection(this);
		}

		public CommandBarCollection CommandBars
		{
			get { return commandBars; }
		}

		internal void UpdateBars()
		{
			SuspendLayout();
			Controls.Clear();
			foreach (CommandBar bar in commandBars)
				Controls.Add(bar.Strip);
			ResumeLayout(true);
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			int x = 0, y = 0, rowHeight = 0;
			foreach (CommandBar bar in commandBars)
			{
				ToolStrip strip = bar.Strip;
				Size size = strip.GetPreferredSize(Size.Empty);
				if (x > 0 && (bar.NewLine || x + size.Width > Width))
				{
					x = 0;
					y += rowHeight;
					rowHeight = 0;
				}
				strip.SetBounds(x, y, size.Width, size.Height);
				x += size.Width;
				rowHeight = Math.Max(rowHeight, size.Height);
			}
			int height = y + rowHeight;
			if (height != Height)
			{
				// Filling its host, the manager sizes the host instead; the host then sizes it.
				if (Dock == DockStyle.Fill && Parent != null)
					Parent.Height += height - Height;
				else
					Height = height;
			}
		}
	}

	/// <summary>
	/// The bars shown by a <see cref="CommandBarManager"/>, in order.
	/// </summary>
	internal class CommandBarCollection : IEnumerable
	{
		private CommandBarManager manager;
		private ArrayList bars = new ArrayList();

		internal CommandBarCollection(CommandBarManager manager)
		{
			this.manager = manager;
		}

		public int Count
		{
			get { return bars.Count; }
		}

		public CommandBar this[int index]
		{
			get { return (CommandBar)bars[index]; }
		}

		public void Add(CommandBar bar)
		{
			bars.Add(bar);
			manager.UpdateBars();
		}

		public void Remove(CommandBar bar)
		{
			bars.Remove(bar);
			manager.UpdateBars();
		}

		public bool Contains(CommandBar bar)
		{
			return bars.Contains(bar);
		}

		public void Clear()
		{
			bars.Clear();
			manager.UpdateBars();
		}

		public IEnumerator GetEnumerator()
		{
			return bars.GetEnumerator();
		}
	}
}
