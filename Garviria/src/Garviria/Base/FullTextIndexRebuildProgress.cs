/*
 * A form holding one progress bar that another thread can update and close.
 * ReportItemOperationProgress and InvokeClose check InvokeRequired; off the UI thread they re-call
 * themselves through Invoke, so the bar and the form are only touched on the thread that created
 * them. UpdateProgress instead sets the bar directly.
 */
using System.ComponentModel;
using System.Windows.Forms;

namespace Garviria.Base
{
	/// <summary>
	/// Summary description for FullTextIndexRebuildProgress.
	/// </summary>
	public partial class FullTextIndexRebuildProgress : System.Windows.Forms.Form
    {
        #region private

        // delegates to let us work with GUI methods
        public delegate void ReportItemOperationProgressDelegate(double percentComplete);
        /// <summary>
        /// These delegate types let ReportItemOperationProgress and InvokeClose hand themselves to
        /// Control.Invoke.
        /// </summary>
        public delegate void InvokeCloseDelegate();

        // controls
        private System.Windows.Forms.ProgressBar fProgressBar;

        // other
        private System.ComponentModel.Container components = null;

        #endregion

        #region ctor/dtor

        public FullTextIndexRebuildProgress()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing ) 
            {
				// components stays null unless designer code assigns it, hence the check.
				if( components != null )
					components.Dispose();
			}

			base.Dispose( disposing );
		}

        #endregion

        #region public

        public void UpdateProgress(int newPercentComplete)
        {
            // Sets the bar with no InvokeRequired check, unlike ReportItemOperationProgress below.
            fProgressBar.Value = newPercentComplete;
        }

        public void ReportItemOperationProgress(double percentComplete)
        {
            if (this.InvokeRequired)
            {
                object[] args = new object[1];

                args[0] = percentComplete;
                // Invoke blocks until the UI thread re-runs this method with the same value, where
                // InvokeRequired is then false.
                this.Invoke(new ReportItemOperationProgressDelegate(this.ReportItemOperationProgress), args);
            }
            else
            {
                // The cast truncates, so 42.9 shows as 42; a value outside the bar's Minimum to
                // Maximum makes ProgressBar throw ArgumentOutOfRangeException.
                this.fProgressBar.Value = (int)percentComplete;
            }
        }

        public void InvokeClose()
        {
            if (this.InvokeRequired)
            {
                // Runs the close on the UI thread and waits for it to finish.
                this.Invoke(new InvokeCloseDelegate(this.InvokeClose));
            }
            else
            {
                this.Close();
            }
        }

        #endregion
    }
}
