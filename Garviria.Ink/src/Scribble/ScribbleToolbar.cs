/*
 * Builds a docked toolbar of six command bars (pen tools, edit, flags, zoom, font, colors) and
 * keeps it in step with an ink surface that it reaches only through an ICommandTarget and a
 * StylusState. Each fixed button sits in fCommands at the index of its Action value, and its Tag
 * carries what a click needs: a Command to run, a StylusMode to select, or the Action value itself
 * for the color, zoom and format handlers. Clicks flow outward into fCommandTarget.ExecuteCommand
 * or fStylusState. On Application.Idle the toolbar reads state back through GetCommandStatus to
 * set enabled and checked flags, zoom text and font boxes. ModeChanged from the stylus state
 * refreshes the tool check marks and the pen and highlighter icons.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Globalization;
using Microsoft.Ink;
using Garviria.Common.Controls.CommandBar;
using Garviria.Ink.Dialogs;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// This provides a standard toolbar for the Eeko Scribble control
	/// </summary>
	[ToolboxBitmap(typeof(ScribbleToolbar))]
	[Designer(typeof(Designer))]
	public class ScribbleToolbar : System.Windows.Forms.UserControl
	{

		#region Private Enumerations
		
		/// <summary>
		/// Each value is also the index of its command in fCommands, because the constructor adds
		/// the commands in exactly this order. Inserting, removing or reordering a member without
		/// changing the Add calls to match shifts every later lookup. The handlers also use ranges
		/// such as Color0..ColorMore or Pen1..Pen5, so each group must stay contiguous.
		/// </summary>
		private enum Action
		{
			Pen = 0,
			Highlighter = 1,
			Eraser = 2,
			Lasso = 3,
			Mouse = 4,
			Shapes = 5,
			InsertSpace = 6,
			Delete = 7,
			Cut = 8,
			Copy = 9,
			Paste = 10,
			Undo = 11,
			Redo = 12,
			Search = 13,
			ConvertToText = 14,
			Color0 = 15,
			Color1 = 16,
			Color2 = 17,
			Color3 = 18,
			Color4 = 19,
			Color5 = 20,
			Color6 = 21,
			Color7 = 22,
			Color8 = 23,
			Color9 = 24,
			Color10 = 25,
			Color11 = 26,
			Color12 = 27,
			Color13 = 28,
			Color14 = 29,
			Color15 = 30,
			ColorMore = 31,
			ZoomIn = 32,
			ZoomOut = 33,
			ZoomPercent = 34,
			Bold = 35,
			Italic = 36,
			Underline = 37,
			AlignLeft = 38,
			AlignCenter = 39,
			AlignRight = 40,
			AlignFull = 41,
			Bullets = 42,
			Numbering = 43,
			FontName = 44,
			FontSize = 45,
			EraserSmall = 46,
			EraserMedium = 47,
			EraserLarge = 48,
			EraserStroke = 49,
			Pen1 = 50,
			Pen2 = 51,
			Pen3 = 52,
			Pen4 = 53,
			Pen5 = 54,
			Highlighter1 = 55,
			Highlighter2 = 56,
			Highlighter3 = 57,
			Highlighter4 = 58,
			Highlighter5 = 59,
            
			/// <summary>
			/// Equals the number of commands added in the constructor: 15 tool and edit commands,
			/// 17 color commands, 3 zoom, 11 format, 4 eraser, 5 pen and 5 highlighter.
			/// </summary>
			ActionCount = 60
		}

		/// <summary>
		/// Index into fBars. The toolbar shows the bars in a fixed order (Pen, Edit, Flag, Zoom,
		/// Font, Format) that differs from this numbering; see UpdateCommandBars.
		/// </summary>
		private enum Bar
		{
			Pen = 0,
			Edit = 1,
			Zoom = 2,
			Font = 3,
			Flag = 4,
			Format = 5
		}

		#endregion

		#region Public Events

		/// <summary>
		/// Event raised when either the FontName or FontSize ComboBox selection has been changed
		/// and committed.
		/// </summary>
		public event EventHandler FormatChangeCommitted;

		/// <summary>
		/// Event raised when the Zoom ComboBox selection has changed and committed.
		/// </summary>
		public event EventHandler ZoomChangeCommitted;
		#endregion

		#region Private Variables

		private CommandBarManager fManager;
		/// <summary>
		/// One bar per Bar value, filled in the constructor. These instances live for the life of
		/// the control and are only added to or removed from fManager.CommandBars to show or hide
		/// them.
		/// </summary>
		private CommandBar[] fBars = new CommandBar[]
		{
			new CommandBar(CommandBarStyle.ToolBar),
			new CommandBar(CommandBarStyle.ToolBar),
			new CommandBar(CommandBarStyle.ToolBar),
			new CommandBar(CommandBarStyle.ToolBar),
			new CommandBar(CommandBarStyle.ToolBar),
			new CommandBar(CommandBarStyle.ToolBar),
		};

		/// <summary>
		/// Flat list of every fixed command, indexed by (int)Action. The submenu items of the Pen,
		/// Highlighter and Eraser menus are these same objects, so a change to a Tag here is seen
		/// in the menus too.
		/// </summary>
		private CommandBarItemCollection fCommands;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Replaced through the StylusState property. The constructor subscribes to ModeChanged on
		/// the first instance, and the setter moves that subscription to each new one.
		/// </summary>
		private StylusState fStylusState;
		/// <summary>
		/// Starts as a TargetNull, and the CommandTarget setter rejects null, so the handlers call
		/// it without a null check.
		/// </summary>
		private ICommandTarget fCommandTarget = new TargetNull();

		private WritingInstruments fWritingInstruments;
		private ColorCollection fColorCollection;
		/// <summary>
		/// The three plain ComboBoxes are created first and then wrapped by AddComboBox. The
		/// toolbar keeps direct references so it can read SelectedItem, Text and Focused.
		/// </summary>
		private ComboBox fSizeCombo;
		private ComboBox fNameCombo;
		private ComboBox fZoomCombo;

		private Flags fFlags;
		/// <summary>
		/// True only while UpdateColorAndFormat writes the font name and size boxes. The FontName
		/// and FontSize branches of FormatChange check it so that those writes are not sent back to
		/// the target as user edits.
		/// </summary>
		private bool fIgnoreFontChange;
		#endregion

		#region Public Constructors/Destructors

		/// <summary>
		/// All setup happens here and its order matters. Commands are added in Action order, then
		/// tagged and wired by range, then placed on bars. The stylus state is created only after
		/// the Pen and Eraser menu Tags hold their defaults. Application.Idle is hooked last.
		/// </summary>
		public ScribbleToolbar()
		{
			//
			// Create components we need to pass to the CommandBar
			//
			fSizeCombo = new ComboBox();
			fSizeCombo.DropDownStyle = ComboBoxStyle.DropDown;
			// The entries are point sizes as text; FormatChange parses whichever text is in the
			// box, so a value typed outside this list is also accepted if it parses.
			fSizeCombo.Items.AddRange(new string[]{"8", "9", "10", "11", "12", "14", "16", "18", "20", "22", "24", "26", "28", "36", "48", "72"});
			fSizeCombo.Width = 50;

			fNameCombo = new ComboBox();
			fNameCombo.DropDownStyle = ComboBoxStyle.DropDown;
			// One entry per installed font family, in the order the collection returns them.
			InstalledFontCollection fonts = new InstalledFontCollection();
			foreach(FontFamily family in fonts.Families)
				fNameCombo.Items.Add(family.Name);
			fNameCombo.Width = 120;

			fZoomCombo = new ComboBox();
			fZoomCombo.DropDownStyle = ComboBoxStyle.DropDown;
			fZoomCombo.Items.AddRange(new string[]{"33%", "50%", "67%", "75%", "100%", "125%", "150%", "200%", "400%", "800%"});
			fZoomCombo.Width = 80;
			// The zoom box is wired here on the raw ComboBox. The font boxes are wired later
			// through their CommandBarComboBox wrappers.
			fZoomCombo.SelectionChangeCommitted += new EventHandler(this.ZoomSelectionChangeCommitted);

			this.Dock = DockStyle.Top;

			components = new System.ComponentModel.Container();
			fManager = new CommandBarManager();
			fManager.Dock = DockStyle.Fill;
			this.Controls.Add(fManager);

			//
			// Set up colos, instruments, and the command bars
			//
			fColorCollection = new ColorCollection();
			fColorCollection.ColorChanged += new ColorChangedEventHandler(ColorCollection_ColorChanged);
			fWritingInstruments = new WritingInstruments();
			fCommands = new CommandBarItemCollection();
			fFlags = new Flags(true);
			// From here the Add calls must follow the Action enum one for one. Pen, Highlighter
			// and Eraser are drop-down check menus, and the rest of the tools are plain
			// checkboxes.
			fCommands.Add(new CommandBarCheckBoxMenu(Images.Pen, Strings.Load("Pen")));
			fCommands.Add(new CommandBarCheckBoxMenu(Images.Highlighter, Strings.Load("Highlighter")));
			fCommands.Add(new CommandBarCheckBoxMenu(Images.Eraser, Strings.Load("Eraser")));
			fCommands.AddCheckBox(Images.Lasso, Strings.Load("Lasso"));
			fCommands.AddCheckBox(Images.Mouse, Strings.Load("Mouse"));
			fCommands.AddCheckBox(Images.Shapes, Strings.Load("Shape"));
			fCommands.AddCheckBox(Images.InsertSpace, Strings.Load("InsertSpace"));
			fCommands.AddButton(Images.Delete, Strings.Load("Delete"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Cut, Strings.Load("Cut"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Copy, Strings.Load("Copy"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Paste, Strings.Load("Paste"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Undo, Strings.Load("Undo"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Redo, Strings.Load("Redo"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Search, Strings.Load("Find"), new EventHandler(this.EditCommand));
			fCommands.AddButton(Images.Convert, Strings.Load("ConvertToText"), new EventHandler(this.EditCommand));
            
			//Color Palette Buttons
			fCommands.AddCheckBox(Images.ColorBlack, fColorCollection[0].Name);
			// The first twelve swatches are labelled with the palette's color names; the four
			// custom swatches at Color12..Color15 share one label.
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
			// A null handler here and on the zoom buttons means the Click handler is attached
			// later in the range loops below.
			fCommands.AddButton(Images.Palette, Strings.Load("MoreColors"), null);
            
			//Zoom buttons
			fCommands.AddButton(Images.ZoomIn, Strings.Load("ZoomIn"), null);
			fCommands.AddButton(Images.ZoomOut, Strings.Load("ZoomOut"), null);
			fCommands.AddComboBox(Strings.Load("ZoomPercent"), fZoomCombo);

			// Format buttons
			fCommands.AddCheckBox(Images.Bold, Strings.Load("Bold"));
			fCommands.AddCheckBox(Images.Italic, Strings.Load("Italic"));
			fCommands.AddCheckBox(Images.Underline, Strings.Load("Underline"));
			fCommands.AddCheckBox(Images.AlignLeft, Strings.Load("Left"));
			fCommands.AddCheckBox(Images.AlignCenter, Strings.Load("Center"));
			fCommands.AddCheckBox(Images.AlignRight, Strings.Load("Right"));
			fCommands.AddCheckBox(Images.AlignFull, Strings.Load("Full"));
			fCommands.AddCheckBox(Images.Bullets, Strings.Load("Bullets"));
			fCommands.AddCheckBox(Images.Numbered, Strings.Load("NumberedList"));
			fCommands.AddComboBox(Strings.Load("Font"), fNameCombo);
			fCommands.AddComboBox(Strings.Load("Size"), fSizeCombo);

			//Eraser buttons
			fCommands.AddCheckBox(Images.EraserSmall, Strings.Load("Small"));
			fCommands.AddCheckBox(Images.EraserMedium, Strings.Load("Medium"));
			fCommands.AddCheckBox(Images.EraserLarge, Strings.Load("Large"));
			fCommands.AddCheckBox(Images.EraserStroke, Strings.Load("Stroke"));
            
			// Pen buttons
			fCommands.AddCheckBox("Pen 1");
			fCommands.AddCheckBox("Pen 2");
			fCommands.AddCheckBox("Pen 3");
			fCommands.AddCheckBox("Pen 4");
			fCommands.AddCheckBox("Pen 5");

			// Highlighter buttons
			fCommands.AddCheckBox("Highlighter 1");
			fCommands.AddCheckBox("Highlighter 2");
			fCommands.AddCheckBox("Highlighter 3");
			fCommands.AddCheckBox("Highlighter 4");
			fCommands.AddCheckBox("Highlighter 5");

			//Set up Edit Commands
			fCommands[(int)Action.Delete].Tag = new DeleteCommand();
			fCommands[(int)Action.Cut].Tag = new CutCommand();
			fCommands[(int)Action.Copy].Tag = new CopyCommand();
			fCommands[(int)Action.Paste].Tag = new PasteCommand();
			fCommands[(int)Action.Undo].Tag = new UndoCommand();
			fCommands[(int)Action.Redo].Tag = new RedoCommand();
			fCommands[(int)Action.Search].Tag = new FindCommand();
			fCommands[(int)Action.ConvertToText].Tag = new ConvertToTextCommand();
			LoadFlags();

			//Set up Color Buttons
			for(Action i = Action.Color0; i <= Action.ColorMore; ++i)
			{
				CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
				if (button != null)
				{
					// The Tag is the Action value itself. ColorChange subtracts Color0 from it to
					// find the palette slot; for example Color3 (18) minus 15 gives slot 3.
					button.Tag = i;
					button.Click += new EventHandler(ColorChange);
				}
			}
            
			//Set up Zoom Buttons
			for(Action i = Action.ZoomIn; i <= Action.ZoomPercent; ++i)
			{
				CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
				if (button != null)
				{
					button.Tag = i;
					button.Click += new EventHandler(ZoomChange);
				}
			}

			//Set up Text buttons
			for(Action i = Action.Bold; i <= Action.Numbering; ++i)
			{
				CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
				if (button != null)
				{
					button.Tag = i;
					button.Click += new EventHandler(this.FormatChange);
				}
			}
			// The font boxes get both Click and SelectionChangeCommitted. The second path also
			// raises FormatChangeCommitted after applying the change.
			for(Action i = Action.FontName; i <= Action.FontSize; ++i)
			{
				CommandBarComboBox combo = fCommands[(int)i] as CommandBarComboBox;
				if(combo != null)
				{
					combo.Tag = i;
					combo.Click += new EventHandler(this.FormatChange);
					combo.SelectionChangeCommitted += new EventHandler(this.FormatSelectionChangeCommitted);
				}
			}

			//Set up Eraser buttons
			for(Action i = Action.EraserSmall; i <= Action.EraserStroke; ++i)
			{
				CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
				if (button != null)
				{
					// The Small, Medium and Large buttons differ only in the number passed with
					// PointErase. The Stroke button uses the parameterless EraserMode.
					switch(i)
					{
						case Action.EraserSmall:
							button.Tag = new EraserMode(InkOverlayEraserMode.PointErase, 212);
							break;
						case Action.EraserMedium:
							button.Tag = new EraserMode(InkOverlayEraserMode.PointErase, 400);
							break;
						case Action.EraserLarge:
							button.Tag = new EraserMode(InkOverlayEraserMode.PointErase, 800);
							break;
						case Action.EraserStroke:
							button.Tag = new EraserMode();
							break;
					}
					button.Click += new EventHandler(this.ModeChange);
				}
			}
            
			//Set up Pen Buttons
			for(Action i = Action.Pen1; i <= Action.Pen5; ++i)
			{
				CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
				if (button != null)
				{
					// Each button is bound to one instrument object by position. For example Pen3
					// (52) minus Pen1 (50) gives Pens[2]. Later code compares these Tags by
					// reference.
					button.Tag = fWritingInstruments.Pens[(int)i - (int)Action.Pen1];
					button.Click += new EventHandler(this.ModeChange);
				}
			}

			//Set up Highlighter Buttons
			for(Action i = Action.Highlighter1; i <= Action.Highlighter5; ++i)
			{
				CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
				if (button != null)
				{
					button.Tag = fWritingInstruments.Highlighters[(int)i - (int)Action.Highlighter1];
					button.Click += new EventHandler(this.ModeChange);
				}
			}
            
			//Set up Pen Toolbar
			CommandBar cb = fBars[(int)Bar.Pen];
			CommandBarCheckBoxMenu combobutton = fCommands[(int)Action.Pen] as CommandBarCheckBoxMenu;
			if (combobutton != null)
			{
				combobutton.Items.Add(fCommands[(int)Action.Pen1]);
				combobutton.Items.Add(fCommands[(int)Action.Pen2]);
				combobutton.Items.Add(fCommands[(int)Action.Pen3]);
				combobutton.Items.Add(fCommands[(int)Action.Pen4]);
				combobutton.Items.Add(fCommands[(int)Action.Pen5]);
				combobutton.Items.AddSeparator();
				combobutton.Items.AddButton("Pen Settings...", new EventHandler(OnPenSettings));
				// The menu's own Tag holds the instrument it currently stands for. It starts as
				// Pen 1, and ModeChange replaces it when another pen is picked, so clicking the
				// main Pen button re-selects the last pen used.
				combobutton.Tag = fCommands[(int)Action.Pen1].Tag;
				combobutton.DropDown += new EventHandler(PenMenuDropDown);
				combobutton.Click += new EventHandler(ModeChange);
				cb.Items.Add(combobutton);
			}
			combobutton = fCommands[(int)Action.Highlighter] as CommandBarCheckBoxMenu;
			if (combobutton != null)
			{
				combobutton.Items.Add(fCommands[(int)Action.Highlighter1]);
				combobutton.Items.Add(fCommands[(int)Action.Highlighter2]);
				combobutton.Items.Add(fCommands[(int)Action.Highlighter3]);
				combobutton.Items.Add(fCommands[(int)Action.Highlighter4]);
				combobutton.Items.Add(fCommands[(int)Action.Highlighter5]);
				combobutton.Items.AddSeparator();
				combobutton.Items.AddButton("Highlighter Settings...", new EventHandler(OnHighlighterSettings));
				combobutton.Tag = fCommands[(int)Action.Highlighter1].Tag;
				combobutton.DropDown += new EventHandler(HighlighterMenuDropDown);
				combobutton.Click += new EventHandler(ModeChange);
				cb.Items.Add(combobutton);
			}
			combobutton = fCommands[(int)Action.Eraser] as CommandBarCheckBoxMenu;
			if (combobutton != null)
			{
				combobutton.Items.Add(fCommands[(int)Action.EraserSmall]);
				combobutton.Items.Add(fCommands[(int)Action.EraserMedium]);
				combobutton.Items.Add(fCommands[(int)Action.EraserLarge]);
				combobutton.Items.AddSeparator();
				combobutton.Items.Add(fCommands[(int)Action.EraserStroke]);
				combobutton.Tag = fCommands[(int)Action.EraserStroke].Tag;
				combobutton.Click += new EventHandler(this.ModeChange);
				cb.Items.Add(combobutton);
			}
			CommandBarCheckBox checkbox = fCommands[(int)Action.Lasso] as CommandBarCheckBox;
			if (checkbox != null)
			{
				checkbox.Tag = new LassoMode();
				checkbox.Click += new EventHandler(this.ModeChange);
				cb.Items.Add(checkbox);
			}
			checkbox = fCommands[(int)Action.Mouse] as CommandBarCheckBox;
			if (checkbox != null)
			{
				checkbox.Tag = new MouseMode();
				checkbox.Click += new EventHandler(this.ModeChange);
				cb.Items.Add(checkbox);
			}
			checkbox = fCommands[(int)Action.Shapes] as CommandBarCheckBox;
			if (checkbox != null)
			{
				checkbox.Tag = new ShapeMode();
				checkbox.Click += new EventHandler(this.ModeChange);
				cb.Items.Add(checkbox);
			}
			checkbox = fCommands[(int)Action.InsertSpace] as CommandBarCheckBox;
			if (checkbox != null)
			{
				checkbox.Tag = new InsertSpaceMode();
				checkbox.Click += new EventHandler(this.ModeChange);
				cb.Items.Add(checkbox);
			}

			//Set up Edit Toolbar
			cb = fBars[(int)Bar.Edit];
			// The edit bar lists the buttons in a different order from the enum; placement here
			// does not affect the Action indexes.
			cb.Items.Add(fCommands[(int)Action.Cut]);
			cb.Items.Add(fCommands[(int)Action.Copy]);
			cb.Items.Add(fCommands[(int)Action.Paste]);
			cb.Items.Add(fCommands[(int)Action.Delete]);
			cb.Items.Add(fCommands[(int)Action.Undo]);
			cb.Items.Add(fCommands[(int)Action.Redo]);
			cb.Items.AddSeparator();
			cb.Items.Add(fCommands[(int)Action.Search]);
			cb.Items.Add(fCommands[(int)Action.ConvertToText]);

			//Set up Flag Toolbar
			cb = fBars[(int)Bar.Flag];
			// Only the Flag bar local is set here; the buttons come from LoadFlags, which always
			// fills fBars[(int)Bar.Flag].
			RefreshFlagsToolbar();

			//Set up Zoom Toolbar
			cb = fBars[(int)Bar.Zoom];
			// NewLine is set true on the Zoom and Format bars and false on the Font bar.
			cb.NewLine = true;
			cb.Items.Add(fCommands[(int)Action.ZoomIn]);
			cb.Items.Add(fCommands[(int)Action.ZoomOut]);
			cb.Items.Add(fCommands[(int)Action.ZoomPercent]);
            
			//Set up Font Toolbar
			cb = fBars[(int)Bar.Font];
			cb.NewLine = false;
			cb.Items.Add(fCommands[(int)Action.Bold]);
			cb.Items.Add(fCommands[(int)Action.Italic]);
			cb.Items.Add(fCommands[(int)Action.Underline]);
			cb.Items.AddSeparator();
			cb.Items.Add(fCommands[(int)Action.AlignLeft]);
			cb.Items.Add(fCommands[(int)Action.AlignCenter]);
			cb.Items.Add(fCommands[(int)Action.AlignRight]);
			cb.Items.AddSeparator();
			cb.Items.Add(fCommands[(int)Action.Bullets]);
			cb.Items.Add(fCommands[(int)Action.Numbering]);
			cb.Items.AddSeparator();
			cb.Items.Add(fCommands[(int)Action.FontName]);
			cb.Items.Add(fCommands[(int)Action.FontSize]);

			//Set up Color Toolbar
			cb = fBars[(int)Bar.Format];
			cb.NewLine = true;
			cb.Items.Add(fCommands[(int)Action.Color0]);
			cb.Items.Add(fCommands[(int)Action.Color1]);
			cb.Items.Add(fCommands[(int)Action.Color2]);
			cb.Items.Add(fCommands[(int)Action.Color3]);
			cb.Items.Add(fCommands[(int)Action.Color4]);
			cb.Items.Add(fCommands[(int)Action.Color5]);
			cb.Items.Add(fCommands[(int)Action.Color6]);
			cb.Items.Add(fCommands[(int)Action.Color7]);
			cb.Items.AddSeparator();
			cb.Items.Add(fCommands[(int)Action.Color8]);
			cb.Items.Add(fCommands[(int)Action.Color9]);
			cb.Items.Add(fCommands[(int)Action.Color10]);
			cb.Items.Add(fCommands[(int)Action.Color11]);
			cb.Items.AddSeparator();
			cb.Items.Add(fCommands[(int)Action.Color12]);
			cb.Items.Add(fCommands[(int)Action.Color13]);
			cb.Items.Add(fCommands[(int)Action.Color14]);
			cb.Items.Add(fCommands[(int)Action.Color15]);
			cb.Items.Add(fCommands[(int)Action.ColorMore]);

			// This order (Pen, Edit, Flag, Zoom, Font, Format) is repeated in UpdateCommandBars,
			// so hiding and showing bars keeps them in the same sequence.
			fManager.CommandBars.Add(fBars[(int)Bar.Pen]);
			fManager.CommandBars.Add(fBars[(int)Bar.Edit]);
			fManager.CommandBars.Add(fBars[(int)Bar.Flag]);
			fManager.CommandBars.Add(fBars[(int)Bar.Zoom]);
			fManager.CommandBars.Add(fBars[(int)Bar.Font]);
			fManager.CommandBars.Add(fBars[(int)Bar.Format]);

            // The manager fills the control, and the control follows the manager's height so that
            // the docked toolbar grows or shrinks as the bars need.
            fManager.SizeChanged += new EventHandler(Manager_SizeChanged);

			//Initiate the Stylus State
			fStylusState = new StylusState();
			fStylusState.ModeChanged += new EventHandler(StylusStateModeChanged);
			// Both modes come from the menu Tags set above, so the initial state is Pen 1 with
			// stroke erasing, and the matching menu items show as selected.
			fStylusState.EraserMode = fCommands[(int)Action.Eraser].Tag as EraserMode;
			fStylusState.StylusMode = fCommands[(int)Action.Pen].Tag as StylusMode;
            
			//Set up Style toolbar icon stuff
			RefreshPenMenu();

			// Application.Idle is a static event and keeps this control referenced while hooked.
			// fIdleRegistered records the subscription so Dispose and Application_Idle unhook it
			// once.
			Application.Idle += new EventHandler(Application_Idle);
			fIdleRegistered = true;
		}

		#endregion
        
		#region Public Properties

		/// <summary>
		/// The getter returns the shared object, so edits made through it (as the settings dialogs
		/// do) change the live pens and highlighters.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public WritingInstruments WritingInstruments
		{
			get {return fWritingInstruments;}
			set
			{
				// Before the loops, button Tags still point at the old instrument objects. Each
				// old Tag is used as a reference key to find which menu selection and stylus mode
				// used that slot, so they can move to the object at the same position. For
				// example, if Pen 2 was active, the stylus moves to the new Pens[1].
				fWritingInstruments = value;

				// Re-tags the pen and highlighter buttons with the new instrument objects and moves
				// the menu and stylus selections onto the matching new objects.
				for(Action i = Action.Pen1; i <= Action.Pen5; ++i)
				{
					CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
					if (button != null)
					{
						object old = button.Tag;
						button.Tag = fWritingInstruments.Pens[(int)i - (int)Action.Pen1];
						if (fCommands[(int)Action.Pen].Tag == old) fCommands[(int)Action.Pen].Tag = button.Tag;
						if (fStylusState.StylusMode == old) fStylusState.StylusMode = button.Tag as StylusMode;
					}
				}

				for(Action i = Action.Highlighter1; i <= Action.Highlighter5; ++i)
				{
					CommandBarButtonBase button = fCommands[(int)i] as CommandBarButtonBase;
					if (button != null)
					{
						object old = button.Tag;
						button.Tag = fWritingInstruments.Highlighters[(int)i - (int)Action.Highlighter1];
						if (fCommands[(int)Action.Highlighter].Tag == old) fCommands[(int)Action.Highlighter].Tag = button.Tag;
						if (fStylusState.StylusMode == old) fStylusState.StylusMode = button.Tag as StylusMode;
					}
				}

				RefreshPenMenu();
			}
		}

		[Bindable(true), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string WritingInstrumentsData
		{
			// The value is read from or loaded into whatever WritingInstruments object is current.
			get { return fWritingInstruments.Save(); }
			// Loads into the current instrument object; the button Tags are not re-bound, since
			// the object they reference is the same.
			set { fWritingInstruments.Load(value); }
		}
        
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ColorCollection ColorCollection { get {return fColorCollection;} set {fColorCollection = value;} }

		[Bindable(true), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string ColorCollectionData
		{
			get { return fColorCollection.Save(); }
			set { fColorCollection.Load(value); }
		}
        
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Flags Flags { get {return fFlags;} }

		[Bindable(true), Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string FlagsData
		{
			get { return fFlags.Save(); }
			// Nothing in this class rebuilds the Flag bar on load; RefreshFlagsToolbar re-reads
			// fFlags into new buttons.
			set { fFlags.Load(value); }
		}

		#region Ube Properties

		/// <summary>
		/// Gets/Sets whether or not the Pen Toolbar is visible.
		/// </summary>
		[
			Category("Appearance"),
			Description("Show the Pen Toolbar"),
			DefaultValue(true)
		]
		public bool ShowPen
		{
			// Visibility is whether the bar is currently in the manager, not a separate flag. Each
			// setter passes the other five current values to UpdateCommandBars and changes only
			// its own.
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Pen]); }
			set
			{
				// Skipping an unchanged value avoids clearing and re-adding every bar.
				if (value != ShowPen)
					UpdateCommandBars(
						value,
						ShowEdit,
						ShowFont,
						ShowFormat,
						ShowFlags,
						ShowZoom);
			}
		}

		/// <summary>
		/// Gets/Sets whether or not the Edit Toolbar is visible.
		/// </summary>
		[
			Category("Appearance"),
			Description("Show the Edit Toolbar"),
			DefaultValue(true)
		]
		public bool ShowEdit
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Edit]); }
			set
			{
				if (value != ShowEdit)
					UpdateCommandBars(
						ShowPen,
						value,
						ShowFont,
						ShowFormat,
						ShowFlags,
						ShowZoom);
			}
		}

		/// <summary>
		/// Gets/Sets whether or not the Font Toolbar is visible.
		/// </summary>
		[
			Category("Appearance"),
			Description("Show the Font Toolbar"),
			DefaultValue(true)
		]
		public bool ShowFont
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Font]); }
			set 
			{
				if (value != ShowFont)
					UpdateCommandBars(
						ShowPen,
						ShowEdit,
						value,
						ShowFormat,
						ShowFlags,
						ShowZoom);
			}
		}

		/// <summary>
		/// Gets/Sets whether or not the Format Toolbar is visible.
		/// </summary>
		[
		Category("Appearance"),
		Description("Show the Format Toolbar"),
		DefaultValue(true)
		]
		public bool ShowFormat
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Format]); }
			set
			{
				if (value != ShowFormat)
					UpdateCommandBars(
						ShowPen,
						ShowEdit,
						ShowFont,
						value,
						ShowFlags,
						ShowZoom);
			}
		}
		/// <summary>
		/// Gets/Sets whether or not the Flag Toolbar is visible.
		/// </summary>
		[
		Category("Appearance"),
		Description("Show the Flags Toolbar"),
		DefaultValue(true)
		]
		public bool ShowFlags
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Flag]); }
			set
			{
				if (value != ShowFlags)
					UpdateCommandBars(
						ShowPen,
						ShowEdit,
						ShowFont,
						ShowFormat,
						value,
						ShowZoom);
			}
		}
		/// <summary>
		/// Gets/Sets whether or not the Zoom Toolbar is visible.
		/// </summary>
		[
		Category("Appearance"),
		Description("Show the Zoom Toolbar"),
		DefaultValue(true)
		]
		public bool ShowZoom
		{
			get { return fManager.CommandBars.Contains(fBars[(int)Bar.Zoom]); }
			set
			{
				if (value != ShowZoom)
					UpdateCommandBars(
						ShowPen,
						ShowEdit,
						ShowFont,
						ShowFormat,
						ShowFlags,
						value);
			}
		}
		#endregion

		/// <summary>
		/// Gets/Sets the StylusState that this toolbar will monitor
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public StylusState StylusState
		{
			get { return fStylusState; }
			set
			{
				// Null is rejected so that ModeChange and UpdateStylusMode can use the state
				// without a null check.
				if (value == null)
					throw new Exception("Cannot set StylusState to null");
                    
				// The handler leaves the old state before the field changes; otherwise the old
				// state would keep refreshing this toolbar. Removing a new delegate works because
				// delegates with the same target and method compare equal.
				fStylusState.ModeChanged -= new EventHandler(StylusStateModeChanged);
				fStylusState = value;
				fStylusState.ModeChanged += new EventHandler(StylusStateModeChanged);
				// The new state takes the toolbar's current pen and eraser selection, so the
				// toolbar and the state agree right after the swap.
				fStylusState.StylusMode = fCommands[(int)Action.Pen].Tag as StylusMode;
				fStylusState.EraserMode = fCommands[(int)Action.Eraser].Tag as EraserMode;
			}
		}
        
		/// <summary>
		/// Gets/Sets the CommandTarget to execute Windchime commands on
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public ICommandTarget CommandTarget
		{
			get { return fCommandTarget; }
			set
			{
				// A null value throws before anything changes, so the previous target stays in
				// use.
				if (value == null)
					throw new Exception("Cannot set CommandTarget to null");
				fCommandTarget = value;
			}
		}
		#endregion

		#region Overrides
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			// Unhooked regardless of the disposing flag, so the static Idle event stops holding
			// this control.
			if (fIdleRegistered)
			{
				Application.Idle -= new EventHandler(this.Application_Idle);
				fIdleRegistered = false;
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Public Methods

		/// <summary>
		/// Updates the icons on any buttons which display a preview of current pen
		/// style, color, etc.
		/// </summary>
		public void RefreshPenMenu()
		{
			// UpdatePenButtons redraws the Pen and Highlighter icons from the menu Tags;
			// UpdateColorAndFormat re-syncs the swatches and format buttons with the target.
			UpdatePenButtons();
			UpdateColorAndFormat();
		}

		public void RefreshFlagsToolbar()
		{
			// Rebuilds the Flag bar from fFlags, discarding the old buttons and their
			// ApplyFlagCommand tags.
			LoadFlags();
		}

		public void FocusFontName()
		{
			CommandBarComboBox name  = fCommands[(int)Action.FontName] as CommandBarComboBox;
			// While the box reports Focused, the idle refresh leaves its text and enabled state
			// alone.
			name.Focused = true;
		}

		public void FocusFontSize()
		{
			CommandBarComboBox size  = fCommands[(int)Action.FontSize] as CommandBarComboBox;
			size.Focused = true;
		}

		public void FocusZoomPercent()
		{
			CommandBarComboBox size  = fCommands[(int)Action.ZoomPercent] as CommandBarComboBox;
			size.Focused = true;
		}
		#endregion
        
		#region Private Methods

		private void Manager_SizeChanged(object sender, System.EventArgs e)
		{
			// Keeps this control's height equal to the manager's, as described in the constructor.
			Height = fManager.Height;
		}

		/// <summary>
		/// Shared by every tool button and by the pen, highlighter and eraser submenu items. The
		/// mode stored in the clicked Tag is also written onto the matching menu button, so that
		/// menu remembers the last choice. The lasso, mouse, shape and insert-space modes only
		/// change the stylus state.
		/// </summary>
		private void ModeChange(object sender, System.EventArgs e)
		{
			CommandBarButtonBase button = sender as CommandBarButtonBase;
			if (button != null)
			{
				StylusMode mode = button.Tag as StylusMode;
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
					// Set last, after the menu Tags are updated, so that handlers reacting to
					// ModeChanged (UpdateStylusMode, UpdatePenButtons) read the new Tags.
					fStylusState.StylusMode = mode;
				}
			}
		}

		private void EditCommand(object sender, System.EventArgs e)
		{
			CommandBarButtonBase button = sender as CommandBarButtonBase;
			if (button != null)
			{
				// The Tag is one of the Command objects set in the constructor, so the target
				// decides what the command does.
				fCommandTarget.ExecuteCommand(button.Tag as Command);
			}
		}

		private void FlagCommand(object sender, System.EventArgs e)
		{
			CommandBarButtonBase button = sender as CommandBarButtonBase;
			if (button != null)
			{
				// Flag buttons carry an ApplyFlagCommand built in LoadFlags for their flag.
				fCommandTarget.ExecuteCommand(button.Tag as Command);
			}
		}
		private void OnPenSettings(object sender, System.EventArgs e)
		{
			// The dialog receives the live instrument and color objects and edits them in place.
			// After the modal call returns, RefreshPenMenu repaints the icons from them.
			DefinePen dlg = new DefinePen();
			dlg.WritingInstruments = fWritingInstruments;
			dlg.Colors = fColorCollection;
			dlg.ShowDialog(this.Parent);
			RefreshPenMenu();
		}

		private void OnHighlighterSettings(object sender, System.EventArgs e)
		{
			DefinePen dlg = new DefinePen();
			dlg.WritingInstruments = fWritingInstruments;
			dlg.Colors = fColorCollection;
			// Same dialog as OnPenSettings, switched to highlighter editing.
			dlg.ShowHighlighter = true;
			dlg.ShowDialog(this.Parent);
			RefreshPenMenu();
		}


		private void OnFormatChangeCommitted(EventArgs e)
		{
			if (FormatChangeCommitted != null)
				FormatChangeCommitted(this, e);
		}

		/// <summary>
		/// Runs only when the user commits a choice from a font box. It applies the change through
		/// FormatChange and then raises FormatChangeCommitted, in that order, so listeners see the
		/// new format already sent.
		/// </summary>
		private void FormatSelectionChangeCommitted(object sender, System.EventArgs e)
		{
			CommandBarComboBox combobox = sender as CommandBarComboBox;
			if (combobox == null)
				return;

			Action action = (Action)combobox.Tag;
			switch(action)
			{
				case Action.FontName:
				case Action.FontSize:
					FormatChange(sender, e);

					//
					// Raise the FormatChangeCommitteed event
					//
					OnFormatChangeCommitted(e);
					break;
			}
		}

		/// <summary>
		/// Bold, italic and underline read the current format with GetCommandStatus, and stop if
		/// the target reports the command unavailable. They then flip the value and set Mask to
		/// that one property, so only it is changed. For example, with bold text selected, the
		/// target gets Bold = false with Mask = Bold.
		/// </summary>
		private void FormatChange(object sender, System.EventArgs e)
		{
			CommandBarButtonBase button = sender as CommandBarButtonBase;
			CommandBarComboBox combo = sender as CommandBarComboBox;

			if (button == null && combo == null)
				return;

			Action action;
			if (button != null)
				action = (Action)button.Tag;
			else
				action = (Action)combo.Tag;

			switch(action)
			{
				case Action.Bold:
					FormatCommand cmdB = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdB))
						return;
					cmdB.State.Bold = !cmdB.State.Bold;
					cmdB.State.Mask = FormatFlags.Bold;
					fCommandTarget.ExecuteCommand(cmdB);
					break;
                    
				case Action.Italic:
					FormatCommand cmdI = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdI))
						return;
					cmdI.State.Italic = !cmdI.State.Italic;
					cmdI.State.Mask = FormatFlags.Italic;
					fCommandTarget.ExecuteCommand(cmdI);
					break;
                    
				case Action.Underline:
					FormatCommand cmdU = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdU))
						return;
					cmdU.State.Underline = !cmdU.State.Underline;
					cmdU.State.Mask = FormatFlags.Underline;
					fCommandTarget.ExecuteCommand(cmdU);
					break;
                    
				case Action.FontName:
					//Dont execute the ChangeFormat if the combobox fonts are
					// getting set (UpdateColorAndFormat changes FontName.) A change
					// event in 2k gets raised to FormatChange
					if (fIgnoreFontChange)
						return;
					// Sends the box text as typed or selected, without a status read or Mask.
					FormatCommand cmdFN = new FormatCommand();
					cmdFN.State.FontName = combo.Value;
					fCommandTarget.ExecuteCommand(cmdFN);
					break;

				case Action.FontSize:
					//Dont execute the ChangeFormat if the combobox fonts are
					// getting set (UpdateColorAndFormat changes FontSize.) A change
					// event in 2k gets raised to FormatChange
					if (fIgnoreFontChange)
						return;
					FormatCommand cmdFS = new FormatCommand();
					// Parsing uses the current culture, for example "10,5" under a comma-decimal
					// culture. A value that cannot be parsed sends no command.
					double size;
					if (!double.TryParse(combo.Value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out size))
						return;
					cmdFS.State.FontSize = (float)size;
					fCommandTarget.ExecuteCommand(cmdFS);
					break;

				case Action.AlignLeft:
					FormatCommand cmdAL = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdAL))
						return;
					// Nothing is sent when the selection already has this alignment and the target
					// reports it as valid.
					if (cmdAL.State.Alignment == Alignment.Left && cmdAL.State.AlignmentValid)
						return;
					cmdAL.State.Alignment = Alignment.Left;
					cmdAL.State.Mask = FormatFlags.Alignment;
					fCommandTarget.ExecuteCommand(cmdAL);
					break;

				case Action.AlignRight:
					FormatCommand cmdAR = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdAR))
						return;
					if (cmdAR.State.Alignment == Alignment.Right && cmdAR.State.AlignmentValid)
						return;
					cmdAR.State.Alignment = Alignment.Right;
					cmdAR.State.Mask = FormatFlags.Alignment;
					fCommandTarget.ExecuteCommand(cmdAR);
					break;

				case Action.AlignCenter:
					FormatCommand cmdAC = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdAC))
						return;
					if (cmdAC.State.Alignment == Alignment.Center && cmdAC.State.AlignmentValid)
						return;
					cmdAC.State.Alignment = Alignment.Center;
					cmdAC.State.Mask = FormatFlags.Alignment;
					fCommandTarget.ExecuteCommand(cmdAC);
					break;

				case Action.Numbering:
					FormatCommand cmdNB = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdNB))
						return;
					// Toggles the list type. If the selection is already numbered and valid, the
					// list is removed. If it is bulleted, mixed or invalid, it becomes numbered.
					if (cmdNB.State.ListFormat != ListFormat.Numbered || !cmdNB.State.ListFormatValid)
						cmdNB.State.ListFormat = ListFormat.Numbered;
					else
						cmdNB.State.ListFormat = ListFormat.None;
					cmdNB.State.Mask = FormatFlags.ListFormat;
					fCommandTarget.ExecuteCommand(cmdNB);
					break;

				case Action.Bullets:
					FormatCommand cmdB2 = new FormatCommand();
					if (!fCommandTarget.GetCommandStatus(cmdB2))
						return;
					if (cmdB2.State.ListFormat != ListFormat.Bullet || !cmdB2.State.ListFormatValid)
						cmdB2.State.ListFormat = ListFormat.Bullet;
					else
						cmdB2.State.ListFormat = ListFormat.None;
					cmdB2.State.Mask = FormatFlags.ListFormat;
					fCommandTarget.ExecuteCommand(cmdB2);
					break;
			}
		}

		private void OnZoomChangeCommitted(EventArgs e)
		{
			if (ZoomChangeCommitted != null)
				ZoomChangeCommitted(this, e);
		}

		private void ZoomSelectionChangeCommitted(object sender, System.EventArgs e)
		{
			// Reads the selected list entry, not any typed text. For example "150%" becomes "150",
			// which divides to a scale of 1.5. Parsing uses the current culture, the same culture
			// UpdateZoom writes with.
			string str = fZoomCombo.SelectedItem.ToString().Replace("%", "");
			float scale = float.Parse(str, CultureInfo.CurrentCulture) / 100.0f;
			ZoomCommand cmd = new ZoomCommand();
			cmd.ZoomTo(scale);
			// The zoom is sent to the target before ZoomChangeCommitted is raised.
			fCommandTarget.ExecuteCommand(cmd);
			//
			// Raise the Event
			//
			OnZoomChangeCommitted(e);
		}

		private void ZoomChange(object sender, System.EventArgs e)
		{
			CommandBarButtonBase button = sender as CommandBarButtonBase;
			if (button == null)
				return;
			// The Tag holds the Action value set in the constructor's zoom loop. Only ZoomIn and
			// ZoomOut alter the command before it is sent.
			Action action = (Action)button.Tag;
			ZoomCommand cmd = new ZoomCommand();
			switch(action)
			{
				case Action.ZoomIn:
					cmd.ZoomIn();
					break;
				case Action.ZoomOut:
					cmd.ZoomOut();
					break;
			}
			fCommandTarget.ExecuteCommand(cmd);
		}

		private void ColorChange(object sender, System.EventArgs e)
		{
			CommandBarButtonBase button = sender as CommandBarButtonBase;
			if (button != null)
			{
				// The Action value from the Tag picks the palette slot. Color.Empty stays as the
				// value when the dialog is cancelled, and in that case no command is sent.
				Action action = (Action)button.Tag;
				Color color = Color.Empty;
				if (action == Action.ColorMore)
				{
					ColorDialog dlg = new ColorDialog();
					dlg.FullOpen = true;
					dlg.AnyColor = true;
					//Convert our colorpalette to an int[]
					int [] palette = new int[16];
					for(int i = 0; i < 16; i++)
						palette[i] = ColorTranslator.ToWin32(fColorCollection[i]);
					dlg.CustomColors = palette;
					if (dlg.ShowDialog(this.Parent) == DialogResult.OK)
					{
						color = dlg.Color;
						// A color chosen in the dialog is passed to the palette's Add.
						fColorCollection.Add(color);
					}
				}
				else
				{
					color = fColorCollection[(int)action - (int)Action.Color0];			
				}
                
				if (color != Color.Empty)
				{
					FormatCommand cmdC = new FormatCommand();
					cmdC.State.Color = color;
					fCommandTarget.ExecuteCommand(cmdC);
					// Redraws the pen and highlighter icons after the color is sent.
					UpdatePenButtons();
				}
			}
		}

		/// <summary>
		/// Polls the target on every idle cycle, so enabled and checked states follow the editor
		/// without any change events from it.
		/// </summary>
		private void Application_Idle(object sender, System.EventArgs e)
		{
			//
			// If I'm in design mode, or I've been disposed, unhook
			// 
			if (DesignMode || IsDisposed)
			{
				Application.Idle -= new EventHandler(Application_Idle);
				fIdleRegistered = false;
				return;
			}
            
			UpdateEdit();
			UpdateZoom();
			UpdateFlag();
			UpdateColorAndFormat();
		}

		/// <summary>
		/// The first seven tool buttons are checked by the type of the current mode, so any pen
		/// instance checks the Pen button. The eraser size buttons are checked by reference to the
		/// exact EraserMode object in use.
		/// </summary>
		private void UpdateStylusMode()
		{
			for(Action i = Action.Pen; i <= Action.InsertSpace; ++i)
			{
				CommandBarCheckBox checkbox = fCommands[(int)i] as CommandBarCheckBox;
				if (checkbox != null)
				{
					StylusMode mode = checkbox.Tag as StylusMode;
					if (mode != null)
						checkbox.IsChecked = mode.GetType() == fStylusState.StylusMode.GetType();
				}
			}
			for(Action i = Action.EraserSmall; i <= Action.EraserStroke; ++i)
			{
				CommandBarCheckBox checkbox = fCommands[(int)i] as CommandBarCheckBox;
				if (checkbox != null)
					checkbox.IsChecked = checkbox.Tag == fStylusState.EraserMode;
			}

			UpdatePenButtons();
		}

		private void UpdateEdit()
		{
			// Covers Delete through ConvertToText, the eight buttons tagged with Commands in the
			// constructor.
			for(Action i = Action.Delete; i <= Action.ConvertToText; ++i)
			{
				CommandBarButton Button = fCommands[(int)i] as CommandBarButton;
				Button.IsEnabled = fCommandTarget.GetCommandStatus(Button.Tag as Command);
			}
		}

		private void UpdateFlag()
		{
			CommandBar bar = fBars[(int)Bar.Flag];
			// Every item on this bar is a CommandBarButton created by LoadFlags, so the cast in
			// the loop holds.
			foreach(CommandBarButton button in bar.Items)
				button.IsEnabled = fCommandTarget.GetCommandStatus(button.Tag as Command);
		}

		private void LoadFlags()
		{
			CommandBar bar = fBars[(int)Bar.Flag];
			bar.Items.Clear();
            
			// GetThumbnailImage requires an abort callback; ThumbnailCallback always returns
			// false, so the thumbnail is never cancelled.
			Image.GetThumbnailImageAbort abt = new Image.GetThumbnailImageAbort(ThumbnailCallback);
            
			foreach(Flag flag in fFlags)
			{
				// Each flag gets a 16 by 16 thumbnail of its icon, its type name as text, and
				// FlagCommand as the click handler.
				CommandBarButton button = new CommandBarButton(
					FlagImages.GetImage(flag.IconIndex).GetThumbnailImage(16, 16, abt, IntPtr.Zero),
					flag.TypeName,
					new EventHandler(this.FlagCommand));
				button.Tag = new ApplyFlagCommand(flag);

				bar.Items.Add(button);
			}
		}

		private void UpdateZoom()
		{
			ZoomCommand cmd = new ZoomCommand();
			// Fills the command with the target's zoom state. The three enabled flags and the
			// scale are read back from it.
			fCommandTarget.GetCommandStatus(cmd);
			fCommands[(int)Action.ZoomIn].IsEnabled = cmd.CanZoomIn;
			fCommands[(int)Action.ZoomOut].IsEnabled = cmd.CanZoomOut;
			fCommands[(int)Action.ZoomPercent].IsEnabled = cmd.CanZoom;
			// The text is left alone while the box has focus, so a user typing is not overwritten.
			// The scale is truncated to a whole percent: 1.25 gives "125%", and 0.333 gives "33%".
			if (!fZoomCombo.Focused)
				fZoomCombo.Text = ((int)(cmd.Scale * 100.0f)).ToString(CultureInfo.CurrentCulture) + "%";
		}

		private void UpdateColorAndFormat()
		{
			// Raised for the whole refresh and lowered only at the end, so every write to the font
			// boxes below is skipped by FormatChange.
			fIgnoreFontChange = true;
			FormatCommand CmdTB = new FormatCommand();
			fCommandTarget.GetCommandStatus(CmdTB);

			//Set up Color Buttons
			Color RelevantColor = Color.Transparent;
			// When the target has no single color (for example a mixed selection), Color.Empty is
			// compared instead, so no swatch is checked from that color.
			if (CmdTB.State.ColorValid)
				RelevantColor = CmdTB.State.Color;
			else
				RelevantColor = Color.Empty;
            
			Action i;
			CommandBarCheckBox Checkbox;
			for(i = Action.Color0; i <= Action.Color15; ++i)
			{
				Checkbox = fCommands[(int)i] as CommandBarCheckBox;
				if (Checkbox != null)
				{
					Color ToolboxColor = fColorCollection[(int)i - (int)Action.Color0];
					// Colors are compared by their ARGB value, so a named color and an unnamed one
					// with the same components match. Empty palette slots are disabled.
					Checkbox.IsChecked = ToolboxColor.ToArgb() == RelevantColor.ToArgb();
					Checkbox.IsEnabled = ToolboxColor != Color.Empty;
				}
			}
			CommandBarCheckBox Bold = fCommands[(int)Action.Bold] as CommandBarCheckBox;
			CommandBarCheckBox Italic = fCommands[(int)Action.Italic] as CommandBarCheckBox;
			CommandBarCheckBox Underline = fCommands[(int)Action.Underline] as CommandBarCheckBox;
			CommandBarCheckBox Numbered = fCommands[(int)Action.Numbering] as CommandBarCheckBox;
			CommandBarCheckBox Bullets = fCommands[(int)Action.Bullets] as CommandBarCheckBox;
			CommandBarComboBox FontName = fCommands[(int)Action.FontName] as CommandBarComboBox;
			CommandBarComboBox FontSize = fCommands[(int)Action.FontSize] as CommandBarComboBox;
			CommandBarCheckBox AlignLeft = fCommands[(int)Action.AlignLeft] as CommandBarCheckBox;
			CommandBarCheckBox AlignRight = fCommands[(int)Action.AlignRight] as CommandBarCheckBox;
			CommandBarCheckBox AlignCenter = fCommands[(int)Action.AlignCenter] as CommandBarCheckBox;
			// Each button is updated only if its command has the expected type. A button is shown
			// checked only when the value matches, the target reports it valid, and the button is
			// enabled, so a disabled button is never shown checked.
			if (Bold != null ||
				Italic != null ||
				Underline != null ||
				FontName != null ||
				FontSize != null ||
				AlignLeft != null ||
				AlignRight != null ||
				AlignCenter != null ||
				Numbered != null ||
				Bullets != null)
			{
				Format fmt = CmdTB.State;
				if (Bold != null)
				{
					Bold.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.Bold);
					Bold.IsChecked = (fmt.Bold && fmt.BoldValid && Bold.IsEnabled);
				}
				if (Italic != null)
				{
					Italic.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.Italic);
					Italic.IsChecked = (fmt.Italic && fmt.ItalicValid && Italic.IsEnabled);
				}
				if (Underline != null)
				{
					Underline.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.Underline);
					Underline.IsChecked = (fmt.Underline && fmt.UnderlineValid && Underline.IsEnabled);
				}
				if (FontName != null)
				{
					// A focused box keeps the user's text and enabled state. An invalid value (for
					// example a mixed selection) shows as an empty box.
					if (FontName.Focused == false)
					{
						if (fmt.FontNameValid)
							FontName.Value = fmt.FontName;
						else
							FontName.Value = "";
						FontName.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.FontName);
					}
				}
				if (FontSize != null)
				{
					if (FontSize.Focused == false)
					{
						if (fmt.FontSizeValid)
							FontSize.Value = fmt.FontSize.ToString(CultureInfo.CurrentCulture);
						else
							FontSize.Value = "";
						FontSize.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.FontSize);
					}
				}
				if (AlignLeft != null)
				{
					AlignLeft.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.Alignment);
					AlignLeft.IsChecked = (fmt.Alignment == Alignment.Left && fmt.AlignmentValid && AlignLeft.IsEnabled);
				}
				if (AlignRight != null)
				{
					AlignRight.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.Alignment);
					AlignRight.IsChecked = (fmt.Alignment == Alignment.Right && fmt.AlignmentValid && AlignRight.IsEnabled);
				}
				if (AlignCenter != null)
				{
					AlignCenter.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.Alignment);
					AlignCenter.IsChecked = (fmt.Alignment == Alignment.Center && fmt.AlignmentValid && AlignCenter.IsEnabled);
				}
				if (Bullets != null)
				{
					Bullets.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.ListFormat);
					Bullets.IsChecked = (fmt.ListFormat == ListFormat.Bullet && fmt.ListFormatValid && Bullets.IsEnabled);
				}
				if (Numbered != null)
				{
					Numbered.IsEnabled = CmdTB.IsPropertyEnabled(FormatFlags.ListFormat);
					Numbered.IsChecked = (fmt.ListFormat == ListFormat.Numbered && fmt.ListFormatValid && Numbered.IsEnabled);
				}
			}
			fIgnoreFontChange = false;
		}

		/// <summary>
		/// Called for ModeChanged on the current StylusState; refreshes tool check marks and icons
		/// first, then colors and formats.
		/// </summary>
		private void StylusStateModeChanged(object sender, System.EventArgs e)
		{
			UpdateStylusMode();
			UpdateColorAndFormat();
		}

		private void UpdatePenButtons()
		{
			// Draws straight into the shared Images.Pen and Images.Highlighter bitmaps. A line
			// across the bottom row (y = 15) shows the current pen color, and the highlighter line
			// is 3 pixels wide. The colors come from the menu Tags, not from the stylus state.
			using(Graphics g = Graphics.FromImage(Images.Pen))
			{
				PenMode pen = (fCommands[(int)Action.Pen] as CommandBarCheckBox).Tag as PenMode;
				Pen p = new Pen(pen.Attributes.Color);
				g.DrawLine(p, 0, 15, 15, 15);
			}
			using(Graphics g = Graphics.FromImage(Images.Highlighter))
			{
				HighlighterMode hl = (fCommands[(int)Action.Highlighter] as CommandBarCheckBox).Tag as HighlighterMode;
				Pen p = new Pen(hl.Attributes.Color, 3.0f);
				g.DrawLine(p, 0, 15, 15, 15);
			}

			(fCommands[(int)Action.Highlighter] as CommandBarCheckBox).RefreshImage();
			// Repaints this control and all children so that both icons show their new colors.
			this.Invalidate(true);
		}
		
		/// <summary>
		/// Returns a new 16 by 16 preview that the caller owns. Widths up to 6 draw an antialiased
		/// curve across the box; wider pens draw a straight line through the middle row.
		/// </summary>
		private Image GetPenImage(int width, Color color)
		{
			Bitmap bmp = new Bitmap(16, 16);
			using(Graphics g = Graphics.FromImage(bmp))
			{
				g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
				g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
				Pen p = new Pen(color, width);
				if (width <= 6)
					g.DrawBezier(p, new PointF(-2, 8), new PointF(10, 20), new PointF(5, -10), new PointF(17, 8));
				else
					g.DrawLine(p, 0, 8, 16, 8);
			}
			return bmp;
		}

		/// <summary>
		/// Runs each time the pen menu opens, so names, previews and the check mark reflect any
		/// edits made since. An item is checked when its Tag is the same object as the Pen button's
		/// Tag.
		/// </summary>
		private void PenMenuDropDown(object sender, System.EventArgs e)
		{
			for(Action i = Action.Pen1; i <= Action.Pen5; ++i)
			{
				CommandBarCheckBox checkbox = fCommands[(int)i] as CommandBarCheckBox;
				if (checkbox != null)
				{
					PenMode Mode = checkbox.Tag as PenMode;
					checkbox.Text = Mode.GetDisplayName();
					// The preview width comes from the MenuSize of the PenWidth entry that matches
					// the pen's height.
					checkbox.Image = GetPenImage(PenWidth.GetInfoByHeight(Mode.Size.Height).MenuSize, Mode.Attributes.Color);
					checkbox.IsChecked = checkbox.Tag == fCommands[(int)Action.Pen].Tag;
				}
			}
		}

		private void HighlighterMenuDropDown(object sender, System.EventArgs e)
		{
			for(Action i = Action.Highlighter1; i <= Action.Highlighter5; ++i)
			{
				CommandBarCheckBox checkbox = fCommands[(int)i] as CommandBarCheckBox;
				if (checkbox != null)
				{
					HighlighterMode Mode = checkbox.Tag as HighlighterMode;
					checkbox.Text = Mode.GetDisplayName();
					// Uses HighlighterWidth in place of PenWidth for the preview width.
					checkbox.Image = GetPenImage(HighlighterWidth.GetInfoByHeight(Mode.Size.Height).MenuSize, Mode.Attributes.Color);
					checkbox.IsChecked = checkbox.Tag == fCommands[(int)Action.Highlighter].Tag;
				}
			}
		}

		private void UpdateCommandBars(
			bool pen,
			bool edit,
			bool font,
			bool format,
			bool flags,
			bool zoom)
		{
			// Clears and re-adds instead of inserting or removing a single bar, so the visible
			// bars always appear in the constructor's order, whichever one was toggled.
			fManager.CommandBars.Clear();
			if (pen)
				fManager.CommandBars.Add(fBars[(int)Bar.Pen]);
			if (edit)
				fManager.CommandBars.Add(fBars[(int)Bar.Edit]);
			if (flags)
				fManager.CommandBars.Add(fBars[(int)Bar.Flag]);
			if (zoom)
				fManager.CommandBars.Add(fBars[(int)Bar.Zoom]);
			if (font)
				fManager.CommandBars.Add(fBars[(int)Bar.Font]);
			if (format)
				fManager.CommandBars.Add(fBars[(int)Bar.Format]);
		}

		/// <summary>
		/// Repaints the swatch for a palette slot in place. Slot index maps to the Color0 command
		/// plus that index; for example slot 12 is action 27, the first custom swatch. Only a 12 by
		/// 12 square at (2, 2) is filled, so the icon's border stays.
		/// </summary>
		private void ColorCollection_ColorChanged(object sender, ColorChangedEventArgs e)
		{
			int ActionIndex = (int)Action.Color0 + e.Index;
            
			Image image = fCommands[ActionIndex].Image;
			using(Graphics g = Graphics.FromImage(image))
			{
				g.FillRectangle(new SolidBrush(fColorCollection[e.Index]), 2, 2, 12, 12);
			}
			fCommands[ActionIndex].RefreshImage();
		}
		
		/// <summary>
		/// Abort callback for GetThumbnailImage in LoadFlags; returning false lets every thumbnail
		/// finish.
		/// </summary>
		private bool ThumbnailCallback() {return false;}
		#endregion
		
		#region Member Variables

		/// <summary>
		/// True while Application_Idle is subscribed. It is set in the constructor and cleared by
		/// whichever of Dispose or Application_Idle unhooks first.
		/// </summary>
		private Boolean fIdleRegistered = false;
		#endregion
	}
}
