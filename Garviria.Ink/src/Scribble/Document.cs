/*
 * Holds a multi-page ink document, loads and saves it as XML, and keeps each page's recognition up
 * to date on one low-priority background thread. The XML can stand alone or follow a binary
 * package header whose leading bytes hold binder records and an embedded font table. Pages report
 * stroke additions, deletions and moves through the internal stroke methods, which queue jobs and
 * pulse a shared queue. The thread batches consecutive jobs for one page, updates its stroke
 * collections and the page extents, divides the ink, and can run recognition with alternates
 * before handing an element tree back to the page. Jobs carry a batch number so that divide and
 * recognition results made stale by newer strokes are dropped. A manual-reset event marks the
 * thread idle, and a suspension counter makes the thread sleep until callers release it.
 */
using System;
using System.IO;
using System.Globalization;
using System.Threading;
using System.Xml;

using System.Diagnostics;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	public class Document : IDisposable
	{
		/// <summary>
		/// Tag compared against the first four bytes of a file in Load(string); a match, followed
		/// by BinaryVersion, means the file is a package with an XML offset in its header.
		/// Load(Stream, Stream) also accepts it as a binder store tag.
		/// </summary>
		internal const uint BinarySignature = 0xB9DA0213;
		internal const int BinaryVersion = 1;
		
		/// <summary>
		/// Tag that Load(Stream, Stream) accepts as an alternative first word of a binder store;
		/// its version must equal BinderVersion.
		/// </summary>
		internal const uint BinderSignature = 0xB9DA0210;
		internal const int BinderVersion = 1;
		
		/// <summary>
		/// Record tags inside the binder store: EmfSignature starts each image record read by
		/// GetBinder, FontSignature starts the font table read during Load.
		/// </summary>
		internal const uint EmfSignature = 0xB9DA0211;
		internal const uint FontSignature = 0xB9DA0212;
		
		#region fields
		
		private Pages fPages;
		/// <summary>
		/// Non-empty only when the document was loaded from a package file; Save(string) and
		/// Dispose use it to decide whether a binder store exists and whether they own its stream.
		/// </summary>
		private string fFilename = string.Empty;
		
		// For background analysis of Ink elements.
		private RecognizerContext fContext;
		/// <summary>
		/// Cached after the first RecognizerContext read, so the recognizer list is enumerated once
		/// per document.
		/// </summary>
		private Recognizers fRecognizers;
		/// <summary>
		/// Guards the thread's lifecycle fields and the suspension counter. The queue object is a
		/// separate lock and also the monitor the analysis thread waits on.
		/// </summary>
		private object fAnalysisThreadMutex = new object();
		/// <summary>
		/// FIFO of Job objects shared with the analysis thread and the recognizer callback; every
		/// access is under lock(fAnalysisQueue).
		/// </summary>
		private ArrayList fAnalysisQueue;
		private bool fExitAnalysis;
		/// <summary>
		/// True from StartBackgroundAnalysis until StopBackgroundAnalysis; read under
		/// fAnalysisThreadMutex.
		/// </summary>
		private bool fAnalysisRunning;
		/// <summary>
		/// Nesting counter: while it is above zero the analysis thread sleeps in 100 ms steps at
		/// several safe points.
		/// </summary>
		private int fAnalysisSuspended;
		/// <summary>
		/// Signaled when the analysis thread has nothing queued and no divide or recognition in
		/// flight; reset by every enqueue and by Stop.
		/// </summary>
		private ManualResetEvent fAnalysisIdleEvent;
		private Thread fAnalysisThread;
		
		/// <summary>
		/// Holds a date with no time part; the Date setter and Load both strip the time.
		/// </summary>
		private DateTime fDate;
		private string fSource;
		
		// Used to answer Binder requests.
		private Stream fBinderStoreReader;
		/// <summary>
		/// Binder store state: the stream stays open for GetBinder lookups, and fXmlOffset is the
		/// byte position where the package's XML begins.
		/// </summary>
		private int fBinderVersion;
		private uint fXmlOffset;
		/// <summary>
		/// Font name to font bytes, filled from the store's font table and handed to every EmfImage
		/// built by GetBinder.
		/// </summary>
		private SortedList fBinderFonts;
		/// <summary>
		/// One-entry cache keyed by the binder's byte position in the store, so repeated lookups of
		/// the same id skip the read.
		/// </summary>
		private int fCachedBinderId;
		private IBinder fCachedBinder;
		
		#endregion
		
		#region initialization
		
		/// <summary>
		/// Starts with no pages, no recognizer context and the idle event signaled, so
		/// IsAnalysisRunning is false until a stroke job is queued.
		/// </summary>
		public Document()
		{
			fPages = new Pages(this);
			fContext = null;
			fRecognizers = null;
			fAnalysisQueue = new ArrayList();
			fAnalysisRunning = false;
			fAnalysisIdleEvent = new ManualResetEvent(true);
			fAnalysisThread = null;
			fDate = DateTime.Now.Date;
		}
		
		#endregion
		
		#region properties
		
		public Pages Pages
		{
			get { return fPages; }
		}

		public DateTime Date
		{
			get { return fDate; }
			set { fDate = value.Date; }
		}
		
		public string Source
		{
			get { return fSource; }
			set { fSource = value; }
		}

		public bool IsAnalysisRunning
		{
			// A zero-timeout wait tests the event without blocking: unsignaled means queued or
			// in-flight work, even if the thread is stopped.
			get { return (! fAnalysisIdleEvent.WaitOne(0, false)); }
		}

		/// <summary>
		/// Lazily creates a context from the default recognizer. If no default exists and an
		/// InvalidOperationException is thrown, it falls back to the first installed one. With no
		/// recognizers it returns null and tries again on the next read.
		/// </summary>
		public RecognizerContext RecognizerContext
		{
			get
			{
				lock (this)
				{
					if (fContext == null)
					{
						// Determine if we have a recognizer.
						if (fRecognizers == null)
						{
							fRecognizers = new Recognizers();
						}
						
						if ((fRecognizers != null) && (fRecognizers.Count > 0))
						{
							try
							{
								fContext = fRecognizers.GetDefaultRecognizer().CreateRecognizerContext();
							}
							catch (InvalidOperationException)
							{
								fContext = fRecognizers[0].CreateRecognizerContext();
							}
						}
					}
					
					return fContext;
				}
			}
			
			set
			{
				lock (this)
				{
					fContext = value;
				}
			}
		}
		#endregion
		
		#region background analysis methods
		
		/// <summary>
		/// Calls are removed at compile time unless TRACE is defined; when present, output also
		/// depends on the verbose trace level.
		/// </summary>
		[Conditional("TRACE")]
		private void LogVerbose(string message)
		{
			if (Doodle.TraceSwitch.TraceVerbose)
			{
				Trace.WriteLine(message);
			}
		}
		
		/// <summary>
		/// Idempotent: a second call while running does nothing. The thread starts at lowest
		/// priority, so queued work waits for a quiet period (see AnalysisThreadProc). The Started
		/// event is raised while the lifecycle lock is held.
		/// </summary>
		public void StartBackgroundAnalysis()
		{
			lock (fAnalysisThreadMutex)
			{
				if (! fAnalysisRunning)
				{
					fExitAnalysis = false;
					fAnalysisRunning = true;
					fAnalysisSuspended = 0;
					fAnalysisThread = new Thread(new ThreadStart(this.AnalysisThreadProc));
					fAnalysisThread.Name = "Ink Analysis";
					fAnalysisThread.Priority = ThreadPriority.Lowest;
					fAnalysisThread.Start();
					
					if (BackgroundAnalysisStarted != null)
					{
						BackgroundAnalysisStarted(this, new EventArgs());
					}
				}
			}
		}
		
		public void StopBackgroundAnalysis()
		{
			lock (fAnalysisThreadMutex)
			{
				if (fAnalysisRunning)
				{
					fAnalysisRunning = false;
					fAnalysisSuspended = 0;
					// Raising the priority lets the thread leave its lowest-priority quiet-period
					// wait at the next pulse instead of lingering there.
					fAnalysisThread.Priority = ThreadPriority.Normal;
					
					lock (fAnalysisQueue)
					{
						fExitAnalysis = true;
						// Reset before pulsing so IsAnalysisRunning stays true until the thread
						// sets the event on its way out.
						fAnalysisIdleEvent.Reset();
						Monitor.Pulse(fAnalysisQueue);
					}
					
					// Blocks until the thread has disposed its recognizer and divider; the caller
					// must not hold fAnalysisQueue here, or the thread could never take the lock.
					fAnalysisThread.Join();
					fAnalysisThread = null;
					
					if (BackgroundAnalysisStopped != null)
					{
						BackgroundAnalysisStopped(this, new EventArgs());
					}
				}
			}
		}
		
		/// <summary>
		/// Blocks until every queued stroke job and every page's pending analysis has been
		/// processed. If the thread is not running, it is started for the wait and stopped again in
		/// the finally block. Suspension is lifted during the wait, because the thread sleeps while
		/// the counter is positive and would otherwise never go idle.
		/// </summary>
		public void WaitForBackgroundAnalysis()
		{
			LogVerbose("Enter WaitForBackgroundAnalysis.");
			bool started = false;
			int suspended = 0;
			try
			{
				lock (fAnalysisThreadMutex)
				{
					// Determine if any pages have been excluded from background analysis.
					bool excluded = false;
					lock (this)
					{
						foreach (Page page in fPages)
						{
							if (page.AnalysisNeeded)
							{
								excluded = true;
								break;
							}
						}
					}
					
					lock (fAnalysisQueue)
					{
						// Determine if page is analyzed and background thread is not running.
						if ((! excluded) && (! fAnalysisRunning) && (fAnalysisQueue.Count == 0))
						{
							LogVerbose("Leave WaitForBackgroundAnalysis (Nothing to analyze).");
							return;
						}
					}
					
					// Saved count is added back in the finally block rather than assigned, so
					// Suspend/Resume calls made during the wait stay balanced: saved 1, a Resume
					// during the wait leaves -1, and adding 1 restores 0.
					suspended = fAnalysisSuspended;
					fAnalysisSuspended = 0;
				
					if (! fAnalysisRunning)
					{
						started = true;
						LogVerbose("Starting background analysis thread.");
						StartBackgroundAnalysis();
						LogVerbose("Background analysis thread started.");
					}
				
					// Matching the caller's priority ends the lowest-priority quiet-period loop,
					// so the pulse below starts work at once.
					fAnalysisThread.Priority = Thread.CurrentThread.Priority;
				
					// Pass 1: Let the analysis thread finish stroke processing.
					lock (fAnalysisQueue)
					{
						Monitor.Pulse(fAnalysisQueue);
					}
				
					LogVerbose("Waiting for background analysis (Pass 1).");
					fAnalysisIdleEvent.WaitOne();
					LogVerbose("Background analysis complete (Pass 1).");
					
					// Pass 2: Let the analysis thread finish recognition processing.
					lock (this)
					{
						// Pages may queue more stroke jobs here, and each enqueue resets the idle
						// event, so the next wait covers them. If nothing is queued, the event
						// stays set and the wait returns at once.
						foreach (Page page in fPages)
						{
							page.StartBackgroundAnalysis();
						}
					}
            
					LogVerbose("Waiting for background analysis (Pass 2).");
					fAnalysisIdleEvent.WaitOne();
					LogVerbose("Background analysis complete (Pass 2).");
				
					// Back to lowest priority so later edits are again processed only after a
					// quiet period.
					fAnalysisThread.Priority = ThreadPriority.Lowest;
				}
			}
			finally
			{
				if (started)
				{
					LogVerbose("Stopping background analysis thread.");
					StopBackgroundAnalysis();
					LogVerbose("Background analysis thread stopped.");
				}
				
				fAnalysisSuspended += suspended;
			}
			
			LogVerbose("Leave WaitForBackgroundAnalysis.");
		}
		
		/// <summary>
		/// Must be paired with ResumeBackgroundAnalysis; the count is not clamped, so an extra
		/// Resume drives it negative.
		/// </summary>
		internal void SuspendBackgroundAnalysis()
		{
			lock (fAnalysisThreadMutex)
			{
				fAnalysisSuspended++;
			}
		}

		internal void ResumeBackgroundAnalysis()
		{
			lock (fAnalysisThreadMutex)
			{
				fAnalysisSuspended--;
			}
		}
		#endregion
		
		/// <summary>
		/// A missing file leaves the document unchanged. A package file is split in two: the XML
		/// tail is copied into memory and parsed, and the file stream itself, rewound to 0, becomes
		/// the binder store, so it stays open after this method returns.
		/// </summary>
		public void Load(string filename)
		{
			if (! File.Exists(filename))
			{
				return;
			}
			
			// Cleared first so that a plain XML file never looks like a package to Save(string) or
			// Dispose.
			fFilename = string.Empty;
			fXmlOffset = 0;
			Stream strm = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);
			Stream newstrm = null;
			BinaryReader bin = new BinaryReader(strm, System.Text.Encoding.UTF8);
			if (bin.ReadUInt32() == Document.BinarySignature)
			{
				int version = bin.ReadInt32();
				if (version == Document.BinaryVersion)
				{
					// The skipped word is the font table offset, which Load(Stream, Stream) reads
					// again from the same header position.
					bin.ReadUInt32();
					fXmlOffset = bin.ReadUInt32();
					fFilename = filename;
					
					newstrm = strm;
					newstrm.Position = fXmlOffset;
					strm = new MemoryStream();
					byte[] buf = new byte[4096];
					int read;
					while ((read = newstrm.Read(buf, 0, buf.Length)) > 0)
					{
						strm.Write(buf, 0, read);
					}
					// Rewound so the binder store header can be read from the start.
					newstrm.Position = 0;
				}
			}

			strm.Position = 0L;
			this.Load(strm, newstrm);
			// Closes the memory copy for a package, or the file itself for plain XML; the package
			// file stream is kept as the binder store.
			strm.Close();
		}
		
		public void Load(Stream stream)
		{
			Load (stream, null);
		}
		
		/// <summary>
		/// Parses the document XML and, if a binder store is given, reads its header and font
		/// table. Pages from the XML are appended to the existing collection. Only a null or empty
		/// stream clears the pages, and it then leaves exactly one blank page. The whole parse runs
		/// under lock(this), which also guards page enumeration elsewhere.
		/// </summary>
		public void Load(Stream stream, Stream binderStoreReader)
		{
			lock (this)
			{
				if ((stream == null) || (stream.Length == 0))
				{
					Pages.Clear();
					Pages.Add(new Page(this));
					return;
				}
				
				// Sixteen bytes covers the header words read before seeking to the font table.
				if ((binderStoreReader != null) && (binderStoreReader.Length >= 16))
				{
					BinaryReader bin = new BinaryReader(binderStoreReader, System.Text.Encoding.UTF8);
					uint signature = bin.ReadUInt32();
					if ((signature == Document.BinderSignature) ||	// Legacy Binder Storage
						(signature == Document.BinarySignature))	// Document Package
					{
						int version = bin.ReadInt32();
						if (version == Document.BinderVersion)
						{
							fBinderStoreReader = binderStoreReader;
							fBinderVersion = version;
							fBinderFonts = new SortedList();
							
							// Position of the font table; a missing FontSignature there leaves
							// fBinderFonts empty but keeps the store usable for GetBinder.
							uint offset = bin.ReadUInt32();
							
							binderStoreReader.Position = offset;
							signature = bin.ReadUInt32();
							if (signature == Document.FontSignature)
							{
								int count = bin.ReadInt32();
								for (int index = 0; index < count; index++)
								{
									string name = bin.ReadString();
									int length = bin.ReadInt32();
									// A negative length, or one larger than the bytes left, stops
									// the table read and keeps the fonts read so far.
									if ((length < 0) || (length > binderStoreReader.Length - binderStoreReader.Position))
									{
										break;
									}
									byte[] bytes = bin.ReadBytes(length);
									// SortedList.Add throws ArgumentException if two fonts share a
									// name, which aborts the load.
									fBinderFonts.Add(name, bytes);
								}
							}
						}
					}
				}
				
				XmlTextReader reader = new XmlTextReader(stream);
				reader.Namespaces = false;
				// No namespace processing and no resolver, so the root is matched by its plain
				// name and no external entities are fetched.
				reader.XmlResolver = null;
				reader.MoveToContent();
				if (!reader.IsEmptyElement && (reader.Name == "document"))
				{
					while (reader.MoveToNextAttribute())
					{
						switch (reader.Name)
						{
							case "date":
								// Written by Save in the "r" format; the time part is dropped
								// after parsing.
								fDate = DateTime.Parse(reader.Value, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal).Date;
								break;

							case "source":
								fSource = reader.Value;
								break;
						}
					}
					
					reader.MoveToElement();
					reader.Read();
					
					// Collects stationeries in document order; each page is loaded with this list,
					// so the stationeries element must come before the pages, as Save writes it.
					ArrayList stationeries = new ArrayList();
					while (reader.NodeType != XmlNodeType.EndElement)
					{
						if (reader.NodeType == XmlNodeType.Element)
						{
							switch (reader.Name)
							{
								case "stationeries":
									if (! reader.IsEmptyElement)
									{
										reader.Read();
										while (reader.NodeType != XmlNodeType.EndElement)
										{
											if (reader.NodeType == XmlNodeType.Element)
											{
												switch (reader.Name)
												{
													case "stationery":
														Stationery stationery = new Stationery();
														stationery.Load(reader);
														stationeries.Add(stationery);
														break;
														
													default:
														reader.Skip();
														break;
												}
											}
											else
											{
												reader.Skip();
											}
										}
									}
									// Moves past the end tag, or past the element itself when it
									// is empty.
									reader.Read();
									break;
								
								case "page":
									Page page = new Page(this);
									page.Load(reader, stationeries);
									fPages.Add(page);
									break;
								
								default:
									reader.Skip();
									break;
							}
						}
						else
						{
							reader.Skip();
						}
					}
				}
				
				// Consumes the document end tag; unknown elements at any level above were skipped
				// whole.
				reader.Read();
			}
		}
		
		/// <summary>
		/// Writes the XML to a file, keeping the binary prefix when the document came from a
		/// package. Saving to another file copies bytes 0 to fXmlOffset from the open store and
		/// then appends the XML. Saving over the source file overwrites from fXmlOffset and
		/// truncates. A document without a package is written as plain XML.
		/// </summary>
		public void Save(string filename, bool waitForBackgroundAnalysis)
		{
			if ((filename == null) || (filename.Length == 0))
			{
				return;
			}

			bool reopenBinderStore = false;
			// The file is opened below with FileShare.None, which would conflict with the store's
			// read handle on the same file, so the handle is closed now and reopened afterwards.
			if ((filename == fFilename) && (fBinderStoreReader != null))
			{
				fBinderStoreReader.Close();
				fBinderStoreReader = null;
				reopenBinderStore = true;
			}
			
			using (Stream strm = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None))
			{
				if ((fFilename != null) && (fFilename.Length > 0))
				{
					if (fBinderStoreReader != null)
					{
						// Truncated first so a longer existing file leaves no trailing bytes after
						// the copied prefix and the new XML.
						strm.SetLength(0);
						fBinderStoreReader.Position = 0;
						byte[] buf = new byte[4096];
						while (fBinderStoreReader.Position < fXmlOffset)
						{
							int read = fBinderStoreReader.Read(buf, 0,
								(int)Math.Min(buf.Length, fXmlOffset - fBinderStoreReader.Position));
							if (read <= 0)
							{
								break;
							}
							
							strm.Write(buf, 0, read);
						}
						
						this.Save(strm, waitForBackgroundAnalysis, true);
					}
					else
					{
						// The prefix already in the file is kept unchanged; only the XML after
						// fXmlOffset is rewritten, and SetLength drops any longer old tail.
						strm.Position = fXmlOffset;
						this.Save(strm, waitForBackgroundAnalysis, true);
						strm.SetLength(strm.Position);
					}
				}
				else
				{
					this.Save(strm, waitForBackgroundAnalysis, false);
					strm.SetLength(strm.Position);
				}
			}
			
			if (reopenBinderStore)
			{
				fBinderStoreReader = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);
			}
		}
		
		public void Save(Stream stream)
		{
			Save (stream, true);
		}
		
		public bool Save(Stream stream, bool waitForBackgroundAnalysis)
		{
			return Save (stream, waitForBackgroundAnalysis, true);
		}

		/// <summary>
		/// Writes the document XML, optionally after waiting for analysis. Stationeries are written
		/// once each, before the pages that refer to them. Returns true when analysis was still
		/// busy at write time, so some ink may be saved without its latest recognition.
		/// </summary>
		public bool Save(Stream stream, bool waitForBackgroundAnalysis, bool useBinderStore)
		{
			if (waitForBackgroundAnalysis)
			{
				WaitForBackgroundAnalysis();
			}
			
			bool noInkChars = false;
			
			lock (this)
			{
				// Sampled without blocking; with waitForBackgroundAnalysis it is normally false,
				// unless edits arrived after the wait.
				noInkChars = (! fAnalysisIdleEvent.WaitOne(0, false));
				
				XmlTextWriter writer = new XmlTextWriter(stream, System.Text.Encoding.UTF8);
				writer.Formatting = Formatting.Indented;
				writer.WriteStartElement("document");
				writer.WriteAttributeString("xmlns", "http://www.garviria.com/namespace/ink");
				writer.WriteAttributeString("version", "1.0");
				// The invariant "r" format is what Load parses back with DateTime.Parse.
				writer.WriteAttributeString("date", this.Date.Date.ToString("r", CultureInfo.InvariantCulture));
				if ((fSource != null) && (fSource.Length > 0))
				{
					writer.WriteAttributeString("source", fSource);
				}

				// Contains uses Equals, so pages sharing a stationery produce one entry; pages are
				// saved against this list's order.
				ArrayList stationeries = new ArrayList();
				foreach (Page page in fPages)
				{
					if (! stationeries.Contains(page.Stationery))
					{
						stationeries.Add(page.Stationery);
					}
				}
				
				writer.WriteStartElement("stationeries");
				foreach (Stationery stationery in stationeries)
				{
					stationery.Save(writer);
				}
				writer.WriteEndElement();
				
				foreach (Page page in fPages)
				{
					page.Save(writer, stationeries, useBinderStore);
				}
				
				writer.WriteEndElement();
				writer.Flush();
			}
			
			return noInkChars;
		}
		
		public event EventHandler BackgroundAnalysisStarted;
		public event EventHandler BackgroundAnalysisStopped;
		public event PageEventHandler RecognitionChanged;
		public event PageEventHandler SizeChanged;
		public event PageEventHandler StationeryChanged;

		/// <summary>
		/// The two enumerators differ only in the flag passed to DocumentTermEnumerator.
		/// </summary>
		public DocumentTermEnumerator GetTermEnumerator()
		{
			return new DocumentTermEnumerator(this, false);
		}
		
		public DocumentTermEnumerator GetExtendedTermEnumerator()
		{
			return new DocumentTermEnumerator(this, true);
		}
		
		/// <summary>
		/// Reads the running flag under the lifecycle lock; unlike IsAnalysisRunning it ignores
		/// queued work.
		/// </summary>
		internal bool AnalysisRunning
		{
			get
			{
				bool result;
				lock (fAnalysisThreadMutex)
				{
					result = fAnalysisRunning;
				}
				return result;
			}
		}

		#region private analysis types
		
		/// <summary>
		/// Added only adds strokes, Deleting only removes them, and Moved removes the old strokes
		/// and then adds them again.
		/// </summary>
		private enum StrokeJobType
		{
			Added,
			Deleting,
			Moved
		}

		/// <summary>
		/// Queue item base type; the thread tells the kinds apart with is-tests.
		/// </summary>
		private abstract class Job
		{
		}

		private class StrokeJob : Job
		{
			public readonly StrokeJobType Type;
			public readonly AnalysisInfo Analysis;
			public readonly StrokeInfo[] Strokes;
			public readonly Size MinSize;
			
			public StrokeJob(StrokeJobType type, AnalysisInfo analysis, StrokeInfo[] strokes, Size minSize)
			{
				Type = type;
				Analysis = analysis;
				Strokes = strokes;
				MinSize = minSize;
			}
		}
		
		/// <summary>
		/// Queued by the analysis thread itself after a batch of stroke jobs; ignored unless Batch
		/// equals the thread's current batch and a divide is still wanted.
		/// </summary>
		private class DivideJob : Job
		{
			public readonly int Batch;
			
			public DivideJob(int batch)
			{
				Batch = batch;
			}
		}

		/// <summary>
		/// Posted by the recognizer callback; Recognition is null when recognition reported an
		/// error.
		/// </summary>
		private class RecognitionJob : Job
		{
			public readonly RecognitionResult Recognition;
			public readonly int Batch;
			
			public RecognitionJob(RecognitionResult recognition, int batch)
			{
				Recognition = recognition;
				Batch = batch;
			}
		}

		private class RecognitionCustomData
		{
			public readonly AnalysisInfo Analysis;
			public readonly Elements Elements;
			
			public RecognitionCustomData(AnalysisInfo analysis, Elements elements)
			{
				Analysis = analysis;
				Elements = elements;
			}
		}

		/// <summary>
		/// Tree node for DivideAndRecognize: paragraph nodes hold line nodes, and line nodes hold
		/// word nodes.
		/// </summary>
		private class Node
		{
			public DivisionUnit Unit;
			public ArrayList Nodes;
			
			public Node(DivisionUnit unit)
			{
				Unit = unit;
				Nodes = new ArrayList();
			}
		}
		
		#endregion

		/// <summary>
		/// Converts the strokes on the calling thread, queues the job, marks the document busy and
		/// wakes the analysis thread. The two methods below do the same for deletions and moves.
		/// </summary>
		internal void StrokesAdded(AnalysisInfo analysis, Strokes strokes, Size minSize)
		{
			lock (fAnalysisQueue)
			{
				fAnalysisQueue.Add(new StrokeJob(StrokeJobType.Added, analysis, analysis.StrokeInfoFromInkStrokes(strokes), minSize));
				fAnalysisIdleEvent.Reset();
				Monitor.Pulse(fAnalysisQueue);
			}
		}

		internal void StrokesDeleting(AnalysisInfo analysis, Strokes strokes, Size minSize)
		{
			lock (fAnalysisQueue)
			{
				fAnalysisQueue.Add(new StrokeJob(StrokeJobType.Deleting, analysis, analysis.StrokeInfoFromInkStrokes(strokes), minSize));
				fAnalysisIdleEvent.Reset();
				Monitor.Pulse(fAnalysisQueue);
			}
		}

		internal void StrokesMoved(AnalysisInfo analysis, Strokes strokes, Size minSize)
		{
			lock (fAnalysisQueue)
			{
				fAnalysisQueue.Add(new StrokeJob(StrokeJobType.Moved, analysis, analysis.StrokeInfoFromInkStrokes(strokes), minSize));
				fAnalysisIdleEvent.Reset();
				Monitor.Pulse(fAnalysisQueue);
			}
		}
		
		/// <summary>
		/// The handler runs under lock(this) on whichever thread calls, so handlers that wait on a
		/// thread needing that lock would block.
		/// </summary>
		internal void UpdateSize(Page page)
		{
			lock (this)
			{
				if (SizeChanged != null)
				{
					SizeChanged(this, new PageEventArgs(page));
				}
			}
		}
		
		internal void StationeryChange(Page page)
		{
			lock (this)
			{
				if (StationeryChanged != null)
				{
					StationeryChanged(this, new PageEventArgs(page));
				}
			}
		}

		/// <summary>
		/// The id is a byte position in the binder store where an image record starts. It returns
		/// null without a store, when the tag at that position differs from EmfSignature, or when
		/// the stored length overruns the stream.
		/// </summary>
		internal IBinder GetBinder(int id)
		{
			if (id == fCachedBinderId)
			{
				return fCachedBinder;
			}
			
			if (fBinderStoreReader != null)
			{
				fBinderStoreReader.Position = id;
				BinaryReader bin = new BinaryReader(fBinderStoreReader, System.Text.Encoding.UTF8);
				uint signature = bin.ReadUInt32();
				if (signature == Document.EmfSignature)
				{
					int length = bin.ReadInt32();
					if ((length >= 0) && (length <= fBinderStoreReader.Length - fBinderStoreReader.Position))
					{
						byte[] bytes = bin.ReadBytes(length);
						fCachedBinder = new EmfImage(bytes, fBinderFonts);
						fCachedBinderId = id;
						return fCachedBinder;
					}
				}
			}
			
			return null;
		}

		#region internal analysis
	
		/// <summary>
		/// Runs until fExitAnalysis is seen. Each round either takes a run of stroke jobs, a divide
		/// job or a recognition job. Stroke jobs for the current page update its stroke sets and
		/// extents, bump the batch and queue a divide. A divide either publishes elements or starts
		/// recognition, and a recognition result publishes elements with alternates. Jobs for
		/// another page wait in pending until the current page is published.
		/// </summary>
		private void AnalysisThreadProc()
		{
			// Working state owned by this thread: the page being analyzed, its stroke collections,
			// divider and recognizer clone, whether a divide or recognition is in flight, jobs
			// deferred for other pages, and the batch counter that marks older divide and
			// recognition jobs as stale.
			AnalysisInfo analysis = null;
			Strokes dividingStrokes = null;
			Strokes highlightingStrokes = null;
			RecognizerContext recognition = null;
			Divider divider = null;
			bool dividing = false;
			bool recognizing = false;
			ArrayList pending = new ArrayList();
			ArrayList strokeJobs = new ArrayList();
			DivisionResult division = null;
			RecognitionResult recognizeAlts = null;
			DivisionUnits units = null;
			Elements elements = null;
			int batch = 0;
			
			LogVerbose("Enter AnaylsisThreadProc");
			while (true)
			{
				try
				{
					Job job;
					bool strokesQueued = false;
					lock (fAnalysisQueue)
					{
						if (fExitAnalysis)
						{
							if (recognition != null)
							{
								if (recognizing)
								{
									recognition.StopBackgroundRecognition();
								}
								recognition.Dispose();
							}
							
							if (divider != null)
							{
								divider.Dispose();
							}
							fAnalysisIdleEvent.Set();
							break;
						}
						else if (fAnalysisQueue.Count == 0)
						{
							// The event is not set while a divide or recognition is outstanding,
							// because that work will come back as another job.
							if (! dividing && ! recognizing)
							{
								fAnalysisIdleEvent.Set();
							}
							
							LogVerbose("Waiting for analysis job.");
							Monitor.Wait(fAnalysisQueue);
							
							// Woken with nothing to do, for example by Stop, so the loop starts
							// over and rechecks the exit flag.
							if (fAnalysisQueue.Count == 0)
							{
								continue;
							}
						}
						
						// At lowest priority, each pulse within 5000 ms restarts the wait, so work
						// begins only after 5 seconds with no new pulse. Once another thread
						// raises the priority, the next pulse ends the loop.
						while ((Thread.CurrentThread.Priority == ThreadPriority.Lowest) &&
							Monitor.Wait(fAnalysisQueue, 5000))
						{
						}
						
						job = fAnalysisQueue[0] as Job;
						fAnalysisQueue.RemoveAt(0);
						if (job is DivideJob)
						{
							// Stale divide: strokes changed after it was queued, so batch moved
							// on, or a stroke job cancelled it.
							if (! dividing || ((job as DivideJob).Batch != batch))
							{
								continue;
							}
						}
						else if (job is RecognitionJob)
						{
							if (! recognizing || ((job as RecognitionJob).Batch != batch))
							{
								continue;
							}
							recognizeAlts = (job as RecognitionJob).Recognition;
						}
						else
						{
							// Drains every consecutive stroke job so a burst of edits is handled
							// as one batch; a divide or recognition job after them stays queued.
							strokesQueued = true;
							while (true)
							{
								strokeJobs.Add(job);
								if (fAnalysisQueue.Count == 0)
								{
									break;
								}
								job = fAnalysisQueue[0] as Job;
								if (! (job is StrokeJob))
								{
									break;
								}
								fAnalysisQueue.RemoveAt(0);
							}
						}
					}
					
					if (! strokesQueued)
					{
						if (job is DivideJob)
						{
							LogVerbose("Processing analysis divide job.");
							while (fAnalysisSuspended > 0)
							{
								Thread.Sleep(100);
							}
							
							// Divides the strokes in divider.Strokes; the recognizer context
							// shares that collection when one exists.
							division = divider.Divide();
							dividing = false;
							
							if (recognition != null)
							{
								// Each paragraph's strokes get its unit transform before
								// recognition; the recognition job applies the inverse afterwards
								// to return them to page coordinates.
								units = division.ResultByType(InkDivisionType.Paragraph);
								foreach (DivisionUnit unit in units)
								{
									if (unit.Transform.IsInvertible)
									{
										unit.Strokes.Transform(unit.Transform);
									}
								}
								
								// The batch is passed as custom data and returns in the callback,
								// so the result can be matched to this divide.
								recognition.BackgroundRecognizeWithAlternates(batch);
								recognizing = true;
								continue;
							}
							
							elements = DivideAndRecognize(analysis, division, null, highlightingStrokes);
							division = null;
						}
						else
						{
							LogVerbose("Processing analysis recognition job.");
							while (fAnalysisSuspended > 0)
							{
								Thread.Sleep(100);
							}

							recognizing = false;
							
							// Uses the paragraph units saved when recognition started.
							foreach (DivisionUnit unit in units)
							{
								if (unit.Transform.IsInvertible)
								{
									Matrix M = unit.Transform.Clone();
									M.Invert();
									unit.Strokes.Transform(M);
								}
							}
							
							elements = DivideAndRecognize(analysis, division, recognizeAlts, highlightingStrokes);
							division = null;
							recognizeAlts = null;
						}
					}
					
					while (true)
					{
						if (strokesQueued)
						{
							LogVerbose("Processing analysis stroke job.");
							StrokeJob sjob = strokeJobs[0] as StrokeJob;
							// The run belongs to another page: while work is in flight for the
							// current page it is deferred; otherwise the thread discards the old
							// divider and recognizer and builds new ones for that page.
							if (sjob.Analysis != analysis)
							{
								if (dividing || recognizing)
								{
									pending.AddRange(strokeJobs);
									strokeJobs.Clear();
									break;
								}
								if (recognition != null)
								{
									recognition.Dispose();
									recognition = null;
								}
								
								if (divider != null)
								{
									divider.Dispose();
								}
								
								analysis = sjob.Analysis;
								dividingStrokes = analysis.CreateAnalysisStrokes(false);
								highlightingStrokes = analysis.CreateAnalysisStrokes(true);
								
								Strokes allStrokes = analysis.CreateAnalysisStrokes(false);
								if (analysis.Context != null)
								{
									// The divider and recognizer get separate clones of the page's
									// context, and recognition works on the divider's stroke
									// collection.
									divider = new Divider(allStrokes, analysis.Context.Clone());
									recognition = analysis.Context.Clone();
									recognition.RecognitionWithAlternates += new RecognizerContextRecognitionWithAlternatesEventHandler(this.Context_RecognitionWithAlternates);
									recognition.Strokes = divider.Strokes;
								}
								else
								{
									divider = new Divider(allStrokes);
								}
							}
							else
							{
								// Clearing the flag makes the queued DivideJob stale; batch is
								// incremented below in any case.
								if (dividing)
								{
									dividing = false;
								}
								
								// Recognition in flight is stopped, and its transforms are undone
								// so the strokes are back in page coordinates before they are
								// edited.
								if (recognizing)
								{
									recognition.StopBackgroundRecognition();
									recognizing = false;
									
									foreach (DivisionUnit unit in units)
									{
										if (unit.Transform.IsInvertible)
										{
											Matrix M = unit.Transform.Clone();
											M.Invert();
											unit.Strokes.Transform(M);
										}
									}
								}
							}
							
							while (fAnalysisSuspended > 0)
							{
								Thread.Sleep(100);
							}
							
							// Takes the leading jobs for this page; any jobs after the first one
							// for another page go to pending.
							ArrayList jobs = new ArrayList();
							do
							{
								jobs.Add(sjob);
								strokeJobs.RemoveAt(0);
								if (strokeJobs.Count == 0)
								{
									break;
								}
								sjob = strokeJobs[0] as StrokeJob;
							}
							while (sjob.Analysis == analysis);
							pending.AddRange(strokeJobs);
							strokeJobs.Clear();
							
							Size minSize = Size.Empty;
							bool removeMinSize = false;
							Size addMinSize = Size.Empty;
							
							// Over 100 jobs, the divider is not updated stroke by stroke but
							// rebuilt once from dividingStrokes after the loop; 150 jobs rebuild
							// it, 100 update it in place.
							bool useBulkDivision = (jobs.Count > 100);
							
							while (jobs.Count > 0)
							{
								while (fAnalysisSuspended > 0)
								{
									Thread.Sleep(100);
								}

								sjob = jobs[0] as StrokeJob;
								jobs.RemoveAt(0);
								
								// Only the last job's MinSize counts.
								minSize = sjob.MinSize;
								// Every stroke is split into the dividing set (false) and the
								// highlighting set (true), and each part updates its own
								// collection.
								if ((sjob.Type == StrokeJobType.Deleting) || (sjob.Type == StrokeJobType.Moved))
								{
									StrokeInfo[] fstrokes = analysis.FilterStrokeInfo(sjob.Strokes, false);
									if (fstrokes.Length > 0)
									{
										Strokes subset = analysis.RemoveAnalysisStrokeInfo(fstrokes);
										dividingStrokes.Remove(subset);
										if (! useBulkDivision)
										{
											divider.Strokes.Remove(subset);
										}
									}
									
									StrokeInfo[] hstrokes = analysis.FilterStrokeInfo(sjob.Strokes, true);
									if (hstrokes.Length > 0)
									{
										Strokes subset = analysis.RemoveAnalysisStrokeInfo(hstrokes);
										highlightingStrokes.Remove(subset);
									}
									
									// After any removal, extents are recomputed from all remaining
									// strokes below, so additions stop being tracked one by one.
									removeMinSize = true;
								}
								
								if ((sjob.Type == StrokeJobType.Added) || (sjob.Type == StrokeJobType.Moved))
								{
									StrokeInfo[] fstrokes = analysis.FilterStrokeInfo(sjob.Strokes, false);
									if (fstrokes.Length > 0)
									{
										Strokes subset = analysis.AddAnalysisStrokeInfo(fstrokes);
										
										// Before any removal, the page can only grow, so the added
										// strokes' right and bottom edges are enough.
										if (! removeMinSize)
										{
											Rectangle B = subset.GetBoundingBox();
											addMinSize.Width = Math.Max(addMinSize.Width, B.Right);
											addMinSize.Height = Math.Max(addMinSize.Height, B.Bottom);
										}
										
										dividingStrokes.Add(subset);
										
										if (! useBulkDivision)
										{
											divider.Strokes.Add(subset);
										}
									}
									
									StrokeInfo[] hstrokes = analysis.FilterStrokeInfo(sjob.Strokes, true);
									if (hstrokes.Length > 0)
									{
										Strokes subset = analysis.AddAnalysisStrokeInfo(hstrokes);
										
										if (! removeMinSize)
										{
											Rectangle B = subset.GetBoundingBox();
											addMinSize.Width = Math.Max(addMinSize.Width, B.Right);
											addMinSize.Height = Math.Max(addMinSize.Height, B.Bottom);
										}
										
										highlightingStrokes.Add(subset);
									}
								}
							}
							
							int width = analysis.Page.InkWidth;
							int height = analysis.Page.InkHeight;
							// Recomputed extents can shrink: with remaining strokes reaching Right
							// 800 and minSize.Width 900, width becomes 900 even if it was 1000.
							// Without removals, an added stroke at Right 1200 grows 1000 to 1200.
							if (removeMinSize)
							{
								Rectangle B = dividingStrokes.GetBoundingBox();
								width = Math.Max(B.Right, minSize.Width);
								height = Math.Max(B.Bottom, minSize.Height);

								B = highlightingStrokes.GetBoundingBox();
								width = Math.Max(width, B.Right);
								height = Math.Max(height, B.Bottom);
							}
							else
							{
								width = Math.Max(addMinSize.Width, width);
								height = Math.Max(addMinSize.Height, height);
							}

							analysis.Page.InkWidth = width;
							analysis.Page.InkHeight = height;
							
							analysis.Page.UpdateSize();
							
							// The rebuilt divider gets a fresh stroke collection holding all
							// dividing strokes, and recognition is pointed at it.
							if (useBulkDivision)
							{
								divider.Dispose();
								Strokes allStrokes = dividingStrokes.Ink.CreateStrokes();
								allStrokes.Add(dividingStrokes);
								if (analysis.Context != null)
								{
									divider = new Divider(allStrokes, analysis.Context.Clone());
								}
								else
								{
									divider = new Divider(allStrokes);
								}
								
								if (recognition != null)
								{
									recognition.Strokes = divider.Strokes;
								}
							}
							
							// Every batch gets a new number, which makes divide and recognition
							// jobs queued earlier stale.
							batch++;
							// The DivideJob is queued without a pulse because this same thread
							// reads the queue next; break skips publishing until the divide
							// finishes.
							if (divider.Strokes.Count > 0)
							{
								lock (fAnalysisQueue)
								{
									fAnalysisQueue.Add(new DivideJob(batch));
								}
								dividing = true;
								break;
							}
							else
							{
								// No dividing strokes remain, so only the highlighting strokes can
								// produce an element.
								elements = DivideAndRecognize(analysis, null, null, highlightingStrokes);
							}
						}
						
						LogVerbose("Signal analysis completion.");
						// Publishes on the analysis thread, so RecognitionChanged handlers run
						// there too.
						analysis.Page.UpdateRecognition(elements);
						
						if (RecognitionChanged != null)
						{
							RecognitionChanged(this, new PageEventArgs(analysis.Page));
						}
						
						// Deferred jobs for other pages are handled now, in the same loop, before
						// the thread waits again.
						if (pending.Count == 0)
						{
							break;
						}
						
						strokeJobs.AddRange(pending);
						pending.Clear();
						strokesQueued = true;
					}
				}
				catch (Exception)
				{
					// A failed divide or recognition is abandoned so the thread can return to idle.
					dividing = false;
					recognizing = false;
				}
			}
			
			LogVerbose("Leave AnaylsisThreadProc");
		}
		
		/// <summary>
		/// Builds the element list from a division. Lines are placed under the first paragraph
		/// containing their first stroke, and words under the first line containing theirs. Orphan
		/// lines or words get a synthetic paragraph, or paragraph and line, of their own. With a
		/// recognition result, each word gets alternates. Drawing units and the highlighting
		/// strokes become drawing elements. Exit requests return the elements built so far.
		/// </summary>
		private Elements DivideAndRecognize(AnalysisInfo analysis, DivisionResult division, RecognitionResult recognition, Strokes highlighting)
		{
			LogVerbose("Enter DivideAndRecognize.");
			Elements elements = new Elements(this, typeof(InkElement));

			if (division != null)
			{
				DivisionUnits paragraphs = division.ResultByType(InkDivisionType.Paragraph);
				DivisionUnits lines = division.ResultByType(InkDivisionType.Line);
				DivisionUnits words = division.ResultByType(InkDivisionType.Segment);
				DivisionUnits units = division.ResultByType(InkDivisionType.Drawing);
				
				RecognitionAlternate rcTop = null;
				if (recognition != null)
				{
					rcTop = recognition.TopAlternate;
				}
				
				ArrayList nodes = new ArrayList();
				foreach (DivisionUnit unit in paragraphs)
				{
					if (fExitAnalysis) goto Finish;
					if (unit.Strokes.Count > 0)
					{
						nodes.Add(new Node(unit));
					}
				}
				
				foreach (DivisionUnit unit in lines)
				{
					if (unit.Strokes.Count > 0)
					{
						// Find the node containing all strokes of this line.
						bool found = false;
						foreach (Node pnode in nodes)
						{
							if (fExitAnalysis) goto Finish;
							// Containment is tested on the first stroke only, so a line whose
							// strokes span two paragraphs goes under the first match.
							if (pnode.Unit.Strokes.Contains(unit.Strokes[0]))
							{
								pnode.Nodes.Add(new Node(unit));
								found = true;
								break;
							}
						}
						
						if (! found)
						{
							// This strange line of text isn't contained within
							// any paragraph.  To be safe create one for it.
							Node pnode = new Node(unit);
							nodes.Add(pnode);
							pnode.Nodes.Add(new Node(unit));
						}
					}
				}
				
				foreach (DivisionUnit unit in words)
				{
					if (unit.Strokes.Count > 0)
					{
						// Find the node containing all strokes of this word.
						bool found = false;
						foreach (Node pnode in nodes)
						{
							foreach (Node lnode in pnode.Nodes)
							{
								if (fExitAnalysis) goto Finish;
								if (lnode.Unit.Strokes.Contains(unit.Strokes[0]))
								{
									lnode.Nodes.Add(new Node(unit));
									found = true;
									goto LinesSearched;
								}
							}
						}
					LinesSearched:
						if (! found)
						{
							// This strange word isn't contained within
							// any line.  To be safe create one for it.
							Node pnode = new Node(unit);
							nodes.Add(pnode);
							Node lnode = new Node(unit);
							pnode.Nodes.Add(lnode);
							lnode.Nodes.Add(new Node(unit));
						}
					}
				}
				
				// How many alternates to keep, chosen from the top alternate's confidence: strong
				// keeps 3, intermediate 5, anything else 10.
				const int HighQualityConfididence = 3;
				const int MediumQualityConfidence = 5;
				const int LowQualityConfidence = 10;
				
				// Once reading a Confidence throws, it is not read again during this call;
				// defaults then apply: the first alternate Strong, the others Poor.
				bool hasConfidence = true;
				
				foreach (Node pnode in nodes)
				{
					Rectangle pbbox = Rectangle.Empty;
					Elements plines = new Elements(this, typeof(InkLineElement));
					foreach (Node lnode in pnode.Nodes)
					{
						Rectangle lbbox = Rectangle.Empty;
						Elements lwords = new Elements(this, typeof(InkWordElement));
						foreach (Node wnode in lnode.Nodes)
						{
							if (fExitAnalysis) goto Finish;
							while (fAnalysisSuspended > 0)
							{
								Thread.Sleep(100);
							}
							
							StrokeIds ids = analysis.StrokeIdsFromAnalysisStrokes(wnode.Unit.Strokes);
							InkWordElement wordel = new InkWordElement(this,
								wnode.Unit.Strokes.GetBoundingBox(), ids,
								new Alternates(this));
							lbbox = lbbox.IsEmpty ? wordel.BoundingBox : Rectangle.Union(lbbox, wordel.BoundingBox);
							lwords.Add(wordel);
							
							string original = wnode.Unit.RecognitionString;
							if (rcTop != null)
							{
								// The text range is looked up from the word's first stroke alone.
								Strokes strokes = wnode.Unit.Strokes.Ink.CreateStrokes();
								strokes.Add(wnode.Unit.Strokes[0]);
								
								int offset = 0, len = 0;
								rcTop.GetTextRangeFromStrokes(strokes, ref offset, ref len);
								
								if (len > 0)
								{
									// At most 10 alternates are requested, the largest of the
									// three limits.
									RecognitionAlternates alternates = recognition.GetAlternatesFromSelection(offset, len, LowQualityConfidence);
									if (alternates.Count > 0)
									{
										RecognitionConfidence firstconf = RecognitionConfidence.Strong;
										if (hasConfidence)
										{
											try
											{
												firstconf = alternates[0].Confidence;
											}
											catch (Exception)
											{
												// Reading the confidence failed, so firstconf stays
												// Strong and 3 alternates are kept.
												hasConfidence = false;
											}
										}
										
										int quality;
										switch (firstconf)
										{
											case RecognitionConfidence.Strong:
												quality = HighQualityConfididence;
												break;

											case RecognitionConfidence.Intermediate:
												quality = MediumQualityConfidence;
												break;

											default:
												quality = LowQualityConfidence;
												break;
										}
										
										// Clamped to the alternates returned: intermediate
										// confidence with 7 alternates keeps 5, strong with 2
										// keeps 2.
										quality = Math.Min(quality, alternates.Count);
										for (int i = 0; i < quality; i++)
										{
											RecognitionAlternate altt = alternates[i];
											RecognitionConfidence conf = (i == 0) ?
												RecognitionConfidence.Strong :
												RecognitionConfidence.Poor;
											if (hasConfidence)
											{
												try
												{
													conf = altt.Confidence;
												}
												catch (Exception)
												{
													hasConfidence = false;
												}
											}
											
											// If the top alternate differs from the unit's own
											// recognition string, that string goes first with the
											// top confidence and the top alternate is demoted to
											// Poor; later alternates equal to the original are
											// skipped.
											if (i == 0)
											{
												// Add the top alternate.
												if (altt.ToString() != original)
												{
													wordel.Alternates.Add(new Alternate(this, original, conf));
													conf = RecognitionConfidence.Poor;
												}
												wordel.Alternates.Add(new Alternate(this, altt.ToString(), conf));
											}
											else if (altt.ToString() != original)
											{
												// Do not add duplicate words.
												wordel.Alternates.Add(new Alternate(this, altt.ToString(), conf));
											}
										}
									}
								}
							}
						}
						
						// A line's box is the union of its word boxes, and a paragraph's box is
						// the union of its line boxes.
						InkLineElement lineel = new InkLineElement(this,
							lbbox, analysis.InkIds, lwords);
						pbbox = pbbox.IsEmpty ? lineel.BoundingBox : Rectangle.Union(pbbox, lineel.BoundingBox);
						plines.Add(lineel);
					}
					
					InkParagraphElement paragraphel = new InkParagraphElement(this,
						pbbox, analysis.InkIds,
						pnode.Unit.Transform, plines);
					elements.Add(paragraphel);
				}
				
				// This units list holds the Drawing division, not the paragraphs used by the
				// caller.
				foreach (DivisionUnit unit in units)
				{
					if (fExitAnalysis) goto Finish;
					if (unit.Strokes.Count > 0)
					{
						elements.Add(new InkDrawingElement(this,
							unit.Strokes.GetBoundingBox(),
							analysis.StrokeIdsFromAnalysisStrokes(unit.Strokes)));
					}
				}
			}
			
			// All highlighting strokes together form one drawing element.
			if (highlighting.Count > 0)
			{
				elements.Add(new InkDrawingElement(this,
					highlighting.GetBoundingBox(),
					analysis.StrokeIdsFromAnalysisStrokes(highlighting)));

			}
			
		Finish:
			LogVerbose("Leave DivideAndRecognize.");
			return elements;
		}

		/// <summary>
		/// Runs on the recognizer's thread; it only queues the result as a job so that all analysis
		/// state is changed on the analysis thread.
		/// </summary>
		private void Context_RecognitionWithAlternates(object sender, RecognizerContextRecognitionWithAlternatesEventArgs e)
		{
			lock (fAnalysisQueue)
			{
				RecognitionResult result = null;
				if (e.RecognitionStatus == RecognitionStatus.NoError)
				{
					result = e.Result;
				}
				
				// The custom data is the batch passed to BackgroundRecognizeWithAlternates; a
				// mismatch makes the thread drop the result.
				RecognitionJob job = new RecognitionJob(result, (int)e.CustomData);
				fAnalysisQueue.Add(job);
				Monitor.Pulse(fAnalysisQueue);
			}
		}
		#endregion

		/// <summary>
		/// Stops the analysis thread and closes the binder store only when Load(string) opened it;
		/// a store passed to Load(Stream, Stream) stays open for its caller.
		/// </summary>
		public void Dispose()
		{
			StopBackgroundAnalysis();

			if ((fFilename != null) && (fFilename.Length > 0) && (fBinderStoreReader != null))
			{
				fBinderStoreReader.Close();
				fBinderStoreReader = null;
			}
		}
	}
}
