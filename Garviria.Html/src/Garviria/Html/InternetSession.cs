namespace Garviria.Html
{
	/// <summary>
	/// The process's internet session. In global offline mode pages are not fetched from the network.
	/// </summary>
	public class InternetSession
	{
		private static bool globalOffline;

		public static bool GetGlobalOffline()
		{
			return globalOffline;
		}

		public static void SetGlobalOffline(bool offline)
		{
			globalOffline = offline;
		}
	}
}
