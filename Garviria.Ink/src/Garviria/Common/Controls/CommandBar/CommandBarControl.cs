namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.Drawing;

	/// <summary>
	/// Base class for most CommandBar traget controls.
	/// </summary>
	internal abstract class CommandBarControl : CommandBarItem
	{
		/// <summary>
		/// Click is raised only through OnClick, which PerformClick exposes to other types in this
		/// assembly.
		/// </summary>
		private EventHandler click;
		/// <summary>
		/// Every <b>CommandBarControl</b> object raises this event when they are clicked.
		/// </summary>
		public event EventHandler Click
		{
			add
			{
				click += value;
			}
			remove
			{
				click -= value;
			}
		}

		protected CommandBarControl(string text) 
			: base(text)
		{
		}

		protected CommandBarControl(Image image) 
			: base(image)
		{
		}

		protected CommandBarControl(Image image, string text) 
			: base(image, text)
		{
		}

		protected virtual void OnClick(EventArgs e)
		{
			if ( click != null )
				click( this, e );
		}

		/// <summary>
		/// Entry point for code in this assembly to simulate a click; it runs any OnClick override,
		/// including the check toggle in CommandBarCheckBox.
		/// </summary>
		internal void PerformClick(EventArgs e)
		{
			OnClick(e);
		}
	}
}
