using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Dialogs;
using Garviria.Ink.Scribble;
using Xunit;

namespace Ink.Tests
{
    /// <summary>
    /// Commands a host routes to the editor through its ICommandTarget.
    /// </summary>
    public class CommandTests : IDisposable
    {
        private Editor editor = new Editor();
        private ScribbleContainer target;

        public CommandTests()
        {
            target = editor.Container;
        }

        public void Dispose()
        {
            editor.Dispose();
        }

        private void Execute(Command command)
        {
            Assert.True(target.GetCommandStatus(command), command.GetType().Name + " is not available");
            target.ExecuteCommand(command);
            Application.DoEvents();
        }

        private RectangleElement AddRectangle(int x)
        {
            RectangleElement element = new RectangleElement(target.Page, new Rectangle(x, 1000, 1000, 1000));
            Execute(new InsertElementCommand(element));
            return element;
        }

        [Fact]
        public void CutCopyAndPaste()
        {
            editor.DrawLine();
            editor.SelectInk();
            Execute(new CopyCommand());
            Execute(new PasteCommand());
            Assert.Equal(2, editor.Scribble.Ink.Strokes.Count);

            editor.SelectInk();
            Execute(new CutCommand());
            Assert.Equal(0, editor.Scribble.Ink.Strokes.Count);
            Execute(new PasteCommand());
            Assert.Equal(2, editor.Scribble.Ink.Strokes.Count);
        }

        [Fact]
        public void ACopiedPageIsPastedAsASecondPageAlike()
        {
            editor.DrawLine();
            editor.Scribble.Selection = PageSelection.CreateSelection(target.Page);
            Execute(new CopyCommand());
            Application.DoEvents();
            Execute(new PasteCommand());
            Pages pages = editor.Scribble.Document.Pages;
            Assert.Equal(2, pages.Count);
            Assert.Equal(pages[0].Ink.Strokes.GetBoundingBox(), pages[1].Ink.Strokes.GetBoundingBox());
        }

        [Fact]
        public void PagesDroppedAfterTheLastTabFollowItInTheirOrder()
        {
            editor.DrawLine();
            Execute(new InsertPageCommand());
            Pages pages = editor.Scribble.Document.Pages;
            string before = StrokeCounts(pages);

            editor.Scribble.PastePages(editor.Scribble.CopyPages(new int[] { 0, 1 }), pages.Count);
            Assert.Equal(before + before, StrokeCounts(pages));
        }

        private static string StrokeCounts(Pages pages)
        {
            string counts = "";
            foreach (Page page in pages)
                counts += page.Ink.Strokes.Count;
            return counts;
        }

        [Fact]
        public void CopiedTextIsPastedAndTheEditorLives()
        {
            Execute(new InsertTextCommand("copy me"));
            TextElement text = (TextElement)target.Page.DrawElements[0];
            editor.Scribble.Selection = ElementSelection.CreateSelection(target.Page, text, 0, 4);
            Execute(new CopyCommand());
            // Mono's clipboard takes the formats over at the next idle.
            Application.DoEvents();
            Assert.Contains("copy", (string)Clipboard.GetData(DataFormats.Rtf));
            editor.Scribble.SelectNone();
            Execute(new PasteCommand());
            Assert.Equal("copycopy me\r\n", text.GetPlainText());
        }

        [Fact]
        public void ZOrderCommandsReorderTheElements()
        {
            RectangleElement first = AddRectangle(1000);
            RectangleElement second = AddRectangle(1500);
            Assert.Equal(0, target.Page.DrawElements.IndexOf(first));

            editor.Scribble.Selection = ElementSelection.CreateSelection(target.Page, null, first);
            Execute(new BringToFrontCommand());
            Assert.Equal(1, target.Page.DrawElements.IndexOf(first));
            editor.Scribble.Selection = ElementSelection.CreateSelection(target.Page, null, first);
            Execute(new SendToBackCommand());
            Assert.Equal(0, target.Page.DrawElements.IndexOf(first));
        }

        [Fact]
        public void InsertTextMakesATextElement()
        {
            Execute(new InsertTextCommand("hello"));
            TextElement text = Assert.IsType<TextElement>(Assert.Single(target.Page.DrawElements));
            Assert.StartsWith("hello", text.GetPlainText());
        }

        [Fact]
        public void SnapToGridIsSwitchedByItsCommand()
        {
            SnapToGridCommand snap = new SnapToGridCommand();
            Assert.True(target.GetCommandStatus(snap));
            snap.State = !snap.State;
            target.ExecuteCommand(snap);
            Assert.Equal(snap.State, target.SnapToLine);
        }

        [Fact]
        public void ChangeStationeryReplacesThePagesStationery()
        {
            ChangeStationeryCommand change = new ChangeStationeryCommand(null);
            Assert.True(target.GetCommandStatus(change));
            Stationery stationery = (Stationery)change.Stationery.Clone();
            stationery.HorizontalLineSpaceBetween = 1234;
            change.Stationery = stationery;
            target.ExecuteCommand(change);
            Assert.Equal(1234, target.Page.Stationery.HorizontalLineSpaceBetween);
            Execute(new UndoCommand());
            Assert.NotEqual(1234, target.Page.Stationery.HorizontalLineSpaceBetween);
        }

        [Fact]
        public void FitToPageZoomsToShowTheWholePage()
        {
            ChangeStationeryCommand change = new ChangeStationeryCommand(null);
            target.GetCommandStatus(change);
            Stationery letter = (Stationery)change.Stationery.Clone();
            letter.MinWidth = 21590;
            letter.MinHeight = 27940;
            change.Stationery = letter;
            target.ExecuteCommand(change);

            Execute(new FitToPageCommand());
            // The 564 pixel high view holds the 27940 unit (1056 pixel) high page at about half size.
            Assert.InRange(target.Zoom, 0.4f, 0.6f);
        }

        [Fact]
        public void ExtendPageDownMakesThePageLonger()
        {
            Point before = target.Scribble.ScrollPosition;
            Execute(new ExtendPageCommand(ExtendPageDirection.Down));
            Assert.NotEqual(before.Y, target.Scribble.ScrollPosition.Y);
            Assert.Equal(before.X, target.Scribble.ScrollPosition.X);
        }

        [Fact]
        public void AClickOnTheScrollBarsArrowScrollsOneStep()
        {
            Execute(new InsertTextCommand(new System.Text.StringBuilder().Insert(0, "line\r\n", 60).ToString()));
            Input.KeyDown(target.Scribble, Keys.Down);
            target.Scribble.ScrollPosition = Point.Empty;
            // WM_VSCROLL SB_LINEDOWN, as the window's own bar sends it.
            Message lineDown = Message.Create(target.Scribble.Handle, 0x115, (IntPtr)1, IntPtr.Zero);
            target.Scribble.WindowTarget.OnMessage(ref lineDown);
            int step = target.Scribble.ScrollPosition.Y;
            VScrollBar bar = null;
            foreach (Control c in target.Scribble.Controls)
                bar = c as VScrollBar ?? bar;

            Input.Drag(bar, new Point(bar.Width / 2, bar.Height - 4));
            Assert.Equal(2 * step, target.Scribble.ScrollPosition.Y);
        }

        [Fact]
        public void ApplyFlagPutsAFlagOnTheSelection()
        {
            Execute(new InsertTextCommand("flag me"));
            editor.Scribble.SelectAll();
            Execute(new ApplyFlagCommand(editor.Toolbar.Flags[0]));
            DrawElement text = (DrawElement)target.Page.DrawElements[0];
            Assert.Equal(editor.Toolbar.Flags[0].TypeName, text.GetFlags()[0].TypeName);
        }

        [Fact]
        public void AFlagAppliedToInkIsKeptThroughSaveAndLoad()
        {
            editor.DrawLine();
            editor.SelectInk();
            Execute(new ApplyFlagCommand(editor.Toolbar.Flags[0]));
            MemoryStream stream = new MemoryStream();
            target.Document.Save(stream, false);
            stream.Position = 0;
            Document reloaded = new Document();
            reloaded.Load(stream);
            DrawElement group = (DrawElement)reloaded.Pages[0].DrawElements[0];
            Assert.Equal(editor.Toolbar.Flags[0].TypeName, group.GetFlags()[0].TypeName);
        }

        [Fact]
        public void EditHyperlinkTurnsTheSelectedTextIntoALink()
        {
            Execute(new InsertTextCommand("site"));
            editor.Scribble.SelectAll();
            using (DialogAnswer answer = new DialogAnswer(DialogResult.OK, delegate(Form f)
                {
                    ((EditHyperlink)f).Url = "http://example.org/";
                }))
            {
                Execute(new EditHyperlinkCommand());
                Assert.IsType<EditHyperlink>(answer.Seen);
            }
            TextElement text = (TextElement)target.Page.DrawElements[0];
            Assert.Equal("http://example.org/", text.GetCursorAttributes(1).Link);
        }

        [Fact]
        public void CopyAsTextOpensTheConversionDialogOnTheSelectedInk()
        {
            editor.DrawLine();
            editor.SelectInk();
            using (DialogAnswer answer = new DialogAnswer(DialogResult.Cancel, null))
            {
                Execute(new CopyAsTextCommand());
                Assert.IsType<ConvertInkToText>(answer.Seen);
                // The dialog's selection timer outlives it; this editor is about to go.
                ((Timer)typeof(ConvertInkToText).GetField("fSelectionTimer", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(answer.Seen)).Stop();
            }
        }

        [Fact]
        public void ConvertToTextKeepsInkThatNothingRecognized()
        {
            editor.DrawLine();
            editor.SelectInk();
            Execute(new ConvertToTextCommand());
            Assert.Equal(1, editor.Scribble.Ink.Strokes.Count);
            Assert.Equal(0, target.Page.DrawElements.Count);
        }

        [Fact]
        public void RotateInkTurnsTheSelectedInk()
        {
            editor.DrawLine();
            editor.SelectInk();
            Rectangle before = editor.Scribble.Ink.Strokes.GetBoundingBox();
            Execute(new RotateInkCommand());
            Rectangle after = editor.Scribble.Ink.Strokes.GetBoundingBox();
            Assert.InRange(after.Height, before.Width - 2, before.Width + 2);
            Assert.InRange(after.Width, before.Height - 2, before.Height + 2);
            Execute(new UndoCommand());
            Rectangle back = editor.Scribble.Ink.Strokes.GetBoundingBox();
            Assert.InRange(back.X, before.X - 2, before.X + 2);
            Assert.InRange(back.Y, before.Y - 2, before.Y + 2);
            Assert.InRange(back.Width, before.Width - 2, before.Width + 2);
        }

        [Fact]
        public void ItalicSlantsTheSelectedInkSideways()
        {
            editor.DrawLine();
            editor.SelectInk();
            Rectangle before = editor.Scribble.Ink.Strokes.GetBoundingBox();
            // As the toolbar's italic button does it.
            FormatCommand italic = new FormatCommand();
            Assert.True(target.GetCommandStatus(italic));
            italic.State.Italic = true;
            italic.State.Mask = FormatFlags.Italic;
            target.ExecuteCommand(italic);
            Rectangle after = editor.Scribble.Ink.Strokes.GetBoundingBox();
            Assert.InRange(after.Height, before.Height - 2, before.Height + 2);
            Assert.NotInRange(after.Width, before.Width - 2, before.Width + 2);
        }

        [Fact]
        public void RedoOfAPasteOfSnappedInkPutsItWherePasted()
        {
            // The paste lands at the caret, near enough to the rectangle's left edge to snap to it.
            AddRectangle(1200);
            editor.DrawLine();
            editor.SelectInk();
            Execute(new CopyCommand());
            editor.Scribble.SelectNone();
            Execute(new PasteCommand());
            Rectangle pasted = editor.Scribble.Ink.Strokes[1].GetBoundingBox();
            Execute(new UndoCommand());
            Assert.Equal(1, editor.Scribble.Ink.Strokes.Count);
            Execute(new RedoCommand());
            Assert.Equal(pasted, editor.Scribble.Ink.Strokes[1].GetBoundingBox());
        }

        [Fact]
        public void InsertPicturePutsTheChosenFileOnThePage()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".png");
            using (Bitmap bitmap = new Bitmap(4, 4))
                bitmap.Save(file, ImageFormat.Png);
            // The dialog opens in the pictures folder, here the test's own. Without one, Mono's dialog
            // starts from the folder it saved last time, and where that is gone, it refuses OK.
            Environment.SetEnvironmentVariable("XDG_PICTURES_DIR", Environment.CurrentDirectory);
            using (DialogAnswer answer = new DialogAnswer(DialogResult.OK, delegate(Form f)
                {
                    // Mono's own file dialog: its file-name box is the editable combo box.
                    foreach (Control c in f.Controls)
                        if (c.GetType() == typeof(ComboBox) && ((ComboBox)c).DropDownStyle == ComboBoxStyle.DropDown)
                            c.Text = file;
                    ((Button)f.AcceptButton).PerformClick();
                }))
            {
                Execute(new InsertPictureCommand());
            }
            Assert.IsType<PictureElement>(Assert.Single(target.Page.DrawElements));
            Execute(new UndoCommand());
            Assert.Empty(target.Page.DrawElements);
            File.Delete(file);
        }

        [Fact]
        public void HighlightMarksTheGivenArea()
        {
            target.ExecuteCommand(new HighlightCommand(new object[] { new Rectangle(1000, 1000, 500, 500) }));
            Assert.True(target.Scribble.ShowNextHighlight());
        }

        [Fact]
        public void HighlightFindsASearchedWordWrittenWithCapitals()
        {
            Execute(new InsertTextCommand("find me"));
            target.ExecuteCommand(new HighlightCommand(new object[] { "Find" }));
            Assert.True(target.Scribble.ShowNextHighlight());
        }
    }
}
