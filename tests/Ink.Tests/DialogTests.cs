using System;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Dialogs;
using Xunit;

namespace Ink.Tests
{
    public class DialogTests
    {
        /// <summary>
        /// Each dialog lays itself out from its resources and opens.
        /// </summary>
        [Theory]
        [InlineData("About")]
        [InlineData("ChooseColor")]
        [InlineData("ChooseFlag")]
        [InlineData("DefineFlags")]
        [InlineData("DefinePen")]
        [InlineData("EditHyperlink")]
        [InlineData("Find")]
        [InlineData("FormatFont")]
        [InlineData("FormatInk")]
        [InlineData("FormatShape")]
        [InlineData("ModifyFlag")]
        [InlineData("Progress")]
        [InlineData("ApplyFlag")]
        public void DialogOpens(string name)
        {
            Type type = typeof(Find).Assembly.GetType("Garviria.Ink.Dialogs." + name, true);
            using (Form dialog = (Form)Activator.CreateInstance(type, true))
            {
                // The pen dialog edits the instruments its caller gives it.
                if (dialog is DefinePen)
                    ((DefinePen)dialog).WritingInstruments = new WritingInstruments();
                dialog.Show();
                Application.DoEvents();
                Assert.False(dialog.ClientSize.IsEmpty);
            }
        }

        [Fact]
        public void FormatFontTakesATypedSizeThatIsNotInTheList()
        {
            using (FormatFont dialog = new FormatFont())
            {
                dialog.Show();
                Application.DoEvents();
                dialog.Controls.Find("fFontSize", true)[0].Text = "13";
                Assert.Equal(13f, dialog.FontSize);
            }
        }

        [Fact]
        public void FindDialogSelectsTheWordItFinds()
        {
            using (Editor editor = new Editor())
            {
                editor.Container.ExecuteCommand(new InsertTextCommand("one two three"));
                editor.Scribble.SelectNone();
                editor.Container.ExecuteCommand(new FindCommand());
                Find find = null;
                foreach (Form form in Application.OpenForms)
                    if (form is Find)
                        find = (Find)form;
                Assert.NotNull(find);

                find.fFindText.Text = "two";
                find.fFindNext.PerformClick();
                Application.DoEvents();

                Garviria.Ink.Scribble.ElementSelection selection = Assert.IsType<Garviria.Ink.Scribble.ElementSelection>(editor.Scribble.Selection);
                Assert.False(selection.IsEmpty);
                // The found word's range runs to the start of the next word.
                Assert.Equal(8, selection.Cursor);
                find.Hide();
            }
        }
    }
}
