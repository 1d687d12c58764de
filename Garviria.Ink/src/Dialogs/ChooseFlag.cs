/*
 * Shows a borderless popup grid of flag icons, lets the user hover and click one, and reports the
 * picked icon index. The constructor precomputes one hit-and-draw rectangle per grid cell, and
 * fMap gives the icon index for the same row and column. Panel_Paint draws the whole grid and its
 * group dividers. The mouse handlers move a single highlighted cell by repainting only the old and
 * new cells straight onto the panel. ShowPopup blocks the caller by pumping messages until the
 * form loses focus or closes, and IconIndex then holds the choice.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Threading;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.Dialogs
{
	public class ChooseFlag : System.Windows.Forms.Form
	{
		#region Declarations
		/// <summary>
		/// Icon index returned by IconIndex; stays at the "nothing" value 80 unless a click lands
		/// on a cell.
		/// </summary>
		private int				fFlag;
		/// <summary>
		/// Cell rectangles indexed [row][column], the same way as fMap; used both for hit testing
		/// and for drawing.
		/// </summary>
		private Rectangle[][]	fRectangles;
		private Point			fLocation;
		/// <summary>
		/// Hovered cell as (column, row); Y == -1 means no cell is hovered.
		/// </summary>
		private Point			fSelected;
		private Panel fPanel;
		/// <summary>
		/// Icon index for each of the 12 rows by 10 columns; 80 marks the cells of row 0, columns 5
		/// to 9, which together form the single "None" cell.
		/// </summary>
		private int[][]			fMap		=   new int[][] {
														   new int[] {128,160,176,192,144, 80, 80, 80, 80, 80 },
														   new int[] {129,161,177,193,145,132,164,180,196,148 },
														   new int[] {130,162,178,194,146,133,165,181,197,149 },
														   new int[] {131,163,179,195,147,134,166,182,198,150 },
														   new int[] {  0, 32, 48, 64, 16, 10, 42, 58, 74, 26 },
														   new int[] {  1, 33, 49, 65, 17,  4, 36, 52, 68, 20 },
														   new int[] {  2, 34, 50, 66, 18,  5, 37, 53, 69, 21 },
														   new int[] {  3, 35, 51, 67, 19,  8, 40, 56, 72, 24 },
														   new int[] { 84, 85, 86, 87, 88,108,109,110,111,112 },
														   new int[] { 89, 90, 91, 96, 97,113,114,115,116,117 },
														   new int[] { 98, 99,100,101,102,118,119,120,121,122 },
														   new int[] {103,104,105,106,107,123,124,125,126,127 }
													   };

		static int				SQUARESIZE	= 16;
		static int				SPACE		= 4;
		/// <summary>
		/// Pitch of one cell: 20 pixels. Cells touch inside a group, so only the group gaps fall
		/// outside every cell.
		/// </summary>
		static int				ROWSIZE		= SQUARESIZE + SPACE;
		static int				ROWS		= 12;
		static int				COLUMNS		= 10;
		#endregion

		public ChooseFlag()
		{
			fFlag							  = 80;			// Default to nothing...
			fSelected						  = new Point(-1, -1);
			fRectangles						  = new Rectangle[ROWS][];

			for (int I = 0; I < ROWS; I++)
			{
				fRectangles[I]				  = new Rectangle[COLUMNS];

				for (int J = 0; J < COLUMNS; J++)
				{
					// Every 5 columns and every 4 rows an extra SPACE gap is added between groups;
					// e.g. column 5 starts at 2 + 5*20 + 4 = 106, and row 4 starts at 2 + 80 + 4 =
					// 86.
					fRectangles[I][J]		  = new Rectangle(
															  SPACE / 2 + (J * ROWSIZE) + ((J / 5) * SPACE),
															  SPACE / 2 + (I * ROWSIZE) + ((I / 4) * SPACE),
															  ROWSIZE,
															  ROWSIZE
															 );
				} // for
			} // for

			fPanel				  = new Panel();

			// 
			// Panel
			// 
			fPanel.BackColor	  = Color.White;
			fPanel.BorderStyle	  = System.Windows.Forms.BorderStyle.FixedSingle;
			fPanel.Dock			  = System.Windows.Forms.DockStyle.Fill;
			fPanel.Location		  = new System.Drawing.Point(0, 0);
			fPanel.Name			  = "fPanel";
			fPanel.Size			  = new System.Drawing.Size(88, 112);
			fPanel.TabIndex		  = 0;
			fPanel.Click		 += new EventHandler(Panel_Click);
			fPanel.Paint		 += new PaintEventHandler(Panel_Paint);
			fPanel.MouseMove 	 += new MouseEventHandler(Panel_MouseMove);
			fPanel.MouseLeave	 += new EventHandler(Panel_MouseLeave);

			//
			// ColorPicker
			//
			this.ClientSize		  = new System.Drawing.Size(88, 112);
			this.ControlBox		  = false;		 // No control box
			this.Controls.Add(fPanel);
			this.FormBorderStyle  = FormBorderStyle.None;
			this.MaximizeBox	  = false;
			this.Name			  = "ColorPicker";
			this.ShowInTaskbar	  = false;
			this.Text			  = "ColorPicker";
			this.Load			 += new EventHandler(ColorPicker_Load);
		}

		/// <summary>
		/// Shows the form modelessly and keeps pumping messages every 100 ms while it holds focus.
		/// Clicking away from it or clicking the panel ends the loop, and the method returns the
		/// DialogResult: OK only after a click on a cell, otherwise None.
		/// </summary>
		public DialogResult ShowPopup(Point location)
		{
			fLocation				  								= location;
			DialogResult											= DialogResult.None;

			this.Show();

			while (this.ContainsFocus)
			{
				Application.DoEvents();
				Thread.Sleep(100);
			} // while
			
			this.Close();
			return DialogResult;
		}

		#region Properties
		public int IconIndex
		{
			get	{ return fFlag; }
		}
		#endregion

		/// <summary>
		/// Places the form at the point given to ShowPopup and sizes it to fit the grid plus group
		/// gaps: 20*10+8+2 = 210 wide and 20*12+16+2 = 258 high, which replaces the 88 by 112 set
		/// in the constructor.
		/// </summary>
		private void ColorPicker_Load(object sender, System.EventArgs e)
		{
			Location		  = fLocation;
			this.Size		  = new Size(
									  ROWSIZE * COLUMNS + SPACE * 2 + 2,
									  ROWSIZE * ROWS + SPACE * 4 + 2
									);
		}

		private void Panel_Paint(object sender, PaintEventArgs e)
		{
			e.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Bicubic;
			e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
			int I;
			int J;
			int Src;
			Rectangle dstRect;

			for (I = 0; I < ROWS; I++)
			{
				for (J = 0; J < COLUMNS; J++)
				{
					// Cells mapped to 80 get no icon; that area is drawn as the "None" label
					// instead.
					Src						 = fMap[I][J];

					if (Src					 != 80)
					{
						dstRect				  = fRectangles[I][J];
						// Shrinks the cell by 2 pixels on each side so the icon sits inside the
						// highlight border.
						dstRect.Inflate(-(SPACE / 2), -(SPACE / 2));
						e.Graphics.DrawImage(FlagImages.GetImage(Src), dstRect);
					} // if
				} // for
			} // for

			// Vertical divider at x = 4 + 100 = 104, centred in the gap between columns 4 and 5.
			int k			  = SPACE + ROWSIZE * 5;
			int y;
			e.Graphics.DrawLine(Pens.Gray, k, SPACE, k, fPanel.ClientSize.Height - SPACE);
			int[]	rows	  = new int[] { 4, 8 };
			
			foreach (int row in rows)
			{
				// Horizontal dividers between row groups: row 4 gives y = 4 + 80 = 84, and row 8
				// gives y = 8 + 160 = 168.
				y			  = SPACE * (row / 4) + ROWSIZE * row;
				e.Graphics.DrawLine(Pens.Gray, SPACE, y, k - SPACE, y);
				e.Graphics.DrawLine(Pens.Gray, k + SPACE, y, fPanel.ClientSize.Width - SPACE, y);
			} // foreach

			// The highlight is drawn last so that a full repaint does not wipe out the hovered
			// cell.
			DrawNoneLabel(false);
			DrawSelection(fSelected);
		}

		/// <summary>
		/// A click with a hovered cell stores that cell's fMap value, which is 80 for the "None"
		/// area. A click with no hovered cell closes the form without setting OK.
		/// </summary>
		private void Panel_Click(object sender, EventArgs e)
		{
			if (fSelected.Y				  != -1)
			{
				fFlag						  = fMap[fSelected.Y][fSelected.X];
				DialogResult				  = DialogResult.OK;
			}

			Close();
		}

		private void Panel_MouseMove(object sender, MouseEventArgs e)
		{
			Point selection					= new Point(-1, -1);

			for (int I = 0; I < ROWS; I++)
			{
				for (int J = 0; J < COLUMNS; J++)
				{
					if (fRectangles[I][J].Contains(e.X, e.Y))
					{
						selection			  = new Point(J, I);
						I					  = ROWS;
						break;
					}
				} // for
			} // for

			// Repaints only when the hovered cell changes, erasing the old highlight before
			// drawing the new one.
			if (selection					  != fSelected)
			{
				HideSelection(fSelected);
				fSelected						  = selection;
				DrawSelection(fSelected);
			}
		}

		private void Panel_MouseLeave(object sender, EventArgs e)
		{
			HideSelection(fSelected);
			fSelected						  = new Point(-1, -1);
		}

		/// <summary>
		/// Paints the cell back to its normal look directly on the panel, outside a Paint event.
		/// Any cell in row 0, columns 5 to 9, stands for the whole merged "None" label.
		/// </summary>
		private void HideSelection(Point selection)
		{
			if (selection.Y					  == -1)
			{
				return;
			} // if

			if (selection.Y					  == 0 && selection.X >= 5 && selection.X <= 9)
			{
				DrawNoneLabel(false);
				return;
			} // if

			using (Graphics Graphics		  = Graphics.FromHwnd(fPanel.Handle))
			{
				Rectangle	dstRect			= fRectangles[selection.Y][selection.X];

				Graphics.FillRectangle(Brushes.White, dstRect);
				Graphics.DrawRectangle(Pens.White, dstRect);

				int			Src				= fMap[selection.Y][selection.X];

				if (Src						!= 80)
				{
					dstRect.Inflate(-(SPACE / 2), -(SPACE / 2));
					Graphics.DrawImage(FlagImages.GetImage(Src), dstRect);
				} // if
			} // using
		}

		/// <summary>
		/// Mirror of HideSelection: fills the cell with the system Info colour and a Highlight
		/// border, then redraws its icon.
		/// </summary>
		private void DrawSelection(Point selection)
		{
			if (selection.Y					  == -1)
			{
				return;
			} // if

			if (selection.Y					  == 0 && selection.X >= 5 && selection.X <= 9)
			{
				DrawNoneLabel(true);
				return;
			} // if

			using (Graphics Graphics		  = Graphics.FromHwnd(fPanel.Handle))
			{
				Rectangle	dstRect			= fRectangles[selection.Y][selection.X];

				Graphics.FillRectangle(SystemBrushes.Info, dstRect);
				Graphics.DrawRectangle(SystemPens.Highlight, dstRect);

				int			Src				= fMap[selection.Y][selection.X];

				if (Src						!= -1)
				{
					dstRect.Inflate(-(SPACE / 2), -(SPACE / 2));
					Graphics.DrawImage(FlagImages.GetImage(Src), dstRect);
				} // if
			} // using
		}

		#region Windows Designer Generated Code
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ChooseFlag));
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "ChooseFlag";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			
		}
		#endregion

		private void DrawNoneLabel(bool selected)
		{
			Color	foreColor		= Color.Black;
			Color	backColor		= Color.White;
			Color	borderColor		= Color.White;

			if (selected)
			{
				backColor			  = Color.FromKnownColor(KnownColor.Info);
				borderColor			  = Color.FromKnownColor(KnownColor.Highlight);
			} // if

			using (Graphics Graphics		  = Graphics.FromHwnd(fPanel.Handle))
			{
				// Union of the cells in columns 5 and 9 of row 0 spans x 106 to 206, covering all
				// five merged cells.
				Rectangle unionRect			= Rectangle.Union(fRectangles[0][5], fRectangles[0][9]);

				Graphics.FillRectangle(new SolidBrush(backColor), unionRect);
				Graphics.DrawRectangle(new Pen(borderColor), unionRect);
				StringFormat	format	  = new StringFormat();
				format.Alignment= StringAlignment.Center;
				format.LineAlignment= StringAlignment.Center;
				Graphics.DrawString("None", new Font("Arial", 8), new SolidBrush(foreColor), unionRect, format);
			} // using

		}
	}
}
