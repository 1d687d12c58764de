using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Threading;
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

        [Fact]
        public void ANoteWhoseDrawingHoldsAnUnknownChildLoads()
        {
            string xml = "<document><page width=\"2000\" height=\"1000\"><elements>"
                + "<inkDrawing x=\"100\" y=\"100\" width=\"500\" height=\"300\"><shading kind=\"none\" /></inkDrawing>"
                + "</elements></page></document>";
            Document document = new Document();
            Thread load = new Thread(delegate() { document.Load(new MemoryStream(Encoding.UTF8.GetBytes(xml))); });
            load.IsBackground = true;
            load.Start();

            Assert.True(load.Join(10000), "the load ends");
            Assert.IsType<InkDrawingElement>(Assert.Single(document.Elements.ToArray()));
        }
    }
}
