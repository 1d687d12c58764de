using System.Diagnostics;

namespace Garviria.Palm
{
	internal class Trace
	{
		/// <summary>
		/// Every class of the library reads Switch before it traces, so the switch is made here.
		/// </summary>
		public static System.Diagnostics.TraceSwitch sTraceSwitch = new TraceSwitch("Palm", "Trace Palm Events");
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
