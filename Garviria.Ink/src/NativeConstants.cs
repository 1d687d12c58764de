namespace Garviria.Ink
{
	/// <summary>
	/// Window styles (CreateParams.Style).
	/// </summary>
	internal static class WindowStyles
	{
		public const int WS_BORDER = 0x00800000;
		public const int WS_VSCROLL = 0x00200000;
		public const int WS_HSCROLL = 0x00100000;
	}

	/// <summary>
	/// Extended window styles (CreateParams.ExStyle).
	/// </summary>
	internal static class WindowExStyles
	{
		public const int WS_EX_CLIENTEDGE = 0x00000200;
	}

	internal static class NativeMethods
	{
		public const int WS_BORDER = WindowStyles.WS_BORDER;
		public const int WS_EX_CLIENTEDGE = WindowExStyles.WS_EX_CLIENTEDGE;
	}

	/// <summary>
	/// SCROLLINFO.fMask bits.
	/// </summary>
	internal static class ScrollInfoMask
	{
		public const int SIF_RANGE = 0x1;
		public const int SIF_PAGE = 0x2;
		public const int SIF_POS = 0x4;
		public const int SIF_DISABLENOSCROLL = 0x8;
		public const int SIF_TRACKPOS = 0x10;
	}

	/// <summary>
	/// Which scroll bar a scroll call means.
	/// </summary>
	internal static class ScrollBarStyles
	{
		public const int SB_HORZ = 0;
		public const int SB_VERT = 1;
	}

	/// <summary>
	/// Scroll request codes of WM_HSCROLL and WM_VSCROLL.
	/// </summary>
	internal static class WM
	{
		public const int SB_LINEUP = 0;
		public const int SB_LINELEFT = 0;
		public const int SB_LINEDOWN = 1;
		public const int SB_LINERIGHT = 1;
		public const int SB_PAGEUP = 2;
		public const int SB_PAGELEFT = 2;
		public const int SB_PAGEDOWN = 3;
		public const int SB_PAGERIGHT = 3;
		public const int SB_THUMBPOSITION = 4;
		public const int SB_THUMBTRACK = 5;
		public const int SB_TOP = 6;
		public const int SB_LEFT = 6;
		public const int SB_BOTTOM = 7;
		public const int SB_RIGHT = 7;
		public const int SB_ENDSCROLL = 8;
	}

	internal static class MouseMessages
	{
		public const int WM_MOUSEACTIVATE = 0x0021;
	}

	/// <summary>
	/// Results of WM_MOUSEACTIVATE.
	/// </summary>
	internal static class MouseActivate
	{
		public const int MA_ACTIVATE = 1;
		public const int MA_ACTIVATEANDEAT = 2;
		public const int MA_NOACTIVATE = 3;
		public const int MA_NOACTIVATEANDEAT = 4;
	}
}
