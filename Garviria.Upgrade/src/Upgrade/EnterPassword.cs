using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Upgrade
{
	/// <summary>
	/// Modal password prompt. OK and Cancel act as accept and cancel buttons, so Enter returns OK
	/// (once the password is right: Mono closes a modal form as soon as a button sets its
	/// DialogResult) and Escape returns Cancel.
	/// </summary>
	public class EnterPassword : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button fOK;
		private System.Windows.Forms.Label fInstructions;
		private System.Windows.Forms.TextBox fPassword;
		private System.Windows.Forms.Button fCancel;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private uint m_ulPasswordHash = 0;

		public EnterPassword()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			this.fOK.Click += new System.EventHandler(this.OK_Click);
		}

		/// <summary>
		/// OK closes the form only when the typed password hashes to the folder's stored hash; a
		/// wrong one is refused: the box is cleared and the form stays open.
		/// </summary>
		private void OK_Click(object sender, System.EventArgs e)
		{
			if (HashPassword(fPassword.Text) != m_ulPasswordHash)
			{
				this.fInstructions.Text = "The password is incorrect. Enter your password to continue:";
				fPassword.Text = "";
				fPassword.Focus();
			}
			else
				this.DialogResult = System.Windows.Forms.DialogResult.OK;
		}

		/// <summary>
		/// The older database's password hash: each UTF-16 unit is mixed in with the linear step and
		/// shift the plug-in uses for its string keys, from a seed of 0.
		/// </summary>
		internal static uint HashPassword(string password)
		{
			uint dwHash = 0;
			foreach (char ch in password)
			{
				dwHash = ((dwHash * 214013u) + 2531011u) ^ (dwHash << 5) ^ ch;
			}
			return dwHash;
		}

		public void SetPasswordHash(uint ulPasswordHash)
		{
			m_ulPasswordHash = ulPasswordHash;
		}

		/// <summary>
		/// Replaces the designer's generic database wording with the folder name, so call it before
		/// showing the form.
		/// </summary>
		public void SetFolderName(string folderName)
		{
			this.fInstructions.Text = string.Format("The folder '{0}' is password protected. Enter your password to continue:", folderName);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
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
			this.fPassword = new System.Windows.Forms.TextBox();
			this.fOK = new System.Windows.Forms.Button();
			this.fInstructions = new System.Windows.Forms.Label();
			this.fCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// fPassword
			// 
			this.fPassword.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
			this.fPassword.Location = new System.Drawing.Point(8, 56);
			this.fPassword.Name = "fPassword";
			this.fPassword.PasswordChar = '*';
			this.fPassword.Size = new System.Drawing.Size(296, 20);
			this.fPassword.TabIndex = 0;
			this.fPassword.Text = "";
			// 
			// fOK
			// 
			this.fOK.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.fOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.fOK.Location = new System.Drawing.Point(152, 88);
			this.fOK.Name = "fOK";
			this.fOK.TabIndex = 1;
			this.fOK.Text = "OK";
			// 
			// fInstructions
			// 
			this.fInstructions.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.fInstructions.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.fInstructions.Location = new System.Drawing.Point(8, 16);
			this.fInstructions.Name = "fInstructions";
			this.fInstructions.Size = new System.Drawing.Size(296, 32);
			this.fInstructions.TabIndex = 2;
			this.fInstructions.Text = "The database is password protected. Enter the password to continue:";
			this.fInstructions.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// fCancel
			// 
			this.fCancel.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.fCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.fCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.fCancel.Location = new System.Drawing.Point(232, 88);
			this.fCancel.Name = "fCancel";
			this.fCancel.TabIndex = 2;
			this.fCancel.Text = "Cancel";
			// 
			// EnterPassword
			// 
			this.AcceptButton = this.fOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.fCancel;
			this.ClientSize = new System.Drawing.Size(312, 118);
			this.Controls.Add(this.fCancel);
			this.Controls.Add(this.fInstructions);
			this.Controls.Add(this.fOK);
			this.Controls.Add(this.fPassword);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EnterPassword";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Enter Password";
			this.TopMost = true;
			this.ResumeLayout(false);

		}
		#endregion
	}
}
