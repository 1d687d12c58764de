using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Security;
using System.Runtime.ConstrainedExecution;
using Microsoft.Win32.SafeHandles;
using System.Runtime.InteropServices;

namespace Garviria.Spitfile
{
	/// <summary>
	/// Reads and writes datafiles.
	/// 
	/// To make changes to a datafile, write the entire file out to a temporary.
	/// Done successfully, the temporary replaces the old file.
	/// 
	/// This is so that the current file is never in a corrupt state.
	/// </summary>
	internal class DataFile
	{
		private const	string	SendOKExtension = ".send";
		private const	string	SwapOKExtension = ".swap";
		/// <summary>
		/// Size of the scratch buffer CopyStream uses; each read asks for at most this many bytes.
		/// </summary>
		internal	const   int		BufferBytes		= 4096;

		private const	uint	FO_MOVE					= 1;
		private const	uint	FO_COPY					= 2;
		private const	uint	FO_DELETE				= 3;
		private const	int		FOF_RENAMEONCOLLISION	= 0x0008;
		private const	int		FOF_NOCONFIRMATION		= 0x0010;
		private const	int		FOF_ALLOWUNDO			= 0x0040;
		private const	int		FOF_NOCONFIRMMKDIR		= 0x0200;

		#region static part

		private static object			sRemovalMonitor		= new object();
		private static string           OrphanedFileListFolder = Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"Garviria\Spitfile");
		private	const  string			OrphanedFileListFile = "PendingDeletes.csv";
		private static WriteThroughListFile sOrphanedFileList = null;
		private static Thread			sRemovalThread;

		/// <summary>
		/// Synchronize access to a datafile by multiple processes.
		/// </summary>
		/// <param name="filename">Filename that needs to be synchronized.</param>
		/// <returns>A windows mutex (of process-global scope) specific to the given file.</returns>
		private static Mutex FileAccessMutex(string filename)
		{
			// The mutex name is built from the path with ':', '\' and '/' all turned into '_', so
			// two paths that differ only in those characters share one mutex.
			filename = filename.Replace(':', '_');	// Since a ':' is not valid as part of a object-name
			filename = filename.Replace(Path.DirectorySeparatorChar, '_');	// Since a '\' is not valid as part of a object-name
			filename = filename.Replace(Path.AltDirectorySeparatorChar, '_');	// Since a '/' is not valid as part of a object-name

			// Local = process specific
			string mutexName = @"Local\FileSwapMutex+" + Path.GetDirectoryName(filename) + Path.GetFileName(filename);
			// Opens the existing mutex of that name or creates it, initially unowned; every
			// process that asks about the same file in the same session gets the same kernel
			// object.
			return new Mutex(false, mutexName);
		}

		private static void ValidateFilename(string filename)
		{
			// The ordinal suffix check keeps callers from naming a datafile whose marker or send
			// copy would collide with the names this class derives from it.
			if (filename.EndsWith(SwapOKExtension) || filename.EndsWith(SendOKExtension))
			{
				throw new ArgumentException(string.Format("The specified filename ({0})"
					+ " is not valid for Garviria data files.  The filename cannot end in .swap,"
					+ " or .send.  These extensions are reserved for internal use.", filename),
					"filename");
			}
		}

		/// <summary>
		/// pFrom is a double-null-terminated list, so the appended '\0' plus the marshaller's own
		/// terminator ends the list after one path; the same holds for pTo below.
		/// </summary>
		public static bool RecycleFileOrFolder(string path)
		{
			Win32.SHFILEOPSTRUCT	op = new Win32.SHFILEOPSTRUCT();
			op.wFunc = FO_DELETE;
			op.pFrom = path + '\0';
			// FOF_ALLOWUNDO sends the item to the Recycle Bin; FOF_NOCONFIRMATION suppresses the
			// shell's confirmation prompt.
			op.fFlags = FOF_ALLOWUNDO | FOF_NOCONFIRMATION;
			return Win32.SHFileOperation(ref op) == 0;
		}
		public static bool PurgeFileOrFolder(string path)
		{
			Win32.SHFILEOPSTRUCT	op = new Win32.SHFILEOPSTRUCT();
			op.wFunc = FO_DELETE;
			op.pFrom = path + '\0';
			op.fFlags = FOF_NOCONFIRMATION;
			return Win32.SHFileOperation(ref op) == 0;
		}
		public static bool CopyFileOrFolder(string path, string newPath)
		{
			Win32.SHFILEOPSTRUCT	op = new Win32.SHFILEOPSTRUCT();
			op.wFunc = FO_COPY;
			op.pFrom = path + '\0';
			op.pTo = newPath + '\0';
			// FOF_RENAMEONCOLLISION gives the copy a new name when newPath already exists instead
			// of overwriting it.
			op.fFlags = FOF_NOCONFIRMMKDIR | FOF_RENAMEONCOLLISION;
			return Win32.SHFileOperation(ref op) == 0;
		}
		public static bool MoveFileOrFolder(string path, string newPath)
		{
			Win32.SHFILEOPSTRUCT	op = new Win32.SHFILEOPSTRUCT();
			op.wFunc = FO_MOVE;
			op.pFrom = path + '\0';
			op.pTo = newPath + '\0';
			op.fFlags = FOF_NOCONFIRMMKDIR | FOF_RENAMEONCOLLISION;
			return Win32.SHFileOperation(ref op) == 0;
		}
		/// <summary>
		/// This will replace the destination with the source, but leave a remnant .SWAP file
		/// if the destination cannot be deleted before a recovery swap is done.
		/// </summary>
		public static void Update(string destination, string source)
		{
			// Only the destination name is checked; the source may be any path.
			ValidateFilename(destination);

			// Holds the per-file mutex for the whole swap, so OpenForRead in another process never
			// sees the gap between delete and move.
			using (Mutex fileLock = FileAccessMutex(destination))
			{
				// The named mutex is recursive for its owning thread, which lets OpenForRead call
				// Update while already holding it.
				fileLock.WaitOne();
				try
				{
					//file empty, so mark file as potentially in need of repair (recovery)
					using (FileStream recoveryFlag = new FileStream(destination + SwapOKExtension, FileMode.Create, FileAccess.Write, FileShare.None))
					{
						// Retries every 100 ms with no limit while the old file is in use or the
						// move fails with IOException other than a missing source; other exceptions
						// leave the loop and the .swap marker stays on disk.
						while(true)
						{
							try
							{
								// All prepped, now update the actual file.
								File.Delete(destination);
							}
							catch (IOException)
							{
								Thread.Sleep(100);
								continue;
							}
							try
							{
								File.Move(source, destination);
							}
							catch (FileNotFoundException)
							{
								throw;
							}
							catch (IOException)
							{
								Thread.Sleep(100);
								continue;
							}
							break;
						}
					}
					// Removed only after the move succeeded; a leftover .swap marker is what
					// OpenForRead later looks for before reading.
					File.Delete(destination + SwapOKExtension);
				}
				finally
				{
					fileLock.ReleaseMutex();
				}
			}
		}

		#region opening streams
		/// <summary>
		/// Opens a datafile for reading.
		/// </summary>
		/// <param name="filename">Name of the datafile to read.</param>
		/// <returns>Null if the file does not exist, or an input stream pointing to the orignal data.</returns>
		/// <exception cref="SecurityException">Caller does not have permission to read a datafile.</exception>
		/// <exception cref="PlatformNotSupportedException">Platform is not NT based.</exception>
		/// <exception cref="IOException">Error opening file.</exception>
		public static Stream OpenForRead(string filename)
		{
			ValidateFilename(filename);
			using (Mutex	fileLock = FileAccessMutex(filename))
			{
				fileLock.WaitOne();
				try
				{
					// A .swap marker together with a .new file is taken as an interrupted swap, so
					// the swap is finished before the read.
					if (File.Exists(filename + SwapOKExtension) && File.Exists(filename + ".new"))
					{
						Update(filename, filename+".new");
					}
					if (!File.Exists(filename))
					{
						return null;
					}
					// Gives up after 51 failed opens, about five seconds of 100 ms waits,
					// rethrowing the last IOException.
					for(int retry=0;;++retry)
					{
						try
						{
							// The stream is returned after the mutex is released; FileShare.Read
							// still blocks File.Delete in Update until this reader closes it.
							return new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);
						}
						catch (IOException ioe)
						{
							Trace.WriteLine(ioe.ToString());
							System.Threading.Thread.Sleep(100);
							if (retry >= 50)
							{
								throw;
							}
						}
					}
				}
				finally
				{
					fileLock.ReleaseMutex();
				}
			}
		}

		/// <summary>
		/// Opens a data file for update
		/// </summary>
		/// <param name="filename">Name of the datafile to update.</param>
		/// <returns>Input/Output stream pointing to a temporary copy of the file.  When Close'd, the file is automatically updated.
		/// </returns>
		/// <exception cref="SecurityException">Caller does not have permission to read/write a datafile.</exception>
		/// <exception cref="PlatformNotSupportedException">Platform is not NT based.</exception>
		/// <exception cref="IOException">Error opening file.</exception>
		public static NewFile OpenForUpdate(string filename)
		{
			ValidateFilename(filename);

			return new NewFile(filename);
		}

		/// <summary>
		/// Open a datafile for send and mark it's locked for update
		/// </summary>
		/// <param name="filename">Name of the datafile to update.</param>
		/// <returns>Input/Output stream pointing to a temporary copy of the file.  When Close'd, the file is automatically updated.
		/// </returns>
		/// <exception cref="SecurityException">Caller does not have permission to read/write a datafile.</exception>
		/// <exception cref="PlatformNotSupportedException">Platform is not NT based.</exception>
		/// <exception cref="IOException">Error opening file.</exception>
		public static SendFile OpenForSend(string filename)
		{
			ValidateFilename(filename);
			try
			{
				// A send copy left by an earlier send is older than the datafile, which takes its
				// place. When the move fails with IOException, the SendFile constructor below still
				// tries to open the .send name and throws if that file does not exist.
				if (File.Exists(filename))
					File.Delete(filename + SendOKExtension);
				File.Move(filename, filename + SendOKExtension);
			}
			catch(IOException)
			{
			}
			return new SendFile(filename + SendOKExtension);
		}
		#endregion

		#region update file

		/// <summary>
		/// Replaces the contents of a file (atomically) if originalContents matches
		/// the current contents of a file.
		/// </summary>
		/// <param name="filename">File to replace</param>
		/// <param name="newData">The new stream to replace filename with.</param>
		public static void Update(string filename, Stream newData)
		{
            ValidateFilename(filename);

			// Disposal of the NewFile runs whether or not Commit is reached, so an exception
			// during the copy still releases the temporary.
			using (NewFile tempFile = OpenForUpdate(filename))
			{
				CopyStream(newData, tempFile);
				tempFile.Commit();
			}
		}

		internal static void CopyStream(Stream source, Stream destination)
		{
			// long.MaxValue copies until the source reports end of stream.
			CopyStream(source, destination, long.MaxValue);
		}
		internal static void CopyStream(Stream source, Stream destination, long bytes)
		{
			byte[] buffer = new byte[BufferBytes];
			while(bytes > 0)
			{
				// The cast to int is safe because the value is never larger than BufferBytes.
				int toRead = (int)Math.Min(bytes, BufferBytes);
				int justRead = source.Read(buffer, 0, toRead);
				// Stops early at end of source, so fewer than the requested bytes may be copied
				// without any error.
				if (justRead <= 0)
				{
					break;
				}
				destination.Write(buffer, 0, justRead);
				bytes -= justRead;
			}
		}
		#endregion

		#region open/remove orphaned file

		/// <remarks>static since removal/opening is synchronized</remarks>
		private static WriteThroughListFile OpenOrphanedFileList()
		{
			// Path.Combine returns the second argument unchanged when it is rooted, so a full
			// folder set by Initialize is used as is.
			string opendir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), OrphanedFileListFolder);
			if(!Directory.Exists(opendir))
				Directory.CreateDirectory(opendir);

			string orphanPath = Path.Combine(opendir, OrphanedFileListFile);
			WriteThroughListFile	orphanedList = new WriteThroughListFile(orphanPath);

			// Entries left over from an earlier run start the background deleter right away.
			if (!orphanedList.IsEmpty)
				StartRemovalThread();

			return orphanedList;
		}

		/// <summary>
		/// Retries every pending entry about once a second and ends the thread once the list is
		/// empty; the lock is not held during the sleep.
		/// </summary>
		private static void RemovalThread()
		{
			while (true)
			{
				lock (sRemovalMonitor)
				{
					ArrayList	removeThese = new ArrayList();
					foreach (DictionaryEntry e in sOrphanedFileList)
					{
						try
						{
							string	deleteThis = (string)e.Value;
							// A purge that fails raises IOException in _Remove, so the entry
							// stays listed for the next pass.
							_Remove(deleteThis);
							removeThese.Add(deleteThis);
						}
						catch(IOException)
						{
						}
					}

					/* Note that we remove them from the File and the Hashtable all at
					 * once.
					 * 
					 * The problem with Remove'ing as we'd throw an exception if we deleted
					 * entries while iterating over them.  The worst-case of iterating twice is
					 * the simpler solution (only two orders of magnitude off and slow about 
					 * the code).
					 */
					sOrphanedFileList.Remove(removeThese);

					if (sOrphanedFileList.IsEmpty)
					{
						// Cleared under the same lock AddRemoveEntry takes, so a later entry
						// always starts a new thread instead of being left behind.
						sRemovalThread = null;
						break;
					}
				}
				System.Threading.Thread.Sleep(1000);
			}
		}

		/// <summary>
		/// Initialize Spitfile components
		/// </summary>
		/// <param name="dataFolder">These files are perishable replicas of datafiles that are open for reading/writing</param>
		public static void Initialize(string dataFolder)
		{
			// Must run before any Remove call that queues an entry, since sOrphanedFileList stays
			// null until then.
			OrphanedFileListFolder = dataFolder;
			lock (sRemovalMonitor)
			{
				sOrphanedFileList = OpenOrphanedFileList();
			}
		}

		private static void StartRemovalThread()
		{
			sRemovalThread = new Thread(new ThreadStart(RemovalThread));
			sRemovalThread.IsBackground = true;
			// Lowest priority and background so cleanup never delays the application or keeps the
			// process alive on exit.
			sRemovalThread.Priority = ThreadPriority.Lowest;
			sRemovalThread.Name = "Locked File Remover";
			sRemovalThread.Start();
		}
		private static void AddRemoveEntry(string entry)
		{
			lock (sRemovalMonitor)
			{
				sOrphanedFileList.Add(entry);
				if (sRemovalThread == null)
				{
					StartRemovalThread();
				}
			}
		}
		private static void _Remove(string fileOrFolder)
		{
			if (Directory.Exists(fileOrFolder))
			{
				if (!PurgeFileOrFolder(fileOrFolder))
				{
					throw new IOException("Could not remove " + fileOrFolder);
				}
			}
			else
			{
				if (File.Exists(fileOrFolder))
				{
					if (!PurgeFileOrFolder(fileOrFolder))
					{
						throw new IOException("Could not remove " + fileOrFolder);
					}
				}
			}
		}
		/// <summary>
		/// Files still locked by another process are recorded in the persistent list and retried by
		/// the background thread.
		/// </summary>
		public static void Remove(string fileOrFolder)
		{
			try
			{
				_Remove(fileOrFolder);
			}
			catch(IOException)
			{
				AddRemoveEntry(fileOrFolder);
			}
		}
		#endregion

		#endregion

        #region sealed  
        /// <summary>
        /// Sending state of the file, a file that is
        /// being sent is still kept available for reading
        /// by any stream that the file is open for.
        /// </summary>
        internal	class	SendFile : FileStream
        {
            private string			fFilename;
            private bool			fDone = false;

            internal SendFile(string filename)
                : base(filename, FileMode.Open, FileAccess.Read, FileShare.None)
            {
                fFilename = filename;
            }

            /// <summary>
            /// When an object is finished sending, call Finished so
            /// the send file is automatically deleted once all locks are off
            /// of it.
            /// </summary>
            public void Finished()
            {
                // The handle is closed before the delete, otherwise this process's own lock would
                // make File.Delete fail.
                Close();
                if (!fDone)
                {
                    // Repeated calls delete only once.
                    File.Delete(fFilename);
                    fDone = true;
                }
            }

        }

        /// <summary>
        /// A text file used to keep track of Spitfile's datafiles that
        /// should be automatically deleted in the future but have other
        /// processes accessing them.
        /// </summary>
        /// <remarks>
        /// All access to this WriteThroughListFile is synched via sRemovalhMonitor
        /// </remarks>
        private class WriteThroughListFile		: IEnumerable, IDisposable
        {
            private string		fFilename;

            private FileStream OpenStream(FileAccess access)
            {
                /*
                 * A synchronized, but persistent list of files to remove.
                 */
                for (int retry = 0; ; ++retry)
                {
                    try
                    {
                        // FileShare.None makes each open an exclusive cross-process lock on the
                        // list file for the duration of one operation.
                        return new FileStream(fFilename, FileMode.OpenOrCreate, access, FileShare.None);
                    }
                    catch (IOException)
                    {
                        // Waits up to about a minute, 600 retries of 100 ms, before letting the
                        // IOException escape.
                        if (retry < 600)
                        {
                            System.Threading.Thread.Sleep(100);
                        }
                        else
                        {
                            throw;
                        }
                    }
                }
            }

            private static Hashtable ReadFile(Stream stream)
            {
                /*
                 * File Format
                 * Each line is, at a minimum, 2 characters.
                 * - If a file exists when read from the file, it's added to the Hashtable.
                 * Any invalid entries REMOVED.
                 */
                Hashtable hash = new Hashtable();
                // The reader is left undisposed because disposing it would close the stream that
                // the caller keeps writing to.
                StreamReader stringReader = new StreamReader(stream);
                while (stringReader.Peek() != -1)
                {
                    string nextFile = stringReader.ReadLine().Trim();
                    // Lines of two characters or fewer, and paths no longer present on disk, are
                    // dropped, so the next Rewrite removes them from the file.
                    if (nextFile != null && (nextFile.Length > 2))
                    {
                        if (File.Exists(nextFile) || Directory.Exists(nextFile))
                        {
                            // Hashtable.Add throws on a duplicate key, so a list file that names
                            // the same path twice makes the read fail with ArgumentException.
                            hash.Add(nextFile, nextFile);
                        }
                    }
                }
                return hash;
            }

            /*
             * There is a performance (and memory) impact to not 
             * loading this next line at the time this class is loaded.
             */
            private Hashtable fHash = new Hashtable();

            public WriteThroughListFile(string listFile)
            {
                fFilename = listFile;

                using (FileStream file = OpenStream(FileAccess.Read))
                {
                    fHash = ReadFile(file);
                }
            }

            public void Add(string entry)
            {
                using (FileStream file = OpenStream(FileAccess.ReadWrite))
                {
                    /*
                     * Re-read fHash on the off-chance that another process modified
                     * the file we're accessing between now and the constructor's call.
                     * 
                     * This will also purge any old entries in the file & clean it up.
                     */
                    fHash = ReadFile(file);

                    /*
                     * Write in text to avoid spitfile binary versioning.
                     */
                    if (!fHash.Contains(entry))
                    {
                        fHash.Add(entry, entry);

                        // Appends only the new line rather than rewriting the whole file.
                        file.Seek(0, SeekOrigin.End);
                        StreamWriter	writing = new StreamWriter(file);
                        writing.WriteLine(entry);
                        writing.Flush();
                        file.Flush();
                    }
                }
            }
            public void Add(IEnumerable enumerable)
            {
                using (FileStream file = OpenStream(FileAccess.ReadWrite))
                {
                    // Re-reads under the exclusive handle so entries added by other processes are
                    // kept.
                    fHash = ReadFile(file);
                    file.Seek(0, SeekOrigin.End);
                    StreamWriter writing = new StreamWriter(file);

                    foreach (string entry in enumerable)
                    {
                        if (!fHash.Contains(entry))
                        {
                            fHash.Add(entry, entry);
                            writing.WriteLine(entry);
                        }
                    }

                    writing.Flush();
                    file.Flush();
                }
            }

            private static void Rewrite(Stream file, IDictionary hash)
            {
                // Truncates first so a shorter list leaves no stale bytes behind.
                file.SetLength(0);
                file.Seek(0, SeekOrigin.Begin);

                StreamWriter rewriting = new StreamWriter(file);
                foreach (DictionaryEntry name in hash)
                {
                    rewriting.WriteLine((string)name.Value);
                }
                rewriting.Flush();
            }

            public void Remove(string entryToRemove)
            {
                using (FileStream file = OpenStream(FileAccess.ReadWrite))
                {
                    // We must reread this file and update it directly.
                    fHash = ReadFile(file);
                    fHash.Remove(entryToRemove);
                    Rewrite(file, fHash);
                    file.Flush();
                }
            }
            public void Remove(IEnumerable enumerable)
            {
                using (FileStream file = OpenStream(FileAccess.ReadWrite))
                {
                    // Works from the in-memory table without re-reading the file, so the rewrite
                    // drops any entries another process has added since the last read.
                    foreach (string removeThis in enumerable)
                    {
                        fHash.Remove(removeThis);
                    }
                    Rewrite(file, fHash);
                    file.Flush();
                }
            }

            public bool	IsEmpty
            {
                get
                {
                    return fHash.Count == 0;
                }
            }

            #region IEnumerable Members

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return fHash.GetEnumerator();
            }

            #endregion
            #region IDisposable Members

            public void Dispose()
            {
                // Nothing to do.  We always close the file after we're done with it.
            }

            #endregion
        }
        #endregion
    }
}
