namespace Garviria.Html
{
	/// <summary>
	/// A handler of a URL scheme, made by an IProtocolFactory. Nothing in the part calls a member of
	/// it, so it has none.
	/// </summary>
	public abstract class Protocol
	{
	}
}
