/*
 * Lets the user add, change and delete flag definitions on a private copy of a Flags collection.
 * When the form loads, fModifiedFlags is filled with copies of each original flag, and the buttons
 * edit only that copy. On OK, the original collection object is cleared and refilled with the
 * edited flags, so the caller's instance changes in place; Cancel leaves it untouched.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.Dialogs
{
	public class DefineFlags : System.Windows.Forms.Form
	{
		#region Declarations
		private Garviria.Ink.Scribble.Flags	fOriginalFlags;
		private Garviria.Ink.Scribble.Flags	fModifiedFlags;
		private ColorCollection				fColors;
		private System.Windows.Forms.Button fCancel;
		private System.Windows.Forms.Button fOK;
		private System.Windows.Forms.ListView fListView;
		private System.Windows.Forms.Button fAdd;
		private System.Windows.Forms.Button fModify;
		private System.Windows.Forms.Button fDelete;
		#endregion

		public DefineFlags()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			fColors			   = new ColorCollection();
			// Default collection when the caller never sets Flags; OK would then clear and refill
			// the object this returned.
			fOriginalFlags	 = Garviria.Ink.Scribble.Flags.StandardFlags;

		} // DefineFlags()

		public Garviria.Ink.Scribble.Flags Flags
		{
			get	            { return fOriginalFlags; }
			set	            { fOriginalFlags = value; }
		} // Flags(set)

		public ColorCollection Colors
		{
			get				{ return fColors; }
			set				{ fColors = value; }
		} // Colors(set)

		#region Windows Form Designer generated code
		
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(DefineFlags));
			this.fCancel = new System.Windows.Forms.Button();
			this.fOK = new System.Windows.Forms.Button();
			this.fListView = new System.Windows.Forms.ListView();
			this.fAdd = new System.Windows.Forms.Button();
			this.fModify = new System.Windows.Forms.Button();
			this.fDelete = new System.Windows.Forms.Button();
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
			// fListView
			// 
			this.fListView.AccessibleDescription = resources.GetString("fListView.AccessibleDescription");
			this.fListView.AccessibleName = resources.GetString("fListView.AccessibleName");
			this.fListView.Alignment = ((System.Windows.Forms.ListViewAlignment)(resources.GetObject("fListView.Alignment")));
			this.fListView.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fListView.Anchor")));
			this.fListView.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fListView.BackgroundImage")));
			this.fListView.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fListView.Dock")));
			this.fListView.Enabled = ((bool)(resources.GetObject("fListView.Enabled")));
			this.fListView.Font = ((System.Drawing.Font)(resources.GetObject("fListView.Font")));
			this.fListView.FullRowSelect = true;
			this.fListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.fListView.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fListView.ImeMode")));
			this.fListView.LabelWrap = ((bool)(resources.GetObject("fListView.LabelWrap")));
			this.fListView.Location = ((System.Drawing.Point)(resources.GetObject("fListView.Location")));
			this.fListView.MultiSelect = false;
			this.fListView.Name = "fListView";
			this.fListView.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fListView.RightToLeft")));
			this.fListView.Size = ((System.Drawing.Size)(resources.GetObject("fListView.Size")));
			this.fListView.TabIndex = ((int)(resources.GetObject("fListView.TabIndex")));
			this.fListView.Text = resources.GetString("fListView.Text");
			this.fListView.View = System.Windows.Forms.View.Details;
			this.fListView.Visible = ((bool)(resources.GetObject("fListView.Visible")));
			this.fListView.SelectedIndexChanged += new System.EventHandler(this.SelectedIndex_Changed);
			// 
			// fAdd
			// 
			this.fAdd.AccessibleDescription = resources.GetString("fAdd.AccessibleDescription");
			this.fAdd.AccessibleName = resources.GetString("fAdd.AccessibleName");
			this.fAdd.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fAdd.Anchor")));
			this.fAdd.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fAdd.BackgroundImage")));
			this.fAdd.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fAdd.Dock")));
			this.fAdd.Enabled = ((bool)(resources.GetObject("fAdd.Enabled")));
			this.fAdd.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fAdd.FlatStyle")));
			this.fAdd.Font = ((System.Drawing.Font)(resources.GetObject("fAdd.Font")));
			this.fAdd.Image = ((System.Drawing.Image)(resources.GetObject("fAdd.Image")));
			this.fAdd.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fAdd.ImageAlign")));
			this.fAdd.ImageIndex = ((int)(resources.GetObject("fAdd.ImageIndex")));
			this.fAdd.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fAdd.ImeMode")));
			this.fAdd.Location = ((System.Drawing.Point)(resources.GetObject("fAdd.Location")));
			this.fAdd.Name = "fAdd";
			this.fAdd.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fAdd.RightToLeft")));
			this.fAdd.Size = ((System.Drawing.Size)(resources.GetObject("fAdd.Size")));
			this.fAdd.TabIndex = ((int)(resources.GetObject("fAdd.TabIndex")));
			this.fAdd.Text = resources.GetString("fAdd.Text");
			this.fAdd.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fAdd.TextAlign")));
			this.fAdd.Visible = ((bool)(resources.GetObject("fAdd.Visible")));
			this.fAdd.Click += new System.EventHandler(this.Add_Clicked);
			// 
			// fModify
			// 
			this.fModify.AccessibleDescription = resources.GetString("fModify.AccessibleDescription");
			this.fModify.AccessibleName = resources.GetString("fModify.AccessibleName");
			this.fModify.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fModify.Anchor")));
			this.fModify.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fModify.BackgroundImage")));
			this.fModify.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fModify.Dock")));
			this.fModify.Enabled = ((bool)(resources.GetObject("fModify.Enabled")));
			this.fModify.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fModify.FlatStyle")));
			this.fModify.Font = ((System.Drawing.Font)(resources.GetObject("fModify.Font")));
			this.fModify.Image = ((System.Drawing.Image)(resources.GetObject("fModify.Image")));
			this.fModify.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fModify.ImageAlign")));
			this.fModify.ImageIndex = ((int)(resources.GetObject("fModify.ImageIndex")));
			this.fModify.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fModify.ImeMode")));
			this.fModify.Location = ((System.Drawing.Point)(resources.GetObject("fModify.Location")));
			this.fModify.Name = "fModify";
			this.fModify.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fModify.RightToLeft")));
			this.fModify.Size = ((System.Drawing.Size)(resources.GetObject("fModify.Size")));
			this.fModify.TabIndex = ((int)(resources.GetObject("fModify.TabIndex")));
			this.fModify.Text = resources.GetString("fModify.Text");
			this.fModify.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fModify.TextAlign")));
			this.fModify.Visible = ((bool)(resources.GetObject("fModify.Visible")));
			this.fModify.Click += new System.EventHandler(this.Modify_Clicked);
			// 
			// fDelete
			// 
			this.fDelete.AccessibleDescription = resources.GetString("fDelete.AccessibleDescription");
			this.fDelete.AccessibleName = resources.GetString("fDelete.AccessibleName");
			this.fDelete.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fDelete.Anchor")));
			this.fDelete.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fDelete.BackgroundImage")));
			this.fDelete.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fDelete.Dock")));
			this.fDelete.Enabled = ((bool)(resources.GetObject("fDelete.Enabled")));
			this.fDelete.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fDelete.FlatStyle")));
			this.fDelete.Font = ((System.Drawing.Font)(resources.GetObject("fDelete.Font")));
			this.fDelete.Image = ((System.Drawing.Image)(resources.GetObject("fDelete.Image")));
			this.fDelete.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fDelete.ImageAlign")));
			this.fDelete.ImageIndex = ((int)(resources.GetObject("fDelete.ImageIndex")));
			this.fDelete.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fDelete.ImeMode")));
			this.fDelete.Location = ((System.Drawing.Point)(resources.GetObject("fDelete.Location")));
			this.fDelete.Name = "fDelete";
			this.fDelete.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fDelete.RightToLeft")));
			this.fDelete.Size = ((System.Drawing.Size)(resources.GetObject("fDelete.Size")));
			this.fDelete.TabIndex = ((int)(resources.GetObject("fDelete.TabIndex")));
			this.fDelete.Text = resources.GetString("fDelete.Text");
			this.fDelete.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fDelete.TextAlign")));
			this.fDelete.Visible = ((bool)(resources.GetObject("fDelete.Visible")));
			this.fDelete.Click += new System.EventHandler(this.Delete_Clicked);
			// 
			// DefineFlags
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
			this.Controls.Add(this.fDelete);
			this.Controls.Add(this.fModify);
			this.Controls.Add(this.fAdd);
			this.Controls.Add(this.fListView);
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
			this.Name = "DefineFlags";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.Load += new System.EventHandler(this.DefineFlags_Load);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The new flag object that was passed to ModifyFlag is the one added, and only when that
		/// dialog returns OK.
		/// </summary>
		private void Add_Clicked(object sender, System.EventArgs e)
		{
			Garviria.Ink.Scribble.Flag flag		= new Garviria.Ink.Scribble.Flag("No name",
																						10,
																						10,
																						false,
																						Color.Empty,
																						Color.Empty);
			ModifyFlag Modify				= new ModifyFlag();
			Modify.Flag					= flag;
			Modify.Colors				= Colors;
			Modify.Text					= "Add Flag";

			if (Modify.ShowDialog(this)			== DialogResult.OK)
			{
				fModifiedFlags.Add(flag);
				ReloadList();
			} // if
		}

		/// <summary>
		/// Each selected flag is handed to ModifyFlag as is, not as a copy; the list is reloaded if
		/// any edit returned OK.
		/// </summary>
		private void Modify_Clicked(object sender, System.EventArgs e)
		{
			bool		modified			= false;
			ModifyFlag	Modify;

			foreach (ListViewItem LVI in fListView.SelectedItems)
			{
				Modify			 	= new ModifyFlag();
				Modify.Colors	  	= Colors;
				Modify.Flag		  	= LVI.Tag as Garviria.Ink.Scribble.Flag;

				if (Modify.ShowDialog(this)   == DialogResult.OK)
				{
					modified		  	= true;
				} // if
			} // foreach

			if (modified)
			{
				ReloadList();
			} // if

		}

		private void Delete_Clicked(object sender, System.EventArgs e)
		{
			foreach (ListViewItem LVI in fListView.SelectedItems)
			{
				fModifiedFlags.Remove(LVI.Tag as Garviria.Ink.Scribble.Flag);
			} // foreach

			ReloadList();
		}

		private void SelectedIndex_Changed(object sender, System.EventArgs e)
		{
			bool	changed		  = (fListView.SelectedItems.Count > 0);

			fDelete.Enabled	  = changed;
			fModify.Enabled	  = changed;
		}

		/// <summary>
		/// Copies each flag with the Flag copy constructor so that edits made before Cancel never
		/// reach the originals. The trailing call sets the Modify and Delete buttons for the empty
		/// initial selection.
		/// </summary>
		private void DefineFlags_Load(object sender, System.EventArgs e)
		{
			fListView.Columns.Add("Name", 200, HorizontalAlignment.Left);
			fModifiedFlags			= new Flags();

			foreach (Garviria.Ink.Scribble.Flag Src in fOriginalFlags)
			{
				fModifiedFlags.Add(new Garviria.Ink.Scribble.Flag(Src));
			} // foreach

			ReloadList();
			SelectedIndex_Changed(sender, e);
		}

		/// <summary>
		/// Rebuilds all items and a new image list on every change; image i belongs to item i.
		/// </summary>
		private void ReloadList()
		{
			fListView.Items.Clear();

			ImageList ImageList	 = new ImageList();
			int		  Index		 = 0;
			ListViewItem LVI;

			foreach (Garviria.Ink.Scribble.Flag Flag in fModifiedFlags)
			{
				// The icon is added even for flags that show none, so image positions stay in step
				// with Index.
				ImageList.Images.Add(FlagImages.GetImage(Flag.IconIndex));
				LVI		= new ListViewItem(new string[] { Flag.TypeName}, Index++, Flag.ForeColor, Flag.BackColor, this.Font);
				LVI.Tag	= Flag;

				// Don't show an image for a flag without an icon
				if (Flag.IconIndex == 80)
				{
					LVI.ImageIndex = -1;
				} // if

				fListView.Items.Add(LVI);
			} // foreach

			fListView.SmallImageList = ImageList;

		}

		/// <summary>
		/// Runs before the form closes with the OK result set on the button; the edited flags
		/// themselves are moved into the original collection.
		/// </summary>
		private void OK_Clicked(object sender, System.EventArgs e)
		{
			fOriginalFlags.Clear();

			foreach (Garviria.Ink.Scribble.Flag Src in fModifiedFlags)
			{
				fOriginalFlags.Add(Src);
			} // foreach
		}
	}
}
