using System;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Scribble;
using Xunit;

namespace Ink.Tests
{
    /// <summary>
    /// The multi-page editor as a host shows it: ScribbleContainer with its ScribbleToolbar.
    /// </summary>
    public class ScribbleEditorTests : IDisposable
    {
        private Editor editor = new Editor();
        private ScribbleContainer container;

        public ScribbleEditorTests()
        {
            container = editor.Container;
        }

        public void Dispose()
        {
            editor.Dispose();
        }

        private Scribble Scribble { get { return container.Scribble; } }

        private void DrawLine()
        {
            editor.DrawLine();
        }

        [Fact]
        public void InkDrawnWithTheMouseIsKeptAsAStroke()
        {
            DrawLine();

            Assert.Equal(1, Scribble.Ink.Strokes.Count);
            // 100 pixels at 96 dpi are 2646 ink units; the box holds the pen's width too.
            Rectangle box = Scribble.Ink.Strokes.GetBoundingBox();
            Assert.InRange(box.X, 2600, 2646);
            Assert.InRange(box.Right, 7937, 8000);
        }

        [Fact]
        public void TextTypedAfterAClickGoesIntoATextElement()
        {
            container.StylusMode = new MouseMode();
            Input.Drag(Scribble, new Point(100, 300));
            Input.Type(Scribble, "Hi there");

            TextElement text = Assert.IsType<TextElement>(Assert.Single(container.Page.DrawElements));
            Assert.Equal("Hi there\r\n", text.GetPlainText());
        }

        [Fact]
        public void ARectangleDrawnFromThePagesCornerIsInserted()
        {
            container.StylusMode = new InsertShapeMode(new RectangleElement());
            Input.Drag(Scribble, new Point(0, 0), new Point(100, 50), new Point(200, 100));

            RectangleElement shape = Assert.IsType<RectangleElement>(Assert.Single(container.Page.DrawElements));
            Assert.Equal(Point.Empty, shape.BoundingBox.Location);
        }

        [Fact]
        public void SelectedInkMovesWithCtrlArrowAndIsDeleted()
        {
            DrawLine();
            Rectangle before = Scribble.Ink.Strokes.GetBoundingBox();
            Scribble.Selection = ElementSelection.CreateSelection(container.Page, Scribble.Ink.Strokes);

            Input.KeyDown(Scribble, Keys.Control | Keys.Right);
            Input.KeyUp(Scribble, Keys.ControlKey);
            Assert.True(Scribble.Ink.Strokes.GetBoundingBox().X > before.X);

            Scribble.Selection = ElementSelection.CreateSelection(container.Page, Scribble.Ink.Strokes);
            container.ExecuteCommand(new DeleteCommand());
            Assert.Equal(0, Scribble.Ink.Strokes.Count);
        }

        [Fact]
        public void TheEraserRemovesAStrokeItCrossesBetweenTwoPoints()
        {
            DrawLine();
            container.StylusMode = new EraserMode();
            // Down across the line's first segment, halfway between its points (100,100) and (200,150).
            Input.Drag(Scribble, new Point(150, 105), new Point(150, 125), new Point(150, 145));
            Assert.Equal(0, Scribble.Ink.Strokes.Count);
        }

        [Fact]
        public void ThePointEraserSplitsAGroupedStrokeAndTheSplitIsUndoneAndRedone()
        {
            DrawLine();
            editor.SelectInk();
            container.ExecuteCommand(new GroupCommand());
            container.StylusMode = new EraserMode(Microsoft.Ink.InkOverlayEraserMode.PointErase, 212);
            Input.Drag(Scribble, new Point(150, 105), new Point(150, 125), new Point(150, 145));

            GroupElement group = Assert.IsType<GroupElement>(Assert.Single(container.Page.DrawElements));
            Assert.Equal(2, group.GetStrokes(true).Count);
            container.ExecuteCommand(new UndoCommand());
            Assert.Equal(1, Scribble.Ink.Strokes.Count);
            container.ExecuteCommand(new RedoCommand());
            Assert.Equal(2, Scribble.Ink.Strokes.Count);
            group = Assert.IsType<GroupElement>(Assert.Single(container.Page.DrawElements));
            Assert.Equal(2, group.GetStrokes(true).Count);
        }

        [Fact]
        public void UndoAndRedoADeletion()
        {
            DrawLine();
            Scribble.Selection = ElementSelection.CreateSelection(container.Page, Scribble.Ink.Strokes);
            container.ExecuteCommand(new DeleteCommand());

            Assert.True(container.GetCommandStatus(new UndoCommand()));
            container.ExecuteCommand(new UndoCommand());
            Assert.Equal(1, Scribble.Ink.Strokes.Count);
            container.ExecuteCommand(new RedoCommand());
            Assert.Equal(0, Scribble.Ink.Strokes.Count);
        }

        [Fact]
        public void PagesAreAddedAndSwitched()
        {
            DrawLine();
            Page inked = container.Page;
            container.ExecuteCommand(new InsertPageCommand());
            Assert.Equal(2, container.Document.Pages.Count);

            int index = container.Document.Pages.IndexOf(inked);
            container.PageIndex = 1 - index;
            Assert.Equal(0, Scribble.Ink.Strokes.Count);
            container.PageIndex = index;
            Assert.Same(inked, container.Page);
            Assert.Equal(1, Scribble.Ink.Strokes.Count);
        }

        [Fact]
        public void ASizeTypedInTheToolbarMustBeANumber()
        {
            container.ExecuteCommand(new InsertTextCommand("size"));
            Scribble.SelectAll();
            TextElement text = (TextElement)container.Page.DrawElements[0];
            float before = text.GetCursorAttributes(1).Font.SizeInPoints;
            ComboBox sizeBox = FontSizeBox(editor.Toolbar);

            sizeBox.Text = "big";
            Input.KeyDown(sizeBox, Keys.Enter);
            Assert.Equal(before, text.GetCursorAttributes(1).Font.SizeInPoints);
            sizeBox.Text = "14";
            Input.KeyDown(sizeBox, Keys.Enter);
            Assert.Equal(14f, text.GetCursorAttributes(1).Font.SizeInPoints);
        }

        private static ComboBox FontSizeBox(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                ComboBox box = c as ComboBox;
                if (box != null && box.Items.Count > 0 && box.Items[0].ToString() == "8")
                    return box;
                box = FontSizeBox(c);
                if (box != null)
                    return box;
            }
            return null;
        }

        [Fact]
        public void ZoomCommandStepsToTheNextLevel()
        {
            ZoomCommand zoom = new ZoomCommand();
            Assert.True(container.GetCommandStatus(zoom));
            zoom.ZoomIn();
            container.ExecuteCommand(zoom);

            Assert.Equal(1.25f, container.Zoom);
        }
    }
}
