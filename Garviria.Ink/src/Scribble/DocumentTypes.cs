/*
 * Holds a document's page collection and helper types used for ink analysis and term search. Pages
 * keeps its list behind a lock on the owning Document and accepts only pages of that document when
 * adding or inserting. It raises before and after events around each change while that lock is
 * held. AnalysisInfo copies a page's ungrouped ink strokes into a separate Ink object and keeps
 * maps in both directions so analysis results can be traced back to StrokeIds, with StrokeInfo as
 * the snapshot of each stroke. DocumentTermEnumerator walks pages and their elements depth first
 * through a stack of enumerators, yielding terms and, for recognized ink and flags, a list of
 * alternates.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Drawing;
using Microsoft.Ink;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using Microsoft.Win32.SafeHandles;

namespace Garviria.Ink.Scribble
{
	#region Delegate Pages

	/// <summary>
	/// Signature shared by the four Pages events; the affected page arrives in PageEventArgs.
	/// </summary>
	public delegate void PageEventHandler(Object sender, PageEventArgs e);

	public class PageEventArgs : EventArgs
	{
		#region Members

		private Page	fPage;

		#endregion
		
		#region Methods

		public PageEventArgs(Page page)
		{
			fPage = page;
		}

		#endregion

		#region Properties

		public Page Page
		{
			get { return fPage; }
		}

		#endregion
	}

	#endregion
	#region Class Pages

	/// <summary>
	/// Page list of one Document. Most reads and every change lock on that Document, which is also
	/// SyncRoot, so callers can take the same lock to group several calls.
	/// </summary>
	public sealed class Pages : IList
	{
		#region Events

		/// <summary>
		/// Adding and Removing are raised before the list changes and Added and Removed after it,
		/// all inside the document lock, so handlers run on the calling thread while holding it.
		/// </summary>
		public event PageEventHandler	PageAdding;
		public event PageEventHandler	PageAdded;
		public event PageEventHandler	PageRemoving;
		public event PageEventHandler	PageRemoved;

		#endregion
		#region Methods

		public Pages(Document document)
		{
			fDocument = document;
			fList = new ArrayList();
		}

		#endregion
		#region Properties

		public Document Document
		{
			get { return fDocument; }
		}

		#region IList interface

		public bool IsSynchronized
		{
			get { return true; }
		}

		public object SyncRoot
		{
			get { return fDocument; }
		}

		#region ICollection interface

		public int Count
		{
			get
			{
				int c;

				lock (fDocument)
					c = fList.Count;
				return c;
			}
		}

		bool IList.IsFixedSize
		{
			get { return false; }
		}

		bool IList.IsReadOnly
		{
			get { return false; }
		}

		#endregion
		#region Indexing

		/// <summary>
		/// The setter replaces the entry directly; it raises no events and does not check the
		/// page's document.
		/// </summary>
		public Page this[int index]
		{
			get
			{
				Page	p;

				lock (fDocument)
					p = fList[index] as Page;
				return p;
			}
			set
			{
				lock (fDocument)
					fList[index] = value;
			}
		}

		object IList.this[int index]
		{
			get { return this[index]; }
			set { this[index] = (Page) value; }
		}

		#endregion
		#endregion
		#endregion
		#region Fields

		private Document	fDocument;
		private ArrayList	fList;

		#endregion

		#region Methods

		#region IList interface

		#region IEnumerable interface

		public IEnumerator GetEnumerator()
		{
			IEnumerator	e;

			// Enumerates a copied array, so the list may change during a loop without breaking the
			// enumerator; ToArray with typeof(Page) throws if an entry is not a Page.
			lock (fDocument)
				e = ((Page[])fList.ToArray(typeof(Page))).GetEnumerator();
			return e;
		}

		#region ICollection interface

		/// <summary>
		/// The copy methods and ToArray read the list without taking the document lock; callers
		/// wanting a consistent copy can lock SyncRoot first.
		/// </summary>
		void ICollection.CopyTo(Array array, int index)
		{
			fList.CopyTo(array, index);
		}

		public void CopyTo(Page[] array, int index)
		{
			fList.CopyTo(array, index);
		}

		public Page[] ToArray()
		{
			return (Page[]) fList.ToArray(typeof(Page));
		}

		#endregion

		#endregion

		#region Methods


		#region Query

		/// <summary>
		/// Takes an Element rather than a Page; the list lookup compares entries with Equals.
		/// </summary>
		public bool Contains(Element element)
		{
			bool	contains;

			lock (fDocument)
				contains = fList.Contains(element);
			return contains;
		}

		bool IList.Contains(object item)
		{
			return Contains((Element) item);
		}

		public int IndexOf(Page page)
		{
			int	i;

			lock (fDocument)
				i = fList.IndexOf(page);
			return i;
		}

		int IList.IndexOf(object item)
		{
			return IndexOf((Page) item);
		}

		#endregion
		#region Add/Remove/Insert

		public int Add(Page page)
		{
			// A page from another document is rejected before locking, so no event is raised for
			// it; a null page throws on the Document access.
			if (fDocument != page.Document)
			{
				throw new ArgumentException("The page argument's document object is not the same the pages collection's document object.", "page");
			}

			int	rv;
			
			lock (fDocument)
			{
				if (PageAdding != null)
					PageAdding(this, new PageEventArgs(page));
				// Returns the index ArrayList gave the page, which equals the Count before the
				// add.
				rv = fList.Add(page);
				if (PageAdded != null)
					PageAdded(this, new PageEventArgs(page));
			}
			return rv;
		}

		int IList.Add(object item)
		{
			return Add((Page) item);
		}

		public void AddRange(Pages pages)
		{
			// Only the source collection's document is compared. Every Adding event fires before
			// any page is added and every Added event after, so an Added handler already sees the
			// whole range in the list.
			if (fDocument != pages.fDocument)
			{
				throw new ArgumentException("The pages argument's root object is not the same the pages collection's root object.", "pages");
			}

			lock (fDocument)
			{
				if (PageAdding != null)
				{
					foreach (Page page in pages.fList)
						PageAdding(this, new PageEventArgs(page));
				}
				fList.AddRange(pages.fList);
				if (PageAdded != null)
				{
					foreach (Page page in pages.fList)
						PageAdded(this, new PageEventArgs(page));
				}
			}
		}

		public void Insert(int index, Page page)
		{
			if (fDocument != page.Document)
			{
				throw new ArgumentException("The page argument's document object is not the same the pages collection's document object.", "page");
			}
			lock (fDocument)
			{
				if (PageAdding != null)
					PageAdding(this, new PageEventArgs(page));
				fList.Insert(index, page);
				if (PageAdded != null)
					PageAdded(this, new PageEventArgs(page));
			}
		}

		void IList.Insert(int index, object item)
		{
			Insert(index, (Page) item);
		}

		public void Remove(Page page)
		{
			lock (fDocument)
			{
				int	index;

				// PageRemoving is raised even when the page is not in the list; PageRemoved only
				// when it was found and removed.
				if (PageRemoving != null)
					PageRemoving(this, new PageEventArgs(page));
				index = fList.IndexOf(page);
				if (index >= 0)
				{
					fList.RemoveAt(index);
					if (PageRemoved != null)
						PageRemoved(this, new PageEventArgs(page));
				}
			}
		}

		void IList.Remove(object item)
		{
			Remove((Page) item);
		}

		public void RemoveAt(int index)
		{
			lock (fDocument)
			{
				// The page is read first, so an out-of-range index throws here before any event;
				// the as cast yields null for a non-Page entry.
				Page	page = fList[index] as Page;

				if (PageRemoving != null)
					PageRemoving(this, new PageEventArgs(page));
				fList.RemoveAt(index);
				if (PageRemoved != null)
					PageRemoved(this, new PageEventArgs(page));
			}
		}

		public void Clear()
		{
			lock (fDocument)
			{
				if (PageRemoving != null)
				{
					foreach (Page page in fList)
						PageRemoving(this, new PageEventArgs(page));
				}
				{
					// The copy lets Removed be raised for each former page after the list is
					// already empty; Removing was raised for all of them while they were still
					// present.
					ArrayList	copy = new ArrayList(fList);

					fList.Clear();
					if (PageRemoved != null)
					{
						foreach (Page page in copy)
							PageRemoved(this, new PageEventArgs(page));
					}
				}
			}
		}

		#endregion

		#endregion

		#endregion

		#endregion
	}

	#endregion
	#region Class WebPart

	/// <summary>
	/// Holds one web part's data, content type, transfer encoding and location, set once in the
	/// constructor and read-only afterwards.
	/// </summary>
	public class WebPart
	{
		#region Fields

		private string		fData;
		private string		fContentType;
		private string		fContentTransferEncoding;
		private string		fLocation;

		#endregion

		#region Methods

		public WebPart(string data, string contentType, string contentTransferEncoding, string location)
		{
			fData = data;
			fContentType = contentType;
			fContentTransferEncoding = contentTransferEncoding;
			fLocation = location;
		}

		#endregion

		#region Properties

		public string Data
		{
			get { return fData; }
		}

		public string ContentType
		{
			get { return fContentType; }
		}

		public string ContentTransferEncoding
		{
			get { return fContentTransferEncoding; }
		}

		public string Location
		{
			get { return fLocation; }
		}

		#endregion
	}

	#endregion
	#region Class StrokeInfo


	/// <summary>
	/// Snapshot of one ink stroke: its Id, the StrokeId from InkIds, its points and a cloned set of
	/// drawing attributes, so later edits to the live stroke's attributes do not change it.
	/// </summary>
	internal class StrokeInfo
	{
		#region Private members

		private	int						fId;
		private StrokeId				fStrokeId;
		private Point[]					fPoints;
		private DrawingAttributes		fDrawingAttributes;
		private bool					fHighlighter;

		#endregion

		#region Public methods

		public StrokeInfo(InkIds inkIds, Stroke stroke)
		{
			fId = stroke.Id;
			fStrokeId = inkIds.GetStrokeId(fId);
			fPoints = stroke.GetPoints();
			fDrawingAttributes = stroke.DrawingAttributes.Clone();
			// A stroke counts as a highlighter only when its raster operation is MaskPen; a pen
			// drawing with CopyPen, for example, gives false.
			fHighlighter = (fDrawingAttributes.RasterOperation == RasterOperation.MaskPen);
		}
		
		#region Properties

		public int Id
		{
			get { return fId; }
		}

		public StrokeId StrokeId
		{
			get { return fStrokeId; }
		}

		public Point[] Points
		{
			get { return fPoints; }
		}

		public DrawingAttributes DrawingAttributes
		{
			get { return fDrawingAttributes; }
		}

		public bool Highlighter
		{
			get { return fHighlighter; }
		}

		#endregion

		#endregion
	}

	#endregion
	#region Class AnalysisInfo

	/// <summary>
	/// Analysis copy of one page's ink. Copied strokes live in their own Ink object;
	/// fInkToAnalysisMap goes from a source stroke Id to the copied Stroke, and fAnalysisToInkMap
	/// from a copied stroke Id back to the source StrokeId.
	/// </summary>
	internal class AnalysisInfo
	{
		#region Private members

		private Page			fPage;
		private	InkIds			fInkIds;
		private Microsoft.Ink.Ink	fAnalysisInk;
		private Hashtable		fInkToAnalysisMap;
		private Hashtable		fAnalysisToInkMap;
		private RecognizerContext	fContext;

		#endregion

		#region Public methods

		public AnalysisInfo(Page page, InkIds inkIds)
		{
			fPage = page;
			fInkIds = inkIds;
			fAnalysisInk = new Microsoft.Ink.Ink();
			fInkToAnalysisMap = new Hashtable();
			fAnalysisToInkMap = new Hashtable();
			fContext = page.Document.RecognizerContext;
			{
				// Starts from the strokes of the page's ink and takes out those returned by
				// GetStrokes(true) on each group element, so only strokes outside groups are
				// copied.
				Strokes		ignoreStrokes = inkIds.Ink.Strokes;

				foreach (DrawElement drawElement in page.DrawElements)
				{
					if (drawElement is GroupElement)
					{
						ignoreStrokes.Remove(((GroupElement) drawElement).GetStrokes(true));
					}
				}

				{
					StrokeInfo[]	info = StrokeInfoFromInkStrokes(ignoreStrokes);

					AddAnalysisStrokeInfo(info);
				}
			}
		}

		#region Properties

		public Page 				Page
		{
			get { return fPage; }
		}

		public	InkIds				InkIds
		{
			get { return fInkIds; }
		}

		public	RecognizerContext	Context
		{
			get { return fContext; }
		}

		#region methods

		public StrokeInfo[] StrokeInfoFromInkStrokes(Strokes strokes)
		{
			StrokeInfo[]	info = new StrokeInfo[strokes.Count];

			for (int ii = 0 ; ii < strokes.Count ; ++ii)
			{
				info[ii] = new StrokeInfo(fInkIds, strokes[ii]);
			}
			return info;
		}

		/// <summary>
		/// Keeps entries whose Highlighter equals the flag; passing false returns the ordinary pen
		/// strokes.
		/// </summary>
		public	StrokeInfo[]	FilterStrokeInfo(StrokeInfo[] info, bool highlighter)
		{
			ArrayList	list = new ArrayList();

			foreach	(StrokeInfo i in info)
			{
				if ((highlighter && i.Highlighter) || (!highlighter && !i.Highlighter))
				list.Add(i);
			}

			return list.ToArray(typeof(StrokeInfo)) as StrokeInfo[];
		}

		/// <summary>
		/// Same split as FilterStrokeInfo, but over strokes already in the analysis ink, tested on
		/// MaskPen directly.
		/// </summary>
		public Strokes CreateAnalysisStrokes(bool highlighter)
		{
			Strokes	strokes = fAnalysisInk.CreateStrokes();

			foreach (Stroke stroke in fAnalysisInk.Strokes)
			{
				if (highlighter && stroke.DrawingAttributes.RasterOperation == RasterOperation.MaskPen ||
					!highlighter && stroke.DrawingAttributes.RasterOperation != RasterOperation.MaskPen)
					strokes.Add(stroke);
			}
			return strokes;
		}

		public Strokes AddAnalysisStrokeInfo(StrokeInfo[] info)
		{
			Strokes		strokes = fAnalysisInk.CreateStrokes();

			for (int ii = 0 ; ii < info.Length ; ++ii)
			{
				// The new stroke takes the cloned attributes from the StrokeInfo, which keeps its
				// highlighter state.
				Stroke		stroke = fAnalysisInk.CreateStroke(info[ii].Points);
				
				stroke.DrawingAttributes = info[ii].DrawingAttributes;
				strokes.Add(stroke);
				// Hashtable.Add throws on a key already present, so adding the same source stroke
				// Id twice throws; the stroke for it has been created by then.
				fInkToAnalysisMap.Add(info[ii].Id, stroke);
				fAnalysisToInkMap.Add(stroke.Id, info[ii].StrokeId);
			}
			return strokes;
		}

		public Strokes RemoveAnalysisStrokeInfo(StrokeInfo[] info)
		{
			Strokes		strokes = fAnalysisInk.CreateStrokes();

			for (int ii = 0 ; ii < info.Length ; ++ii)
			{
				// Each entry must have been added earlier; its copied stroke is removed from both
				// maps and deleted from the analysis ink.
				Stroke		stroke = fInkToAnalysisMap[info[ii].Id] as Stroke;

				strokes.Add(stroke);
				fInkToAnalysisMap.Remove(info[ii].Id);
				fAnalysisToInkMap.Remove(stroke.Id);
				fAnalysisInk.DeleteStroke(stroke);
			}
			return strokes;
		}

		public StrokeIds StrokeIdsFromAnalysisStrokes(Strokes strokes)
		{
			StrokeIds	ids = fInkIds.CreateStrokeIds();

			foreach (Stroke stroke in strokes)
			{
				// Maps each analysis stroke back to its source StrokeId; a stroke not added
				// through AddAnalysisStrokeInfo looks up null.
				ids.Add(fAnalysisToInkMap[stroke.Id] as StrokeId);
			}
			return ids;
		}

		#endregion

		#endregion

		#endregion
	}

	#endregion

	#region Class DocumentTermEnumerator

	/// <summary>
	/// Enumerates search terms over a whole document. A stack holds one enumerator per level of
	/// pages, elements, flags and text parsers, and the whole MoveNext runs under the document
	/// lock.
	/// </summary>
	public class DocumentTermEnumerator : IEnumerator
	{
		#region Members

		private Document		fDocument;
		private Stack			fStack;
		private string			fTerm;
		private ArrayList		fAlternates;
		private bool			fReportFlagTerms;

		#endregion

		#region ctor

		/// <summary>
		/// Starts from a snapshot enumerator of the pages; reportFlagTerms decides whether flags
		/// yield terms.
		/// </summary>
		internal DocumentTermEnumerator(Document document, bool reportFlagTerms)
		{
			fDocument = document;
			lock (fDocument)
			{
				fStack = new Stack();
				fStack.Push(fDocument.Pages.GetEnumerator());
				fTerm = null;
				fAlternates = null;
				fReportFlagTerms = reportFlagTerms;
			}
		}

		#endregion

		#region Properties

		public string Term
		{
			get { return fTerm; }
		}

		#endregion

		#region Methods

		/// <summary>
		/// Returns a new array on each call, or null when the current term has no alternates.
		/// </summary>
		public string[] Alternates()
		{
			if (fAlternates != null)
				return (string[]) fAlternates.ToArray(typeof(string));
			return null;
		}

		public void Reset()
		{
			lock (fDocument)
			{
				fStack.Clear();
				fStack.Push(fDocument.Pages.GetEnumerator());
				fTerm = null;
				fAlternates = null;
			}
		}

		#endregion

		#region IEnumerator interface

		object IEnumerator.Current
		{
			get { return Term; }
		}

		public bool MoveNext()
		{
			// Cleared at the start of every step so that Alternates never carries over from the
			// previous term.
			fAlternates = null;
			lock (fDocument)
			{
				while (fStack.Count > 0)
				{
					// The top enumerator is advanced; when it runs out it is popped and its parent
					// resumes, and enumeration ends when the stack is empty.
					IEnumerator		ie = (IEnumerator) fStack.Peek();

					if (ie.MoveNext())
					{
						if (ie.Current is Page)
						{
							Page		page = (Page) ie.Current;

							if (page.IBinder != null)
							{
								// Pushed in this order so the stack yields ink elements first,
								// then draw elements, then binder terms.
								fStack.Push(page.IBinder.GetTermEnumerator());
							}
							fStack.Push(page.DrawElements.GetEnumerator());
							fStack.Push(page.InkElements.GetEnumerator());
						}
						else if (ie.Current is Element)
						{
							// Children are pushed first, so a text element yields its flags, then
							// its text terms, then its children. Among elements, only ink words
							// and ink drawings yield a term of their own; pushed children are
							// visited on later calls.
							fStack.Push((ie.Current as Element).Elements.GetEnumerator());
							if (ie.Current is TextElement)
							{
								fStack.Push(new TextTermParser((ie.Current as TextElement).GetRawText()));
								fStack.Push((ie.Current as TextElement).GetFlags().GetEnumerator());
							}
							else if (ie.Current is DrawElement)
							{
								fStack.Push((ie.Current as DrawElement).GetFlags().GetEnumerator());
							}
							else if (ie.Current is InkWordElement)
							{
								InkWordElement	inkWordElement = (InkWordElement) ie.Current;

								if (inkWordElement.Alternates.Count > 0)
								{
									// The first alternate gives the term; each term parsed from
									// any alternate that differs from it is added once. If the
									// first normalizes to "cat" and the others parse to "cot" and
									// "cot", the alternates become just "cot"; an empty list turns
									// back into null.
									fTerm = TermParser.Normalize(inkWordElement.Alternates[0].Text);
									fAlternates = new ArrayList();
									foreach (Alternate alternate in inkWordElement.Alternates)
									{
										TextTermParser	parser = new TextTermParser(alternate.Text);

										while (parser.MoveNext())
										{
											if (parser.Term != fTerm)
											{
												bool	found = false;

												foreach (string alt in fAlternates)
												{
													if (parser.Term == alt)
													{
														found = true;
														break;
													}
												}
												if (!found)
													fAlternates.Add(parser.Term);
											}
										}
									}
									if (fAlternates.Count == 0)
										fAlternates = null;
									return true;
								}
							}
							else if (ie.Current is InkDrawingElement)
							{
								InkDrawingElement	inkDrawingElement = (InkDrawingElement) ie.Current;

								// Drawing alternates may also be null; an element without
								// alternates yields nothing, and the loop goes on into its
								// children.
								if (inkDrawingElement.Alternates != null && inkDrawingElement.Alternates.Count > 0)
								{
									fTerm = TermParser.Normalize(inkDrawingElement.Alternates[0].Text);
									fAlternates = new ArrayList();
									foreach (Alternate alternate in inkDrawingElement.Alternates)
									{
										TextTermParser	parser = new TextTermParser(alternate.Text);

										while (parser.MoveNext())
										{
											if (parser.Term != fTerm)
											{
												bool	found = false;

												foreach (string alt in fAlternates)
												{
													if (parser.Term == alt)
													{
														found = true;
														break;
													}
												}
												if (!found)
													fAlternates.Add(parser.Term);
											}
										}
									}
									if (fAlternates.Count == 0)
										fAlternates = null;
									return true;
								}
							}
						}
						else if (ie.Current is Alternate)
						{
							// Alternate objects are normalized, while strings from text parsers or
							// binder enumerators are returned as they come.
							fTerm = TermParser.Normalize((ie.Current as Alternate).Text);
							return true;
						}
						else if (ie.Current is string)
						{
							fTerm = (ie.Current as string);
							return true;
						}
						else if (fReportFlagTerms && ie.Current is Flag)
						{
							Flag	flag = (Flag) ie.Current;

							// The term names the flag type and its properties go into alternates;
							// an opaque red ForeColor, for example, gives
							// ".flag.forecolor:ffff0000", and a checked checkable flag adds
							// ".flag.checked:1" plus ".flag.checked.typename:" followed by the
							// type name.
							fTerm = String.Format(CultureInfo.InvariantCulture, ".flag.typename:{0}", flag.TypeName);

							fAlternates = new ArrayList();
							fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.forecolor:{0:x8}", flag.ForeColor.ToArgb()));
							fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.backcolor:{0:x8}", flag.BackColor.ToArgb()));
							fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.iconindex:{0}", flag.IconIndex));
							fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.checkable:{0}", flag.IsCheckable ? 1 : 0));
							fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.checked:{0}", flag.Checked ? 1 : 0));
							if (flag.IsCheckable)
							{
								if (flag.Checked)
									fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.checked.typename:{0}", flag.TypeName));
								else	
									fAlternates.Add(String.Format(CultureInfo.InvariantCulture, ".flag.unchecked.typename:{0}", flag.TypeName));
							}
							return true;
						}
					}
					else
					{
						fStack.Pop();
					}
				}
			}
			return false;
		}

		#endregion
	}

	#endregion
}
