/*
 * Shares one TraceSwitch through a static field, null until something assigns it.
 */
namespace Garviria.Palm {using System;using System.Diagnostics;
internal class Trace {
public static System.Diagnostics.TraceSwitch sTraceSwitch;

public static System.Diagnostics.TraceSwitch Switch {
	get { return(sTraceSwitch); }
}

}
}
