/*
 * Controls the Hotsync process and removes conduits named on the command line, handling arguments
 * in order. Main exits unless Desktop reports at least one user. It then maps each argument to
 * Start, Stop or a conduit uninstall.
 */
using System;
using System.Windows.Forms;

using Garviria.Palm;

namespace HotsyncController
{
	/// <summary>
	/// Starts or stops Hotsync and uninstalls conduits given on the command line
	/// </summary>
	class Controller
	{
        static bool IsInstalled
        {
            get
            {
                // An exception while reading the user list counts as not installed, as does an
                // empty list.
                try {
                    Garviria.Palm.User[] users = Garviria.Palm.Desktop.Users;
                    if( users.Length == 0 ) return false;
                    return true;
                } catch(Exception) {}
                return false;
            }
        }

        static void Stop()
		{
            // Polls every 100 ms while a sync runs, so Hotsync.Stop is called only after
            // synchronization ends.
            while(Hotsync.Synchronizing()) 
                System.Threading.Thread.Sleep(100);
            Hotsync.Stop();
		}

        static void Start()
        {
            Hotsync.Start();
        }

        static bool IsConduitInstalled( string creatorId )
        {
            // True if the creator ID is registered either as a per-user conduit or as a system
            // conduit.
            if( !Conduits.IsConduitInstalled(creatorId) && !Conduits.IsSystemConduitInstalled(creatorId) )
                return false;
            return true;
        }

        static void Uninstall( string creatorId )
        {
            Installer installer = new Installer();
            int count = 0;
            foreach(Garviria.Palm.User user in Desktop.Users) 
            {
                installer.UninstallUser(user.Id, creatorId, new string[0], null);
                count++;
            }
            installer.UninstallSystem(creatorId, null);
            // Removals are queued for every user and for the system, then applied together by
            // Commit.
            installer.Commit();

            MessageBox.Show(null, 
                string.Format(Strings.Load("PalmDesktopConduitsDisabledNotification"), "this application"),
                Strings.Load("PalmDesktopConduitsDisabledCaption"), 
                MessageBoxButtons.OK,
                MessageBoxIcon.Warning);
        }

		[STAThread]
		static void Main( string[] args )
		{
            if( !IsInstalled )
                return; // nothing to do

            bool didAction=false;
			foreach( string arg in args)
			{
				// Case-insensitive substring test, so "restart" also starts Hotsync; "start" is
				// checked before "stop".
				if( arg.ToLower().IndexOf("start") >= 0 )
				{
					Start();
                    didAction = true;
				}
				else if( arg.ToLower().IndexOf("stop") >= 0 )
				{
					Stop();
                    didAction = true;
				}
                else
                {
                    if( IsConduitInstalled(arg) )
                        Uninstall(arg);
					// Set even when the conduit is absent, so the usage message appears only when
					// there are no arguments.
					didAction=true;
				}
			}

            if( !didAction )
                MessageBox.Show("HotsyncController.exe usage: HotsyncController [start] [stop] [UNINSTALL_CREATOR_ID]");
		}
	}
}
