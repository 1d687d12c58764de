/*
 * A modal font dialog that edits a family name, point size, style flags, colour and baseline. Each
 * edit rebuilds fFont from the family, size and the requested style fFontStyle, passed through
 * Format.GetSafeFontStyle. UpdateFromFontStyle then syncs the style boxes to the font actually
 * built, and invalidating fSample repaints the preview. The name and size each pair a text box
 * with a list box: a list selection writes its text box under fIgnoreEvent, and typed text selects
 * an exact list match, so one handler runs inside the other. fMask is shared by all handlers and
 * is read by UpdateColorButton and the Mask setter.
 */
namespace Garviria.Ink.Dialogs {
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Drawing.Text;
	using System.Windows.Forms;
	using System.ComponentModel;

	/// <summary>
	/// Font dialog. fMask records which properties have a single value. A cleared bit stands for a
	/// mixed value and is shown as an indeterminate box, a blank text box or a transparent swatch.
	/// </summary>
	public class FormatFont : Form {
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Button fOK;
		private System.Windows.Forms.Button fCancel;
		private System.Windows.Forms.TextBox fFontName;
		private System.Windows.Forms.TextBox fFontSize;
		private System.Windows.Forms.ListBox fFontNames;
		private System.Windows.Forms.ListBox fFontSizes;
		private System.Windows.Forms.Button fColorButton;
		private System.Windows.Forms.CheckBox fBold;
		private System.Windows.Forms.CheckBox fItalic;
		private System.Windows.Forms.CheckBox fUnderline;
		private System.Windows.Forms.Panel fSample;
		private System.Windows.Forms.CheckBox fStrikeout;
		private System.Windows.Forms.CheckBox fSuperscript;
		private System.Windows.Forms.CheckBox fSubscript;
		/// <summary>
		/// The font the preview draws and ChosenFont returns. Its Style can differ from fFontStyle,
		/// because each rebuild filters the style through Format.GetSafeFontStyle.
		/// </summary>
		private Font fFont = Control.DefaultFont;
		private FontStyle fFontStyle = Control.DefaultFont.Style;
		private Color fColor = Control.DefaultForeColor;
		/// <summary>
		/// Starts at the enum's default value. Sample_Paint shrinks the preview for any value other
		/// than Normal.
		/// </summary>
		private Baseline fBaseline;
		/// <summary>
		/// Starts with every bit set, so each control shows a definite value until a caller assigns
		/// Mask.
		/// </summary>
		private FormatFlags fMask = FormatFlags.All;
		/// <summary>
		/// Set while a list selection writes into its text box, so the TextChanged handlers ignore
		/// that write.
		/// </summary>
		private bool fIgnoreEvent;
		private ColorCollection fColors = new ColorCollection();
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private InputScopeProvider fInputScopeProvider;
		/// <summary>
		/// Container handed to the InputScopeProvider in InitializeComponent.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Order matters here. The controls exist only after InitializeComponent, and the name list
		/// must be filled before SelectedItem can find the default family. Setting SelectedItem
		/// runs FontNames_SelectedIndexChanged, which copies the name into the text box and
		/// rebuilds fFont. If the family is not in the list, nothing is selected and the handler
		/// does nothing.
		/// </summary>
		public FormatFont() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// Replaces the collection made by the field initializer. The Colors setter can swap in
			// another collection, and ColorButton_Click passes it to the popup.
			fColors = new ColorCollection();

			// Initialize the info lists.
			fFontSizes.Items.AddRange(new string[] { "8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "26", "28", "36", "48", "72" });
			// Fills the name list with installed family names, in the order the collection returns
			// them.
			InstalledFontCollection installedFonts = new InstalledFontCollection();
			foreach (FontFamily font in installedFonts.Families) {
				fFontNames.Items.Add(font.Name);
			}
			Load += new EventHandler(Font_Load);

			// Initialize the UI from the initial values.
			fFontNames.SelectedItem = fFont.FontFamily.Name;
			// Assigning the text runs FontSize_TextChanged. It selects a matching list entry, or,
			// for a size not in the list, parses the text and rebuilds fFont.
			fFontSize.Text = fFont.SizeInPoints.ToString(System.Globalization.CultureInfo.CurrentCulture);
			// fMask is still All here, so the swatch shows the default fore colour rather than a
			// transparent one.
			UpdateColorButton(fColorButton, fColor);
			UpdateFromFontStyle();
		}

		public Font ChosenFont {
			get { return fFont; }
			// value must not be null, because its Style is read at once. The requested style
			// becomes the font's own style, so later family changes start from it.
			set {
				fFont = value;
				fFontStyle = value.Style;
				if ((fMask & FormatFlags.FontName) == FormatFlags.FontName) {
					// Writing the text runs FontName_TextChanged. An exact list match is then
					// selected, and that selection can rebuild fFont from the family, the new size
					// and fFontStyle.
					fFontName.Text = fFont.FontFamily.Name;
				}
				if ((fMask & FormatFlags.FontSize) == FormatFlags.FontSize) {
					fFontSize.Text = fFont.SizeInPoints.ToString(System.Globalization.CultureInfo.CurrentCulture);
				}
				UpdateFromFontStyle();
				fSample.Invalidate();
			}
		}
		/// <summary>
		/// Reads the family of the font actually built, which can be the sans-serif fallback from
		/// FontNames_SelectedIndexChanged.
		/// </summary>
		public string FontName {
			get { return fFont.FontFamily.Name; }
			set {
				try {
					// If FontFamily throws ArgumentException for an unknown name, fFont and the
					// text box stay unchanged.
					fFont = new Font(value, fFont.SizeInPoints, Format.GetSafeFontStyle(new FontFamily(value), fFontStyle));
					if ((fMask & FormatFlags.FontName) == FormatFlags.FontName) {
						fFontName.Text = value;
					}
				} catch (ArgumentException) {}
			}
		}
		public float FontSize {
			get { return fFont.SizeInPoints; }
			set {
				// Sizes under 4 points become 10 points, so 3 gives a 10-point font.
				float sizePt = value < 4.0f? 10.0f: value;
				// Keeps the style fFont already has. fFontStyle is not reapplied here.
				fFont = new Font(fFont.FontFamily, sizePt, fFont.Style);
				if ((fMask & FormatFlags.FontSize) == FormatFlags.FontSize) {
					// Writing the text runs FontSize_TextChanged, which selects a matching list
					// entry or parses the text and rebuilds fFont from it.
					fFontSize.Text = value.ToString(System.Globalization.CultureInfo.CurrentCulture);
				}
			}
		}
		public Color Color {
			get { return fColor; }
			set {
				fColor = value;
				// Setting a colour marks it as known, so the button shows it instead of a
				// transparent swatch.
				fMask |= FormatFlags.Color;
				UpdateColorButton(fColorButton, value);
				fSample.Invalidate();
			}
		}
		/// <summary>
		/// The collection passed to the ChooseColor popup when the colour button is clicked.
		/// </summary>
		public ColorCollection Colors {
			get { return fColors; }
			set { fColors = value; }
		}
		public Baseline Baseline {
			get { return fBaseline; }
			// Does not touch fMask. An indeterminate superscript or subscript box therefore stays
			// indeterminate after this.
			set {
				fBaseline = value;
				UpdateFromFontStyle();
				fSample.Invalidate();
			}
		}
		public FormatFlags Style {
			// The cast assumes the style bits of FormatFlags match FontStyle's values. This
			// returns the style the family can show, while fFontStyle keeps the requested one.
			get { return (FormatFlags) fFont.Style; }
			set {
				fFontStyle = (FontStyle) value;
				// fFontStyle holds the requested style even when the family lacks it, so a later
				// family change can apply it again.
				fFont = new Font(fFont, Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle));
				UpdateFromFontStyle();
				fSample.Invalidate();
			}
		}
		/// <summary>
		/// Each cleared bit makes its control indeterminate or blank; set bits leave existing
		/// states alone. Blanking the name or size text fires the TextChanged handlers, which
		/// change fMask themselves ("" matches no family and fails to parse). So fMask is assigned
		/// after those lines to make the passed value win, and UpdateColorButton runs after it
		/// because it reads the Color bit.
		/// </summary>
		public FormatFlags Mask {
			get { return fMask; }
			set {
				if ((value & FormatFlags.Bold) != FormatFlags.Bold) {
					fBold.CheckState = CheckState.Indeterminate;
				}
				if ((value & FormatFlags.Italic) != FormatFlags.Italic) {
					fItalic.CheckState = CheckState.Indeterminate;
				}
				if ((value & FormatFlags.Underline) != FormatFlags.Underline) {
					fUnderline.CheckState = CheckState.Indeterminate;
				}
				if ((value & FormatFlags.Strikeout) != FormatFlags.Strikeout) {
					fStrikeout.CheckState = CheckState.Indeterminate;
				}
				// One bit covers both boxes because fBaseline holds a single value.
				if ((value & FormatFlags.Baseline) != FormatFlags.Baseline) {
					fSuperscript.CheckState = CheckState.Indeterminate;
					fSubscript.CheckState = CheckState.Indeterminate;
				}
				if ((value & FormatFlags.FontName) != FormatFlags.FontName) {
					fFontName.Text = "";
				}
				if ((value & FormatFlags.FontSize) != FormatFlags.FontSize) {
					fFontSize.Text = "";
				}
				fMask = value;
				UpdateColorButton(fColorButton, fColor);
				fSample.Invalidate();
			}
		}

/// <summary>
/// Builds every control from the form's resources, so layout, text and accessibility values live in
/// the resource file. The lines that matter to behaviour are these: the event hookups; AutoCheck =
/// false on the six style boxes, so their Click handlers own the check state; the Digits input
/// scope on the size box; and the OK and Cancel DialogResult values with AcceptButton and
/// CancelButton.
/// </summary>
private void InitializeComponent() { 
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormatFont));
			this.fFontName = new System.Windows.Forms.TextBox();
			this.fFontSize = new System.Windows.Forms.TextBox();
			this.fFontNames = new System.Windows.Forms.ListBox();
			this.fFontSizes = new System.Windows.Forms.ListBox();
			this.fColorButton = new System.Windows.Forms.Button();
			this.fBold = new System.Windows.Forms.CheckBox();
			this.fItalic = new System.Windows.Forms.CheckBox();
			this.fUnderline = new System.Windows.Forms.CheckBox();
			this.fSample = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.fSubscript = new System.Windows.Forms.CheckBox();
			this.fSuperscript = new System.Windows.Forms.CheckBox();
			this.fStrikeout = new System.Windows.Forms.CheckBox();
			this.fOK = new System.Windows.Forms.Button();
			this.fCancel = new System.Windows.Forms.Button();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.fInputScopeProvider = new Garviria.Ink.InputScopeProvider(this.components);
			this.groupBox1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// fFontName
			// 
			this.fFontName.AccessibleDescription = resources.GetString("fFontName.AccessibleDescription");
			this.fFontName.AccessibleName = resources.GetString("fFontName.AccessibleName");
			this.fFontName.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFontName.Anchor")));
			this.fFontName.AutoSize = ((bool)(resources.GetObject("fFontName.AutoSize")));
			this.fFontName.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fFontName.BackgroundImage")));
			this.fFontName.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFontName.Dock")));
			this.fFontName.Enabled = ((bool)(resources.GetObject("fFontName.Enabled")));
			this.fFontName.Font = ((System.Drawing.Font)(resources.GetObject("fFontName.Font")));
			this.fFontName.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFontName.ImeMode")));
			this.fFontName.Location = ((System.Drawing.Point)(resources.GetObject("fFontName.Location")));
			this.fFontName.MaxLength = ((int)(resources.GetObject("fFontName.MaxLength")));
			this.fFontName.Multiline = ((bool)(resources.GetObject("fFontName.Multiline")));
			this.fFontName.Name = "fFontName";
			this.fFontName.PasswordChar = ((char)(resources.GetObject("fFontName.PasswordChar")));
			this.fFontName.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFontName.RightToLeft")));
			this.fFontName.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("fFontName.ScrollBars")));
			this.fFontName.Size = ((System.Drawing.Size)(resources.GetObject("fFontName.Size")));
			this.fFontName.TabIndex = ((int)(resources.GetObject("fFontName.TabIndex")));
			this.fFontName.Text = resources.GetString("fFontName.Text");
			this.fFontName.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("fFontName.TextAlign")));
			this.fFontName.Visible = ((bool)(resources.GetObject("fFontName.Visible")));
			this.fFontName.WordWrap = ((bool)(resources.GetObject("fFontName.WordWrap")));
			this.fFontName.TextChanged += new System.EventHandler(this.FontName_TextChanged);
			// 
			// fFontSize
			// 
			this.fFontSize.AccessibleDescription = resources.GetString("fFontSize.AccessibleDescription");
			this.fFontSize.AccessibleName = resources.GetString("fFontSize.AccessibleName");
			this.fFontSize.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFontSize.Anchor")));
			this.fFontSize.AutoSize = ((bool)(resources.GetObject("fFontSize.AutoSize")));
			this.fFontSize.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fFontSize.BackgroundImage")));
			this.fFontSize.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFontSize.Dock")));
			this.fFontSize.Enabled = ((bool)(resources.GetObject("fFontSize.Enabled")));
			this.fFontSize.Font = ((System.Drawing.Font)(resources.GetObject("fFontSize.Font")));
			this.fFontSize.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFontSize.ImeMode")));
			this.fInputScopeProvider.SetInputScope(this.fFontSize, Garviria.Ink.InputScope.Digits);
			this.fFontSize.Location = ((System.Drawing.Point)(resources.GetObject("fFontSize.Location")));
			this.fFontSize.MaxLength = ((int)(resources.GetObject("fFontSize.MaxLength")));
			this.fFontSize.Multiline = ((bool)(resources.GetObject("fFontSize.Multiline")));
			this.fFontSize.Name = "fFontSize";
			this.fFontSize.PasswordChar = ((char)(resources.GetObject("fFontSize.PasswordChar")));
			this.fFontSize.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFontSize.RightToLeft")));
			this.fFontSize.ScrollBars = ((System.Windows.Forms.ScrollBars)(resources.GetObject("fFontSize.ScrollBars")));
			this.fFontSize.Size = ((System.Drawing.Size)(resources.GetObject("fFontSize.Size")));
			this.fFontSize.TabIndex = ((int)(resources.GetObject("fFontSize.TabIndex")));
			this.fFontSize.Text = resources.GetString("fFontSize.Text");
			this.fFontSize.TextAlign = ((System.Windows.Forms.HorizontalAlignment)(resources.GetObject("fFontSize.TextAlign")));
			this.fFontSize.Visible = ((bool)(resources.GetObject("fFontSize.Visible")));
			this.fFontSize.WordWrap = ((bool)(resources.GetObject("fFontSize.WordWrap")));
			this.fFontSize.TextChanged += new System.EventHandler(this.FontSize_TextChanged);
			// 
			// fFontNames
			// 
			this.fFontNames.AccessibleDescription = resources.GetString("fFontNames.AccessibleDescription");
			this.fFontNames.AccessibleName = resources.GetString("fFontNames.AccessibleName");
			this.fFontNames.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFontNames.Anchor")));
			this.fFontNames.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fFontNames.BackgroundImage")));
			this.fFontNames.ColumnWidth = ((int)(resources.GetObject("fFontNames.ColumnWidth")));
			this.fFontNames.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFontNames.Dock")));
			this.fFontNames.Enabled = ((bool)(resources.GetObject("fFontNames.Enabled")));
			this.fFontNames.Font = ((System.Drawing.Font)(resources.GetObject("fFontNames.Font")));
			this.fFontNames.HorizontalExtent = ((int)(resources.GetObject("fFontNames.HorizontalExtent")));
			this.fFontNames.HorizontalScrollbar = ((bool)(resources.GetObject("fFontNames.HorizontalScrollbar")));
			this.fFontNames.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFontNames.ImeMode")));
			this.fFontNames.IntegralHeight = ((bool)(resources.GetObject("fFontNames.IntegralHeight")));
			this.fFontNames.ItemHeight = ((int)(resources.GetObject("fFontNames.ItemHeight")));
			this.fFontNames.Location = ((System.Drawing.Point)(resources.GetObject("fFontNames.Location")));
			this.fFontNames.Name = "fFontNames";
			this.fFontNames.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFontNames.RightToLeft")));
			this.fFontNames.ScrollAlwaysVisible = ((bool)(resources.GetObject("fFontNames.ScrollAlwaysVisible")));
			this.fFontNames.Size = ((System.Drawing.Size)(resources.GetObject("fFontNames.Size")));
			this.fFontNames.TabIndex = ((int)(resources.GetObject("fFontNames.TabIndex")));
			this.fFontNames.Visible = ((bool)(resources.GetObject("fFontNames.Visible")));
			this.fFontNames.SelectedIndexChanged += new System.EventHandler(this.FontNames_SelectedIndexChanged);
			// 
			// fFontSizes
			// 
			this.fFontSizes.AccessibleDescription = resources.GetString("fFontSizes.AccessibleDescription");
			this.fFontSizes.AccessibleName = resources.GetString("fFontSizes.AccessibleName");
			this.fFontSizes.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fFontSizes.Anchor")));
			this.fFontSizes.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fFontSizes.BackgroundImage")));
			this.fFontSizes.ColumnWidth = ((int)(resources.GetObject("fFontSizes.ColumnWidth")));
			this.fFontSizes.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fFontSizes.Dock")));
			this.fFontSizes.Enabled = ((bool)(resources.GetObject("fFontSizes.Enabled")));
			this.fFontSizes.Font = ((System.Drawing.Font)(resources.GetObject("fFontSizes.Font")));
			this.fFontSizes.HorizontalExtent = ((int)(resources.GetObject("fFontSizes.HorizontalExtent")));
			this.fFontSizes.HorizontalScrollbar = ((bool)(resources.GetObject("fFontSizes.HorizontalScrollbar")));
			this.fFontSizes.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fFontSizes.ImeMode")));
			this.fFontSizes.IntegralHeight = ((bool)(resources.GetObject("fFontSizes.IntegralHeight")));
			this.fFontSizes.ItemHeight = ((int)(resources.GetObject("fFontSizes.ItemHeight")));
			this.fFontSizes.Location = ((System.Drawing.Point)(resources.GetObject("fFontSizes.Location")));
			this.fFontSizes.Name = "fFontSizes";
			this.fFontSizes.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fFontSizes.RightToLeft")));
			this.fFontSizes.ScrollAlwaysVisible = ((bool)(resources.GetObject("fFontSizes.ScrollAlwaysVisible")));
			this.fFontSizes.Size = ((System.Drawing.Size)(resources.GetObject("fFontSizes.Size")));
			this.fFontSizes.TabIndex = ((int)(resources.GetObject("fFontSizes.TabIndex")));
			this.fFontSizes.Visible = ((bool)(resources.GetObject("fFontSizes.Visible")));
			this.fFontSizes.SelectedIndexChanged += new System.EventHandler(this.FontSizes_SelectedIndexChanged);
			// 
			// fColorButton
			// 
			this.fColorButton.AccessibleDescription = resources.GetString("fColorButton.AccessibleDescription");
			this.fColorButton.AccessibleName = resources.GetString("fColorButton.AccessibleName");
			this.fColorButton.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fColorButton.Anchor")));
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
			this.fColorButton.Click += new System.EventHandler(this.ColorButton_Click);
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
			this.fBold.Click += new System.EventHandler(this.Bold_Click);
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
			this.fItalic.Click += new System.EventHandler(this.Italic_Click);
			// 
			// fUnderline
			// 
			this.fUnderline.AccessibleDescription = resources.GetString("fUnderline.AccessibleDescription");
			this.fUnderline.AccessibleName = resources.GetString("fUnderline.AccessibleName");
			this.fUnderline.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fUnderline.Anchor")));
			this.fUnderline.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fUnderline.Appearance")));
			this.fUnderline.AutoCheck = false;
			this.fUnderline.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fUnderline.BackgroundImage")));
			this.fUnderline.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fUnderline.CheckAlign")));
			this.fUnderline.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fUnderline.Dock")));
			this.fUnderline.Enabled = ((bool)(resources.GetObject("fUnderline.Enabled")));
			this.fUnderline.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fUnderline.FlatStyle")));
			this.fUnderline.Font = ((System.Drawing.Font)(resources.GetObject("fUnderline.Font")));
			this.fUnderline.Image = ((System.Drawing.Image)(resources.GetObject("fUnderline.Image")));
			this.fUnderline.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fUnderline.ImageAlign")));
			this.fUnderline.ImageIndex = ((int)(resources.GetObject("fUnderline.ImageIndex")));
			this.fUnderline.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fUnderline.ImeMode")));
			this.fUnderline.Location = ((System.Drawing.Point)(resources.GetObject("fUnderline.Location")));
			this.fUnderline.Name = "fUnderline";
			this.fUnderline.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fUnderline.RightToLeft")));
			this.fUnderline.Size = ((System.Drawing.Size)(resources.GetObject("fUnderline.Size")));
			this.fUnderline.TabIndex = ((int)(resources.GetObject("fUnderline.TabIndex")));
			this.fUnderline.Text = resources.GetString("fUnderline.Text");
			this.fUnderline.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fUnderline.TextAlign")));
			this.fUnderline.Visible = ((bool)(resources.GetObject("fUnderline.Visible")));
			this.fUnderline.Click += new System.EventHandler(this.Underline_Click);
			// 
			// fSample
			// 
			this.fSample.AccessibleDescription = resources.GetString("fSample.AccessibleDescription");
			this.fSample.AccessibleName = resources.GetString("fSample.AccessibleName");
			this.fSample.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fSample.Anchor")));
			this.fSample.AutoScroll = ((bool)(resources.GetObject("fSample.AutoScroll")));
			this.fSample.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("fSample.AutoScrollMargin")));
			this.fSample.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("fSample.AutoScrollMinSize")));
			this.fSample.BackColor = System.Drawing.SystemColors.Window;
			this.fSample.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fSample.BackgroundImage")));
			this.fSample.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fSample.Dock")));
			this.fSample.Enabled = ((bool)(resources.GetObject("fSample.Enabled")));
			this.fSample.Font = ((System.Drawing.Font)(resources.GetObject("fSample.Font")));
			this.fSample.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fSample.ImeMode")));
			this.fSample.Location = ((System.Drawing.Point)(resources.GetObject("fSample.Location")));
			this.fSample.Name = "fSample";
			this.fSample.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fSample.RightToLeft")));
			this.fSample.Size = ((System.Drawing.Size)(resources.GetObject("fSample.Size")));
			this.fSample.TabIndex = ((int)(resources.GetObject("fSample.TabIndex")));
			this.fSample.Text = resources.GetString("fSample.Text");
			this.fSample.Visible = ((bool)(resources.GetObject("fSample.Visible")));
			this.fSample.Paint += new System.Windows.Forms.PaintEventHandler(this.Sample_Paint);
			// 
			// label1
			// 
			this.label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
			this.label1.AccessibleName = resources.GetString("label1.AccessibleName");
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label1.Anchor")));
			this.label1.AutoSize = ((bool)(resources.GetObject("label1.AutoSize")));
			this.label1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label1.Dock")));
			this.label1.Enabled = ((bool)(resources.GetObject("label1.Enabled")));
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Font = ((System.Drawing.Font)(resources.GetObject("label1.Font")));
			this.label1.Image = ((System.Drawing.Image)(resources.GetObject("label1.Image")));
			this.label1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.ImageAlign")));
			this.label1.ImageIndex = ((int)(resources.GetObject("label1.ImageIndex")));
			this.label1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label1.ImeMode")));
			this.label1.Location = ((System.Drawing.Point)(resources.GetObject("label1.Location")));
			this.label1.Name = "label1";
			this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label1.RightToLeft")));
			this.label1.Size = ((System.Drawing.Size)(resources.GetObject("label1.Size")));
			this.label1.TabIndex = ((int)(resources.GetObject("label1.TabIndex")));
			this.label1.Text = resources.GetString("label1.Text");
			this.label1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.TextAlign")));
			this.label1.Visible = ((bool)(resources.GetObject("label1.Visible")));
			// 
			// label2
			// 
			this.label2.AccessibleDescription = resources.GetString("label2.AccessibleDescription");
			this.label2.AccessibleName = resources.GetString("label2.AccessibleName");
			this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label2.Anchor")));
			this.label2.AutoSize = ((bool)(resources.GetObject("label2.AutoSize")));
			this.label2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label2.Dock")));
			this.label2.Enabled = ((bool)(resources.GetObject("label2.Enabled")));
			this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label2.Font = ((System.Drawing.Font)(resources.GetObject("label2.Font")));
			this.label2.Image = ((System.Drawing.Image)(resources.GetObject("label2.Image")));
			this.label2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.ImageAlign")));
			this.label2.ImageIndex = ((int)(resources.GetObject("label2.ImageIndex")));
			this.label2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label2.ImeMode")));
			this.label2.Location = ((System.Drawing.Point)(resources.GetObject("label2.Location")));
			this.label2.Name = "label2";
			this.label2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label2.RightToLeft")));
			this.label2.Size = ((System.Drawing.Size)(resources.GetObject("label2.Size")));
			this.label2.TabIndex = ((int)(resources.GetObject("label2.TabIndex")));
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.TextAlign")));
			this.label2.Visible = ((bool)(resources.GetObject("label2.Visible")));
			// 
			// label3
			// 
			this.label3.AccessibleDescription = resources.GetString("label3.AccessibleDescription");
			this.label3.AccessibleName = resources.GetString("label3.AccessibleName");
			this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label3.Anchor")));
			this.label3.AutoSize = ((bool)(resources.GetObject("label3.AutoSize")));
			this.label3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label3.Dock")));
			this.label3.Enabled = ((bool)(resources.GetObject("label3.Enabled")));
			this.label3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label3.Font = ((System.Drawing.Font)(resources.GetObject("label3.Font")));
			this.label3.Image = ((System.Drawing.Image)(resources.GetObject("label3.Image")));
			this.label3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.ImageAlign")));
			this.label3.ImageIndex = ((int)(resources.GetObject("label3.ImageIndex")));
			this.label3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label3.ImeMode")));
			this.label3.Location = ((System.Drawing.Point)(resources.GetObject("label3.Location")));
			this.label3.Name = "label3";
			this.label3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label3.RightToLeft")));
			this.label3.Size = ((System.Drawing.Size)(resources.GetObject("label3.Size")));
			this.label3.TabIndex = ((int)(resources.GetObject("label3.TabIndex")));
			this.label3.Text = resources.GetString("label3.Text");
			this.label3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.TextAlign")));
			this.label3.Visible = ((bool)(resources.GetObject("label3.Visible")));
			// 
			// groupBox1
			// 
			this.groupBox1.AccessibleDescription = resources.GetString("groupBox1.AccessibleDescription");
			this.groupBox1.AccessibleName = resources.GetString("groupBox1.AccessibleName");
			this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("groupBox1.Anchor")));
			this.groupBox1.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("groupBox1.BackgroundImage")));
			this.groupBox1.Controls.Add(this.fSubscript);
			this.groupBox1.Controls.Add(this.fSuperscript);
			this.groupBox1.Controls.Add(this.fStrikeout);
			this.groupBox1.Controls.Add(this.label1);
			this.groupBox1.Controls.Add(this.fColorButton);
			this.groupBox1.Controls.Add(this.fItalic);
			this.groupBox1.Controls.Add(this.fUnderline);
			this.groupBox1.Controls.Add(this.fBold);
			this.groupBox1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("groupBox1.Dock")));
			this.groupBox1.Enabled = ((bool)(resources.GetObject("groupBox1.Enabled")));
			this.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1.Font = ((System.Drawing.Font)(resources.GetObject("groupBox1.Font")));
			this.groupBox1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("groupBox1.ImeMode")));
			this.groupBox1.Location = ((System.Drawing.Point)(resources.GetObject("groupBox1.Location")));
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("groupBox1.RightToLeft")));
			this.groupBox1.Size = ((System.Drawing.Size)(resources.GetObject("groupBox1.Size")));
			this.groupBox1.TabIndex = ((int)(resources.GetObject("groupBox1.TabIndex")));
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = resources.GetString("groupBox1.Text");
			this.groupBox1.Visible = ((bool)(resources.GetObject("groupBox1.Visible")));
			// 
			// fSubscript
			// 
			this.fSubscript.AccessibleDescription = resources.GetString("fSubscript.AccessibleDescription");
			this.fSubscript.AccessibleName = resources.GetString("fSubscript.AccessibleName");
			this.fSubscript.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fSubscript.Anchor")));
			this.fSubscript.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fSubscript.Appearance")));
			this.fSubscript.AutoCheck = false;
			this.fSubscript.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fSubscript.BackgroundImage")));
			this.fSubscript.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSubscript.CheckAlign")));
			this.fSubscript.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fSubscript.Dock")));
			this.fSubscript.Enabled = ((bool)(resources.GetObject("fSubscript.Enabled")));
			this.fSubscript.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fSubscript.FlatStyle")));
			this.fSubscript.Font = ((System.Drawing.Font)(resources.GetObject("fSubscript.Font")));
			this.fSubscript.Image = ((System.Drawing.Image)(resources.GetObject("fSubscript.Image")));
			this.fSubscript.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSubscript.ImageAlign")));
			this.fSubscript.ImageIndex = ((int)(resources.GetObject("fSubscript.ImageIndex")));
			this.fSubscript.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fSubscript.ImeMode")));
			this.fSubscript.Location = ((System.Drawing.Point)(resources.GetObject("fSubscript.Location")));
			this.fSubscript.Name = "fSubscript";
			this.fSubscript.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fSubscript.RightToLeft")));
			this.fSubscript.Size = ((System.Drawing.Size)(resources.GetObject("fSubscript.Size")));
			this.fSubscript.TabIndex = ((int)(resources.GetObject("fSubscript.TabIndex")));
			this.fSubscript.Text = resources.GetString("fSubscript.Text");
			this.fSubscript.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSubscript.TextAlign")));
			this.fSubscript.Visible = ((bool)(resources.GetObject("fSubscript.Visible")));
			this.fSubscript.Click += new System.EventHandler(this.Subscript_Click);
			// 
			// fSuperscript
			// 
			this.fSuperscript.AccessibleDescription = resources.GetString("fSuperscript.AccessibleDescription");
			this.fSuperscript.AccessibleName = resources.GetString("fSuperscript.AccessibleName");
			this.fSuperscript.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fSuperscript.Anchor")));
			this.fSuperscript.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fSuperscript.Appearance")));
			this.fSuperscript.AutoCheck = false;
			this.fSuperscript.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fSuperscript.BackgroundImage")));
			this.fSuperscript.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSuperscript.CheckAlign")));
			this.fSuperscript.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fSuperscript.Dock")));
			this.fSuperscript.Enabled = ((bool)(resources.GetObject("fSuperscript.Enabled")));
			this.fSuperscript.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fSuperscript.FlatStyle")));
			this.fSuperscript.Font = ((System.Drawing.Font)(resources.GetObject("fSuperscript.Font")));
			this.fSuperscript.Image = ((System.Drawing.Image)(resources.GetObject("fSuperscript.Image")));
			this.fSuperscript.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSuperscript.ImageAlign")));
			this.fSuperscript.ImageIndex = ((int)(resources.GetObject("fSuperscript.ImageIndex")));
			this.fSuperscript.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fSuperscript.ImeMode")));
			this.fSuperscript.Location = ((System.Drawing.Point)(resources.GetObject("fSuperscript.Location")));
			this.fSuperscript.Name = "fSuperscript";
			this.fSuperscript.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fSuperscript.RightToLeft")));
			this.fSuperscript.Size = ((System.Drawing.Size)(resources.GetObject("fSuperscript.Size")));
			this.fSuperscript.TabIndex = ((int)(resources.GetObject("fSuperscript.TabIndex")));
			this.fSuperscript.Text = resources.GetString("fSuperscript.Text");
			this.fSuperscript.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fSuperscript.TextAlign")));
			this.fSuperscript.Visible = ((bool)(resources.GetObject("fSuperscript.Visible")));
			this.fSuperscript.Click += new System.EventHandler(this.Superscript_Click);
			// 
			// fStrikeout
			// 
			this.fStrikeout.AccessibleDescription = resources.GetString("fStrikeout.AccessibleDescription");
			this.fStrikeout.AccessibleName = resources.GetString("fStrikeout.AccessibleName");
			this.fStrikeout.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fStrikeout.Anchor")));
			this.fStrikeout.Appearance = ((System.Windows.Forms.Appearance)(resources.GetObject("fStrikeout.Appearance")));
			this.fStrikeout.AutoCheck = false;
			this.fStrikeout.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fStrikeout.BackgroundImage")));
			this.fStrikeout.CheckAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fStrikeout.CheckAlign")));
			this.fStrikeout.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fStrikeout.Dock")));
			this.fStrikeout.Enabled = ((bool)(resources.GetObject("fStrikeout.Enabled")));
			this.fStrikeout.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fStrikeout.FlatStyle")));
			this.fStrikeout.Font = ((System.Drawing.Font)(resources.GetObject("fStrikeout.Font")));
			this.fStrikeout.Image = ((System.Drawing.Image)(resources.GetObject("fStrikeout.Image")));
			this.fStrikeout.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fStrikeout.ImageAlign")));
			this.fStrikeout.ImageIndex = ((int)(resources.GetObject("fStrikeout.ImageIndex")));
			this.fStrikeout.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fStrikeout.ImeMode")));
			this.fStrikeout.Location = ((System.Drawing.Point)(resources.GetObject("fStrikeout.Location")));
			this.fStrikeout.Name = "fStrikeout";
			this.fStrikeout.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fStrikeout.RightToLeft")));
			this.fStrikeout.Size = ((System.Drawing.Size)(resources.GetObject("fStrikeout.Size")));
			this.fStrikeout.TabIndex = ((int)(resources.GetObject("fStrikeout.TabIndex")));
			this.fStrikeout.Text = resources.GetString("fStrikeout.Text");
			this.fStrikeout.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fStrikeout.TextAlign")));
			this.fStrikeout.Visible = ((bool)(resources.GetObject("fStrikeout.Visible")));
			this.fStrikeout.Click += new System.EventHandler(this.Strikeout_Click);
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
			// groupBox2
			// 
			this.groupBox2.AccessibleDescription = resources.GetString("groupBox2.AccessibleDescription");
			this.groupBox2.AccessibleName = resources.GetString("groupBox2.AccessibleName");
			this.groupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("groupBox2.Anchor")));
			this.groupBox2.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("groupBox2.BackgroundImage")));
			this.groupBox2.Controls.Add(this.fSample);
			this.groupBox2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("groupBox2.Dock")));
			this.groupBox2.Enabled = ((bool)(resources.GetObject("groupBox2.Enabled")));
			this.groupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox2.Font = ((System.Drawing.Font)(resources.GetObject("groupBox2.Font")));
			this.groupBox2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("groupBox2.ImeMode")));
			this.groupBox2.Location = ((System.Drawing.Point)(resources.GetObject("groupBox2.Location")));
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("groupBox2.RightToLeft")));
			this.groupBox2.Size = ((System.Drawing.Size)(resources.GetObject("groupBox2.Size")));
			this.groupBox2.TabIndex = ((int)(resources.GetObject("groupBox2.TabIndex")));
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = resources.GetString("groupBox2.Text");
			this.groupBox2.Visible = ((bool)(resources.GetObject("groupBox2.Visible")));
			// 
			// FormatFont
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
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.fCancel);
			this.Controls.Add(this.fOK);
			this.Controls.Add(this.groupBox1);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.fFontSizes);
			this.Controls.Add(this.fFontNames);
			this.Controls.Add(this.fFontSize);
			this.Controls.Add(this.fFontName);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "FormatFont";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.groupBox1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Hooked to Load in the constructor. It does nothing, so all setup happens in the
		/// constructor and the property setters.
		/// </summary>
		private void Font_Load(object sender, System.EventArgs e) {
		}

		/// <summary>
		/// Redraws the button image from color and the Color bit of fMask. This is why Mask and
		/// Color call it only after they change fMask.
		/// </summary>
		private void UpdateColorButton(Button button, Color color) {
			Bitmap bitmap = new Bitmap(32, 16);
			// A mixed or empty colour is drawn as a transparent swatch.
			if (color.IsEmpty || (fMask & FormatFlags.Color) != FormatFlags.Color)
				color = Color.Transparent;

			using (Graphics graphics = Graphics.FromImage(bitmap)) {
				graphics.PageUnit = GraphicsUnit.Pixel;
				graphics.FillRectangle(Brushes.Transparent, 0, 0, 32, 16-2);
				// 32x16 bitmap: a 20x14 swatch on the left and a drop-down arrow at (26,6),
				// (30,6), (28,8).
				Rectangle rect = new Rectangle(0, 0, 32-12, 16-2);
				SolidBrush brush = new SolidBrush(color);
				graphics.FillRectangle(brush, rect);
				graphics.DrawRectangle(Pens.LightGray, rect);
				Point pt = new Point(32-4, 10-3);
				Point[] pts = new Point[] {
					new Point(pt.X - 2, pt.Y - 1),
					new Point(pt.X + 2, pt.Y - 1),
					new Point(pt.X, pt.Y + 1)
				};
				graphics.FillPolygon(Brushes.Black, pts);
				graphics.DrawPolygon(Pens.Black, pts);
			}
			button.Image = bitmap;
			fColorButton.Invalidate();
		}

		private void FontNames_SelectedIndexChanged(object sender, System.EventArgs e) {
			// SelectedIndex is -1 after FontName_TextChanged calls ClearSelected, so typing a name
			// not in the list leaves fFont unchanged here.
			if (fFontNames.SelectedIndex != -1) {
				// The flag stops FontName_TextChanged from searching the list again and changing
				// the selection while the text is being set from it.
				fIgnoreEvent = true;
				fFontName.Text = (string) fFontNames.SelectedItem;
				fIgnoreEvent = false;
				FontFamily fontFamily = null;
				try {
					// Built from the text just copied from the list, so it equals the selected
					// item.
					fontFamily = new FontFamily(fFontName.Text);
				} catch (ArgumentException) {
					// Use the built-in sans-serif font if we can't create
					fontFamily = new FontFamily(GenericFontFamilies.SansSerif);
				}

				// A pick from the list is always a single known name.
				fMask |= FormatFlags.FontName;
				// GetSafeFontStyle decides how much of fFontStyle the new family gets. fFontStyle
				// itself is kept for the next family.
				FontStyle fontStyle = Format.GetSafeFontStyle(fontFamily, fFontStyle);
				fFont = new Font(fontFamily, fFont.SizeInPoints, fontStyle);
				UpdateFromFontStyle();
				fSample.Invalidate();
			}
		}

		private void FontSizes_SelectedIndexChanged(object sender, System.EventArgs e) {
			if (fFontSizes.SelectedIndex != -1) {
				fIgnoreEvent = true;
				fFontSize.Text = (string) fFontSizes.SelectedItem;
				fIgnoreEvent = false;

				// A list pick is always a single known size.
				fMask |= FormatFlags.FontSize;
				FontStyle fontStyle = Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle);
				// List items are whole numbers parsed with the current culture, the same culture
				// used to format them.
				fFont = new Font(fFont.FontFamily, Single.Parse(fFontSize.Text, System.Globalization.CultureInfo.CurrentCulture), fontStyle);
				// No UpdateFromFontStyle call is made: the family, and so which boxes are enabled,
				// has not changed.
				fSample.Invalidate();
			}
		}

		private void Sample_Paint(object sender, System.Windows.Forms.PaintEventArgs e) {
			// Works on a copy so the smaller superscript or subscript preview never replaces
			// fFont.
			Font font = (Font) fFont.Clone();
			if (fBaseline != Baseline.Normal) {
				// Superscript and subscript only shrink the preview to 75%, so 12pt becomes 9pt.
				// The baseline is not moved.
				font = new Font(font.FontFamily, font.SizeInPoints * 0.75f, font.Style);
			}
			StringFormat format = new StringFormat();
			format.LineAlignment = StringAlignment.Center;
			format.Alignment = StringAlignment.Center;
			// Uses fColor even when the Color bit is clear, unlike the button's transparent
			// swatch.
			e.Graphics.DrawString("AaBbYyZz", font, new SolidBrush(fColor), fSample.ClientRectangle, format);
		}

		private void FontName_TextChanged(object sender, System.EventArgs e) {
			if (fIgnoreEvent) return;

			// FindString matches a prefix and is used only to scroll. FindStringExact decides the
			// selection. ListBox compares both without regard to case.
			int startIndex = fFontNames.FindString(fFontName.Text);
			int exactStart = fFontNames.FindStringExact(fFontName.Text);

			// Scroll to what we found anyway so the user can see the closest match.
			if (startIndex != ListBox.NoMatches) {
				fFontNames.TopIndex = startIndex;
			}

			if (exactStart != ListBox.NoMatches) {
				if (fFontNames.SelectedIndex != exactStart) {
					// Selecting the list item rewrites the text box and resets the caret. Saving
					// and restoring it lets the user keep typing where they were.
					int saveSeltart = fFontName.SelectionStart;
					// This runs FontNames_SelectedIndexChanged, which sets fIgnoreEvent while it
					// rewrites the text, so this handler is not entered again.
					fFontNames.SelectedIndex = exactStart;
					if (saveSeltart != -1) {
						fFontName.SelectionStart = saveSeltart;
						fFontName.SelectionLength = 0;
					}
				}
				// An exact match always marks the name as known, even when that item was already
				// selected.
				fMask |= FormatFlags.FontName;
			} else {
				// Let the user use a font not in the list.
				fFontNames.ClearSelected();
				// A name not in the list still counts as known if a FontFamily can be built from
				// it. Otherwise the FontName bit is cleared.
				try {
					// The family object is only a probe and is not kept. Only a list selection
					// rebuilds fFont with a new family, so this branch changes the mask alone.
					new FontFamily(fFontName.Text);
					fMask |= FormatFlags.FontName;
				} catch (Exception) {
					fMask &= ~FormatFlags.FontName;
				}
			}
		}

		private void FontSize_TextChanged(object sender, System.EventArgs e) {
			if (fIgnoreEvent) return;

			// Example: typing 1 scrolls to 10, the first item starting with 1. There is no exact
			// match, so the text is parsed and fFont becomes 1 pt. Typing a second digit, 2, gives
			// 12, which matches the list and selects it.
			int startIndex = fFontSizes.FindString(fFontSize.Text);
			int exactStart = fFontSizes.FindStringExact(fFontSize.Text);

			// Scroll to what we found anyway so the user can see the closest match.
			if (startIndex != ListBox.NoMatches) {
				fFontSizes.TopIndex = startIndex;
			}

			if (exactStart != ListBox.NoMatches) {
				if (fFontSizes.SelectedIndex != exactStart) {
					int saveSeltart = fFontSize.SelectionStart;
					fFontSizes.SelectedIndex = exactStart;
					if (saveSeltart != -1) {
						fFontSize.SelectionStart = saveSeltart;
						fFontSize.SelectionLength = 0;
					}
				}
				fMask |= FormatFlags.FontSize;
			} else {
				// We need a valid number no matter what the user types.
				fFontSizes.ClearSelected();
				// The FontSize bit is set only if the typed text parses as a number.
				try {
					// Unlike the FontSize setter, no minimum is applied here, so 2 gives a 2-point
					// font. Empty or non-numeric text throws FormatException, and a size of 0 or
					// less makes the Font constructor throw ArgumentException. Both clear the bit
					// and leave fFont as it was.
					float size = Single.Parse(fFontSize.Text, System.Globalization.CultureInfo.CurrentCulture);
					fFont = new Font(fFont.FontFamily, size, Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle));
					fMask |= FormatFlags.FontSize;
					fSample.Invalidate();
				} catch (FormatException) {
					fMask &= ~FormatFlags.FontSize;
				} catch (ArgumentException) {
					fMask &= ~FormatFlags.FontSize;
				}
			}
		}

		private void ColorButton_Click(object sender, System.EventArgs e) {
			// The popup gets the same collection as Colors, not a copy, so it works on the
			// caller's list.
			ChooseColor choose = new ChooseColor();
			choose.Colors = fColors;
			choose.AllowNone = false;
			// Places the popup at the button's bottom-left corner, in screen coordinates.
			Point pt = fColorButton.PointToScreen(new Point(0, fColorButton.Height));
			// Cancelling leaves fColor and the Color bit unchanged.
			if (choose.ShowPopup(pt) == DialogResult.OK) {
				fColor = choose.Color;
				fMask |= FormatFlags.Color;
				UpdateColorButton(fColorButton, fColor);
				fSample.Invalidate();
			}
		}

		private void Bold_Click(object sender, System.EventArgs e) {
			// AutoCheck is false, so this handler sets the state. Checked is also true when the
			// box is Indeterminate, so that case is tested on its own and a click turns it into
			// Checked.
			bool state = !fBold.Checked || fBold.CheckState == CheckState.Indeterminate;
			if (state) {
				if (fBold.CheckState == CheckState.Indeterminate) {
					// UpdateFromFontStyle skips indeterminate boxes, so the box has to be checked
					// here before the style bit can show.
					fBold.CheckState = CheckState.Checked;
					fMask |= FormatFlags.Bold;
				}
				fFontStyle |= FontStyle.Bold;
			} else {
				// Clearing from Checked never sets the Bold mask bit, because the box was already
				// definite.
				fFontStyle &= ~FontStyle.Bold;
			}
			// This Font constructor keeps the family and size and changes only the style.
			fFont = new Font(fFont, Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle));
			UpdateFromFontStyle();
			fSample.Invalidate();
		}

		private void Italic_Click(object sender, System.EventArgs e) {
			// Same click rules as Bold_Click, applied to the italic box and its mask bit.
			bool state = !fItalic.Checked || fItalic.CheckState == CheckState.Indeterminate;
			if (state) {
				if (fItalic.CheckState == CheckState.Indeterminate) {
					fItalic.CheckState = CheckState.Checked;
					fMask |= FormatFlags.Italic;
				}
				fFontStyle |= FontStyle.Italic;
			} else {
				fFontStyle &= ~FontStyle.Italic;
			}
			fFont = new Font(fFont, Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle));
			UpdateFromFontStyle();
			fSample.Invalidate();
		}

		private void Underline_Click(object sender, System.EventArgs e) {
			// Same click rules as Bold_Click, applied to underline.
			bool state = !fUnderline.Checked || fUnderline.CheckState == CheckState.Indeterminate;
			if (state) {
				if (fUnderline.CheckState == CheckState.Indeterminate) {
					fUnderline.CheckState = CheckState.Checked;
					fMask |= FormatFlags.Underline;
				}
				fFontStyle |= FontStyle.Underline;
			} else {
				fFontStyle &= ~FontStyle.Underline;
			}
			fFont = new Font(fFont, Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle));
			UpdateFromFontStyle();
			fSample.Invalidate();
		}

		private void Strikeout_Click(object sender, System.EventArgs e) {
			// Same click rules as Bold_Click, applied to strikeout.
			bool state = !fStrikeout.Checked || fStrikeout.CheckState == CheckState.Indeterminate;
			if (state) {
				if (fStrikeout.CheckState == CheckState.Indeterminate) {
					fStrikeout.CheckState = CheckState.Checked;
					fMask |= FormatFlags.Strikeout;
				}
				fFontStyle |= FontStyle.Strikeout;
			} else {
				fFontStyle &= ~FontStyle.Strikeout;
			}
			fFont = new Font(fFont, Format.GetSafeFontStyle(fFont.FontFamily, fFontStyle));
			UpdateFromFontStyle();
			fSample.Invalidate();
		}

		/// <summary>
		/// Subscript gets no explicit change here. UpdateFromFontStyle unchecks it because
		/// fBaseline holds one value, unless that box is indeterminate.
		/// </summary>
		private void Superscript_Click(object sender, System.EventArgs e) {
			if (!fSuperscript.Checked || fSuperscript.CheckState == CheckState.Indeterminate) {
				if (fSuperscript.CheckState == CheckState.Indeterminate) {
					fSuperscript.CheckState = CheckState.Checked;
					fMask |= FormatFlags.Baseline;
				}
				// The check here and the mask bit cover only this box. An indeterminate subscript
				// box stays indeterminate.
				fBaseline = Baseline.Superscript;
			} else {
				fBaseline = Baseline.Normal;
			}
			UpdateFromFontStyle();
			fSample.Invalidate();
		}

		/// <summary>
		/// Mirrors Superscript_Click. Choosing Subscript moves fBaseline off Superscript, so
		/// UpdateFromFontStyle unchecks the superscript box unless that box is indeterminate.
		/// </summary>
		private void Subscript_Click(object sender, System.EventArgs e) {
			if (!fSubscript.Checked || fSubscript.CheckState == CheckState.Indeterminate) {
				if (fSubscript.CheckState == CheckState.Indeterminate) {
					fSubscript.CheckState = CheckState.Checked;
					fMask |= FormatFlags.Baseline;
				}
				fBaseline = Baseline.Subscript;
			} else {
				fBaseline = Baseline.Normal;
			}
			UpdateFromFontStyle();
			fSample.Invalidate();
		}

		/// <summary>
		/// Syncs the boxes from the font's actual style and fBaseline, skipping indeterminate ones.
		/// It then enables each style box only if the family offers that style.
		/// </summary>
		private void UpdateFromFontStyle() {
			if (fBold.CheckState != CheckState.Indeterminate) {
				if ((fFont.Style & FontStyle.Bold) == FontStyle.Bold) {
					fBold.Checked = true;
				} else {
					fBold.Checked = false;
				}
			}
			if (fItalic.CheckState != CheckState.Indeterminate) {
				if ((fFont.Style & FontStyle.Italic) == FontStyle.Italic) {
					fItalic.Checked = true;
				} else {
					fItalic.Checked = false;
				}
			}
			if (fUnderline.CheckState != CheckState.Indeterminate) {
				if ((fFont.Style & FontStyle.Underline) == FontStyle.Underline) {
					fUnderline.Checked = true;
				} else {
					fUnderline.Checked = false;
				}
			}
			if (fStrikeout.CheckState != CheckState.Indeterminate) {
				if ((fFont.Style & FontStyle.Strikeout) == FontStyle.Strikeout) {
					fStrikeout.Checked = true;
				} else {
					fStrikeout.Checked = false;
				}
			}
			// These two boxes follow fBaseline, not the font style, so at most one of them ends up
			// checked.
			if (fSuperscript.CheckState != CheckState.Indeterminate) {
				if (fBaseline == Baseline.Superscript) {
					fSuperscript.Checked = true;
				} else {
					fSuperscript.Checked = false;
				}
			}
			if (fSubscript.CheckState != CheckState.Indeterminate) {
				if (fBaseline == Baseline.Subscript) {
					fSubscript.Checked = true;
				} else {
					fSubscript.Checked = false;
				}
			}

			// Enabling follows the family of the font actually built, such as the sans-serif
			// fallback. A disabled box keeps its check state.
			FontFamily fontFamily = fFont.FontFamily;

			bool boldItalic = fontFamily.IsStyleAvailable(FontStyle.Bold) && fontFamily.IsStyleAvailable(FontStyle.Italic);

			// Disable controls for styles that can't be found.
			if (!fontFamily.IsStyleAvailable(FontStyle.Bold) && !boldItalic) {
				fBold.Enabled = false;
			} else {
				fBold.Enabled = true;
			}
			if (!fontFamily.IsStyleAvailable(FontStyle.Italic) && !boldItalic) {
				fItalic.Enabled = false;
			} else {
				fItalic.Enabled = true;
			}
			// Underline and strikeout are enabled only by their own availability in the family.
			if (!fontFamily.IsStyleAvailable(FontStyle.Underline)) {
				fUnderline.Enabled = false;
			} else {
				fUnderline.Enabled = true;
			}
			if (!fontFamily.IsStyleAvailable(FontStyle.Strikeout)) {
				fStrikeout.Enabled = false;
			} else {
				fStrikeout.Enabled = true;
			}
		}
	}
}
