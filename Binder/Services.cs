using System;
using System.Collections;
using Garviria.PlugIn;
using Garviria.SpPalm;

namespace Garviria.Binder
{
    /// <summary>
    /// The BinderCommandLine service: a later start hands its command line to the running binder.
    /// </summary>
    internal sealed class BinderCommandLine : MarshalByRefObject, IBinderCommandLine
    {
        BinderApplication fApplication;

        public BinderCommandLine(BinderApplication application)
        {
            fApplication = application;
        }

        public void PassCommandLine(string database, bool faceless, string[] commandLine)
        {
            fApplication.PassCommandLine(database, faceless);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }

    /// <summary>
    /// The service PalmIpc names, which the Palm conduit connects to during a HotSync.
    /// </summary>
    internal sealed class GoBinder : MarshalByRefObject, IGoBinder
    {
        BinderApplication fApplication;

        public GoBinder(BinderApplication application)
        {
            fApplication = application;
        }

        /// <summary>
        /// No sync provider for the handheld's databases is installed: the HotSync log says so.
        /// </summary>
        public void Synchronize(IHandheld handheld, IDictionary settings)
        {
            handheld.LogEvent(PalmLogEventType.Text, true, String.Format("{0}: {1}: no handheld sync provider is installed.", BinderApplication.ShortName, fApplication.CurrentDatabasePath));
        }

        public void Disconnect()
        {
            fApplication.Disconnected();
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }
    }
}
