/*
 * Turns raw FileSystemWatcher notifications for one folder into debounced Created, Updated and
 * Deleted events that carry bare file names. Each handler appends an EventInfo to fQueuedEvents
 * under lock(this) and arms a one-shot 250 ms thread-pool wait. A rename appends two entries and
 * arms two waits, so queued entries and armed callbacks stay one-to-one. Each EventTimerCallback
 * takes the head of the queue, which may not be the entry that armed it, merges or cancels it
 * against later entries for the same name, and raises at most one event under fNotifyLock; Flush
 * and Dispose poll until the queue drains.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Threading;

namespace Garviria.Spitfile
{
    /// <summary>
    /// Watches a folder for file changes.  The 1st event of a file is dropped
    /// if a later event on the same file comes in shortly afterwards.
    /// </summary>
    public class FolderFileWatcher : IDisposable
    {
        private string                          fFolderPath;
        private FileSystemWatcher               fWatcher;
        /// <summary>
        /// FIFO shared by the watcher handlers and the timer callbacks, guarded by lock(this). An
        /// entry whose Type was set to -1 is a cancelled slot that keeps its place, so the entry
        /// count still matches the number of armed callbacks.
        /// </summary>
        private ArrayList                       fQueuedEvents = new ArrayList();
        /// <summary>
        /// A callback holds this across merging and raising so events reach subscribers one at a
        /// time and in queue order; the handlers never take it, so new notifications still queue
        /// while a subscriber runs.
        /// </summary>
        private object                          fNotifyLock = new object();

        /// <summary>
        /// The value (EventType)(-1), outside these three, marks a cancelled entry or decision
        /// throughout EventTimerCallback.
        /// </summary>
        enum EventType
        {
            Created = 0,
            Updated = 1,
            Removed = 2
        }
        /// <summary>
        /// A plain create has no old path, a plain delete has no new path, and an Updated entry
        /// carries the same path in both.
        /// </summary>
        class EventInfo
        {
            public string OldFullPath;
            public string NewFullPath;
            public EventType Type;

            public override bool Equals(object obj)
            {
                if (!(obj is EventInfo))
                    return false;
                EventInfo compareMe = obj as EventInfo;
                return OldFullPath == compareMe.OldFullPath && NewFullPath == compareMe.NewFullPath && Type == compareMe.Type;
            }
            /// <summary>
            /// The new path's hash is shifted both ways before the XOR because with equal paths, as
            /// in an Updated entry, a plain XOR of both hashes would leave only the Type's hash.
            /// </summary>
            public override int GetHashCode()
            {
                return Type.GetHashCode() ^ OldFullPath.GetHashCode() ^ ((NewFullPath.GetHashCode() << 16) | (NewFullPath.GetHashCode() >> 16));
            }
        }

        public static TraceSwitch TraceSwitch
        {
            get
            {
                return sTraceSwitch;
            }
        }
        /// <summary>
        /// Only the Verbose level turns on the per-event trace lines and the cancellation messages.
        /// </summary>
        private static TraceSwitch sTraceSwitch = new TraceSwitch("FileWatcher", "Trace FileWatcher Events");

        public FolderFileWatcher(string folderPath, string filter)
        {
            fFolderPath = folderPath;
            // Under Mono the inotify watcher loses a file that arrives by a rename from a name outside
            // the filter (the side files); Mono's managed watcher, chosen by this setting, sees it.
            if (Type.GetType("Mono.Runtime") != null)
                Environment.SetEnvironmentVariable("MONO_MANAGED_WATCHER", "1");
            // FileName covers create, delete and rename; LastWrite and CreationTime changes arrive
            // as Changed; subfolders are ignored.
            fWatcher = new FileSystemWatcher(folderPath, filter);
            fWatcher.NotifyFilter = NotifyFilters.LastWrite | NotifyFilters.FileName | NotifyFilters.CreationTime;
            fWatcher.IncludeSubdirectories = false;
            fWatcher.Created += new FileSystemEventHandler(OnFileCreated);
            fWatcher.Changed += new FileSystemEventHandler(OnFileUpdated);
            fWatcher.Deleted += new FileSystemEventHandler(OnFileDeleted);
            // Renames go to the RenamedEventArgs overload, which queues a Created for the new name
            // and a Removed for the old one.
            fWatcher.Renamed += new RenamedEventHandler(OnFileUpdated);
        }

        public string Path
        {
            get
            {
                return fFolderPath;
            }
        }

        public bool EnableRaisingEvents
        {
            get
            {
                return fWatcher.EnableRaisingEvents;
            }
            set
            {
                fWatcher.EnableRaisingEvents = value;
            }
        }

        private void OnFileCreated(object sender, FileSystemEventArgs e)
        {
            if (TraceSwitch.TraceVerbose)
            {
                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "File {0} created", e.Name));
            }
            // A plain create has no previous name, so the raised Created has a null OldFilename
            // unless a merge supplies one.
            EventInfo queueMe = new EventInfo();
            queueMe.NewFullPath = e.FullPath;
            queueMe.OldFullPath = null;
            queueMe.Type = EventType.Created;
            lock(this)
            {
                fQueuedEvents.Add(queueMe);
                // The ManualResetEvent is never signalled, so the wait always times out after 250
                // ms and runs EventTimerCallback once; the delay lets later notifications for the
                // same file arrive and merge with this one.
                ThreadPool.UnsafeRegisterWaitForSingleObject(
                    new ManualResetEvent(false),
                        new WaitOrTimerCallback(this.EventTimerCallback),
                            null,
                               250,
                                 true);
            }
        }

        private void OnFileDeleted(object sender, FileSystemEventArgs e)
        {
            if (TraceSwitch.TraceVerbose)
            {
                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "File {0} deleted", e.Name));
            }
            EventInfo queueMe = new EventInfo();
            queueMe.NewFullPath = null;
            queueMe.OldFullPath = e.FullPath;
            queueMe.Type = EventType.Removed;
            lock(this)
            {
                fQueuedEvents.Add(queueMe);
                ThreadPool.UnsafeRegisterWaitForSingleObject(
                    new ManualResetEvent(false),
                        new WaitOrTimerCallback(this.EventTimerCallback),
                            null,
                               250,
                                 true);
            }
        }

        /// <summary>
        /// Example: a.txt is created and then written within 250 ms, queuing Created(a.txt) then
        /// Updated(a.txt). The first callback turns the pending Updated into Created and drops its
        /// own entry; the second finds nothing later and raises one Created with OldFilename null.
        /// </summary>
        private void EventTimerCallback(object state, bool timedOut)
        {
            string oldPath = null;
            string fileName = null;
            string curFileName = null;
            // newEvent becomes -1 whenever the head is absorbed by a later entry; cancelEvent only
            // records which later type caused that, for the trace line.
            EventType newEvent = (EventType)(-1);
            EventType cancelEvent = (EventType)(-1);
            lock (fNotifyLock)
            {
                EventInfo cur;
                lock (this)
                {
                    // The queue can't be empty here, since each entry was queued with one armed
                    // callback and each callback removes exactly one entry.
                    cur = (EventInfo)fQueuedEvents[0];
                    fQueuedEvents.RemoveAt(0);

                    newEvent = cur.Type;
                    oldPath = System.IO.Path.GetFileName(cur.OldFullPath);
                    fileName = System.IO.Path.GetFileName(cur.NewFullPath);
                    if (newEvent == (EventType)(-1))
                        return;
                    // Removed entries are matched by their old name and the others by their new
                    // name, as pendingFile is below; names are compared ordinally, so case
                    // matters.
                    curFileName = (newEvent == EventType.Removed) ? oldPath : fileName;

                    for (int i = 0; i < fQueuedEvents.Count; ++i)
                    {
                        EventInfo pending = (EventInfo)fQueuedEvents[i];
                        string pendingFile = System.IO.Path.GetFileName((pending.Type == EventType.Removed) ? pending.OldFullPath : pending.NewFullPath);
                        if (string.CompareOrdinal(curFileName, pendingFile) == 0)
                        {
                            cancelEvent = pending.Type;
                            // Created then Created or Updated collapses into the later entry,
                            // which becomes or stays Created and inherits this old path; Created
                            // then Removed cancels both.
                            if (cur.Type == EventType.Created)
                            {
                                if (pending.Type == EventType.Created)
                                {
                                    newEvent = (EventType)(-1);
                                    pending.OldFullPath = cur.OldFullPath;
                                }
                                else if (pending.Type == EventType.Updated)
                                {
                                    newEvent = (EventType)(-1);
                                    pending.OldFullPath = cur.OldFullPath;
                                    pending.Type = EventType.Created;
                                }
                                else if (pending.Type == EventType.Removed)
                                {
                                    newEvent = (EventType)(-1);
                                    pending.Type = (EventType)(-1);
                                    pending.OldFullPath = null;
                                    pending.NewFullPath = null;
                                }
                            }
                            else if (cur.Type == EventType.Updated && pending.Type != EventType.Created)
                            {
                                if (pending.Type == EventType.Updated)
                                {
                                    newEvent = (EventType)(-1);
                                    pending.OldFullPath = cur.OldFullPath;
                                }
                                else if (pending.Type == EventType.Removed)
                                    newEvent = (EventType)(-1);
                            }
                            // Removed then Created becomes one Updated. Removed then Updated
                            // raises this Removed and makes the later entry a Created with no old
                            // name. Removed then Removed keeps the later one.
                            if (cur.Type == EventType.Removed)
                            {
                                if (pending.Type == EventType.Created)
                                {
                                    newEvent = (EventType)(-1);
                                    pending.Type = EventType.Updated;
                                    pending.OldFullPath = cur.OldFullPath;
                                }
                                else if (pending.Type == EventType.Updated)
                                {
                                    pending.Type = EventType.Created;
                                    pending.OldFullPath = null;
                                }
                                else if (pending.Type == EventType.Removed)
                                {
                                    newEvent = (EventType)(-1);
                                    pending.OldFullPath = cur.OldFullPath;
                                }
                            }
                            break;
                        }
                    }
                    // A surviving Created or Updated is still dropped when any later Removed names
                    // the same file, even if another entry for it came first; that Removed
                    // inherits this old path.
                    if (newEvent == EventType.Created || newEvent == EventType.Updated)
                    {
                        for (int i = 0; i < fQueuedEvents.Count; ++i)
                        {
                            EventInfo pending = (EventInfo)fQueuedEvents[i];
                            if (pending.Type == EventType.Removed &&
                                string.CompareOrdinal(curFileName, System.IO.Path.GetFileName(pending.OldFullPath)) == 0)
                            {
                                newEvent = (EventType)(-1);
                                cancelEvent = pending.Type;
                                pending.OldFullPath = cur.OldFullPath;
                                break;
                            }
                        }
                    }
                }

                // Subscribers get the names captured from the head before any merge, outside
                // lock(this) but inside fNotifyLock; for a plain delete NewFilename is null.
                if (newEvent != (EventType)(-1))
                {
                    switch (newEvent)
                    {
                        case EventType.Created:
                            if (Created != null)
                                Created(this, new FileChangedEventArgs(oldPath, fileName));
                            break;
                        case EventType.Updated:
                            if (Updated != null)
                                Updated(this, new FileChangedEventArgs(oldPath, fileName));
                            break;
                        case EventType.Removed:
                            if (Deleted != null)
                                Deleted(this, new FileChangedEventArgs(oldPath, fileName));
                            break;
                    }
                }
                else if (TraceSwitch.TraceVerbose)
                {
                    Trace.WriteLine(
                        String.Format(
                            CultureInfo.InvariantCulture, 
                            "{0} event on {1} cancelled because of subsequent {2} event", cur.Type, System.IO.Path.GetFileName(cur.OldFullPath), cancelEvent));
                }
            }
        }

        private void OnFileUpdated(object sender, FileSystemEventArgs e)
        {
            if (TraceSwitch.TraceVerbose)
            {
                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "File {0} updated", e.Name));
            }
            // Equal old and new paths let Updated entries match each other by name.
            EventInfo queueMe = new EventInfo();
            queueMe.NewFullPath = e.FullPath;
            queueMe.OldFullPath = e.FullPath;
            queueMe.Type = EventType.Updated;
            lock(this)
            {
                fQueuedEvents.Add(queueMe);
                ThreadPool.UnsafeRegisterWaitForSingleObject(
                    new ManualResetEvent(false),
                        new WaitOrTimerCallback(this.EventTimerCallback),
                            null,
                               250,
                                 true);
            }
        }
        private void OnFileUpdated(object sender, RenamedEventArgs e)
        {
            if (TraceSwitch.TraceVerbose)
            {
                Trace.WriteLine(String.Format(CultureInfo.InvariantCulture, "File {0} renamed to {1}", e.OldName, e.Name));
            }
            // Example: renaming x.tmp to a.dat with nothing else pending raises Created(x.tmp,
            // a.dat) and then Deleted(x.tmp, a.dat).
            EventInfo queueMe = new EventInfo();
            queueMe.NewFullPath = e.FullPath;
            queueMe.OldFullPath = e.OldFullPath;
            queueMe.Type = EventType.Created;
            lock(this)
            {
                fQueuedEvents.Add(queueMe);
                queueMe = new EventInfo();
                queueMe.NewFullPath = e.FullPath;
                queueMe.OldFullPath = e.OldFullPath;
                queueMe.Type = EventType.Removed;
                fQueuedEvents.Add(queueMe);
                ThreadPool.UnsafeRegisterWaitForSingleObject(
                    new ManualResetEvent(false),
                        new WaitOrTimerCallback(this.EventTimerCallback),
                            null,
                                250,
                                    true);
                ThreadPool.UnsafeRegisterWaitForSingleObject(
                    new ManualResetEvent(false),
                        new WaitOrTimerCallback(this.EventTimerCallback),
                            null,
                                250,
                                    true);
            }
        }
        public event FileChangedEvent		Created;
        public event FileChangedEvent		Updated;
        public event FileChangedEvent		Deleted;

        private bool Flushed()
        {
            bool retVal;
            lock (this)
            {
                retVal = fQueuedEvents.Count < 1;
            }
            return retVal;
        }
        /// <summary>
        /// Polls every 100 ms with no timeout, so it also waits while callbacks are raising events
        /// to subscribers.
        /// </summary>
        public void Flush()
        {
            while (!Flushed())
            {
                System.Threading.Thread.Sleep(100);
            }
        }
        #region IDisposable Members

        /// <summary>
        /// The watcher goes first so no new entries arrive; Flush then lets the armed callbacks
        /// drain the queue, so events can still be raised during Dispose.
        /// </summary>
        public void Dispose()
        {
            if (fWatcher != null)
            {
                fWatcher.Dispose();
                fWatcher = null;
            }
            Flush();
        }

        #endregion
    }

    /// <summary>
    /// Holds bare file names, not full paths, and either may be null.
    /// </summary>
    public sealed class FileChangedEventArgs : EventArgs
    {
        private string		fOldFilename;
        private string		fNewFilename;

        internal FileChangedEventArgs(string oldFilename, string newFilename)
        {
            fOldFilename = oldFilename;
            fNewFilename = newFilename;
        }

        public string	OldFilename
        {
            get
            {
                return fOldFilename;
            }
        }

        public string	NewFilename
        {
            get
            {
                return fNewFilename;
            }
        }
    }
}
