/*
 * Declares handler signatures for string drawing, string measuring and tab events, plus the three
 * text directions a control can use.
 */
using System;
using System.Windows.Forms;

namespace Garviria.Common.Controls {
	internal delegate void DrawStringEventHandler(
	  Object sender, DrawStringEventArgs e);
	internal delegate void MeasureStringEventHandler(
	  Object sender, MeasureStringEventArgs e);
	internal delegate void TabEventHandler(Object sender, TabEventArgs e);

	internal enum TextDirection {
	  LeftToRight   = 0,
	  TopToBottom   = 1,
	  BottomToTop   = 2
	}
}
