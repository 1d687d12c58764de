using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Garviria.Data;
using Garviria.Ink.Scribble;
using Garviria.PlugIn;

namespace Garviria.Binder
{
    /// <summary>
    /// The binder's window: the multi-page ink editor on the database's note, with its toolbar.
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
        ScribbleContainer fEditor;
        ScribbleToolbar fToolbar;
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
    }
}
