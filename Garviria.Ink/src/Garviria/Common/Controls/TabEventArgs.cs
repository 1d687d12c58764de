/*
 * Event data carrying a single tab index, which a receiver may overwrite through the setter.
 */
using System;

namespace Garviria.Common.Controls
{
	internal class TabEventArgs : EventArgs
	{
		private int fTab;

		public TabEventArgs( int tab )
		{
			fTab = tab;
		}

		public int Tab
		{
			get
			{
				return fTab;
			}
			set
			{
				fTab = value;
			}
		}
	}
}
