/*
 * Holds the state of one tab: label, colour, icon, an active flag, an opaque tag, a start-to-end
 * span and a GraphicsPath outline. Each member is a plain property with no validation or change
 * notification.
 */
using System.Drawing;
using System.Drawing.Text;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Garviria.Common.Controls
{
	internal class TabInformation
	{
		private string fLabel = "";
		private Color fColor = Color.Empty;
		private int fStart;
		/// <summary>
		/// With Start defaulting to 0, a new tab spans 0 to 100, so Length starts at 100.
		/// </summary>
		private int fEnd = 100;
		private Image fIcon;
		private bool fActive = true;
		private GraphicsPath fPath = new GraphicsPath();
		private object fTag;

		public TabInformation()
		{
		}

		public string Label
		{
			get
			{
				return fLabel;
			}
			set
			{
				fLabel = value;
			}
		}

		public Color Color
		{
			get
			{
				return fColor;
			}
			set
			{
				fColor = value;
			}
		}

		public int Start
		{
			get
			{
				return fStart;
			}
			set
			{
				fStart = value;
			}
		}

		public int End
		{
			get
			{
				return fEnd;
			}
			set
			{
				fEnd = value;
			}
		}

		public Image Icon
		{
			get
			{
				return fIcon;
			}
			set
			{
				fIcon = value;
			}
		}

		public bool Active
		{
			get
			{
				return fActive;
			}
			set
			{
				fActive = value;
			}
		}

		public GraphicsPath Path
		{
			get
			{
				return fPath;
			}
			set
			{
				fPath = value;
			}
		}

		public object Tag
		{
			get
			{
				return fTag;
			}
			set
			{
				fTag = value;
			}
		}

		/// <summary>
		/// Nothing keeps End at or above Start, so Start 120 and End 100 give a Length of -20.
		/// </summary>
		public int Length
		{
			get
			{
				return fEnd - fStart;
			}
		}
	}
}
