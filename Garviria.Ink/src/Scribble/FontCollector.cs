/*
 * Gathers the bytes of temporary font files that an EMF refers to. The constructor loads the
 * metafile from a byte array and keeps the sorted list passed in by the caller. Collect enumerates
 * the metafile's records on a memory device context. For each font-creation record, the callback
 * reads the lowercase face name, and a name ending in ".tmp" has its file in the temp directory
 * read and added, keyed by that name. Dispose releases the metafile.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
using System.Drawing.Imaging;
using System.IO;
using System.Drawing;
using System.Globalization;
using Garviria.Common;

namespace Garviria.Ink.Scribble {
  /// <summary>
  /// Collect fonts used while composing an EMF
  /// </summary>
  internal class FontCollector : IDisposable {
    // EMF
    private Metafile fMetafile;
    private SortedList fFonts;

    public FontCollector(byte [] emfBytes, SortedList fonts) {
      MemoryStream contents = new MemoryStream(emfBytes);
      fMetafile = new Metafile(contents);
      fFonts = fonts;
    }

    public void Collect() {
      Graphics.EnumerateMetafileProc proc = new Graphics.EnumerateMetafileProc(OnEnumMetafileForFonts);
      IntPtr scrnDc = Win32.GetDC(IntPtr.Zero);
      IntPtr memDc = Win32.CreateCompatibleDC(scrnDc);
      // Only the memory context is drawn on, so the screen context is released once the compatible
      // one exists.
      Win32.ReleaseDC(IntPtr.Zero, scrnDc);
      using (Graphics gr = Graphics.FromHdc(memDc)) {
        // libgdiplus can't enumerate a metafile's records: there it is drawn instead.
        try {
        gr.EnumerateMetafile(fMetafile, new Point(0,0), proc);
        } catch (NotImplementedException) { gr.DrawImage(fMetafile, 0, 0); }
      }
      Win32.DeleteDC(memDc);
    }

    public void Dispose() {
      fMetafile.Dispose();
    }

    /// <summary>
    /// Callback for enumerating the records in an EMF
    /// </summary>
    private bool OnEnumMetafileForFonts(EmfPlusRecordType recordType, int flags, int dataSize, IntPtr data, PlayRecordCallback callbackData)
    {
      byte[] dataArray = null;
      
      // Copy the unmanaged record to a managed byte buffer 
      // that can be used by PlayRecord.
      if (data != IntPtr.Zero)
      {
        dataArray = new byte[dataSize];
        Marshal.Copy(data, dataArray, 0, dataSize);
      }
      
      switch (recordType)
      {
        // Reads the record's extended logical font straight from unmanaged memory and lowercases
        // the face name, so names that differ only in case share one key.
        case EmfPlusRecordType.EmfExtCreateFontIndirect: {
            Garviria.Common.Win32.EMREXTCREATEFONTINDIRECT extCreateFontIndirect = (Garviria.Common.Win32.EMREXTCREATEFONTINDIRECT)Marshal.PtrToStructure(data, typeof(Garviria.Common.Win32.EMREXTCREATEFONTINDIRECT));
            string faceName = extCreateFontIndirect.elfw.elfLogFont.lfFaceName.ToLower(CultureInfo.InvariantCulture);
            // Names already in the list are skipped, so a font used by many records is read from
            // disk once.
            if (faceName.EndsWith(".tmp") && fFonts[faceName] == null) {
              byte [] fromTempFile = FromTempFile(faceName);
              if (fromTempFile != null)
                fFonts.Add(faceName, fromTempFile);
            }
          }
          break;
        default:
          break;
      } // end switch
      
      // Each record is replayed after inspection, and returning true keeps the enumeration going
      // through every record.
      fMetafile.PlayRecord(recordType, flags, dataSize, dataArray);
      return true;
    }

    /// <summary>
    /// Looks for the name directly under the system temp directory and returns null when no such
    /// file exists, so the caller adds nothing.
    /// </summary>
    private static byte [] FromTempFile(string fileName) {
      byte [] bytes = null;
      string tempPath = Path.GetTempPath();
      tempPath = Path.Combine(tempPath, fileName);
      if (File.Exists(tempPath)) {
        using (FileStream fs = File.OpenRead(tempPath)) {
          bytes = new byte[fs.Length];
          fs.Read(bytes, 0, bytes.Length);
          fs.Close();
        }
      }
      return bytes;
    }
  }
}
