/*
 * Runs a caller-supplied operation on a thread-pool thread while showing a modal progress bar.
 * RunOperation hooks the form's Load event and calls ShowDialog. On load the operation is queued,
 * and when it ends the worker closes the form through the UI thread, which lets ShowDialog return.
 * Complete marshals progress updates from the worker to the UI thread.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;

namespace Garviria.Ink.Dialogs
{
	internal class Progress : System.Windows.Forms.Form
	{
		private System.Windows.Forms.ProgressBar fProgressBar;
		private System.ComponentModel.Container components = null;

		private OperationDelegate fCallback;
		private object[] fArgs;

		public Progress()
		{
			InitializeComponent();
		}

		public void RunOperation(IWin32Window owner, OperationDelegate callback, object[] args)
		{
			fCallback = callback;
			fArgs = args;

			Load += new EventHandler(StartOperation);

			// Blocks until OperationThread closes the form; removing the handler afterwards keeps
			// a later RunOperation call from queuing the operation twice.
			ShowDialog(owner);
			Load -= new EventHandler(StartOperation);
		}

		private void StartOperation(object sender, EventArgs e)
		{
			ThreadPool.QueueUserWorkItem(new WaitCallback(OperationThread));
		}

		private void OperationThread(object o)
		{
			fCallback(fArgs);
			// Close is marshalled to the UI thread that owns the form.
			BeginInvoke(new MethodInvoker(Close));
		}

		public int Complete
		{
			get{return fProgressBar.Value;}
			set
			{
				// From the worker, Invoke runs Callback on the UI thread, which sets Complete
				// again through the direct branch.
				if(fProgressBar.InvokeRequired)
					fProgressBar.Invoke(new ProgressCallback(Callback), new object[]{value});
				else
					fProgressBar.Value = value;
			}
		}

		public delegate void OperationDelegate(object[] args);

		/// <summary>
		/// Returns a <see cref="Scribble.ProgressCallback"/> methods that updates the progress bar.
		/// </summary>
		/// <returns></returns>
		public ProgressCallback GetProgressCallback()
		{
			return new ProgressCallback(Callback);
		}

		private bool Callback(int percent)
		{
			Complete = percent;
			// Returning false never asks the caller to cancel.
			return false;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.fProgressBar = new System.Windows.Forms.ProgressBar();
			this.SuspendLayout();
			// 
			// fProgressBar
			// 
			this.fProgressBar.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right);
			this.fProgressBar.Location = new System.Drawing.Point(8, 8);
			this.fProgressBar.Name = "fProgressBar";
			this.fProgressBar.Size = new System.Drawing.Size(256, 23);
			this.fProgressBar.TabIndex = 0;
			// 
			// Progress
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(274, 40);
			this.ControlBox = false;
			this.Controls.Add(this.fProgressBar);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.Name = "Progress";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Progress";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
