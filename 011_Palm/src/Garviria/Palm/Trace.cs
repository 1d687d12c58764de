using System.Diagnostics;

namespace Garviria.Palm
{
	internal class Trace
	{
		/// <summary>
		/// This field is public and never assigned here, so Switch returns null until some caller
		/// sets it.
		/// </summary>
		public static System.Diagnostics.TraceSwitch sTraceSwitch;
		public static TraceSwitch Switch
		{
			get
			{
				return sTraceSwitch;
			}
		}

		public Trace()
		{
		}
	}
}
