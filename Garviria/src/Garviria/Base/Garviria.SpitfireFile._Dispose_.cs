/*
 * Builds SpitfireFile objects and tears them down, and reports their file-format versions. It also
 * runs one background callback and declares the exceptions for files that fail to open. The
 * constructor allocates a native reader-writer lock, sets every background-activity flag to false
 * and reads the index delay from application settings. Dispose() and Dispose(bool) both go through
 * an interlocked flag, so Close runs on the first call only. BackgroundFreeStreamCallback guards
 * its work with its own interlocked flag and resets that flag in a finally block.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;

using Garviria.Base;
using Garviria.Data;

namespace Garviria.Base
{
   [SuppressUnmanagedCodeSecurityAttribute]
   public partial class SpitfireFile: IDisposable
   {
      /// <summary>
      /// Each nested exception below formats the given filename into its message and keeps it
      /// unchanged for the Filename property, so a handler can tell which file failed by catching
      /// the specific type.
      /// </summary>
      public class FileNotFoundException: System.ApplicationException
      {
         public FileNotFoundException(string filename): base(String.Format("The specified file ({0}) could not be found!", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      /// <summary>
      /// Unlike FileNotFoundException, the message adds a second line that asks the user to insert
      /// removable media or connect to the network.
      /// </summary>
      public class PathNotFoundException: System.ApplicationException
      {
         public PathNotFoundException(string filename): base(String.Format(
            "The specified file ({0}) could not be found.\r\nIf this is a removeable media, removeable drive, or a network, please insert the media or drive or connect to the network.", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      public class FileAlreadyOpenException: System.ApplicationException
      {
         public FileAlreadyOpenException(string filename): base(String.Format("The specified file ({0}) could not be opened because it is already in use by another appliation!", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      public class IncorrectFileTypeException: System.ApplicationException
      {
         public IncorrectFileTypeException(string filename): base(String.Format("The specified file ({0}) could not be opened because it is not a recognized format!", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      public class UpgradeRequiredException: System.ApplicationException
      {
         public UpgradeRequiredException(string filename): base(String.Format("The specified file ({0}) could not be opened because it needs to be upgraded!", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      /// <summary>
      /// UpgradeRequiredException and FormatTooNewException separate the two directions of a
      /// version mismatch, so a handler can respond to each one differently.
      /// </summary>
      public class FormatTooNewException: System.ApplicationException
      {
         public FormatTooNewException(string filename): base(String.Format("The specified file ({0}) could not be opened because it was created by a more recent version of the program.  You must use that version or a newer one to open this file!", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      public class CredentialsRequiredException: System.ApplicationException
      {
         public CredentialsRequiredException(string filename): base(String.Format("The specified file ({0}) could not be opened because no credentials were specified.", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      /// <summary>
      /// CredentialsRequiredException covers a missing password and this type covers a wrong one,
      /// so a handler can tell the two cases apart.
      /// </summary>
      public class InvalidCredentialsException: System.ApplicationException
      {
         public InvalidCredentialsException(string filename): base(String.Format("The specified file ({0}) could not be opened because an incorrect password was specified.", filename))
         {
            fFilename = filename;
         }
         
         public string Filename
         {
            get
            {
               return fFilename;
            }
         }
         
         private string fFilename;
      }

      public unsafe SpitfireFile()
      {
         // Raw storage for the lock. If CWxReaderWriterLock_ctor throws, bConstructed is still
         // false, and the finally block frees this storage with delete.
         CWxReaderWriterLock* pLock = (CWxReaderWriterLock*)Module.@new(828u, 0);
         bool bConstructed = false;
         CWxReaderWriterLock* pConstructedLock = null;
         try
         {
            // If the allocation returned null, the native constructor is skipped, and
            // pConstructedLock stays null, and so does m_pUnownedStreamLock.
            if (pLock != null)
            {
               pConstructedLock = Module.CWxReaderWriterLock_ctor(pLock);
            }
            bConstructed = true;
         }
         finally
         {
            if (!bConstructed)
            {
               Module.delete((void*)pLock, 0);
            }
         }

         // The reader-writer lock is stored through the CWxWaitObject pointer type.
         m_pUnownedStreamLock = (CWxWaitObject *)pConstructedLock;

         m_bTransactionOpen = false;
         
         // 0 means not yet disposed. Dispose(bool) moves it to 1 exactly once.
         m_bDisposed = 0;
         
         m_pDatabaseHash = new Hashtable();
         
         m_pIndexesCreatedTypesHash = new Hashtable();
         
         m_bBackgroundIndexingInProgress.Value = false;

         m_bBackgroundCommitInProgress.Value = false;

         m_bBackgroundFlushInProgress.Value = false;
         
         m_bBackgroundFreeStreamInProgress.Value = false;
         
         // A new file object defaults to read-only.
         m_bReadOnly = true;
         
         m_bLeftoverProcessed = false;
         
         m_bLastNotifyDirty = false;
         
         // A fixed early timestamp serves as the last-commit time until a commit sets a real one.
         m_dtLastCommit = new DateTime(1970, 1, 1, 0, 0, 0);
         
         // In development mode the construction stack is saved for the not-disposed report in
         // Dispose(bool), and finalization stays enabled. In any other mode the object is taken
         // off the finalization queue at once, so no finalizer runs for it.
         if (SdkDiagnostics.InDevelopmentMode)
         {
            m_pStackTrace = new StackTrace();
         }
         else
         {
            GC.SuppressFinalize(this);
         }

         // With no setting the delay is 15 seconds. A value such as "30" is parsed with the
         // invariant culture to 30. Non-numeric text makes int.Parse throw, and construction
         // fails.
         string val = ConfigurationSettings.AppSettings["Spitfire:IndexDelaySeconds"];
         m_nIndexDelaySeconds = val != null ? int.Parse(val, CultureInfo.InvariantCulture) : 15;
      }

      
      // implements SpitfireFile::Version
      public unsafe uint Version
      {
         get
         {
            // Reads the first int at the connector's address and passes it to
            // GetFileFormatVersion. m_pDocumentQueueConnector must point at a live connector, and
            // the constructor does not set it.
            return Module.GetFileFormatVersion(*(int *)this.m_pDocumentQueueConnector);
         }
      }


      public static uint Version2005Beta
      {
         get
         {
            return 0x30004;
         }
      }

      public static uint VersionInitial2005Release
      {
         get
         {
            return 0x30005;
         }
      }
      
      public static uint VersionLatest
      {
         get
         {
            // Returns the initial-release value, so VersionLatest is currently 0x30005.
            return VersionInitial2005Release;
         }
      }

      //Implements SpitfireFile::BackgroundFreeStreamCallback
      public void BackgroundFreeStreamCallback(InterlockedBool stop, ref bool pDataProcessed)
      {
         // Work runs only when the file is not shut down and CompareExchange returns false. The
         // finally block puts the flag back to false even if FreeStreamIfNeeded throws, so a later
         // callback is not blocked for good.
         if (!m_bShutdown && !m_bBackgroundFreeStreamInProgress.CompareExchange(true, false))
         {
            try
            {
               if (Module.FreeStreamIfNeeded())
               {
                  // pDataProcessed is only ever set to true here. A caller that starts it as false
                  // can therefore tell whether FreeStreamIfNeeded reported work.
                  pDataProcessed = true;
               }
            }
            finally
            {
               m_bBackgroundFreeStreamInProgress.Value = false;
            }
         }
         return;
      }

      //Implements SpitfireFile::Dispose
      public virtual void Dispose()
      {
         Dispose(true);
      }
      
      //Implements SpitfireFile::Dispose
      public void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
      {
         // When disposing is false in development mode, the report includes the stack captured in
         // the constructor. That stack exists only in that mode.
         if (!disposing && SdkDiagnostics.InDevelopmentMode)
         {
            SdkDiagnostics.Fail(System.String.Format("SpitfireFile was not disposed, stack at construction was:\n{0}", m_pStackTrace.ToString()));
         }
         // The interlocked swap from 0 to 1 succeeds for one caller only, so repeated or
         // concurrent Dispose calls run Close once.
         if (Interlocked.CompareExchange(ref m_bDisposed, 1, 0) == 0)
         {
            Close();
         }
         if (disposing)
         {
            GC.SuppressFinalize(this);
         }
      }
      
      public Database OpenDatabase(string pDatabaseIdentifier, Database pTrashDatabase)
      {
         // The second argument is true exactly when a trash database is passed.
         Database pDatabase = OpenDataStore(pDatabaseIdentifier, pTrashDatabase != null);
         // Pairs the opened database with the trash database. The DataStore reference is not kept,
         // so only the effects of its constructor count here.
         new DataStore(pDatabase as IDatabase, pTrashDatabase);
         return pDatabase;
      }
      unsafe CSpitfireConnector *m_pDocumentQueueConnector;
      /// <summary>
      /// Holds the reader-writer lock allocated in the constructor, or null if that allocation
      /// failed.
      /// </summary>
      unsafe CWxWaitObject *m_pUnownedStreamLock;
      Database m_pUserDatabase;
      Hashtable m_pDatabaseHash;
      Hashtable m_pIndexesCreatedTypesHash;
      /// <summary>
      /// Each background flag starts false. BackgroundFreeStreamCallback uses the free-stream flag
      /// as its guard.
      /// </summary>
      InterlockedBool m_bBackgroundIndexingInProgress;
      InterlockedBool m_bBackgroundCommitInProgress;
      InterlockedBool m_bBackgroundFlushInProgress;
      InterlockedBool m_bBackgroundFreeStreamInProgress;
      string m_pFilename;
      bool m_bImportExport;
      bool m_bReadOnly;
      bool m_bTransactionOpen;
      DateTime m_StartupDateTime;
      bool m_bShutdown;
      Guid m_databaseId;
      StackTrace m_pStackTrace;
      /// <summary>
      /// Declared as an int rather than a bool so that Interlocked.CompareExchange can switch it
      /// from 0 to 1.
      /// </summary>
      int m_bDisposed;
      /// <summary>
      /// Seconds read from the Spitfire:IndexDelaySeconds setting, or 15 when that setting is
      /// absent.
      /// </summary>
      int m_nIndexDelaySeconds;
      bool m_bLeftoverProcessed;
      bool m_bLastNotifyDirty;
      DateTime m_dtLastCommit;
      /// <summary>
      /// Created once when the type is initialized and shared by all instances.
      /// </summary>
      static WxLibrary sm_Library = new WxLibrary();
   }
}
