using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using WebBrowserHost;

namespace Garviria.Html
{
    /// <summary>
    /// The page shown in a browser control, captured as an enhanced metafile. The document draws
    /// itself into a bitmap through IHTMLElementRender; the metafile holds that bitmap in one
    /// StretchDIBits record.
    /// </summary>
    public class Emf
    {
        private Bitmap page;

        public unsafe Emf(WebBrowser webBrowser)
        {
            Size size = webBrowser.ClientSize;
            page = new Bitmap(Math.Max(size.Width, 1), Math.Max(size.Height, 1), PixelFormat.Format32bppRgb);
            IHTMLElementRender render = HostedBrowser.FromPointer((IWebBrowser2*) webBrowser.WebBrowserHandle.ToPointer()).Document;
            using (Graphics graphics = Graphics.FromImage(page))
            {
                IntPtr hdc = graphics.GetHdc();
                try
                {
                    render.DrawToDC(hdc);
                }
                finally
                {
                    graphics.ReleaseHdc(hdc);
                }
            }
        }

        public void Save(string fileName)
        {
            using (FileStream stream = File.Create(fileName))
            {
                Save(stream);
            }
        }

        /// <summary>
        /// Writes the metafile: header, StretchDIBits with the page as a bottom-up 32-bit DIB, end.
        /// </summary>
        public void Save(Stream stream)
        {
            int width = page.Width;
            int height = page.Height;
            int bitsSize = width * height * 4;
            int dibRecordSize = 80 + 40 + bitsSize;
            int headerSize = 108;
            int eofSize = 20;
            // Micrometres per pixel at the bitmap's resolution.
            double micrometres = 25400.0 / page.HorizontalResolution;
            int widthUm = (int) (width * micrometres);
            int heightUm = (int) (height * micrometres);

            BinaryWriter writer = new BinaryWriter(stream);
            // EMR_HEADER: bounds, frame (0.01 mm), signature, version, size, records, handles,
            // no description or palette, reference device in pixels, millimetres and micrometres.
            Write(writer, 1, headerSize, 0, 0, width - 1, height - 1, 0, 0, widthUm / 10 - 1, heightUm / 10 - 1,
                0x464D4520, 0x10000, headerSize + dibRecordSize + eofSize, 3, 1, 0, 0, 0,
                width, height, widthUm / 1000, heightUm / 1000, 0, 0, 0, widthUm, heightUm);
            // EMR_STRETCHDIBITS: bounds, destination and source, where the BITMAPINFO and bits are,
            // DIB_RGB_COLORS, SRCCOPY, destination size; then the BITMAPINFOHEADER.
            Write(writer, 81, dibRecordSize, 0, 0, width - 1, height - 1, 0, 0, 0, 0, width, height,
                80, 40, 120, bitsSize, 0, 0x00CC0020, width, height);
            Write(writer, 40, width, height, 32 << 16 | 1, 0, bitsSize, 0, 0, 0, 0);
            BitmapData data = page.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format32bppRgb);
            try
            {
                byte[] row = new byte[width * 4];
                for (int y = height - 1; y >= 0; y--)
                {
                    System.Runtime.InteropServices.Marshal.Copy(new IntPtr(data.Scan0.ToInt64() + (long) y * data.Stride), row, 0, row.Length);
                    writer.Write(row);
                }
            }
            finally
            {
                page.UnlockBits(data);
            }

            // EMR_EOF
            Write(writer, 14, eofSize, 0, 16, eofSize);
            writer.Flush();
        }

        private static void Write(BinaryWriter writer, params int[] values)
        {
            foreach (int value in values)
            {
                writer.Write(value);
            }
        }
    }
}
