using System;
using Garviria.Ink;

namespace Garviria.Binder.UI
{
	/// <summary>
	/// Asks the binder to show the import page of the sync provider with the display name, and to
	/// run the import set up there.
	/// </summary>
	public class ShowImportCommand : Command
	{
		private string fImportDisplayName;

		public ShowImportCommand(string importDisplayName)
		{
			fImportDisplayName = importDisplayName;
		}

		public string ImportDisplayName { get { return fImportDisplayName; } }
	}
}
