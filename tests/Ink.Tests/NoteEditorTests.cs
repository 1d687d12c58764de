using System;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Note;
using Xunit;

namespace Ink.Tests
{
    public class NoteEditorTests
    {
        [Fact]
        public void InkIsDrawnErasedAndTheEraseUndone()
        {
            using (Form form = new Form())
            {
                form.ClientSize = new Size(600, 400);
                NoteBox box = new NoteBox();
                box.Dock = DockStyle.Fill;
                form.Controls.Add(box);
                form.Show();
                Application.DoEvents();

                Input.Drag(box.Note, new Point(50, 150), new Point(150, 180), new Point(250, 200));
                Assert.Equal(1, box.Note.Ink.Strokes.Count);

                box.Note.StylusMode = new EraserMode();
                Input.Drag(box.Note, new Point(140, 170), new Point(150, 180), new Point(160, 185));
                Assert.Equal(0, box.Note.Ink.Strokes.Count);

                box.Note.ExecuteCommand(new UndoCommand());
                Assert.Equal(1, box.Note.Ink.Strokes.Count);
            }
        }
    }
}
