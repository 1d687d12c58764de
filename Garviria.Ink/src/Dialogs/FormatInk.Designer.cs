using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace Garviria.Ink.Dialogs
{
	partial class FormatInk : System.Windows.Forms.Form
	{
        private System.Windows.Forms.Button fCancel;
        private System.Windows.Forms.Button fOK;
        private System.Windows.Forms.RadioButton fPen;
        private System.Windows.Forms.RadioButton fCustom;
        private System.Windows.Forms.GroupBox fGroup;
        private System.Windows.Forms.ComboBox fThickness;
        private System.Windows.Forms.Button fColorButton;
        private System.Windows.Forms.Label fLabel3;
        private System.Windows.Forms.Label fLabel2;
        private System.Windows.Forms.CheckBox fBold;
        private System.Windows.Forms.CheckBox fItalic;
        private System.Windows.Forms.ComboBox fPenCombo;
        private System.Windows.Forms.Label fLabel4;
        private System.Windows.Forms.ComboBox fTipCombo;
        /// <summary>
        /// Required method for designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormatInk));
            this.fCancel = new System.Windows.Forms.Button();
            this.fOK = new System.Windows.Forms.Button();
            this.fPen = new System.Windows.Forms.RadioButton();
            this.fCustom = new System.Windows.Forms.RadioButton();
            this.fGroup = new System.Windows.Forms.GroupBox();
            this.fLabel4 = new System.Windows.Forms.Label();
            this.fItalic = new System.Windows.Forms.CheckBox();
            this.fBold = new System.Windows.Forms.CheckBox();
            this.fThickness = new System.Windows.Forms.ComboBox();
            this.fColorButton = new System.Windows.Forms.Button();
            this.fLabel3 = new System.Windows.Forms.Label();
            this.fLabel2 = new System.Windows.Forms.Label();
            this.fTipCombo = new System.Windows.Forms.ComboBox();
            this.fPenCombo = new System.Windows.Forms.ComboBox();
            this.fGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // fCancel
            // 
            this.fCancel.AccessibleDescription = resources.GetString("fCancel.AccessibleDescription");
            this.fCancel.AccessibleName = resources.GetString("fCancel.AccessibleName");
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
            // fOK
            // 
            this.fOK.AccessibleDescription = resources.GetString("fOK.AccessibleDescription");
            this.fOK.AccessibleName = resources.GetString("fOK.AccessibleName");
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
            this.fOK.Click += new System.EventHandler(this.fOK_Click);
            // 
            // fPen
            // 
            this.fPen.AccessibleDescription = resources.GetString("fPen.AccessibleDescription");
            this.fPen.AccessibleName = resources.GetString("fPen.AccessibleName");
            this.fPen.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fPen.Anchor")));
            this.fPen.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fPen.Appearance")));
            this.fPen.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fPen.BackgroundImage")));
            this.fPen.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fPen.CheckAlign")));
            this.fPen.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fPen.Dock")));
            this.fPen.Enabled = ((bool)(resources.GetObject("fPen.Enabled")));
            this.fPen.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fPen.FlatStyle")));
            this.fPen.Font = ((System.Drawing.Font)(resources.GetObject("fPen.Font")));
            this.fPen.Image = ((System.Drawing.Image)(resources.GetObject("fPen.Image")));
            this.fPen.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fPen.ImageAlign")));
            this.fPen.ImageIndex = ((int)(resources.GetObject("fPen.ImageIndex")));
            this.fPen.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fPen.ImeMode")));
            this.fPen.Location = ((System.Drawing.Point)(resources.GetObject("fPen.Location")));
            this.fPen.Name = "fPen";
            this.fPen.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fPen.RightToLeft")));
            this.fPen.Size = ((System.Drawing.Size)(resources.GetObject("fPen.Size")));
            this.fPen.TabIndex = ((int)(resources.GetObject("fPen.TabIndex")));
            this.fPen.Text = resources.GetString("fPen.Text");
            this.fPen.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fPen.TextAlign")));
            this.fPen.Visible = ((bool)(resources.GetObject("fPen.Visible")));
            this.fPen.CheckedChanged += new System.EventHandler(this.fPen_CheckedChanged);
            // 
            // fCustom
            // 
            this.fCustom.AccessibleDescription = resources.GetString("fCustom.AccessibleDescription");
            this.fCustom.AccessibleName = resources.GetString("fCustom.AccessibleName");
            this.fCustom.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fCustom.Anchor")));
            this.fCustom.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fCustom.Appearance")));
            this.fCustom.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fCustom.BackgroundImage")));
            this.fCustom.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCustom.CheckAlign")));
            this.fCustom.Checked = true;
            this.fCustom.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fCustom.Dock")));
            this.fCustom.Enabled = ((bool)(resources.GetObject("fCustom.Enabled")));
            this.fCustom.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fCustom.FlatStyle")));
            this.fCustom.Font = ((System.Drawing.Font)(resources.GetObject("fCustom.Font")));
            this.fCustom.Image = ((System.Drawing.Image)(resources.GetObject("fCustom.Image")));
            this.fCustom.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCustom.ImageAlign")));
            this.fCustom.ImageIndex = ((int)(resources.GetObject("fCustom.ImageIndex")));
            this.fCustom.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fCustom.ImeMode")));
            this.fCustom.Location = ((System.Drawing.Point)(resources.GetObject("fCustom.Location")));
            this.fCustom.Name = "fCustom";
            this.fCustom.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fCustom.RightToLeft")));
            this.fCustom.Size = ((System.Drawing.Size)(resources.GetObject("fCustom.Size")));
            this.fCustom.TabIndex = ((int)(resources.GetObject("fCustom.TabIndex")));
            this.fCustom.TabStop = true;
            this.fCustom.Text = resources.GetString("fCustom.Text");
            this.fCustom.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCustom.TextAlign")));
            this.fCustom.Visible = ((bool)(resources.GetObject("fCustom.Visible")));
            this.fCustom.CheckedChanged += new System.EventHandler(this.fCustom_CheckedChanged);
            // 
            // fGroup
            // 
            this.fGroup.AccessibleDescription = resources.GetString("fGroup.AccessibleDescription");
            this.fGroup.AccessibleName = resources.GetString("fGroup.AccessibleName");
            this.fGroup.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fGroup.Anchor")));
            this.fGroup.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fGroup.BackgroundImage")));
            this.fGroup.Controls.Add(this.fLabel4);
            this.fGroup.Controls.Add(this.fItalic);
            this.fGroup.Controls.Add(this.fBold);
            this.fGroup.Controls.Add(this.fThickness);
            this.fGroup.Controls.Add(this.fColorButton);
            this.fGroup.Controls.Add(this.fLabel3);
            this.fGroup.Controls.Add(this.fLabel2);
            this.fGroup.Controls.Add(this.fTipCombo);
            this.fGroup.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fGroup.Dock")));
            this.fGroup.Enabled = ((bool)(resources.GetObject("fGroup.Enabled")));
            this.fGroup.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.fGroup.Font = ((System.Drawing.Font)(resources.GetObject("fGroup.Font")));
            this.fGroup.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fGroup.ImeMode")));
            this.fGroup.Location = ((System.Drawing.Point)(resources.GetObject("fGroup.Location")));
            this.fGroup.Name = "fGroup";
            this.fGroup.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fGroup.RightToLeft")));
            this.fGroup.Size = ((System.Drawing.Size)(resources.GetObject("fGroup.Size")));
            this.fGroup.TabIndex = ((int)(resources.GetObject("fGroup.TabIndex")));
            this.fGroup.TabStop = false;
            this.fGroup.Text = resources.GetString("fGroup.Text");
            this.fGroup.Visible = ((bool)(resources.GetObject("fGroup.Visible")));
            // 
            // fLabel4
            // 
            this.fLabel4.AccessibleDescription = resources.GetString("fLabel4.AccessibleDescription");
            this.fLabel4.AccessibleName = resources.GetString("fLabel4.AccessibleName");
            this.fLabel4.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fLabel4.Anchor")));
            this.fLabel4.AutoSize = ((bool)(resources.GetObject("fLabel4.AutoSize")));
            this.fLabel4.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fLabel4.Dock")));
            this.fLabel4.Enabled = ((bool)(resources.GetObject("fLabel4.Enabled")));
            this.fLabel4.Font = ((System.Drawing.Font)(resources.GetObject("fLabel4.Font")));
            this.fLabel4.Image = ((System.Drawing.Image)(resources.GetObject("fLabel4.Image")));
            this.fLabel4.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLabel4.ImageAlign")));
            this.fLabel4.ImageIndex = ((int)(resources.GetObject("fLabel4.ImageIndex")));
            this.fLabel4.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fLabel4.ImeMode")));
            this.fLabel4.Location = ((System.Drawing.Point)(resources.GetObject("fLabel4.Location")));
            this.fLabel4.Name = "fLabel4";
            this.fLabel4.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fLabel4.RightToLeft")));
            this.fLabel4.Size = ((System.Drawing.Size)(resources.GetObject("fLabel4.Size")));
            this.fLabel4.TabIndex = ((int)(resources.GetObject("fLabel4.TabIndex")));
            this.fLabel4.Text = resources.GetString("fLabel4.Text");
            this.fLabel4.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLabel4.TextAlign")));
            this.fLabel4.Visible = ((bool)(resources.GetObject("fLabel4.Visible")));
            // 
            // fItalic
            // 
            this.fItalic.AccessibleDescription = resources.GetString("fItalic.AccessibleDescription");
            this.fItalic.AccessibleName = resources.GetString("fItalic.AccessibleName");
            this.fItalic.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fItalic.Anchor")));
            this.fItalic.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fItalic.Appearance")));
            this.fItalic.AutoCheck = false;
            this.fItalic.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fItalic.BackgroundImage")));
            this.fItalic.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fItalic.CheckAlign")));
            this.fItalic.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fItalic.Dock")));
            this.fItalic.Enabled = ((bool)(resources.GetObject("fItalic.Enabled")));
            this.fItalic.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fItalic.FlatStyle")));
            this.fItalic.Font = ((System.Drawing.Font)(resources.GetObject("fItalic.Font")));
            this.fItalic.Image = ((System.Drawing.Image)(resources.GetObject("fItalic.Image")));
            this.fItalic.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fItalic.ImageAlign")));
            this.fItalic.ImageIndex = ((int)(resources.GetObject("fItalic.ImageIndex")));
            this.fItalic.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fItalic.ImeMode")));
            this.fItalic.Location = ((System.Drawing.Point)(resources.GetObject("fItalic.Location")));
            this.fItalic.Name = "fItalic";
            this.fItalic.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fItalic.RightToLeft")));
            this.fItalic.Size = ((System.Drawing.Size)(resources.GetObject("fItalic.Size")));
            this.fItalic.TabIndex = ((int)(resources.GetObject("fItalic.TabIndex")));
            this.fItalic.Text = resources.GetString("fItalic.Text");
            this.fItalic.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fItalic.TextAlign")));
            this.fItalic.Visible = ((bool)(resources.GetObject("fItalic.Visible")));
            this.fItalic.Click += new System.EventHandler(this.fItalic_Click);
            // 
            // fBold
            // 
            this.fBold.AccessibleDescription = resources.GetString("fBold.AccessibleDescription");
            this.fBold.AccessibleName = resources.GetString("fBold.AccessibleName");
            this.fBold.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fBold.Anchor")));
            this.fBold.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fBold.Appearance")));
            this.fBold.AutoCheck = false;
            this.fBold.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fBold.BackgroundImage")));
            this.fBold.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBold.CheckAlign")));
            this.fBold.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fBold.Dock")));
            this.fBold.Enabled = ((bool)(resources.GetObject("fBold.Enabled")));
            this.fBold.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fBold.FlatStyle")));
            this.fBold.Font = ((System.Drawing.Font)(resources.GetObject("fBold.Font")));
            this.fBold.Image = ((System.Drawing.Image)(resources.GetObject("fBold.Image")));
            this.fBold.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBold.ImageAlign")));
            this.fBold.ImageIndex = ((int)(resources.GetObject("fBold.ImageIndex")));
            this.fBold.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fBold.ImeMode")));
            this.fBold.Location = ((System.Drawing.Point)(resources.GetObject("fBold.Location")));
            this.fBold.Name = "fBold";
            this.fBold.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fBold.RightToLeft")));
            this.fBold.Size = ((System.Drawing.Size)(resources.GetObject("fBold.Size")));
            this.fBold.TabIndex = ((int)(resources.GetObject("fBold.TabIndex")));
            this.fBold.Text = resources.GetString("fBold.Text");
            this.fBold.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBold.TextAlign")));
            this.fBold.Visible = ((bool)(resources.GetObject("fBold.Visible")));
            this.fBold.Click += new System.EventHandler(this.fBold_Click);
            // 
            // fThickness
            // 
            this.fThickness.AccessibleDescription = resources.GetString("fThickness.AccessibleDescription");
            this.fThickness.AccessibleName = resources.GetString("fThickness.AccessibleName");
            this.fThickness.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fThickness.Anchor")));
            this.fThickness.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fThickness.BackgroundImage")));
            this.fThickness.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fThickness.Dock")));
            this.fThickness.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.fThickness.Enabled = ((bool)(resources.GetObject("fThickness.Enabled")));
            this.fThickness.Font = ((System.Drawing.Font)(resources.GetObject("fThickness.Font")));
            this.fThickness.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fThickness.ImeMode")));
            this.fThickness.IntegralHeight = ((bool)(resources.GetObject("fThickness.IntegralHeight")));
            this.fThickness.ItemHeight = ((int)(resources.GetObject("fThickness.ItemHeight")));
            this.fThickness.Items.AddRange(new object[] {
            resources.GetString("fThickness.Items"),
            resources.GetString("fThickness.Items1"),
            resources.GetString("fThickness.Items2"),
            resources.GetString("fThickness.Items3"),
            resources.GetString("fThickness.Items4"),
            resources.GetString("fThickness.Items5"),
            resources.GetString("fThickness.Items6"),
            resources.GetString("fThickness.Items7"),
            resources.GetString("fThickness.Items8")});
            this.fThickness.Location = ((System.Drawing.Point)(resources.GetObject("fThickness.Location")));
            this.fThickness.MaxDropDownItems = ((int)(resources.GetObject("fThickness.MaxDropDownItems")));
            this.fThickness.MaxLength = ((int)(resources.GetObject("fThickness.MaxLength")));
            this.fThickness.Name = "fThickness";
            this.fThickness.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fThickness.RightToLeft")));
            this.fThickness.Size = ((System.Drawing.Size)(resources.GetObject("fThickness.Size")));
            this.fThickness.TabIndex = ((int)(resources.GetObject("fThickness.TabIndex")));
            this.fThickness.Text = resources.GetString("fThickness.Text");
            this.fThickness.Visible = ((bool)(resources.GetObject("fThickness.Visible")));
            this.fThickness.SelectionChangeCommitted += new System.EventHandler(this.fThickness_SelectionChangeCommitted);
            // 
            // fColorButton
            // 
            this.fColorButton.AccessibleDescription = resources.GetString("fColorButton.AccessibleDescription");
            this.fColorButton.AccessibleName = resources.GetString("fColorButton.AccessibleName");
            this.fColorButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fColorButton.Anchor")));
            this.fColorButton.BackColor = System.Drawing.SystemColors.Control;
            this.fColorButton.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fColorButton.BackgroundImage")));
            this.fColorButton.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fColorButton.Dock")));
            this.fColorButton.Enabled = ((bool)(resources.GetObject("fColorButton.Enabled")));
            this.fColorButton.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fColorButton.FlatStyle")));
            this.fColorButton.Font = ((System.Drawing.Font)(resources.GetObject("fColorButton.Font")));
            this.fColorButton.Image = ((System.Drawing.Image)(resources.GetObject("fColorButton.Image")));
            this.fColorButton.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fColorButton.ImageAlign")));
            this.fColorButton.ImageIndex = ((int)(resources.GetObject("fColorButton.ImageIndex")));
            this.fColorButton.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fColorButton.ImeMode")));
            this.fColorButton.Location = ((System.Drawing.Point)(resources.GetObject("fColorButton.Location")));
            this.fColorButton.Name = "fColorButton";
            this.fColorButton.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fColorButton.RightToLeft")));
            this.fColorButton.Size = ((System.Drawing.Size)(resources.GetObject("fColorButton.Size")));
            this.fColorButton.TabIndex = ((int)(resources.GetObject("fColorButton.TabIndex")));
            this.fColorButton.Text = resources.GetString("fColorButton.Text");
            this.fColorButton.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fColorButton.TextAlign")));
            this.fColorButton.Visible = ((bool)(resources.GetObject("fColorButton.Visible")));
            this.fColorButton.Click += new System.EventHandler(this.ColorButtonClick);
            // 
            // fLabel3
            // 
            this.fLabel3.AccessibleDescription = resources.GetString("fLabel3.AccessibleDescription");
            this.fLabel3.AccessibleName = resources.GetString("fLabel3.AccessibleName");
            this.fLabel3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fLabel3.Anchor")));
            this.fLabel3.AutoSize = ((bool)(resources.GetObject("fLabel3.AutoSize")));
            this.fLabel3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fLabel3.Dock")));
            this.fLabel3.Enabled = ((bool)(resources.GetObject("fLabel3.Enabled")));
            this.fLabel3.Font = ((System.Drawing.Font)(resources.GetObject("fLabel3.Font")));
            this.fLabel3.Image = ((System.Drawing.Image)(resources.GetObject("fLabel3.Image")));
            this.fLabel3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLabel3.ImageAlign")));
            this.fLabel3.ImageIndex = ((int)(resources.GetObject("fLabel3.ImageIndex")));
            this.fLabel3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fLabel3.ImeMode")));
            this.fLabel3.Location = ((System.Drawing.Point)(resources.GetObject("fLabel3.Location")));
            this.fLabel3.Name = "fLabel3";
            this.fLabel3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fLabel3.RightToLeft")));
            this.fLabel3.Size = ((System.Drawing.Size)(resources.GetObject("fLabel3.Size")));
            this.fLabel3.TabIndex = ((int)(resources.GetObject("fLabel3.TabIndex")));
            this.fLabel3.Text = resources.GetString("fLabel3.Text");
            this.fLabel3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLabel3.TextAlign")));
            this.fLabel3.Visible = ((bool)(resources.GetObject("fLabel3.Visible")));
            // 
            // fLabel2
            // 
            this.fLabel2.AccessibleDescription = resources.GetString("fLabel2.AccessibleDescription");
            this.fLabel2.AccessibleName = resources.GetString("fLabel2.AccessibleName");
            this.fLabel2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fLabel2.Anchor")));
            this.fLabel2.AutoSize = ((bool)(resources.GetObject("fLabel2.AutoSize")));
            this.fLabel2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fLabel2.Dock")));
            this.fLabel2.Enabled = ((bool)(resources.GetObject("fLabel2.Enabled")));
            this.fLabel2.Font = ((System.Drawing.Font)(resources.GetObject("fLabel2.Font")));
            this.fLabel2.Image = ((System.Drawing.Image)(resources.GetObject("fLabel2.Image")));
            this.fLabel2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLabel2.ImageAlign")));
            this.fLabel2.ImageIndex = ((int)(resources.GetObject("fLabel2.ImageIndex")));
            this.fLabel2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fLabel2.ImeMode")));
            this.fLabel2.Location = ((System.Drawing.Point)(resources.GetObject("fLabel2.Location")));
            this.fLabel2.Name = "fLabel2";
            this.fLabel2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fLabel2.RightToLeft")));
            this.fLabel2.Size = ((System.Drawing.Size)(resources.GetObject("fLabel2.Size")));
            this.fLabel2.TabIndex = ((int)(resources.GetObject("fLabel2.TabIndex")));
            this.fLabel2.Text = resources.GetString("fLabel2.Text");
            this.fLabel2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLabel2.TextAlign")));
            this.fLabel2.Visible = ((bool)(resources.GetObject("fLabel2.Visible")));
            // 
            // fTipCombo
            // 
            this.fTipCombo.AccessibleDescription = resources.GetString("fTipCombo.AccessibleDescription");
            this.fTipCombo.AccessibleName = resources.GetString("fTipCombo.AccessibleName");
            this.fTipCombo.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fTipCombo.Anchor")));
            this.fTipCombo.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fTipCombo.BackgroundImage")));
            this.fTipCombo.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fTipCombo.Dock")));
            this.fTipCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.fTipCombo.Enabled = ((bool)(resources.GetObject("fTipCombo.Enabled")));
            this.fTipCombo.Font = ((System.Drawing.Font)(resources.GetObject("fTipCombo.Font")));
            this.fTipCombo.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fTipCombo.ImeMode")));
            this.fTipCombo.IntegralHeight = ((bool)(resources.GetObject("fTipCombo.IntegralHeight")));
            this.fTipCombo.ItemHeight = ((int)(resources.GetObject("fTipCombo.ItemHeight")));
            this.fTipCombo.Items.AddRange(new object[] {
            resources.GetString("fTipCombo.Items"),
            resources.GetString("fTipCombo.Items1")});
            this.fTipCombo.Location = ((System.Drawing.Point)(resources.GetObject("fTipCombo.Location")));
            this.fTipCombo.MaxDropDownItems = ((int)(resources.GetObject("fTipCombo.MaxDropDownItems")));
            this.fTipCombo.MaxLength = ((int)(resources.GetObject("fTipCombo.MaxLength")));
            this.fTipCombo.Name = "fTipCombo";
            this.fTipCombo.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fTipCombo.RightToLeft")));
            this.fTipCombo.Size = ((System.Drawing.Size)(resources.GetObject("fTipCombo.Size")));
            this.fTipCombo.TabIndex = ((int)(resources.GetObject("fTipCombo.TabIndex")));
            this.fTipCombo.Text = resources.GetString("fTipCombo.Text");
            this.fTipCombo.Visible = ((bool)(resources.GetObject("fTipCombo.Visible")));
            this.fTipCombo.SelectionChangeCommitted += new System.EventHandler(this.fTipCombo_SelectionChangeCommitted);
            // 
            // fPenCombo
            // 
            this.fPenCombo.AccessibleDescription = resources.GetString("fPenCombo.AccessibleDescription");
            this.fPenCombo.AccessibleName = resources.GetString("fPenCombo.AccessibleName");
            this.fPenCombo.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fPenCombo.Anchor")));
            this.fPenCombo.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fPenCombo.BackgroundImage")));
            this.fPenCombo.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fPenCombo.Dock")));
            this.fPenCombo.Enabled = ((bool)(resources.GetObject("fPenCombo.Enabled")));
            this.fPenCombo.Font = ((System.Drawing.Font)(resources.GetObject("fPenCombo.Font")));
            this.fPenCombo.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fPenCombo.ImeMode")));
            this.fPenCombo.IntegralHeight = ((bool)(resources.GetObject("fPenCombo.IntegralHeight")));
            this.fPenCombo.ItemHeight = ((int)(resources.GetObject("fPenCombo.ItemHeight")));
            this.fPenCombo.Location = ((System.Drawing.Point)(resources.GetObject("fPenCombo.Location")));
            this.fPenCombo.MaxDropDownItems = ((int)(resources.GetObject("fPenCombo.MaxDropDownItems")));
            this.fPenCombo.MaxLength = ((int)(resources.GetObject("fPenCombo.MaxLength")));
            this.fPenCombo.Name = "fPenCombo";
            this.fPenCombo.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fPenCombo.RightToLeft")));
            this.fPenCombo.Size = ((System.Drawing.Size)(resources.GetObject("fPenCombo.Size")));
            this.fPenCombo.TabIndex = ((int)(resources.GetObject("fPenCombo.TabIndex")));
            this.fPenCombo.Text = resources.GetString("fPenCombo.Text");
            this.fPenCombo.Visible = ((bool)(resources.GetObject("fPenCombo.Visible")));
            // 
            // FormatInk
            // 
            this.AcceptButton = this.fOK;
            this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
            this.AccessibleName = resources.GetString("$this.AccessibleName");
            this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
            this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
            this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
            this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
            this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
            this.CancelButton = this.fCancel;
            this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
            this.Controls.Add(this.fPenCombo);
            this.Controls.Add(this.fGroup);
            this.Controls.Add(this.fCustom);
            this.Controls.Add(this.fPen);
            this.Controls.Add(this.fOK);
            this.Controls.Add(this.fCancel);
            this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
            this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
            this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
            this.MaximizeBox = false;
            this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
            this.MinimizeBox = false;
            this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
            this.Name = "FormatInk";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
            this.Text = resources.GetString("$this.Text");
            this.Load += new System.EventHandler(this.FormatInk_Load);
            this.fGroup.ResumeLayout(false);
            this.ResumeLayout(false);

        }
	}
}
