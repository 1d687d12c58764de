/*
 * Shows a find dialog that gathers the search text, the direction and the case and word options,
 * but does no searching itself. Clicking Find Next, or pressing Enter because it is the accept
 * button, raises FindNext. Subscribers then read FindWhat, Down, MatchCase and the public check
 * box fields to run the search. The Find Next button is enabled only while the text is non-empty,
 * and both the FindWhat setter and the TextChanged handler keep it in step.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Garviria.Ink.Dialogs
{
	/// <summary>
	/// Summary description for Find.
	/// </summary>
    public class Find : System.Windows.Forms.Form
    {
        public System.Windows.Forms.Label fFindLabel;
        public System.Windows.Forms.TextBox fFindText;
        public System.Windows.Forms.Button fCancelButton;
        public System.Windows.Forms.Button fFindNext;
        public System.Windows.Forms.CheckBox fMatchCase;
        public System.Windows.Forms.GroupBox fDirection;
        public System.Windows.Forms.RadioButton fSearchUp;
        public System.Windows.Forms.CheckBox fMatchWholeWord;
        public System.Windows.Forms.RadioButton fSearchDown;

        public Find()
        {
            InitializeComponent();
        }

        public string FindWhat
        {
            get
            {
                return fFindText.Text ;
            }
            set
            {
                fFindText.Text = value;
                fFindNext.Enabled = value.Length > 0;
            }
        }

        public bool Down
        {
            get
            {
                return fSearchDown.Checked;
            }
            set
            {
                // The two radio buttons share the direction group box, so checking one unchecks
                // the other.
                if(value)
                    fSearchDown.Checked = true;
                else
                    fSearchUp.Checked = true;
            }
        }

    	public bool MatchCase
    	{
    		get
    		{
    			return fMatchCase.Checked;
    		}
    		set
    		{
    			fMatchCase.Checked = value;
    		}
    	}


        #region Find Next
    	event EventHandler fFindNextHandler;

        public event EventHandler FindNext 
        {
            add
            {
                // The lock serialises concurrent subscribe and unsubscribe calls, so no change to
                // the delegate is lost.
                lock (this)
                {
                    this.fFindNextHandler += value;
                }
            }
            remove
            {
                lock (this)
                {
                    this.fFindNextHandler -= value;
                }
            }
        }

        /// Raises the <see cref="FindNext"/> event.
        /// <param name="e">An <see cref="EventArgs"/> that contains the event data.</param>
        protected virtual void OnFindNext(EventArgs e)
        {
            // With no subscribers the delegate is null, so a click does nothing.
            if (fFindNextHandler != null) 
            {
                fFindNextHandler(this, e);
            }
        }
        #endregion

        #region generated code for the form
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Find));
            this.fFindLabel = new System.Windows.Forms.Label();
            this.fFindText = new System.Windows.Forms.TextBox();
            this.fFindNext = new System.Windows.Forms.Button();
            this.fCancelButton = new System.Windows.Forms.Button();
            this.fMatchCase = new System.Windows.Forms.CheckBox();
            this.fDirection = new System.Windows.Forms.GroupBox();
            this.fSearchDown = new System.Windows.Forms.RadioButton();
            this.fSearchUp = new System.Windows.Forms.RadioButton();
            this.fMatchWholeWord = new System.Windows.Forms.CheckBox();
            this.fDirection.SuspendLayout();
            this.SuspendLayout();
            // 
            // fFindLabel
            // 
            this.fFindLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.fFindLabel, "fFindLabel");
            this.fFindLabel.Name = "fFindLabel";
            // 
            // fFindText
            // 
            resources.ApplyResources(this.fFindText, "fFindText");
            this.fFindText.Name = "fFindText";
            this.fFindText.TextChanged += new System.EventHandler(this.fFindText_TextChanged);
            // 
            // fFindNext
            // 
            resources.ApplyResources(this.fFindNext, "fFindNext");
            this.fFindNext.Name = "fFindNext";
            this.fFindNext.Click += new System.EventHandler(this.fFindNext_Click);
            // 
            // fCancelButton
            // 
            resources.ApplyResources(this.fCancelButton, "fCancelButton");
            this.fCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.fCancelButton.Name = "fCancelButton";
            this.fCancelButton.Click += new System.EventHandler(this.fCancelButton_Click);
            // 
            // fMatchCase
            // 
            resources.ApplyResources(this.fMatchCase, "fMatchCase");
            this.fMatchCase.Name = "fMatchCase";
            // 
            // fDirection
            // 
            this.fDirection.Controls.Add(this.fSearchDown);
            this.fDirection.Controls.Add(this.fSearchUp);
            this.fDirection.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.fDirection, "fDirection");
            this.fDirection.Name = "fDirection";
            this.fDirection.TabStop = false;
            // 
            // fSearchDown
            // 
            resources.ApplyResources(this.fSearchDown, "fSearchDown");
            this.fSearchDown.Name = "fSearchDown";
            // 
            // fSearchUp
            // 
            resources.ApplyResources(this.fSearchUp, "fSearchUp");
            this.fSearchUp.Name = "fSearchUp";
            // 
            // fMatchWholeWord
            // 
            this.fMatchWholeWord.Checked = true;
            this.fMatchWholeWord.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.fMatchWholeWord, "fMatchWholeWord");
            this.fMatchWholeWord.Name = "fMatchWholeWord";
            // 
            // Find
            // 
            this.AcceptButton = this.fFindNext;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.fCancelButton;
            this.Controls.Add(this.fMatchWholeWord);
            this.Controls.Add(this.fDirection);
            this.Controls.Add(this.fMatchCase);
            this.Controls.Add(this.fCancelButton);
            this.Controls.Add(this.fFindNext);
            this.Controls.Add(this.fFindText);
            this.Controls.Add(this.fFindLabel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Find";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.TopMost = true;
            this.Load += new System.EventHandler(this.Find_Load);
            this.fDirection.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void Find_Load(object sender, System.EventArgs e)
        {
            // This runs when the form loads and overrides any Down value set before then, so a
            // search starts downward on first show.
            fSearchDown.Checked = true;
        }

        private void fFindNext_Click(object sender, System.EventArgs e)
        {
            OnFindNext(new System.EventArgs());
        }

        private void fCancelButton_Click(object sender, System.EventArgs e)
        {
            // Close also ends a modeless dialog, where the button's Cancel result alone would not
            // close it. Escape reaches here too, because this is the form's cancel button.
            Close();
        }

        private void fFindText_TextChanged(object sender, System.EventArgs e)
        {
            fFindNext.Enabled = fFindText.Text.Length > 0;
        }
	}
}
