namespace Garviria.Common.Controls.CommandBar
{
	using System;
	using System.Drawing;
	using System.ComponentModel;

	/// <summary>
	/// A push button on a command bar or in a command bar menu.
	/// </summary>
	[ToolboxItem(false)]
	internal class CommandBarButton : CommandBarButtonBase
	{
		public CommandBarButton(string text, EventHandler click)
			: base(text)
		{
			if (click != null)
				Click += click;
		}

		public CommandBarButton(Image image, string text, EventHandler click)
			: base(image, text)
		{
			if (click != null)
				Click += click;
		}

		public override string ToString()
		{
			return String.Concat("Button(", Text, ")");
		}
	}
}
