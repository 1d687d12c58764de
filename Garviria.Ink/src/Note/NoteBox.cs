using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.ComponentModel.Design;
using Microsoft.Win32;

namespace Garviria.Ink.Note
{
	/// <summary>
	/// An ink enabled note control. The control is comprised of a note and a pen
	/// toolbar that can be used to edit the note. This control also relects the 
	/// most important properties from the Note class.
	/// </summary>
	[ToolboxBitmap(typeof(NoteBox))]
	[Designer(typeof(Designer))]
	public class NoteBox : System.Windows.Forms.Control
	{
		/// <summary>
		/// Create a new note box.
		/// </summary>
		public NoteBox()
		{
			InitializeComponent();

			// Share the toolbar's stylus state, colours and writing instruments with the note, so
			// a choice made on the toolbar takes effect on the note at once. This must follow
			// InitializeComponent, because the fields are created there.
			fNote.StylusState = fToolbar.StylusState;
			fNote.ColorCollection = fToolbar.ColorCollection;
			fNote.WritingInstruments = fToolbar.WritingInstruments;
			// Toolbar commands are sent to the note rather than to this control.
			fToolbar.CommandTarget = fNote;

			// CreateParams reads this field when the window handle is created. None adds no border
			// style, which matches the DefaultValue on BorderStyle.
			fBorderStyle = BorderStyle.None;
		}

		/// <summary>
		/// Dispose resources owned by this control.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// The components container is only disposed on an explicit Dispose, not during
			// finalisation.
			if(disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			// The base control disposes the child controls, including the toolbar and the note.
			base.Dispose(disposing);
		}
 
		/// <summary>
		/// Gets or sets the site that this control belongs to.
		/// </summary>
		public override ISite Site
		{
			get
			{
				return base.Site;
			}
			set
			{
				// Set the base site first, because DesignMode is derived from the site.
				base.Site = value;
				// Disable note during design mode
				if(DesignMode)
				{
					// The note is disabled in the designer so a pen or mouse cannot draw ink onto
					// the design surface.
					fNote.Enabled = false;

					// Don't do ink analysis during design mode
					fNote.Document.StopBackgroundAnalysis();
				}
			}
		}

		/// <summary>
		/// Modify the border style.
		/// </summary>
		protected override CreateParams CreateParams
		{
			// CreateParams shapes the native window, so callers through this getter need unmanaged
			// code permission.
			[System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)] 
			get
			{
				CreateParams cp = base.CreateParams;
				// BorderStyle.None matches no case and leaves the styles unchanged.
				switch (fBorderStyle) 
				{
					case BorderStyle.FixedSingle:
						cp.Style = cp.Style | WindowStyles.WS_BORDER;
						break;

					case BorderStyle.Fixed3D:
						cp.ExStyle = cp.ExStyle | WindowExStyles.WS_EX_CLIENTEDGE;
						break;
				}
				return cp;
			}
		}

		/// <summary>
		/// Pass on the focus to the note.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			// This control only hosts the toolbar and the note, so input focus is passed on to the
			// note.
			fNote.Focus();
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Initialize child controls.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.fToolbar = new NoteToolbar();
			this.fNote = new Note();
			this.SuspendLayout();

			// fToolbar
			this.fToolbar.Location = new System.Drawing.Point(0, 0);
			this.fToolbar.Name = "fToolbar";
			this.fToolbar.Dock = DockStyle.Top;
			this.fToolbar.Size = new System.Drawing.Size(496, 26);
			this.fToolbar.TabStop = false;

			// fNote
			this.fNote.BackColor = System.Drawing.Color.White;
			this.fNote.Dock = System.Windows.Forms.DockStyle.Fill;
			this.fNote.Location = new System.Drawing.Point(0, 52);
			this.fNote.Name = "fNote";
			this.fNote.Size = new System.Drawing.Size(496, 396);
			this.fNote.TabIndex = 0;

			// Add child controls
			this.Controls.Add(this.fNote);
			this.Controls.Add(this.fToolbar);

			// NoteBox
			this.Name = "NoteBox";
			this.Size = new System.Drawing.Size(496, 448);
			this.ResumeLayout(false);
		}
		#endregion

		#region Public properties

		/// <summary>
		/// Gets or sets the background image for the note.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(null)]
		[Description("The background image for the note")]
		public override Image BackgroundImage
		{
			set
			{
				// Only assign when the image actually changes, so setting the same image again
				// does not reassign it on the note.
				if( fNote.BackgroundImage != value )
					fNote.BackgroundImage = value;
			}
			get
			{
				return fNote.BackgroundImage;
			}
		}
		
		/// <summary>
		/// Gets or sets the background color for the editor note.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("White")]
		[Description("The background color for the note")]
		public override Color BackColor
		{
			set
			{
				fNote.BackColor = value;
			}
			get
			{
				return fNote.BackColor;
			}
		}
		
		/// <summary>
		/// Gets or sets the border style for this note box.
		/// </summary>
		[Category("Appearance")]
		[Description("The border style for the control")]
		[DefaultValue(BorderStyle.None)]
		public System.Windows.Forms.BorderStyle BorderStyle
		{
			set
			{
				if (value != fBorderStyle) 
				{
					fBorderStyle = value;
					// UpdateStyles re-reads CreateParams and applies it to the existing window.
					// Without it, a new border would only show once the handle is recreated.
					UpdateStyles();

					// Repaint so the changed border and client area are drawn.
					Invalidate();
				}
			}
			get
			{
				return fBorderStyle;
			}
		}

		/// <summary>
		/// Gets the color collection that belongs to the note.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ColorCollection ColorCollection
		{
			set
			{
				// The note and the toolbar must hold the same instance. The getter reads only the
				// note's collection.
				fNote.ColorCollection = value;
				fToolbar.ColorCollection = value;
			}
			get
			{
				return fNote.ColorCollection;
			}
		}
		
		/// <summary>
		/// Gets or sets a serialized form of the pen collection that is visible
		/// to the user.
		/// </summary>		
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Bindable(true)]
		public string ColorCollectionData
		{
			set
			{
				// Loads into the note's collection in place. The toolbar sees the result only
				// because it holds the same instance, which is set up in the constructor and the
				// ColorCollection setter.
				fNote.ColorCollection.Load(value);
				// Rebuild the toolbar's pen menu so it shows the colours that were just loaded.
				fToolbar.RefreshPenMenu();
			}
			get
			{
				return fNote.ColorCollection.Save();
			}
		}
		
		/// <summary>
		/// Gets the note that belongs to this control.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Note Note
		{
			get
			{
				return fNote;
			}
		}
		
		/// <summary>
		/// Gets or sets the document that belongs to the note.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual Document Document
		{
			get
			{
				return fNote.Document;
			}
			set
			{
				fNote.Document = value;
			}
		}

		/// <summary>
		/// Gets or sets whether the document has been modified since it was last saved.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool Modified
		{
			get
			{
				return fNote.Modified;
			}
			set
			{
				fNote.Modified = value;
			}
		}
		
		/// <summary>
		/// Gets or sets the current selection.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Selection Selection
		{
			get
			{
				return fNote.Selection;
			}
			set
			{
				fNote.Selection = value;
			}
		}
		
		/// <summary>
		/// Gets the bounding box of the current selection.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Rectangle SelectionBoundingBox
		{
			get
			{
				return fNote.SelectionBoundingBox;
			}
		}

		/// <summary>
		/// Gets or sets the visibility of the pen toolbar.
		/// </summary>
		[DefaultValue(true)]
		[Category("Toolbar")]
		[Description("Show the Pen Toolbar")]
		public bool ShowPen
		{
			set
			{
				fToolbar.ShowPen = value;
			}
			get
			{
				return fToolbar.ShowPen;
			}
		}
		
		/// <summary>
		/// Gets or sets the visibility of the edit toolbar.
		/// </summary>
		[DefaultValue(true)]
		[Category("Toolbar")]
		[Description("Show the Edit Toolbar")]
		public bool ShowEdit
		{
			set
			{
				fToolbar.ShowEdit = value;
			}
			get
			{
				return fToolbar.ShowEdit;
			}
		}
		
		/// <summary>
		/// Gets or sets the visibility of the format toolbar.
		/// </summary>
		[DefaultValue(true)]
		[Category("Toolbar")]
		[Description("Show the Format Toolbar")]
		public bool ShowFormat
		{
			set
			{
				fToolbar.ShowFormat = value;
			}
			get
			{
				return fToolbar.ShowFormat;
			}
		}
		
		/// <summary>
		/// Gets or sets whether or not snapping of ink to text line will occur
		/// when moving and inserting ink.
		/// </summary>
		[DefaultValue(true)]
		[Category("Behavior")]
		[Description("Turns on snapping to lines on the page for move and insert operations.")]
		public bool SnapToLine
		{
			set
			{
				fNote.SnapToLine = value;
			}
			get
			{
				return fNote.SnapToLine;
			}
		}
		
		/// <summary>
		/// Gets or sets the stationery used as a template for rendering the note.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public virtual Stationery Stationery
		{
			set
			{
				fNote.Stationery = value;
			}
			get
			{
				return fNote.Stationery;
			}
		}
		
		/// <summary>
		/// Gets or sets whether or not the first page will have the title
		/// mode of the stationery drawn on it.
		/// </summary>
		[DefaultValue(true)]
		[Category("Appearance")]
		[Description("Turns on drawing stationery title boxes on the first page.")]
		public bool RenderStationeryTitle
		{
			get
			{
				return fNote.RenderStationeryTitle;
			}
			set
			{
				fNote.RenderStationeryTitle = value;
			}
		}
		
		/// <summary>
		/// Gets or sets stylus mode.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual StylusMode StylusMode
		{
			set
			{
				fNote.StylusMode = value;
			}
			get
			{
				return fNote.StylusMode;
			}
		}

		/// <summary>
		/// Gets or sets the stylus state.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual StylusState StylusState
		{
			set
			{
				fNote.StylusState = value;
			}
			get
			{
				return fNote.StylusState;
			}
	
		}
		
		/// <summary>
		/// Gets whether or not the ink has a selection.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool HasSelection
		{
			get
			{
				return fNote.HasSelection;
			}
		}

		/// <summary>
		/// Gets and sets a serialized form of the document.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Bindable(true)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string DocumentData
		{
			set
			{
				fNote.DocumentData = value;
			}
			get
			{
				return fNote.DocumentData;
			}
		}

		/// <summary>
		/// Gets a reference to the toolbar.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public NoteToolbar Toolbar
		{
			get
			{
				return fToolbar;
			}
		}

		/// <summary>
		/// Gets or sets the writing instruments (pens and highlighters) for the note.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public WritingInstruments WritingInstruments
		{
			set
			{
				// The toolbar and the note are kept on the same instance. The getter reads the
				// toolbar's.
				fToolbar.WritingInstruments = value;
				fNote.WritingInstruments = value;
			}
			get
			{
				return fToolbar.WritingInstruments;
			}
		}

		/// <summary>
		/// Gets or sets a serialized form of the writing instruments.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Bindable(true)]
		public string WritingInstrumentsData
		{
			set
			{
				// Loads in place into the toolbar's instance, which the note shares.
				fToolbar.WritingInstruments.Load(value);
			}
			get
			{
				return fToolbar.WritingInstruments.Save();
			}
		}
		
		/// <summary>
		/// Gets or sets whether or not the toolbar will be displayed.
		/// </summary>
		[DefaultValue(true)]
		[Category("Toolbar")]
		[Description("Show toolbar")]
		public bool ShowToolbar
		{
			set
			{
				fToolbar.Visible = value;
			}
			get
			{
				return fToolbar.Visible;
			}
		}
		
		/// <summary>
		/// Gets or sets whether or not background ink analysis is enabled.
		/// </summary>
		[DefaultValue(true)]
		[Category("Behavior")]
		[Description("Turn on background ink analysis and recognition")]
		public bool BackgroundAnalyze
		{
			set
			{
				fNote.BackgroundAnalyze = value;
			}
			get
			{
				return fNote.BackgroundAnalyze;
			}
		}

		/// <summary>
		/// Gets or sets the color of the highlight color when highlighting ink.
		/// </summary>
		[Category("Appearance")] 
		[Description("Set the highlight color.")]
		[DefaultValue("Gold")] 
		public Color HighlightColor
		{
			get
			{
				return fNote.HighlightColor;
			}
			set
			{
				fNote.HighlightColor = value;
			}
		}

		/// <summary>
		/// Gets or sets whether or not the control will display the selection
		/// highlight when the control loses focus.
		/// </summary>
		[Category("Focus")]
		[Description("Sets whether the current selection remains highlighted when the control loses focus.")]
		[DefaultValue(true)]
		public bool HideSelection
		{
			get
			{
				return fNote.HideSelection;
			}
			set
			{
				fNote.HideSelection = value;
			}
		}

		/// <summary>
		/// Automatic &amp; scroll behaviors.
		/// </summary>
		[Category("Layout")]
		[Description("Controls automatic scrolling and extend functionality.")]
		[DefaultValue(ScrollingDirections.Both)]
		public ScrollingDirections ScrollingDirections
		{
			get
			{
				return fNote.ScrollingDirections;
			}
			set
			{
				fNote.ScrollingDirections = value;
			}
		}
		#endregion

		#region Event handlers
		/// <summary>
		/// Event handler for format ink.
		/// </summary>
		private void FormatInk(object sender, EventArgs e)
		{
			Dialogs.FormatInk dialog = new Dialogs.FormatInk();
			dialog.WritingInstruments = fToolbar.WritingInstruments;
			dialog.Colors = fToolbar.ColorCollection;
			// Keep the selection visible while the modal dialog holds the focus.
			fNote.HideSelection = false;
			FormatCommand command = new FormatCommand();
			// This fills command.State with the current format, so the dialog opens showing the
			// existing settings.
			fNote.GetCommandStatus( command);

			dialog.Format = command.State;
			// The command only runs on OK. If the dialog is cancelled, the ink is left unchanged.
			if( dialog.ShowDialog( this) == DialogResult.OK)
			{
				command.State = dialog.Format;
				fNote.ExecuteCommand( command);
			}
			// This runs whether the dialog was accepted or cancelled.
			fNote.HideSelection = true;
		}
		#endregion

		#region Data
		private NoteToolbar fToolbar;
		private Note fNote;
		private BorderStyle fBorderStyle;
		private System.ComponentModel.IContainer components;
		#endregion
	}
}
