namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.Collections;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// The items of a command bar or menu, in display order.
	/// </summary>
	internal class CommandBarItemCollection : IEnumerable
	{
		private ArrayList items = new ArrayList();

		/// <summary>
		/// Raised after every change, so a shown bar can rebuild itself.
		/// </summary>
		public event EventHandler Changed;

		public CommandBarItem this[int index]
		{
			get { return (CommandBarItem)items[index]; }
		}

		public int Count
		{
			get { return items.Count; }
		}

		public void Add(CommandBarItem item)
		{
			items.Add(item);
			OnChanged();
		}

		public CommandBarButton AddButton(string text, EventHandler click)
		{
			CommandBarButton button = new CommandBarButton(text, click);
			Add(button);
			return button;
		}

		public CommandBarButton AddButton(Image image, string text, EventHandler click)
		{
			CommandBarButton button = new CommandBarButton(image, text, click);
			Add(button);
			return button;
		}

		public CommandBarCheckBox AddCheckBox(string text)
		{
			CommandBarCheckBox checkBox = new CommandBarCheckBox(text);
			Add(checkBox);
			return checkBox;
		}

		public CommandBarCheckBox AddCheckBox(Image image, string text)
		{
			CommandBarCheckBox checkBox = new CommandBarCheckBox(image, text);
			Add(checkBox);
			return checkBox;
		}

		public CommandBarComboBox AddComboBox(string text, ComboBox comboBox)
		{
			CommandBarComboBox combo = new CommandBarComboBox(text, comboBox);
			Add(combo);
			return combo;
		}

		public CommandBarSeparator AddSeparator()
		{
			CommandBarSeparator separator = new CommandBarSeparator();
			Add(separator);
			return separator;
		}

		public bool Contains(CommandBarItem item)
		{
			return items.Contains(item);
		}

		public void Remove(CommandBarItem item)
		{
			items.Remove(item);
			OnChanged();
		}

		public void Clear()
		{
			items.Clear();
			OnChanged();
		}

		public IEnumerator GetEnumerator()
		{
			return items.GetEnumerator();
		}

		private void OnChanged()
		{
			if (Changed != null)
				Changed(this, EventArgs.Empty);
		}
	}
}
