/*
 * Holds one lexed RTF token: its type, its keyword and an optional integer parameter.
 */
namespace Garviria.Ink.Converters.RtfParser
{
	/// <summary>
	/// RtfToken. Token types.
	/// </summary>
	internal class RtfToken
	{
		public TOKEN_TYPE type;
		public string key;
		public bool hasParam;
		public int param;

		public RtfToken()
		{
			type = TOKEN_TYPE.NONE;
			key = "";
			hasParam = false;
			param = 0;
		}

	}
}
