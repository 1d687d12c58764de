namespace Garviria.Ink
{
	using System.Resources;
	/// <summary>
	/// Loads localized strings from the embedded resources.
	/// </summary>
	internal class Strings
	{
		private static ResourceManager sResourceManager = new ResourceManager(typeof(Strings));

		private Strings()
		{
		}

		/// <summary>
		/// Never returns null: a missing resource yields a visible placeholder naming the key
		/// instead.
		/// </summary>
		public static string Load(string name) 
		{
			string s = sResourceManager.GetString(name);
			if (s == null) 
			{
				s = "Unknown string: '" + name + "'";
			}
			return s;
		}
	}
}
