namespace Garviria.Base
{
	public partial class ReindexProgress
	{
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
			this.fProgressBar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
				| System.Windows.Forms.AnchorStyles.Right)));
			this.fProgressBar.Location = new System.Drawing.Point(12, 16);
			this.fProgressBar.Name = "fProgressBar";
			this.fProgressBar.Size = new System.Drawing.Size(312, 23);
			this.fProgressBar.TabIndex = 0;
			//
			// ReindexProgress
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(336, 56);
			this.ControlBox = false;
			this.Controls.Add(this.fProgressBar);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ReindexProgress";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Rebuilding Indexes";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
