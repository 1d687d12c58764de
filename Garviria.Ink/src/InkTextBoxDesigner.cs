/*
 * Design-time support for InkTextBox that removes the top and bottom resize handles while AutoSize
 * is on, leaving the other selection rules as the base designer sets them.
 */
using System.Windows.Forms.Design;
using System.ComponentModel.Design;
using System.Drawing;
using Point = System.Drawing.Point;
using Size = System.Drawing.Size;

namespace Garviria.Ink
{
	internal class InkTextBoxDesigner : ControlDesigner
	{
		public InkTextBoxDesigner() : base()
		{
		}
		public override SelectionRules SelectionRules
		{
			get
			{
				SelectionRules currentRules = base.SelectionRules;

				InkTextBox ctl = this.Control as InkTextBox;
				if (ctl.AutoSize)
				{
					// Remove size handles for auto sized controls
					currentRules &= ~SelectionRules.TopSizeable;
					currentRules &= ~SelectionRules.BottomSizeable;
				}

				return currentRules;
			}
		}
	}
}
