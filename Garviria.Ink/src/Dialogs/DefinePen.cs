/*
 * Implements a modal dialog that edits a working copy of the pen and highlighter drawing
 * attributes held by the caller's WritingInstruments. On load it builds a fresh
 * WritingInstruments, copies the caller's attributes into it, and fills each list with the
 * instrument names, so edits touch only the copy until OK copies them back. Selecting a list entry
 * pushes that instrument's colour, thickness, tip and pressure into the controls on the same tab.
 * Changing a control writes straight back to the selected instrument. All layout and text come
 * from a ResourceManager, read by the Apply helpers under keys built from each control's field
 * name.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Microsoft.Ink;

namespace Garviria.Ink.Dialogs
{
	/// <summary>
	/// Dialog for editing the pen and highlighter settings.
	/// </summary>
	public class DefinePen : Form
	{
		/// <summary>
		/// Working copy that every handler edits; the instance made in the constructor is replaced
		/// in PenDefinition_Load.
		/// </summary>
		WritingInstruments 	fPens;
		/// <summary>
		/// The caller's instruments: read during Load and written only by OK_Click, so it must be
		/// set before the form loads.
		/// </summary>
		WritingInstruments 	fOriginalPens;
		TabControl fTabControl;
		Button fOK;
		Button fCancel;
		ComboBox fThickness;
		TabPage fPenPage;
		TabPage fHighlighterPage;
		Label fLabel1;
		ListBox fListBox;
		Label fLabel2;
		Label fLabel3;
		Label fLabel4;
		CheckBox fPressure;
		/// <summary>
		/// Shared with every ChooseColor popup opened from either tab.
		/// </summary>
		ColorCollection fColors;
		Button fColorButton;
		ComboBox fTipCombo;
		CheckBox fPressure2;
		ComboBox fThickness2;
		Button fColorButton2;
		ComboBox fTipCombo2;
		ListBox fListBox2;
		/// <summary>
		/// Read only in PenDefinition_Load, so it must be set before the dialog is shown.
		/// </summary>
		bool fShowHighlighter;
		Label fLabel8;
		Label fLabel7;
		Label fLabel6;
		Label fLabel5;

		public DefinePen()
		{
			InitializeComponent();
			fColors = new ColorCollection();
			fPens = new WritingInstruments();
		}

		public bool ShowHighlighter
		{
			get { return fShowHighlighter;  }
			set { fShowHighlighter = value; }
		}

		/// <summary>
		/// Returns the caller's set, not the working copy, so edits appear here only after OK has
		/// been clicked.
		/// </summary>
		public WritingInstruments WritingInstruments
		{
			get { return fOriginalPens; }
			set { fOriginalPens = value; }
		}

		public ColorCollection Colors
		{
			get { return fColors; }
			set { fColors = value; } 
		}

		/// <summary>
		/// Creates every control, reads its properties from resources named after its field, and
		/// wires the handlers. Layout is suspended while the controls are added. The thickness
		/// combos get resource items here, but Load replaces them; the tip combos keep their two
		/// items, where index 0 means rectangle and 1 means ball.
		/// </summary>
		void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(DefinePen));
			fTabControl = new TabControl();
			fPenPage = new TabPage();
			fPressure = new CheckBox();
			fThickness = new ComboBox();
			fColorButton = new Button();
			fTipCombo = new ComboBox();
			fLabel4 = new Label();
			fLabel3 = new Label();
			fLabel2 = new Label();
			fListBox = new ListBox();
			fLabel1 = new Label();
			fHighlighterPage = new TabPage();
			fPressure2 = new CheckBox();
			fThickness2 = new ComboBox();
			fColorButton2 = new Button();
			fTipCombo2 = new ComboBox();
			fLabel8 = new Label();
			fLabel7 = new Label();
			fLabel6 = new Label();
			fListBox2 = new ListBox();
			fLabel5 = new Label();
			fOK = new Button();
			fCancel = new Button();
			fTabControl.SuspendLayout();
			fPenPage.SuspendLayout();
			fHighlighterPage.SuspendLayout();
			SuspendLayout();

			// Tab control.
			fTabControl.Alignment = (TabAlignment) resources.GetObject("fTabControl.Alignment");
			fTabControl.Appearance = (TabAppearance) resources.GetObject("fTabControl.Appearance");
			fTabControl.BackgroundImage = (Image) resources.GetObject("fTabControl.BackgroundImage");
			fTabControl.Controls.Add(fPenPage);
			fTabControl.Controls.Add(fHighlighterPage);
			fTabControl.ItemSize = (Size) resources.GetObject("fTabControl.ItemSize");
			fTabControl.Padding = (Point) resources.GetObject("fTabControl.Padding");
			fTabControl.SelectedIndex = 0;
			fTabControl.ShowToolTips = (bool) resources.GetObject("fTabControl.ShowToolTips");
			ApplyLayout(resources, fTabControl, "fTabControl");
			fTabControl.Text = resources.GetString("fTabControl.Text");

			// Pen page.
			ApplyPage(resources, fPenPage, "fPenPage",
				fPressure, fThickness, fColorButton, fTipCombo,
				fLabel4, fLabel3, fLabel2, fListBox, fLabel1);

			ApplyCheckBox(resources, fPressure, "fPressure");
			fPressure.CheckedChanged += new EventHandler(Pressure_CheckedChanged);

			ApplyComboBox(resources, fThickness, "fThickness", 9);
			fThickness.SelectedIndexChanged += new EventHandler(Thickness_SelectedIndexChanged);

			fColorButton.BackColor = SystemColors.Control;
			ApplyButton(resources, fColorButton, "fColorButton");
			fColorButton.Click += new EventHandler(ColorButtonClick);

			ApplyComboBox(resources, fTipCombo, "fTipCombo", 2);
			fTipCombo.SelectedIndexChanged += new EventHandler(TipCombo_SelectedIndexChanged);

			ApplyLabel(resources, fLabel4, "fLabel4");
			ApplyLabel(resources, fLabel3, "fLabel3");
			ApplyLabel(resources, fLabel2, "fLabel2");

			ApplyListBox(resources, fListBox, "fListBox", 5);
			fListBox.SelectedIndexChanged += new EventHandler(ListBox_SelectedIndexChanged);

			ApplyLabel(resources, fLabel1, "fLabel1");

			// Highlighter page.
			ApplyPage(resources, fHighlighterPage, "fHighlighterPage",
				fPressure2, fThickness2, fColorButton2, fTipCombo2,
				fLabel8, fLabel7, fLabel6, fListBox2, fLabel5);

			ApplyCheckBox(resources, fPressure2, "fPressure2");
			fPressure2.CheckedChanged += new EventHandler(Pressure2_CheckedChanged);

			ApplyComboBox(resources, fThickness2, "fThickness2", 9);
			fThickness2.SelectedIndexChanged += new EventHandler(Thickness2_SelectedIndexChanged);

			fColorButton2.BackColor = SystemColors.Control;
			ApplyButton(resources, fColorButton2, "fColorButton2");
			fColorButton2.Click += new EventHandler(ColorButton2Click);

			ApplyComboBox(resources, fTipCombo2, "fTipCombo2", 2);
			fTipCombo2.SelectedIndexChanged += new EventHandler(TipCombo2_SelectedIndexChanged);

			ApplyLabel(resources, fLabel8, "fLabel8");
			ApplyLabel(resources, fLabel7, "fLabel7");
			ApplyLabel(resources, fLabel6, "fLabel6");

			ApplyListBox(resources, fListBox2, "fListBox2", 5);
			fListBox2.SelectedIndexChanged += new EventHandler(ListBox2_SelectedIndexChanged);

			ApplyLabel(resources, fLabel5, "fLabel5");

			// OK and Cancel buttons.
			fOK.DialogResult = DialogResult.OK;
			ApplyButton(resources, fOK, "fOK");
			fOK.Click += new EventHandler(OK_Click);

			fCancel.DialogResult = DialogResult.Cancel;
			ApplyButton(resources, fCancel, "fCancel");

			// The form.
			AcceptButton = fOK;
			AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			AccessibleName = resources.GetString("$this.AccessibleName");
			AutoScaleBaseSize = (Size) resources.GetObject("$this.AutoScaleBaseSize");
			AutoScroll = (bool) resources.GetObject("$this.AutoScroll");
			AutoScrollMargin = (Size) resources.GetObject("$this.AutoScrollMargin");
			AutoScrollMinSize = (Size) resources.GetObject("$this.AutoScrollMinSize");
			BackgroundImage = (Image) resources.GetObject("$this.BackgroundImage");
			CancelButton = fCancel;
			ClientSize = (Size) resources.GetObject("$this.ClientSize");
			Controls.Add(fCancel);
			Controls.Add(fOK);
			Controls.Add(fTabControl);
			Enabled = (bool) resources.GetObject("$this.Enabled");
			Font = (Font) resources.GetObject("$this.Font");
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Icon = (Icon) resources.GetObject("$this.Icon");
			ImeMode = (ImeMode) resources.GetObject("$this.ImeMode");
			Location = (Point) resources.GetObject("$this.Location");
			MaximizeBox = false;
			MaximumSize = (Size) resources.GetObject("$this.MaximumSize");
			MinimizeBox = false;
			MinimumSize = (Size) resources.GetObject("$this.MinimumSize");
			Name = "DefinePen";
			RightToLeft = (RightToLeft) resources.GetObject("$this.RightToLeft");
			ShowInTaskbar = false;
			SizeGripStyle = SizeGripStyle.Hide;
			StartPosition = (FormStartPosition) resources.GetObject("$this.StartPosition");
			Text = resources.GetString("$this.Text");
			Load += new EventHandler(PenDefinition_Load);
			fTabControl.ResumeLayout(false);
			fPenPage.ResumeLayout(false);
			fHighlighterPage.ResumeLayout(false);
			ResumeLayout(false);
		}

		/// <summary>
		/// Reads each property from the key name + "." + property, so for fOK the location comes
		/// from "fOK.Location". A missing or mistyped resource makes the unboxing casts throw.
		/// </summary>
		static void ApplyLayout(ResourceManager resources, Control control, string name)
		{
			control.AccessibleDescription = resources.GetString(name + ".AccessibleDescription");
			control.AccessibleName = resources.GetString(name + ".AccessibleName");
			control.Anchor = (AnchorStyles) resources.GetObject(name + ".Anchor");
			control.Dock = (DockStyle) resources.GetObject(name + ".Dock");
			control.Enabled = (bool) resources.GetObject(name + ".Enabled");
			control.Font = (Font) resources.GetObject(name + ".Font");
			control.ImeMode = (ImeMode) resources.GetObject(name + ".ImeMode");
			control.Location = (Point) resources.GetObject(name + ".Location");
			control.Name = name;
			control.RightToLeft = (RightToLeft) resources.GetObject(name + ".RightToLeft");
			control.Size = (Size) resources.GetObject(name + ".Size");
			control.TabIndex = (int) resources.GetObject(name + ".TabIndex");
			control.Visible = (bool) resources.GetObject(name + ".Visible");
		}

		/// <summary>
		/// The first item is stored under "name.Items" and the rest under "name.Items1",
		/// "name.Items2" and so on. For fTipCombo with count 2, that reads "fTipCombo.Items" and
		/// "fTipCombo.Items1"; a count of 0 gives an empty array.
		/// </summary>
		static object[] GetItems(ResourceManager resources, string name, int count)
		{
			object[] items = new object[count];
			for (int i = 0; i < count; i++)
				items[i] = resources.GetString(i == 0 ? name + ".Items" : name + ".Items" + i);
			return items;
		}

		/// <summary>
		/// Adds the page's child controls in the given order before applying the page's own layout
		/// and caption.
		/// </summary>
		static void ApplyPage(ResourceManager resources, TabPage page, string name, params Control[] controls)
		{
			page.AutoScroll = (bool) resources.GetObject(name + ".AutoScroll");
			page.AutoScrollMargin = (Size) resources.GetObject(name + ".AutoScrollMargin");
			page.AutoScrollMinSize = (Size) resources.GetObject(name + ".AutoScrollMinSize");
			page.BackColor = SystemColors.ControlLightLight;
			page.BackgroundImage = (Image) resources.GetObject(name + ".BackgroundImage");
			foreach (Control control in controls)
				page.Controls.Add(control);
			page.ImageIndex = (int) resources.GetObject(name + ".ImageIndex");
			ApplyLayout(resources, page, name);
			page.Text = resources.GetString(name + ".Text");
			page.ToolTipText = resources.GetString(name + ".ToolTipText");
		}

		/// <summary>
		/// Sets the image and text properties common to buttons and check boxes, with ApplyLayout
		/// in between.
		/// </summary>
		static void ApplyButtonBase(ResourceManager resources, ButtonBase button, string name)
		{
			button.BackgroundImage = (Image) resources.GetObject(name + ".BackgroundImage");
			button.FlatStyle = (FlatStyle) resources.GetObject(name + ".FlatStyle");
			button.Image = (Image) resources.GetObject(name + ".Image");
			button.ImageAlign = (ContentAlignment) resources.GetObject(name + ".ImageAlign");
			button.ImageIndex = (int) resources.GetObject(name + ".ImageIndex");
			ApplyLayout(resources, button, name);
			button.Text = resources.GetString(name + ".Text");
			button.TextAlign = (ContentAlignment) resources.GetObject(name + ".TextAlign");
		}

		static void ApplyButton(ResourceManager resources, Button button, string name)
		{
			ApplyButtonBase(resources, button, name);
		}

		static void ApplyCheckBox(ResourceManager resources, CheckBox checkBox, string name)
		{
			checkBox.Appearance = (Appearance) resources.GetObject(name + ".Appearance");
			checkBox.CheckAlign = (ContentAlignment) resources.GetObject(name + ".CheckAlign");
			ApplyButtonBase(resources, checkBox, name);
		}

		static void ApplyLabel(ResourceManager resources, Label label, string name)
		{
			label.AutoSize = (bool) resources.GetObject(name + ".AutoSize");
			label.Image = (Image) resources.GetObject(name + ".Image");
			label.ImageAlign = (ContentAlignment) resources.GetObject(name + ".ImageAlign");
			label.ImageIndex = (int) resources.GetObject(name + ".ImageIndex");
			ApplyLayout(resources, label, name);
			label.Text = resources.GetString(name + ".Text");
			label.TextAlign = (ContentAlignment) resources.GetObject(name + ".TextAlign");
		}

		static void ApplyComboBox(ResourceManager resources, ComboBox combo, string name, int itemCount)
		{
			combo.BackgroundImage = (Image) resources.GetObject(name + ".BackgroundImage");
			// DropDownList stops typing, so SelectedIndex always refers to a listed item or is -1.
			combo.DropDownStyle = ComboBoxStyle.DropDownList;
			combo.IntegralHeight = (bool) resources.GetObject(name + ".IntegralHeight");
			combo.ItemHeight = (int) resources.GetObject(name + ".ItemHeight");
			combo.Items.AddRange(GetItems(resources, name, itemCount));
			combo.MaxDropDownItems = (int) resources.GetObject(name + ".MaxDropDownItems");
			combo.MaxLength = (int) resources.GetObject(name + ".MaxLength");
			ApplyLayout(resources, combo, name);
			combo.Text = resources.GetString(name + ".Text");
		}

		static void ApplyListBox(ResourceManager resources, ListBox listBox, string name, int itemCount)
		{
			listBox.BackgroundImage = (Image) resources.GetObject(name + ".BackgroundImage");
			listBox.ColumnWidth = (int) resources.GetObject(name + ".ColumnWidth");
			listBox.HorizontalExtent = (int) resources.GetObject(name + ".HorizontalExtent");
			listBox.HorizontalScrollbar = (bool) resources.GetObject(name + ".HorizontalScrollbar");
			listBox.IntegralHeight = (bool) resources.GetObject(name + ".IntegralHeight");
			listBox.ItemHeight = (int) resources.GetObject(name + ".ItemHeight");
			listBox.Items.AddRange(GetItems(resources, name, itemCount));
			listBox.ScrollAlwaysVisible = (bool) resources.GetObject(name + ".ScrollAlwaysVisible");
			ApplyLayout(resources, listBox, name);
		}

		/// <summary>
		/// Opens the colour popup just under the button's bottom-left corner. Only on OK does it
		/// write the colour to the selected pen in the working copy, redraw the swatch and refresh
		/// that pen's list text. It relies on a pen being selected, which Load ensures by selecting
		/// index 0.
		/// </summary>
		private void ColorButtonClick(object sender, EventArgs e)
		{
			ChooseColor dlg = new ChooseColor ();
			dlg.Colors = fColors;
			Point location = fColorButton.PointToScreen(new Point(0, fColorButton.Height));
			
			if(dlg.ShowPopup(location) == DialogResult.OK)
			{
				PenMode pen = fPens.Pens[fListBox.SelectedIndex] as PenMode;
				pen.Attributes.Color = dlg.Color;
				UpdateColorButton(fColorButton, pen.Attributes.Color);

				//force the updatedisplay of the listbox
				int index = fListBox.SelectedIndex;
				fListBox.Items[index] = pen.GetDisplayName();
				// Reselects the entry whose item was just replaced, so the same pen stays
				// selected.
				fListBox.SelectedIndex = index;
			}
		
		}

		/// <summary>
		/// Does the same as ColorButtonClick, but for the highlighter tab and fPens.Highlighters.
		/// </summary>
		private void ColorButton2Click(object sender, EventArgs e)
		{
			ChooseColor dlg = new ChooseColor ();
			dlg.Colors = fColors;
			Point location = fColorButton2.PointToScreen(new Point(0, fColorButton2.Height));
			
			if(dlg.ShowPopup(location) == DialogResult.OK)
			{
				HighlighterMode pen = fPens.Highlighters[fListBox2.SelectedIndex] as HighlighterMode;
				pen.Attributes.Color = dlg.Color;
				UpdateColorButton(fColorButton2, pen.Attributes.Color);

				//force the updatedisplay of the listbox
				int index = fListBox2.SelectedIndex;
				fListBox2.Items[index] = pen.GetDisplayName();
				fListBox2.SelectedIndex = index;
			}
		
		}
		
		/// <summary>
		/// Runs once when the form loads, before the user can interact. The order matters: the
		/// thickness combos must hold their final items before the list selections below drive
		/// their SelectedIndex.
		/// </summary>
		private void PenDefinition_Load(object sender, EventArgs e)
		{
			// Load the thickness comboboxes.
			fThickness.Items.Clear ();
			// Nine pen widths, so combo index i matches PenWidth index i for 0 to 8.
			for (int i = 0; i < 9; i++)
				fThickness.Items.Add (PenWidth.GetInfoByIndex(i).Name);
			
			fThickness2.Items.Clear ();
			// Five highlighter widths replace the nine resource items loaded into fThickness2 in
			// InitializeComponent.
			for (int i = 0; i < 5; i++)
				fThickness2.Items.Add (HighlighterWidth.GetInfoByIndex(i).Name);
			
			// Make a copy of the pen data, so we can cancel any changes to the pens.
			fPens = new WritingInstruments();
			// Pairs entries by index, so the caller's set needs at least as many pens and
			// highlighters as a fresh WritingInstruments, in the same order.
			for (int i = 0; i < fPens.Pens.Count; i++)
				CopyAttributes (fPens.Pens[i].Attributes, fOriginalPens.Pens[i].Attributes);
			for (int i = 0; i < fPens.Highlighters.Count; i++)
				CopyAttributes (fPens.Highlighters[i].Attributes, fOriginalPens.Highlighters[i].Attributes);
			
			// Load the listbox.
			fListBox.Items.Clear ();
			foreach (PenMode pen in fPens.Pens)
				fListBox.Items.Add (pen.GetDisplayName());
			// Raises ListBox_SelectedIndexChanged, which fills the pen controls; an empty list
			// makes this assignment throw.
			fListBox.SelectedIndex = 0;
			
			fListBox2.Items.Clear ();
			foreach (HighlighterMode pen in fPens.Highlighters)
				fListBox2.Items.Add (pen.GetDisplayName());
			fListBox2.SelectedIndex = 0;
			
			if (fShowHighlighter)
				fTabControl.SelectedIndex = 1;
		}

		/// <summary>
		/// Runs before the dialog closes with DialogResult.OK and copies every working attribute
		/// back into the caller's instruments. Cancel has no handler, so the copy is simply
		/// dropped.
		/// </summary>
		private void OK_Click(object sender, EventArgs e)
		{
			// Save changes to pens if user hits OK button.
			for (int i = 0; i < fPens.Pens.Count; i++)
				CopyAttributes (fOriginalPens.Pens[i].Attributes, fPens.Pens[i].Attributes);
			for (int i = 0; i < fPens.Highlighters.Count; i++)
				CopyAttributes (fOriginalPens.Highlighters[i].Attributes, fPens.Highlighters[i].Attributes);
		}
		
		/// <summary>
		/// Copies only the nine listed properties from source into dest, field by field, so dest
		/// keeps its own object and any properties not listed.
		/// </summary>
		private void CopyAttributes (DrawingAttributes dest, DrawingAttributes source)
		{
			dest.AntiAliased = source.AntiAliased;
			dest.Color = source.Color;
			dest.FitToCurve = source.FitToCurve;
			dest.Height = source.Height;
			dest.IgnorePressure = source.IgnorePressure;
			dest.PenTip = source.PenTip;
			dest.RasterOperation = source.RasterOperation;
			dest.Transparency = source.Transparency;
			dest.Width = source.Width;
		}

		
		private void ListBox_SelectedIndexChanged(object sender, EventArgs e)
		{
			// The index is -1 while nothing is selected, for example just after the items are
			// cleared.
			if (fListBox.SelectedIndex < 0)
				return;
            
			PenMode pen = fPens.Pens[fListBox.SelectedIndex] as PenMode;
			UpdateColorButton(fColorButton, pen.Attributes.Color);
			// Maps the pen's height back to a combo index. Setting it raises
			// Thickness_SelectedIndexChanged, which recomputes the pen size from that width.
			fThickness.SelectedIndex = PenWidth.GetInfoByHeight(pen.Size.Height).Index;

			if (pen.Attributes.PenTip == PenTip.Ball)
				fTipCombo.SelectedIndex = 1;
			else
				fTipCombo.SelectedIndex = 0;				

			// The check box shows the inverse of IgnorePressure, so checked means pressure is
			// used.
			fPressure.Checked = !pen.Attributes.IgnorePressure;
		}
		
		private void ListBox2_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (fListBox2.SelectedIndex < 0)
				return;
            
			HighlighterMode pen = fPens.Highlighters[fListBox2.SelectedIndex] as HighlighterMode;
			UpdateColorButton(fColorButton2, pen.Attributes.Color);
			// The same round trip as for pens, but through the five-entry HighlighterWidth table.
			fThickness2.SelectedIndex = HighlighterWidth.GetInfoByHeight(pen.Size.Height).Index;

			if (pen.Attributes.PenTip == PenTip.Ball)
				fTipCombo2.SelectedIndex = 1;
			else
				fTipCombo2.SelectedIndex = 0;				

			fPressure2.Checked = !pen.Attributes.IgnorePressure;
		}

		/// <summary>
		/// Takes the height from the chosen width entry and derives the width from the tip. A
		/// height of 50 gives 50x50 for a ball tip and 25x50 for a rectangle; a height of 7 gives
		/// 3x7, because the division is integer.
		/// </summary>
		private void Thickness_SelectedIndexChanged(object sender, EventArgs e)
		{
			PenMode pen = fPens.Pens[fListBox.SelectedIndex] as PenMode;
			PenSizeInformation info = PenWidth.GetInfoByIndex(fThickness.SelectedIndex);

			// Ball pen size is square
			if (pen.Attributes.PenTip == PenTip.Ball)
				pen.Size = new Size(info.Height, info.Height);
			else
				pen.Size = new Size(info.Height/2, info.Height);

			//force the updatedisplay of the listbox
			int index = fListBox.SelectedIndex;
			fListBox.Items[index] = pen.GetDisplayName();
			fListBox.SelectedIndex = index;
		}

		/// <summary>
		/// Mirrors Thickness_SelectedIndexChanged, using HighlighterWidth and the selected
		/// highlighter.
		/// </summary>
		private void Thickness2_SelectedIndexChanged(object sender, EventArgs e)
		{
			HighlighterMode pen = fPens.Highlighters[fListBox2.SelectedIndex] as HighlighterMode;
			PenSizeInformation info = HighlighterWidth.GetInfoByIndex(fThickness2.SelectedIndex);

			// Ball pen size is square
			if (pen.Attributes.PenTip == PenTip.Ball)
				pen.Size = new Size(info.Height, info.Height);
			else
				pen.Size = new Size(info.Height/2, info.Height);

			//force the updatedisplay of the listbox
			int index = fListBox2.SelectedIndex;
			fListBox2.Items[index] = pen.GetDisplayName();
			fListBox2.SelectedIndex = index;
		}
		
		/// <summary>
		/// Keeps the current height and recomputes only the width. A height of 40 becomes 20x40 for
		/// a rectangle tip (index 0) or 40x40 for a ball tip (index 1). Unlike the thickness
		/// handler, it does not refresh the list text.
		/// </summary>
		private void TipCombo_SelectedIndexChanged(object sender, EventArgs e)
		{
			PenMode pen = fPens.Pens[fListBox.SelectedIndex] as PenMode;
			int height = pen.Size.Height;
			
			// Ball pen is square.
			if (fTipCombo.SelectedIndex == 0)
			{
				pen.Size = new Size(height/2, height);
				pen.Attributes.PenTip = PenTip.Rectangle;
			}
			else
			{
				pen.Size = new Size(height, height);
				pen.Attributes.PenTip = PenTip.Ball;
			}
		}

		/// <summary>
		/// Mirrors TipCombo_SelectedIndexChanged for the selected highlighter.
		/// </summary>
		private void TipCombo2_SelectedIndexChanged(object sender, EventArgs e)
		{
			HighlighterMode pen = fPens.Highlighters[fListBox2.SelectedIndex] as HighlighterMode;
			int height = pen.Size.Height;
			
			// Ball pen is square.
			if (fTipCombo2.SelectedIndex == 0)
			{
				pen.Size = new Size(height/2, height);
				pen.Attributes.PenTip = PenTip.Rectangle;
			}
			else
			{
				pen.Size = new Size(height, height);
				pen.Attributes.PenTip = PenTip.Ball;
			}
		}

		private void Pressure_CheckedChanged(object sender, EventArgs e)
		{
			// Stores the inverse of the check box, so unchecking it makes the pen ignore pressure.
			fPens.Pens[fListBox.SelectedIndex].Attributes.IgnorePressure = !fPressure.Checked;
		}

		private void Pressure2_CheckedChanged(object sender, EventArgs e)
		{
			fPens.Highlighters[fListBox2.SelectedIndex].Attributes.IgnorePressure = !fPressure2.Checked;
		}

		/// <summary>
		/// Draws a new 32x16 image for the button and assigns it to the button's Image: a 20x14
		/// colour swatch with a light grey border, plus a small black arrow.
		/// </summary>
		private void UpdateColorButton(Button button, System.Drawing.Color color)
		{
			Bitmap bitmap = new Bitmap (32, 16);
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.PageUnit = GraphicsUnit.Pixel;
				
				// Transparent background.
				g.FillRectangle(Brushes.Transparent, 0, 0, 32, 14);

				// Paint color sample.
				Rectangle rect = new Rectangle(0, 0, 20, 14);
				SolidBrush solidBrush = new SolidBrush(color);
				g.FillRectangle(solidBrush, rect);
				g.DrawRectangle (System.Drawing.Pens.LightGray, rect);

				// Paint drop-down arrow.
				Point center = new Point(28, 7);
				// The centre is (28,7), so the arrow's corners fall at (26,6), (30,6) and (28,8).
				Point[] arrow = new Point[] {
					new Point(center.X - 2, center.Y - 1),
					new Point(center.X + 2, center.Y - 1),
					new Point(center.X, center.Y + 1)
				};
				g.FillPolygon(Brushes.Black, arrow);
				g.DrawPolygon(System.Drawing.Pens.Black, arrow);
			}

			button.Image = bitmap;
		}
	}
}
