using System;
using System.IO;
using System.Windows.Forms;
using Garviria.PlugIn;

namespace Garviria.Binder
{
    /// <summary>
    /// Binder.exe [database] [/noui] [...]: hands its command line to the binder already running,
    /// or becomes the binder, serving the IPC services the parts ask for.
    /// </summary>
    public sealed class Program
    {
        Program()
        {
        }

        [STAThread]
        static int Main(string[] args)
        {
            string database = null;
            bool faceless = false;
            foreach (string arg in args)
            {
                // A switch is "/word" or "-word"; "/tmp/a.gbd" is a path.
                if ((arg.StartsWith("/") || arg.StartsWith("-")) && arg.IndexOfAny(new char[] { '/', '\\', '.' }, 1) < 0)
                {
                    if (String.Compare(arg.Substring(1), "noui", true) == 0)
                        faceless = true;
                }
                else if (database == null)
                {
                    // The running binder may have another working folder.
                    database = Path.GetFullPath(arg);
                }
            }

            if (IpcServiceManager.IsServiceRunning(CommandLineIpc.Value))
            {
                ClientSideServiceConnection connection = IpcServiceManager.ConnectToRemoteService(CommandLineIpc.Value, null);
                ((IBinderCommandLine)connection.ServiceInterface).PassCommandLine(database, faceless, args);
                connection.Dispose();
                return 0;
            }

            BinderApplication application = new BinderApplication(faceless);
            try
            {
                application.Start(database);
            }
            catch (ApplicationException e)
            {
                // The Spitfire file's own errors: not found, wrong format, version, already open.
                MessageBox.Show(e.Message, BinderApplication.ShortName, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return 1;
            }
            IpcServiceManager.RegisterService(CommandLineIpc.Value, new BinderCommandLine(application));
            IpcServiceManager.RegisterService(PalmIpc.Value, new GoBinder(application));
            application.Run();
            return 0;
        }
    }
}
