namespace Garviria.Ink.Converters.RtfParser
{
	/// <summary>
	/// Receives the events raised while reading an RTF stream.
	/// </summary>
	abstract class SARParser
	{
		// Called at the start of a document
		public abstract void StartRtfDocument();

		// Called at the end of a document
		public abstract void EndRtfDocument();

		// Called at the start of a group
		public abstract void StartRtfGroup();

		// Called at the end of the group
		public abstract void EndRtfGroup();

		// Called when a keyword is found
		public abstract void RtfKeyword(string key, bool hasParam, int param);

		// Called when a control character is found
		public abstract void RtfControl(string key, bool hasParam, int param);

		// Called when text is found
		public abstract void RtfText(string text);
	}
}
