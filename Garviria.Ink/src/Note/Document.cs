/*
 * Holds a single-page ink note: the ink itself (wrapped in InkIds), a stationery, a page size, a
 * date and a list of recognized elements, and reads and writes it as XML. Stroke edits reported
 * through StrokesAdded, StrokesDeleting and StrokesMoved become jobs on a shared queue, which a
 * lowest-priority background thread drains. That thread groups strokes with a Divider, can run
 * handwriting recognition asynchronously, builds paragraph, line, word and drawing elements, grows
 * the page size and swaps the new elements into the document. The queue object is both the lock
 * and the Monitor signal shared by callers, the thread and the recognizer callback, while the
 * document itself is locked for its own state. Analysis must be started with
 * StartBackgroundAnalysis before edits are queued, and stopped, or Dispose called, to end the
 * thread.
 */
using System;
using System.IO;
using System.Xml;
using System.Text;
using System.Threading;
using System.Collections;
using System.Globalization;
using System.Drawing;
using System.Drawing.Drawing2D;
using Microsoft.Ink;
using Garviria.Ink.Note;

namespace Garviria.Ink.Note {
	public class Document : IDisposable {
		#region Fields
		/// <summary>
		/// Replaced as a whole by the Ink setter and by Load rather than changed in place, and read
		/// under the document lock.
		/// </summary>
		private InkIds fInkIds;
		private Elements fElements;
		private Stationery fStationery;
		/// <summary>
		/// Page size. Load and the analysis thread raise it to at least the stationery minimum, and
		/// during analysis also to the right and bottom edges of the strokes.
		/// </summary>
		private Size fSize;
		/// <summary>
		/// Created lazily by the RecognizerContext getter. It stays null when no recognizer is
		/// installed, and analysis then divides strokes without recognizing them.
		/// </summary>
		private RecognizerContext fContext;
		private Recognizers fRecognizers;
		/// <summary>
		/// Identity of the current analysis snapshot, null while analysis is stopped. Every
		/// StrokeJob carries the AnalysisInfo it was made for; the thread compares that to detect a
		/// replaced document, and compares its own snapshot with this field to drop stale results.
		/// </summary>
		private AnalysisInfo fAnalysis;
		/// <summary>
		/// FIFO of Job objects. Also used as the Monitor lock and Pulse target between producers
		/// and the analysis thread.
		/// </summary>
		private ArrayList fAnalysisQueue;
		/// <summary>
		/// Set and cleared only under fAnalysisThreadMutex. Stroke notifications are ignored while
		/// it is false.
		/// </summary>
		private bool fAnalysisRunning;
		/// <summary>
		/// Nesting counter. While it is positive, the analysis thread sleeps in 100 ms steps at
		/// each of its checkpoints, so every Suspend call needs a matching Resume.
		/// </summary>
		private int fAnalysisSuspended;
		/// <summary>
		/// Signaled when the thread has an empty queue and no divide or recognition step pending,
		/// and reset whenever work is queued.
		/// </summary>
		private ManualResetEvent fAnalysisIdleEvent;
		private Thread fAnalysisThread;
		/// <summary>
		/// Serializes start, stop, wait and suspend. StopBackgroundAnalysis joins the thread while
		/// holding this lock, and the thread takes lock(this) to apply its results, so this lock is
		/// kept separate from the document lock.
		/// </summary>
		private object fAnalysisThreadMutex = new object();
		private DateTime fDate;
		#endregion

		#region Constructors
		public Document() : this(new Stationery()) {
		}

		public Document(Stationery stationery) {
			this.fElements = new Elements(this, typeof(InkElement));
			this.fInkIds = new InkIds(new Microsoft.Ink.Ink());
			this.fStationery = stationery;
			this.fSize = Size.Empty;
			this.fContext = null;
			this.fRecognizers = null;
			this.fAnalysis = null;
			this.fAnalysisQueue = new ArrayList();
			this.fAnalysisRunning = false;
			// Starts signaled, so IsAnalysisRunning and waiters report idle before any job exists.
			this.fAnalysisIdleEvent = new ManualResetEvent(true);
			this.fAnalysisThread = null;
			this.fDate = DateTime.Now.Date;
		}
		#endregion

		#region Properties
		#region Elements
		public Elements Elements {
			get { return this.fElements; }
		}
		#endregion
		#region InkIds
		public InkIds InkIds {
			get {
				lock(this) {
					return this.fInkIds;
				}
			}
		}
		#endregion
		#region Ink
		public Microsoft.Ink.Ink Ink {
			get {
				lock(this) {
					return this.fInkIds.Ink;
				}
			}
			// When analysis is running, a fresh AnalysisInfo makes the thread treat the next jobs
			// as a new document, and results for the old snapshot no longer match fAnalysis. Every
			// stroke is then queued as Moved so the thread rebuilds all elements. When analysis is
			// stopped, the elements are simply emptied.
			set {
				lock(this) {
					if(value == null) throw new ArgumentNullException();
					this.fInkIds = new InkIds(value);
					if(this.fAnalysisRunning) {
						this.fAnalysis = new AnalysisInfo(this.fInkIds, this.fInkIds.Ink.Strokes, this.RecognizerContext);
						this.StrokesMoved(this.fInkIds.Ink.Strokes);
					}
					else {
						this.UpdateRecognition(new Elements(this, typeof(InkElement)));
					}
				}
			}
		}
		#endregion
		#region Date
		public DateTime Date {
			get { return this.fDate; }
			// Only the date part is kept; for example, a value at 14:30 is stored as midnight of
			// that day.
			set { this.fDate = value.Date; }
		}
		#endregion
		#region Stationery
		public Stationery Stationery {
			get {
				lock(this) {
					return this.fStationery;
				}
			}
			// The new stationery may have a different minimum size, so all strokes are re-queued
			// as Moved and the thread recomputes the page size. StationeryChanged is raised while
			// the document lock is held.
			set {
				if(value == null) throw new ArgumentNullException();
				lock(this) {
					this.fStationery = value;
					if(this.fAnalysisRunning && this.fInkIds.Ink.Strokes.Count > 0) this.StrokesMoved(this.fInkIds.Ink.Strokes);
					if(this.StationeryChanged != null) this.StationeryChanged(this, new EventArgs());
				}
			}
		}
		#endregion
		#region Size
		public Size Size {
			get {
				lock(this) {
					return this.fSize;
				}
			}
			// Does not raise SizeChanged; only the analysis thread raises it.
			set {
				lock(this) {
					this.fSize = value;
				}
			}
		}

		public int Width {
			get {
				lock(this) {
					return this.fSize.Width;
				}
			}
			set {
				lock(this) {
					this.fSize.Width = value;
				}
			}
		}

		public int Height {
			get {
				lock(this) {
					return this.fSize.Height;
				}
			}
			set {
				lock(this) {
					this.fSize.Height = value;
				}
			}
		}
		#endregion
		#region RecognizerContext
		/// <summary>
		/// Creates the Recognizers collection once. It prefers the default recognizer and falls
		/// back to the first installed one when GetDefaultRecognizer throws
		/// InvalidOperationException. It returns null when none is installed, so each call then
		/// retries the lookup.
		/// </summary>
		public RecognizerContext RecognizerContext {
			get {
				lock(this) {
					if(this.fContext == null) {
						if(this.fRecognizers == null) this.fRecognizers = new Recognizers();
						if(this.fRecognizers != null && this.fRecognizers.Count > 0) {
							try {
							    this.fContext = this.fRecognizers.GetDefaultRecognizer().CreateRecognizerContext();
							}
							catch(InvalidOperationException) {
							    this.fContext = this.fRecognizers[0].CreateRecognizerContext();
							}
						}
					}
					return this.fContext;
				}
			}
			set {
				lock(this) {
					this.fContext = value;
				}
			}
		}
		#endregion
		#region IsAnalysisRunning
		/// <summary>
		/// True while work is queued or in progress, not merely while the thread exists. WaitOne(0)
		/// polls the event without blocking.
		/// </summary>
		public bool IsAnalysisRunning {
			get { return !this.fAnalysisIdleEvent.WaitOne(0, false); }
		}
		#endregion
		#endregion

		#region Public members
		/// <summary>
		/// Covers all strokes of the ink, read through the locked Ink property.
		/// </summary>
		public Rectangle GetBoundingBox() {
			return this.Ink.GetBoundingBox();
		}

		/// <summary>
		/// Captures the strokes' info and the current stationery minimum size into a job. It does
		/// nothing when analysis is stopped. The idle event is reset before the Pulse so a waiter
		/// cannot see idle between queuing and pickup. Locks are taken in the order document, then
		/// queue.
		/// </summary>
		public void StrokesAdded(Strokes strokes) {
			lock(this) {
				if(this.fAnalysisRunning) {
					lock(this.fAnalysisQueue) {
						this.fAnalysisQueue.Add(new StrokeJob(StrokeJobType.Added, this.fAnalysis, this.fAnalysis.StrokeInfoFromInkStrokes(strokes), this.fStationery.MinSize));
						this.fAnalysisIdleEvent.Reset();
						Monitor.Pulse(this.fAnalysisQueue);
					}
				}
			}
		}

		/// <summary>
		/// Same as StrokesAdded, but the Deleting type makes the thread remove these strokes from
		/// its working copies.
		/// </summary>
		public void StrokesDeleting(Strokes strokes) {
			lock(this) {
				if(this.fAnalysisRunning) {
					lock(this.fAnalysisQueue) {
						this.fAnalysisQueue.Add(new StrokeJob(StrokeJobType.Deleting, this.fAnalysis, this.fAnalysis.StrokeInfoFromInkStrokes(strokes), this.fStationery.MinSize));
						this.fAnalysisIdleEvent.Reset();
						Monitor.Pulse(this.fAnalysisQueue);
					}
				}
			}
		}

		/// <summary>
		/// A Moved job is processed as a removal followed by a re-add, so the page size is
		/// recomputed from full bounding boxes and may shrink.
		/// </summary>
		public void StrokesMoved(Strokes strokes) {
			lock(this) {
				if(this.fAnalysisRunning) {
					lock(this.fAnalysisQueue) {
						this.fAnalysisQueue.Add(new StrokeJob(StrokeJobType.Moved, this.fAnalysis, this.fAnalysis.StrokeInfoFromInkStrokes(strokes), this.fStationery.MinSize));
						this.fAnalysisIdleEvent.Reset();
						Monitor.Pulse(this.fAnalysisQueue);
					}
				}
			}
		}

		/// <summary>
		/// Idempotent. It snapshots every current stroke into a new AnalysisInfo and starts a
		/// lowest-priority thread. No job is queued here, so nothing is analyzed until a stroke
		/// notification arrives.
		/// </summary>
		public void StartBackgroundAnalysis() {
			lock(this.fAnalysisThreadMutex) {
				if(!this.fAnalysisRunning) {
					this.fAnalysisRunning = true;
					this.fAnalysis = new AnalysisInfo(this.fInkIds, this.fInkIds.Ink.Strokes, this.RecognizerContext);
					this.fAnalysisThread = new Thread(new ThreadStart(this.AnalysisThreadProc));
					this.fAnalysisThread.Priority = ThreadPriority.Lowest;
					this.fAnalysisThread.Start();
					if(this.BackgroundAnalysisStarted != null) this.BackgroundAnalysisStarted(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// Clears the flag and the suspension count first, so stroke notifications stop and the
		/// thread's sleep loops end. Priority goes back to Normal so the remaining work finishes
		/// promptly. ExitJob is queued behind pending jobs; the thread leaves only once no divide
		/// or recognition step is outstanding, and Join blocks until then. Clearing fAnalysis keeps
		/// late results from being applied.
		/// </summary>
		public void StopBackgroundAnalysis() {
			lock(this.fAnalysisThreadMutex)
			{
				if (this.fAnalysisRunning)
				{
					this.fAnalysisRunning = false;
					this.fAnalysisSuspended = 0;
					this.fAnalysis = null;
					this.fAnalysisThread.Priority = ThreadPriority.Normal;
					lock (this.fAnalysisQueue)
					{
						this.fAnalysisQueue.Add(new ExitJob());
						this.fAnalysisIdleEvent.Reset();
						Monitor.Pulse(this.fAnalysisQueue);
					}
					this.fAnalysisThread.Join();
					this.fAnalysisThread = null;
					if (this.BackgroundAnalysisStopped != null)
						this.BackgroundAnalysisStopped(this, new EventArgs());
				}
			}
		}

		/// <summary>
		/// Blocks until the idle event is signaled. wasrunning is set when this call started the
		/// analysis itself, which is then stopped again afterwards. The suspension count is zeroed
		/// during the wait so a suspended thread can finish, then restored.
		/// </summary>
		public void WaitForBackgroundAnalysis() {
			bool wasrunning = false;
			int oldsuspended = 0;
			lock(this.fAnalysisThreadMutex) {
				if(!this.fAnalysisRunning) {
					wasrunning = true;
					this.StartBackgroundAnalysis();
				}
				oldsuspended = this.fAnalysisSuspended;
				this.fAnalysisSuspended = 0;
			}
			this.fAnalysisIdleEvent.WaitOne();
			lock(this.fAnalysisThreadMutex) {
				this.fAnalysisSuspended = oldsuspended;
				if(wasrunning) this.StopBackgroundAnalysis();
			}
		}

		/// <summary>
		/// Nests: each call must be paired with ResumeBackgroundAnalysis, or the thread stays
		/// asleep.
		/// </summary>
		internal void SuspendBackgroundAnalysis() {
			lock(this.fAnalysisThreadMutex) {
				this.fAnalysisSuspended++;
			}
		}

		internal void ResumeBackgroundAnalysis() {
			lock(this.fAnalysisThreadMutex) {
				this.fAnalysisSuspended--;
			}
		}

		/// <summary>
		/// Resets all content, then reads a document element with an optional date attribute, a
		/// stationeries list addressed by position, and page elements. Only the first page is read,
		/// and unknown nodes are skipped. A null XmlResolver keeps external resources from being
		/// resolved. If analysis is running, a new AnalysisInfo makes results for the previous
		/// content stale.
		/// </summary>
		public void Load(Stream stream) {
			lock(this) {
				XmlTextReader xml = new XmlTextReader(stream);
				xml.XmlResolver = null;
				this.fElements = new Elements(this, typeof(InkElement));
				this.fInkIds = new InkIds(new Microsoft.Ink.Ink());
				this.fStationery = new Stationery();
				this.Width = 0;
				this.Height = 0;

				xml.MoveToContent();
				// An empty root, or one with another name, skips the body; only the final Read
				// runs.
				if(!xml.IsEmptyElement && xml.Name == "document") {
					while(xml.MoveToNextAttribute()) {
						switch(xml.Name) {
						case "date":
							// Parsed with the invariant culture and adjusted to UTC before the
							// time is dropped; Save writes it in the "r" pattern.
							fDate = DateTime.Parse(xml.Value, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal).Date;
							break;
						}
					}
					xml.MoveToElement();
					// Moves from the root's attributes into its first child node.
					xml.Read();

					ArrayList stationeries = new ArrayList();
					int pages = 0;
					while(xml.NodeType != XmlNodeType.EndElement) {
						if(xml.NodeType == XmlNodeType.Element) {
							switch(xml.Name) {
							case "stationeries":
								if(!xml.IsEmptyElement) {
									xml.Read();
									while(xml.NodeType != XmlNodeType.EndElement) {
										if(xml.NodeType == XmlNodeType.Element) {
											switch(xml.Name) {
											case "stationery":
												Stationery stationery = new Stationery();
												stationery.Load(xml);
												stationeries.Add(stationery);
												break;
											default:
												xml.Skip();
												break;
											}
										}
										else {
											xml.Skip();
										}
									}
								}
								// Consumes the end tag, or the empty element itself when it has no
								// children.
								xml.Read();
								break;
							case "page":
								// The post-increment makes only the first page load; later pages
								// are skipped whole.
								if(pages++ == 0) {
									while(xml.MoveToNextAttribute()) {
										switch(xml.Name) {
										case "stationery":
											// The index refers to stationeries read earlier, so
											// they must come before the page. An index past the
											// list throws from the ArrayList indexer.
											this.fStationery = stationeries[Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture)] as Stationery;
											break;
										case "width":
											this.fSize.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
											break;
										case "height":
											this.fSize.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
											break;
										}
									}
									xml.MoveToElement();
									if(!xml.IsEmptyElement) {
										xml.Read();
										while(xml.NodeType != XmlNodeType.EndElement) {
											if(xml.NodeType == XmlNodeType.Element) {
												switch(xml.Name) {
												case "elements":
													if(!xml.IsEmptyElement) {
														xml.Read();
														while(xml.NodeType != XmlNodeType.EndElement) {
															if(xml.NodeType == XmlNodeType.Element) {
																// Factory chooses the element type by tag name and
																// returns null for unknown tags, which are then
																// skipped.
																Element element = this.Factory(xml);
																if(element != null) this.fElements.Add(element); else xml.Skip();
															}
															else {
																xml.Skip();
															}
														}
													}
													xml.Read();
													break;
												default:
													xml.Skip();
													break;
												}
											}
											else {
												xml.Skip();
											}
										}
									}
									xml.Read();
								}
								else {
									xml.Skip();
								}
								break;
							default:
								xml.Skip();
								break;
							}
						}
						else {
							xml.Skip();
						}
					}
				}
				xml.Read();

				// For example, a saved width of 0 with a stationery MinWidth of 800 becomes 800.
				this.Width = Math.Max(this.Width, this.fStationery.MinWidth);
				this.Height = Math.Max(this.Height, this.fStationery.MinHeight);
				if(this.fAnalysisRunning) this.fAnalysis = new AnalysisInfo(this.fInkIds, this.fInkIds.Ink.Strokes, this.RecognizerContext);
			}
		}

		public void Save(Stream stream) {
			// Called before the document lock is taken, because the thread needs that lock to
			// apply its results before it can go idle; the saved elements then reflect every
			// queued edit.
			this.WaitForBackgroundAnalysis();

			lock(this) {
				XmlTextWriter xml = new XmlTextWriter(stream, Encoding.UTF8);
				xml.Formatting = Formatting.Indented;
				xml.WriteStartElement("document");
				xml.WriteAttributeString("xmlns", "http://www.notes.example/namespace/ink");
				xml.WriteAttributeString("version", "1.0");
				// Writes the date at midnight in the RFC 1123 pattern, which Load parses back with
				// AdjustToUniversal.
				xml.WriteAttributeString("date", this.Date.Date.ToString("r", CultureInfo.InvariantCulture));
				xml.WriteStartElement("stationeries");
				this.fStationery.Save(xml);
				xml.WriteEndElement();
				xml.WriteStartElement("page");
				// Only the current stationery is written, as index 0, and the single page refers
				// to it.
				xml.WriteAttributeString("stationery", "0");
				xml.WriteAttributeString("width", this.Width.ToString(CultureInfo.InvariantCulture));
				xml.WriteAttributeString("height", this.Height.ToString(CultureInfo.InvariantCulture));
				xml.WriteStartElement("elements");
				foreach(Element element in this.fElements) element.Save(xml);
				xml.WriteEndElement();
				xml.WriteEndElement();
				xml.WriteEndElement();
				// Flushes but leaves the stream open for the caller.
				xml.Flush();
			}
		}

		/// <summary>
		/// Returns elements at least percent percent covered by the rectangle, descending into the
		/// children of elements that were not selected.
		/// </summary>
		public InkElement[] InkElementsInRectangle(Rectangle rectangle, float percent) {
			ArrayList list = new ArrayList();
			list.AddRange(this.InkElementsInRectangle(rectangle, percent, this.fElements));
			return (InkElement[])list.ToArray(typeof(InkElement));
		}

		/// <summary>
		/// Checks only top-level elements, from last to first, so the last in the list wins when
		/// boxes overlap. Tests bounding boxes only and returns null on a miss.
		/// </summary>
		public InkElement InkElementHitTest(Point pt) {
			for(int i = this.fElements.Count - 1; i >= 0; i--) {
				InkElement element = (InkElement)this.fElements[i];
				if(element.BoundingBox.Contains(pt)) return element;
			}
			return null;
		}
		#endregion

		#region Events
		#region BackgroundAnalysisStarted
		public event EventHandler BackgroundAnalysisStarted;
		#endregion
		#region BackgroundAnalysisStopped
		public event EventHandler BackgroundAnalysisStopped;
		#endregion
		#region RecognitionChanged
		/// <summary>
		/// Raised on the analysis thread after each pass, even when the results were dropped, so
		/// handlers may need to marshal to their own thread.
		/// </summary>
		public event EventHandler RecognitionChanged;
		#endregion
		#region SizeChanged
		/// <summary>
		/// Raised only by the analysis thread, and only when the computed size differs.
		/// </summary>
		public event EventHandler SizeChanged;
		#endregion
		#region StationeryChanged
		public event EventHandler StationeryChanged;
		#endregion
		#endregion

		#region Private members
		/// <summary>
		/// Worked example: an element box of 10x20 (area 200) overlapping the rectangle in 10x5
		/// (area 50) gives 25, so it is selected when percent is 25 or less. A selected element's
		/// children are not examined.
		/// </summary>
		private ArrayList InkElementsInRectangle(Rectangle rectangle, float percent, Elements elements) {
			ArrayList list = new ArrayList();
			foreach(InkElement element in elements) {
				bool added = false;
				if(element.BoundingBox.IntersectsWith(rectangle)) {
					Rectangle intersection = Rectangle.Intersect(element.BoundingBox, rectangle);
					if(intersection.Width * intersection.Height / (float)(element.BoundingBox.Width * element.BoundingBox.Height) * 100f >= percent) {
						list.Add(element);
						added = true;
					}
				}
				if(!added && element.Elements.Count > 0) list.AddRange(this.InkElementsInRectangle(rectangle, percent, element.Elements));
			}
			return list;
		}

		private Element Factory(XmlReader xml) {
			switch(xml.Name) {
			case "inkDrawing":
				return InkDrawingElement.FromXml(this, xml, this.fInkIds);
			case "inkParagraph":
				return InkParagraphElement.FromXml(this, xml, this.fInkIds);
			case "inkWord":
				return InkWordElement.FromXml(this, xml, this.fInkIds);
			}
			return null;
		}

		#region Recognition
		/// <summary>
		/// Clears and refills the same Elements object instead of replacing it, so references held
		/// elsewhere stay valid.
		/// </summary>
		private void UpdateRecognition(Elements recognition) {
			this.fElements.Clear();
			this.fElements.AddRange(recognition);
		}
		#endregion

		#region Analysis Thread
		/// <summary>
		/// ExitJob ends the thread and StrokeJob carries edits. DivideJob and RecognitionJob are
		/// steps the thread posts to itself, or receives from the recognizer, tagged with a batch
		/// number.
		/// </summary>
		private abstract class Job {
		}

		private class ExitJob : Job {
		}

		private enum StrokeJobType { Added, Deleting, Moved }
		private class StrokeJob : Job {
			public readonly StrokeJobType Type;
			public readonly AnalysisInfo Analysis;
			public readonly StrokeInfo[] Strokes;
			public readonly Size MinSize;
			public StrokeJob(StrokeJobType type, AnalysisInfo analysis, StrokeInfo[] strokes, Size minSize) {
				this.Type = type;
				this.Analysis = analysis;
				this.Strokes = strokes;
				this.MinSize = minSize;
			}
		}

		/// <summary>
		/// Posted after a stroke pass rather than run immediately, so stroke jobs queued meanwhile
		/// can supersede it through the batch number.
		/// </summary>
		private class DivideJob : Job {
			public readonly int Batch;
			public DivideJob(int batch) {
				this.Batch = batch;
			}
		}

		/// <summary>
		/// Recognition is null when the recognizer reported any status other than NoError.
		/// </summary>
		private class RecognitionJob : Job {
			public readonly RecognitionResult Recognition;
			public readonly int Batch;
			public RecognitionJob(RecognitionResult recognition, int batch) {
				this.Recognition = recognition;
				this.Batch = batch;
			}
		}

		private class RecognitionCustomData {
			public readonly AnalysisInfo Analysis;
			public readonly Elements Elements;
			public RecognitionCustomData(AnalysisInfo analysis, Elements elements) {
				this.Analysis = analysis;
				this.Elements = elements;
			}
		}

		/// <summary>
		/// Tree node used to group paragraphs, lines and words.
		/// </summary>
		private class Node {
			public DivisionUnit Unit;
			public ArrayList Nodes;
			public Node(DivisionUnit unit) {
				this.Unit = unit;
				this.Nodes = new ArrayList();
			}
		}

		/// <summary>
		/// Runs a small state machine. Stroke jobs update working stroke copies and the page size,
		/// then post a DivideJob. Dividing starts background recognition when a context exists, and
		/// its RecognitionJob triggers element building. Every new stroke pass increments batch,
		/// which cancels pending divide or recognition steps. Jobs for a different AnalysisInfo
		/// wait in blocked until the current pass has applied its result.
		/// </summary>
		private void AnalysisThreadProc() {
			AnalysisInfo analysis = null;
			Strokes strokes = null;
			Strokes highlighting = null;
			RecognizerContext context = null;
			Divider divider = null;
			bool exit = false;
			bool dividing = false;
			bool recognizing = false;
			// Holds stroke jobs deferred until the current pass finishes: those for another
			// snapshot, and every job after the first one of a different snapshot.
			ArrayList blocked = new ArrayList();
			ArrayList jobs = new ArrayList();
			DivisionResult division = null;
			RecognitionResult recognition = null;
			DivisionUnits recunits = null;
			Elements elements = null;
			// Incremented for each stroke pass. Divide and recognition jobs carry the value
			// current when posted, and any mismatch is discarded as stale.
			int batch = 0;
			// Set when blocked jobs were moved into jobs, so the next iteration processes them
			// without reading the queue.
			bool resume = false;
			while(true) {
				try {
					bool divide = false;
					bool recognize = false;
					#region Get job
					if(!resume) {
						lock(this.fAnalysisQueue) {
							// Exit waits for any pending divide or recognition step. It disposes
							// this thread's clones and signals idle so waiters wake.
							if(exit && !dividing && !recognizing) {
								if(context != null) context.Dispose();
								if(divider != null) divider.Dispose();
								this.fAnalysisIdleEvent.Set();
								break;
							}
							if(this.fAnalysisQueue.Count == 0) {
								// Idle is signaled only when no divide or recognition result is
								// still expected.
								if(!dividing && !recognizing) this.fAnalysisIdleEvent.Set();
								Monitor.Wait(this.fAnalysisQueue);
							}
							Job queued = this.fAnalysisQueue[0] as Job;
							this.fAnalysisQueue.RemoveAt(0);
							if(queued is ExitJob) {
								exit = true;
								continue;
							}
							if(queued is DivideJob) {
								if(!dividing || (queued as DivideJob).Batch != batch) continue;	// Discard stale job
								divide = true;
							}
							else if(queued is RecognitionJob) {
								if(!recognizing || (queued as RecognitionJob).Batch != batch) continue;	// Discard stale job
								recognition = (queued as RecognitionJob).Recognition;
								recognize = true;
							}
							else {
								// Consecutive StrokeJobs are merged into one pass. The first job
								// of another kind stops the merge and stays queued.
								do {
									jobs.Add(queued);
									if(this.fAnalysisQueue.Count > 0) {
										queued = this.fAnalysisQueue[0] as Job;
										if(!(queued is StrokeJob)) break;
										this.fAnalysisQueue.RemoveAt(0);
									}
									else {
										break;
									}
								} while(true);
							}
						}
					}
					resume = false;
					#endregion

					if(!divide && !recognize) {	// Process stroke jobs...
						#region Process job
						StrokeJob job = jobs[0] as StrokeJob;

						#region Prepare for new document?
						// A new snapshot means a new document, so every working copy is rebuilt.
						// strokes and highlighting are built from CreateAnalysisStrokes(false) and
						// CreateAnalysisStrokes(true), and a third collection goes to the Divider.
						// The recognizer context is cloned for this thread, and without one the
						// Divider gets no recognizer and recognition is skipped.
						if(job.Analysis != analysis) {
							if(dividing || recognizing) {
								blocked.AddRange(jobs);
								jobs.Clear();
								continue;
							}
							if(context != null) context.Dispose();
							if(divider != null) divider.Dispose();
							analysis = job.Analysis;
							strokes = analysis.CreateAnalysisStrokes(false);
							highlighting = analysis.CreateAnalysisStrokes(true);
							Strokes strokes2 = analysis.CreateAnalysisStrokes(false);
							if(analysis.Context != null) {
								divider = new Divider(strokes2, analysis.Context.Clone());
								context = analysis.Context.Clone();
								context.RecognitionWithAlternates += new RecognizerContextRecognitionWithAlternatesEventHandler(Context_RecognitionWithAlternates);
								context.Strokes = divider.Strokes;
							}
							else {
								divider = new Divider(strokes2);
							}
						}
						#endregion

						#region Cancel dividing?
						// The DivideJob already queued is discarded later because batch no longer
						// matches after batch++.
						if(dividing) dividing = false;
						#endregion

						#region Cancel recognizing?
						// Stops the running recognition and undoes the unit transforms applied
						// when it started, so strokes are back in page coordinates before they are
						// edited.
						if(recognizing) {
							context.StopBackgroundRecognition();
							recognizing = false;
							foreach(DivisionUnit unit in recunits) {
								if(unit.Transform.IsInvertible) {
									Matrix transform = unit.Transform.Clone();
									transform.Invert();
									unit.Strokes.Transform(transform);
								}
							}
						}
						#endregion

						while(this.fAnalysisSuspended > 0) System.Threading.Thread.Sleep(100);
						#region Save blocked
						// Takes the leading jobs of the current snapshot; the rest wait in
						// blocked.
						ArrayList same = new ArrayList();
						do {
							same.Add(job);
							jobs.RemoveAt(0);
							if(jobs.Count == 0) break;
							job = jobs[0] as StrokeJob;
						} while(job.Analysis == analysis);
						blocked.AddRange(jobs);
						jobs.Clear();
						#endregion

						Size minsize = Size.Empty;
						bool removed = false;
						Size moved = Size.Empty;
						// With more than 100 jobs, for example 150, the Divider is not updated per
						// job but rebuilt once after the loop.
						bool fast = (same.Count > 100);
						while(same.Count > 0) {
							while(this.fAnalysisSuspended > 0) System.Threading.Thread.Sleep(100);
							job = same[0] as StrokeJob;
							same.RemoveAt(0);
							minsize = job.MinSize;
							// Removal runs before the add branch, so a Moved job replaces the
							// strokes' working copies.
							if(job.Type == StrokeJobType.Deleting || job.Type == StrokeJobType.Moved) {
								StrokeInfo[] infos = analysis.FilterStrokeInfo(job.Strokes, false);
								if(infos.Length > 0) {
									Strokes del = analysis.RemoveAnalysisStrokeInfo(infos);
									strokes.Remove(del);
									if(!fast) divider.Strokes.Remove(del);
								}
								infos = analysis.FilterStrokeInfo(job.Strokes, true);
								if(infos.Length > 0) {
									Strokes del = analysis.RemoveAnalysisStrokeInfo(infos);
									highlighting.Remove(del);
								}
								// Once anything is removed, the page size is recomputed from full
								// bounding boxes and may shrink. Otherwise it only grows to the
								// right and bottom edges of added strokes, tracked in moved.
								removed = true;
							}
							if(job.Type == StrokeJobType.Added || job.Type == StrokeJobType.Moved) {
								StrokeInfo[] infos = analysis.FilterStrokeInfo(job.Strokes, false);
								if(infos.Length > 0) {
									Strokes add = analysis.AddAnalysisStrokeInfo(infos);
									if(!removed) {
										Rectangle add_bb = add.GetBoundingBox();
										moved.Width = Math.Max(moved.Width, add_bb.Right);
										moved.Height = Math.Max(moved.Height, add_bb.Bottom);
									}
									strokes.Add(add);
									if(!fast) divider.Strokes.Add(add);
								}
								infos = analysis.FilterStrokeInfo(job.Strokes, true);
								if(infos.Length > 0) {
									Strokes add = analysis.AddAnalysisStrokeInfo(infos);
									if(!removed) {
										Rectangle add_bb = add.GetBoundingBox();
										moved.Width = Math.Max(moved.Width, add_bb.Right);
										moved.Height = Math.Max(moved.Height, add_bb.Bottom);
									}
									highlighting.Add(add);
								}
							}
						}

						int width = this.Width;
						int height = this.Height;
						// Example: with strokes reaching right 600 and minsize width 800, width
						// becomes 800 even if it was 1000. With only additions reaching 1200 and a
						// current width of 1000, it becomes 1200. The stationery minimum applies
						// last.
						if(removed) {
							Rectangle bounding = strokes.GetBoundingBox();
							width = Math.Max(bounding.Right, minsize.Width);
							height = Math.Max(bounding.Bottom, minsize.Height);
							bounding = highlighting.GetBoundingBox();
							width = Math.Max(width, bounding.Right);
							height = Math.Max(height, bounding.Bottom);
						}
						else {
							width = Math.Max(moved.Width, width);
							height = Math.Max(moved.Height, height);
						}
						width = Math.Max(width, this.Stationery.MinWidth);
						height = Math.Max(height, this.Stationery.MinHeight);
						if(width != this.Width || height != this.Height) {
							this.Width = width;
							this.Height = height;
							if(this.SizeChanged != null) this.SizeChanged(this, new EventArgs());
						}

						// Rebuilds the Divider on a fresh copy of strokes and points the
						// recognizer context at the Divider's strokes again.
						if(fast) {
							divider.Dispose();
							Strokes strokes2 = strokes.Ink.CreateStrokes();
							strokes2.Add(strokes);
							if(analysis.Context != null) {
								divider = new Divider(strokes2, analysis.Context.Clone());
							}
							else {
								divider = new Divider(strokes2);
							}
							if(context != null) context.Strokes = divider.Strokes;
						}
						#endregion

						#region Create queued jobs if needed...
						// Invalidates divide and recognition jobs from earlier passes. With no
						// strokes left to divide, elements are built at once from highlighting
						// only.
						batch++;
						if(divider.Strokes.Count > 0) {
							lock(this.fAnalysisQueue) {
								this.fAnalysisQueue.Add(new DivideJob(batch));
							}
							dividing = true;
							continue;	// Go to start of loop...
						}

						elements = this.DivideAndRecognize(analysis, null, null, highlighting);
						#endregion
					}
					#region Dividing started?
					if(divide) {
						while(this.fAnalysisSuspended > 0) System.Threading.Thread.Sleep(100);
						// With a context, the transform of each paragraph unit is applied to its
						// strokes, and recognition starts tagged with batch. The result returns as
						// a RecognitionJob through Context_RecognitionWithAlternates.
						division = divider.Divide();
						dividing = false;
						if(context != null) {
							recunits = division.ResultByType(InkDivisionType.Paragraph);
							foreach(DivisionUnit unit in recunits) {
								if(unit.Transform.IsInvertible) unit.Strokes.Transform(unit.Transform);
							}
							context.BackgroundRecognizeWithAlternates(batch);
							recognizing = true;
							continue;
						}
						elements = this.DivideAndRecognize(analysis, division, null, highlighting);
						division = null;
					}
					#endregion
					#region Recognizing started?
					if(recognize) {
						while(this.fAnalysisSuspended > 0) System.Threading.Thread.Sleep(100);
						recognizing = false;
						// Undoes the transforms applied before recognition, so element boxes are
						// in page coordinates.
						foreach(DivisionUnit unit in recunits) {
							if(unit.Transform.IsInvertible) {
								Matrix transform = unit.Transform.Clone();
								transform.Invert();
								unit.Strokes.Transform(transform);
							}
						}
						elements = this.DivideAndRecognize(analysis, division, recognition, highlighting);
						division = null;
						recognition = null;
					}
					#endregion

					#region Apply recognition to current...
					lock(this) {
						// Results for a document that has since been replaced or loaded are dropped.
						if(analysis == this.fAnalysis) this.UpdateRecognition(elements);
					}
					// Raised outside the document lock, on this thread.
					if(this.RecognitionChanged != null) this.RecognitionChanged(this, new EventArgs());
					#endregion

					#region Process blocked jobs...
					// Deferred jobs are processed next without waiting on the queue.
					if(blocked.Count > 0) {
						jobs.AddRange(blocked);
						blocked.Clear();
						resume = true;
						continue;	// Return to start of loop...
					}
					#endregion
				}
				catch(Exception) {
					// The failed pass is abandoned so the thread can still go idle and exit.
					dividing = false;
					recognizing = false;
					resume = false;
					jobs.Clear();
				}
			}
		}

		/// <summary>
		/// Builds a paragraph, line and word tree from the division: a line joins the paragraph
		/// containing its first stroke, and a word joins the line containing its first stroke. A
		/// unit with no such parent becomes its own paragraph, and line where needed, and empty
		/// units are skipped. With a null division, only the highlighting drawing is produced.
		/// </summary>
		private Elements DivideAndRecognize(AnalysisInfo analysis, DivisionResult division, RecognitionResult recognition, Strokes highlighting) {
			Elements elements = new Elements(this, typeof(InkElement));
			if(division != null) {
				DivisionUnits pars = division.ResultByType(InkDivisionType.Paragraph);
				DivisionUnits lines = division.ResultByType(InkDivisionType.Line);
				DivisionUnits words = division.ResultByType(InkDivisionType.Segment);
				DivisionUnits draws = division.ResultByType(InkDivisionType.Drawing);

				RecognitionAlternate alt = null;
				if(recognition != null) alt = recognition.TopAlternate;

				ArrayList nodes = new ArrayList();
				foreach(DivisionUnit par in pars) {
					if(par.Strokes.Count > 0) nodes.Add(new Node(par));
				}
				foreach(DivisionUnit line in lines) {
					if(line.Strokes.Count > 0) {
						bool found = false;
						foreach(Node parnode in nodes) {
							if(parnode.Unit.Strokes.Contains(line.Strokes[0])) {
								parnode.Nodes.Add(new Node(line));
								found = true;
								break;
							}
						}

						if(!found) {
							Node parnode = new Node(line);
							nodes.Add(parnode);
							Node linenode = new Node(line);
							parnode.Nodes.Add(linenode);
						}
					}
				}
				foreach(DivisionUnit word in words) {
					if(word.Strokes.Count > 0) {
						bool found = false;
						foreach(Node parnode in nodes) {
							foreach(Node linenode in parnode.Nodes) {
								if(linenode.Unit.Strokes.Contains(word.Strokes[0])) {
									linenode.Nodes.Add(new Node(word));
									found = true;
									break;
								}
							}
							if(found) break;
						}
						if(!found) {
							Node parnode = new Node(word);
							nodes.Add(parnode);
							Node linenode = new Node(word);
							parnode.Nodes.Add(linenode);
							linenode.Nodes.Add(new Node(word));
						}
					}
				}

				// After the first exception from reading Confidence, later reads in this call are
				// skipped and defaults are used: Strong for the first alternate, Poor for the
				// rest.
				bool errors = false;
				foreach(Node parnode in nodes) {
					Rectangle parbox = Rectangle.Empty;
					Elements parel = new Elements(this, typeof(InkLineElement));
					foreach(Node linenode in parnode.Nodes) {
						Rectangle linebox = Rectangle.Empty;
						Elements lineel = new Elements(this, typeof(InkWordElement));
						foreach(Node wordnode in linenode.Nodes) {
							while(this.fAnalysisSuspended > 0) System.Threading.Thread.Sleep(100);
							StrokeIds ids = analysis.StrokeIdsFromAnalysisStrokes(wordnode.Unit.Strokes);
							InkWordElement inkword = new InkWordElement(this, wordnode.Unit.Strokes.GetBoundingBox(), ids, new Alternates(this));
							linebox = linebox.IsEmpty ? inkword.BoundingBox : Rectangle.Union(linebox, inkword.BoundingBox);
							lineel.Add(inkword);
							string recword = wordnode.Unit.RecognitionString;
							if(alt != null) {
								// Locates the word in the full recognition result through its
								// first stroke, then asks for up to 10 alternates of that text
								// range.
								Strokes sel = wordnode.Unit.Strokes.Ink.CreateStrokes();
								sel.Add(wordnode.Unit.Strokes[0]);
								int textPos = 0, textLen = 0;
								alt.GetTextRangeFromStrokes(sel, ref textPos, ref textLen);
								if(textLen > 0) {
									RecognitionAlternates alts = recognition.GetAlternatesFromSelection(textPos, textLen, 10);
									if(alts.Count > 0) {
										RecognitionConfidence conf = RecognitionConfidence.Strong;
										if(!errors) {
											try {conf = alts[0].Confidence;} catch(Exception) {errors = true;}
										}
										int limit;
										// Strong confidence keeps 3 alternates, Intermediate 5,
										// any other 10, capped at the number available; for
										// example, Intermediate with 4 alternates keeps 4.
										if(conf == RecognitionConfidence.Strong) limit = 3; else if(conf == RecognitionConfidence.Intermediate) limit = 5; else limit = 10;
										limit = Math.Min(limit, alts.Count);
										for(int i = 0; i < limit; i++) {
											RecognitionAlternate alternate = alts[i];
											conf = (i == 0) ? RecognitionConfidence.Strong : RecognitionConfidence.Poor;
											if(!errors) {
												try {conf = alternate.Confidence;} catch(Exception) {errors = true;}
											}
											// When the division's string differs from the top
											// alternate, the division string goes first with the
											// top confidence and the top alternate is demoted to
											// Poor; for example, "cat" then "cot". Later
											// alternates equal to the division string are skipped
											// so it appears only once.
											if(i == 0) {
												if(alternate.ToString() != recword) {
													inkword.Alternates.Add(new Alternate(this, recword, conf));
													conf = RecognitionConfidence.Poor;
												}
												inkword.Alternates.Add(new Alternate(this, alternate.ToString(), conf));
											}
											else if(alternate.ToString() != recword) {
												inkword.Alternates.Add(new Alternate(this, alternate.ToString(), conf));
											}
										}
									}
								}
							}
						}
						InkLineElement inkline = new InkLineElement(this, linebox, analysis.InkIds, lineel);
						parbox = parbox.IsEmpty ? inkline.BoundingBox : Rectangle.Union(parbox, inkline.BoundingBox);
						parel.Add(inkline);
					}
					// The paragraph keeps its unit's transform; for fallback paragraphs, that is
					// the transform of the line or word unit.
					InkParagraphElement inkpar = new InkParagraphElement(this, parbox, analysis.InkIds, parnode.Unit.Transform, parel);
					elements.Add(inkpar);
				}
				foreach(DivisionUnit drawing in draws) {
					if(drawing.Strokes.Count > 0) elements.Add(new InkDrawingElement(this, drawing.Strokes.GetBoundingBox(), analysis.StrokeIdsFromAnalysisStrokes(drawing.Strokes)));
				}
			}
			// All highlighting strokes form one drawing element, added last.
			if(highlighting.Count > 0) {
				elements.Add(new InkDrawingElement(this, highlighting.GetBoundingBox(), analysis.StrokeIdsFromAnalysisStrokes(highlighting)));
			}
			return elements;
		}
		
		/// <summary>
		/// Runs on the recognizer's callback thread. The batch comes back through CustomData. The
		/// idle event is not reset here because the thread stays non-idle while recognizing.
		/// </summary>
		private void Context_RecognitionWithAlternates(object sender, RecognizerContextRecognitionWithAlternatesEventArgs e) {
			lock(this.fAnalysisQueue) {
				RecognitionResult recognition = null;
				if(e.RecognitionStatus == RecognitionStatus.NoError) recognition = e.Result;
				RecognitionJob job = new RecognitionJob(recognition, (int)e.CustomData);
				this.fAnalysisQueue.Add(job);
				Monitor.Pulse(this.fAnalysisQueue);
			}
		}
		#endregion
		#endregion

		#region Finalization and disposal
		/// <summary>
		/// Only stops and joins the analysis thread.
		/// </summary>
		public void Dispose() {
			this.StopBackgroundAnalysis();
		}
		#endregion
	}
}
