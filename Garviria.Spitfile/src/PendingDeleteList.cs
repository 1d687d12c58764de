/*
 * Keeps a list of paths to delete, one per line, in a file held open exclusively, and hands them
 * to DataFile.Remove on demand. New paths are appended after any lines left by earlier instances.
 */
using System;
using System.IO;

namespace Garviria.Spitfile
{
    internal class PendingDeleteList : IDisposable
    {
        private string		fListFilePath;
        private FileStream	fListFile;
        public PendingDeleteList(string listFilePath)
        {
            fListFilePath = listFilePath;
            fListFile = new FileStream(listFilePath,
                            FileMode.OpenOrCreate,
                            FileAccess.ReadWrite,
                            FileShare.None);
            fListFile.Seek(0, SeekOrigin.End);
            fWriter = new StreamWriter(fListFile);
        }

        StreamWriter fWriter;

        /// <summary>
        /// May stay buffered in fWriter until Flush or Dispose.
        /// </summary>
        public void		MarkForDelete(string fileOrFolder)
        {
            fWriter.WriteLine(fileOrFolder);
        }
        public void		Flush()
        {
            fWriter.Flush();
            fListFile.Flush();
        }
        /// <summary>
        /// Reads from the start, so lines from earlier instances are removed too. Afterwards the
        /// list file is deleted, and the nulled fields make later calls here and to Dispose do
        /// nothing.
        /// </summary>
        public void		BeginDeletion()
        {
            if (fListFile != null)
            {
                fListFile.Seek(0, SeekOrigin.Begin);
                StreamReader reader = new StreamReader(fListFile);
                while (reader.Peek() != -1)
                {
                    string	pathToDelete = reader.ReadLine();
                    DataFile.Remove(pathToDelete);
                }
                fListFile.Close();
                File.Delete(fListFilePath);
                fWriter = null;
                fListFile = null;
            }
        }
        /// <summary>
        /// Unlike BeginDeletion, leaves the list file on disk for a later instance.
        /// </summary>
        public void		Dispose()
        {
            if (fListFile != null)
            {
                Flush();
                fListFile.Close();
                fListFile = null;
            }
        }
    }
}
