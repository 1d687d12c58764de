using System;
using System.Drawing;
using System.Windows.Forms;

namespace Garviria.Binder
{
    /// <summary>
    /// A sync provider's configuration control with OK and Cancel.
    /// </summary>
    public class ImportDialog : Form
    {
        public ImportDialog(string title, Control configuration)
        {
            Button ok = new Button();
            ok.Text = "OK";
            ok.DialogResult = DialogResult.OK;
            Button cancel = new Button();
            cancel.Text = "Cancel";
            cancel.DialogResult = DialogResult.Cancel;
            FlowLayoutPanel buttons = new FlowLayoutPanel();
            buttons.FlowDirection = FlowDirection.RightToLeft;
            buttons.Dock = DockStyle.Bottom;
            buttons.Height = ok.Height + 12;
            buttons.Controls.Add(cancel);
            buttons.Controls.Add(ok);
            // Its own size, before docking and adding it change that.
            Size size = configuration.Size;
            configuration.Dock = DockStyle.Fill;
            Controls.Add(configuration);
            Controls.Add(buttons);
            ClientSize = new Size(size.Width, size.Height + buttons.Height);
            AcceptButton = ok;
            CancelButton = cancel;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = title;
        }
    }
}
