using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Garviria.Base;
using Garviria.Binder.UI;
using Garviria.Data;
using Garviria.Ink;
using Garviria.PlugIn;
using Garviria.Sync;

namespace Garviria.Binder
{
    /// <summary>
    /// The running binder: its Spitfire database, its plug-ins and, unless faceless, its window.
    /// Work handed in from other processes is carried out on the thread that started it.
    /// </summary>
    public class BinderApplication : IBinderApplication, ICommandTarget
    {
        #region Constructor...
        public BinderApplication(bool faceless)
        {
            fFaceless = faceless;
        }
        #endregion
        #region Fields...
        public const string ShortName = "GoBinder";
        bool fFaceless;
        Control fInvoker;
        SpitfireFile fFile;
        Database fDatabase;
        string fDatabasePath;
        MainWindow fWindow;
        bool fUIPlugInsInitialized;
        bool fIdlePending;
        #endregion
        #region Properties...
        /// <summary>
        /// Where the database lives when the command line names none.
        /// </summary>
        public static string DefaultDatabasePath
        {
            get
            {
                string folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
                return Path.Combine(Path.Combine(Path.Combine(folder, "Garviria"), ShortName), ShortName + ".gbd");
            }
        }
        public Database Database
        {
            get { return fDatabase; }
        }
        public MainWindow MainWindow
        {
            get { return fWindow; }
        }
        #endregion
        #region Start and end...
        /// <summary>
        /// Loads the plug-ins, opens the database (the default one when null) and, unless
        /// faceless, shows the window.
        /// </summary>
        public void Start(string database)
        {
            // Calls from other processes are carried out through this control's handle.
            fInvoker = new Control();
            IntPtr handle = fInvoker.Handle;
            // Data plug-ins register their item types before any item is loaded.
            PlugInManager.GetPlugInManager();
            OpenDatabase(database == null ? DefaultDatabasePath : database);
            if (!fFaceless)
                ShowWindow();
        }

        /// <summary>
        /// Runs until the window closes (or, faceless, until the Palm conduit disconnects).
        /// </summary>
        public void Run()
        {
            Application.Run();
        }

        void Exit()
        {
            CloseDatabase();
            Application.ExitThread();
        }
        #endregion
        #region Database...
        /// <summary>
        /// Opens the Spitfire file, creating it when it is missing, and shows its note; the
        /// database open before is saved and closed.
        /// </summary>
        public void OpenDatabase(string path)
        {
            path = Path.GetFullPath(path);
            if (fFile != null && path == fDatabasePath)
                return;
            SpitfireFile file = new SpitfireFile();
            if (File.Exists(path))
            {
                file.Open(path);
            }
            else
            {
                Directory.CreateDirectory(Path.GetDirectoryName(path));
                file.Create(path);
            }
            CloseDatabase();
            fFile = file;
            fDatabasePath = path;
            fDatabase = file.OpenDatabase("User", null);
            if (fWindow != null)
            {
                fWindow.LoadNote(fDatabase, fDatabasePath);
                RaiseWhenIdle();
            }
        }

        /// <summary>
        /// Writes the database to its file, as closing it would.
        /// </summary>
        public void Flush()
        {
            fFile.Flush();
        }

        void CloseDatabase()
        {
            if (fFile == null)
                return;
            if (fWindow != null)
                fWindow.SaveNote(fDatabase);
            fFile.Close();
            fFile = null;
            fDatabase = null;
            fDatabasePath = null;
        }
        #endregion
        #region Window...
        /// <summary>
        /// Shows the window with the database's note; the UI plug-ins are initialised with the
        /// first window.
        /// </summary>
        public void ShowWindow()
        {
            if (fWindow == null)
            {
                fFaceless = false;
                fWindow = new MainWindow(this);
                fWindow.FormClosed += new FormClosedEventHandler(Window_FormClosed);
                fWindow.LoadNote(fDatabase, fDatabasePath);
                fWindow.Show();
                if (!fUIPlugInsInitialized)
                {
                    fUIPlugInsInitialized = true;
                    foreach (PlugInInfo info in PlugInManager.GetPlugInManager().UIPlugIns)
                        ((IUIPlugIn)info.CreateInstance()).Initialize(this);
                }
                RaiseWhenIdle();
            }
            fWindow.Activate();
        }

        void Window_FormClosed(object sender, FormClosedEventArgs e)
        {
            Exit();
            fWindow = null;
        }

        void RaiseWhenIdle()
        {
            if (fIdlePending)
                return;
            fIdlePending = true;
            Application.Idle += new EventHandler(Application_Idle);
        }

        void Application_Idle(object sender, EventArgs e)
        {
            Application.Idle -= new EventHandler(Application_Idle);
            fIdlePending = false;
            if (fDatabase != null && fWindow != null && DatabaseOpenedAndUIIdle != null)
                DatabaseOpenedAndUIIdle(this, EventArgs.Empty);
        }
        #endregion
        #region Calls from other processes...
        /// <summary>
        /// A later start's command line: open the database it names, and show the window unless
        /// it was faceless.
        /// </summary>
        public void PassCommandLine(string database, bool faceless)
        {
            if (fInvoker.InvokeRequired)
            {
                fInvoker.Invoke(new PassCommandLineHandler(PassCommandLine), new object[] { database, faceless });
                return;
            }
            if (database != null)
            {
                // The error stays here, with the database open before: Spitfire's exceptions don't cross the channel.
                try
                {
                    OpenDatabase(database);
                }
                catch (ApplicationException e)
                {
                    MessageBox.Show(fWindow, e.Message, ShortName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            if (!faceless)
                ShowWindow();
        }
        delegate void PassCommandLineHandler(string database, bool faceless);

        /// <summary>
        /// The Palm conduit is done: a faceless binder that only served it ends.
        /// </summary>
        public void Disconnected()
        {
            if (fInvoker.InvokeRequired)
            {
                fInvoker.BeginInvoke(new MethodInvoker(Disconnected));
                return;
            }
            if (fWindow == null)
                Exit();
        }
        #endregion
        #region Implementation of IBinderApplication
        public IWin32Window TopWindow
        {
            get { return fWindow; }
        }
        public string ApplicationShortName
        {
            get { return ShortName; }
        }
        public string CurrentDatabasePath
        {
            get { return fDatabasePath; }
        }
        public event EventHandler DatabaseOpenedAndUIIdle;
        #endregion
        #region Implementation of ICommandTarget
        public bool GetCommandStatus(Command command)
        {
            if (command is ShowImportCommand)
                return fDatabase != null && FindImport(((ShowImportCommand)command).ImportDisplayName) != null;
            return fWindow != null && fWindow.Editor.GetCommandStatus(command);
        }
        public void ExecuteCommand(Command command)
        {
            if (command is ShowImportCommand)
                ShowImport(((ShowImportCommand)command).ImportDisplayName);
            else if (fWindow != null)
                fWindow.Editor.ExecuteCommand(command);
        }
        #endregion
        #region Import...
        /// <summary>
        /// The sync provider whose static GetImportDisplayName gives the name.
        /// </summary>
        static Type FindImport(string importDisplayName)
        {
            foreach (PlugInInfo info in PlugInManager.GetPlugInManager().SyncProviderPlugIns)
            {
                MethodInfo displayName = info.PlugInClass.GetMethod("GetImportDisplayName", BindingFlags.Public | BindingFlags.Static, null, Type.EmptyTypes, null);
                if (displayName != null && (string)displayName.Invoke(null, null) == importDisplayName)
                    return info.PlugInClass;
            }
            return null;
        }

        /// <summary>
        /// Shows the provider's configuration control in a dialog and, on OK, imports the jobs
        /// it configured into the open database.
        /// </summary>
        void ShowImport(string importDisplayName)
        {
            Type provider = FindImport(importDisplayName);
            if (provider == null || fDatabase == null)
                return;
            Control control = (Control)provider.GetMethod("GetImportConfigurationControl", BindingFlags.Public | BindingFlags.Static).Invoke(null, null);
            BinderSyncGroupConfiguration configuration = new BinderSyncGroupConfiguration();
            ((ISyncConfigurationControl)control).Initialize(configuration, fDatabase, this);
            using (ImportDialog dialog = new ImportDialog(importDisplayName, control))
            {
                if (dialog.ShowDialog(fWindow) != DialogResult.OK)
                    return;
            }
            ((ISyncConfigurationControl)control).Commit();
            Cursor cursor = Cursor.Current;
            Cursor.Current = Cursors.WaitCursor;
            try
            {
                foreach (BinderSyncJobConfiguration job in configuration.Jobs)
                    new ImportSession(fDatabase, job).Run();
                fFile.Flush();
            }
            catch (Exception e) when (e is IOException || e is FormatException)
            {
                // The older database named is missing or of another kind.
                MessageBox.Show(fWindow, e.Message, ShortName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                Cursor.Current = cursor;
            }
        }
        #endregion
    }
}
