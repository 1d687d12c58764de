using System.IO;
using Garviria.Common.Controls;
using Garviria.Ink.Note;
using Microsoft.Ink;

namespace Garviria.Ink.Converters {
	/// <summary>
	/// Static helpers only; the private constructor blocks instances.
	/// </summary>
	public sealed class Isf
	{
		private Isf() {}

    /// <summary>
    /// Returns null when the progress callback asks to cancel at any checkpoint. The callback
    /// returning true means stop.
    /// </summary>
    public static Document ImportNote(Stream stream, ProgressCallback progressCallback)
    {
      Document note = new Document();
      Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();

      if(progressCallback != null && progressCallback(25)) return null;

      // The whole stream is read into one buffer, so the stream must be seekable and shorter than
      // int.MaxValue bytes. A single Read call is assumed to fill the buffer.
      byte[] buffer = new byte[stream.Length];
      stream.Read(buffer, 0, (int) stream.Length);

      if(progressCallback != null && progressCallback(50)) return null;

      ink.Load(buffer);

      if(progressCallback != null && progressCallback(90)) return null;

      // With background analysis running, the ink swap queues the new ink for a full analysis;
      // the wait lets it finish, since stopping drops a result still being worked out.
      note.StartBackgroundAnalysis();
      note.Ink = ink;
      note.WaitForBackgroundAnalysis();
      note.StopBackgroundAnalysis();

      if(progressCallback != null && progressCallback(100)) return null;

      return note;
    }

    public static void ExportNote(Document document, Stream stream)
    {
      Microsoft.Ink.Ink ink = document.Ink;
      byte[] buffer = ink.Save();
      stream.Write(buffer, 0, buffer.Length);
    }

    /// <summary>
    /// Same steps as ImportNote with different progress points, except that the document keeps
    /// its analysis running or stopped as it was; cancelling leaves the page untouched, and the
    /// final 100% report cannot cancel.
    /// </summary>
    public static void ImportPage(Scribble.Page page, Stream stream, ProgressCallback progressCallback)
    {
      Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink();

      if(progressCallback != null && progressCallback(25)) return;

      byte[] buffer = new byte[stream.Length];
      stream.Read(buffer, 0, (int) stream.Length);

      if(progressCallback != null && progressCallback(40)) return;

      ink.Load(buffer);

      if(progressCallback != null && progressCallback(70)) return;

      // The wait analyses the new ink; it starts the document's analysis only when it was not
      // running and stops it again, so a running analysis is left running.
      page.Ink = ink;
      page.Document.WaitForBackgroundAnalysis();

      if(progressCallback != null) progressCallback(100);
    }

    /// <summary>
    /// pageNumber indexes Pages directly, so an out-of-range value throws rather than exporting
    /// nothing.
    /// </summary>
    public static void ExportPage(Garviria.Ink.Scribble.Document document, int pageNumber, Stream stream)
    {
      Microsoft.Ink.Ink ink = document.Pages[pageNumber].Ink;
      byte[] buffer = ink.Save();
      stream.Write(buffer, 0, buffer.Length);
    }
	}
}
