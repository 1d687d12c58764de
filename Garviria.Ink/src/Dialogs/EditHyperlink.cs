/*
 * Modal dialog for editing a hyperlink's display text and URL. Callers set DisplayText, Url and
 * ShowRemove before showing it and read them back afterwards. Remove closes with Abort, OK with OK
 * and Cancel with Cancel. Browse builds a file URL from a chosen file. Before closing with OK, an
 * empty field is filled from the other one.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Garviria.Ink.Dialogs
{
	public class EditHyperlink : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox fText;
		private System.Windows.Forms.Button fRemove;
		private System.Windows.Forms.Button fOk;
		private System.Windows.Forms.Button fCancel;
		private System.Windows.Forms.Button fBrowse;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox fUrl;
		private InputScopeProvider fInputScopeProvider;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public EditHyperlink()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Text, positions and sizes come from the form's resources, and the URL box gets the URL
		/// input scope.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditHyperlink));
			this.fText = new System.Windows.Forms.TextBox();
			this.fUrl = new System.Windows.Forms.TextBox();
			this.fRemove = new System.Windows.Forms.Button();
			this.fOk = new System.Windows.Forms.Button();
			this.fCancel = new System.Windows.Forms.Button();
			this.fBrowse = new System.Windows.Forms.Button();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.fInputScopeProvider = new Garviria.Ink.InputScopeProvider(this.components);
			this.SuspendLayout();
			// 
			// fText
			// 
			resources.ApplyResources(this.fText, "fText");
			this.fText.Name = "fText";
			// 
			// fUrl
			// 
			this.fInputScopeProvider.SetInputScope(this.fUrl, InputScope.Url);
			resources.ApplyResources(this.fUrl, "fUrl");
			this.fUrl.Name = "fUrl";
			// 
			// fRemove
			// 
			this.fRemove.DialogResult = DialogResult.Abort;
			resources.ApplyResources(this.fRemove, "fRemove");
			this.fRemove.Name = "fRemove";
			// 
			// fOk
			// 
			this.fOk.DialogResult = DialogResult.OK;
			resources.ApplyResources(this.fOk, "fOk");
			this.fOk.Name = "fOk";
			this.fOk.Click += new System.EventHandler(this.Ok_Click);
			// 
			// fCancel
			// 
			this.fCancel.DialogResult = DialogResult.Cancel;
			resources.ApplyResources(this.fCancel, "fCancel");
			this.fCancel.Name = "fCancel";
			// 
			// fBrowse
			// 
			resources.ApplyResources(this.fBrowse, "fBrowse");
			this.fBrowse.Name = "fBrowse";
			this.fBrowse.Click += new System.EventHandler(this.Browse_Click);
			// 
			// label1
			// 
			this.label1.FlatStyle = FlatStyle.System;
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// label2
			// 
			this.label2.FlatStyle = FlatStyle.System;
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// EditHyperlink
			// 
			this.AcceptButton = this.fOk;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.fCancel;
			this.ControlBox = false;
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.fBrowse);
			this.Controls.Add(this.fCancel);
			this.Controls.Add(this.fOk);
			this.Controls.Add(this.fRemove);
			this.Controls.Add(this.fUrl);
			this.Controls.Add(this.fText);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.Name = "EditHyperlink";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = SizeGripStyle.Hide;
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		public string DisplayText
		{
			get
			{
				return fText.Text;
			}
			set
			{
				fText.Text = value;
			}
		}

		public string Url
		{
			get
			{
				return fUrl.Text;
			}
			set
			{
				fUrl.Text = value;
			}
		}

		/// <summary>
		/// The Remove button closes the dialog with DialogResult.Abort, so callers can tell removal
		/// apart from OK and Cancel.
		/// </summary>
		public bool ShowRemove
		{
			get
			{
				return fRemove.Visible;
			}
			set
			{
				fRemove.Visible = value;
			}
		}

		private void Browse_Click(object sender, System.EventArgs e)
		{
			OpenFileDialog dialog = new OpenFileDialog();
			dialog.Filter = "All Files (*.*)|*.*";
			dialog.DefaultExt = "*";
			dialog.FilterIndex = 1;
			dialog.CheckFileExists = true;
			dialog.CheckPathExists = true;

			if (dialog.ShowDialog(this) == DialogResult.OK)
			{
				fUrl.Text = "file://" + dialog.FileName;

				if (fText.Text.Length == 0)
				{
					fText.Text = fUrl.Text;
				}
			}
		}

		/// <summary>
		/// Runs before the dialog closes with OK. For example, text "" with URL "x" leaves both as
		/// "x", and if both are empty both stay empty.
		/// </summary>
		private void Ok_Click(object sender, System.EventArgs e)
		{
			if (fText.Text.Length == 0)
			{
				fText.Text = fUrl.Text;
			}

			if (fUrl.Text.Length == 0)
			{
				fUrl.Text = fText.Text;
			}
		}
	}
}
