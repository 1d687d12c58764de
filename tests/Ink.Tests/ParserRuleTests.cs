using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Converters;
using Garviria.Ink.Scribble;
using Xunit;

namespace Ink.Tests
{
    /// <summary>
    /// The rules of the RTF reader and the HTML tag parser, through RTF import and HTML paste.
    /// </summary>
    public class ParserRuleTests
    {
        [Theory]
        [InlineData(@"{\rtf1\ansi Hello\par World\par}", "Hello\r\nWorld\r\n")]
        [InlineData(@"{\rtf1\ansi{\fonttbl{\f0 Arial;}}{\colortbl;\red255\green0\blue0;}\f0 A{\b bold}B\par}", "AboldB\r\n")]
        [InlineData(@"{\rtf1\ansi caf\'e9\par}", "caf\u00e9\r\n")]
        [InlineData(@"{\rtf1\ansi\uc1 caf\u233?\par}", "caf\u00e9\r\n")]
        [InlineData(@"{\rtf1\ansi{\fonttbl{\f0\fcharset204 Arial;}}\f0 \'cf\'f0\'e8\'e2\'e5\'f2\par}", "\u041f\u0440\u0438\u0432\u0435\u0442\r\n")]
        [InlineData(@"{\rtf1\ansi{\*\generator Foo;}x\par}", "x\r\n")]
        [InlineData(@"{\rtf1\ansi a\{b\}c\\d\par}", "a{b}c\\d\r\n")]
        public void RtfImportReadsTheText(string rtf, string text)
        {
            Document document = RichText.ImportScribble(new MemoryStream(Encoding.GetEncoding(1252).GetBytes(rtf)), new Size(21590, 27940), null);
            Assert.StartsWith(text, ConverterTests.ToText(document));
        }

        private static DataObject Html(string fragment)
        {
            string page = "<html><body><!--StartFragment-->" + fragment + "<!--EndFragment--></body></html>";
            string header = "Version:0.9\r\nStartHTML:{0:D10}\r\nEndHTML:{1:D10}\r\nStartFragment:{2:D10}\r\nEndFragment:{3:D10}\r\n";
            int length = string.Format(header, 0, 0, 0, 0).Length;
            int start = length + page.IndexOf("<!--StartFragment-->") + "<!--StartFragment-->".Length;
            int end = length + page.IndexOf("<!--EndFragment-->");
            DataObject data = new DataObject();
            data.SetData(DataFormats.Html, string.Format(header, length, length + page.Length, start, end) + page);
            return data;
        }

        [Theory]
        [InlineData("a &lt; b &amp; &#65;&#x42; &copy;", "a < b & AB \u00a9\r\n", "")]
        [InlineData("5 &# 7 &#12ab; &#99999999999", "5 &# 7 &#12ab; &#99999999999\r\n", "")]
        [InlineData("caf&eacute; &Eacute;t&eacute;", "caf\u00e9 \u00c9t\u00e9\r\n", "")]
        [InlineData("<b>Bold</b> plain", "Bold plain\r\n", "")]
        [InlineData("<p>one</p><p>two</p>", "one\r\ntwo\r\n", "")]
        [InlineData("x<br>y", "x\r\ny\r\n", "")]
        [InlineData("<!-- note -->z <a href=\"http://e.org/\">link</a>", "z link\r\n", "http://e.org/")]
        [InlineData("<style>p{}</style>after", "after\r\n", "")]
        public void PastedHtmlBecomesText(string html, string text, string link)
        {
            using (Editor editor = new Editor())
            {
                editor.Scribble.Paste(Html(html), 10, 10);
                Application.DoEvents();

                TextElement element = Assert.IsType<TextElement>(Assert.Single(editor.Container.Page.DrawElements));
                Assert.Equal(text, element.GetPlainText());
                Assert.Equal(html.StartsWith("<b>"), element.GetCursorAttributes(1).Font.Bold);
                Assert.Equal(link, element.GetCursorAttributes(element.GetRawText().Length - 1).Link);
            }
        }
    }
}
