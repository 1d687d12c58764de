/*
 * Dialog for editing a Flag's name, text color, background color and icon, with a live preview
 * panel. On Load it builds a working Flag from the caller's Flag and fills the controls from it.
 * The color and icon popups write only to that working copy, then refresh their button image and
 * repaint the preview. The name lives only in the text box until OK. OK_Clicked then copies the
 * name and the working values back into the caller's Flag. Callers set Flag, and optionally
 * Colors, before showing the dialog, because Load reads them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Garviria.Ink.Scribble;

namespace Garviria.Ink.Dialogs
{
    public class ModifyFlag : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button fCancel;
        private System.Windows.Forms.Button fOK;
        private System.Windows.Forms.Label fFormat;
        private System.Windows.Forms.Label fNameLabel;
        private System.Windows.Forms.TextBox fName;
        private System.Windows.Forms.Label fIconLabel;
        private System.Windows.Forms.Label fFontColorLabel;
        private System.Windows.Forms.Label fBackColorLabel;
        private System.Windows.Forms.Button fSymbol;
        private System.Windows.Forms.Button fForeColor;
        private System.Windows.Forms.Button fBackColor;
        private System.Windows.Forms.Label fPreviewLabel;
        private System.Windows.Forms.Panel fPreview;
        /// <summary>
        /// The caller's flag. It is written only in OK_Clicked, so cancelling leaves it as it was.
        /// </summary>
        private Flag fFlag;
        /// <summary>
        /// Working copy that holds color and icon edits until OK. It is created in ModifyFlag_Load,
        /// so the handlers and Preview_Paint depend on Load having run first.
        /// </summary>
        private Flag fModified;
        /// <summary>
        /// Handed to every ChooseColor popup, so both color buttons share whatever collection the
        /// caller assigns through Colors.
        /// </summary>
        private ColorCollection fColors;

        public ModifyFlag()
        {
            InitializeComponent();
            fColors = new ColorCollection();
            fFlag = new Flag();
        }

        /// <summary>
        /// The setter stores the reference itself, so OK writes straight into the caller's object.
        /// Assign it before the dialog loads, because Load builds the working copy from it.
        /// </summary>
        public Flag Flag
        {
            get
            {
                return fFlag;
            }
            set
            {
                fFlag = value;
            }
        }

        public ColorCollection Colors
        {
            get
            {
                return fColors;
            }
            set
            {
                fColors = value;
            }
        }

		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ModifyFlag));
			this.fCancel = new System.Windows.Forms.Button();
			this.fOK = new System.Windows.Forms.Button();
			this.fFormat = new System.Windows.Forms.Label();
			this.fNameLabel = new System.Windows.Forms.Label();
			this.fName = new System.Windows.Forms.TextBox();
			this.fIconLabel = new System.Windows.Forms.Label();
			this.fFontColorLabel = new System.Windows.Forms.Label();
			this.fBackColorLabel = new System.Windows.Forms.Label();
			this.fSymbol = new System.Windows.Forms.Button();
			this.fForeColor = new System.Windows.Forms.Button();
			this.fBackColor = new System.Windows.Forms.Button();
			this.fPreviewLabel = new System.Windows.Forms.Label();
			this.fPreview = new System.Windows.Forms.Panel();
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
			this.fOK.Click += new System.EventHandler(this.OK_Clicked);
			// 
			// fFormat
			// 
			this.fFormat.AccessibleDescription = resources.GetString("fFormat.AccessibleDescription");
			this.fFormat.AccessibleName = resources.GetString("fFormat.AccessibleName");
			this.fFormat.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFormat.Anchor")));
			this.fFormat.AutoSize = ((bool)(resources.GetObject("fFormat.AutoSize")));
			this.fFormat.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFormat.Dock")));
			this.fFormat.Enabled = ((bool)(resources.GetObject("fFormat.Enabled")));
			this.fFormat.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.fFormat.Font = ((System.Drawing.Font)(resources.GetObject("fFormat.Font")));
			this.fFormat.Image = ((System.Drawing.Image)(resources.GetObject("fFormat.Image")));
			this.fFormat.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFormat.ImageAlign")));
			this.fFormat.ImageIndex = ((int)(resources.GetObject("fFormat.ImageIndex")));
			this.fFormat.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFormat.ImeMode")));
			this.fFormat.Location = ((System.Drawing.Point)(resources.GetObject("fFormat.Location")));
			this.fFormat.Name = "fFormat";
			this.fFormat.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFormat.RightToLeft")));
			this.fFormat.Size = ((System.Drawing.Size)(resources.GetObject("fFormat.Size")));
			this.fFormat.TabIndex = ((int)(resources.GetObject("fFormat.TabIndex")));
			this.fFormat.Text = resources.GetString("fFormat.Text");
			this.fFormat.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFormat.TextAlign")));
			this.fFormat.Visible = ((bool)(resources.GetObject("fFormat.Visible")));
			// 
			// fNameLabel
			// 
			this.fNameLabel.AccessibleDescription = resources.GetString("fNameLabel.AccessibleDescription");
			this.fNameLabel.AccessibleName = resources.GetString("fNameLabel.AccessibleName");
			this.fNameLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fNameLabel.Anchor")));
			this.fNameLabel.AutoSize = ((bool)(resources.GetObject("fNameLabel.AutoSize")));
			this.fNameLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fNameLabel.Dock")));
			this.fNameLabel.Enabled = ((bool)(resources.GetObject("fNameLabel.Enabled")));
			this.fNameLabel.Font = ((System.Drawing.Font)(resources.GetObject("fNameLabel.Font")));
			this.fNameLabel.Image = ((System.Drawing.Image)(resources.GetObject("fNameLabel.Image")));
			this.fNameLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fNameLabel.ImageAlign")));
			this.fNameLabel.ImageIndex = ((int)(resources.GetObject("fNameLabel.ImageIndex")));
			this.fNameLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fNameLabel.ImeMode")));
			this.fNameLabel.Location = ((System.Drawing.Point)(resources.GetObject("fNameLabel.Location")));
			this.fNameLabel.Name = "fNameLabel";
			this.fNameLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fNameLabel.RightToLeft")));
			this.fNameLabel.Size = ((System.Drawing.Size)(resources.GetObject("fNameLabel.Size")));
			this.fNameLabel.TabIndex = ((int)(resources.GetObject("fNameLabel.TabIndex")));
			this.fNameLabel.Text = resources.GetString("fNameLabel.Text");
			this.fNameLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fNameLabel.TextAlign")));
			this.fNameLabel.Visible = ((bool)(resources.GetObject("fNameLabel.Visible")));
			// 
			// fName
			// 
			this.fName.AccessibleDescription = resources.GetString("fName.AccessibleDescription");
			this.fName.AccessibleName = resources.GetString("fName.AccessibleName");
			this.fName.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fName.Anchor")));
			this.fName.AutoSize = ((bool)(resources.GetObject("fName.AutoSize")));
			this.fName.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fName.BackgroundImage")));
			this.fName.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fName.Dock")));
			this.fName.Enabled = ((bool)(resources.GetObject("fName.Enabled")));
			this.fName.Font = ((System.Drawing.Font)(resources.GetObject("fName.Font")));
			this.fName.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fName.ImeMode")));
			this.fName.Location = ((System.Drawing.Point)(resources.GetObject("fName.Location")));
			this.fName.MaxLength = ((int)(resources.GetObject("fName.MaxLength")));
			this.fName.Multiline = ((bool)(resources.GetObject("fName.Multiline")));
			this.fName.Name = "fName";
			this.fName.PasswordChar = ((char)(resources.GetObject("fName.PasswordChar")));
			this.fName.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fName.RightToLeft")));
			this.fName.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("fName.ScrollBars")));
			this.fName.Size = ((System.Drawing.Size)(resources.GetObject("fName.Size")));
			this.fName.TabIndex = ((int)(resources.GetObject("fName.TabIndex")));
			this.fName.Text = resources.GetString("fName.Text");
			this.fName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("fName.TextAlign")));
			this.fName.Visible = ((bool)(resources.GetObject("fName.Visible")));
			this.fName.WordWrap = ((bool)(resources.GetObject("fName.WordWrap")));
			this.fName.TextChanged += new System.EventHandler(this.Name_Changed);
			// 
			// fIconLabel
			// 
			this.fIconLabel.AccessibleDescription = resources.GetString("fIconLabel.AccessibleDescription");
			this.fIconLabel.AccessibleName = resources.GetString("fIconLabel.AccessibleName");
			this.fIconLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fIconLabel.Anchor")));
			this.fIconLabel.AutoSize = ((bool)(resources.GetObject("fIconLabel.AutoSize")));
			this.fIconLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fIconLabel.Dock")));
			this.fIconLabel.Enabled = ((bool)(resources.GetObject("fIconLabel.Enabled")));
			this.fIconLabel.Font = ((System.Drawing.Font)(resources.GetObject("fIconLabel.Font")));
			this.fIconLabel.Image = ((System.Drawing.Image)(resources.GetObject("fIconLabel.Image")));
			this.fIconLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fIconLabel.ImageAlign")));
			this.fIconLabel.ImageIndex = ((int)(resources.GetObject("fIconLabel.ImageIndex")));
			this.fIconLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fIconLabel.ImeMode")));
			this.fIconLabel.Location = ((System.Drawing.Point)(resources.GetObject("fIconLabel.Location")));
			this.fIconLabel.Name = "fIconLabel";
			this.fIconLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fIconLabel.RightToLeft")));
			this.fIconLabel.Size = ((System.Drawing.Size)(resources.GetObject("fIconLabel.Size")));
			this.fIconLabel.TabIndex = ((int)(resources.GetObject("fIconLabel.TabIndex")));
			this.fIconLabel.Text = resources.GetString("fIconLabel.Text");
			this.fIconLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fIconLabel.TextAlign")));
			this.fIconLabel.Visible = ((bool)(resources.GetObject("fIconLabel.Visible")));
			// 
			// fFontColorLabel
			// 
			this.fFontColorLabel.AccessibleDescription = resources.GetString("fFontColorLabel.AccessibleDescription");
			this.fFontColorLabel.AccessibleName = resources.GetString("fFontColorLabel.AccessibleName");
			this.fFontColorLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFontColorLabel.Anchor")));
			this.fFontColorLabel.AutoSize = ((bool)(resources.GetObject("fFontColorLabel.AutoSize")));
			this.fFontColorLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFontColorLabel.Dock")));
			this.fFontColorLabel.Enabled = ((bool)(resources.GetObject("fFontColorLabel.Enabled")));
			this.fFontColorLabel.Font = ((System.Drawing.Font)(resources.GetObject("fFontColorLabel.Font")));
			this.fFontColorLabel.Image = ((System.Drawing.Image)(resources.GetObject("fFontColorLabel.Image")));
			this.fFontColorLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFontColorLabel.ImageAlign")));
			this.fFontColorLabel.ImageIndex = ((int)(resources.GetObject("fFontColorLabel.ImageIndex")));
			this.fFontColorLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFontColorLabel.ImeMode")));
			this.fFontColorLabel.Location = ((System.Drawing.Point)(resources.GetObject("fFontColorLabel.Location")));
			this.fFontColorLabel.Name = "fFontColorLabel";
			this.fFontColorLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFontColorLabel.RightToLeft")));
			this.fFontColorLabel.Size = ((System.Drawing.Size)(resources.GetObject("fFontColorLabel.Size")));
			this.fFontColorLabel.TabIndex = ((int)(resources.GetObject("fFontColorLabel.TabIndex")));
			this.fFontColorLabel.Text = resources.GetString("fFontColorLabel.Text");
			this.fFontColorLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fFontColorLabel.TextAlign")));
			this.fFontColorLabel.Visible = ((bool)(resources.GetObject("fFontColorLabel.Visible")));
			// 
			// fBackColorLabel
			// 
			this.fBackColorLabel.AccessibleDescription = resources.GetString("fBackColorLabel.AccessibleDescription");
			this.fBackColorLabel.AccessibleName = resources.GetString("fBackColorLabel.AccessibleName");
			this.fBackColorLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fBackColorLabel.Anchor")));
			this.fBackColorLabel.AutoSize = ((bool)(resources.GetObject("fBackColorLabel.AutoSize")));
			this.fBackColorLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fBackColorLabel.Dock")));
			this.fBackColorLabel.Enabled = ((bool)(resources.GetObject("fBackColorLabel.Enabled")));
			this.fBackColorLabel.Font = ((System.Drawing.Font)(resources.GetObject("fBackColorLabel.Font")));
			this.fBackColorLabel.Image = ((System.Drawing.Image)(resources.GetObject("fBackColorLabel.Image")));
			this.fBackColorLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBackColorLabel.ImageAlign")));
			this.fBackColorLabel.ImageIndex = ((int)(resources.GetObject("fBackColorLabel.ImageIndex")));
			this.fBackColorLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fBackColorLabel.ImeMode")));
			this.fBackColorLabel.Location = ((System.Drawing.Point)(resources.GetObject("fBackColorLabel.Location")));
			this.fBackColorLabel.Name = "fBackColorLabel";
			this.fBackColorLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fBackColorLabel.RightToLeft")));
			this.fBackColorLabel.Size = ((System.Drawing.Size)(resources.GetObject("fBackColorLabel.Size")));
			this.fBackColorLabel.TabIndex = ((int)(resources.GetObject("fBackColorLabel.TabIndex")));
			this.fBackColorLabel.Text = resources.GetString("fBackColorLabel.Text");
			this.fBackColorLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBackColorLabel.TextAlign")));
			this.fBackColorLabel.Visible = ((bool)(resources.GetObject("fBackColorLabel.Visible")));
			// 
			// fSymbol
			// 
			this.fSymbol.AccessibleDescription = resources.GetString("fSymbol.AccessibleDescription");
			this.fSymbol.AccessibleName = resources.GetString("fSymbol.AccessibleName");
			this.fSymbol.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fSymbol.Anchor")));
			this.fSymbol.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fSymbol.BackgroundImage")));
			this.fSymbol.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fSymbol.Dock")));
			this.fSymbol.Enabled = ((bool)(resources.GetObject("fSymbol.Enabled")));
			this.fSymbol.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fSymbol.FlatStyle")));
			this.fSymbol.Font = ((System.Drawing.Font)(resources.GetObject("fSymbol.Font")));
			this.fSymbol.Image = ((System.Drawing.Image)(resources.GetObject("fSymbol.Image")));
			this.fSymbol.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSymbol.ImageAlign")));
			this.fSymbol.ImageIndex = ((int)(resources.GetObject("fSymbol.ImageIndex")));
			this.fSymbol.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fSymbol.ImeMode")));
			this.fSymbol.Location = ((System.Drawing.Point)(resources.GetObject("fSymbol.Location")));
			this.fSymbol.Name = "fSymbol";
			this.fSymbol.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fSymbol.RightToLeft")));
			this.fSymbol.Size = ((System.Drawing.Size)(resources.GetObject("fSymbol.Size")));
			this.fSymbol.TabIndex = ((int)(resources.GetObject("fSymbol.TabIndex")));
			this.fSymbol.Text = resources.GetString("fSymbol.Text");
			this.fSymbol.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSymbol.TextAlign")));
			this.fSymbol.Visible = ((bool)(resources.GetObject("fSymbol.Visible")));
			this.fSymbol.Click += new System.EventHandler(this.Symbol_Clicked);
			// 
			// fForeColor
			// 
			this.fForeColor.AccessibleDescription = resources.GetString("fForeColor.AccessibleDescription");
			this.fForeColor.AccessibleName = resources.GetString("fForeColor.AccessibleName");
			this.fForeColor.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fForeColor.Anchor")));
			this.fForeColor.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fForeColor.BackgroundImage")));
			this.fForeColor.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fForeColor.Dock")));
			this.fForeColor.Enabled = ((bool)(resources.GetObject("fForeColor.Enabled")));
			this.fForeColor.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fForeColor.FlatStyle")));
			this.fForeColor.Font = ((System.Drawing.Font)(resources.GetObject("fForeColor.Font")));
			this.fForeColor.Image = ((System.Drawing.Image)(resources.GetObject("fForeColor.Image")));
			this.fForeColor.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fForeColor.ImageAlign")));
			this.fForeColor.ImageIndex = ((int)(resources.GetObject("fForeColor.ImageIndex")));
			this.fForeColor.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fForeColor.ImeMode")));
			this.fForeColor.Location = ((System.Drawing.Point)(resources.GetObject("fForeColor.Location")));
			this.fForeColor.Name = "fForeColor";
			this.fForeColor.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fForeColor.RightToLeft")));
			this.fForeColor.Size = ((System.Drawing.Size)(resources.GetObject("fForeColor.Size")));
			this.fForeColor.TabIndex = ((int)(resources.GetObject("fForeColor.TabIndex")));
			this.fForeColor.Text = resources.GetString("fForeColor.Text");
			this.fForeColor.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fForeColor.TextAlign")));
			this.fForeColor.Visible = ((bool)(resources.GetObject("fForeColor.Visible")));
			this.fForeColor.Click += new System.EventHandler(this.ForeColor_Clicked);
			// 
			// fBackColor
			// 
			this.fBackColor.AccessibleDescription = resources.GetString("fBackColor.AccessibleDescription");
			this.fBackColor.AccessibleName = resources.GetString("fBackColor.AccessibleName");
			this.fBackColor.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fBackColor.Anchor")));
			this.fBackColor.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fBackColor.BackgroundImage")));
			this.fBackColor.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fBackColor.Dock")));
			this.fBackColor.Enabled = ((bool)(resources.GetObject("fBackColor.Enabled")));
			this.fBackColor.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fBackColor.FlatStyle")));
			this.fBackColor.Font = ((System.Drawing.Font)(resources.GetObject("fBackColor.Font")));
			this.fBackColor.Image = ((System.Drawing.Image)(resources.GetObject("fBackColor.Image")));
			this.fBackColor.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBackColor.ImageAlign")));
			this.fBackColor.ImageIndex = ((int)(resources.GetObject("fBackColor.ImageIndex")));
			this.fBackColor.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fBackColor.ImeMode")));
			this.fBackColor.Location = ((System.Drawing.Point)(resources.GetObject("fBackColor.Location")));
			this.fBackColor.Name = "fBackColor";
			this.fBackColor.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fBackColor.RightToLeft")));
			this.fBackColor.Size = ((System.Drawing.Size)(resources.GetObject("fBackColor.Size")));
			this.fBackColor.TabIndex = ((int)(resources.GetObject("fBackColor.TabIndex")));
			this.fBackColor.Text = resources.GetString("fBackColor.Text");
			this.fBackColor.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fBackColor.TextAlign")));
			this.fBackColor.Visible = ((bool)(resources.GetObject("fBackColor.Visible")));
			this.fBackColor.Click += new System.EventHandler(this.BackColor_Clicked);
			// 
			// fPreviewLabel
			// 
			this.fPreviewLabel.AccessibleDescription = resources.GetString("fPreviewLabel.AccessibleDescription");
			this.fPreviewLabel.AccessibleName = resources.GetString("fPreviewLabel.AccessibleName");
			this.fPreviewLabel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fPreviewLabel.Anchor")));
			this.fPreviewLabel.AutoSize = ((bool)(resources.GetObject("fPreviewLabel.AutoSize")));
			this.fPreviewLabel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fPreviewLabel.Dock")));
			this.fPreviewLabel.Enabled = ((bool)(resources.GetObject("fPreviewLabel.Enabled")));
			this.fPreviewLabel.Font = ((System.Drawing.Font)(resources.GetObject("fPreviewLabel.Font")));
			this.fPreviewLabel.Image = ((System.Drawing.Image)(resources.GetObject("fPreviewLabel.Image")));
			this.fPreviewLabel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fPreviewLabel.ImageAlign")));
			this.fPreviewLabel.ImageIndex = ((int)(resources.GetObject("fPreviewLabel.ImageIndex")));
			this.fPreviewLabel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fPreviewLabel.ImeMode")));
			this.fPreviewLabel.Location = ((System.Drawing.Point)(resources.GetObject("fPreviewLabel.Location")));
			this.fPreviewLabel.Name = "fPreviewLabel";
			this.fPreviewLabel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fPreviewLabel.RightToLeft")));
			this.fPreviewLabel.Size = ((System.Drawing.Size)(resources.GetObject("fPreviewLabel.Size")));
			this.fPreviewLabel.TabIndex = ((int)(resources.GetObject("fPreviewLabel.TabIndex")));
			this.fPreviewLabel.Text = resources.GetString("fPreviewLabel.Text");
			this.fPreviewLabel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fPreviewLabel.TextAlign")));
			this.fPreviewLabel.Visible = ((bool)(resources.GetObject("fPreviewLabel.Visible")));
			// 
			// fPreview
			// 
			this.fPreview.AccessibleDescription = resources.GetString("fPreview.AccessibleDescription");
			this.fPreview.AccessibleName = resources.GetString("fPreview.AccessibleName");
			this.fPreview.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fPreview.Anchor")));
			this.fPreview.AutoScroll = ((bool)(resources.GetObject("fPreview.AutoScroll")));
			this.fPreview.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("fPreview.AutoScrollMargin")));
			this.fPreview.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("fPreview.AutoScrollMinSize")));
			this.fPreview.BackColor = System.Drawing.Color.White;
			this.fPreview.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fPreview.BackgroundImage")));
			this.fPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.fPreview.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fPreview.Dock")));
			this.fPreview.Enabled = ((bool)(resources.GetObject("fPreview.Enabled")));
			this.fPreview.Font = ((System.Drawing.Font)(resources.GetObject("fPreview.Font")));
			this.fPreview.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fPreview.ImeMode")));
			this.fPreview.Location = ((System.Drawing.Point)(resources.GetObject("fPreview.Location")));
			this.fPreview.Name = "fPreview";
			this.fPreview.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fPreview.RightToLeft")));
			this.fPreview.Size = ((System.Drawing.Size)(resources.GetObject("fPreview.Size")));
			this.fPreview.TabIndex = ((int)(resources.GetObject("fPreview.TabIndex")));
			this.fPreview.Text = resources.GetString("fPreview.Text");
			this.fPreview.Visible = ((bool)(resources.GetObject("fPreview.Visible")));
			this.fPreview.Paint += new System.Windows.Forms.PaintEventHandler(this.Preview_Paint);
			// 
			// ModifyFlag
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
			this.ControlBox = false;
			this.Controls.Add(this.fPreview);
			this.Controls.Add(this.fPreviewLabel);
			this.Controls.Add(this.fBackColor);
			this.Controls.Add(this.fForeColor);
			this.Controls.Add(this.fSymbol);
			this.Controls.Add(this.fBackColorLabel);
			this.Controls.Add(this.fFontColorLabel);
			this.Controls.Add(this.fIconLabel);
			this.Controls.Add(this.fName);
			this.Controls.Add(this.fNameLabel);
			this.Controls.Add(this.fFormat);
			this.Controls.Add(this.fCancel);
			this.Controls.Add(this.fOK);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "ModifyFlag";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.Load += new System.EventHandler(this.ModifyFlag_Load);
			this.ResumeLayout(false);

		}

        /// <summary>
        /// Draws a 32x16 button image with a 20x14 color swatch outlined in light gray on the left.
        /// It adds a small black triangle around (28,7), spanning x 26 to 30 and y 6 to 8, that
        /// marks the button as opening a popup.
        /// </summary>
        private void UpdateColorButton(Button button, Color color)
        {
            Bitmap bitmap = new Bitmap(32, 16);
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.PageUnit = GraphicsUnit.Pixel;
                graphics.FillRectangle(Brushes.Transparent, 0, 0, 32, 14);
                Rectangle rectangle = new Rectangle(0, 0, 20, 14);
                SolidBrush brush = new SolidBrush(color);
                graphics.FillRectangle(brush, rectangle);
                graphics.DrawRectangle(Pens.LightGray, rectangle);
                Point location = new Point(28, 7);
                Point[] points = new Point[]
                {
                    new Point(location.X - 2, location.Y - 1),
                    new Point(location.X + 2, location.Y - 1),
                    new Point(location.X, location.Y + 1)
                };
                graphics.FillPolygon(Brushes.Black, points);
                graphics.DrawPolygon(Pens.Black, points);
            }
            button.Image = bitmap;
        }

        /// <summary>
        /// Uses the same layout as UpdateColorButton, but with a 16x16 flag image in place of the
        /// swatch. Index 80 draws no image, so only the triangle shows, matching how Preview_Paint
        /// treats 80.
        /// </summary>
        private void UpdateIconButton(Button button, int imageIndex)
        {
            Bitmap bitmap = new Bitmap(32, 16);
            using (Graphics graphics = Graphics.FromImage(bitmap))
            {
                graphics.PageUnit = GraphicsUnit.Pixel;
                graphics.FillRectangle(Brushes.Transparent, 0, 0, 32, 16);
                Rectangle rectangle = new Rectangle(0, 0, 16, 16);
                if (imageIndex != 80)
                {
                    graphics.DrawImage(FlagImages.GetImage(imageIndex), rectangle);
                }
                Point location = new Point(28, 7);
                Point[] points = new Point[]
                {
                    new Point(location.X - 2, location.Y - 1),
                    new Point(location.X + 2, location.Y - 1),
                    new Point(location.X, location.Y + 1)
                };
                graphics.FillPolygon(Brushes.Black, points);
                graphics.DrawPolygon(Pens.Black, points);
            }
            button.Image = bitmap;
        }

        private void ModifyFlag_Load(object sender, EventArgs e)
        {
            // Edits go to this copy so that the name, colors and icon reach fFlag together, and
            // only on OK.
            fModified = new Flag(fFlag);
            fName.Text = fFlag.TypeName;
            UpdateColorButton(fForeColor, fFlag.ForeColor);
            UpdateColorButton(fBackColor, fFlag.BackColor);
            UpdateIconButton(fSymbol, fFlag.IconIndex);
        }

        private void OK_Clicked(object sender, EventArgs e)
        {
            // The name comes from the text box, while the other four values come from the working
            // copy.
            fFlag.TypeName = fName.Text;
            fFlag.ForeColor = fModified.ForeColor;
            fFlag.BackColor = fModified.BackColor;
            fFlag.IconIndex = fModified.IconIndex;
            fFlag.CheckedIconIndex = fModified.CheckedIconIndex;
        }

        private void ForeColor_Clicked(object sender, EventArgs e)
        {
            ChooseColor chooseColor = new ChooseColor();
            chooseColor.Colors = fColors;
            chooseColor.AllowNone = true;
            // PointToScreen(0, Height) is the button's bottom-left corner in screen coordinates,
            // so the popup opens just below the button.
            Point pop = fForeColor.PointToScreen(new Point(0, fForeColor.Height));
            if (chooseColor.ShowPopup(pop) == DialogResult.OK)
            {
                fModified.ForeColor = chooseColor.Color;
                UpdateColorButton(fForeColor, fModified.ForeColor);
                fPreview.Invalidate();
            }
        }

        private void BackColor_Clicked(object sender, EventArgs e)
        {
            ChooseColor chooseColor = new ChooseColor();
            chooseColor.Colors = fColors;
            chooseColor.AllowNone = true;
            Point pop = fBackColor.PointToScreen(new Point(0, fBackColor.Height));
            if (chooseColor.ShowPopup(pop) == DialogResult.OK)
            {
                fModified.BackColor = chooseColor.Color;
                UpdateColorButton(fBackColor, fModified.BackColor);
                fPreview.Invalidate();
            }
        }

        private void Symbol_Clicked(object sender, EventArgs e)
        {
            ChooseFlag chooseFlag = new ChooseFlag();
            Point pop = fSymbol.PointToScreen(new Point(0, fSymbol.Height));
            if (chooseFlag.ShowPopup(pop) == DialogResult.OK)
            {
                fModified.IconIndex = chooseFlag.IconIndex;
                // The checked icon index is derived from the chosen one. An index of 128 or more
                // gets one 8 higher (130 becomes 138), and a lower index keeps the same value (5
                // stays 5).
                if (fModified.IconIndex >= 128)
                {
                    fModified.CheckedIconIndex = fModified.IconIndex + 8;
                }
                else
                {
                    fModified.CheckedIconIndex = fModified.IconIndex;
                }
                UpdateIconButton(fSymbol, fModified.IconIndex);
                fPreview.Invalidate();
            }
        }

        private void Preview_Paint(object sender, PaintEventArgs e)
        {
            // Centers the name in 12-point Times New Roman. For a 200x40 panel and a 60x18 text
            // size, the text box starts at (70,11).
            string text = fName.Text;
            Font font = new Font("Times New Roman", 12f);
            Size textSize = e.Graphics.MeasureString(text, font).ToSize();
            Size clientSize = fPreview.ClientSize;
            Rectangle textRectangle = new Rectangle
                (
                new Point((clientSize.Width - textSize.Width) / 2, (fPreview.ClientSize.Height - textSize.Height) / 2),
                textSize
                );
            // An Empty back color fills nothing, and an Empty fore color falls back to black text.
            if (fModified.BackColor != Color.Empty)
            {
                SolidBrush brush = new SolidBrush(fModified.BackColor);
                e.Graphics.FillRectangle(brush, textRectangle);
            }
            Brush textBrush = Brushes.Black;
            if (fModified.ForeColor != Color.Empty)
            {
                textBrush = new SolidBrush(fModified.ForeColor);
            }
            e.Graphics.DrawString(text, font, textBrush, textRectangle.Location);
            if (fModified.IconIndex != 80)
            {
                // The 16x16 icon sits 20 pixels left of the text and is centered vertically. With
                // the numbers above, it is drawn at (50,12).
                Rectangle flagRectangle = new Rectangle(textRectangle.Left - 20, (fPreview.ClientSize.Height - 16) / 2, 16, 16);
                e.Graphics.DrawImage(FlagImages.GetImage(fModified.IconIndex), flagRectangle);
            }
        }

        private void Name_Changed(object sender, EventArgs e)
        {
            // Typing changes nothing in the working copy. The repaint works because Preview_Paint
            // reads the name straight from the text box.
            fPreview.Invalidate();
        }
    }
}
