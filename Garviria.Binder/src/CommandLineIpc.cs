/*
 * Supplies one shared set of remoting settings for launching and reaching a host process. The host
 * path is built from where the running assembly lives, the host is started with a "/noui"
 * argument, and clients reach it as a single server-side object through the IBinderCommandLine
 * contract, registered under the name given by Name.
 */
using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;
using System.Runtime.Remoting;
using Garviria.PlugIn;

namespace Garviria.Binder
{
    public sealed class CommandLineIpc : IIpcServiceInfo
    {
        #region Constructor...
        /// <summary>
        /// Private, so the static instance behind Value is the only one.
        /// </summary>
        CommandLineIpc()
        {
        }
        #endregion
        #region Properties...
        static CommandLineIpc sInstance = new CommandLineIpc();
        public static CommandLineIpc Value
        {
            get { return sInstance; }
        }
        #endregion
        #region Implementation of IIpcServiceInfo
        public ProcessStartInfo HostProcessStartInfo
        {
            get
            {
                string folder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().CodeBase);
                // The longest prefix is stripped first, because removing "file:" earlier would
                // leave slashes in front of the path.
                folder = folder.Replace(@"file:///", "");
                folder = folder.Replace(@"file:\", "");
                folder = folder.Replace(@"file:", "");
                folder = Path.Combine(folder, "Binder.exe");
                ProcessStartInfo psi = new ProcessStartInfo(folder, "/noui");
                return psi;
            }
        }
        public int StartupTimeoutSeconds
        {
            get { return 0 ; }
        }
        public string Name
        {
            get { return "BinderCommandLine"; }
        }
        public WellKnownObjectMode ObjectMode
        {
            get { return WellKnownObjectMode.Singleton; }
        }
        public Type Interface
        {
            get { return typeof(IBinderCommandLine); }
        }
        #endregion
    }
}
