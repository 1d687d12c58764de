namespace Garviria.Common.Controls.CommandBar
{
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;

	/// <summary>
	/// Base class for both <b>CommandBarButton</b> and <b>CommandBarCheckBox</b> classes.
	/// </summary>
	internal abstract class CommandBarButtonBase : CommandBarControl
	{
		/// <summary>
		/// Keys.None by default; changes raise PropertyChanged with the name "Shortcut" like the
		/// other item properties.
		/// </summary>
		private Keys shortcut;

		protected CommandBarButtonBase(string text) 
			: base(text)
		{
		}


		protected CommandBarButtonBase(Image image) 
			: base(image)
		{
		}


		protected CommandBarButtonBase(Image image, string text) 
			: base(image, text)
		{
		}

		/// <summary>
		/// Represents the shortcut keys associated with the <b>CommandBarButton</b>.
		/// </summary>
		public Keys Shortcut 
		{
			get
			{
				return shortcut;
			}
			set
			{
				if (value != shortcut)
				{
					shortcut = value;
					OnPropertyChanged(new PropertyChangedEventArgs("Shortcut"));
				}
			}
		}
	}
}
