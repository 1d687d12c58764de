using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Ink;
using Garviria.Ink.Dialogs;
using Garviria.Ink.Scribble;
using Garviria.PlugIn;

namespace Garviria.Binder
{
    /// <summary>
    /// The binder's window: the multi-page ink editor on the database's note, with its toolbar and
    /// a menu bar whose commands go through the application.
    /// </summary>
    public class MainWindow : Form
    {
        #region Constructor...
        public MainWindow(BinderApplication application)
        {
            fEditor = new ScribbleContainer();
            fEditor.Dock = DockStyle.Fill;
            fToolbar = new ScribbleToolbar();
            fToolbar.Dock = DockStyle.Top;
            // The toolbar's commands go through the application to the editor.
            fToolbar.CommandTarget = application;
            fToolbar.StylusState = fEditor.StylusState;
            Controls.Add(fEditor);
            Controls.Add(fToolbar);
            fApplication = application;
            MenuStrip menu = new MenuStrip();
            ToolStripMenuItem file = Menu(menu, "&File");
            Item(file, "&Import and Export...", new ShowImportCommand(global::Upgrade.SpPlanPlusImport.GetImportDisplayName()));
            file.DropDownItems.Add(new ToolStripSeparator());
            file.DropDownItems.Add("E&xit", null, new EventHandler(Exit_Click));
            ToolStripMenuItem edit = Menu(menu, "&Edit");
            Item(edit, "&Rotate Ink", new RotateInkCommand());
            Item(edit, "Bring to &Front", new BringToFrontCommand());
            Item(edit, "Send to &Back", new SendToBackCommand());
            edit.DropDownItems.Add(new ToolStripSeparator());
            edit.DropDownItems.Add("&Define Flags...", null, new EventHandler(DefineFlags_Click));
            ToolStripMenuItem view = Menu(menu, "&View");
            Item(view, "Fit to &Page", new FitToPageCommand());
            Item(view, "Fit to &Width", new FitToWidthCommand());
            Item(view, "Fit to &Height", new FitToHeightCommand());
            ToolStripMenuItem format = Menu(menu, "F&ormat");
            ToolStripMenuItem stationery = Menu(format, "&Stationery", new ChangeStationeryCommand(null));
            foreach (StationeryStockType type in Enum.GetValues(typeof(StationeryStockType)))
                stationery.DropDownItems.Add(Stationery.CreateStockStationery(type).DisplayName, null, new EventHandler(Stationery_Click)).Tag = type;
            fSnapToGrid = Item(format, "Snap to &Grid", new SnapToGridCommand());
            Controls.Add(menu);
            MainMenuStrip = menu;
            ClientSize = new Size(800, 600);
            Text = BinderApplication.ShortName;
        }
        #endregion
        #region Fields...
        /// <summary>
        /// The database's note is the item with this global id.
        /// </summary>
        public static readonly Guid NoteGlobalId = new Guid("3b0f4c62-9d1e-4a57-b8c3-5e2a7f06d914");
        public static readonly DottedType NoteType = new DottedType("Item.Note");
        /// <summary>
        /// A new note's page is a letter page wide (8.5 inches in 2540ths).
        /// </summary>
        const int PageWidth = 21590;
        ScribbleContainer fEditor;
        ScribbleToolbar fToolbar;
        BinderApplication fApplication;
        ToolStripMenuItem fSnapToGrid;
        #endregion
        #region Properties...
        public ScribbleContainer Editor
        {
            get { return fEditor; }
        }
        #endregion
        #region Note...
        /// <summary>
        /// Shows the note stored in the database, or an empty one.
        /// </summary>
        public void LoadNote(Database database, string path)
        {
            Text = String.Format("{0} - {1}", BinderApplication.ShortName, Path.GetFileName(path));
            Item note = database.GetItem(database.GetItemId(NoteGlobalId));
            Document document = new Document();
            if (note != null && note.HasNotes)
            {
                Stream stream = note.Notes.Open(BlobAccess.Read, FileShare.Read);
                try
                {
                    document.Load(stream);
                }
                finally
                {
                    stream.Close();
                }
            }
            else
            {
                // The editor's blank stock stationery, so typed text wraps at the page's width.
                Stationery stationery = Stationery.CreateStockStationery(StationeryStockType.Blank);
                stationery.MinWidth = PageWidth;
                document.Pages.Add(new Page(document, stationery));
            }
            fEditor.Document = document;
        }

        /// <summary>
        /// Stores the note shown into the database.
        /// </summary>
        public void SaveNote(Database database)
        {
            ItemId itemId = database.GetItemId(NoteGlobalId);
            Item note = database.GetItem(itemId);
            if (note == null)
            {
                note = new Item(NoteType);
                note.ItemId = itemId;
            }
            TempBlob blob = new TempBlob();
            Stream stream = blob.Open(BlobAccess.Write, FileShare.None);
            try
            {
                fEditor.Document.Save(stream, false);
            }
            finally
            {
                stream.Close();
            }
            note.Notes = blob;
            note.HasNotes = true;
            database.SaveItem(note);
        }
        #endregion
        #region Menu...
        /// <summary>
        /// A menu whose items are enabled, when it opens, as the application's GetCommandStatus
        /// says for the commands they carry.
        /// </summary>
        ToolStripMenuItem Menu(ToolStrip parent, string text)
        {
            return Menu(parent, text, null);
        }

        ToolStripMenuItem Menu(ToolStrip parent, string text, Command command)
        {
            ToolStripMenuItem menu = new ToolStripMenuItem(text);
            menu.Tag = command;
            menu.DropDownOpening += new EventHandler(Menu_DropDownOpening);
            parent.Items.Add(menu);
            return menu;
        }

        ToolStripMenuItem Menu(ToolStripMenuItem parent, string text, Command command)
        {
            return Menu(parent.DropDown, text, command);
        }

        ToolStripMenuItem Item(ToolStripMenuItem menu, string text, Command command)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(text, null, new EventHandler(Command_Click));
            item.Tag = command;
            menu.DropDownItems.Add(item);
            return item;
        }

        void Menu_DropDownOpening(object sender, EventArgs e)
        {
            foreach (ToolStripItem item in ((ToolStripMenuItem)sender).DropDownItems)
                if (item.Tag is Command)
                    item.Enabled = fApplication.GetCommandStatus((Command)item.Tag);
            fSnapToGrid.Checked = ((SnapToGridCommand)fSnapToGrid.Tag).State;
        }

        void Command_Click(object sender, EventArgs e)
        {
            Command command = (Command)((ToolStripItem)sender).Tag;
            if (command is SnapToGridCommand)
                ((SnapToGridCommand)command).State = !fSnapToGrid.Checked;
            fApplication.ExecuteCommand(command);
        }

        /// <summary>
        /// The stock stationery chosen, at the size of the page's stationery.
        /// </summary>
        void Stationery_Click(object sender, EventArgs e)
        {
            ChangeStationeryCommand change = new ChangeStationeryCommand(null);
            if (!fApplication.GetCommandStatus(change))
                return;
            Stationery stationery = Stationery.CreateStockStationery((StationeryStockType)((ToolStripItem)sender).Tag);
            stationery.MinSize = change.Stationery.MinSize;
            change.Stationery = stationery;
            fApplication.ExecuteCommand(change);
        }

        /// <summary>
        /// Defines the flags of the editor's toolbar.
        /// </summary>
        void DefineFlags_Click(object sender, EventArgs e)
        {
            using (DefineFlags dialog = new DefineFlags())
            {
                dialog.Flags = fToolbar.Flags;
                dialog.Colors = fToolbar.ColorCollection;
                if (dialog.ShowDialog(this) == DialogResult.OK)
                    fToolbar.RefreshFlagsToolbar();
            }
        }

        void Exit_Click(object sender, EventArgs e)
        {
            Close();
        }
        #endregion
    }
}
