namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.ComponentModel;
	using System.Windows.Forms;

	/// <summary>
	/// A command bar item that shows a WinForms combo box; the combo box's events are passed on.
	/// </summary>
	[ToolboxItem(false)]
	internal class CommandBarComboBox : CommandBarControl
	{
		private ComboBox comboBox;

		/// <summary>
		/// Occurs when the user commits a choice in the list or presses Enter in the edit box.
		/// </summary>
		public event EventHandler SelectionChangeCommitted;

		public CommandBarComboBox(string text, ComboBox comboBox)
			: base(text)
		{
			this.comboBox = comboBox;
			comboBox.SelectionChangeCommitted += new EventHandler(ComboBox_SelectionChangeCommitted);
			comboBox.KeyDown += new KeyEventHandler(ComboBox_KeyDown);
		}

		public ComboBox ComboBox
		{
			get { return comboBox; }
		}

		/// <summary>
		/// The text in the combo box's edit field.
		/// </summary>
		public string Value
		{
			get { return comboBox.Text; }
			set { comboBox.Text = value; }
		}

		public bool Focused
		{
			get { return comboBox.Focused; }
			set { if (value) comboBox.Focus(); }
		}

		private void ComboBox_SelectionChangeCommitted(object sender, EventArgs e)
		{
			// The list has committed its item before the edit text follows it.
			if (comboBox.SelectedItem != null)
				comboBox.Text = comboBox.SelectedItem.ToString();
			OnSelectionChangeCommitted(e);
		}

		private void ComboBox_KeyDown(object sender, KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Enter)
				OnSelectionChangeCommitted(EventArgs.Empty);
		}

		protected virtual void OnSelectionChangeCommitted(EventArgs e)
		{
			if (SelectionChangeCommitted != null)
				SelectionChangeCommitted(this, e);
		}
	}
}
