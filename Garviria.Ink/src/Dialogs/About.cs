/*
 * Builds the About dialog from resources and shows the assembly version. An install location read
 * from the registry decides whether the update button appears, and it is also where the button
 * looks for the updater.
 */
using System;
using System.Globalization;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;

namespace Garviria.Ink.Dialogs
{
	public class About : Form
	{
    private Button fOK;
    private Panel fStaticImage;
    private LinkLabel fLink;
    private Button fCheckForUpdates;
    private TextBox fVersion;
    private string fAutoCheckLocation;

    public About()
    {
      InitializeComponent();
      this.fStaticImage.BackgroundImage = new System.Drawing.Bitmap(this.GetType(), "About.bmp");
      this.fVersion.Text = "InfiNotes Version: " + this.GetType().Assembly.GetName().Version.ToString();
      Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Garviria\InfiNotes");
      fAutoCheckLocation = key.GetValue("InstallLocation", "").ToString();
      // An empty or absent InstallLocation hides the button, so its click handler never runs with
      // an empty path.
      if (fAutoCheckLocation.Length == 0) {
        fCheckForUpdates.Visible = false;
      }
    }

    private void InitializeComponent()
    {
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(About));
      this.fOK = new System.Windows.Forms.Button();
      this.fStaticImage = new System.Windows.Forms.Panel();
      this.fLink = new System.Windows.Forms.LinkLabel();
      this.fCheckForUpdates = new System.Windows.Forms.Button();
      this.fVersion = new System.Windows.Forms.TextBox();
      this.fStaticImage.SuspendLayout();
      this.SuspendLayout();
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
      // 
      // fStaticImage
      // 
      this.fStaticImage.AccessibleDescription = resources.GetString("fStaticImage.AccessibleDescription");
      this.fStaticImage.AccessibleName = resources.GetString("fStaticImage.AccessibleName");
      this.fStaticImage.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fStaticImage.Anchor")));
      this.fStaticImage.AutoScroll = ((bool)(resources.GetObject("fStaticImage.AutoScroll")));
      this.fStaticImage.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("fStaticImage.AutoScrollMargin")));
      this.fStaticImage.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("fStaticImage.AutoScrollMinSize")));
      this.fStaticImage.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fStaticImage.BackgroundImage")));
      this.fStaticImage.Controls.Add(this.fLink);
      this.fStaticImage.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fStaticImage.Dock")));
      this.fStaticImage.Enabled = ((bool)(resources.GetObject("fStaticImage.Enabled")));
      this.fStaticImage.Font = ((System.Drawing.Font)(resources.GetObject("fStaticImage.Font")));
      this.fStaticImage.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fStaticImage.ImeMode")));
      this.fStaticImage.Location = ((System.Drawing.Point)(resources.GetObject("fStaticImage.Location")));
      this.fStaticImage.Name = "fStaticImage";
      this.fStaticImage.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fStaticImage.RightToLeft")));
      this.fStaticImage.Size = ((System.Drawing.Size)(resources.GetObject("fStaticImage.Size")));
      this.fStaticImage.TabIndex = ((int)(resources.GetObject("fStaticImage.TabIndex")));
      this.fStaticImage.Text = resources.GetString("fStaticImage.Text");
      this.fStaticImage.Visible = ((bool)(resources.GetObject("fStaticImage.Visible")));
      // 
      // fLink
      // 
      this.fLink.AccessibleDescription = resources.GetString("fLink.AccessibleDescription");
      this.fLink.AccessibleName = resources.GetString("fLink.AccessibleName");
      this.fLink.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fLink.Anchor")));
      this.fLink.AutoSize = ((bool)(resources.GetObject("fLink.AutoSize")));
      this.fLink.BackColor = System.Drawing.Color.White;
      this.fLink.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fLink.Dock")));
      this.fLink.Enabled = ((bool)(resources.GetObject("fLink.Enabled")));
      this.fLink.FlatStyle = System.Windows.Forms.FlatStyle.System;
      this.fLink.Font = ((System.Drawing.Font)(resources.GetObject("fLink.Font")));
      this.fLink.Image = ((System.Drawing.Image)(resources.GetObject("fLink.Image")));
      this.fLink.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLink.ImageAlign")));
      this.fLink.ImageIndex = ((int)(resources.GetObject("fLink.ImageIndex")));
      this.fLink.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fLink.ImeMode")));
      this.fLink.LinkArea = ((System.Windows.Forms.LinkArea)(resources.GetObject("fLink.LinkArea")));
      this.fLink.Location = ((System.Drawing.Point)(resources.GetObject("fLink.Location")));
      this.fLink.Name = "fLink";
      this.fLink.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fLink.RightToLeft")));
      this.fLink.Size = ((System.Drawing.Size)(resources.GetObject("fLink.Size")));
      this.fLink.TabIndex = ((int)(resources.GetObject("fLink.TabIndex")));
      this.fLink.TabStop = true;
      this.fLink.Text = resources.GetString("fLink.Text");
      this.fLink.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fLink.TextAlign")));
      this.fLink.Visible = ((bool)(resources.GetObject("fLink.Visible")));
      this.fLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.fLink_LinkClicked);
      // 
      // fCheckForUpdates
      // 
      this.fCheckForUpdates.AccessibleDescription = resources.GetString("fCheckForUpdates.AccessibleDescription");
      this.fCheckForUpdates.AccessibleName = resources.GetString("fCheckForUpdates.AccessibleName");
      this.fCheckForUpdates.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fCheckForUpdates.Anchor")));
      this.fCheckForUpdates.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fCheckForUpdates.BackgroundImage")));
      this.fCheckForUpdates.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fCheckForUpdates.Dock")));
      this.fCheckForUpdates.Enabled = ((bool)(resources.GetObject("fCheckForUpdates.Enabled")));
      this.fCheckForUpdates.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fCheckForUpdates.FlatStyle")));
      this.fCheckForUpdates.Font = ((System.Drawing.Font)(resources.GetObject("fCheckForUpdates.Font")));
      this.fCheckForUpdates.Image = ((System.Drawing.Image)(resources.GetObject("fCheckForUpdates.Image")));
      this.fCheckForUpdates.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCheckForUpdates.ImageAlign")));
      this.fCheckForUpdates.ImageIndex = ((int)(resources.GetObject("fCheckForUpdates.ImageIndex")));
      this.fCheckForUpdates.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fCheckForUpdates.ImeMode")));
      this.fCheckForUpdates.Location = ((System.Drawing.Point)(resources.GetObject("fCheckForUpdates.Location")));
      this.fCheckForUpdates.Name = "fCheckForUpdates";
      this.fCheckForUpdates.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fCheckForUpdates.RightToLeft")));
      this.fCheckForUpdates.Size = ((System.Drawing.Size)(resources.GetObject("fCheckForUpdates.Size")));
      this.fCheckForUpdates.TabIndex = ((int)(resources.GetObject("fCheckForUpdates.TabIndex")));
      this.fCheckForUpdates.Text = resources.GetString("fCheckForUpdates.Text");
      this.fCheckForUpdates.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCheckForUpdates.TextAlign")));
      this.fCheckForUpdates.Visible = ((bool)(resources.GetObject("fCheckForUpdates.Visible")));
      this.fCheckForUpdates.Click += new System.EventHandler(this.fCheckForUpdates_Click);
      // 
      // fVersion
      // 
      this.fVersion.AccessibleDescription = resources.GetString("fVersion.AccessibleDescription");
      this.fVersion.AccessibleName = resources.GetString("fVersion.AccessibleName");
      this.fVersion.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fVersion.Anchor")));
      this.fVersion.AutoSize = ((bool)(resources.GetObject("fVersion.AutoSize")));
      this.fVersion.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fVersion.BackgroundImage")));
      this.fVersion.BorderStyle = System.Windows.Forms.BorderStyle.None;
      this.fVersion.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fVersion.Dock")));
      this.fVersion.Enabled = ((bool)(resources.GetObject("fVersion.Enabled")));
      this.fVersion.Font = ((System.Drawing.Font)(resources.GetObject("fVersion.Font")));
      this.fVersion.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fVersion.ImeMode")));
      this.fVersion.Location = ((System.Drawing.Point)(resources.GetObject("fVersion.Location")));
      this.fVersion.MaxLength = ((int)(resources.GetObject("fVersion.MaxLength")));
      this.fVersion.Multiline = ((bool)(resources.GetObject("fVersion.Multiline")));
      this.fVersion.Name = "fVersion";
      this.fVersion.PasswordChar = ((char)(resources.GetObject("fVersion.PasswordChar")));
      this.fVersion.ReadOnly = true;
      this.fVersion.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fVersion.RightToLeft")));
      this.fVersion.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("fVersion.ScrollBars")));
      this.fVersion.Size = ((System.Drawing.Size)(resources.GetObject("fVersion.Size")));
      this.fVersion.TabIndex = ((int)(resources.GetObject("fVersion.TabIndex")));
      this.fVersion.Text = resources.GetString("fVersion.Text");
      this.fVersion.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("fVersion.TextAlign")));
      this.fVersion.Visible = ((bool)(resources.GetObject("fVersion.Visible")));
      this.fVersion.WordWrap = ((bool)(resources.GetObject("fVersion.WordWrap")));
      // 
      // About
      // 
      this.AcceptButton = this.fOK;
      this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
      this.AccessibleName = resources.GetString("$this.AccessibleName");
      this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
      this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
      this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
      this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
      this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
      this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
      this.Controls.Add(this.fVersion);
      this.Controls.Add(this.fCheckForUpdates);
      this.Controls.Add(this.fStaticImage);
      this.Controls.Add(this.fOK);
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
      this.Name = "About";
      this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
      this.ShowInTaskbar = false;
      this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
      this.Text = resources.GetString("$this.Text");
      this.fStaticImage.ResumeLayout(false);
      this.ResumeLayout(false);

    }

    private void fLink_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
    {
      Process.Start("www.notes-vendor.example/links/notecontrol");
    }

    private void fCheckForUpdates_Click(object sender, EventArgs e)
    {
      Version version = GetType().Assembly.GetName().Version;
      string exe = Path.Combine(fAutoCheckLocation, "WxAutoUpdate.exe");
      Process.Start(exe, string.Format(CultureInfo.InvariantCulture,
        "-name=InfiNotes -version={0}.{1}.{2}", version.Major, version.Minor, version.Revision));
    }
	}
}
