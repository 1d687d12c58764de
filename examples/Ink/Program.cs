using System;
using System.IO;
using System.Windows.Forms;
using Garviria.Ink;
using Garviria.Ink.Converters;
using Garviria.Ink.Scribble;

namespace Ink.Example
{
    /// <summary>
    /// InkExample.exe note-file: the note in a NoteBox, saved on close.
    /// InkExample.exe input output: input (.txt .rtf .xml Journal .spl print job .isf .emf .png .bmp .jpg .gif)
    /// converted to output (.txt .rtf .mht .isf .png; .isf and .png take the first page).
    /// </summary>
    static class Program
    {
        static readonly System.Drawing.Size Letter = new System.Drawing.Size(21590, 27940);

        [STAThread]
        static int Main(string[] args)
        {
            if (args.Length == 1)
            {
                Form form = new Form();
                form.Text = Path.GetFileName(args[0]);
                form.ClientSize = new System.Drawing.Size(640, 480);
                Garviria.Ink.Note.NoteBox box = new Garviria.Ink.Note.NoteBox();
                box.Dock = DockStyle.Fill;
                form.Controls.Add(box);
                if (File.Exists(args[0]))
                    box.DocumentData = File.ReadAllText(args[0]);
                form.FormClosing += delegate { File.WriteAllText(args[0], box.DocumentData); };
                Application.Run(form);
                return 0;
            }
            if (args.Length != 2)
            {
                Console.Error.WriteLine("usage: InkExample note-file | InkExample input output");
                return 2;
            }
            Document document;
            using (Stream input = File.OpenRead(args[0]))
                document = Import(input, Path.GetExtension(args[0]).ToLowerInvariant());
            using (Stream output = File.Create(args[1]))
                Export(document, output, Path.GetExtension(args[1]).ToLowerInvariant());
            return 0;
        }

        static Document Import(Stream input, string extension)
        {
            switch (extension)
            {
                case ".txt": return PlainText.ImportScribble(input, Letter, null);
                case ".rtf": return RichText.ImportScribble(input, Letter, null);
                case ".xml": return Journal.ImportScribble(input, null);
                case ".spl": return PrintJob.ImportScribble(input, null);
            }
            Document document = new Document();
            Page page = new Page(document, new Stationery());
            document.Pages.Add(page);
            switch (extension)
            {
                case ".isf": Isf.ImportPage(page, input, null); break;
                case ".emf": page.IBinder = Image.ImportEmf(new BinaryReader(input).ReadBytes((int)input.Length), null); break;
                case ".png": case ".bmp": case ".jpg": case ".gif": Image.ImportPage(page, input, null); break;
                default: throw new ArgumentException("no converter reads " + extension);
            }
            page.UpdateSize();
            return document;
        }

        static void Export(Document document, Stream output, string extension)
        {
            switch (extension)
            {
                case ".txt": PlainText.ExportScribble(document, output); break;
                case ".rtf": RichText.ExportScribble(document, output); break;
                case ".mht": Mhtml.ExportScribble(document, output); break;
                case ".isf": Isf.ExportPage(document, 0, output); break;
                case ".png": Image.ExportPage(document, 0, output); break;
                default: throw new ArgumentException("no converter writes " + extension);
            }
        }
    }
}
