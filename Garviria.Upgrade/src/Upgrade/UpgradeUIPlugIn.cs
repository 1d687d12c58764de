/*
 * Offers to import an existing older database once, at startup. Initialize reads the
 * Upgrade/RunWizard user setting, defaulting to true; if it is set and a database path is found,
 * RunWizard is hooked to the event raised once a database is open and the UI idle, otherwise the
 * setting is turned off. RunWizard rechecks and clears the setting before asking, and on Yes runs
 * a ShowImportCommand.
 */
using System;
using System.Windows.Forms;
using Garviria.Binder.UI;

namespace Upgrade
{
	[Garviria.PlugIn.PlugIn("GoBinder 2005 / PlanPlus for Windows 4.0 Database Upgrade UI", Garviria.PlugIn.PlugInType.UI, Author="Contoso Software", Order=1)]
	public class UpgradeUIPlugin : Garviria.Binder.UI.IUIPlugIn
	{
		#region Constants

		private static WxLibrary sm_Library = new WxLibrary();

		#endregion // Constants

		#region Member Variables

		private IBinderApplication fBinderApplication;


		#endregion Member Variables

		public virtual void Initialize(IBinderApplication binderApplication)
		{
			fBinderApplication = binderApplication;

			bool bRunWizard = Garviria.PlugIn.UserSettings.ReadBool(
				"Upgrade", "RunWizard", true);

			if (bRunWizard)
			{
				string dbPath = SpPlanPlusImport.GetExistingDatabasePath( fBinderApplication );

				// An empty path means no older database exists, so later startups skip the lookup.
				if (dbPath.Length > 0)
				{
					fBinderApplication.DatabaseOpenedAndUIIdle +=new EventHandler(RunWizard);
				}
				else
				{
					Garviria.PlugIn.UserSettings.Write("Upgrade", "RunWizard", false);
				}
			}
		}

		#region Run Wizard

		private void RunWizard(object sender, EventArgs e)
		{
			if (Garviria.PlugIn.UserSettings.ReadBool("Upgrade", "RunWizard", true))
			{
				// Cleared before the dialog, so answering No still stops the prompt returning.
				Garviria.PlugIn.UserSettings.Write("Upgrade", "RunWizard", false);

				// The cast on Yes requires the application object to implement ICommandTarget.
				if (DialogResult.Yes ==
					MessageBox.Show(
						fBinderApplication.TopWindow,
						 "We have detected an existing database on this computer. You can import data from it " +
						 "now, or you can import later by choosing \"Import and Export...\" from the File menu.\r\n" +
						 "Do you want to import your existing database now?",
						 "Import Existing Database?",
						 MessageBoxButtons.YesNo,
						 MessageBoxIcon.Question))
				{
					((Garviria.Ink.ICommandTarget)fBinderApplication).ExecuteCommand
						(new ShowImportCommand(SpPlanPlusImport.GetImportDisplayName()));
				}
			}
		}

		#endregion // Run Wizard

	} // class UpgradeUIPlugin
}
