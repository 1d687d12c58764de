using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Threading;
using Garviria.Ink;
using Garviria.Ink.Converters;
using Garviria.Ink.Scribble;
using Xunit;

namespace Ink.Tests
{
    public class ConverterTests
    {
        private static readonly Size Letter = new Size(21590, 27940);

        internal static Document FromText(string text)
        {
            return PlainText.ImportScribble(new MemoryStream(Encoding.UTF8.GetBytes(text)), Letter, null);
        }

        internal static string ToText(Document document)
        {
            MemoryStream stream = new MemoryStream();
            PlainText.ExportScribble(document, stream);
            return Encoding.UTF8.GetString(stream.ToArray());
        }

        private static Document WithPage()
        {
            Document document = new Document();
            document.Pages.Add(new Page(document, new Stationery()));
            return document;
        }

        /// <summary>
        /// An enhanced metafile with one text record, as a printer driver writes it.
        /// </summary>
        internal static byte[] Emf(string text)
        {
            MemoryStream ms = new MemoryStream();
            BinaryWriter w = new BinaryWriter(ms);
            w.Write(1); w.Write(88); w.Write(0); w.Write(0); w.Write(199); w.Write(99);
            w.Write(0); w.Write(0); w.Write(5291); w.Write(2645);
            w.Write(0x464D4520); w.Write(0x10000); w.Write(0); w.Write(3); w.Write((short)1); w.Write((short)0);
            w.Write(0); w.Write(0); w.Write(0); w.Write(1024); w.Write(768); w.Write(271); w.Write(203);
            int n = text.Length, offString = 76, strBytes = (n * 2 + 3) / 4 * 4, offDx = offString + strBytes;
            w.Write(84); w.Write(offDx + 4 * n); w.Write(10); w.Write(10); w.Write(60); w.Write(30); w.Write(1); w.Write(1f); w.Write(1f);
            w.Write(10); w.Write(10); w.Write(n); w.Write(offString); w.Write(0); w.Write(0); w.Write(0); w.Write(-1); w.Write(-1); w.Write(offDx);
            w.Write(Encoding.Unicode.GetBytes(text));
            for (int i = n * 2; i < strBytes; i++) w.Write((byte)0);
            for (int i = 0; i < n; i++) w.Write(8);
            w.Write(14); w.Write(20); w.Write(0); w.Write(16); w.Write(20);
            w.Flush();
            byte[] emf = ms.ToArray();
            BitConverter.GetBytes(emf.Length).CopyTo(emf, 48);
            return emf;
        }

        [Fact]
        public void PlainTextImportAndExport()
        {
            Document document = FromText("Hello world\r\nSecond line\r\n");
            Assert.IsType<TextElement>(Assert.Single(document.Pages[0].DrawElements));
            Assert.StartsWith("Hello world\r\nSecond line\r\n", ToText(document));
        }

        [Fact]
        public void ATextSavedWithoutItsLayoutLoadsAndExports()
        {
            string xml = "<document><page width=\"21960\" height=\"2084\"><elements>"
                + "<text x=\"1170\" y=\"339\" width=\"20790\" height=\"1745\"><data>Hello<pb/></data></text>"
                + "</elements></page></document>";
            Document document = new Document();
            Thread load = new Thread(delegate() { document.Load(new MemoryStream(Encoding.UTF8.GetBytes(xml))); });
            load.IsBackground = true;
            load.Start();

            Assert.True(load.Join(10000), "the load ends");
            Assert.IsType<TextElement>(Assert.Single(document.Pages[0].DrawElements));
            Assert.StartsWith("Hello\r\n", ToText(document));
        }

        [Fact]
        public void RtfExportWritesTheText()
        {
            MemoryStream stream = new MemoryStream();
            RichText.ExportScribble(FromText("Hello rtf\r\n"), stream);
            string rtf = Encoding.ASCII.GetString(stream.ToArray());
            Assert.StartsWith(@"{\rtf1", rtf);
            Assert.Contains("Hello rtf", rtf);
        }

        [Fact]
        public void MhtmlExportWritesAMimeDocumentWithThePage()
        {
            MemoryStream stream = new MemoryStream();
            Mhtml.ExportScribble(FromText("Hello mhtml\r\n"), stream);
            string mime = Encoding.UTF8.GetString(stream.ToArray());
            Assert.StartsWith("MIME-Version: 1.0", mime);
            Assert.Contains("Content-Type: image/png", mime);
            Assert.Contains("cid:Page_0.png", mime);
        }

        [Fact]
        public void PngExportDrawsThePage()
        {
            MemoryStream stream = new MemoryStream();
            Garviria.Ink.Converters.Image.ExportPage(FromText("Hello png\r\n"), 0, stream);
            stream.Position = 0;
            using (Bitmap bitmap = new Bitmap(stream))
            {
                Assert.Equal(ImageFormat.Png, bitmap.RawFormat);
                Assert.True(bitmap.Width > 50);
            }
        }

        private static Bitmap Png(Document document)
        {
            MemoryStream stream = new MemoryStream();
            Garviria.Ink.Converters.Image.ExportPage(document, 0, stream);
            stream.Position = 0;
            return new Bitmap(stream);
        }

        private static bool DarkIn(Bitmap bitmap, int top, int bottom)
        {
            for (int y = top; y < bottom; y++)
                for (int x = 0; x < bitmap.Width; x++)
                    if (bitmap.GetPixel(x, y).A == 255 && bitmap.GetPixel(x, y).GetBrightness() < 0.5f)
                        return true;
            return false;
        }

        [Fact]
        public void JournalPageConvertsToAPictureAtItsSizeWithTextAndInk()
        {
            Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();
            ink.CreateStroke(new Point[] { new Point(0, 0), new Point(1000, 500) });
            string isf = Encoding.ASCII.GetString(ink.Save(Microsoft.Ink.PersistenceFormat.Base64InkSerializedFormat)).TrimEnd('\0');
            string xml = "<JournalDocument DefaultPageWidth=\"21590\" DefaultPageHeight=\"27940\">"
                + "<JournalPage Width=\"21590\" Height=\"27940\"><Content>"
                + "<Drawing Left=\"1000\" Top=\"2000\" Width=\"3000\" Height=\"1500\"><InkObject>" + isf + "</InkObject></Drawing>"
                + "<Text Left=\"1000\" Top=\"10000\" Width=\"10000\" Height=\"1000\">{\\rtf1 Journal text}</Text>"
                + "</Content></JournalPage></JournalDocument>";

            using (Bitmap bitmap = Png(Journal.ImportScribble(new MemoryStream(Encoding.UTF8.GetBytes(xml)), null)))
            {
                // A letter page at 96 dpi.
                Assert.InRange(bitmap.Width, 810, 830);
                Assert.InRange(bitmap.Height, 1050, 1070);
                Assert.True(DarkIn(bitmap, 70, 140), "the ink");
                Assert.True(DarkIn(bitmap, 360, 420), "the text");
            }
        }

        [Fact]
        public void PagePictureHoldsTheWholePageBelowTheScreensHeight()
        {
            StringBuilder text = new StringBuilder();
            for (int line = 1; line <= 57; line++)
                text.Append("line " + line + "\r\n");
            using (Bitmap bitmap = Png(FromText(text.ToString())))
                // The text fills the letter page, its last line in the picture's bottom rows.
                Assert.True(DarkIn(bitmap, bitmap.Height - 40, bitmap.Height), "the last line");
        }

        [Fact]
        public void ImageImportSetsThePagesBackground()
        {
            MemoryStream stream = new MemoryStream();
            using (Bitmap bitmap = new Bitmap(96, 48))
                bitmap.Save(stream, ImageFormat.Png);
            stream.Position = 0;
            Document document = WithPage();
            Garviria.Ink.Converters.Image.ImportPage(document.Pages[0], stream, null);

            Assert.Equal(new Size(96, 48), document.Pages[0].Stationery.BackgroundImage.Size);
            // 96 pixels at 96 dpi are one inch: 2540 ink units.
            Assert.Equal(new Size(2540, 1270), document.Pages[0].Stationery.BackgroundImageSize);
        }

        [Fact]
        public void PictureLargerThanAPageConvertsWhole()
        {
            MemoryStream stream = new MemoryStream();
            using (Bitmap bitmap = new Bitmap(3000, 1600))
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                    g.Clear(Color.Red);
                bitmap.Save(stream, ImageFormat.Png);
            }
            stream.Position = 0;
            Document document = WithPage();
            Garviria.Ink.Converters.Image.ImportPage(document.Pages[0], stream, null);
            document.Pages[0].UpdateSize();

            using (Bitmap bitmap = Png(document))
                Assert.Equal(Color.Red.ToArgb(), bitmap.GetPixel(2990, 800).ToArgb());
        }

        [Fact]
        public void IsfExportAndImportKeepTheStrokes()
        {
            Document document = WithPage();
            document.Pages[0].Ink.CreateStroke(new Point[] { new Point(100, 100), new Point(2000, 1500) });
            MemoryStream stream = new MemoryStream();
            Isf.ExportPage(document, 0, stream);

            stream.Position = 0;
            Document copy = WithPage();
            // An open document's running analysis goes on after the import.
            copy.StartBackgroundAnalysis();
            bool stopped = false;
            copy.BackgroundAnalysisStopped += delegate { stopped = true; };
            Isf.ImportPage(copy.Pages[0], stream, null);
            Assert.False(stopped);
            copy.StopBackgroundAnalysis();
            Assert.Equal(document.Pages[0].Ink.Strokes.GetBoundingBox(), copy.Pages[0].Ink.Strokes.GetBoundingBox());
        }

        [Fact]
        public void IsfNoteImportAnalysesTheInk()
        {
            Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();
            ink.CreateStroke(new Point[] { new Point(100, 100), new Point(2000, 1500) });
            Garviria.Ink.Note.Document note = Isf.ImportNote(new MemoryStream(ink.Save()), null);
            Assert.NotEqual(0, note.Elements.Count);
        }

        [Fact]
        public void EmfImportMakesABinderOfTheMetafilesSize()
        {
            IBinder binder = Garviria.Ink.Converters.Image.ImportEmf(Emf("Hello"), null);
            // The 201 by 101 pixel frame at the metafile's 96 dpi.
            Assert.InRange(binder.Width, 5300, 5330);
            Assert.InRange(binder.Height, 2650, 2680);
        }

        [Fact]
        public void PrintJobImportMakesAPagePerSpooledMetafile()
        {
            byte[] emf = Emf("Page");
            MemoryStream spool = new MemoryStream();
            BinaryWriter w = new BinaryWriter(spool);
            for (int page = 0; page < 2; page++)
            {
                w.Write(12);
                w.Write(emf.Length);
                w.Write(emf);
            }
            w.Write(0);
            spool.Position = 0;

            Document document = PrintJob.ImportScribble(spool, null);
            Assert.Equal(2, document.Pages.Count);
            Assert.Equal("EmfImage", document.Pages[1].IBinder.GetType().Name);
        }

        [Fact]
        public void JournalXmlImportReadsPagesAndInk()
        {
            Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();
            ink.CreateStroke(new Point[] { new Point(0, 0), new Point(1000, 500) });
            string isf = Encoding.ASCII.GetString(ink.Save(Microsoft.Ink.PersistenceFormat.Base64InkSerializedFormat)).TrimEnd('\0');
            string xml = "<JournalDocument DefaultPageWidth=\"21590\" DefaultPageHeight=\"27940\">"
                + "<JournalPage Width=\"21590\" Height=\"27940\"><Content>"
                + "<Drawing Left=\"1000\" Top=\"2000\" Width=\"3000\" Height=\"1500\"><InkObject>" + isf + "</InkObject></Drawing>"
                + "</Content></JournalPage></JournalDocument>";

            Document document = Journal.ImportScribble(new MemoryStream(Encoding.UTF8.GetBytes(xml)), null);
            Page page = Assert.Single(document.Pages.ToArray());
            Assert.Equal(1, page.Ink.Strokes.Count);
            Assert.Equal(new Rectangle(1000, 2000, 3000, 1500), page.Ink.Strokes.GetBoundingBox());
        }

        [Fact]
        public void JournalXmlImportSlantsItalicInkWordsSideways()
        {
            Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();
            Microsoft.Ink.Stroke stroke = ink.CreateStroke(new Point[] { new Point(0, 0), new Point(1000, 500) });
            stroke.DrawingAttributes.ExtendedProperties.Add(new Guid("{05253B51-49C6-4a04-8993-64DD9ABD842A}"), new byte[] { 1 });
            string isf = Encoding.ASCII.GetString(ink.Save(Microsoft.Ink.PersistenceFormat.Base64InkSerializedFormat)).TrimEnd('\0');
            string xml = "<JournalDocument DefaultPageWidth=\"21590\" DefaultPageHeight=\"27940\">"
                + "<JournalPage Width=\"21590\" Height=\"27940\"><Content>"
                + "<InkWord Left=\"1000\" Top=\"2000\" Width=\"3000\" Height=\"1500\"><InkObject>" + isf + "</InkObject></InkWord>"
                + "</Content></JournalPage></JournalDocument>";

            Document document = Journal.ImportScribble(new MemoryStream(Encoding.UTF8.GetBytes(xml)), null);
            Rectangle box = Assert.Single(document.Pages.ToArray()).Ink.Strokes.GetBoundingBox();
            Assert.InRange(box.Height, 1500 - 2, 1500 + 2);
            Assert.NotInRange(box.Width, 3000 - 2, 3000 + 2);
        }
    }
}
