namespace Garviria.Common.Controls
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;
	using System.Collections;
	using System.Drawing.Drawing2D;

	using Garviria.Ink;

	/// <summary>
	/// A control that allows you to display a tabbed view.
	/// </summary>
	[ToolboxItem(false)]
	class Tabs : UserControl
	{
		private const int TAB_CORNER = 6;
		private const int TAB_OVERLAP = 20;
		private const int TAB_PAD = 10;
		private const int TAB_SMALLPAD = 5;
		private const int TAB_MINSIZE = 10;

		private const int BEZIER_OFFSET = 20;

		/// <summary>
		/// Sentinel values stored in fLastHotTab while a drag hovers over the next or previous
		/// scroll button. They sit below -1 so they can never clash with a real tab index or the
		/// "no hot tab" value.
		/// </summary>
		private const int PREV_LAST_HOT = -2;
		private const int NEXT_LAST_HOT = -3;

		/// <summary>
		/// The first repeat of a held scroll button waits this long, and later repeats use
		/// SCROLL_INTERVAL. This gives a slow first step and then a fast scroll.
		/// </summary>
		private const int INITIAL_SCROLL_INTERVAL = 500;
		private const int SCROLL_INTERVAL = 50;

		#region Fields
		
		/// <summary>
		/// Holds TabInformation objects in internal order, inactive tabs included. Public methods
		/// take a visible index, which skips inactive tabs unless fShowInactiveTabs is set. Private
		/// methods take an internal index into this list.
		/// </summary>
		private ArrayList fTabs = new ArrayList();

		private TextDirection fTextDirection;
		private bool fBoldText = true;
		private bool fHighlight = true;
		private bool fOverlap = true;
		private Button fPrevTabs;
		private Button fNextTabs;
		private bool fHot = true;
		private bool fShowInactiveTabs;
		private bool fMultiSelect;
		private TabSelection fSelection;

		private bool fSelectOnDragHover = true;
		private bool fSelectOnContextMenu = true;

		private int fMaxLabelLength = -1;
		private int fBorderThickness = 1;
		private int fTabHeight = 20;

		/// <summary>
		/// fFirstVisible and fLastVisible are internal indexes bounding the tabs that are scrolled
		/// into view. -1 means no tabs have been laid out yet.
		/// </summary>
		private int fFirstVisible = -1;
		private int fLastVisible = -1;
		private int fLastHotTab = -1;
		private int fMouseDownTab = -1;
		/// <summary>
		/// This is an internal index. A value one past the last visible tab's internal index means
		/// the marker is drawn after the last tab.
		/// </summary>
		private int fInsertionIndicator = -1;
		private Rectangle fDragRectangle = Rectangle.Empty;

		private bool fScrollNext = true;

		private Timer fScrollTimer;
		private Timer fDragHover;
		private Timer fRefreshTimer;
		private Timer fSizeTimer;
		private IContainer components;

		private Color fHighlightColor = Color.Orange;
		private Color fHighlightForeColor = Color.Empty;
		private Color fBlendColor = Color.White;
		private Color fOutlineColor = Color.DarkSlateGray;
		private Color fHotColor = Color.LightYellow;
		private Color fHotForeColor = Color.Empty;
		private Color fArrowColor = Color.FromKnownColor(KnownColor.ControlDark);

		#endregion
		#region Construction/Destruction

		/// <summary>
		/// Create a new instance of a Tabs control.
		/// </summary>
		public Tabs()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// setup selection engine
			fSelection = new TabSelection(this);

			// Double buffering together with painting only in WM_PAINT keeps the tabs from
			// flickering. ResizeRedraw repaints the whole control on every size change.
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.UserPaint, true);
			SetStyle(ControlStyles.ResizeRedraw, true);
			UpdateStyles();

			// These handlers are wired in addition to ScrollButton_EnterFocus, which
			// InitializeComponent attaches. Both therefore run, so focus goes to the parent and
			// then back to this control.
			fPrevTabs.Enter += new EventHandler(PrevTabs_Enter);
			fNextTabs.Enter += new EventHandler(NextTabs_Enter);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#endregion
		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.fPrevTabs = new System.Windows.Forms.Button();
			this.fNextTabs = new System.Windows.Forms.Button();
			this.fScrollTimer = new System.Windows.Forms.Timer(this.components);
			this.fDragHover = new System.Windows.Forms.Timer(this.components);
			this.fRefreshTimer = new System.Windows.Forms.Timer(this.components);
			this.fSizeTimer = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// fPrevTabs
			// 
			this.fPrevTabs.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.fPrevTabs.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.fPrevTabs.ForeColor = System.Drawing.SystemColors.Control;
			this.fPrevTabs.Location = new System.Drawing.Point(188, 24);
			this.fPrevTabs.Name = "fPrevTabs";
			this.fPrevTabs.Size = new System.Drawing.Size(16, 16);
			this.fPrevTabs.TabIndex = 0;
			this.fPrevTabs.TabStop = false;
			this.fPrevTabs.Visible = false;
			this.fPrevTabs.Enter += new System.EventHandler(this.ScrollButton_EnterFocus);
			this.fPrevTabs.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PrevTabs_MouseUp);
			this.fPrevTabs.Paint += new System.Windows.Forms.PaintEventHandler(this.PrevTabs_Paint);
			this.fPrevTabs.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PrevTabs_MouseDown);
			// 
			// fNextTabs
			// 
			this.fNextTabs.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.fNextTabs.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.fNextTabs.ForeColor = System.Drawing.SystemColors.Control;
			this.fNextTabs.Location = new System.Drawing.Point(208, 24);
			this.fNextTabs.Name = "fNextTabs";
			this.fNextTabs.Size = new System.Drawing.Size(16, 16);
			this.fNextTabs.TabIndex = 1;
			this.fNextTabs.TabStop = false;
			this.fNextTabs.Visible = false;
			this.fNextTabs.Enter += new System.EventHandler(this.ScrollButton_EnterFocus);
			this.fNextTabs.MouseUp += new System.Windows.Forms.MouseEventHandler(this.NextTabs_MouseUp);
			this.fNextTabs.Paint += new System.Windows.Forms.PaintEventHandler(this.NextTabs_Paint);
			this.fNextTabs.MouseDown += new System.Windows.Forms.MouseEventHandler(this.NextTabs_MouseDown);
			// 
			// fScrollTimer
			// 
			this.fScrollTimer.Interval = 500;
			this.fScrollTimer.Tick += new System.EventHandler(this.ScrollTimer_Tick);
			// 
			// fDragHover
			// 
			this.fDragHover.Tick += new System.EventHandler(this.DragHover_Tick);
			// 
			// fRefreshTimer
			// 
			this.fRefreshTimer.Interval = 250;
			this.fRefreshTimer.Tick += new System.EventHandler(this.RefreshTimer_Tick);
			// 
			// fSizeTimer
			// 
			this.fSizeTimer.Interval = 250;
			this.fSizeTimer.Tick += new System.EventHandler(this.SizeTimer_Tick);
			// 
			// Tabs
			// 
			this.Controls.Add(this.fNextTabs);
			this.Controls.Add(this.fPrevTabs);
			this.Name = "Tabs";
			this.Size = new System.Drawing.Size(224, 40);
			this.ResumeLayout(false);

		}
		#endregion
		#region Properties

		/// <summary>
		/// Override the default context menu property so we can handle it and do a selection.
		/// </summary>
		public override ContextMenu ContextMenu
		{
			// A handler is attached each time a menu is assigned and is never detached. Assigning
			// the same menu twice makes ContextMenu_Popup run twice.
			get { return base.ContextMenu; }
			set
			{
				base.ContextMenu = value;
				if (base.ContextMenu != null)
				{
					base.ContextMenu.Popup += new EventHandler(ContextMenu_Popup);
				}
			}
		}

		/// <summary>
		/// Enable or disable multi selections.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(false)]
		[Description("Whether or not multiple items can be selected.")]
		public bool MultiSelect
		{
			get { return fMultiSelect; }
			set { fMultiSelect = value; }
		}

		/// <summary>
		/// Get the selected tabs.
		/// </summary>
		[Browsable(false)]
		public TabSelection Selection
		{
			get { return fSelection; }
		}

		/// <summary>
		/// Get or set the index of the visible tab to place the insert indicator before.
		/// </summary>
		[Browsable(false)]
		public int InsertionIndicator
		{
			get 
			{  
				return GetVisibleIndex(fInsertionIndicator);
			}
			set 
			{
				// When the stored marker sits past the last visible tab, GetVisibleIndex returns
				// -1. In that case Count is used as the old value, so the end position compares
				// equal to a new value of Count.
				int oldValue = GetVisibleIndex(fInsertionIndicator);
				if (fInsertionIndicator == GetIndexFromVisible(Count - 1) + 1)
				{
					oldValue = Count;
				}
				if (value != oldValue)
				{
					// Setting Count puts the marker after the last visible tab, one past its
					// internal index. Any other value is mapped to its internal index, or to -1
					// when it is out of range.
					if (value == Count)
						fInsertionIndicator = GetIndexFromVisible(Count - 1) + 1;
					else
						fInsertionIndicator = GetIndexFromVisible(value);
					Invalidate();
				}
			}
		}

		/// <summary>
		/// Get the number of visible tabs.
		/// </summary>
		[Browsable(false)]
		public int Count
		{
			// Counting walks every tab, so the cost is O(n). Many methods call this inside loops.
			get
			{
				int count = 0;

				foreach (TabInformation tabInfo in fTabs)
				{
					if (fShowInactiveTabs || tabInfo.Active)
						count++;
				}
				return count;
			}
		}

		/// <summary>
		/// Get/Set the outline thickness for the tabs.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(1)]
		[Description("Thickness of the tab outline.")]
		public int BorderThickness
		{
			get { return fBorderThickness; }
			set
			{
				fBorderThickness = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Get or set the text direction for the tab.
		/// </summary>
		[Category("Appearance")]
		[Description("Direction to draw the text.")]
		public TextDirection TextDirection
		{
			get { return fTextDirection; }
			set
			{
				// Changing the text direction swaps the width and height used to build each path,
				// so every path is rebuilt.
				fTextDirection = value;
				UpdateTabPaths();
			}
		}

		/// <summary>
		/// Whether or not to bold the text on the tab when it is the active tab.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Whether or not to draw the tab label bold when it is the active tab.")]
		public bool BoldTextOnSelection
		{
			get { return fBoldText; }
			set
			{
				fBoldText = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Whether or not to highlight the tab.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Whether or not to draw the tab with the highlight color when it is the active tab.")]
		public bool HighlightOnSelection
		{
			get { return fHighlight; }
			set
			{
				fHighlight = value;
				Invalidate();
			}
		}
		
		/// <summary>
		/// Whether or not to highlight a tab with the activity color when the user hovers
		/// over it with the mouse.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Whether or not to highlight the tab on a mouse over.")]
		public bool HighlightHotTab
		{
			get { return fHot; }
			set
			{
				fHot = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Whether or not to draw the tabs overlapped.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Whether or not to draw the tabs overlapped.")]
		public bool OverlapTabs
		{
			get { return fOverlap; }
			set
			{
				fOverlap = value;
				UpdateTabPaths();
			}
		}

		/// <summary>
		/// Maximum number of characters to display on a tab.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(-1)]
		[Description("Maximum number of characters to display on a tab.")]
		public int MaxLabelLength
		{
			get { return fMaxLabelLength; }
			set
			{
				fMaxLabelLength = value;
				// Every label is measured again, because truncation changes each tab's length.
				// The loop walks internal indexes, so SetTabLabel is told that i is internal.
				for (int i = 0; i < fTabs.Count; i++)
					SetTabLabel(i, ((TabInformation)fTabs[i]).Label, false);
				UpdateTabPaths();
			}
		}

		/// <summary>
		/// Amount of time to wait before scrolling the next hidden tab into view.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(50)]
		[Description("Time in milliseconds to wait before scrolling another tab into view.")]
		public int ScrollWait
		{
			// This value is overwritten by INITIAL_SCROLL_INTERVAL and SCROLL_INTERVAL whenever
			// scrolling starts, so it only lasts until the first scroll.
			get { return fScrollTimer.Interval; }
			set { fScrollTimer.Interval = value; }
		}

		/// <summary>
		/// Sets whether or not to temporarily select a tab when we are over it during a drag.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Whether to activate a tab when you hover over it during a drag operation.")]
		public bool SelectOnDragHover
		{
			get { return fSelectOnDragHover; }
			set { fSelectOnDragHover = value; }
		}
		
		/// <summary>
		/// Gets or sets a value indicating whether to select a tab when the user right clicks on it.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(true)]
		[Description("Whether to activate a tab when you right click on it.")]
		public bool SelectOnContextMenu
		{
			get { return fSelectOnContextMenu; }
			set { fSelectOnContextMenu = value; }
		}

		/// <summary>
		/// Color to highlight the active tab with.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("Orange")]
		[Description("Color to paint the tab when it is the active tab and HighlightOnSelection is set to true")]
		public Color HighlightColor
		{
			get { return fHighlightColor; }
			set
			{
				fHighlightColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Color to draw the text with when it is on the active tab.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("Empty")]
		[Description("Color to paint the text on the tab when it is the active tab and HighlightOnSelection is set to true")]
		public Color HighlightForeColor
		{
			get { return fHighlightForeColor; }
			set
			{
				fHighlightForeColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Colors to blend the tabs with.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("White")]
		[Description("Color to use for gradient blending.")]
		public Color BlendColor
		{
			get { return fBlendColor; }
			set
			{
				fBlendColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Gets or sets the color to paint the tab outlines.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("DarkSlateGray")]
		[Description("Color to draw the tab outlines.")]
		public Color OutlineColor
		{
			get { return fOutlineColor; }
			set
			{
				fOutlineColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Color to use to highlight a tab when it is hot and HotHighlight is set to true.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("LightYellow")]
		[Description("Color to paint the tab on mouse over when HighlightHotTab is set to true.")]
		public Color HotColor
		{
			get { return fHotColor; }
			set
			{
				fHotColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Set the color to use to paint the text of the tab when it is hot 
		/// and HotHighlight is set to true.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("Empty")]
		[Description("Color to paint the text of the tab on mouse over when HighlightHotTab is set to true.")]
		public Color HotForeColor
		{
			get { return fHotForeColor; }
			set
			{
				fHotForeColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Set the color to use to paint the arrow buttons when the 
		/// user hovers over them.  This happens when the tabs overrun 
		/// their container space.  Then arrows show up on the side.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue("ControlDark")]
		[Description("Color to paint the arrow buttons on mouse over.")]
		public Color ArrowColor
		{
			get { return fArrowColor; }
			set
			{
				fArrowColor = value;
				Invalidate();
			}
		}

		/// <summary>
		/// Set the height of the tabs.
		/// </summary>
		[Category("Appearance")]
		[DefaultValue(20)]
		[Description("Height of the tabs.")]
		public int TabHeight
		{
			get { return fTabHeight; }
			set 
			{
				fTabHeight = value;
				UpdateTabPaths();
			}
		}

		/// <summary>
		/// Show/hide inactive tabs.
		/// </summary>
		[Category("Behavior")]
		[DefaultValue(false)]
		[Description("Whether to display inactive tabs.")]
		public bool ShowInactiveTabs
		{
			get { return fShowInactiveTabs; }
			set
			{
				// Hiding or showing inactive tabs changes which tabs take up space, so positions
				// are recomputed through the debounced refresh timer.
				fShowInactiveTabs = value;
				RefreshTabPositions();
			}
		}

		#endregion
		#region Internal Properties

		/// <summary>
		/// Get the left or right hand edge of the starting book-end of the first displayed
		/// tab. This is used to preserve offset scrolling in HitTest() and GetTabRectangle()
		/// </summary>
		private int Offset
		{
			// This is the start coordinate of the first tab in view. Rectangles and paths are
			// shifted back by this amount so that tab fFirstVisible is drawn at the control's
			// leading edge.
			get
			{
				// This reads fTabs[fFirstVisible] whenever any tab exists, so fFirstVisible must
				// be a valid internal index at that point.
				if (fTabs.Count > 0)
					return ((TabInformation)fTabs[fFirstVisible]).Start;
				return 0;
			}
		}

		#endregion
		#region Events

		/// <summary>
		/// Selection has changed.
		/// </summary>
		public event EventHandler SelectionChanged;

		/// <summary>
		/// Let any listeners know we have changed the selection.
		/// </summary>
		/// <param name="tabControl">TabControl responsible for the change.</param>
		/// <param name="e">descriptive arguments</param>
		protected internal void OnSelectionChanged(Tabs tabControl, EventArgs e)
		{
			if (SelectionChanged != null)
				SelectionChanged(tabControl, e);
		}

		/// <summary>
		/// A drag operation was detected on a specific tab.
		/// </summary>
		public event TabEventHandler DragStartDetected;

		/// <summary>
		/// Notify consumers that a drag operation was detected on a specific tab.
		/// </summary>
		/// <param name="tabControl">TabControl responsible for the drag.</param>
		/// <param name="e">descriptive arguments</param>
		protected void OnDragStartDetected(Tabs tabControl, TabEventArgs e)
		{
			if (DragStartDetected != null)
				DragStartDetected(tabControl, e);
		}

		/// <summary>
		/// We need to handle this event to skip any ink we are displaying.
		/// Otherwise we aren't sure how to format the GDI+ string for display
		/// with characters that don't exist in Unicode.
		/// </summary>
		public event MeasureStringEventHandler MeasureString;

		/// <summary>
		/// Someone asked us to measure a string for them.  We need to skip 
		/// chunks of ink and measure the rest of it.
		/// </summary>
		/// <param name="e">Describes the string to measure.</param>
		protected void OnMeasureString(MeasureStringEventArgs e)
		{
			if (MeasureString != null)
				MeasureString(this, e);
		}

		/// <summary>
		/// We need to handle this event to skip any ink we are displaying.
		/// Otherwise we aren't sure how to format the GDI+ string for display
		/// with characters that don't exist in Unicode.
		/// </summary>
		public event DrawStringEventHandler DrawString;
		
		/// <summary>
		/// Someone asked us to draw a string for them.  We need to skip 
		/// chunks of ink and draw the rest of it.
		/// </summary>
		/// <param name="e">Describes the string to draw.</param>
		protected void OnDrawString(DrawStringEventArgs e)
		{
			if (DrawString != null)
				DrawString(this, e);
		}

		#endregion
		#region Public Methods

		/// <summary>
		/// Set the selection to the specified tab.
		/// </summary>
		/// <param name="tab">Tab to select.</param>
		public void SetSelection(int tab)
		{
			SetSelection(tab, true);
		}

		/// <summary>
		/// Set the selection to the specified tab.
		/// </summary>
		/// <param name="tab">Tab to select.</param>
		/// <param name="visibleIndex">True means that you want to use the visible index, false means internal one</param>
		private void SetSelection(int tab, bool visibleIndex)
		{
			// Private callers pass an internal index, which is converted here. An inactive tab
			// converts to -1 and leaves the selection empty.
			if (!visibleIndex)
				tab = GetVisibleIndex(tab);

			// The selection is cleared without the notifying call, so only the following Add can
			// raise a change. An out-of-range tab leaves the selection empty.
			fSelection.ClearInternal();
			if (tab >= 0 && tab < Count)
				fSelection.Add(tab);
		}

		/// <summary>
		/// Set the last selected tab and the collection of remaining selections.
		/// </summary>
		/// <param name="lastTab">last tab selected</param>
		/// <param name="tabs">all the tabs selected.  INCLUDING the last one</param>
		public void SetSelection(int lastTab, int[] tabs)
		{
			// remove the previous selections
			fSelection.ClearInternal();

			// set new selection set
			foreach(int tab in tabs)
				fSelection.AddInternal(tab);

			// ensure last item stays at the end of the array and is the latest tab selected
			fSelection.Add(lastTab);
		}

		/// <summary>
		/// Add a tab to the control, both displaying the text given and with the color specified.
		/// </summary>
		/// <param name="label">Text to draw on the tab.</param>
		/// <param name="color">Color to draw the tab.</param>
		/// <returns>Index of the tab that was added.</returns>
		public int AddTab(string label, Color color)
		{
			// add the tab
			InsertTab(fTabs.Count, label, color, false);
			// This converts the internal position of the appended tab. The result is -1 when the
			// new tab is inactive and inactive tabs are hidden.
			return GetVisibleIndex(fTabs.Count - 1);

		}

		/// <summary>
		/// Insert a tab into the control at the specified index, both displaying the text given and with the color specified.
		/// Tabs are zero indexed, when you insert at 3 it becomes the new 3 and the old index 3 moves to 4.
		/// </summary>
		/// <param name="index">Index at which to insert the tab.</param>
		/// <param name="label">Text to draw on the tab.</param>
		/// <param name="color">Color to draw the tab.</param>
		public void InsertTab(int index, string label, Color color)
		{
			InsertTab(index, label, color, true);
		}

		/// <summary>
		/// Insert a tab into the control at the specified index if visibleIndex is false, both displaying the text given and with the color specified.
		/// Tabs are zero indexed, when you insert at 3 it becomes the new 3 and the old index 3 moves to 4. If visibleIndex is true the index is treated 
		/// as if inactive tabs aren't there.
		/// </summary>
		/// <param name="index">Index at which to insert the tab.</param>
		/// <param name="label">Text to draw on the tab.</param>
		/// <param name="color">Color to draw the tab.</param>
		/// <param name="visibleIndex">True means use the visible index, false means use the internal index.</param>
		private void InsertTab(int index, string label, Color color, bool visibleIndex)
		{
			TabInformation tab = new TabInformation();

			// set tab color
			tab.Color = color;

			// get valid index
			if (visibleIndex)
			{
				// An index equal to Count means append after the last visible tab. If no visible
				// tab exists, that gives internal index 0. Any other out-of-range index is passed
				// unchanged to ArrayList.Insert, which throws when it is outside 0..fTabs.Count.
				int newIndex = GetIndexFromVisible(index);
				if (newIndex != -1)
				{
					index = newIndex;
				}
				else if (index == Count)
				{
					index = GetIndexFromVisible(Count - 1) + 1;
				}
			} 
			
			// add this tab
			fTabs.Insert(index, tab);

			// set the label
			SetTabLabel(index, label, false);

			// setup visible tabs
			// Backwards compatibility for those who would add a tab externally
			// and then try to select it
			fLastVisible = index;
			// The first visible tab is auto-selected so that callers who add a tab and then read
			// the selection find it selected.
			if (Count == 1)
			{
				fFirstVisible = 0;
				Selection.Add(0);
			}

			// update the tab path's to handle overlapped tabs
			RefreshTabPositions();
		}

		/// <summary>
		/// Remove a tab from the set of visible tabs at the specified index.
		/// </summary>
		/// <param name="index">Index of visible tab to remove.</param>
		public void RemoveTab(int index)
		{
			// The visible index is converted to internal before removal. An invalid index is
			// ignored.
			index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
			{
				TabInformation tab = (TabInformation)fTabs[index];

				// remove tab
				fTabs.RemoveAt(index);

				// get new end index
				int visibleEnd = GetIndexFromVisible(Count - 1) + 1;

				// update first
				if (fFirstVisible >= visibleEnd)
				{
					fFirstVisible = GetIndexFromVisible(Count - 1);
				}

				// update last
				if (fLastVisible >= visibleEnd)
				{
					fLastVisible = GetIndexFromVisible(Count - 1);
				}

				// update selection set
				if (fSelection.Contains(Count))
				{
					fSelection.Remove(Count);
				}

				// update tab positions
				RefreshTabPositions();
			}
		}

		/// <summary>
		/// Get the color of the tab at the specified index.
		/// </summary>
		/// <param name="index">Index to get color for.</param>
		/// <returns>Color of the tab at the index.</returns>
		public Color GetTabColor(int index)
		{
			index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
				return ((TabInformation)fTabs[index]).Color;

			return Color.Empty;
		}

		/// <summary>
		/// Set the color of the tab at the specified index.
		/// </summary>
		/// <param name="index">Index to set color for.</param>
		/// <param name="color">Color to use for the tab.</param>
		public void SetTabColor(int index, Color color)
		{
			index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
			{
				((TabInformation)fTabs[index]).Color = color;
				Invalidate();
			}
		}

		/// <summary>
		/// Get the text displayed on a specified tab.
		/// </summary>
		/// <param name="index">Index of tab to get text for.</param>
		/// <returns>Text displayed on the tab.</returns>
		public string GetTabLabel(int index)
		{
			index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
				return ((TabInformation)fTabs[index]).Label;

			return "";
		}

		/// <summary>
		/// Set the text to display on the specified tab.  This may be a long string like ABC|DEF where
		/// the | delimits an ink break. In this case you must piece together one ink segment by hand
		/// and then pass the InkString of the whole thing into the method.
		/// </summary>
		/// <param name="index">Index of tab to set text for.</param>
		/// <param name="label">Text to display on the tab.</param>
		public void SetTabLabel(int index, string label)
		{
			SetTabLabel(index, label, true);
		}
		
		/// <summary>
		/// Set the text to display on the specified tab in the non-visible index 
		/// if visibleIndex is false.  This may be a long string like ABC|DEF where
		/// the | delimits an ink break. In this case you must piece together one ink segment by hand
		/// and then pass the InkString of the whole thing into the method.
		/// </summary>
		/// <param name="index">Index of tab to set text for.</param>
		/// <param name="label">Text to display on the tab.</param>
		/// <param name="visibleIndex">True means use the visible index, false means use the internal index.</param>
		private void SetTabLabel(int index, string label, bool visibleIndex)
		{
			if (visibleIndex)
				index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
			{
				// set the tab label
				TabInformation tab = (TabInformation)fTabs[index];
				tab.Label = label;

				// calculate the length of the tab for display
				string chopLabel = ChopLabel(label);
				// The label is always measured bold, so a tab keeps the same width whether or not
				// bold-on-selection is in effect.
				System.Drawing.Font font = new Font(this.Font.FontFamily, this.Font.Size, this.Font.Style | FontStyle.Bold);
				StringFormat format = new StringFormat(StringFormatFlags.NoWrap);
				format.Alignment = StringAlignment.Center;
				format.LineAlignment = StringAlignment.Center;

				SizeF size;
				// The host can measure labels that contain ink. When it does not, GDI+ measures
				// the truncated text. A Graphics object is created for every call.
				MeasureStringEventArgs stringArgs = new MeasureStringEventArgs(CreateGraphics(), font, format, chopLabel);
				OnMeasureString(stringArgs);
				if (stringArgs.Handled)
					size = (SizeF)stringArgs.Size;
				else
					size = stringArgs.Graphics.MeasureString(chopLabel, font);
				// The length is at least TAB_MINSIZE. With overlap on, TAB_PAD is added to leave
				// room for the curved edge; for example, 42 pixels of text gives a tab 52 long.
				int tabLength = Math.Max(TAB_MINSIZE, (int)size.Width);
				if (OverlapTabs) 
					tabLength += TAB_PAD;

				// set the start point
				if (index == 0)
				{
					tab.Start = 0;
					tab.End = tabLength;
				}
				else	// get index - 1's end and set it to this one's start
				{
					tab.Start = ((TabInformation)fTabs[index-1]).End;
					tab.End = (tab.Start + tabLength);
				}

				// update the tab positions
				RefreshTabPositions();

			}
		}

		/// <summary>
		/// Get the rectangle for the location of a tab at the specified index.
		/// </summary>
		/// <param name="index">Index to get rectangle for.</param>
		/// <returns>Rectangle containing the tab.</returns>
		public Rectangle GetTabRectangle(int index)
		{
			return GetTabRectangle(index, true);
		}
		
		/// <summary>
		/// Get the rectangle for the location of a tab at the specified index.
		/// </summary>
		/// <param name="index">Index to get rectangle for.</param>
		/// <param name="visibleIndex">True means use the visual index, false means use the internal index</param>
		/// <returns>Rectangle containing the tab.</returns>
		private Rectangle GetTabRectangle(int index, bool visibleIndex)
		{
			if (visibleIndex)
				index = GetIndexFromVisible(index);

			Rectangle rect = Rectangle.Empty;
			if (index >= 0 && index < fTabs.Count)
			{
				// get tab
				TabInformation tab = fTabs[index] as TabInformation;

				// setup the rectangle
				if (Dock == DockStyle.Right || Dock == DockStyle.Left)
				{
					rect.Y = tab.Start;
					rect.Height = tab.End - tab.Start;
					// Vertical docking uses TabHeight as the width and the tab's length along Y.
					rect.Width = TabHeight;

					// Right-docked tabs hang from the left edge, and left-docked tabs hang from
					// the right edge.
					if (Dock == DockStyle.Right)
						rect.X = 0;
					else
					{
						Rectangle clientRectangle = ClientRectangle;
						rect.X = clientRectangle.Right - TabHeight;
					}
					// The rectangle is shifted so that the first tab in view sits at the control's
					// origin along the strip.
					rect.Offset(0, -Offset);
				}
				else
				{
					rect.X = tab.Start;
					rect.Width = tab.End - tab.Start;
					rect.Height = TabHeight;

					if (Dock == DockStyle.Bottom)
						rect.Y = 0;
					else
						rect.Y = ClientRectangle.Bottom - TabHeight;
					rect.Offset(-Offset, 0);
				}
			}
			return rect;
		}
		
		/// <summary>
		/// Sets the Tag property to object at the selected tab index.
		/// </summary>
		/// <param name="index">Index of tab to set tag for.</param>
		/// <param name="tag">Tag to set for the specified tab.</param>
		public void SetTabTag(int index, object tag)
		{
			index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
			{
				((TabInformation)fTabs[index]).Tag = tag;
			}
		}

		/// <summary>
		/// Get the Tag property of the selected tab.
		/// </summary>
		/// <param name="index">Index of tab to get its Tag.</param>
		/// <returns>Tag associated with the specified index.</returns>
		public object GetTabTag(int index)
		{
			index = GetIndexFromVisible(index);
			if (index >= 0 && index < fTabs.Count)
				return ((TabInformation)fTabs[index]).Tag;
			return null;
		}

		/// <summary>
		/// Find the tab that was set to the specified Tag and then return its visible Index.
		/// </summary>
		/// <param name="tag">Tag associated with the desired index.</param>
		/// <returns>Visible Index associated with the tag.</returns>
		public int GetIndexFromTag(object tag)
		{
			for(int i = 0; i < fTabs.Count; i++)
				if ((fTabs[i] as TabInformation).Tag == tag)
					return GetVisibleIndex(i);
			return -1;
		}

		/// <summary>
		/// Set whether or not to display a tab.
		/// </summary>
		/// <param name="index">Index to set for display or not.</param>
		/// <param name="active">Whether or not to display the tab.</param>
		public void SetTabActive(int index, bool active)
		{
			// The visible index is kept because the selection stores visible indexes. It must be
			// captured before the tab stops counting as visible.
			int oldIndex = index;
			// get tab
			index = GetIndexFromVisible(index);

			if (index >= 0 && index < fTabs.Count)
			{
				// get tab
				TabInformation tab = (TabInformation)fTabs[index];

				// set active
				if (tab.Active != active)
				{
					tab.Active = active;

					// update selection set
					if (Selection.Contains(oldIndex) && !active)
						Selection.Remove(oldIndex);

					// realign and refresh
					RefreshTabPositions();
				}
			}
		}

		/// <summary>
		/// Get whether or not a tab is visible.
		/// </summary>
		/// <param name="index">Visible index of the tab.</param>
		/// <returns>True if the tab exists and is active.</returns>
		public bool GetTabActive(int index)
		{
			index = GetIndexFromVisible(index);
			return (index >= 0 && index < fTabs.Count && ((TabInformation)fTabs[index]).Active);
		}

		/// <summary>
		/// Clear all the tabs.
		/// </summary>
		public void Clear()
		{
			fTabs.Clear();
			fFirstVisible = -1;
			fLastVisible = -1;
			fSelection.Clear();
			Invalidate();
		}

		/// <summary>
		/// Get the insertion index for a tab edge at a certain location.
		/// </summary>
		/// <param name="x">X coord to check.</param>
		/// <param name="y">Y coord to check.</param>
		/// <param name="insertOverlap">Size of the area at each tab edge that counts as an insertion point.</param>
		/// <returns>Index of the tab that was hit or -1 if no tab was hit.</returns>
		public int HitTestInsert(int x, int y, int insertOverlap)
		{
			Point point = new Point(x, y);
			// This Graphics object is never used by the hit test, which only checks rectangles.
			Graphics graphics = CreateGraphics();
			for (int i = 0; i < fTabs.Count; i++)
			{
				TabInformation tab = (TabInformation)fTabs[i];
				// Only tabs scrolled into view and displayable can take an insertion. The check
				// runs in internal order.
				if ((fFirstVisible <= i) && (fLastVisible >= i))
				{
					if (fShowInactiveTabs || tab.Active)
					{
						Rectangle tabRect;
						Rectangle start;
						Rectangle end;

						// calc the center tab rectangle
						tabRect = GetTabRectangle(i, false);

						// set start and end rectangle
						start = tabRect;
						end = tabRect;

						// calc 
						if (Dock == DockStyle.Left || Dock == DockStyle.Right)
						{
							start.Height = insertOverlap;
							end.Height = insertOverlap;
							// The leading insertOverlap pixels mean "insert before this tab" and
							// the trailing ones mean "insert after". When the two zones overlap on
							// a narrow tab, the start zone wins.
							end.Y = tabRect.Bottom - insertOverlap;
						}
						else
						{
							start.Width = insertOverlap;
							end.Width = insertOverlap;
							end.X = tabRect.Right - insertOverlap;
						}

						// check if we are over the start
						if (start.Contains(point))
						{
							return GetVisibleIndex(i);
						}
						else if (end.Contains(point))
						{
							return GetVisibleIndex(i) + 1;
						}
					}
				}
			}
			return -1;
		}

		/// <summary>
		/// Get the index for a tab at a certain location.
		/// </summary>
		/// <param name="x">X coord to check.</param>
		/// <param name="y">Y coord to check.</param>
		/// <returns>Index of the tab that was hit or -1 if no tab was hit.</returns>
		/// <remarks>This method has been optimized to check the selected tab first, then
		///  do a gradual outward scan for a tab that is hit.  This reduces the amount of
		///  paths that GDI+ must be asked to compare against.</remarks>
		public int HitTest(int x, int y)
		{
			Point point = new Point(x, y);
			// This Graphics object is passed to IsVisible so the path test uses the control's
			// device context.
			using (Graphics graphics = CreateGraphics())
			{
				// check if it is the currently selected tab first
				// this is an optimization so we don't run through the list of tabs
				if (Selection.LastSelection != -1) 
				{
					int index = GetIndexFromVisible(Selection.LastSelection);
					// The index != -1 check comes last, but the range test already rejects -1 whenever
					// fFirstVisible is at least 0.
					if ((fFirstVisible <= index) && (fLastVisible >= index) && (index != -1))
					{
						using (GraphicsPath tabPath = OffsetPath(((TabInformation)fTabs[index]).Path))
							if (tabPath.IsVisible(point, graphics))
								return Selection.LastSelection;
					}
				}

				// then check remainder from currently selected tab + 1 below and then above
				for (int i = Selection.LastSelection + 1; i < Count; i++)
				{
					int index = GetIndexFromVisible(i);
					if ((fFirstVisible <= index) && (fLastVisible >= index) && (index != -1))
					{
						using (GraphicsPath tabPath = OffsetPath(((TabInformation)fTabs[index]).Path))
							if (tabPath.IsVisible(point, graphics))
								return i;
					}
				}

				// now check below the last item first going backwards
				for (int i = (Selection.LastSelection - 1); i >= 0; i--)
				{
					int index = GetIndexFromVisible(i);
					if ((fFirstVisible <= index) && (fLastVisible >= index) && (index != -1))
					{
						using (GraphicsPath tabPath = OffsetPath(((TabInformation)fTabs[index]).Path))
							if (tabPath.IsVisible(point, graphics))
								return i;
					}
				}
			}

			return -1;
		}
		#endregion
		#region Protected Methods, Overriden Methods

		protected override void OnBackgroundImageChanged(EventArgs e)
		{
			base.OnBackgroundImageChanged (e);
			// The scroll buttons receive the slice of this control's background that lies under
			// them, so they appear transparent.
			fNextTabs.BackgroundImage = GetChildBackgroundImage(fNextTabs);
			fPrevTabs.BackgroundImage = GetChildBackgroundImage(fPrevTabs);

			if(BackgroundImage != null)
			{
				fNextTabs.ForeColor = Color.Transparent;
				fNextTabs.BackColor = Color.Transparent;
				fPrevTabs.ForeColor = Color.Transparent;
				fPrevTabs.BackColor = Color.Transparent;
			}
			else
			{
				fNextTabs.BackColor = BackColor;
				fPrevTabs.BackColor = BackColor;
				fNextTabs.ForeColor = BackColor;
				fPrevTabs.ForeColor = BackColor;
			}
		}

		/// <summary>
		/// Don't allow us to get focus.
		/// </summary>
		/// <param name="e">For common event data.</param>
		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus(e);
			// The strip never keeps focus and passes it to the parent. This assumes Parent is not
			// null.
			Parent.Focus();
		}

		/// <summary>
		/// Handle mouse down events and check whether or not they were over a tab.
		/// </summary>
		/// <param name="e">Contains specific event data.</param>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown (e);
			Size dragSize = SystemInformation.DragSize;
			fMouseDownTab = HitTest(e.X, e.Y);
			if (fMouseDownTab != -1)
			{
				// A drag begins only once the pointer leaves this system-sized box centred on the
				// press point.
				fDragRectangle = new Rectangle(e.X - dragSize.Width/2, e.Y - dragSize.Height/2, dragSize.Width, dragSize.Height);
			}
		}

		/// <summary>
		/// Handle mouse up events and check whether or not they were over a tab.
		/// </summary>
		/// <param name="e">Contains specific event data.</param>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			int tab = HitTest(e.X, e.Y);	// get the tab the mouse is hovering over

			// we hit a tab, select it
			if ((e.Button == MouseButtons.Left) && (tab != -1)
				&& (tab == fMouseDownTab))
			{
				if (fMultiSelect)
				{

					// handle Ctrl-Click
					if ((ModifierKeys & Keys.Control) != 0)
					{
						if (Selection.Contains(tab))
							Selection.Remove(tab);
						else
							Selection.Add(tab);
					}
					// handle Shift-Click
					else if ((Selection.LastSelection != -1) && ((ModifierKeys & Keys.Shift) != 0))
					{
						// For a range, the tabs in between are added without notification, and the
						// final Add on the clicked tab raises the change and makes it
						// LastSelection.
						int start = Math.Min(Selection.LastSelection, tab);
						int end = Math.Max(Selection.LastSelection, tab);
						for(int index = start; index <= end; index++)
						{
							// Tabs in the range are added only when they are active. When inactive
							// tabs are shown, they lie inside the visible range but are skipped
							// here.
							if ((fTabs[GetIndexFromVisible(index)] as TabInformation).Active)
								Selection.AddInternal(index);
						}

						// add final tab
						Selection.Add(tab);
					}
					// handle Click
					else
					{
						// Clicking a tab that is already selected only makes it the LastSelection
						// and keeps the rest of a multi-selection.
						if (fSelection.Contains(tab))
							Selection.Add(tab);
						else
							SetSelection(tab);
					}
				}
				else
				{
					if (fSelection.Contains(tab))
						Selection.Add(tab);
					else
						SetSelection(tab);
				}
			}

			// disable any scroll timer
			fScrollTimer.Stop();

			// no drag rectangle and not over a mouse down item any longer
			fDragRectangle = Rectangle.Empty;
			fMouseDownTab = -1;
		}

		/// <summary>
		/// Override the mouse leave event so we can repaint tabs.
		/// </summary>
		/// <param name="e">For common event data.</param>
		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);

			// no drag rectangle and not over a mouse down item any longer
			fDragRectangle = Rectangle.Empty;
			fMouseDownTab = -1;

			// clear the highlighted hot tab
			if (fLastHotTab != -1)
			{
				fLastHotTab = -1;
				Invalidate();
			}
		}

		/// <summary>
		/// Handle mouse hover events and highlight certain tabs under the cursor.
		/// </summary>
		/// <param name="e">Contains specific event data.</param>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);
			int tab = HitTest(e.X, e.Y);	// get the tab the mouse is hovering over
			Point point = new Point(e.X, e.Y);

			// check for a mouse move
			if (!fDragRectangle.IsEmpty && !fDragRectangle.Contains(point)) 
			{ 
				// The drag event reports the tab under the original press, not the tab under the
				// current pointer.
				OnDragStartDetected(this, new TabEventArgs(fMouseDownTab));

				// done with drag processing
				fDragRectangle = Rectangle.Empty;
			}

			// we are over a new tab, highlight it
			if (tab != -1)
			{
				// keep track of set hot tab
				if (tab != fLastHotTab)
				{
					fLastHotTab = tab;
					if (HighlightHotTab)
						Invalidate();
				}
			}
			// not over a tab then lose the old hot tab
			else
			{
				// remove the highlight
				if (fLastHotTab != -1)
				{
					fLastHotTab = -1;
					if (HighlightHotTab)
						Invalidate();
				}
			}
		}

		/// <summary>
		/// Turn on the hover selection for tabs if appropriate (based on the SelectOnDragHover property)
		/// </summary>
		/// <param name="drgevent">Contains the drag event data.</param>
		protected override void OnDragEnter(DragEventArgs drgevent)
		{
			base.OnDragEnter (drgevent);
			if (SelectOnDragHover)
			{
				Point point = new Point(drgevent.X, drgevent.Y);
				// Drag coordinates are in screen space, so they are converted to client
				// coordinates before hit testing.
				Point insidePoint = PointToClient(point);

				fLastHotTab = HitTest(insidePoint.X, insidePoint.Y);

				// check next tabs
				if (fNextTabs.Visible) 
				{
					Rectangle bounds = fNextTabs.ClientRectangle;
					if (bounds.Contains(fNextTabs.PointToClient(point))) 
					{
						// The scroll buttons are child controls over the tab area, so they are
						// checked after the tab hit test and override it.
						fLastHotTab = NEXT_LAST_HOT;
						fScrollNext = true;
					}
				}
				// check prev tabs
				if (fPrevTabs.Visible) 
				{
					if (fPrevTabs.ClientRectangle.Contains(fPrevTabs.PointToClient(point))) 
					{
						fLastHotTab = PREV_LAST_HOT;
						fScrollNext = false;
					}
				}
				// The drag must hover for one second before DragHover_Tick selects a tab or starts
				// scrolling.
				fDragHover.Interval = 1000;
				fDragHover.Start();
			}
		}
		
		/// <summary>
		/// Reset the hover autoselect to check for new tabs as we move.
		/// </summary>
		/// <param name="drgevent">Contains the drag event data.</param>
		protected override void OnDragOver(DragEventArgs drgevent)
		{
			base.OnDragOver (drgevent);
			if (SelectOnDragHover)
			{
				// get client point for setting lastHotTab
				Point point = new Point(drgevent.X, drgevent.Y);
				Point insidePoint = PointToClient(point);

				// get the tab under the cursor
				int tab = HitTest(insidePoint.X, insidePoint.Y);

				// check next tabs
				if (fNextTabs.Visible) 
				{
					Rectangle bounds = fNextTabs.ClientRectangle;
					if (bounds.Contains(fNextTabs.PointToClient(point))) 
					{
						tab = NEXT_LAST_HOT;
						fScrollNext = true;
					}
				}
				// check prev tabs
				if (fPrevTabs.Visible) 
				{
					if (fPrevTabs.ClientRectangle.Contains(fPrevTabs.PointToClient(point))) 
					{
						tab = PREV_LAST_HOT;
						fScrollNext = false;
					}
				}

				// reset the timer to capture on this one for 1 second
				if (tab != fLastHotTab)
				{
					// Moving to another target cancels any scrolling and restarts the one-second
					// hover timer. Staying on the same target leaves the timer running.
					fScrollTimer.Stop();
					fLastHotTab = tab;
					fDragHover.Stop();
					fDragHover.Start();
				}
			}
		}

		/// <summary>
		/// Turn off the hover highlight.
		/// </summary>
		/// <param name="e">For common event data.</param>
		protected override void OnDragLeave(EventArgs e)
		{
			fDragHover.Stop();
			fScrollTimer.Stop();
			fLastHotTab = -1;
			base.OnDragLeave (e);
		}

		/// <summary>
		/// Turn off the hover highlight.
		/// </summary>
		/// <param name="drgevent">Contains the drag event data.</param>
		protected override void OnDragDrop(DragEventArgs drgevent)
		{
			fDragHover.Stop();
			fScrollTimer.Stop();
			fLastHotTab = -1;
			base.OnDragDrop (drgevent);
		}

		/// <summary>
		/// Handle painting the tab control.
		/// </summary>
		/// <param name="e">Contains specific event data.</param>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			int index;

			// draw all normal tabs starting at the last visible and working towards the start
			for (index = fLastVisible; (index >= Math.Max(0, Math.Max(fFirstVisible, Math.Max(GetIndexFromVisible(Selection.LastSelection), GetIndexFromVisible(0))))); index--)
			{
				if (fShowInactiveTabs || ((TabInformation)fTabs[index]).Active)
					PaintTab(index, e.Graphics);
			}

			// draw all normal tabs starting at the first visible and working to the end
			for (index = fFirstVisible; (index <= Math.Max(0, Math.Min(fLastVisible, Math.Min(GetIndexFromVisible(Selection.LastSelection), GetIndexFromVisible(Count - 1))))) && (index >= 0); index++)
			{
				if (fShowInactiveTabs || ((TabInformation)fTabs[index]).Active)
					PaintTab(index, e.Graphics);
			}

			// draw the base line
			SolidBrush outlineBrush = new SolidBrush(OutlineColor);
			switch(Dock)
			{
				case DockStyle.Bottom:
					e.Graphics.FillRectangle(outlineBrush, 0, 0, ClientRectangle.Right, BorderThickness);
					break;
				case DockStyle.Left:
					e.Graphics.FillRectangle(outlineBrush, ClientRectangle.Right - 1, 0, BorderThickness, ClientRectangle.Bottom);
					break;
				case DockStyle.Right:
					e.Graphics.FillRectangle(outlineBrush, 0, 0, BorderThickness, ClientRectangle.Bottom);
					break;
				case DockStyle.Top:
				default:
					e.Graphics.FillRectangle(outlineBrush, 0, ClientRectangle.Bottom - 1, ClientRectangle.Right, BorderThickness);
					break;
			}

			// draw selected tabs last (they need to be on top)
			index = GetIndexFromVisible(Selection.LastSelection);
			if ((index != -1) && (index >= fFirstVisible) && (index <= fLastVisible))
			{
				if (fShowInactiveTabs || ((TabInformation)fTabs[index]).Active)
					PaintTab(index, e.Graphics);
			}

			// update the insert indicator location
			if (fInsertionIndicator != -1)
			{
				// draw a line at this position
				int size = 3;

				// get the starting point for the tab 
				Rectangle rect;
				Rectangle shadowRect;
				// An indicator past the last tab uses the previous tab's rectangle moved forward
				// by one tab length, so the marker appears at its far edge.
				if (fInsertionIndicator < fTabs.Count)
				{
					rect = GetTabRectangle(fInsertionIndicator, false);
				}
				else
				{
					rect = GetTabRectangle(fInsertionIndicator - 1, false);
					if (Dock == DockStyle.Left || Dock == DockStyle.Right)
						rect.Offset(0, rect.Height);
					else
						rect.Offset(rect.Width, 0);
				}

				if (Dock == DockStyle.Left || Dock == DockStyle.Right)
				{
					// The marker is two bars, each size - 1 = 2 pixels thick. The second bar sits
					// size + 2 = 5 pixels before the first.
					rect.Height = size - 1;
					rect.Y = rect.Y + 1;
					shadowRect = rect;
					shadowRect.Y = shadowRect.Y - (size + 2);
				}
				else
				{
					rect.Width = size - 1;
					rect.X = rect.X + 1;
					shadowRect = rect;
					shadowRect.X = shadowRect.X - (size + 2);
				}
				e.Graphics.FillRectangle(Brushes.Orange, shadowRect);
				e.Graphics.FillRectangle(Brushes.Orange, rect);
			}
		}

		/// <summary>
		/// Update any visible components when the user of this control changes the color.
		/// </summary>
		/// <param name="e">For common event data.</param>
		protected override void OnBackColorChanged(EventArgs e)
		{
			base.OnBackColorChanged (e);
			fNextTabs.BackColor = this.BackColor;
			fPrevTabs.BackColor = this.BackColor;
			fNextTabs.ForeColor = this.BackColor;
			fPrevTabs.ForeColor = this.BackColor;
		}

		/// <summary>
		/// Handle size events by updating the tab control.
		/// </summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			// Resizes are debounced. Layout runs 250 ms after the last size change, so a resize
			// drag does not recompute the layout on every step.
			fSizeTimer.Stop();
			fSizeTimer.Start();
		}

		/// <summary>
		/// Handle a dock changed event by updating paths and repositioning text.
		/// </summary>
		/// <param name="e">For common event data.</param>
		protected override void OnDockChanged(EventArgs e)
		{
			switch(Dock)
			{
				case DockStyle.Right:
					// Vertical docks rotate the text so that it reads along the tab. Setting
					// TextDirection already rebuilds the paths, so the call that follows runs the
					// rebuild a second time.
					TextDirection = TextDirection.TopToBottom;
					break;
				case DockStyle.Left:
					TextDirection = TextDirection.BottomToTop;
					break;
				case DockStyle.Top:
				default:
					TextDirection = TextDirection.LeftToRight;
					break;
			}
			UpdateTabPaths();
		}

		#endregion
		#region Private Methods

		private Image GetChildBackgroundImage(Control child)
		{
			if(BackgroundImage == null || this == null || child == null)
				return null;
			
			// Get the child's location relative to the parent.
			Rectangle rect = child.ClientRectangle;
			// The loop accumulates child locations up to this control, so the rectangle ends up in
			// this control's coordinates.
			rect.Offset(child.Location);

			Control p = child.Parent;
			while(p != this && p != null)
			{
				rect.Offset(p.Location);
				p = p.Parent;
			}
			
			// When this control is not an ancestor of the child, or the child has no area, no
			// image is produced.
			if(p == null || rect.Width <= 0 || rect.Height <= 0)
				return null;

			// Extract and return the child's background.
			Image img = new Bitmap(BackgroundImage, rect.Width, rect.Height);
			using(Graphics g = Graphics.FromImage(img))
			{
				Rectangle r = new Rectangle(0, 0, rect.Width, rect.Height);
				g.DrawImage(BackgroundImage, r, rect, GraphicsUnit.Pixel);
			}
			return img;
		}

		/// <summary>
		/// Get the offset path for this visible tab.
		/// </summary>
		/// <param name="oldPath">Path to offset.</param>
		/// <returns>Offset path based on the controls dock, etc.</returns>
		private GraphicsPath OffsetPath(GraphicsPath oldPath)
		{
			// The stored path is cloned so the scroll offset is applied to the copy and never
			// builds up in the tab's own path.
			GraphicsPath path = (GraphicsPath)oldPath.Clone();
			Matrix matrix = new Matrix();
			if (Dock == DockStyle.Right || Dock == DockStyle.Left)
				matrix.Translate(0f, -Offset);
			else
				matrix.Translate(-Offset, 0f);
			path.Transform(matrix);
			return path;
		}

		/// <summary>
		/// Chop the label up based off the MaxLabelLength but deal with ink if it is there.
		/// </summary>
		/// <param name="label">Label you want to chop up.</param>
		/// <returns>A string where any ink is skipped so we don't crash GDI+.</returns>
		private string ChopLabel(string label)
		{
			string chopLabel = label;
			// Only plain text is truncated. A label that contains ink is left whole, because
			// cutting it by character count could split an ink segment. For example, "Projects"
			// with a maximum of 4 becomes "Proj...".
			if ((MaxLabelLength > 0) && (MaxLabelLength < label.Length))
			{
				InkString inkString = new InkString(label);
				if (!inkString.ContainsInk)
					chopLabel = label.Substring(0, MaxLabelLength) + "...";
			}
			return chopLabel;
		}

		/// <summary>
		/// Paint the tab at the specified index with the gradient if it is not selected, or with
		/// the selected color if it is.
		/// </summary>
		/// <param name="index">Index of tab to paint.</param>
		/// <param name="graphics">Graphics context to use for painting.</param>
		private void PaintTab(int index, Graphics graphics)
		{
			// The hot tab and the selection hold visible indexes, while the drawing uses the
			// internal index.
			int drawIndex = GetVisibleIndex(index);

			// get the tab information
			TabInformation tab = (TabInformation)fTabs[index];

			// paint the tab if we have a valid drawing path
			if (tab.Path != null)
			{
				GraphicsPath path = OffsetPath(tab.Path);
				RectangleF bounds = path.GetBounds();
				// An empty path has no area to fill, and a gradient brush cannot be built on
				// zero-length points.
				if (bounds.IsEmpty) return;
				
				// assume horizontal
				Point start;
				Point end;

				// do a little shifting to make bitmaps aren't clipped
				PointF blendOffset = new PointF(1.0f, 1.0f);

				// set blend points
				switch(Dock)
				{
					// The gradient runs across the tab's thickness, from its free edge to the edge
					// that attaches to the baseline.
					case DockStyle.Bottom:
						start = new Point(tab.Start, (int)bounds.Top);
						end = new Point(tab.Start, (int)bounds.Bottom);
						break;
					case DockStyle.Left:
						start = new Point((int)bounds.Right, tab.End);
						end = new Point((int)bounds.Left, tab.End);
						break;
					case DockStyle.Right:
						start = new Point((int)bounds.Left, tab.End);
						end = new Point((int)bounds.Right, tab.End);
						blendOffset.X = -1.0f;
						break;
					case DockStyle.Top:
					default:
						start = new Point(tab.Start, (int)bounds.Bottom);
						end = new Point(tab.Start, (int)bounds.Top);
						break;
				}

				// create a pen and brush
				Pen drawPen = new Pen(OutlineColor);
				Pen blendPen = new Pen(BlendColor);

				Color lightColor = GetBloomColor(tab.Color, true);
				Color darkColor = GetBloomColor(tab.Color, false);

				// Check for hot tab.
				if (HighlightHotTab && ((fLastHotTab != -1) && (drawIndex == fLastHotTab)))
				{
					lightColor = HotColor;
					darkColor = HotColor;
				}
				// Check for highlight of active tab.
				else if (Selection.Contains(drawIndex) && HighlightOnSelection)
				{
					lightColor = HighlightColor;
					darkColor = BlendColor;
				}


				LinearGradientBrush linearGradientBrush = new LinearGradientBrush(start, end, lightColor, darkColor);

				// fill/outline path
				GraphicsState state = graphics.Save();
				graphics.SmoothingMode = SmoothingMode.AntiAlias;
				graphics.FillPath(linearGradientBrush, path);

				// blend the shadow near the start
				graphics.SetClip(path);
				// Graphics.Transform returns a copy of the matrix, so these Translate calls do not
				// move the drawing. The blend pen and the outline are drawn at the same place.
				graphics.Transform.Translate(blendOffset.X, blendOffset.Y);
				graphics.DrawPath(blendPen, path);
				graphics.Transform.Translate(-blendOffset.X, blendOffset.Y);
				graphics.DrawPath(blendPen, path);
				graphics.ResetClip();

				// draw outline
				graphics.Transform.Translate(blendOffset.X, -blendOffset.Y);
				graphics.DrawPath(drawPen, path);
				graphics.Restore(state);

				// draw overlapped text at an appropriate location
				if (OverlapTabs && (index == fFirstVisible)) 
				{
					if (Dock == DockStyle.Right || Dock == DockStyle.Left)
					{
						bounds.Y -= TAB_OVERLAP - TAB_SMALLPAD;
						bounds.Height += TAB_OVERLAP - TAB_SMALLPAD;
					}
					else
					{
						bounds.X -= TAB_OVERLAP - TAB_SMALLPAD;
						bounds.Width += TAB_OVERLAP - TAB_SMALLPAD;
					}
				}

				// set up text drawing options
				StringFormat drawFormat = new StringFormat();
				drawFormat.Alignment = StringAlignment.Center;
				drawFormat.LineAlignment = StringAlignment.Center;

				// rotate text if necessary
				state = graphics.Save();
				graphics.SmoothingMode = SmoothingMode.AntiAlias;
				Matrix matrix = new Matrix();
				if (TextDirection == TextDirection.TopToBottom)
				{
					// For top-to-bottom text, the drawing is rotated 90 degrees about the top-left
					// corner of the bounds, and the width and height of the bounds are swapped to
					// fit the rotated axes.
					matrix.Translate(bounds.X, bounds.Y);
					matrix.Rotate(90.0f);
					bounds = new RectangleF(0, -bounds.Width, bounds.Height, bounds.Width);
				}
				else if (TextDirection == TextDirection.BottomToTop)
				{
					// For bottom-to-top text, the drawing is rotated -90 degrees about the
					// bottom-left corner, so the text reads upward.
					matrix.Translate(bounds.X, bounds.Y + bounds.Height);
					matrix.Rotate(-90.0f);
					bounds = new RectangleF(0, 0, bounds.Height, bounds.Width);
				}
				graphics.MultiplyTransform(matrix);

				// bold if appropriate
				Font drawFont = Font;
				if (BoldTextOnSelection)
				{
					if (Selection.Contains(drawIndex))
						drawFont = new Font(drawFont.FontFamily, drawFont.Size, drawFont.Style | FontStyle.Bold);
				}

				// check if we should change the text color
				string chopLabel = ChopLabel(tab.Label);
				SolidBrush textBrush = new SolidBrush(ForeColor);
				if (HighlightHotTab && ((fLastHotTab != -1) && (drawIndex == fLastHotTab)) && !HotForeColor.IsEmpty)
				{
					textBrush = new SolidBrush(HotForeColor);
				}
				else if (Selection.Contains(drawIndex) && HighlightOnSelection)
				{
					// specified a foreground color?
					if (!HighlightForeColor.IsEmpty)
						textBrush = new SolidBrush(HighlightForeColor);
				}
				// The host draws labels that contain ink. Otherwise GDI+ draws the truncated text.
				DrawStringEventArgs stringArgs = new DrawStringEventArgs(graphics, drawFont, textBrush, bounds, drawFormat, chopLabel);
				OnDrawString(stringArgs);
				if (!stringArgs.Handled)
					graphics.DrawString(chopLabel, drawFont, textBrush, bounds, drawFormat);
				graphics.Restore(state);
			}
		}

		/// <summary>
		/// Get the internal index for a visible tab.
		/// </summary>
		/// <param name="index">Visible index.</param>
		/// <returns>Internal index of the tab.</returns>
		private int GetIndexFromVisible(int index)
		{
			// The scan is linear over all tabs. It returns -1 for a negative index, for an index
			// at or past Count, or when no tab is visible.
			int count = 0;
			for (int i = 0; i < fTabs.Count; i++)
			{
				if (fShowInactiveTabs || ((TabInformation)fTabs[i]).Active)
				{
					if (count == index)
					{
						return i;
					}
					count++;
				}
			}
			return -1;
		}

		/// <summary>
		/// Get the visible index for a tab from the internal index.
		/// </summary>
		/// <param name="index">Internal index.</param>
		/// <returns>Index of the tab for display.</returns>
		private int GetVisibleIndex(int index)
		{
			// This returns -1 when the internal index is out of range or names a hidden inactive
			// tab.
			int count = 0;
			for (int i = 0; i < fTabs.Count; i++)
			{
				if (fShowInactiveTabs || ((TabInformation)fTabs[i]).Active)
				{
					if (i == index)
					{
						return count;
					}
					count++;
				}
			}
			return -1;
		}

		/// <summary>
		/// Redraw the tabs since something changed.
		/// </summary>
		private void RefreshTabPositions()
		{
			// Restarting the timer merges several changes that arrive close together into a single
			// layout pass 250 ms after the last one.
			fRefreshTimer.Stop();
			fRefreshTimer.Start();
		}

		/// <summary>
		/// For each tab in the collection, get the path for it and check for overlapped sides.
		/// </summary>
		private void UpdateTabPaths()
		{
			// Paths are built in internal order because some dock and text-direction combinations
			// place a tab using the bounds of the previous tab's path.
			for (int i = 0; i < fTabs.Count; i++
			)
			{
				UpdateTabPath(i);
			}
			Invalidate();
		}

		/// <summary>
		/// Update the path the tab at the specified index.
		/// </summary>
		/// <param name="index">Internal index of the tab.</param>
		private void UpdateTabPath(int index)
		{
			if (index < 0 || index >= fTabs.Count)
				return;

			// get the tab
			TabInformation tab = (TabInformation)fTabs[index];

			// build the rectangle
			Rectangle rect;
			switch(Dock)
			{
				case DockStyle.Right:
					rect = new Rectangle(0, tab.Start, TabHeight, tab.End-tab.Start);
					break;
				case DockStyle.Left:
					rect = new Rectangle(ClientRectangle.Width - TabHeight, tab.Start, TabHeight, tab.End-tab.Start);
					break;
				case DockStyle.Bottom:
					rect = new Rectangle(tab.Start, 0, tab.End-tab.Start, TabHeight);
					break;
				case DockStyle.Top:
				default:
					rect = new Rectangle(tab.Start, ClientRectangle.Height-TabHeight, tab.End-tab.Start, TabHeight);
					break;
			}

			// smartly reposition this tabs location based on the previous one
			if (Dock == DockStyle.Top || Dock == DockStyle.None  || Dock == DockStyle.Fill)
			{
				// When text on a horizontal dock is rotated, width and height are swapped, and
				// each tab is placed one pixel past the previous tab's path rather than at its
				// Start.
				if (TextDirection != TextDirection.LeftToRight)
				{
					if (index > 0)
					{
						// The previous tab's Path is read here, so it must already have been built
						// in this pass.
						RectangleF lastPathRect = ((TabInformation)fTabs[index-1]).Path.GetBounds();
						rect = new Rectangle((int)lastPathRect.Right+1, rect.Bottom - rect.Width, rect.Height, rect.Width);
					}
					else
					{
						rect = new Rectangle(rect.X, rect.Bottom - rect.Width, rect.Height, rect.Width);
					}
				}
			}
			else if (Dock == DockStyle.Bottom && TextDirection != TextDirection.LeftToRight)
			{
				if (index > 0)
				{
					RectangleF lastPathRect = ((TabInformation)fTabs[index-1]).Path.GetBounds();
					rect = new Rectangle((int)lastPathRect.Right+1, rect.Y, rect.Height, rect.Width);
				}
				else
				{
					rect = new Rectangle(rect.X, rect.Y, rect.Height, rect.Width);
				}
			}
			else if(Dock == DockStyle.Right && TextDirection == TextDirection.LeftToRight)
			{
				if (index > 0)
				{
					RectangleF lastPathRect = ((TabInformation)fTabs[index-1]).Path.GetBounds();
					rect = new Rectangle(rect.X, (int)lastPathRect.Bottom + 1, rect.Height, rect.Width);
				}
				else
				{
					rect = new Rectangle(rect.X, rect.Y, rect.Height, rect.Width);
				}
			}
			else if(Dock == DockStyle.Left && TextDirection == TextDirection.LeftToRight)
			{
				if (index > 0)
				{
					RectangleF lastPathRect = ((TabInformation)fTabs[index-1]).Path.GetBounds();
					rect = new Rectangle(rect.Right - rect.Height, (int)lastPathRect.Bottom + 1, rect.Height, rect.Width);
				}
				else
				{
					rect = new Rectangle(rect.Right - rect.Height, rect.Y, rect.Height, rect.Width);
				}
			}

			// clear out the path
			tab.Path.Reset();

			// need to handle tabs where the text is not rotated
			switch(Dock)
			{
				case DockStyle.Bottom:
					if (!OverlapTabs)
					{			
						tab.Path.AddLine(rect.Right - 1, rect.Top - 2, rect.Right - 1, rect.Bottom - TAB_CORNER - 1);
						tab.Path.AddArc(rect.Right -2*TAB_CORNER - 1, rect.Bottom-2*TAB_CORNER - 1, 2*TAB_CORNER, 2*TAB_CORNER, 0, 90);
						tab.Path.AddLine(rect.Right - TAB_CORNER - 1, rect.Bottom - 1, rect.Left + TAB_CORNER, rect.Bottom - 1);
						tab.Path.AddArc(rect.Left, rect.Bottom-2*TAB_CORNER - 1, 2*TAB_CORNER, 2*TAB_CORNER, 90, 90);
						tab.Path.AddLine(rect.Left, rect.Bottom - TAB_CORNER - 1, rect.Left, rect.Top - 2);
					}
					else
					{
						// In overlap mode the far edge is a Bezier that reaches TAB_OVERLAP -
						// TAB_SMALLPAD = 15 pixels past the rectangle into the next tab. The
						// Bezier control points are pulled BEZIER_OFFSET = 20 pixels inward to
						// give an S-curve.
						tab.Path.AddLine(rect.Right + TAB_OVERLAP - TAB_SMALLPAD, rect.Top - 2, rect.Right + TAB_OVERLAP - TAB_SMALLPAD, rect.Top - 1);
						tab.Path.AddBezier(rect.Right + TAB_OVERLAP - TAB_SMALLPAD, rect.Top - 1, rect.Right + TAB_OVERLAP - TAB_SMALLPAD - BEZIER_OFFSET, rect.Top - 1, rect.Right - TAB_CORNER - TAB_SMALLPAD + BEZIER_OFFSET, rect.Bottom - 1, rect.Right - TAB_CORNER - TAB_SMALLPAD, rect.Bottom - 1);
						tab.Path.AddLine(rect.Right - TAB_CORNER - TAB_SMALLPAD - 1, rect.Bottom - 1, rect.Left + TAB_CORNER + TAB_SMALLPAD, rect.Bottom - 1);
						// The first tab in view has nothing before it to overlap, so its leading
						// edge gets a rounded corner instead of a curve.
						if (index == fFirstVisible)
						{
							tab.Path.AddArc(rect.Left, rect.Bottom-2*TAB_CORNER - 1, 2*TAB_CORNER, 2*TAB_CORNER, 90, 90);
							tab.Path.AddLine(rect.Left, rect.Bottom - TAB_CORNER - 1, rect.Left, rect.Top - 2);
						}
						else
						{
							tab.Path.AddBezier(rect.Left + TAB_CORNER + TAB_SMALLPAD, rect.Bottom - 1, rect.Left + TAB_CORNER + TAB_SMALLPAD - BEZIER_OFFSET, rect.Bottom - 1, rect.Left - TAB_OVERLAP + TAB_SMALLPAD + BEZIER_OFFSET, rect.Top - 1, rect.Left - TAB_OVERLAP + TAB_SMALLPAD, rect.Top - 1);
							tab.Path.AddLine(rect.Left - TAB_OVERLAP + TAB_SMALLPAD, rect.Top - 1, rect.Left - TAB_OVERLAP + TAB_SMALLPAD, rect.Top - 2);
						}
					}
					break;
				case DockStyle.Left:
					// Since index is never negative here, only OverlapTabs chooses the shape.
					if (index < 0 || !OverlapTabs)
					{
						tab.Path.AddLine(rect.Right + 1, rect.Bottom - 1, rect.Left + TAB_CORNER, rect.Bottom - 1);
						tab.Path.AddArc(rect.Left, rect.Bottom - 1 - 2*TAB_CORNER, 2*TAB_CORNER, 2*TAB_CORNER, 90, 90);
						tab.Path.AddLine(rect.Left, rect.Bottom - 1 - TAB_CORNER, rect.Left, rect.Top + TAB_CORNER);
						tab.Path.AddArc(rect.Left, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 180, 90);
						tab.Path.AddLine(rect.Left + TAB_CORNER, rect.Top, rect.Right + 1, rect.Top);
					}
					else
					{
						tab.Path.AddLine(rect.Right + 1, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD, rect.Right, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD);
						tab.Path.AddBezier(rect.Right, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD, rect.Right, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD - BEZIER_OFFSET, rect.Left, rect.Bottom - TAB_CORNER - TAB_SMALLPAD + BEZIER_OFFSET, rect.Left, rect.Bottom - TAB_CORNER - TAB_SMALLPAD);
						tab.Path.AddLine(rect.Left, rect.Bottom - 1 - TAB_CORNER - TAB_SMALLPAD, rect.Left, rect.Top + TAB_CORNER + TAB_SMALLPAD);
						if (index == fFirstVisible)
						{
							tab.Path.AddArc(rect.Left, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 180, 90);
							tab.Path.AddLine(rect.Left + TAB_CORNER, rect.Top, rect.Right + 1, rect.Top);
						}
						else
						{
							tab.Path.AddBezier(rect.Left, rect.Top + TAB_CORNER + TAB_SMALLPAD, rect.Left, rect.Top + TAB_CORNER + TAB_SMALLPAD - BEZIER_OFFSET, rect.Right, rect.Top - TAB_OVERLAP + TAB_SMALLPAD + BEZIER_OFFSET, rect.Right, rect.Top - TAB_OVERLAP + TAB_SMALLPAD);
							tab.Path.AddLine(rect.Right, rect.Top - TAB_OVERLAP + TAB_SMALLPAD, rect.Right + 1, rect.Top - TAB_OVERLAP + TAB_SMALLPAD);
						}
					}
					break;
				case DockStyle.Right:
					if (index < 0 || !OverlapTabs)
					{
						tab.Path.AddLine(rect.Left - 1, rect.Top, rect.Right - TAB_CORNER, rect.Top);
						tab.Path.AddArc(rect.Right - 2*TAB_CORNER, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 270, 90);
						tab.Path.AddLine(rect.Right, rect.Top + TAB_CORNER, rect.Right, rect.Bottom - TAB_CORNER - 1);
						tab.Path.AddArc(rect.Right - 2*TAB_CORNER, rect.Bottom - 2*TAB_CORNER - 1, 2*TAB_CORNER, 2*TAB_CORNER, 0, 90);
						tab.Path.AddLine(rect.Right - TAB_CORNER, rect.Bottom - 1, rect.Left - 1, rect.Bottom - 1);
					}
					else
					{
						if (index == fFirstVisible)
						{
							tab.Path.AddLine(rect.Left - 1, rect.Top, rect.Right - TAB_CORNER, rect.Top);
							tab.Path.AddArc(rect.Right - 2*TAB_CORNER, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 270, 90);
						}
						else
						{
							tab.Path.AddLine(rect.Left - 1, rect.Top - TAB_OVERLAP + TAB_SMALLPAD, rect.Left, rect.Top - TAB_OVERLAP + TAB_SMALLPAD);
							tab.Path.AddBezier(rect.Left, rect.Top - TAB_OVERLAP + TAB_SMALLPAD, rect.Left, rect.Top - TAB_OVERLAP + TAB_SMALLPAD + BEZIER_OFFSET, rect.Right, rect.Top + TAB_CORNER + TAB_SMALLPAD - BEZIER_OFFSET, rect.Right, rect.Top + TAB_CORNER + TAB_SMALLPAD);
						}
						tab.Path.AddLine(rect.Right, rect.Top + TAB_CORNER + TAB_SMALLPAD, rect.Right, rect.Bottom - TAB_CORNER - TAB_SMALLPAD - 1);
						tab.Path.AddBezier(rect.Right, rect.Bottom - TAB_CORNER - TAB_SMALLPAD, rect.Right, rect.Bottom - TAB_CORNER - TAB_SMALLPAD + BEZIER_OFFSET, rect.Left, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD - BEZIER_OFFSET, rect.Left, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD);
						tab.Path.AddLine(rect.Left, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD, rect.Left - 1, rect.Bottom + TAB_OVERLAP - TAB_SMALLPAD);
					}
					break;
				case DockStyle.Top:
				default:
					if (index < 0 || !OverlapTabs)
					{
						tab.Path.AddLine(rect.Left, rect.Bottom, rect.Left, rect.Top + TAB_CORNER);
						tab.Path.AddArc(rect.Left, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 180, 90);
						tab.Path.AddLine(rect.Left + TAB_CORNER, rect.Top, rect.Right - TAB_CORNER - 1, rect.Top);
						tab.Path.AddArc(rect.Right - 1 - 2*TAB_CORNER, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 270, 90);
						tab.Path.AddLine(rect.Right - 1, rect.Top + TAB_CORNER, rect.Right - 1, rect.Bottom);	
					}
					else
					{
						if (index == fFirstVisible)
						{
							tab.Path.AddLine(rect.Left, rect.Bottom + 1, rect.Left, rect.Top + TAB_CORNER);
							tab.Path.AddArc(rect.Left, rect.Top, 2*TAB_CORNER, 2*TAB_CORNER, 180, 90);
						}
						else
						{
							tab.Path.AddLine(rect.Left - TAB_OVERLAP + TAB_SMALLPAD, rect.Bottom, rect.Left - TAB_OVERLAP + TAB_SMALLPAD, rect.Bottom-1);
							tab.Path.AddBezier(rect.Left - TAB_OVERLAP + TAB_SMALLPAD, rect.Bottom - 1, rect.Left - TAB_OVERLAP + TAB_SMALLPAD + BEZIER_OFFSET, rect.Bottom - 1, rect.Left + TAB_CORNER + TAB_SMALLPAD - BEZIER_OFFSET, rect.Top, rect.Left + TAB_CORNER + TAB_SMALLPAD, rect.Top);
						}
						tab.Path.AddLine(rect.Left + TAB_CORNER + TAB_SMALLPAD, rect.Top, rect.Right - TAB_CORNER - TAB_SMALLPAD - 1, rect.Top);
						tab.Path.AddBezier(rect.Right - TAB_CORNER - TAB_SMALLPAD, rect.Top, rect.Right - TAB_CORNER - TAB_SMALLPAD + BEZIER_OFFSET, rect.Top, rect.Right + TAB_OVERLAP - TAB_SMALLPAD - BEZIER_OFFSET, rect.Bottom - 1, rect.Right + TAB_OVERLAP - TAB_SMALLPAD, rect.Bottom - 1);
						tab.Path.AddLine(rect.Right + TAB_OVERLAP - TAB_SMALLPAD, rect.Bottom - 1, rect.Right + TAB_OVERLAP - TAB_SMALLPAD, rect.Bottom);
					}
					break;
			}

			// close the path
			tab.Path.CloseFigure();
		}

		/// <summary>
		/// Scroll the tabs until the last selected tab appears on the screen.
		/// </summary>
		internal void EnsureSelectionVisible()
		{
			// The loop scrolls one tab at a time until the selection falls between the first and
			// last tabs in view. This relies on every NextTabs or PrevTabs step moving the window.
			if ((Selection.LastSelection >= 0) && (Selection.LastSelection < Count))
			{
				// set offset
				if (Selection.LastSelection > GetVisibleIndex(fLastVisible))
				{
					while (Selection.LastSelection > GetVisibleIndex(fLastVisible))
						NextTabs();
				}
				else if ((Selection.LastSelection >= 0) && (Selection.LastSelection < GetVisibleIndex(fFirstVisible)))
				{
					while (Selection.LastSelection < GetVisibleIndex(fFirstVisible))
						PrevTabs();
				}
			}
		}

		/// <summary>
		/// Get the length of the visible tabs starting at the specified tab and counting
		/// as far in either direction as length will allow.  This returns the last looked at
		/// within this length.
		/// 
		/// NOTE: search starts at using the passed in bookEnd and moves in the desired direction
		///       this is designed to triangulate the tabs back and forth 
		/// </summary>
		/// <param name="otherBookEnd">Out parameter set to the last considered looked at within length by the method.
		/// This will be the other book end for the tab draw.</param>
		/// <param name="bookEnd">Either the first tab or the last one (inclusive of that one) depending on first flag.</param>
		/// <param name="desiredLength">Amount of space available for tabs.</param>
		/// <param name="first">Whether this ending in the index is the first (so count will always go in the positive direction) or the last.</param>
		/// <returns>Length taken up by the tabs that fit.</returns>
		private int GetVisibleLength(out int otherBookEnd, int bookEnd, int desiredLength, bool first)
		{
			// setup return
			int length = 0;
			int ending = bookEnd;

			if (bookEnd == -1)
			{
				otherBookEnd = ending;
				return length;
			}

			// The reserved space is TAB_PAD (10), or 30 with overlap, to leave room for the curved
			// ends of the final tab.
			int pad = TAB_PAD;
			if (OverlapTabs)
			{
				pad += TAB_OVERLAP;
			}

			// calculate length
			if (first)
			{
				int lastIndex = -1;
				for(int i = bookEnd; i < fTabs.Count; i++)
				{
					TabInformation tab = (TabInformation)fTabs[i];
					if (fShowInactiveTabs || tab.Active)
					{
						int iLength = tab.End - tab.Start;
						// A tab is accepted while the running length plus its own length plus the
						// pad still fits within desiredLength. Each accepted tab adds one pixel
						// less than its length, because neighbouring outlines share a pixel.
						if (length + iLength + pad > desiredLength)
						{
							// The end returned is never earlier than bookEnd, so at least the
							// starting tab counts as in view even when it is too long to fit.
							ending = Math.Max(bookEnd, lastIndex);
							break;
						}
						else
						{
							lastIndex = i;
							length += iLength - 1;
							ending = i;
						}
					}
				}
			}
			else
			{
				// In the backward scan, Min stops the result from passing bookEnd; int.MaxValue
				// makes a first tab that does not fit yield bookEnd.
				int lastIndex = int.MaxValue;
				for(int i = bookEnd; i >= 0; i--)
				{
					TabInformation tab = (TabInformation)fTabs[i];
					if (fShowInactiveTabs || tab.Active)
					{
						int iLength = tab.End - tab.Start;
						if (length + iLength + pad > desiredLength)
						{
							ending = Math.Min(bookEnd, lastIndex);
							break;
						}
						else
						{
							lastIndex = i;
							length += iLength - 1;
							ending = i;
						}
					}
				}
			}

			// set where we stopped iterating over
			otherBookEnd = ending;

			return length;
		}

		/// <summary>
		/// Show the next tab and try to hide the one off the far left as close as possible.
		/// </summary>
		private void NextTabs()
		{
			// The space available is the control's length along the strip minus both scroll
			// buttons.
			int length = this.Width;
			if (Dock == DockStyle.Right || Dock == DockStyle.Left)
				length = this.Height;
			length -= (fNextTabs.Width + fPrevTabs.Width);

			// always move to the next visible tab
			int begin = -1;
			int i;

			// get the next where fs (next first) could live
			for (i = fFirstVisible + 1; i < fTabs.Count; i++)
			{
				begin = GetVisibleIndex(i);
				if (begin != -1)
					break;
			}

			// no next, don't do anything
			if (begin == -1)
				begin = fFirstVisible;
			begin = GetIndexFromVisible(begin);
			
			// now we know where we want the beginning of the visible tabs
			// so calculate the rest still
			int end;
			int tabsLength = GetVisibleLength(out end, begin, length, true);
			
			// if we can show the whole last tab, just do it
			if (end == GetIndexFromVisible(Count - 1))
			{
				fLastVisible = end;
				GetVisibleLength(out fFirstVisible, fLastVisible, length, false);
				fNextTabs.Enabled = false;
			}
			// otherwise set the new beginning and the new end
			else
			{
				fFirstVisible = begin;
				fLastVisible = end;
			}

			// always enable the previous arrow now
			fPrevTabs.Enabled = true;

			// moved indexes
			UpdateTabPaths();
			// Parent.Focus() assumes the control is hosted. It is also called repeatedly during a
			// held scroll.
			Parent.Focus();
		}

		private void PrevTabs()
		{
			int length = this.Width;
			if (Dock == DockStyle.Right || Dock == DockStyle.Left)
				length = this.Height;
			length -= (fNextTabs.Width + fPrevTabs.Width);

			// always move to previous visible tab
			int end = -1;
			// The scan goes back to the previous displayable tab before fLastVisible and then
			// packs backwards from it to find the new first tab.
			for (int i = fLastVisible - 1; i >= 0; i--)
			{
				end = GetVisibleIndex(i);
				if (end != -1)
					break;
			}
				
			if (end == -1)
				end = fLastVisible;
			end = GetIndexFromVisible(end);

			// now we know where we want the end of the visible tabs
			// so calculate the start still
			GetVisibleLength(out fFirstVisible, end, length, false);

			// check look back
			if (fFirstVisible == GetIndexFromVisible(0))
			{
				GetVisibleLength(out fLastVisible, fFirstVisible, length, true);
				fPrevTabs.Enabled = false;
			}
			// Just set the new end if there is a closer starting marker we 
			// don't need to care because overlapping tabs doesn't matter for order
			else
			{
				fLastVisible = end;
			}

			// always show next arrow
			fNextTabs.Enabled = true;

			// update indexes
			UpdateTabPaths();

			// give focus back
			Parent.Focus();
		}

		/// <summary>
		/// Give the focus back to the parent when a scroll button is entered.
		/// </summary>
		private void ScrollButton_EnterFocus(object sender, EventArgs e)
		{
			Parent.Focus();
		}

		/// <summary>
		/// Override the painting of the next tabs.
		/// </summary>
		private void NextTabs_Paint(object sender, PaintEventArgs e)
		{
			// make it look pretty
			e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

			// get a slightly smaller rectangle
			Rectangle rect = fNextTabs.ClientRectangle;
			if(BackgroundImage == null)
				e.Graphics.FillRectangle(new SolidBrush(BackColor), rect);
			// The arrow is drawn two pixels inside the button's edge, so it is not clipped by the
			// edge.
			rect.Inflate(-2, -2);

			// calculate the points for the arrow
			Point[] points;
			switch(Dock)
			{
				case DockStyle.Left: case DockStyle.Right:
					points = new Point[] { new Point(rect.Left, rect.Top), new Point(rect.Right, rect.Top), new Point(rect.Left + (rect.Width / 2), rect.Bottom)};
					break;
				case DockStyle.Bottom: case DockStyle.Top: default:
					points = new Point[] { new Point(rect.Left, rect.Top), new Point(rect.Left, rect.Bottom), new Point(rect.Right, rect.Top + (rect.Width / 2))};
					break;
			}

			if (fNextTabs.Enabled)
			{
				// draw the filled arrow
				Brush brush = new LinearGradientBrush(rect, BlendColor, ArrowColor, 90.0f);

				// use the hot color when the mouse is over the button
				Point currentPosition = fNextTabs.PointToClient(Cursor.Position);
				// The button is drawn in the hot colour when the cursor is over it. Its position
				// is read from the cursor at paint time because the button does not track hover
				// itself.
				if (fNextTabs.ClientRectangle.Contains(currentPosition))
				{
					brush = new SolidBrush(HotColor);
				}
				// A disabled button shows only the outline of its arrow and no fill.
				e.Graphics.FillPolygon(brush, points);
			}

			// draw the arrow
			Pen pen = new Pen(Color.Black);
			e.Graphics.DrawPolygon(pen, points);
		}

		/// <summary>
		/// Override the painting of the previous tabs.
		/// </summary>
		private void PrevTabs_Paint(object sender, PaintEventArgs e)
		{
			// make it look pretty
			e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

			// get a slightly smaller rectangle
			Rectangle rect = fPrevTabs.ClientRectangle;
			if(BackgroundImage == null)
				e.Graphics.FillRectangle(new SolidBrush(BackColor), rect);
			rect.Inflate(-2, -2);

			// calculate the points for the arrow
			Point[] points;
			switch(Dock)
			{
				case DockStyle.Left: case DockStyle.Right:
					points = new Point[] { new Point(rect.Left, rect.Bottom), new Point(rect.Right, rect.Bottom), new Point(rect.Left + (rect.Width / 2), rect.Top)};
					break;
				case DockStyle.Bottom: case DockStyle.Top: default:
					points = new Point[] { new Point(rect.Right, rect.Top), new Point(rect.Right, rect.Bottom), new Point(rect.Left, rect.Top + (rect.Bottom - rect.Top) / 2)};
					break;
			}
			
			if (fPrevTabs.Enabled)
			{
				// draw the filled arrow
				Brush brush = new LinearGradientBrush(rect, BlendColor, ArrowColor, 90.0f);

				// use the hot color when the mouse is over the button
				Point currentPosition = fPrevTabs.PointToClient(Cursor.Position);
				if (fPrevTabs.ClientRectangle.Contains(currentPosition))
				{
					brush = new SolidBrush(HotColor);
				}
				e.Graphics.FillPolygon(brush, points);
			}

			// draw the arrow
			Pen pen = new Pen(Color.Black);
			e.Graphics.DrawPolygon(pen, points);
		}

		/// <summary>
		/// Mouse down over the next tabs button.
		/// </summary>
		private void NextTabs_MouseDown(object sender, MouseEventArgs e)
		{
			// The first scroll step happens at once on press. Capture keeps the mouse-up on this
			// button even if the pointer leaves it, so the timer is always stopped.
			NextTabs();
			fScrollNext = true;
			fNextTabs.Capture = true;
			fScrollTimer.Interval = INITIAL_SCROLL_INTERVAL;
			fScrollTimer.Start();
			Focus();
		}

		/// <summary>
		/// Stop the timer and loose the mouse capture that the button grabbed when clicked.
		/// </summary>
		private void NextTabs_MouseUp(object sender, MouseEventArgs e)
		{
			fScrollTimer.Stop();
			fNextTabs.Capture = false;
			Focus();
		}

		/// <summary>
		/// Mouse down over the prev tabs button.
		/// </summary>
		private void PrevTabs_MouseDown(object sender, MouseEventArgs e)
		{
			PrevTabs();
			fScrollNext = false;
			fPrevTabs.Capture = true;
			fScrollTimer.Interval = INITIAL_SCROLL_INTERVAL;
			fScrollTimer.Start();
			Focus();
		}

		/// <summary>
		/// Stop the timer and loose the mouse capture that the button grabbed when clicked.
		/// </summary>
		private void PrevTabs_MouseUp(object sender, MouseEventArgs e)
		{
			fScrollTimer.Stop();
			fPrevTabs.Capture = false;
			Focus();
		}

		/// <summary>
		/// Handle scrolling the tabs if the mouse is depressed on one of the arrows.
		/// </summary>
		private void ScrollTimer_Tick(object sender, EventArgs e)
		{
			// The timer is stopped while scrolling, so a slow NextTabs or PrevTabs cannot make
			// ticks queue up. After the first tick it restarts at the faster interval.
			fScrollTimer.Stop();

			// scroll
			if (fScrollNext)
				NextTabs();
			else
				PrevTabs();

			// reset the timer to a faster scroll rate
			fScrollTimer.Interval = SCROLL_INTERVAL;
			fScrollTimer.Start();
			Focus();
		}

		/// <summary>
		/// Select the clicked tab if no tab has already been selected.
		/// </summary>
		private void ContextMenu_Popup(object sender, EventArgs e)
		{
			// fMouseDownTab is a visible index, so it is passed to SetSelection as one.
			if (fMouseDownTab != -1 && !Selection.Contains(fMouseDownTab) && fSelectOnContextMenu)
				SetSelection(fMouseDownTab, true);
		}

		/// <summary>
		/// Select a tab if you drag a drag and drop objects across the tab.
		/// </summary>
		private void DragHover_Tick(object sender, EventArgs e)
		{
			fDragHover.Stop();
			if (fLastHotTab != -1)
			{
				// Hovering over a scroll button starts a continuing scroll. Hovering over a tab
				// selects it.
				switch(fLastHotTab)
				{
					case NEXT_LAST_HOT:
						NextTabs();
						fScrollTimer.Interval = INITIAL_SCROLL_INTERVAL;
						fScrollTimer.Start();
						return;
					case PREV_LAST_HOT:
						PrevTabs();
						fScrollTimer.Interval = INITIAL_SCROLL_INTERVAL;
						fScrollTimer.Start();
						return;
					default:
						// SetSelection clears the selection, so a drag that hovers over a tab
						// replaces any multi-selection.
						SetSelection(fLastHotTab);
						break;
				}
			}
		}

		#endregion
		#region Event And Delegate Handling Methods

		/// <summary>
		/// Get the focus.
		/// </summary>
		private void PrevTabs_Enter(object sender, EventArgs e)
		{
			Focus();
		}

		/// <summary>
		/// Get the focus.
		/// </summary>
		private void NextTabs_Enter(object sender, EventArgs e)
		{
			Focus();
		}

		#endregion
		#region Color/Gradient Coordination Methods

		/// <summary>
		/// Get a colors light or dark bloom color.
		/// </summary>
		/// <param name="clr">Base color you want a bloom color for.</param>
		/// <param name="dark">Whether you want the dark or light bloom.</param>
		/// <returns>Appropriate color for the blending operation
		///  that coordinates only with changes in luminance.</returns>
		internal static Color GetBloomColor(Color clr, bool dark)
		{
			// create some color strucures
			float red;
			float green;
			float blue;

			// get the floating point for the color values
			red = clr.R / 255.0F;
			green = clr.G / 255.0F;
			blue = clr.B / 255.0F;

			// create some floating point values
			float h;
			float s;
			float l;

			// convert to HSL
			RGBtoHLS(red, green, blue, out h, out l, out s);
			
			// modify the luminance
			if (dark)
			{
				// The dark shade multiplies lightness by 0.75; for example, a lightness of 0.6
				// becomes 0.45.
				l *= 0.75F;		// darken color
			}
			else
			{
				// The light shade moves lightness halfway toward white; for example, 0.6 becomes
				// 0.8.
				l += (1.0F-l)/2.0F;	// brighten color
			}
			
			// convert back to RGB
			HLStoRGB(h, l, s, out red, out green, out blue);

			// return resultant color as RGB
			return Color.FromArgb((int)(red*255), (int)(green*255), (int)(blue*255));
		}

		/// <summary>
		/// Convert a darkend RGB value to HLS.
		/// </summary>
		private static void RGBtoHLS(float R, float G, float B, out float H, out float L, out float S) 
		{
			// get the max and min color values
			double d0 = (double)Math.Min(R, Math.Min(G, B));
			double d1 = (double)Math.Max(R, Math.Max(G, B));

			// build the delta from those 2
			double delta = d1 - d0;
			
			// calculate the luminance from the average
			L = (float)((d0 + d1) * 0.5);	// L = (Max(R, G, B) +        Min(R, G, B))/2

			// calculate saturation
			S = 0.0F;
			// Saturation is zero for black and white. Without this check the division would be by
			// zero.
			if (L > 0.0F && L < 1.0F)
				S = (float)(delta/(L < 0.5F ? (2.0f * L) : (2.0f - 2.0f*L)));
			
			H = 0.0f;
			if (delta > 0.0F)
			{
				// The d1 != G, d1 != B and d1 != R checks make sure only one branch adds when two
				// channels share the maximum. Hue is computed in degrees from 0 to 360, and
				// negative values are wrapped later in HLStoRGB.
				if (d1 == R && d1 != G)
					H += (float)((G - B)/delta);
				if (d1 == G && d1 != B)
					H += (float)(2+(B - R)/delta);
				if (d1 == B && d1 != R)
					H += (float)(4+(R - G)/delta);
				H *= 60.0F;
			}
		}

		/// <summary>
		/// Convert from HLS to RGB.
		/// </summary>
		private static void HLStoRGB(float H, float L, float S, out float R, out float G, out float B)
		{
			// ensure color is within proper range.
			while (H < 0F) H += 360F;
			while (H > 360F) H -= 360F;

			double d0;
			double d1;
			double d2;

			// Each channel's weight ramps linearly across the hue sextants and is clamped to 1,
			// which gives the standard hexcone shape.
			if (H < 120.0f)
			{
				d0 = (120.0F - H)/60.0;
				d1 = H/60.0;
				d2 = 0.0F;
			}
			else if (H < 240.0f)
			{
				d0 = 0.0F;
				d1 = (240.0F - H)/60.0;
				d2 = (H - 120.0F)/60.0;
			}
			else
			{
				d0 = (H-240.0F)/60.0;
				d1 = 0.0F;
				d2 = (360.0F - H)/60.0;
			}
			d0 = Math.Min(d0, 1.0);
			d1 = Math.Min(d1, 1.0);
			d2 = Math.Min(d2, 1.0);

			// Each weight is blended toward grey by saturation. With S = 0 every channel's weight
			// is 1, so all three channels come out equal to L.
			double t0 = 2.0f * S * d0 + (1.0f - S);
			double t1 = 2.0f * S * d1 + (1.0f - S);
			double t2 = 2.0f * S * d2 + (1.0f - S);

			if (L < 0.5)
			{
				R = (float)(L * t0);
				G = (float)(L * t1);
				B = (float)(L * t2);
			}
			else
			{
				R = (float)((1 - L) * t0 + (2 * L - 1));
				G = (float)((1 - L) * t1 + (2 * L - 1));
				B = (float)((1 - L) * t2 + (2 * L - 1));
			}
		}

		private void RefreshTimer_Tick(object sender, EventArgs e)
		{
			fRefreshTimer.Stop();

			// get updated book ends for the tabs
			int start = 0;
			// Visible tabs are packed end to end from 0 using their stored Length. Hidden inactive
			// tabs keep their old Start and End.
			foreach (TabInformation tab in fTabs)
			{
				if (fShowInactiveTabs || tab.Active)
				{
					int length = tab.Length;
					tab.Start = start;
					tab.End = start + length;
					start = tab.End;
				}
			}

			// update the paths for the tabs
			UpdateTabPaths();

			// update buttons
			SizeTimer_Tick(this, new EventArgs());
		}

		private void SizeTimer_Tick(object sender, EventArgs e)
		{
			// shut down timer
			fSizeTimer.Stop();

			// if we have at least 1 tab, go ahead and figure out what the heck we can display with this size
			if (Count > 0)
			{
				// calculate the visible work space of the control
				int length = this.Width;
				if (Dock == DockStyle.Right || Dock == DockStyle.Left)
					length = this.Height;

				// check if we even have the necessary space
				if (((TabInformation)fTabs[GetIndexFromVisible(Count - 1)]).End > length)
					length -= (fNextTabs.Width + fPrevTabs.Width);
				
				// if we aren't showing any tabs, go ahead and try to move the index
				if (Count > 0 && fFirstVisible == -1)
					fFirstVisible = GetIndexFromVisible(0);

				// calc where we could stop
				int calcWidth = GetVisibleLength(out fLastVisible, fFirstVisible, length, true);

				// backfill the tabs to fit in the entire space whenever we can
				if (fLastVisible == GetIndexFromVisible(Count - 1) && calcWidth < length) 
				{
					GetVisibleLength(out fFirstVisible, fLastVisible, length, false);
				}
				else
					length = calcWidth;

				// show arrows if appropriate
				if ((((TabInformation)fTabs[GetIndexFromVisible(Count - 1)]).End > length) || (((TabInformation)fTabs[GetIndexFromVisible(0)]).End <= Offset)) 
				{
					// position the buttons based off the dock
					switch(Dock)
					{
						case DockStyle.Left:
							// On vertical docks the buttons stack at the bottom, centred within
							// the tab thickness. On horizontal docks they sit side by side at the
							// far end, with a one-pixel gap between them.
							fNextTabs.Location = new Point(this.ClientRectangle.Right - (fNextTabs.Width + (TabHeight - fNextTabs.Width) / 2), this.Height - fNextTabs.Height);
							fPrevTabs.Location = new Point(fNextTabs.Left, fNextTabs.Top - (fPrevTabs.Height + 1));
							break;
						case DockStyle.Right:
							fNextTabs.Location = new Point((TabHeight - fNextTabs.Width) / 2, this.Height - fNextTabs.Height);
							fPrevTabs.Location = new Point(fNextTabs.Left, fNextTabs.Top - (fPrevTabs.Height + 1));
							break;
						case DockStyle.Bottom:
							fNextTabs.Location = new Point(this.Width - fNextTabs.Width, (TabHeight - fNextTabs.Height) / 2);
							fPrevTabs.Location = new Point(fNextTabs.Left - (fPrevTabs.Width + 1), fNextTabs.Top);
							break;
						case DockStyle.Top:
						default:
							fNextTabs.Location = new Point(this.Width - fNextTabs.Width, this.ClientRectangle.Bottom - (fNextTabs.Height + (TabHeight - fNextTabs.Height) / 2));
							fPrevTabs.Location = new Point(fNextTabs.Left - (fPrevTabs.Width + 1), fNextTabs.Top);
							break;
					}

					fNextTabs.Visible = true;
					fPrevTabs.Visible = true;
				}
				else
				{
					fNextTabs.Visible = false;
					fPrevTabs.Visible = false;
				}

				// update buttons enable/disable states
				if (fFirstVisible <= GetIndexFromVisible(0))
				{
					fPrevTabs.Enabled = false;
				}
				else
				{
					fPrevTabs.Enabled = true;
				}

				if (fLastVisible >= GetIndexFromVisible(Count - 1))
				{
					fNextTabs.Enabled = false;
				}
				else
				{
					fNextTabs.Enabled = true;
				}

				// update tab locations
				UpdateTabPaths();
			}

		}

		#endregion
	}
}
