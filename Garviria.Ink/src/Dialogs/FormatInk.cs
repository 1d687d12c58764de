using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using Microsoft.Ink;

namespace Garviria.Ink.Dialogs
{
	public partial class FormatInk : System.Windows.Forms.Form
	{

        private WritingInstruments fPens;
        private ColorCollection fColors;
        private bool fUsePens = true;
        private Format fFormat = new Format();

        public FormatInk()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            //Create a new Collection of colors that the user can pick from.
            this.fColors = new ColorCollection();
        }

        /// <summary>
        /// Gets or sets the formatting information.
        /// </summary>
        public Format Format
        {
            get { return fFormat; }
            set { fFormat = value; }
        }


        /// <summary>
        /// Gets or sets the collection of pens and highlighters.
        /// </summary>
        public WritingInstruments WritingInstruments
        {
            get { return fPens; }
            set { fPens = value; }
        }


        /// <summary>
        /// Gets or sets the collection of available colors for the user to choose from.
        /// </summary>
        public ColorCollection Colors
        {
            get { return fColors; }
            set { fColors = value; }
        }

        /// <summary>
        /// Gets or sets a value indicating which collection of pens or highlighters to display for the user.
        /// </summary>
        /// <value>False when displaying highlighters and true when displaying pens.</value>
        public bool UsePens
        {
            get { return fUsePens; }
            set { fUsePens = value; }
        }

        /// <summary>
        /// Handles the Load event of the FormatInk control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void FormatInk_Load(System.Object sender, System.EventArgs e)
        {
            // Without a collection of writing instruments there are no presets, so the preset
            // option is turned off and only custom settings can be used.
            if (fPens == null)
            {
                fPen.Enabled = false;
            }
            else
            {
                fPenCombo.Items.Clear();
                if (fUsePens)
                {
                    //Fill the combo box with the set of available pens.
                    foreach (PenMode penMode in fPens.Pens)
                    {
                        fPenCombo.Items.Add(penMode.GetDisplayName());
                    }
                }
                else
                {
                    foreach (HighlighterMode highlighterMode in fPens.Highlighters)
                    {
                        fPenCombo.Items.Add(highlighterMode.GetDisplayName());
                    }
                }
                //Start with the first pen already selected
                fPenCombo.SelectedIndex = 0;
            }

            fThickness.Items.Clear();
            if (fUsePens)
            {
                //Add the set of pen widths to the width combo box
                for (int i = 0; i < 9; i++)
                    fThickness.Items.Add(PenWidth.GetInfoByIndex(i).Name);
            }
            else
            {
                //Add the set of highlighter widths to the width combo box
                for (int i = 0; i < 5; i++)
                    fThickness.Items.Add(HighlighterWidth.GetInfoByIndex(i).Name);
            }

            //Setup the custom formatting options.
            if (!fFormat.ColorValid) UpdateColorButton(fColorButton, Color.Empty);
            else UpdateColorButton(fColorButton, fFormat.Color);
            // A setting that is not valid, for example when the selection mixes formats, is shown
            // as Indeterminate rather than a guessed value.
            if (fFormat.BoldValid) fBold.Checked = fFormat.Bold;
            else fBold.CheckState = CheckState.Indeterminate;
            if (fFormat.ItalicValid) fItalic.Checked = fFormat.Italic;
            else fItalic.CheckState = CheckState.Indeterminate;
            if (fFormat.SizeValid)
            {
                // The stored height must match one of the listed widths, because its Index is used
                // directly as the combo selection.
                if (fUsePens) fThickness.SelectedIndex = PenWidth.GetInfoByHeight(fFormat.Size.Height).Index;
                else fThickness.SelectedIndex = HighlighterWidth.GetInfoByHeight(fFormat.Size.Height).Index;
            }
            if (fFormat.PenTipValid) fTipCombo.SelectedIndex = fFormat.PenTip == PenTip.Rectangle ? 0 : 1;

            // The validity flags are cleared after the controls are filled, so only the settings
            // the user changes from here on count as set. Calling this earlier would drop the
            // Indeterminate states that the checks above depend on.
            fFormat.ResetFlags();
        }

        /// <summary>
        /// Updates the color button to show the currently selected color.
        /// </summary>
        /// <param name="button">The button to update.</param>
        /// <param name="color">The selected color.</param>
        private void UpdateColorButton(Button button, Color color)
        {
            Bitmap bitmap=new Bitmap(32,16);

            // An empty colour, meaning none or mixed, is drawn as a transparent swatch.
            if (color.IsEmpty) color=Color.Transparent;

            using (Graphics graphics=Graphics.FromImage(bitmap))
            {
                graphics.PageUnit=GraphicsUnit.Pixel;

                //Fill the background
                graphics.FillRectangle(Brushes.Transparent,0,0,32,14);

                // draw the rectangle that represents the color of the pen
                Rectangle rectangle=new Rectangle(0,0,20,14);
                SolidBrush brush=new SolidBrush(color);
                graphics.FillRectangle(brush,rectangle);   
                graphics.DrawRectangle(Pens.LightGray,rectangle);

                // draw a triangle that represents an arrow that would be used in an open dialog box
                Point p=new Point(28,7);
                // This small triangle sits at the right of the 32x16 image, to the right of the
                // 20x14 swatch.
                Point[] points= {new Point(p.X-2,p.Y-1),new Point(p.X+2,p.Y-1),new Point(p.X,p.Y+1)};
                graphics.FillPolygon(Brushes.Black,points);
                graphics.DrawPolygon(Pens.Black,points);
            }

            button.Image=bitmap;
        }

        /// <summary>
        /// Handles the Click event of the ColorButton control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void ColorButtonClick(object sender, System.EventArgs e)
        {
            //Show the popup to the user.
            ChooseColor popUp=new ChooseColor();
            popUp.Colors=fColors;
            // The popup opens just below the button, at its bottom-left corner in screen
            // coordinates.
            Point location=fColorButton.PointToScreen(new Point(0,fColorButton.Height));

            if (popUp.ShowPopup(location)==DialogResult.OK)
            {
                //Update the color for drawing and update the button.
                fFormat.Color=popUp.Color;
                UpdateColorButton(fColorButton,fFormat.Color);
            }
        }

        /// <summary>
        /// Handles the Click event of the Bold control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fBold_Click(System.Object sender, System.EventArgs e)
        {
            // AutoCheck is off, so the state is set here by hand. A click on an indeterminate box
            // always makes it Checked and never cycles back to Indeterminate.
            if (fBold.CheckState==CheckState.Indeterminate)
            {
                fBold.CheckState=CheckState.Checked;
            }
            else
            {
                fBold.CheckState=(fBold.Checked?CheckState.Unchecked:CheckState.Checked);
            }

            fFormat.Bold=fBold.Checked;
        }

        /// <summary>
        /// Handles the Click event of the Italic control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fItalic_Click(System.Object sender, System.EventArgs e)
        {
            // This works the same way as Bold: AutoCheck is off, and Indeterminate always goes to
            // Checked.
            if (fItalic.CheckState==CheckState.Indeterminate)
            {
                fItalic.CheckState=CheckState.Checked;
            }
            else
            {
                fItalic.CheckState=(fItalic.Checked?CheckState.Unchecked:CheckState.Checked);
            }

            fFormat.Italic=fItalic.Checked;
        }

        /// <summary>
        /// Handles the CheckedChanged event of the fPen control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fPen_CheckedChanged(object sender, System.EventArgs e)
        {
            // The preset list is only usable while the preset option is selected.
            fPenCombo.Enabled=fPen.Checked;
        }

        /// <summary>
        /// Handles the CheckedChanged event of the fCustom control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fCustom_CheckedChanged(object sender, System.EventArgs e)
        {
            // The custom settings are only editable while the custom option is selected, which is
            // the designer's default.
            fGroup.Enabled=fCustom.Checked;
        }

        /// <summary>
        /// Handles the Click event of the fOK control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fOK_Click(object sender, System.EventArgs e)
        {
            // A preset replaces colour, tip and size with that instrument's attributes and clears
            // bold and italic. In custom mode the Format already holds the edits made in the
            // handlers.
            if (fPen.Checked)
            {
                fFormat.Bold=false;
                fFormat.Italic=false;

                WritingInstrumentMode mode;
                // The combo lists Pens or Highlighters depending on UsePens, so its index points
                // into the same collection that Load used to fill it.
                if (this.fUsePens) mode = fPens.Pens[fPenCombo.SelectedIndex];
                else mode = fPens.Highlighters[fPenCombo.SelectedIndex];
                fFormat.Color = mode.Attributes.Color;
                fFormat.PenTip = mode.Attributes.PenTip;
                fFormat.Size = mode.Size;
            }
        }

        /// <summary>
        /// Fires when the user selects a new value from the thickness list.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fThickness_SelectionChangeCommitted(object sender, EventArgs e)
        {
            //Set the current default tip to whatever is selected.
            if (!fFormat.PenTipValid)
            {
                fFormat.PenTipValid=true;
                fTipCombo.SelectedIndex=(fFormat.PenTip==PenTip.Rectangle?0:1);
            }

            int height=0;
            if (this.fUsePens) height=PenWidth.GetInfoByIndex(fThickness.SelectedIndex).Height;
            else height=HighlighterWidth.GetInfoByIndex(fThickness.SelectedIndex).Height;

            // A ball tip gets a square size and a rectangle tip gets half the width of its height.
            // For example, height 8 gives 8x8 for a ball tip and 4x8 for a rectangle tip. Integer
            // division makes height 5 give 2x5.
            if (fFormat.PenTip==PenTip.Ball) fFormat.Size=new System.Drawing.Size(height,height);
            else fFormat.Size=new System.Drawing.Size(height/2,height);
        }

        /// <summary>
        /// Fires when the user selects a new value from the tip list.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void fTipCombo_SelectionChangeCommitted(object sender, EventArgs e)
        {
            //Set the current default width to whatever is selected.
            if (!fFormat.SizeValid)
            {
                fFormat.SizeValid=true;
                if (fUsePens) fThickness.SelectedIndex=PenWidth.GetInfoByHeight(fFormat.Size.Height).Index;
                else fThickness.SelectedIndex=HighlighterWidth.GetInfoByHeight(fFormat.Size.Height).Index;
            }

            fFormat.PenTip=(fTipCombo.SelectedIndex==0?PenTip.Rectangle:PenTip.Ball);

            // The width is rebuilt from the current height, so switching from rectangle to ball
            // turns 4x8 into 8x8, and switching back gives 4x8 again.
            int height=fFormat.Size.Height;
            if (fFormat.PenTip==PenTip.Ball) fFormat.Size=new System.Drawing.Size(height,height);
            else fFormat.Size=new System.Drawing.Size(height/2,height);
        }

    }
}
