/*
 * Shows a dialog for choosing a shape's line and fill colours, editing the Format object the
 * caller assigns. On load, each colour button gets a swatch of the current colour, or a
 * transparent one if the colour is not valid, and then the format's flags are reset. Clicking a
 * button opens a ChooseColor popup that uses the shared Colors collection. Confirming the popup
 * writes the chosen colour into the format and redraws that button's swatch.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace Garviria.Ink.Dialogs 
{
  public class FormatShape : System.Windows.Forms.Form
  {
    private ColorCollection fColors;
    private Format fFormat = new Format();
    private System.Windows.Forms.Button fOK;
    private System.Windows.Forms.Button fCancel;
    private System.Windows.Forms.Label fLineColorLabel;
    private System.Windows.Forms.Label fFillColorLabel;
    private System.Windows.Forms.Button fLineColorButton;
    private System.Windows.Forms.Button fFillColorButton;
    public FormatShape()
    {
      InitializeComponent();
      fColors = new ColorCollection();
    }

    /// <summary>
    /// The click handlers write into this same object, so the caller reads its edits from whatever
    /// Format it assigned.
    /// </summary>
    public Format Format {
      get {return fFormat;}
      set {fFormat = value;}
    }

    /// <summary>
    /// The same collection is handed to every colour popup this dialog opens.
    /// </summary>
    public ColorCollection Colors {
      get {return fColors;}
      set {fColors = value;}
    }

    private void InitializeComponent() {
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof (FormatShape));
      this.fLineColorLabel = new System.Windows.Forms.Label();
      this.fOK = new System.Windows.Forms.Button();
      this.fCancel = new System.Windows.Forms.Button();
      this.fFillColorLabel = new System.Windows.Forms.Label();
      this.fLineColorButton = new System.Windows.Forms.Button();
      this.fFillColorButton = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // fLineColorLabel
      // 
      this.fLineColorLabel.AccessibleDescription = ((string)(resources.GetObject("fLineColorLabel.AccessibleDescription")));
      this.fLineColorLabel.AccessibleName = ((string)(resources.GetObject("fLineColorLabel.AccessibleName")));
      this.fLineColorLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fLineColorLabel.Anchor")));
      this.fLineColorLabel.AutoSize = ((bool)(resources.GetObject("fLineColorLabel.AutoSize")));
      this.fLineColorLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fLineColorLabel.Dock")));
      this.fLineColorLabel.Enabled = ((bool)(resources.GetObject("fLineColorLabel.Enabled")));
      this.fLineColorLabel.Font = ((System.Drawing.Font)(resources.GetObject("fLineColorLabel.Font")));
      this.fLineColorLabel.Image = ((System.Drawing.Image)(resources.GetObject("fLineColorLabel.Image")));
      this.fLineColorLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLineColorLabel.ImageAlign")));
      this.fLineColorLabel.ImageIndex = ((int)(resources.GetObject("fLineColorLabel.ImageIndex")));
      this.fLineColorLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fLineColorLabel.ImeMode")));
      this.fLineColorLabel.Location = ((System.Drawing.Point)(resources.GetObject("fLineColorLabel.Location")));
      this.fLineColorLabel.Name = "fLineColorLabel";
      this.fLineColorLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fLineColorLabel.RightToLeft")));
      this.fLineColorLabel.Size = ((System.Drawing.Size)(resources.GetObject("fLineColorLabel.Size")));
      this.fLineColorLabel.TabIndex = ((int)(resources.GetObject("fLineColorLabel.TabIndex")));
      this.fLineColorLabel.Text = resources.GetString("fLineColorLabel.Text");
      this.fLineColorLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLineColorLabel.TextAlign")));
      this.fLineColorLabel.Visible = ((bool)(resources.GetObject("fLineColorLabel.Visible")));
      // 
      // fOK
      // 
      this.fOK.AccessibleDescription = ((string)(resources.GetObject("fOK.AccessibleDescription")));
      this.fOK.AccessibleName = ((string)(resources.GetObject("fOK.AccessibleName")));
      this.fOK.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fOK.Anchor")));
      this.fOK.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fOK.BackgroundImage")));
      this.fOK.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.fOK.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fOK.Dock")));
      this.fOK.Enabled = ((bool)(resources.GetObject("fOK.Enabled")));
      this.fOK.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fOK.FlatStyle")));
      this.fOK.Font = ((System.Drawing.Font)(resources.GetObject("fOK.Font")));
      this.fOK.Image = ((System.Drawing.Image)(resources.GetObject("fOK.Image")));
      this.fOK.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fOK.ImageAlign")));
      this.fOK.ImageIndex = ((int)(resources.GetObject("fOK.ImageIndex")));
      this.fOK.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fOK.ImeMode")));
      this.fOK.Location = ((System.Drawing.Point)(resources.GetObject("fOK.Location")));
      this.fOK.Name = "fOK";
      this.fOK.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fOK.RightToLeft")));
      this.fOK.Size = ((System.Drawing.Size)(resources.GetObject("fOK.Size")));
      this.fOK.TabIndex = ((int)(resources.GetObject("fOK.TabIndex")));
      this.fOK.Text = resources.GetString("fOK.Text");
      this.fOK.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fOK.TextAlign")));
      this.fOK.Visible = ((bool)(resources.GetObject("fOK.Visible")));
      // 
      // fCancel
      // 
      this.fCancel.AccessibleDescription = ((string)(resources.GetObject("fCancel.AccessibleDescription")));
      this.fCancel.AccessibleName = ((string)(resources.GetObject("fCancel.AccessibleName")));
      this.fCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fCancel.Anchor")));
      this.fCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fCancel.BackgroundImage")));
      this.fCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.fCancel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fCancel.Dock")));
      this.fCancel.Enabled = ((bool)(resources.GetObject("fCancel.Enabled")));
      this.fCancel.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fCancel.FlatStyle")));
      this.fCancel.Font = ((System.Drawing.Font)(resources.GetObject("fCancel.Font")));
      this.fCancel.Image = ((System.Drawing.Image)(resources.GetObject("fCancel.Image")));
      this.fCancel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCancel.ImageAlign")));
      this.fCancel.ImageIndex = ((int)(resources.GetObject("fCancel.ImageIndex")));
      this.fCancel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fCancel.ImeMode")));
      this.fCancel.Location = ((System.Drawing.Point)(resources.GetObject("fCancel.Location")));
      this.fCancel.Name = "fCancel";
      this.fCancel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fCancel.RightToLeft")));
      this.fCancel.Size = ((System.Drawing.Size)(resources.GetObject("fCancel.Size")));
      this.fCancel.TabIndex = ((int)(resources.GetObject("fCancel.TabIndex")));
      this.fCancel.Text = resources.GetString("fCancel.Text");
      this.fCancel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCancel.TextAlign")));
      this.fCancel.Visible = ((bool)(resources.GetObject("fCancel.Visible")));
      // 
      // fFillColorLabel
      // 
      this.fFillColorLabel.AccessibleDescription = ((string)(resources.GetObject("fFillColorLabel.AccessibleDescription")));
      this.fFillColorLabel.AccessibleName = ((string)(resources.GetObject("fFillColorLabel.AccessibleName")));
      this.fFillColorLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFillColorLabel.Anchor")));
      this.fFillColorLabel.AutoSize = ((bool)(resources.GetObject("fFillColorLabel.AutoSize")));
      this.fFillColorLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFillColorLabel.Dock")));
      this.fFillColorLabel.Enabled = ((bool)(resources.GetObject("fFillColorLabel.Enabled")));
      this.fFillColorLabel.Font = ((System.Drawing.Font)(resources.GetObject("fFillColorLabel.Font")));
      this.fFillColorLabel.Image = ((System.Drawing.Image)(resources.GetObject("fFillColorLabel.Image")));
      this.fFillColorLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFillColorLabel.ImageAlign")));
      this.fFillColorLabel.ImageIndex = ((int)(resources.GetObject("fFillColorLabel.ImageIndex")));
      this.fFillColorLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFillColorLabel.ImeMode")));
      this.fFillColorLabel.Location = ((System.Drawing.Point)(resources.GetObject("fFillColorLabel.Location")));
      this.fFillColorLabel.Name = "fFillColorLabel";
      this.fFillColorLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFillColorLabel.RightToLeft")));
      this.fFillColorLabel.Size = ((System.Drawing.Size)(resources.GetObject("fFillColorLabel.Size")));
      this.fFillColorLabel.TabIndex = ((int)(resources.GetObject("fFillColorLabel.TabIndex")));
      this.fFillColorLabel.Text = resources.GetString("fFillColorLabel.Text");
      this.fFillColorLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFillColorLabel.TextAlign")));
      this.fFillColorLabel.Visible = ((bool)(resources.GetObject("fFillColorLabel.Visible")));
      // 
      // fLineColorButton
      // 
      this.fLineColorButton.AccessibleDescription = ((string)(resources.GetObject("fLineColorButton.AccessibleDescription")));
      this.fLineColorButton.AccessibleName = ((string)(resources.GetObject("fLineColorButton.AccessibleName")));
      this.fLineColorButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fLineColorButton.Anchor")));
      this.fLineColorButton.BackColor = System.Drawing.SystemColors.Control;
      this.fLineColorButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fLineColorButton.BackgroundImage")));
      this.fLineColorButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fLineColorButton.Dock")));
      this.fLineColorButton.Enabled = ((bool)(resources.GetObject("fLineColorButton.Enabled")));
      this.fLineColorButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fLineColorButton.FlatStyle")));
      this.fLineColorButton.Font = ((System.Drawing.Font)(resources.GetObject("fLineColorButton.Font")));
      this.fLineColorButton.Image = ((System.Drawing.Image)(resources.GetObject("fLineColorButton.Image")));
      this.fLineColorButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLineColorButton.ImageAlign")));
      this.fLineColorButton.ImageIndex = ((int)(resources.GetObject("fLineColorButton.ImageIndex")));
      this.fLineColorButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fLineColorButton.ImeMode")));
      this.fLineColorButton.Location = ((System.Drawing.Point)(resources.GetObject("fLineColorButton.Location")));
      this.fLineColorButton.Name = "fLineColorButton";
      this.fLineColorButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fLineColorButton.RightToLeft")));
      this.fLineColorButton.Size = ((System.Drawing.Size)(resources.GetObject("fLineColorButton.Size")));
      this.fLineColorButton.TabIndex = ((int)(resources.GetObject("fLineColorButton.TabIndex")));
      this.fLineColorButton.Text = resources.GetString("fLineColorButton.Text");
      this.fLineColorButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLineColorButton.TextAlign")));
      this.fLineColorButton.Visible = ((bool)(resources.GetObject("fLineColorButton.Visible")));
      this.fLineColorButton.Click += new System.EventHandler(this.LineColorButton_Click);
      // 
      // fFillColorButton
      // 
      this.fFillColorButton.AccessibleDescription = ((string)(resources.GetObject("fFillColorButton.AccessibleDescription")));
      this.fFillColorButton.AccessibleName = ((string)(resources.GetObject("fFillColorButton.AccessibleName")));
      this.fFillColorButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFillColorButton.Anchor")));
      this.fFillColorButton.BackColor = System.Drawing.SystemColors.Control;
      this.fFillColorButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fFillColorButton.BackgroundImage")));
      this.fFillColorButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFillColorButton.Dock")));
      this.fFillColorButton.Enabled = ((bool)(resources.GetObject("fFillColorButton.Enabled")));
      this.fFillColorButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fFillColorButton.FlatStyle")));
      this.fFillColorButton.Font = ((System.Drawing.Font)(resources.GetObject("fFillColorButton.Font")));
      this.fFillColorButton.Image = ((System.Drawing.Image)(resources.GetObject("fFillColorButton.Image")));
      this.fFillColorButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFillColorButton.ImageAlign")));
      this.fFillColorButton.ImageIndex = ((int)(resources.GetObject("fFillColorButton.ImageIndex")));
      this.fFillColorButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFillColorButton.ImeMode")));
      this.fFillColorButton.Location = ((System.Drawing.Point)(resources.GetObject("fFillColorButton.Location")));
      this.fFillColorButton.Name = "fFillColorButton";
      this.fFillColorButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFillColorButton.RightToLeft")));
      this.fFillColorButton.Size = ((System.Drawing.Size)(resources.GetObject("fFillColorButton.Size")));
      this.fFillColorButton.TabIndex = ((int)(resources.GetObject("fFillColorButton.TabIndex")));
      this.fFillColorButton.Text = resources.GetString("fFillColorButton.Text");
      this.fFillColorButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFillColorButton.TextAlign")));
      this.fFillColorButton.Visible = ((bool)(resources.GetObject("fFillColorButton.Visible")));
      this.fFillColorButton.Click += new System.EventHandler(this.FillColorButton_Click);
      // 
      // FormatShape
      // 
      this.AcceptButton = this.fOK;
      this.AccessibleDescription = ((string)(resources.GetObject("$this.AccessibleDescription")));
      this.AccessibleName = ((string)(resources.GetObject("$this.AccessibleName")));
      this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
      this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
      this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
      this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
      this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
      this.CancelButton = this.fCancel;
      this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
      this.ControlBox = false;
      this.Controls.Add(this.fFillColorButton);
      this.Controls.Add(this.fLineColorButton);
      this.Controls.Add(this.fFillColorLabel);
      this.Controls.Add(this.fOK);
      this.Controls.Add(this.fCancel);
      this.Controls.Add(this.fLineColorLabel);
      this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
      this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
      this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
      this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
      this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
      this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
      this.Name = "FormatShape";
      this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
      this.ShowInTaskbar = false;
      this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
      this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
      this.Text = resources.GetString("$this.Text");
      this.Load += new System.EventHandler(this.FormatShape_Load);
      this.ResumeLayout(false);
    }

    private void LineColorButton_Click(object sender, System.EventArgs e)
    {
      ChooseColor dlg = new ChooseColor();
      dlg.Colors = fColors;
      // Places the popup at the button's bottom-left corner, converted to screen coordinates.
      Point point = fLineColorButton.PointToScreen(new Point(0, fLineColorButton.Height));
      if (dlg.ShowPopup(point) == DialogResult.OK) {
        fFormat.Color = dlg.Color;
        UpdateColorButton(fLineColorButton, dlg.Color);
      }
    }

    private void FillColorButton_Click(object sender, System.EventArgs e)
    {
      ChooseColor dlg = new ChooseColor();
      dlg.Colors = fColors;
      // Only the fill picker offers a "none" choice.
      dlg.AllowNone = true;
      Point point = fFillColorButton.PointToScreen(new Point(0, fLineColorButton.Height));
      if (dlg.ShowPopup(point) == DialogResult.OK) {
        fFormat.FillColor = dlg.Color;
        UpdateColorButton(fFillColorButton, dlg.Color);
      }
    }

    /// <summary>
    /// Draws a 32x16 image: a 20x14 colour box with a light gray border, and a small black triangle
    /// centred at (28,7). An empty colour is drawn as Transparent.
    /// </summary>
    private void UpdateColorButton(Button button, Color color)
    {
      Bitmap bmp = new Bitmap(32, 16);
      if (color.IsEmpty) {
        color = Color.Transparent;
      }
      using (Graphics vg = Graphics.FromImage(bmp)) {
        vg.PageUnit = GraphicsUnit.Pixel;
        vg.FillRectangle(Brushes.Transparent, 0, 0, 32, 14);

        Rectangle rect = new Rectangle(0, 0, 20, 14);
        SolidBrush brush = new SolidBrush(color);
        vg.FillRectangle(brush, rect);
        vg.DrawRectangle(Pens.LightGray, rect);
        Point pos = new Point(28, 7);
        Point[] triangle = {new Point(pos.X - 2, pos.Y - 1),
                             new Point(pos.X + 2, pos.Y - 1),
                             new Point(pos.X, pos.Y + 1)};
        vg.FillPolygon(Brushes.Black, triangle);
        vg.DrawPolygon(Pens.Black, triangle);
      }

      button.Image = bmp;
    }

    private void FormatShape_Load(object sender, System.EventArgs e)
    {
      if (!fFormat.ColorValid)
        UpdateColorButton(fLineColorButton, Color.Empty);
      else
        UpdateColorButton(fLineColorButton, fFormat.Color);
      if (!fFormat.FillColorValid)
        UpdateColorButton(fFillColorButton, Color.Empty);
      else
        UpdateColorButton(fFillColorButton, fFormat.FillColor);

      // Runs only after ColorValid and FillColorValid have been read to draw the swatches.
      fFormat.ResetFlags();
    }
  }
}
