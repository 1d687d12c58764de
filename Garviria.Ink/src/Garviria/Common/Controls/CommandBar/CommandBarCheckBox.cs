/*
 * A command-bar button with a checked state that flips on every click, reporting each change
 * through PropertyChanged like the other item properties.
 */
namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;

	[ToolboxItem(false)]
	internal class CommandBarCheckBox : CommandBarButtonBase
	{
		private bool isChecked;

		public CommandBarCheckBox(string text) 
			: base(text)
		{
		}

		public CommandBarCheckBox(Image image, string text) 
			: base(image, text)
		{
		}

		/// <summary>
		/// Gets or sets a value indicating whether the button is in a checked state.
		/// </summary>
		public bool IsChecked
		{
			get
			{
				return isChecked;
			}
			set
			{
				if (value != isChecked)
				{
					isChecked = value;
					OnPropertyChanged(new PropertyChangedEventArgs("IsChecked"));
				}
			}
		}

		protected override void OnClick(EventArgs e)
		{
			// The state is toggled before base.OnClick, so Click handlers already see the new
			// IsChecked value.
			IsChecked = !IsChecked;
			base.OnClick (e);
		}

		public override string ToString()
		{
			return String.Concat("CheckBox(", Text, ", ", IsChecked, ")");
		}
	}
}
