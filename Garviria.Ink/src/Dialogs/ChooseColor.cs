/*
 * Shows a borderless popup grid of color swatches, optionally topped by a None row and ended by a
 * More Colors row. On Load the form sizes itself and builds two parallel jagged arrays:
 * fRectangles holds each cell's bounds, and fMap holds each cell's color index or the NONE or MORE
 * sentinel. Painting, hit testing and clicks all walk these arrays. fSelected holds the hovered
 * cell as (column, row), with (-1, -1) meaning none. ShowPopup pumps messages until focus leaves
 * the form, and a click sets Color and DialogResult before closing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;

namespace Garviria.Ink.Dialogs
{
	/// <summary>
	/// Popup window for choosing a color.
	/// </summary>
	public class ChooseColor : System.Windows.Forms.Form
	{
		private Point					fLocation;
		private System.Windows.Forms.Panel fPanel;

		//Layout of colors.
		private static int				SQUARESIZE = 16;
		private static int				SPACE = 4;
		private static int				ROWSIZE = SQUARESIZE + SPACE;

		//Enumeration of the optional squares.
		private static int				NONE = -1;
		private static int				MORE = -2;

		//State for the control.
		private Point					fSelected;
		private int						fRows;
		private int						fColumns;
		private bool					fAllowNone;
		private Rectangle[][]			fRectangles;
		private int[][]					fMap;
		private ColorCollection			fColors = new ColorCollection();
		private Color					fCurrentColor = Color.Empty;
		private bool					fAllowMore = true;

		public ChooseColor()
		{
			InitializeComponent();

			// The swatch grid is fixed at 4 by 4, so only the first 16 entries of Colors are ever
			// shown.
			fRows = 4;
			fColumns = 4;
			fColors = new ColorCollection();
			fSelected = new Point(-1, -1);
		}

		
		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.fPanel = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// fPanel
			// 
			this.fPanel.BackColor = System.Drawing.Color.White;
			this.fPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.fPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fPanel.Location = new System.Drawing.Point(0, 0);
			this.fPanel.Name = "fPanel";
			this.fPanel.Size = new System.Drawing.Size(88, 112);
			this.fPanel.TabIndex = 0;
			this.fPanel.Click += new System.EventHandler(this.fPanel_Click);
			this.fPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.fPanel_Paint);
			this.fPanel.MouseMove += new System.Windows.Forms.MouseEventHandler(this.fPanel_MouseMove);
			this.fPanel.MouseLeave += new System.EventHandler(this.fPanel_MouseLeave);
			// 
			// ChooseColor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(88, 112);
			this.ControlBox = false;
			this.Controls.Add(this.fPanel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
			this.MaximizeBox = false;
			this.Name = "ChooseColor";
			this.ShowInTaskbar = false;
			this.Text = "ColorPicker";
			this.Load += new System.EventHandler(this.ColorPicker_Load);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Set Colors, AllowNone and AllowMore before calling, because the Load event raised by
		/// Show reads them to build the layout. The loop polls every 100 ms with DoEvents. It
		/// returns whatever DialogResult the click handler left, or None if focus was lost without
		/// a choice.
		/// </summary>
		public DialogResult ShowPopup(Point location)
		{
			fLocation = location;
			this.DialogResult = DialogResult.None;
			this.Show();

			while(this.ContainsFocus)
			{
				Application.DoEvents();
				Thread.Sleep(100);
			}

			this.Close();
			return(this.DialogResult);
		}

		#region Public properties
		public Color Color
		{
			get
			{
				return(fCurrentColor);
			}

			set
			{
				fCurrentColor = value;
			}
		}

		public bool AllowMore
		{
			get
			{
				return(fAllowMore);
			}

			set
			{
				fAllowMore = value;
			}
		}

		public bool AllowNone
		{
			get
			{
				return(fAllowNone);
			}

			set
			{
				fAllowNone = value;
			}
		}

		public ColorCollection Colors
		{
			get
			{
				return(fColors);
			}

			set
			{
				fColors = value;
			}
		}
		#endregion

		#region Private methods
		private void fPanel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// fRectangles is only built in ColorPicker_Load, so painting relies on Load having run
			// first; cells whose index is beyond the collection draw as white.
			for(int ixRow = 0; ixRow < fRectangles.Length; ixRow++)
			{
				for(int ixColumn = 0; ixColumn < fRectangles[ixRow].Length; ixColumn++)
				{
					int		ixColor = fMap[ixRow][ixColumn];

					if(ixColor == NONE)
					{
						DrawString("None", false, fRectangles[ixRow][ixColumn]);
					}
					else if(ixColor == MORE)
					{
						DrawString("More Colors...", false, fRectangles[ixRow][ixColumn]);
					}
					else
					{
						Color		color = Color.White;
						if(fColors != null && ixColor < fColors.Count)
						{
							color = fColors[ixColor];
						}

						Rectangle	rect = fRectangles[ixRow][ixColumn];

						e.Graphics.DrawRectangle(Pens.White, rect);
						// Shrinks the cell by half the spacing on each side, so a 20-pixel cell
						// gets a 16-pixel swatch inset by 2.
						rect.Inflate(-SPACE / 2, -SPACE / 2);
						SolidBrush	brush = new SolidBrush(color);
						e.Graphics.FillRectangle(brush, rect);
						e.Graphics.DrawRectangle(Pens.Gray, rect);
					}
				}
			}

			if(fAllowNone)
			{
				// Separator under the None row, at y = ROWSIZE + SPACE = 24, inside the gap
				// between that row's bottom at 22 and the first color row at 26.
				e.Graphics.DrawLine(Pens.Black, SPACE, ROWSIZE + SPACE, fPanel.ClientSize.Width - SPACE, ROWSIZE + SPACE);
			}
			
			if(fAllowMore)
			{
				e.Graphics.DrawLine(Pens.Black, SPACE, fPanel.ClientSize.Height - ROWSIZE - SPACE, fPanel.ClientSize.Width - SPACE, fPanel.ClientSize.Height - ROWSIZE - SPACE);
			}

			// Redraws the hover highlight, since a repaint draws every cell unselected.
			DrawSelection(fSelected);
		}

		private void ColorPicker_Load(object sender, System.EventArgs e)
		{
			//	Position the window at the right place:

			this.Location = fLocation;

			//	Establish our size based on the rows of colors:

			int		rows = fRows + (fAllowNone ? 1 : 0) + (fAllowMore ? 1 : 0);
			int		additionalControlsForSpacing = 1 + (fAllowNone ? 1 : 0) + (fAllowMore ? 1 : 0);

			// Width is the columns plus one SPACE and 2 for the border; height adds one SPACE per
			// separated block. With 4 by 4 colors and both extra rows, rows = 6, width = 20 * 4 +
			// 4 + 2 = 86 and height = 20 * 6 + 4 * 3 + 2 = 134.
			this.Size = new Size(ROWSIZE * fColumns + SPACE + 2, ROWSIZE * rows + SPACE * additionalControlsForSpacing + 2);

			this.fRectangles = new Rectangle[rows][];
			this.fMap = new int[rows][];

			int		y = SPACE / 2;

			int		ixRow = 0;

			//	Create the None rectangle:

			if(fAllowNone)
			{
				fRectangles[ixRow] = new Rectangle[1];
				fRectangles[ixRow][0] = new Rectangle(SPACE / 2, y, ROWSIZE * fColumns, ROWSIZE);
				fMap[ixRow] = new int[1];
				fMap[ixRow][0] = NONE;

				ixRow++;

				y += ROWSIZE + SPACE;
			}

			//	Create the colors themselves..

			for(int row = 0; row < fRows; row++)
			{
				fRectangles[ixRow] = new Rectangle[fColumns];
				fMap[ixRow] = new int[fColumns];

				for(int column = 0; column < fColumns; column++)
				{
					fRectangles[ixRow][column] = new Rectangle(SPACE / 2 + column * ROWSIZE, y, ROWSIZE, ROWSIZE);
					// Row-major color index: row 1, column 2 maps to 2 + 1 * 4 = 6, whether or not
					// a None row shifts ixRow.
					fMap[ixRow][column] = column + row * fColumns;
				}

				y += ROWSIZE;
				ixRow++;
			}

			//	Create the More button..

			if(fAllowMore)
			{
				fRectangles[ixRow] = new Rectangle[1];
				// Starts one SPACE lower than the last color row ends, leaving a gap for the
				// separator drawn in paint.
				fRectangles[ixRow][0] = new Rectangle(SPACE / 2, y + SPACE, ROWSIZE * fColumns, ROWSIZE);
				fMap[ixRow] = new int[1];
				fMap[ixRow][0] = MORE;
			}
		}

		private void fPanel_Click(object sender, System.EventArgs e)
		{
			// A click outside every cell closes the popup with the DialogResult still None from
			// ShowPopup.
			if(fSelected.Y == -1)
			{
				Close();
			}
			else
			{
				int		ixColor = fMap[fSelected.Y][fSelected.X];

				if(ixColor == MORE)
				{
					ColorDialog		cDialog = new ColorDialog();
					cDialog.FullOpen = true;
					cDialog.AnyColor = true;

					// Fills the dialog's 16 custom color slots from Colors as Win32 color values,
					// padding with white.
					int[]		ints = new int[16];

					for(int ix = 0; ix < 16; ix++)
					{
						if(ix < fColors.Count)
						{
							ints[ix] = ColorTranslator.ToWin32(fColors[ix]);
						}
						else
						{
							ints[ix] = ColorTranslator.ToWin32(Color.White);
						}
					}

					cDialog.CustomColors = ints;
					// The popup closes before the modal dialog opens. Color takes the dialog's
					// color even on Cancel, but only OK adds it to Colors.
					Close();

					this.DialogResult = cDialog.ShowDialog(this.Parent);
					fCurrentColor = cDialog.Color;

					if(this.DialogResult == DialogResult.OK)
					{
						fColors.Add(fCurrentColor);
					}
				}
				else if(ixColor == NONE)
				{
					this.DialogResult = DialogResult.OK;
					fCurrentColor = Color.Empty;
					Close();
				}
				else if(fColors != null && ixColor >= 0 && ixColor < fColors.Count && fColors[ixColor] != Color.Empty)
				{
					// Only an in-range, non-empty swatch counts as a choice; other cells close
					// without setting OK.
					this.DialogResult = DialogResult.OK;
					fCurrentColor = fColors[ixColor];
					Close();
				}
				else
				{
					Close();
				}
			}
		}

		private void fPanel_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			Point	newPoint = new Point(-1, -1);

			for(int ixRow = 0; ixRow < fRectangles.Length; ixRow++)
			{
				for(int ixColumn = 0; ixColumn < fRectangles[ixRow].Length; ixColumn++)
				{
					if(fRectangles[ixRow][ixColumn].Contains(e.X, e.Y))
					{
						newPoint = new Point(ixColumn, ixRow);
						// Forces the outer loop to end as well, so the first matching cell wins.
						ixRow = fRectangles.Length;
						break;
					}
				}
			}

			// Repaints only when the hovered cell changes, erasing the old highlight before
			// drawing the new one.
			if(newPoint != fSelected)
			{
				HideSelection(fSelected);
				fSelected = newPoint;
				DrawSelection(fSelected);
			}
		}

		private void fPanel_MouseLeave(object sender, System.EventArgs e)
		{
			HideSelection(fSelected);
			fSelected = new Point(-1, -1);
		}

		private void HideSelection(Point selection)
		{
			if(selection.Y == -1)
			{
				return;
			}

			// Draws straight onto the panel outside Paint, restoring the unselected look of a
			// white fill and border around the swatch.
			using( Graphics g = Graphics.FromHwnd(fPanel.Handle) )
			{
				int		ixColor = fMap[selection.Y][selection.X];

				if(ixColor == NONE)
				{
					DrawString("None", false, fRectangles[selection.Y][selection.X]);
				}
				else if(ixColor == MORE)
				{
					DrawString("More Colors...", false, fRectangles[selection.Y][selection.X]);
				}
				else
				{
					Rectangle rect = fRectangles[selection.Y][selection.X];
					g.FillRectangle(Brushes.White, rect);
					g.DrawRectangle(Pens.White, rect);
					rect.Inflate(-SPACE / 2, -SPACE / 2);

					Color	color = Color.White;

					if(fColors != null && ixColor < fColors.Count)
					{
						color = fColors[ixColor];
					}

					SolidBrush	brush = new SolidBrush(color);
					g.FillRectangle(brush, rect);
					g.DrawRectangle(Pens.Gray, rect);
				}
			}
		}

		private void DrawSelection(Point selection)
		{
			if(selection.Y == -1)
			{
				return;
			}

			using( Graphics g = Graphics.FromHwnd(fPanel.Handle) )
			{
				int		ixColor = fMap[selection.Y][selection.X];

				if(ixColor == NONE)
				{
					DrawString("None", true, fRectangles[selection.Y][selection.X]);
				}
				else if(ixColor == MORE)
				{
					DrawString("More Colors...", true, fRectangles[selection.Y][selection.X]);
				}
				else
				{
					Rectangle rect = fRectangles[selection.Y][selection.X];
					// The hover look uses the system Info fill and Highlight border behind the
					// same inset swatch.
					g.FillRectangle(SystemBrushes.Info, rect);
					g.DrawRectangle(SystemPens.Highlight, rect);
					rect.Inflate(-SPACE / 2, -SPACE / 2);

					Color		color = Color.White;

					if(fColors != null && ixColor < fColors.Count)
					{
						color = fColors[ixColor];
					}

					SolidBrush	brush = new SolidBrush(color);
					g.FillRectangle(brush, rect);
					g.DrawRectangle(Pens.Gray, rect);
				}
			}
		}

		private void DrawString(string text, bool selected, Rectangle rectangle)
		{
			// Unselected text cells get a white border on white, so only the selected state shows
			// an outline.
			Color		backColor = Color.White;
			Color		foreColor = Color.White;

			if(selected)
			{
				backColor = Color.FromKnownColor(KnownColor.Info);
				foreColor = Color.FromKnownColor(KnownColor.Highlight);
			}

			using( Graphics g = Graphics.FromHwnd(fPanel.Handle) )
			{
				g.FillRectangle(new SolidBrush(backColor), rectangle);
				g.DrawRectangle(new Pen(foreColor), rectangle);
				StringFormat		format = new StringFormat();
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;
				
				Font	font = new Font("Arial", 8);
				g.DrawString(text, font, Brushes.Black, rectangle, format);
			}
		}

		#endregion
	}
}
