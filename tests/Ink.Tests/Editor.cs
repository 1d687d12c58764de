using System;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Ink.Scribble;

namespace Ink.Tests
{
    /// <summary>
    /// A form with the multi-page editor and its toolbar, as a host puts them together.
    /// </summary>
    internal sealed class Editor : IDisposable
    {
        public readonly Form Form = new Form();
        public readonly ScribbleContainer Container = new ScribbleContainer();
        public readonly ScribbleToolbar Toolbar = new ScribbleToolbar();

        public Editor()
        {
            Form.ClientSize = new Size(800, 600);
            Container.Dock = DockStyle.Fill;
            Form.Controls.Add(Container);
            Form.Controls.Add(Toolbar);
            Toolbar.CommandTarget = Container;
            Toolbar.StylusState = Container.StylusState;
            Form.Show();
            Application.DoEvents();
        }

        public Scribble Scribble { get { return Container.Scribble; } }

        public void DrawLine()
        {
            Input.Drag(Scribble, new Point(100, 100), new Point(200, 150), new Point(300, 200));
        }

        public void SelectInk()
        {
            Scribble.Selection = ElementSelection.CreateSelection(Container.Page, Scribble.Ink.Strokes);
        }

        public void Dispose()
        {
            Form.Dispose();
        }
    }

    /// <summary>
    /// Answers the next modal dialog that opens: the handler gets it to fill in, then it closes
    /// with the given result.
    /// </summary>
    internal sealed class DialogAnswer : IDisposable
    {
        private Timer timer = new Timer();
        public Form Seen;

        public DialogAnswer(DialogResult result, Action<Form> fill)
        {
            timer.Interval = 100;
            timer.Tick += delegate
            {
                foreach (Form f in new System.Collections.ArrayList(Application.OpenForms))
                    if (f.Modal && Seen == null)
                    {
                        Seen = f;
                        if (fill != null)
                            fill(f);
                        f.DialogResult = result;
                    }
            };
            timer.Start();
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }
}
