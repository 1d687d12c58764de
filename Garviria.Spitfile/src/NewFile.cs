using System.IO;

namespace Garviria.Spitfile
{
	// The NewFile class is a wrapper around a FileStream that allows updated files to be valid only when closed.
	internal class NewFile: FileStream
	{
		private string fBaseFilename;
		private string fNewFilename;
		private bool fDone;
		
		/// <summary>
		/// Writes go to a side file opened without sharing, so readers never see a partly written
		/// file.
		/// </summary>
		internal NewFile(string filename): base(filename + ".new", FileMode.Create, FileAccess.Write, FileShare.None)
		{
			fNewFilename = filename + ".new";
			fBaseFilename = filename;
		}

		// Closes the base stream, commiting the updated file to be live.
		public void Commit()
		{
			base.Close();
			// fDone makes a second Commit only close the stream, not repeat the update.
			if (!fDone)
			{
				DataFile.Update(fBaseFilename, fNewFilename);
				fDone = true;
			}
		}
	}
}
