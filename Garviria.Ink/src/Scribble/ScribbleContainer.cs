/*
 * Wraps a Scribble ink canvas with a row of numbered page tabs and a cluster of page action
 * buttons (previous, next, new, extend down, extend right) along the bottom edge. Most public
 * properties and both command methods pass straight through to the wrapped canvas. The container
 * itself owns layout, colors, border style and the visibility of the tabs and buttons. Tabs are
 * kept in step with the document in both directions: page add and remove events and document swaps
 * grow or shrink the tab list, canvas selection changes are mirrored into the tab selection, and
 * tab selection changes set the canvas page, with a flag stopping the echo back. Dragging tabs
 * copies or moves pages, and holding a drag over an action button repeats that button's action on
 * a one-second timer.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.Globalization;
using System.Security.Permissions;

using Garviria.Common;
using Garviria.Common.Controls;

namespace Garviria.Ink.Scribble
{
	[Designer(typeof(Garviria.Ink.Designer))]
	[ToolboxBitmap(typeof(ScribbleContainer))]
	public class ScribbleContainer : System.Windows.Forms.Control, ICommandTarget
	{
        // Variable for serialization/deserialization
        private System.Windows.Forms.BorderStyle fBorderStyle;
        /// <summary>
        /// Set true only as the last step of the constructor, so Toolbar_SizeChanged cannot run the
        /// layout in OnSizeChanged while child controls are still being set up.
        /// </summary>
        private bool fInitialized = false;
        /// <summary>
        /// True while Tabs_SelectionChanged is setting the canvas page, so Scribble_PageChanged
        /// does not reselect a single tab and wipe out a multi-tab selection the user just made.
        /// </summary>
        private bool fIgnorePageChange = false;
        /// <summary>
        /// Re-entrancy guard for TabPanel_SizeChanged, which sets the panel width itself and so
        /// raises SizeChanged again.
        /// </summary>
        private bool fInTabPanelSizeChanged = false;
		private Scribble fScribble;
        private System.Windows.Forms.Panel fTabPanel;
        private Garviria.Common.Controls.Tabs fTabs;
		private System.Windows.Forms.Button fExtendRight;
		private System.Windows.Forms.ToolTip fToolTip;
		private System.Windows.Forms.Button fNewPage;
		private System.Windows.Forms.Button fNextPage;
		private System.Windows.Forms.Button fPrevPage;
		private System.Windows.Forms.Button fExtendDown;
        private System.Windows.Forms.ContextMenu fTabContextMenu;
        private System.Windows.Forms.MenuItem fDeletePageMenuItem;
        private System.Windows.Forms.MenuItem fInsertPageMenuItem;
		private System.Windows.Forms.Timer fDragHoverTimer;
		/// <summary>
		/// The action button a drag is currently hovering over; the hover timer fires this button's
		/// action. Null when no drag is over any button.
		/// </summary>
		private System.Windows.Forms.Control fLastHotButton;

        private bool fInModalDialog = false;
        private bool fShowTabs = true;
        private bool fShowActionButtons = true;
        private Color fTabColor = Color.FromKnownColor( KnownColor.ControlDark );
        private Color fActionButtonColor = Color.FromKnownColor( KnownColor.Control );
        /// <summary>
        /// Index of the tab a drag started from while this control's own DoDragDrop is running,
        /// otherwise -1. Drag handlers use it to tell an internal move of tabs from an external
        /// paste.
        /// </summary>
        private int fDraggingTab = -1;
		private System.ComponentModel.IContainer components;

		public ScribbleContainer()
		{
			// Must run first: it creates every child control that the rest of the constructor
			// wires up.
			InitializeComponent();

            //Initialize defaults
            fBorderStyle = BorderStyle.None;

            // Hook my event handlers
            fScribble.SelectionChanged += new SelectionEventHandler(Scribble_SelectionChanged);
            // Both document events are needed to move the page-collection subscriptions from the
            // old document to the new one.
            fScribble.DocumentChanging += new EventHandler(Scribble_DocumentChanging);
            fScribble.DocumentChanged += new EventHandler(Scribble_DocumentChanged);
			fScribble.PageChanged += new EventHandler(Scribble_PageChanged);

			fExtendDown.Image = Images.ExtendDown;
			fExtendRight.Image = Images.ExtendRight;
			fNewPage.Image = Images.New;
			fPrevPage.Image = Images.PreviousPage;
			fNextPage.Image = Images.NextPage;
            // Selects the tab that matches the canvas's starting page index.
            Scribble_PageChanged( fScribble, new EventArgs() );

			// Load a page tab
            fTabs.AddTab("1", fTabColor );
			// Tabs are made two pixels taller than the buttons so the strip lines up with the
			// button row; with the 23-pixel designer buttons the tabs are 25 high.
			fTabs.TabHeight = fPrevPage.Height + 2;
			fTabs.Height = fTabs.TabHeight;
			// The panel ends one and a half button widths left of the previous-page button,
			// leaving room for the curved shape OnPaint draws there. With the designer layout, 349
			// - 25 * 3 / 2 - 0 = 349 - 37 = 312 in integer math.
			fTabPanel.Width = fPrevPage.Left - fPrevPage.Width * 3 / 2 - fTabs.Location.X;
			fTabPanel.Height = fTabs.TabHeight;

            // So if the focus enters the tab panel, the autopan will start working
            fTabPanel.Enter += new EventHandler(Tabs_Enter);
			// Anchoring would stretch the panel under the buttons on resize; this handler pulls
			// its width back each time.
			fTabPanel.SizeChanged += new EventHandler(TabPanel_SizeChanged);
			fTabs.Enter += new EventHandler(Tabs_Enter);

			// Tooltips
			fToolTip.SetToolTip(fExtendDown, Strings.Load("ExtendDown"));
			fToolTip.SetToolTip(fExtendRight, Strings.Load("ExtendRight"));
			fToolTip.SetToolTip(fNewPage, Strings.Load("NewPage"));
			fToolTip.SetToolTip(fNextPage, Strings.Load("NextPage"));
			fToolTip.SetToolTip(fPrevPage, Strings.Load("PrevPage"));

            // Turn on double buffering
            SetStyle(
                ControlStyles.AllPaintingInWmPaint | 
                ControlStyles.DoubleBuffer | 
                ControlStyles.UserPaint | 
                ControlStyles.ResizeRedraw, true);
            // Applies the style flags just set.
            UpdateStyles();

            // Subscribed on the current document only; Scribble_DocumentChanging and
            // Scribble_DocumentChanged move these subscriptions when the document is replaced.
            fScribble.Document.Pages.PageAdded += new PageEventHandler( Pages_PageAdded);
            fScribble.Document.Pages.PageRemoved += new PageEventHandler( Pages_PageRemoved );

			// Created with the components container so Dispose releases it along with the tooltip.
			fDragHoverTimer = new Timer( components );
			// One second both before the first hover action fires and between repeats.
			fDragHoverTimer.Interval = 1000;
			fDragHoverTimer.Tick += new EventHandler( DragHoverTimer_Tick );

			// Each of the five action buttons gets the same drag handlers, so a drag held over any
			// of them triggers that button's action.
			fNextPage.AllowDrop = true;
            // Enter handlers hand focus back to the canvas so key input keeps going there.
            fNextPage.Enter += new EventHandler( Button_Enter );
			fNextPage.DragEnter += new DragEventHandler( Button_DragEnter );
			fNextPage.DragOver += new DragEventHandler( Button_DragOver );
			fNextPage.DragLeave += new EventHandler( Button_DragLeave );
			fNextPage.DragDrop += new DragEventHandler( Button_DragDrop );

			fPrevPage.AllowDrop = true;
            fPrevPage.Enter += new EventHandler( Button_Enter );
			fPrevPage.DragEnter += new DragEventHandler( Button_DragEnter );
			fPrevPage.DragOver += new DragEventHandler( Button_DragOver );
			fPrevPage.DragLeave += new EventHandler( Button_DragLeave );
			fPrevPage.DragDrop += new DragEventHandler( Button_DragDrop );

			fNewPage.AllowDrop = true;
            fNewPage.Enter += new EventHandler( Button_Enter );
			fNewPage.DragEnter += new DragEventHandler( Button_DragEnter );
			fNewPage.DragOver += new DragEventHandler( Button_DragOver );
			fNewPage.DragLeave += new EventHandler( Button_DragLeave );
			fNewPage.DragDrop += new DragEventHandler( Button_DragDrop );

			fExtendDown.AllowDrop = true;
            fExtendDown.Enter += new EventHandler( Button_Enter );
			fExtendDown.DragEnter += new DragEventHandler( Button_DragEnter );
			fExtendDown.DragOver += new DragEventHandler( Button_DragOver );
			fExtendDown.DragLeave += new EventHandler( Button_DragLeave );
			fExtendDown.DragDrop += new DragEventHandler( Button_DragDrop );

			fExtendRight.AllowDrop = true;
            fExtendRight.Enter += new EventHandler( Button_Enter );
			fExtendRight.DragEnter += new DragEventHandler( Button_DragEnter );
			fExtendRight.DragOver += new DragEventHandler( Button_DragOver );
			fExtendRight.DragLeave += new EventHandler( Button_DragLeave );
			fExtendRight.DragDrop += new DragEventHandler( Button_DragDrop );

			fInitialized = true;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Only on an explicit dispose are the tooltip and hover timer in components released;
			// child controls are disposed by the base class.
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

        #region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
            this.fScribble = new Garviria.Ink.Scribble.Scribble();
            this.fTabPanel = new System.Windows.Forms.Panel();
            this.fTabs = new Garviria.Common.Controls.Tabs();
            this.fExtendRight = new System.Windows.Forms.Button();
            this.fToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.fTabContextMenu = new System.Windows.Forms.ContextMenu();
            this.fInsertPageMenuItem = new System.Windows.Forms.MenuItem();
            this.fDeletePageMenuItem = new System.Windows.Forms.MenuItem();
            this.fNewPage = new System.Windows.Forms.Button();
            this.fNextPage = new System.Windows.Forms.Button();
            this.fPrevPage = new System.Windows.Forms.Button();
            this.fExtendDown = new System.Windows.Forms.Button();
            this.fTabPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // fScribble
            // 
            this.fScribble.AllowDrop = true;
            this.fScribble.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.fScribble.BackColor = System.Drawing.Color.White;
            this.fScribble.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.fScribble.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.fScribble.ForeColor = System.Drawing.SystemColors.ControlText;
            this.fScribble.HighlightColor = System.Drawing.Color.Gold;
            this.fScribble.HighlightElementColor = System.Drawing.Color.FromArgb(((System.Byte)(189)), ((System.Byte)(208)), ((System.Byte)(220)));
            this.fScribble.Location = new System.Drawing.Point(5, 5);
            this.fScribble.Name = "fScribble";
            this.fScribble.PageIndex = 0;
            this.fScribble.ScrollPosition = new System.Drawing.Point(0, 0);
            this.fScribble.Size = new System.Drawing.Size(464, 427);
            this.fScribble.TabIndex = 0;
            this.fScribble.Zoom = ((float)(1.0F));
            // 
            // fTabPanel
            // 
            this.fTabPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.fTabPanel.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                    this.fTabs});
            this.fTabPanel.Location = new System.Drawing.Point(5, 434);
            this.fTabPanel.Name = "fTabPanel";
            this.fTabPanel.Size = new System.Drawing.Size(308, 24);
            this.fTabPanel.TabIndex = 0;
            // 
            // fTabs
            // 
            this.fTabs.AllowDrop = true;
            this.fTabs.ArrowColor = System.Drawing.SystemColors.ControlDark;
            this.fTabs.BlendColor = System.Drawing.Color.White;
            this.fTabs.ContextMenu = this.fTabContextMenu;
            this.fTabs.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.fTabs.DockPadding.Right = 500;
            this.fTabs.HighlightColor = System.Drawing.Color.White;
            this.fTabs.HotColor = System.Drawing.Color.LightYellow;
            this.fTabs.InsertionIndicator = -1;
            this.fTabs.Location = new System.Drawing.Point(0, 0);
            this.fTabs.MultiSelect = true;
            this.fTabs.Name = "fTabs";
            this.fTabs.OutlineColor = System.Drawing.Color.Black;
            this.fTabs.Size = new System.Drawing.Size(308, 24);
            this.fTabs.TabIndex = 1;
            this.fTabs.TabStop = false;
            this.fTabs.TextDirection = Garviria.Common.Controls.TextDirection.LeftToRight;
            this.fTabs.DragEnter += new System.Windows.Forms.DragEventHandler(this.Tabs_DragEnter);
            this.fTabs.DragLeave += new System.EventHandler(this.Tabs_DragLeave);
            this.fTabs.SelectionChanged += new System.EventHandler(this.Tabs_SelectionChanged);
            this.fTabs.DragDrop += new System.Windows.Forms.DragEventHandler(this.Tabs_DragDrop);
            this.fTabs.DragOver += new System.Windows.Forms.DragEventHandler(this.Tabs_DragOver);
            this.fTabs.DragStartDetected += new Garviria.Common.Controls.TabEventHandler(this.Tabs_DragStartDetected);
            // 
            // fTabContextMenu
            // 
            this.fTabContextMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
                                                                                             this.fInsertPageMenuItem,
                                                                                             this.fDeletePageMenuItem});
            // 
            // fInsertPageMenuItem
            // 
            this.fInsertPageMenuItem.Index = 0;
            this.fInsertPageMenuItem.Text = "Insert Page";
            this.fInsertPageMenuItem.Click += new System.EventHandler(this.InsertPageMenuItem_Click);
            // 
            // fDeletePageMenuItem
            // 
            this.fDeletePageMenuItem.Index = 1;
            this.fDeletePageMenuItem.Text = "Delete Page";
            this.fDeletePageMenuItem.Click += new System.EventHandler(this.DeletePageMenuItem_Click);
            // 
            // fExtendRight
            // 
            this.fExtendRight.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.fExtendRight.BackColor = System.Drawing.SystemColors.Control;
            this.fExtendRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.fExtendRight.ForeColor = System.Drawing.SystemColors.Control;
            this.fExtendRight.Location = new System.Drawing.Point(418, 435);
            this.fExtendRight.Name = "fExtendRight";
            this.fExtendRight.Size = new System.Drawing.Size(25, 23);
            this.fExtendRight.TabIndex = 2;
            this.fExtendRight.TabStop = false;
            this.fExtendRight.Click += new System.EventHandler(this.ExtendRight_Click);
            // 
            // fNewPage
            // 
            this.fNewPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.fNewPage.BackColor = System.Drawing.SystemColors.Control;
            this.fNewPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.fNewPage.ForeColor = System.Drawing.SystemColors.Control;
            this.fNewPage.Location = new System.Drawing.Point(395, 435);
            this.fNewPage.Name = "fNewPage";
            this.fNewPage.Size = new System.Drawing.Size(25, 23);
            this.fNewPage.TabIndex = 3;
            this.fNewPage.TabStop = false;
            this.fNewPage.Click += new System.EventHandler(this.NewPage_Click);
            // 
            // fNextPage
            // 
            this.fNextPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.fNextPage.BackColor = System.Drawing.SystemColors.Control;
            this.fNextPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.fNextPage.ForeColor = System.Drawing.SystemColors.Control;
            this.fNextPage.Location = new System.Drawing.Point(372, 435);
            this.fNextPage.Name = "fNextPage";
            this.fNextPage.Size = new System.Drawing.Size(25, 23);
            this.fNextPage.TabIndex = 4;
            this.fNextPage.TabStop = false;
            this.fNextPage.Click += new System.EventHandler(this.NextPage_Click);
            // 
            // fPrevPage
            // 
            this.fPrevPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.fPrevPage.BackColor = System.Drawing.SystemColors.Control;
            this.fPrevPage.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.fPrevPage.ForeColor = System.Drawing.SystemColors.Control;
            this.fPrevPage.Location = new System.Drawing.Point(349, 435);
            this.fPrevPage.Name = "fPrevPage";
            this.fPrevPage.Size = new System.Drawing.Size(25, 23);
            this.fPrevPage.TabIndex = 5;
            this.fPrevPage.TabStop = false;
            this.fPrevPage.Click += new System.EventHandler(this.PrevPage_Click);
            // 
            // fExtendDown
            // 
            this.fExtendDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.fExtendDown.BackColor = System.Drawing.SystemColors.Control;
            this.fExtendDown.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.fExtendDown.ForeColor = System.Drawing.SystemColors.Control;
            this.fExtendDown.Location = new System.Drawing.Point(440, 435);
            this.fExtendDown.Name = "fExtendDown";
            this.fExtendDown.Size = new System.Drawing.Size(25, 23);
            this.fExtendDown.TabIndex = 6;
            this.fExtendDown.TabStop = false;
            this.fExtendDown.Click += new System.EventHandler(this.ExtendDown_Click);
            // 
            // ScribbleContainer
            // 
            this.BackColor = System.Drawing.SystemColors.AppWorkspace;
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.fExtendDown,
                                                                          this.fPrevPage,
                                                                          this.fNextPage,
                                                                          this.fNewPage,
                                                                          this.fExtendRight,
                                                                          this.fTabPanel,
                                                                          this.fScribble});
            this.Name = "ScribbleContainer";
            this.Size = new System.Drawing.Size(472, 464);
            this.fTabPanel.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

		#region Overrides
		public override ISite Site
		{
			get { return base.Site; }
			set 
			{ 
				base.Site = value; 
				// DesignMode reads the site, so it can only be tested after base.Site is assigned.
				// In the designer the canvas is disabled and its background analysis is stopped.
				if ( DesignMode )
				{
					fScribble.Enabled = false;
					fScribble.Document.StopBackgroundAnalysis();
				}
			}
		}
		#endregion
		#region Override Implementation
		protected override CreateParams CreateParams 
		{
			[SecurityPermission(SecurityAction.LinkDemand, Flags=SecurityPermissionFlag.UnmanagedCode)]
			get
			{
				CreateParams cp = base.CreateParams;
				// Maps the border style to window styles: FixedSingle adds a plain border, Fixed3D
				// a sunken client edge, and None adds nothing.
				switch (fBorderStyle)
				{
					case BorderStyle.FixedSingle:
						cp.Style |= NativeMethods.WS_BORDER;
						break;

					case BorderStyle.Fixed3D:
						cp.ExStyle |= NativeMethods.WS_EX_CLIENTEDGE;
						break;
				}
				return cp;
			}
		}

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);

			// Always set the focus on the canvas
			fScribble.Focus();
		}

		protected override void OnBackColorChanged(EventArgs e)
		{
			base.OnBackColorChanged(e);
			// Set the tabs background to my background
			fTabs.BackColor = this.BackColor;
		}

		protected override void OnBackgroundImageChanged(EventArgs e)
		{
			base.OnBackgroundImageChanged(e);

			// Find the control and offset within this control
			Control control = fTabs;
			// Converts the tabs' client rectangle to this control's coordinates by adding the
			// location of each parent up the chain. With the designer layout the tabs sit at (0,
			// 0) inside the panel at (5, 434), giving a rectangle starting at (5, 434).
			Rectangle r = control.ClientRectangle;
			r.Offset(control.Location);
			Control parent = control.Parent;
			while (parent != this && parent != null)
			{
				r.Offset(parent.Location);
				parent = parent.Parent;
			}
			// Parent is null only when the chain never reached this control; then, or with no
			// background image or an empty tab area, the tabs keep their current background.
			if (parent == null || BackgroundImage == null || r.Width <= 0 || r.Height <= 0)
				return;

			// Get a sub-image of the backgound image for the tabs
			Image image = new Bitmap(BackgroundImage, r.Width, r.Height);
			using (Graphics gr = Graphics.FromImage(image))
			{
				Rectangle dest = new Rectangle(0, 0, r.Width, r.Height);
				gr.DrawImage(BackgroundImage, dest, r, GraphicsUnit.Pixel);
			}
			fTabs.BackgroundImage = image;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);

			// Draws the frame behind the buttons: a straight top edge running left from the
			// previous-page button by one and a half button widths, then a Bezier curve down to
			// the button's bottom-left corner, closed and filled with the action button color. A
			// rectangle is then outlined from the previous-page button to the right edge of the
			// extend-down button.
			if (ShowActionButtons)
			{
				// Build the path for the control
				GraphicsPath gr = new GraphicsPath();
				// Horizontal offset of the Bezier control points from each end of the curve, which
				// sets how the curve bends.
				int nub = 23;
				// Same one-and-a-half-width gap the tab panel leaves free; 25 * 3 / 2 = 37 for the
				// designer buttons.
				int overlap = fPrevPage.Width * 3/2;
				gr.AddLine(fPrevPage.Left + 1, fPrevPage.Top - 1, fPrevPage.Left - overlap, fPrevPage.Top - 1);
				gr.AddBezier(fPrevPage.Left - overlap, fPrevPage.Top - 1, fPrevPage.Left - overlap + nub, fPrevPage.Top - 1, fPrevPage.Left + 1 - nub, fPrevPage.Bottom, fPrevPage.Left + 1, fPrevPage.Bottom);
				gr.CloseFigure();

				// Create the brush and pen
				SolidBrush sb = new SolidBrush(fActionButtonColor);
				Pen pen = new Pen(Color.Black);

				// Draw the control
				e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
				e.Graphics.FillPath(sb, gr);
				e.Graphics.DrawPath(pen, gr);
				// The rectangle ends at fExtendDown.Right, so it encloses all five buttons only
				// while the extend-down button stays the rightmost in the row.
				e.Graphics.DrawRectangle(pen, fPrevPage.Left + 1, fPrevPage.Top, fExtendDown.Right - (fPrevPage.Left + 1), fPrevPage.Height);
			}
		}

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged (e);

			// Keeps the same margin on the right as the canvas has on the left. For a 472-wide
			// client and Left of 5, the width is 472 - 10 - 1 = 461.
			fScribble.Width = this.ClientRectangle.Width - 2 * fScribble.Left - 1;
			// The canvas bottom is the top of whatever bottom row is visible: the buttons, else
			// the tab panel (one pixel of overlap), else the client bottom less the left margin.
			// With buttons at top 435 and canvas top 5 the height is 430.
			if (ShowActionButtons)
			{
				fScribble.Height = fPrevPage.Top - fScribble.Top;
			}
			else if (ShowTabs)
			{
				fScribble.Height = fTabPanel.Top - fScribble.Top + 1;
			}
			else
			{
				// HAck.. subtract fScribble.Left for margin
				fScribble.Height = this.ClientRectangle.Bottom - fScribble.Top - fScribble.Left;
			}
			// With buttons shown the tab width is set by TabPanel_SizeChanged instead, so only the
			// tabs-without-buttons case is handled here.
			if (ShowTabs && !ShowActionButtons)
			{
				fTabPanel.Width = fScribble.Width;
			}
            Invalidate();
		}
        #endregion
        #region Hidden Public Properties
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Garviria.Ink.StylusState StylusState
        {
            get { return fScribble.StylusState; }
            set { fScribble.StylusState = value; }
        }
        #endregion
        #region Serialized Public Properties
        [Category("Appearance"),
        DefaultValue(BorderStyle.None),
        Description("The border style for the control")]
        public System.Windows.Forms.BorderStyle BorderStyle
        {
            get { return fBorderStyle; }
            set
            {
                // Only a real change triggers work; UpdateStyles re-reads CreateParams so the new
                // border is applied to the window.
                if (value != fBorderStyle)
                {
                    fBorderStyle = value;
                    UpdateStyles();
                    Invalidate();
                }
            }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Garviria.Ink.Scribble.Scribble Scribble
        {
            get { return fScribble; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [EditorBrowsable(EditorBrowsableState.Never),  Bindable( true )]
        public string DocumentData
        {
            get { return this.Scribble.DocumentData; }
            set { this.Scribble.DocumentData = value; }
        }

        [Category("Behavior"),
        DefaultValue(true),
        Description("Turn on background ink analysis and recognition")]
        public bool BackgroundAnalyze
        {
            get { return fScribble.BackgroundAnalyze; }
            set { fScribble.BackgroundAnalyze = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Garviria.Ink.ColorCollection ColorCollection
        {
            get { return fScribble.ColorCollection; }
            set { fScribble.ColorCollection = value; }
        }
        [Bindable(true)]
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string ColorCollectionData
        {
            // Exposes the canvas's color collection as a string through its own Save and Load.
            get { return fScribble.ColorCollection.Save(); }
            set { fScribble.ColorCollection.Load( value ); }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Garviria.Ink.Scribble.Document Document
        {
            get { return fScribble.Document; }
            set { fScribble.Document = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool HasSelection
        {
            get { return fScribble.HasSelection; }
        }
        [Category("Appearance"),
        DefaultValue(typeof(Color), "Highlight"),
        Description("Set the grab handle color.")]
        public Color GrabHandleColor
        {
            get { return fScribble.GrabHandleColor; }
            set { fScribble.GrabHandleColor = value; }
        }
        [Category("Appearance"),
        DefaultValue(typeof(Color), "Gold"),
        Description("Set the highlight color.")]
        public Color HighlightColor
        {
            get { return fScribble.HighlightColor; }
            set { fScribble.HighlightColor = value; }
        }
        [Category("Appearance"),
        DefaultValue(typeof(Color), "LightSteelBlue"),
        Description("Set the highlight element color.")]
        public Color HighlightElementColor
        {
            get { return fScribble.HighlightElementColor; }
            set { fScribble.HighlightElementColor = value; }
        }
        [Category("Focus"),
        DefaultValue(true),
        Description("Sets whether the current selection remains highlighted when the control loses focus.")]
        public bool HideSelection
        {
            get { return fScribble.HideSelection; }
            set { fScribble.HideSelection = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool Modified
        {
            get { return fScribble.Modified; }
            set { fScribble.Modified = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Garviria.Ink.Scribble.Page Page
        {
            get { return fScribble.Page; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual int PageIndex
        {
            get { return fScribble.PageIndex; }
            set { fScribble.PageIndex = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Garviria.Ink.Selection Selection
        {
            get { return fScribble.Selection; }
            set { fScribble.Selection = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Rectangle SelectionBoundingBox
        {
            get { return fScribble.SelectionBoundingBox; }
        }
        [Category("Behavior"),
        DefaultValue(true),
        Description("Turns on snapping to lines on the page for move and insert operations.")]
        public bool SnapToLine
        {
            get { return fScribble.SnapToLine; }
            set { fScribble.SnapToLine = value; }
        }
        [Category("Behavior"),
        DefaultValue(true),
        Description("Turns on snapping to elements on the page for move and insert operations.")]
        public bool SnapToElement
        {
            get { return fScribble.SnapToElement; }
            set { fScribble.SnapToElement = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Garviria.Ink.Stationery Stationery
        {
            get { return fScribble.Stationery; }
            set { fScribble.Stationery = value; }
        }
        [Category("Appearance"),
        DefaultValue(true),
        Description("Turns on drawing stationery title boxes on the first page.")]
        public bool RenderStationeryTitle
        {
            get { return fScribble.RenderStationeryTitle; }
            set { fScribble.RenderStationeryTitle = value; }
        }
        [Category("Behavior"),
        DefaultValue(FontSwapLevel.ForceReplace),
        Description("Sets the level of support for swapping glyph based fonts with true-type fonts.")]
        public FontSwapLevel FontSwapLevel
        {
            get { return fScribble.FontSwapLevel; }
            set { fScribble.FontSwapLevel = value; }
        }
        [Category("Behavior"),
        Description("Sets the the font to use when FontSwapLevel ForceReplace.")]
        public Font ForceSwapFont
        {
            get { return fScribble.ForceSwapFont; }
            set { fScribble.ForceSwapFont = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Garviria.Ink.StylusMode StylusMode
        {
            get { return fScribble.StylusMode; }
            set { fScribble.StylusMode = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public WritingInstruments WritingInstruments
        {
            get { return fScribble.WritingInstruments; }
            set { fScribble.WritingInstruments = value; }
        }
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Bindable(true)]
        public string WritingInstrumentsData
        {
            get { return fScribble.WritingInstrumentsData; }
            set { fScribble.WritingInstrumentsData = value; }
        }
        [Category("Appearance"),
        DefaultValue(1.0f),
        Description("Zoom level")]
        public float Zoom
        {
            get { return fScribble.Zoom; }
            set { fScribble.Zoom = value; }
        }
        [Category("Layout"),
        DefaultValue(ScrollingDirections.Both),
        Description("Controls automatic scrolling and extend functionality.")]
        public ScrollingDirections ScrollingDirections
        {
            get { return fScribble.ScrollingDirections; }
            set { fScribble.ScrollingDirections = value; }
        }
		[Category("Appearance"),
        DefaultValue(true),
        Description("Shows the page tabs at the bottom of the control.") ]
		public bool ShowTabs
		{
			get { return fShowTabs; }
			set 
			{
				// Layout is adjusted in place rather than through OnSizeChanged. With buttons
				// visible the canvas height is already set by the button row, so only the tab
				// width changes. Without buttons the canvas shrinks or grows by one tab-panel
				// height.
				if (value != fShowTabs)
				{
					fShowTabs = value;
					if (value)
					{
						fTabPanel.Visible = true;
						if (ShowActionButtons)
						{
							// Same width rule as the constructor, ending one and a half button
							// widths before the previous-page button.
							fTabPanel.Width = fPrevPage.Left - fPrevPage.Width * 3/2 - fTabPanel.Location.X;
						}
						else
						{
							fScribble.Height -= fTabPanel.Height;
							fTabPanel.Width = fScribble.Width;
						}
					}
					else
					{
						fTabPanel.Visible = false;
						if (!ShowActionButtons)
						{
							fScribble.Height += fTabPanel.Height;
						}
					}
		            Invalidate();
				}
			}
		}
		[Category("Appearance"),
        DefaultValue(true),
        Description("Shows the action buttons, such as new page, at the bottom of the control.") ]
		public bool ShowActionButtons
		{
			get { return fShowActionButtons; }
			set 
			{
				// Mirrors ShowTabs. When tabs stay visible only their width changes, since tabs
				// and buttons share the bottom row. When tabs are hidden the canvas gives up or
				// regains a row, using the tab panel height as the row height.
				if (value != fShowActionButtons)
				{
					fShowActionButtons = value;
					if (value)
					{
						fPrevPage.Visible = true;
						fNextPage.Visible = true;
						fNewPage.Visible = true;
						fExtendRight.Visible = true;
						fExtendDown.Visible = true;
						if (ShowTabs)
						{
							fTabPanel.Width = fPrevPage.Left - fPrevPage.Width * 3/2 - fTabPanel.Location.X;
						}
						else
						{
							fScribble.Height -= fTabPanel.Height;
						}
					}
					else
					{
						fPrevPage.Visible = false;
						fNextPage.Visible = false;
						fNewPage.Visible = false;
						fExtendRight.Visible = false;
						fExtendDown.Visible = false;
						if (ShowTabs)
						{
							fTabPanel.Width = fScribble.Width;
						}
						else
						{
							fScribble.Height += fTabPanel.Height;
						}
					}
		            Invalidate();
				}
			}
		}
		[Category("Appearance"),
        DefaultValue("Control"),
		Description("Sets the color of the page tabs.") ]
		public Color TabColor
		{
			get { return fTabColor; }
			set 
			{ 
				fTabColor = value; 
				// Recolors every existing tab; tabs added later take fTabColor when they are
				// created.
				for (int i = 0; i < fTabs.Count; i++)
				{
					fTabs.SetTabColor(i, value);
				}
				fTabs.Invalidate();
			}
		}
		[Category("Appearance"),
        DefaultValue("Control"),
		Description("Sets the color of the page action buttons.") ]
		public Color ActionButtonColor
		{
			get { return fActionButtonColor; }
			set 
			{ 
				// Back and fore colors are both set on each flat button, and the whole container
				// is invalidated so OnPaint refills the curved frame with the new color.
				fActionButtonColor = value;
				fPrevPage.BackColor = value;
				fPrevPage.ForeColor = value;
				fPrevPage.Invalidate();
				fNextPage.BackColor = value;
				fNextPage.ForeColor = value;
				fNextPage.Invalidate();
				fNewPage.BackColor = value;
				fNewPage.ForeColor = value;
				fNewPage.Invalidate();
				fExtendDown.BackColor = value;
				fExtendDown.ForeColor = value;
				fExtendDown.Invalidate();
				fExtendRight.BackColor = value;
				fExtendRight.ForeColor = value;
				fExtendRight.Invalidate();
                Invalidate();
			}
		}
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool InModalDialog
        {
            // True if either the canvas or this container reports a modal dialog.
            get { return fScribble.InModalDialog || fInModalDialog; }
        }
        #endregion
        #region Custom event handlers
		private void ExtendDown_Click(object sender, System.EventArgs e)
		{
			fScribble.Extend(ExtendPageDirection.Down);
			fScribble.Focus();
		}

		private void ExtendRight_Click(object sender, System.EventArgs e)
		{
			fScribble.Extend(ExtendPageDirection.Right);
			fScribble.Focus();
		}

		private void NewPage_Click(object sender, System.EventArgs e)
		{
			// The new page goes directly after the current one.
			fScribble.InsertPage(fScribble.PageIndex + 1);
			fScribble.Focus();
		}

		private void Scribble_PageChanged(object sender, System.EventArgs e)
		{
			// Suppressed while the tabs themselves are driving the page change, see
			// fIgnorePageChange.
			if (!fIgnorePageChange)
			{
				fTabs.SetSelection(fScribble.PageIndex);
			}
		}

		private void NextPage_Click(object sender, System.EventArgs e)
		{
			// On the last page, Next appends a page instead of moving. Nothing is appended while
			// the current page is empty, so repeated clicks do not pile up blank pages. With 3
			// pages and index 2, a non-empty page gets a new page at index 3.
			if (fScribble.PageIndex == fScribble.Document.Pages.Count - 1)
			{
				// Only insert a page if the page is not empty
				if (!this.Scribble.Page.IsEmpty)
					fScribble.InsertPage( fScribble.Document.Pages.Count );
			}
			else
			{
				fScribble.PageIndex = fScribble.PageIndex + 1;
			}
			fScribble.Focus();
		}

		private void PrevPage_Click(object sender, System.EventArgs e)
		{
			// Clamped so Prev on the first page stays at index 0.
			fScribble.PageIndex = Math.Max(0, fScribble.PageIndex - 1);
			fScribble.Focus();
		}

		private void Pages_PageAdded(object sender, PageEventArgs e)
		{
			// This handler is added after the fScribble's handler so the page
			// will always be inserted already
			while (fTabs.Count < fScribble.Document.Pages.Count)
			{
				fTabs.AddTab((fTabs.Count + 1).ToString(CultureInfo.CurrentCulture), fTabColor);
			}
		}

		private void Pages_PageRemoved(object sender, PageEventArgs e)
		{
			// Because labels are positional, removing any page only drops tabs from the end until
			// the counts match.
			while (fTabs.Count > fScribble.Document.Pages.Count)
			{
				fTabs.RemoveTab(fTabs.Count - 1);
			}
		}

		private void Scribble_DocumentChanging(object sender, EventArgs e)
		{
			// Unsubscribes from the outgoing document's page collection before it is replaced;
			// removal matches on target and method, so a new delegate instance removes the
			// original one.
			fScribble.Document.Pages.PageAdded -= new PageEventHandler( Pages_PageAdded);
			fScribble.Document.Pages.PageRemoved -= new PageEventHandler( Pages_PageRemoved );
		}

		private void Scribble_DocumentChanged(object sender, EventArgs e)
		{
			// Subscribes to the incoming document, then trims or appends tabs to its page count
			// and selects the tab of the current page.
			fScribble.Document.Pages.PageAdded += new PageEventHandler( Pages_PageAdded);
			fScribble.Document.Pages.PageRemoved += new PageEventHandler( Pages_PageRemoved );

			// Fix up the number of page tabs
			while (fTabs.Count > fScribble.Document.Pages.Count)
			{
				fTabs.RemoveTab(fTabs.Count - 1);
			}
			while (fTabs.Count < fScribble.Document.Pages.Count)
			{
				fTabs.AddTab((fTabs.Count + 1).ToString(CultureInfo.CurrentCulture), fTabColor);
			}
			fTabs.SetSelection(fScribble.PageIndex);
		}

		private void Scribble_SelectionChanged(object sender, SelectionEventArgs e)
		{
			// For a page selection, the cursor page and every selected page are compared by index,
			// in order, with the tab selection. SetSelection runs only when something differs, so
			// an unchanged selection does not raise a tab selection change that would feed back
			// into Tabs_SelectionChanged.
			if (fScribble.Selection is PageSelection)
			{
				PageSelection ps = fScribble.Selection as PageSelection;
				bool same = true;
				int lastSelection = fScribble.Document.Pages.IndexOf(ps.CursorPage);
				if (lastSelection != fTabs.Selection.LastSelection)
					same = false;
				if (ps.Count != fTabs.Selection.Count)
					same = false;
				int[] selection = new int[ps.Count];
				for (int i = 0; i < ps.Count; i++)
				{
					// The array is filled completely even after a mismatch, because SetSelection
					// needs every index.
					selection[i] = fScribble.Document.Pages.IndexOf(ps[i]);
					if (same)
					{
						if (selection[i] != fTabs.Selection[i])
							same = false;
					}
				}
				if (!same)
				{
					fTabs.SetSelection( lastSelection, selection );
				}
			}
			else if (fScribble.Selection is ScribbleSelection)
			{
				ScribbleSelection s = fScribble.Selection as ScribbleSelection;
				// Any other canvas selection maps to exactly one tab, the one for its cursor page.
				int page = fScribble.Document.Pages.IndexOf( s.CursorPage );
				if (fTabs.Selection.LastSelection != page || fTabs.Selection.Count != 1)
				{
					fTabs.SetSelection( page );
				}
			}
		}

		private void Tabs_SelectionChanged(object sender, System.EventArgs e)
		{
			// LastSelection of -1 means no tab is selected, and the canvas is left unchanged.
			if (fTabs.Selection.LastSelection != -1)
			{
				fIgnorePageChange = true;
				fScribble.PageIndex = fTabs.Selection.LastSelection;
				// Several selected tabs become a page selection on the canvas with the current
				// page as its cursor page.
				if (fTabs.Selection.Count > 1)
				{
                    Page current = fScribble.Document.Pages[fScribble.PageIndex];
                    Page[] pages = new Page[fTabs.Selection.Count];
                    for (int i = 0; i < fTabs.Selection.Count; i++)
                    {
                        pages[i] = fScribble.Document.Pages[fTabs.Selection[i]];
                    }
                    fScribble.Selection = PageSelection.CreateSelection(current, pages);
				}
				else if (fScribble.Selection is PageSelection && (fScribble.Selection as PageSelection).Count > 1)
				{
					// Page selection with nothing...revert to an empty page selection
					fScribble.Selection = PageSelection.CreateSelection(fScribble.Page);
				}
				fIgnorePageChange = false;
			}
		}

		private void Tabs_DragStartDetected(object sender, Garviria.Common.Controls.TabEventArgs e)
		{
			fScribble.Focus(); // Workaround dragdrop not working if the mouse goes outside the window
			// The drag data holds every selected tab's page, not only the tab the drag began on.
			IDataObject data = fScribble.CopyPages(fTabs.Selection.ToArray());
			// DoDragDrop blocks until the drag ends, so fDraggingTab is set exactly for the drag's
			// lifetime and the tab drag handlers can treat a drop on these tabs as a move.
			fDraggingTab = e.Tab;
			DoDragDrop(data, DragDropEffects.Copy | DragDropEffects.Move);
			fScribble.Focus(); // Workaround dragdrop not working if the mouse goes outside the window
			fDraggingTab = -1;
		}

		private void Tabs_DragOver(object sender, DragEventArgs e)
		{
			// Starts with no effect; only the cases below allow a drop.
			e.Effect = DragDropEffects.None;
			// Text whose first five characters match "http:", ignoring case, is shown as a copy.
			if (e.Data.GetDataPresent( DataFormats.UnicodeText ))
			{
				string text = e.Data.GetData( DataFormats.UnicodeText ) as string;
				if (text != null && string.Compare(text, 0, "http:", 0, 5, true) == 0)
				{
					e.Effect = DragDropEffects.Copy;
				}
			}
			else if(fScribble.CanPastePages(e.Data))
			{
				Point point = fTabs.PointToClient(new Point(e.X, e.Y));
				// insert is an insertion position and tab the tab under the pointer; -1 means none
				// was hit.
				int insert = fTabs.HitTestInsert(point.X, point.Y, 3);
				int tab = fTabs.HitTest(point.X, point.Y);
				fTabs.InsertionIndicator = -1;
				// When dragging this control's own tabs, positions fDraggingTab and fDraggingTab +
				// 1 lie on either side of the dragged tab, so dropping there would not move
				// anything and is refused. Dragging tab 2, positions 2 and 3 are refused and
				// position 0 shows Move.
				if (insert != -1 && (fDraggingTab == -1 || (insert != fDraggingTab && insert != fDraggingTab + 1)))
				{
					fTabs.InsertionIndicator = insert;
					if (fDraggingTab != -1)
						e.Effect = DragDropEffects.Move;
					else
						e.Effect = DragDropEffects.Copy;
				}
				else if (tab != -1)
				{
					// Over a tab the same neighbour rule applies for an internal drag; data from
					// elsewhere can always be copied.
					if (fDraggingTab != -1)
					{
						if (tab != fDraggingTab && tab != fDraggingTab+1)
							e.Effect = DragDropEffects.Move;
					}
					else
					{
						e.Effect = DragDropEffects.Copy;
					}
				}
			}
		}

		private void Tabs_DragLeave(object sender, EventArgs e)
		{
			fTabs.InsertionIndicator = -1;
		}

		private void Tabs_DragDrop(object sender, DragEventArgs e)
		{
			e.Effect = DragDropEffects.None;
			if(fScribble.CanPastePages(e.Data))
			{
				Point point = fTabs.PointToClient(new Point(e.X, e.Y));
				int insert = fTabs.HitTestInsert(point.X, point.Y, 3);
				int tab = fTabs.HitTest(point.X, point.Y);
				fTabs.InsertionIndicator = -1;
				// Uses the same decisions as Tabs_DragOver, so the drop does what the feedback
				// promised: an internal drag moves all selected pages, external data is pasted at
				// the position or tab index.
				if (insert != -1 && (fDraggingTab == -1 || (insert != fDraggingTab && insert != fDraggingTab + 1)))
				{
					if (fDraggingTab != -1)
					{
						fScribble.MovePages(fTabs.Selection.ToArray(), insert);
						e.Effect = DragDropEffects.Move;
					}
					else
					{
						fScribble.PastePages(e.Data, insert);
						e.Effect = DragDropEffects.Copy;
					}
				}
				else if (tab != -1)
				{
					if (fDraggingTab != -1)
					{
						if (tab != fDraggingTab && tab != fDraggingTab + 1)
						{
							fScribble.MovePages(fTabs.Selection.ToArray(), tab);
							e.Effect = DragDropEffects.Move;
						}
					}
					else
					{
						fScribble.PastePages(e.Data, tab);
						e.Effect = DragDropEffects.Copy;
					}
				}
			}
			// The insertion marker is cleared in every case, including data that cannot be pasted.
			fTabs.InsertionIndicator = -1;
		}

		private void DeletePageMenuItem_Click(object sender, System.EventArgs e)
		{
			// Tab indices equal page indices because tabs are labelled and kept by position.
			int[] sel = new int[fTabs.Selection.Count];
			fTabs.Selection.CopyTo(sel, 0);
			fScribble.DeletePages(sel);
		}

		private void InsertPageMenuItem_Click(object sender, System.EventArgs e)
		{
			// Uses the last selected tab's index as the insertion index.
			fScribble.InsertPage(fTabs.Selection.LastSelection);
		}
		private void Toolbar_SizeChanged(object sender, System.EventArgs e)
		{
			if (fInitialized)
			{
				this.OnSizeChanged(e);
			}
		}

		private void Tabs_Enter(object sender, EventArgs e)
		{
			fScribble.Focus();
		}

		private void Button_DragEnter(object sender, DragEventArgs e)
		{
			// Remembers the hovered button and starts the one-second countdown to its action.
			fLastHotButton = sender as Control;
			fDragHoverTimer.Start();
		}

		private void Button_DragOver(object sender, DragEventArgs e)
		{
			// Moving to another button restarts the timer, so the new button waits a full interval
			// before firing.
			if (sender != fLastHotButton)
			{
				fLastHotButton = sender as Control;
				fDragHoverTimer.Stop();
				fDragHoverTimer.Start();
			}
		}

		private void Button_DragLeave(object sender, EventArgs e)
		{
			fDragHoverTimer.Stop();
			fLastHotButton = null;
		}

		private void Button_DragDrop(object sender, DragEventArgs e)
		{
			fDragHoverTimer.Stop();
			fLastHotButton = null;
		}

		private void DragHoverTimer_Tick(object sender, EventArgs e)
		{
			// The timer is stopped while the action runs and restarted after it, so holding a drag
			// over a button repeats its action every second; three seconds over Next advances or
			// appends three times.
			fDragHoverTimer.Stop();
			if (fLastHotButton != null)
			{
                if (fLastHotButton == fNextPage)
					NextPage_Click(fLastHotButton, new EventArgs() );
                else if (fLastHotButton == fPrevPage)
					PrevPage_Click(fLastHotButton, new EventArgs() );
                else if (fLastHotButton == fNewPage)
					NewPage_Click(fLastHotButton, new EventArgs() );
                else if (fLastHotButton == fExtendDown)
					ExtendDown_Click(fLastHotButton, new EventArgs() );
                else if (fLastHotButton == fExtendRight)
					ExtendRight_Click(fLastHotButton, new EventArgs() );
				fDragHoverTimer.Start();
			}
		}
		#endregion

		#region ICommandTarget Members

		public bool GetCommandStatus(Command command)
		{
			// Command status and execution are answered entirely by the canvas.
			return fScribble.GetCommandStatus(command);
		}

		public void ExecuteCommand(Command command)
		{
			fScribble.ExecuteCommand(command);
		}

		#endregion

		private void Tabs_DragEnter(object sender, DragEventArgs e)
		{
		}

		private void Button_Enter(object sender, EventArgs e)
		{
			// Set the focus to the canvas to make sure it always handles the keys
			fScribble.Focus();
		}

		private void TabPanel_SizeChanged(object sender, EventArgs e)
		{
			// Setting Width below raises SizeChanged again; the flag ends that recursion after one
			// pass.
			if (fInTabPanelSizeChanged)
				return;
			fInTabPanelSizeChanged = true;
            // Whenever anchoring resizes the panel, its width is pulled back to end one and a half
            // button widths before the previous-page button, the same rule the constructor uses.
            fTabPanel.Width = fPrevPage.Left - fPrevPage.Width * 3/2 - fTabs.Location.X;
			fInTabPanelSizeChanged = false;
		}
	}
}
