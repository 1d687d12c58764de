/*
 * Command carrying a text string, which stays empty unless set by the constructor or Text.
 */
using Microsoft.Ink;

namespace Garviria.Ink
{
	public class InsertTextCommand : Command
	{
		string fText = string.Empty;
		public InsertTextCommand()
		{
		}
		public InsertTextCommand(string insertText)
		{
			fText = insertText;
		}
		
		public string Text
		{
			get{return fText;}
			set{fText = value;}
		}
	}
}
