using System;
using System.Windows.Forms;
using Microsoft.Ink;

namespace Garviria.Ink 
{
	#region ConvertToTextCommand Scribble operation.
	/// <summary>
	/// Convert Ink to text. (invokes handwriting recognition)
	/// </summary>
	public class ConvertToTextCommand : Command
	{
		/// <summary>
		/// No behaviour of its own beyond the base command.
		/// </summary>
		public ConvertToTextCommand() : base()
		{
		}
	}

	#endregion
}
