/*
 * Builds a WinForms toolbar strip for ink note editing, made of three command bars (pen, edit,
 * format) hosted in a CommandBarManager, and routes their clicks to a shared StylusState and to an
 * ICommandTarget. Every command item is created once in the constructor, stored in fCommands at
 * the position given by the Action enum, and tagged with the object its click handler needs: a
 * StylusMode, a Command, or the Action value itself. Clicks flow into ModeChange, EditCommand,
 * FormatChange or ColorChange. The visual state (checks, enabled flags, pen icons) is pulled back
 * from StylusState and the command target on every Application.Idle, on ModeChanged, and after
 * dialogs close.
 */
namespace Garviria.Ink.Note
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Windows.Forms;

	using Garviria.Ink.Dialogs;
	using Garviria.Common.Controls.CommandBar;
	using System.ComponentModel;

	[Designer(typeof(Designer))]
	[ToolboxBitmapAttribute(typeof(NoteToolbar))]
	public class NoteToolbar : UserControl
	{
		#region	Actions
		
		/// <summary>
		/// Each value is the index of its item in fCommands, so the order of the Add calls in the
		/// constructor must match this enum exactly; the ranges walked by the for loops
		/// (Color0..Color15, Pen1..Pen5 and so on) also rely on the values being contiguous.
		/// ActionCount equals the 48 items added.
		/// </summary>
		private enum Action
		{
			// Instruments
			Pen                    = 0,
			Highlighter            = 1,
			Eraser                 = 2,
			Lasso                  = 3,
			Mouse                  = 4,
			InsertSpace            = 5,
			// Editing
			ExtendDown             = 6,
			ExtendRight            = 7,
			Delete                 = 8,
			Cut                    = 9,
			Copy                   = 10,
			Paste                  = 11,
			Undo                   = 12,
			Redo                   = 13,
			Search                 = 14,
			Color0                 = 15,
			Color1                 = 16,
			Color2                 = 17,
			Color3                 = 18,
			Color4                 = 19,
			Color5                 = 20,
			Color6                 = 21,
			Color7                 = 22,
			Color8                 = 23,
			Color9                 = 24,
			Color10                = 25,
			Color11                = 26,
			Color12                = 27,
			Color13                = 28,
			Color14                = 29,
			Color15                = 30,
			ColorMore              = 31,
			Bold                   = 32,
			Italic                 = 33,
			EraserSmall            = 34,
			EraserMedium           = 35,
			EraserLarge            = 36,
			EraserStroke           = 37,
			Pen1                   = 38,
			Pen2                   = 39,
			Pen3                   = 40,
			Pen4                   = 41,
			Pen5                   = 42,
			Highlighter1           = 43,
			Highlighter2           = 44,
			Highlighter3           = 45,
			Highlighter4           = 46,
			Highlighter5           = 47,
			ActionCount            = 48,
		}

		#endregion

		/// <summary>
		/// Indexes into fBars. UpdateCommandBars always re-adds the bars in this order.
		/// </summary>
		private enum Bar
		{
			Pen           = 0,
			Edit          = 1,
			Format        = 2,
		}
		
		private CommandBarManager    fManager;
		private CommandBar[]         fBars;
		private CommandBarItemCollection  fCommands;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Holds the active stylus mode and eraser mode. The constructor and the StylusState setter
		/// subscribe to its ModeChanged event so the check marks follow it.
		/// </summary>
		private StylusState          fStylusState;
		private ICommandTarget       fCommandTarget;
		private WritingInstruments   fWritingInstruments;
		private ColorCollection      fColorCollection;
		/// <summary>
		/// Tracks whether Application_Idle is attached to the static Application.Idle event. This
		/// lets Dispose and the idle handler detach it at most once.
		/// </summary>
		private bool                 fIdleRegistered;

		public NoteToolbar()
		{
			// Starts with a TargetNull instead of null. The handlers and idle updates call
			// fCommandTarget without null checks, and the setter refuses null.
			fCommandTarget = new TargetNull();

			this.Dock = DockStyle.Top;
			this.components = new System.ComponentModel.Container();

			fManager = new CommandBarManager();
			fManager.Dock = DockStyle.Fill;
			this.Controls.Add(fManager);
			
			fBars = new CommandBar[] 
			{     
				new CommandBar(CommandBarStyle.ToolBar), 
				new CommandBar(CommandBarStyle.ToolBar), 
				new CommandBar(CommandBarStyle.ToolBar), 
			};

			// Subscribes before the color items exist. ColorCollection_ColorChanged indexes into
			// fCommands, so any change raised during construction would need the items already
			// added.
			fColorCollection = new ColorCollection();
			fColorCollection.ColorChanged += new ColorChangedEventHandler(ColorCollection_ColorChanged);
			fWritingInstruments = new WritingInstruments();

			// The items are added in Action order, so each Add lands at the index named by its
			// enum value. Lasso, Mouse and InsertSpace are plain check boxes, while Pen,
			// Highlighter and Eraser are drop-down check box menus filled further down.
			fCommands = new CommandBarItemCollection();
			fCommands.Add(new CommandBarCheckBoxMenu(Images.Pen, Strings.Load("Pen")));
			fCommands.Add(new CommandBarCheckBoxMenu(Images.Highlighter, Strings.Load("Highlighter")));
			fCommands.Add(new CommandBarCheckBoxMenu(Images.Eraser, Strings.Load("Eraser")));
			fCommands.AddCheckBox(Images.Lasso, Strings.Load("Lasso"));
			fCommands.AddCheckBox(Images.Mouse, Strings.Load("Mouse"));
			fCommands.AddCheckBox(Images.InsertSpace, Strings.Load("InsertSpace"));
			fCommands.AddButton(Images.ExtendDown, Strings.Load("ExtendDown"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.ExtendRight, Strings.Load("ExtendRight"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Delete, Strings.Load("Delete"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Cut, Strings.Load("Cut"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Copy, Strings.Load("Copy"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Paste, Strings.Load("Paste"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Undo, Strings.Load("Undo"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Redo, Strings.Load("Redo"), new EventHandler(EditCommand));
			fCommands.AddButton(Images.Search, Strings.Load("Find"), new EventHandler(EditCommand));
			// The first twelve palette buttons take their captions from the color collection.
			// Color12 to Color15 are labelled as custom colors.
			fCommands.AddCheckBox(Images.ColorBlack, fColorCollection[0].Name);
			fCommands.AddCheckBox(Images.ColorGray, fColorCollection[1].Name);
			fCommands.AddCheckBox(Images.ColorNavy, fColorCollection[2].Name);
			fCommands.AddCheckBox(Images.ColorBlue, fColorCollection[3].Name);
			fCommands.AddCheckBox(Images.ColorGreen, fColorCollection[4].Name);
			fCommands.AddCheckBox(Images.ColorPurple, fColorCollection[5].Name);
			fCommands.AddCheckBox(Images.ColorRed, fColorCollection[6].Name);
			fCommands.AddCheckBox(Images.ColorOrange, fColorCollection[7].Name);
			fCommands.AddCheckBox(Images.ColorYellow, fColorCollection[8].Name);
			fCommands.AddCheckBox(Images.ColorLime, fColorCollection[9].Name);
			fCommands.AddCheckBox(Images.ColorAqua, fColorCollection[10].Name);
			fCommands.AddCheckBox(Images.ColorFuchsia, fColorCollection[11].Name);
			fCommands.AddCheckBox(Images.ColorCustom1, Strings.Load("CustomColor"));
			fCommands.AddCheckBox(Images.ColorCustom2, Strings.Load("CustomColor"));
			fCommands.AddCheckBox(Images.ColorCustom3, Strings.Load("CustomColor"));
			fCommands.AddCheckBox(Images.ColorCustom4, Strings.Load("CustomColor"));
			// The More Colors button gets no handler here. The color loop below attaches
			// ColorChange to it, because its index (31) is inside the Color0..ColorMore range.
			fCommands.AddButton(Images.Palette, Strings.Load("MoreColors"), null);
			fCommands.AddCheckBox(Images.Bold, Strings.Load("Bold"));
			fCommands.AddCheckBox(Images.Italic, Strings.Load("Italic"));
			fCommands.AddCheckBox(Images.EraserSmall, Strings.Load("Small"));
			fCommands.AddCheckBox(Images.EraserMedium, Strings.Load("Medium"));
			fCommands.AddCheckBox(Images.EraserLarge, Strings.Load("Large"));
			fCommands.AddCheckBox(Images.EraserStroke, Strings.Load("Stroke"));
			fCommands.AddCheckBox("Pen 1");
			fCommands.AddCheckBox("Pen 2");
			fCommands.AddCheckBox("Pen 3");
			fCommands.AddCheckBox("Pen 4");
			fCommands.AddCheckBox("Pen 5");
			fCommands.AddCheckBox("Highlighter 1");
			fCommands.AddCheckBox("Highlighter 2");
			fCommands.AddCheckBox("Highlighter 3");
			fCommands.AddCheckBox("Highlighter 4");
			fCommands.AddCheckBox("Highlighter 5");

			// Edit buttons carry the Command object that EditCommand passes to the target and that
			// UpdateEdit uses to query enabled state.
			fCommands[(int)Action.ExtendDown].Tag =     new ExtendPageCommand(ExtendPageDirection.Down);
			fCommands[(int)Action.ExtendRight].Tag =    new ExtendPageCommand(ExtendPageDirection.Right);
			fCommands[(int)Action.Delete].Tag =         new DeleteCommand();
			fCommands[(int)Action.Cut].Tag =            new CutCommand();
			fCommands[(int)Action.Copy].Tag =           new CopyCommand();
			fCommands[(int)Action.Paste].Tag =          new PasteCommand();
			fCommands[(int)Action.Undo].Tag =           new UndoCommand();
			fCommands[(int)Action.Redo].Tag =           new RedoCommand();
			fCommands[(int)Action.Search].Tag =         new FindCommand();

			// Palette buttons are tagged with their own Action value. ColorChange turns it back
			// into a collection index, for example Color6 (21) minus Color0 (15) gives slot 6.
			for (Action color = Action.Color0; color <= Action.ColorMore; color++)
			{
				CommandBarButtonBase c = fCommands[(int)color] as CommandBarButtonBase;
				if (c != null)
				{
					c.Tag = color;
					c.Click += new EventHandler(ColorChange);
				}
			}

			for (Action format = Action.Bold; format <= Action.Italic; format++)
			{
				CommandBarButtonBase c = fCommands[(int)format] as CommandBarButtonBase;
				if (c != null)
				{
					c.Tag = format;
					c.Click += new EventHandler(FormatChange);
				}
			}

			for (Action eraser = Action.EraserSmall; eraser <= Action.EraserStroke; eraser++)
			{
				CommandBarButtonBase c = fCommands[(int)eraser] as CommandBarButtonBase;
				if (c != null)
				{
					switch (eraser)
					{
						// Three point-erase modes differ only by the size argument, and
						// EraserStroke uses the default EraserMode. The same instances stay in the
						// tags, so UpdateStylusMode can compare them by reference.
						case Action.EraserSmall : c.Tag = new EraserMode(Microsoft.Ink.InkOverlayEraserMode.PointErase, 212); break;
						case Action.EraserMedium: c.Tag = new EraserMode(Microsoft.Ink.InkOverlayEraserMode.PointErase, 400); break;
						case Action.EraserLarge : c.Tag = new EraserMode(Microsoft.Ink.InkOverlayEraserMode.PointErase, 800); break;
						case Action.EraserStroke: c.Tag = new EraserMode(); break;
					}
					c.Click += new EventHandler(ModeChange);
				}
			}

			for (Action pen = Action.Pen1; pen <= Action.Pen5; pen++)
			{
				CommandBarButtonBase c = fCommands[(int)pen] as CommandBarButtonBase;
				if (c != null)
				{
					// Pen1..Pen5 map onto slots 0..4 of the instrument lists. If the
					// WritingInstruments setter replaces the lists, it re-tags these items.
					c.Tag = fWritingInstruments.Pens[(int)pen - (int)Action.Pen1];
					c.Click += new EventHandler(ModeChange);
				}
			}

			for (Action highlighter = Action.Highlighter1; highlighter <= Action.Highlighter5; highlighter++)
			{
				CommandBarButtonBase c = fCommands[(int)highlighter] as CommandBarButtonBase;
				if (c != null)
				{
					c.Tag = fWritingInstruments.Highlighters[(int)highlighter - (int)Action.Highlighter1];
					c.Click += new EventHandler(ModeChange);
				}
			}

			// Pen bar
			CommandBar p = fBars[(int)Bar.Pen];
			
			// The top-level Pen menu's Tag always holds the most recently chosen pen mode,
			// starting at Pen1. Clicking the menu button itself therefore re-selects that pen
			// through ModeChange.
			if (fCommands[(int)Action.Pen] is CommandBarCheckBoxMenu)
			{
				CommandBarCheckBoxMenu pen = fCommands[(int)Action.Pen] as CommandBarCheckBoxMenu;
				pen.Items.Add(fCommands[(int)Action.Pen1]);
				pen.Items.Add(fCommands[(int)Action.Pen2]);
				pen.Items.Add(fCommands[(int)Action.Pen3]);
				pen.Items.Add(fCommands[(int)Action.Pen4]);
				pen.Items.Add(fCommands[(int)Action.Pen5]);

				pen.Items.AddSeparator();

				pen.Items.AddButton("Pen Settings...", new EventHandler(OnPenSettings));
				// Copies the Pen1 tag reference, not a new mode. The reference checks in
				// PenMenuDropDown and in the WritingInstruments setter depend on that.
				pen.Tag = fCommands[(int)Action.Pen1].Tag;
				pen.DropDown += new EventHandler(PenMenuDropDown);
				pen.Click += new EventHandler(ModeChange);
				p.Items.Add(pen);
			}

			if (fCommands[(int)Action.Highlighter] is CommandBarCheckBoxMenu)
			{
				CommandBarCheckBoxMenu highlighter = fCommands[(int)Action.Highlighter] as CommandBarCheckBoxMenu;
				highlighter.Items.Add(fCommands[(int)Action.Highlighter1]);
				highlighter.Items.Add(fCommands[(int)Action.Highlighter2]);
				highlighter.Items.Add(fCommands[(int)Action.Highlighter3]);
				highlighter.Items.Add(fCommands[(int)Action.Highlighter4]);
				highlighter.Items.Add(fCommands[(int)Action.Highlighter5]);

				highlighter.Items.AddSeparator();

				highlighter.Items.AddButton("Highlighter Settings...", new EventHandler(OnHighlighterSettings));
				highlighter.Tag = fCommands[(int)Action.Highlighter1].Tag;
				highlighter.DropDown += new EventHandler(HighlighterMenuDropDown);
				highlighter.Click += new EventHandler(ModeChange);
				p.Items.Add(highlighter);
			}

			if (fCommands[(int)Action.Eraser] is CommandBarCheckBoxMenu)
			{
				CommandBarCheckBoxMenu eraser = fCommands[(int)Action.Eraser] as CommandBarCheckBoxMenu;
				eraser.Items.Add(fCommands[(int)Action.EraserSmall]);
				eraser.Items.Add(fCommands[(int)Action.EraserMedium]);
				eraser.Items.Add(fCommands[(int)Action.EraserLarge]);
				eraser.Items.AddSeparator();
				eraser.Items.Add(fCommands[(int)Action.EraserStroke]);
				// The eraser menu starts on stroke erase. ModeChange later overwrites this tag
				// with whichever eraser size was last clicked.
				eraser.Tag = fCommands[(int)Action.EraserStroke].Tag;
				eraser.Click += new EventHandler(ModeChange);
				p.Items.Add(eraser);
			}

			if (fCommands[(int)Action.Lasso] is CommandBarCheckBox)
			{
				CommandBarCheckBox lasso = fCommands[(int)Action.Lasso] as CommandBarCheckBox;
				lasso.Tag = new LassoMode();
				lasso.Click += new EventHandler(ModeChange);
				p.Items.Add(lasso);
			}

			if (fCommands[(int)Action.Mouse] is CommandBarCheckBox)
			{
				CommandBarCheckBox mouse = fCommands[(int)Action.Mouse] as CommandBarCheckBox;
				mouse.Tag = new MouseMode();
				mouse.Click += new EventHandler(ModeChange);
				p.Items.Add(mouse);
			}

			if (fCommands[(int)Action.InsertSpace] is CommandBarCheckBox)
			{
				CommandBarCheckBox insertSpace = fCommands[(int)Action.InsertSpace] as CommandBarCheckBox;
				insertSpace.Tag = new InsertSpaceMode();
				insertSpace.Click += new EventHandler(ModeChange);
				p.Items.Add(insertSpace);
			}

			// Edit bar
			CommandBar e = fBars[(int)Bar.Edit];
			// The edit bar lists its buttons in a different order from the Action enum. Only the
			// placement differs; the indexes still come from Action.
			e.Items.Add(fCommands[(int)Action.Cut]);
			e.Items.Add(fCommands[(int)Action.Copy]);
			e.Items.Add(fCommands[(int)Action.Paste]);
			e.Items.Add(fCommands[(int)Action.Delete]);
			e.Items.Add(fCommands[(int)Action.Undo]);
			e.Items.Add(fCommands[(int)Action.Redo]);
			e.Items.AddSeparator();
			e.Items.Add(fCommands[(int)Action.Search]);
			e.Items.Add(fCommands[(int)Action.ExtendDown]);
			e.Items.Add(fCommands[(int)Action.ExtendRight]);
			
			// Format bar
			CommandBar f = fBars[(int)Bar.Format];
			// The format bar sets NewLine. Its palette is split by separators into groups of
			// eight, four, and the four custom slots followed by More Colors.
			f.NewLine = true;
			f.Items.Add(fCommands[(int)Action.Bold]);
			f.Items.Add(fCommands[(int)Action.Italic]);
			f.Items.AddSeparator();
			f.Items.Add(fCommands[(int)Action.Color0]);
			f.Items.Add(fCommands[(int)Action.Color1]);
			f.Items.Add(fCommands[(int)Action.Color2]);
			f.Items.Add(fCommands[(int)Action.Color3]);
			f.Items.Add(fCommands[(int)Action.Color4]);
			f.Items.Add(fCommands[(int)Action.Color5]);
			f.Items.Add(fCommands[(int)Action.Color6]);
			f.Items.Add(fCommands[(int)Action.Color7]);
			f.Items.AddSeparator();
			f.Items.Add(fCommands[(int)Action.Color8]);
			f.Items.Add(fCommands[(int)Action.Color9]);
			f.Items.Add(fCommands[(int)Action.Color10]);
			f.Items.Add(fCommands[(int)Action.Color11]);
			f.Items.AddSeparator();
			f.Items.Add(fCommands[(int)Action.Color12]);
			f.Items.Add(fCommands[(int)Action.Color13]);
			f.Items.Add(fCommands[(int)Action.Color14]);
			f.Items.Add(fCommands[(int)Action.Color15]);
			f.Items.Add(fCommands[(int)Action.ColorMore]);

			// All three bars start visible, which matches the DefaultValue(true) on ShowPen,
			// ShowEdit and ShowFormat.
			fManager.CommandBars.Add(p);
			fManager.CommandBars.Add(e);
			fManager.CommandBars.Add(f);
			// Keeps the UserControl height equal to the manager height, since the manager can
			// change size as bars are shown or hidden.
			fManager.SizeChanged += new EventHandler(Manager_SizeChanged);

			fStylusState = new StylusState();
			// The handler is attached before the initial modes are assigned, so those assignments
			// can already refresh the check marks. The initial stylus mode is the Pen menu's tag,
			// which is Pen1.
			fStylusState.ModeChanged += new EventHandler(StylusStateModeChanged);
			fStylusState.EraserMode = fCommands[(int)Action.Eraser].Tag as EraserMode;
			fStylusState.StylusMode = fCommands[(int)Action.Pen].Tag as StylusMode;

			RefreshPenMenu();
			// The idle handler polls the command target for enabled and checked states, because
			// the target has no way to push changes to the toolbar.
			Application.Idle += new EventHandler(Application_Idle);
			fIdleRegistered = true;
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public WritingInstruments WritingInstruments
		{
			get { return fWritingInstruments; }
			// Old and new instruments are matched by slot. If the previous Pen3 object was the Pen
			// menu's remembered pen or the active stylus mode, the new Pen3 object takes its place
			// in both. Comparisons are by reference.
			set
			{
				fWritingInstruments = value;

				// Re-tags the menu items with the new instrument objects and moves the menu and
				// stylus selections onto the matching new objects.
				for (Action pen = Action.Pen1; pen <= Action.Pen5; pen++)
				{
					CommandBarButtonBase c = fCommands[(int)pen] as CommandBarButtonBase;
					if (c != null)
					{
						object old = c.Tag;
						c.Tag = fWritingInstruments.Pens[(int)pen - (int)Action.Pen1];
						if (fCommands[(int)Action.Pen].Tag == old) fCommands[(int)Action.Pen].Tag = c.Tag;
						if (fStylusState.StylusMode == old) fStylusState.StylusMode = c.Tag as StylusMode;
					}
				}

				for (Action highlighter = Action.Highlighter1; highlighter <= Action.Highlighter5; highlighter++)
				{
					CommandBarButtonBase c = fCommands[(int)highlighter] as CommandBarButtonBase;
					if (c != null)
					{
						object old = c.Tag;
						c.Tag = fWritingInstruments.Highlighters[(int)highlighter - (int)Action.Highlighter1];
						if (fCommands[(int)Action.Highlighter].Tag == old) fCommands[(int)Action.Highlighter].Tag = c.Tag;
						if (fStylusState.StylusMode == old) fStylusState.StylusMode = c.Tag as StylusMode;
					}
				}

				RefreshPenMenu();
			}
		}

		[Browsable(false)]
		[Bindable(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string WritingInstrumentsData
		{
			// Serializes and restores through the current WritingInstruments instance. The setter
			// loads into the existing object rather than replacing it, so the item tags stay
			// valid.
			get { return fWritingInstruments.Save(); }
			set { fWritingInstruments.Load(value); }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public ColorCollection ColorCollection
		{
			get { return fColorCollection; }
			set { fColorCollection = value; }
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Bindable(true)]
		[Browsable(false)]
		public string ColorCollectionData
		{
			// Same string round trip as WritingInstrumentsData, applied to the color collection
			// that feeds the palette buttons and the More Colors dialog.
			get { return fColorCollection.Save(); }
			set { fColorCollection.Load(value); }
		}
		
		[Description("Show the Pen Toolbar")]
		[DefaultValue(true)]
		[Category("Appearance")]
		public bool ShowPen
		{
			// A bar counts as shown when the manager currently holds it. The setter only rebuilds
			// when the value actually changes.
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Pen]); }
			set 
			{ 
				if (value != this.ShowPen)
				{
					// Passes the other two current flags through. For example, hiding Pen while
					// Edit and Format are shown rebuilds the manager with just Edit and Format.
					UpdateCommandBars(value, this.ShowEdit, this.ShowFormat);
				}
			}
		}

		[Category("Appearance")]
		[Description("Show the Edit Toolbar")]
		[DefaultValue(true)]
		public bool ShowEdit
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Edit]); }
			set 
			{
				if (value != this.ShowEdit)
				{
					UpdateCommandBars(this.ShowPen, value, this.ShowFormat);
				}
			}
		}

		[Category("Appearance")]
		[DefaultValue(true)]
		[Description("Show the Format Toolbar")]
		public bool ShowFormat
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Format]); }
			set 
			{
				if (value != this.ShowFormat)
				{
					UpdateCommandBars(this.ShowPen, this.ShowEdit, value);
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
		public StylusState StylusState
		{
			get { return fStylusState; }
			set
			{
				// A null state would break every handler that reads fStylusState, so null is
				// rejected with an exception.
				if (value == null) throw new Exception("Cannot set StylusState to null");
				
				// Moves the ModeChanged subscription from the old state to the new one. Then it
				// pushes the toolbar's remembered pen and eraser onto the new state so both agree.
				fStylusState.ModeChanged -= new EventHandler(StylusStateModeChanged);
				fStylusState = value;
				fStylusState.ModeChanged += new EventHandler(StylusStateModeChanged);
				fStylusState.StylusMode = fCommands[(int)Action.Pen].Tag as StylusMode;
				fStylusState.EraserMode = fCommands[(int)Action.Eraser].Tag as EraserMode;
			}
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ICommandTarget CommandTarget
		{
			get { return fCommandTarget; }
			set 
			{ 
				// Null is rejected because handlers call the target directly. TargetNull is the
				// neutral value to use instead.
				if (value == null) throw new Exception("Cannot set CommandTarget to null");
				fCommandTarget = value; 
			}
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (this.components != null) this.components.Dispose();
				// Application.Idle is a static event, so leaving the handler attached would keep
				// this control reachable after disposal.
				if (fIdleRegistered)
				{
					Application.Idle -= new EventHandler(Application_Idle);
					fIdleRegistered = false;
				}
			}

			base.Dispose (disposing);
		}

		/// <summary>
		/// Redraws the pen and highlighter icons and recomputes the palette check marks. Call it
		/// after anything changes instrument colors outside the toolbar's own handlers.
		/// </summary>
		public void RefreshPenMenu()
		{
			UpdatePenButtons();
			UpdateColor();
		}

		private void Manager_SizeChanged(object sender, EventArgs e)
		{
			this.Height = fManager.Height;
		}

		/// <summary>
		/// Handles every mode item. Erasers update both the state's eraser mode and the Eraser
		/// menu's remembered size. Pens and highlighters update their menu's remembered instrument.
		/// Lasso, Mouse and InsertSpace only set the active stylus mode. Items whose tag is not a
		/// StylusMode are ignored.
		/// </summary>
		private void ModeChange(object sender, EventArgs e)
		{
			CommandBarButtonBase cb = sender as CommandBarButtonBase;
			if (cb != null)
			{
				StylusMode mode = cb.Tag as StylusMode;
				if (mode != null)
				{
					if (mode is EraserMode)
					{
						fStylusState.EraserMode = mode as EraserMode;
						fCommands[(int)Action.Eraser].Tag = mode;
					}
					else if (mode is PenMode)
					{
						fCommands[(int)Action.Pen].Tag = mode;
					}
					else if (mode is HighlighterMode)
					{
						fCommands[(int)Action.Highlighter].Tag = mode;
					}

					fStylusState.StylusMode = mode;
				}
			}
		}

		/// <summary>
		/// The tag set in the constructor is the Command to run. The target decides what it does on
		/// the current selection.
		/// </summary>
		private void EditCommand(object sender, EventArgs e)
		{
			CommandBarButtonBase cb = sender as CommandBarButtonBase;
			if (cb != null)
			{
				fCommandTarget.ExecuteCommand(cb.Tag as Command);
			}
		}

		/// <summary>
		/// The dialog edits the same WritingInstruments and ColorCollection objects in place and
		/// runs modally. RefreshPenMenu afterwards redraws the icons with any new colors.
		/// </summary>
		private void OnPenSettings(object sender, EventArgs e)
		{
			DefinePen define = new DefinePen();
			define.WritingInstruments = fWritingInstruments;
			define.Colors = fColorCollection;
			define.ShowDialog(this.Parent);
			RefreshPenMenu();
		}

		private void OnHighlighterSettings(object sender, EventArgs e)
		{
			DefinePen define = new DefinePen();
			define.WritingInstruments = fWritingInstruments;
			define.Colors = fColorCollection;
			// Opens the same dialog as OnPenSettings, but switched to the highlighter set.
			define.ShowHighlighter = true;
			define.ShowDialog(this.Parent);
			RefreshPenMenu();
		}

		private void FormatChange(object sender, EventArgs e)
		{
			CommandBarButtonBase c = sender as CommandBarButtonBase;
			if (c == null) return;

			// The tag holds the Action value stored by the format loop in the constructor, so the
			// cast back is exact.
			Action action = (Action)c.Tag;
			switch (action)
			{
				case Action.Bold:
				{
					FormatCommand cmd = new FormatCommand();
					// The target fills cmd with the current formatting and returns whether
					// formatting applies. Only then is the bold flag flipped, and Mask names Bold
					// alone as the property to change.
					if (fCommandTarget.GetCommandStatus(cmd))
					{
						cmd.State.Bold = !cmd.State.Bold;
						cmd.State.Mask = FormatFlags.Bold;
						fCommandTarget.ExecuteCommand(cmd);
					}
				}
					break;
				case Action.Italic:
				{
					FormatCommand cmd = new FormatCommand();
					// Same pattern as Bold: read the current state, flip italic, and mark only
					// Italic in the mask.
					if (fCommandTarget.GetCommandStatus(cmd))
					{
						cmd.State.Italic = !cmd.State.Italic;
						cmd.State.Mask = FormatFlags.Italic;
						fCommandTarget.ExecuteCommand(cmd);
					}
				}
					break;
			}
		}

		private void ColorChange(object sender, EventArgs e)
		{
			CommandBarButtonBase c = sender as CommandBarButtonBase;
			if (c != null)
			{
				Action action = (Action)c.Tag;
				// Color.Empty means "no color chosen", so cancelling the More Colors dialog sends
				// no command.
				Color color = Color.Empty; 
				if (action == Action.ColorMore)
				{
					ColorDialog d = new ColorDialog();
					d.FullOpen = true;
					d.AnyColor = true;
					// A Win32 color dialog holds sixteen custom colors as COLORREF integers. These
					// are filled from the first sixteen collection slots, the same slots the
					// palette buttons show.
					int[] customColors = new int[16];
					for (int i = 0; i < 16; i++)
					{
						customColors[i] = ColorTranslator.ToWin32(fColorCollection[i]);
					}
					d.CustomColors = customColors;

					if (d.ShowDialog(this.Parent) == DialogResult.OK)
					{
						color = d.Color;
						// The picked color is added to the collection. That can raise ColorChanged
						// and repaint the matching palette button.
						fColorCollection.Add(color);
					}
				}
				else
				{
					// A palette click maps its Action back to a slot. For example, Color13 (28)
					// minus Color0 (15) gives slot 13.
					color = fColorCollection[(int)action - (int)Action.Color0];
				}

				if (color != Color.Empty)
				{
					FormatCommand cmd = new FormatCommand();
					cmd.State.Color = color;
					fCommandTarget.ExecuteCommand(cmd);
					// Redraws the pen icons, because applying a color may have changed the active
					// instrument's color.
					UpdatePenButtons();
				}
			}
		}

		private void Application_Idle(object sender, EventArgs e)
		{
			// In the designer, or once the control is gone, the handler detaches itself so idle
			// polling stops.
			if (this.DesignMode || this.IsDisposed)
			{
				Application.Idle -= new EventHandler(Application_Idle);
				fIdleRegistered = false;
				return;				
			}
			
			UpdateEdit();
			UpdateColor();
			UpdateFormat();
		}

		private void UpdateStylusMode()
		{
			// The top-level tools are checked by comparing mode types. The Pen item is checked
			// whenever any PenMode is active, whichever of the five pens it is.
			for (Action action = Action.Pen; action <= Action.InsertSpace; action++)
			{
				CommandBarCheckBox item = fCommands[(int)action] as CommandBarCheckBox;
				if (item != null)
				{
					StylusMode mode = item.Tag as StylusMode;
					if (mode != null)
					{
						item.IsChecked = mode.GetType() == fStylusState.StylusMode.GetType();
					}
				}
			}

			// Eraser sizes are checked by reference to the state's eraser mode, so only the exact
			// tagged instance counts as a match.
			for (Action action = Action.EraserSmall; action <= Action.EraserStroke; action++)
			{
				CommandBarCheckBox item = fCommands[(int)action] as CommandBarCheckBox;
				if (item != null)
				{
					item.IsChecked = item.Tag == fStylusState.EraserMode;
				}
			}

			UpdatePenButtons();
		}

		private void UpdateEdit()
		{
			// ExtendDown through Search are the nine AddButton items, each carrying a Command tag,
			// so every iteration finds a CommandBarButton.
			for (Action action = Action.ExtendDown; action <= Action.Search; action++)
			{
				CommandBarButton item = fCommands[(int)action] as CommandBarButton;
				item.IsEnabled = fCommandTarget.GetCommandStatus(item.Tag as Command);
			}
		}

		private void UpdateColor()
		{
			// Transparent is the fallback when the active mode is not a writing instrument, such
			// as Lasso or Mouse. An empty slot (ARGB 0) never matches it.
			Color color = Color.Transparent;
			
			WritingInstrumentMode mode = fStylusState.StylusMode as WritingInstrumentMode;
			if (mode != null)
			{
				color = mode.Attributes.Color;
			}

			for (Action action = Action.Color0; action <= Action.Color15; action++)
			{
				CommandBarCheckBox item = fCommands[(int)action] as CommandBarCheckBox;
				if (item != null)
				{
					Color target = fColorCollection[(int)action - (int)Action.Color0];
					// Colors are compared by ARGB value rather than with ==. The Color equality
					// operator also compares name state, so a named color and the same value built
					// from numbers would not match.
					item.IsChecked = target.ToArgb() == color.ToArgb();
					item.IsEnabled = target != Color.Empty;
				}
			}
		}

		private void UpdateFormat()
		{
			CommandBarCheckBox bold = fCommands[(int)Action.Bold] as CommandBarCheckBox;
			CommandBarCheckBox italic = fCommands[(int)Action.Italic] as CommandBarCheckBox;

			if (bold != null || italic != null)
			{
				// One status query fills the command's state for both buttons. A button is shown
				// checked only while it is also enabled.
				FormatCommand cmd = new FormatCommand();
				fCommandTarget.GetCommandStatus(cmd);

				if (bold != null) 
				{
					bold.IsEnabled = cmd.IsPropertyEnabled(FormatFlags.Bold);
					bold.IsChecked = cmd.State.Bold && bold.IsEnabled;
				}

				if (italic != null)
				{
					italic.IsEnabled = cmd.IsPropertyEnabled(FormatFlags.Italic);
					italic.IsChecked = cmd.State.Italic && italic.IsEnabled;
				}
				}
		}

		/// <summary>
		/// A mode change can switch which instrument is active, and therefore which palette color
		/// should be checked.
		/// </summary>
		private void StylusStateModeChanged(object sender, EventArgs e)
		{
			UpdateStylusMode();
			UpdateColor();
		}

		/// <summary>
		/// Draws the current pen and highlighter colors as a line along row 15 of the shared
		/// Images.Pen and Images.Highlighter bitmaps. These are changed in place, so every user of
		/// those images sees the new line. The highlighter line is 3 pixels thick. Invalidate(true)
		/// repaints the child controls as well.
		/// </summary>
		private void UpdatePenButtons()
		{
			using (Graphics g = Graphics.FromImage(Images.Pen))
			{
				PenMode mode = ((CommandBarCheckBoxMenu)fCommands[(int)Action.Pen]).Tag as PenMode;
				Pen p = new Pen(mode.Attributes.Color);
				g.DrawLine(p, 0, 15, 15, 15);
			}

			using (Graphics g = Graphics.FromImage(Images.Highlighter))
			{
				HighlighterMode mode = ((CommandBarCheckBoxMenu)fCommands[(int)Action.Highlighter]).Tag as HighlighterMode;
				Pen p = new Pen(mode.Attributes.Color, 3);
				g.DrawLine(p, 0, 15, 15, 15);
			}

			((CommandBarCheckBoxMenu)fCommands[(int)Action.Highlighter]).RefreshImage();
			this.Invalidate(true);
		}

		/// <summary>
		/// Builds a 16x16 preview for the drop-down menus. Widths up to 6 draw an S-shaped Bezier
		/// curve; wider strokes draw a straight horizontal line through row 8. For example, width 4
		/// gives a curve and width 10 gives a bar.
		/// </summary>
		private Image GetPenImage(int width, Color color)
		{
			Bitmap image = new Bitmap(16, 16);
			using (Graphics g = Graphics.FromImage(image))
			{
				g.InterpolationMode = InterpolationMode.HighQualityBicubic;
				g.SmoothingMode = SmoothingMode.AntiAlias;

				Pen pen = new Pen(color, width);
				if (width <= 6)
				{
					g.DrawBezier(pen, -2, 8, 10, 20, 5, -10, 17, 8);
				}
				else
				{
					g.DrawLine(pen, 0, 8, 16, 8);
				}
			}

			return image;
		}

		/// <summary>
		/// Rebuilt each time the menu opens, so the captions, icons and check mark reflect edits
		/// made in the settings dialog. The check goes to the item whose tag is the same object as
		/// the Pen menu's remembered pen.
		/// </summary>
		private void PenMenuDropDown(object sender, EventArgs e)
		{
			for (Action pen = Action.Pen1; pen <= Action.Pen5; pen++)
			{
				CommandBarCheckBox item = fCommands[(int)pen] as CommandBarCheckBox;
				if (item != null)
				{
					PenMode mode = item.Tag as PenMode;
					item.Text = mode.GetDisplayName();
					item.Image = GetPenImage(PenWidth.GetInfoByHeight(mode.Size.Height).MenuSize, mode.Attributes.Color);
					item.IsChecked = item.Tag == fCommands[(int)Action.Pen].Tag;
				}
			}
		}

		/// <summary>
		/// Mirrors PenMenuDropDown for the five highlighters, sizing the icon through
		/// HighlighterWidth instead of PenWidth.
		/// </summary>
		private void HighlighterMenuDropDown(object sender, EventArgs e)
		{
			for (Action highlighter = Action.Highlighter1; highlighter <= Action.Highlighter5; highlighter++)
			{
				CommandBarCheckBox item = fCommands[(int)highlighter] as CommandBarCheckBox;
				if (item != null)
				{
					HighlighterMode mode = item.Tag as HighlighterMode;
					item.Text = mode.GetDisplayName();
					item.Image = GetPenImage(HighlighterWidth.GetInfoByHeight(mode.Size.Height).MenuSize, mode.Attributes.Color);
					item.IsChecked = item.Tag == fCommands[(int)Action.Highlighter].Tag;
				}
			}
		}

		/// <summary>
		/// Clears the manager and re-adds the bars in the fixed order Pen, Edit, Format. A bar's
		/// position never depends on the order the Show properties were set.
		/// </summary>
		private void UpdateCommandBars(bool pen, bool edit, bool format)
		{
			fManager.CommandBars.Clear();
			if (pen) fManager.CommandBars.Add(fBars[(int)Bar.Pen]);
			if (edit) fManager.CommandBars.Add(fBars[(int)Bar.Edit]);
			if (format) fManager.CommandBars.Add(fBars[(int)Bar.Format]);
		}

		private void ColorCollection_ColorChanged(object sender, ColorChangedEventArgs e)
		{
            // A collection slot maps to a palette button by offset. For example, slot 13 is
            // fCommands[28], which is Color13.
            int index = (int)Action.Color0 + e.Index;
			Image image = fCommands[index].Image;
			using (Graphics g = Graphics.FromImage(image))
			{
				// Repaints only the 12x12 inner square of the button image, leaving a 2-pixel
				// border, then asks the item to refresh its displayed image.
				g.FillRectangle(new SolidBrush(fColorCollection[e.Index]), 2, 2, 12, 12);
			}

			fCommands[index].RefreshImage();
		}
	}
}
