using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Globalization;

using System.Windows.Forms;

using Garviria.Ink;
using Garviria.Ink.EditOperations;
using Garviria.Ink.Dialogs;

using Microsoft.Ink;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;

namespace Garviria.Ink.Note
{
    [ToolboxBitmap(typeof(Note))]
    [Designer(typeof(Designer))]
    public class Note : Doodle
    {
        private const int EXTEND_AMOUNT = 4680;
        private const int DEFAULT_SNAP = 952;
        private const int SCROLL_SMALL_CHANGE = 635;
        private const int SCROLL_MARGIN = 317;

        private System.ComponentModel.IContainer components;

        // private flags
        private bool fInitialized = false;
        private Document fDocument = null;
        private bool fBackgroundAnalyze = true;
        private bool fSnapToLine = true;
        private bool fRenderTitle = true;

        // selection variables
        private System.Windows.Forms.Timer fSelectionTimer;
        private bool fIgnoreClickSelectAfterLasso = false; // this is needed to fix mouse emulation click-select bug
        private bool fDragging = false;
        private Point fTrackingPoint = new Point(-1, -1);
        private Point fSnapOffset = new Point(-1, -1);
        private ScrollingDirections fScrollingDirections = ScrollingDirections.Both;
        private Strokes fSelectionStrokes = null;

        //
        // Scrolling Data
        //
        private Size fBarSize = Size.Empty;

        //
        // Last Click Info
        //
        private LastClickInfo fLastClickInfo = new LastClickInfo();

        //
        // Highlight Info
        // 
        private Color fHighlightColor = Color.Gold;
        private Rectangle[] fHighlightRectangles = null;

        //
        // Find State
        //
        private FindCursor fFindCursor = new FindCursor();
        private Dialogs.Find fFindDialog = null;

        //
        // Context Menu
        //
        private MenuItem fCopyAsTextMenuItem;
        private System.Windows.Forms.MenuItem fFormatMenuItem;

        //
        // delegates
        //
        private EventHandler RecognitionUpdated = null;
        private HScrollBar fHScrollBar;
        private VScrollBar fVScrollBar;
        private Panel fScrollPanel;
        private EventHandler SizeUpdated = null;
        //
        // Serializable properties to save by asp.net
        //
        private ColorCollection fColorCollection = new ColorCollection();
        private WritingInstruments fWritingInstruments = new WritingInstruments();
        private string fCachedData = null;

        public Note()
        {
            this.InitializeComponent();

            //
            // add handlers
            // 
            this.RecognitionUpdated = new EventHandler(This_RecognitionUpdated);
            this.SizeUpdated = new EventHandler(This_SizeUpdated);
            fDocument = new Document();
            fDocument.RecognitionChanged += new EventHandler(Document_RecognitionChanged);
            fDocument.SizeChanged += new EventHandler(Document_SizeChanged);
            fDocument.StartBackgroundAnalysis();

            // The base control shares the document's ink ids so stroke selections resolve against
            // this document.
            base.InkIds = fDocument.InkIds;

            // Overrides the 50 ms interval set in InitializeComponent.
            fSelectionTimer.Interval = 100;

            //
            // find dialog
            // 
            fFindDialog = new Garviria.Ink.Dialogs.Find();
            fFindDialog.Activated += new EventHandler(FindDialog_Activated);
            fFindDialog.Deactivate += new EventHandler(FindDialog_Deactivate);
            fFindDialog.FindNext += new EventHandler(FindDialog_FindNext);
            fFindDialog.Closing += new CancelEventHandler(FindDialog_Closing);

            // context menu
            // insert after copy
            fCopyAsTextMenuItem = new MenuItem(Strings.Load("CopyAsTextMenu"), new EventHandler(CopyAsText_Clicked));
            fFormatMenuItem = new MenuItem("Format Ink...", new EventHandler(Format_Clicked));

            // The Copy As Text item goes right after every item labelled "Copy"; the label must
            // match exactly.
            for (int i = 0; i < this.ContextMenu.MenuItems.Count; i++)
            {
                MenuItem mnuItem = this.ContextMenu.MenuItems[i];
                if (mnuItem.Text == "Copy")
                {
                    // insert after copy
                    this.ContextMenu.MenuItems.Add(i + 1, fCopyAsTextMenuItem);
                }
            }
            this.ContextMenu.MenuItems.Add(fFormatMenuItem);

            this.ContextMenu.Popup += new EventHandler(ContextMenu_Popup);


            //
            // Horizontal scroll bar
            // 
            fHScrollBar.SmallChange = SCROLL_SMALL_CHANGE;
            fHScrollBar.Scroll += new ScrollEventHandler(HScrollBar_Scroll);
            fHScrollBar.Left = 0;

            //
            // Vertical scroll bar
            //
            fVScrollBar.SmallChange = SCROLL_SMALL_CHANGE;
            fVScrollBar.Scroll += new ScrollEventHandler(VScrollBar_Scroll);
            fVScrollBar.Top = 0;

            //
            // Scroll Panel
            // 
            fScrollPanel.Width = SystemInformation.VerticalScrollBarWidth;
            fScrollPanel.Height = SystemInformation.HorizontalScrollBarHeight;
            fScrollPanel.Location = new Point(this.Size.Width - fScrollPanel.Width,
                this.Size.Height - fScrollPanel.Height);

            //
            // Giddyup the scroll bars
            //
            fVScrollBar.Left = fScrollPanel.Left;
            fHScrollBar.Top = fScrollPanel.Top;
            fHScrollBar.Width = this.Width - fScrollPanel.Width;
            fVScrollBar.Height = this.Height - fScrollPanel.Height;

            Size screenSize = this.PixelToInkSpace(this.Size);
            fHScrollBar.LargeChange = screenSize.Width;
            fVScrollBar.LargeChange = screenSize.Height;
            fHScrollBar.Maximum = screenSize.Width - 1;
            fVScrollBar.Maximum = screenSize.Height - 1;

            //
            // scroll sizes are based on bar sizes
            // 
            fBarSize = new Size(SystemInformation.VerticalScrollBarWidth, SystemInformation.HorizontalScrollBarHeight);

            //
            // initial states
            //
            this.ScrollingDirections = ScrollingDirections.Both;

            //
            // set initialized flag
            // 
            fInitialized = true;
        }

        //
        // Ink
        // 
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override Microsoft.Ink.Ink Ink
        {
            get
            {
                return base.Ink;
            }
            set
            {
                fDocument.Ink = value;
                base.Ink = fDocument.Ink;
                this.UpdateScrollSize();
                this.ScrollPosition = Point.Empty;
                Invalidate();
            }
        }

        //
        // Selection
        // 
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override Selection Selection
        {
            set
            {
                Selection old = base.Selection;
                Selection selection = value;

                // Background analysis pauses only while something is selected; it is suspended on
                // empty to non-empty and resumed on the reverse, so every suspend gets one resume.
                if (old.IsEmpty && !selection.IsEmpty)
                {
                    fDocument.SuspendBackgroundAnalysis();
                }
                if (!old.IsEmpty && selection.IsEmpty)
                {
                    fDocument.ResumeBackgroundAnalysis();
                }
                base.Selection = value;
            }
        }

        //
        // Document
        //
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Document Document
        {
            get
            {
                return fDocument;
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
                else
                {
                    //
                    // Base this just signals the control is about to 
                    // change to the new document, and we only really need
                    // it if we want to restart anything
                    //
                    this.OnDocumentChanging(new EventArgs());

                    // Analysis on the old document stops and its handlers come off before the
                    // swap, so no late event from it reaches this control.
                    if (fBackgroundAnalyze)
                    {
                        fDocument.StopBackgroundAnalysis();
                    }

                    //
                    // Disable the events while we are changing the document
                    // 
                    fDocument.RecognitionChanged -= new EventHandler(Document_RecognitionChanged);
                    fDocument.SizeChanged -= new EventHandler(Document_SizeChanged);

                    //
                    // Change the document member
                    // 
                    fDocument = value;

                    //
                    // We need to do these because the designer does not initialize highly
                    // assumable properties like InkIds and Document
                    // 
                    base.InkIds = fDocument.InkIds;
                    // Undo history refers to the old document's strokes and cannot apply to the
                    // new one.
                    ClearUndoRedoBuffer();

                    //
                    // enable the events
                    // 
                    fDocument.SizeChanged += new EventHandler(Document_SizeChanged);
                    fDocument.RecognitionChanged += new EventHandler(Document_RecognitionChanged);

                    //
                    // Only set background analysis if we are supposed to
                    // 
                    if (fBackgroundAnalyze)
                    {
                        fDocument.StartBackgroundAnalysis();
                    }
                    //
                    // These operations perform clears on the control
                    // 
                    base.Selection = Selection.CreateSelection();
                    this.UpdateScrollSize();
                    this.ScrollPosition = Point.Empty;

                    //
                    // Let the control know the data has changed
                    // 
                    Invalidate();

                    //
                    // Base On... notifies any subscribers that the operation has been 
                    // completed.
                    // 
                    this.OnDocumentChanged(new EventArgs());
                }
            }
        }

        [Browsable(false)]
        [Bindable(true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string DocumentData
        {
            get
            {
                //
                // Caching the string makes it so that when we serialize data we can always
                // load in the exact same data we just serialized.  This is expecially important
                // considering ASP.net controls
                // 
                if (Modified == false && fCachedData != null)
                {
                    return fCachedData;
                }
                else
                {
                    MemoryStream stream = new MemoryStream();
                    this.Document.Save(stream);
                    fCachedData = System.Text.Encoding.UTF8.GetString(stream.ToArray());
                    // Saving clears Modified, so repeated gets reuse this string until the ink
                    // changes again.
                    Modified = false;
                    return fCachedData;
                }
            }
            set
            {
                // if the doc is not modified and the cached data is the same,
                // there is nothing to load
                if (Modified == false && fCachedData == value)
                {
                    return;
                }
                else
                {
                    // cache the data untill the user modifies the object
                    fCachedData = value;

                    try
                    {
                        //
                        // this is sort of an ugly implementation
                        // because we have to reserialize back to
                        // a memory stream, but it is not as bad as 
                        // it looks beacause the setter is only called
                        // when:
                        // a.) the first time the control is created (designer)
                        // b.) when the document is modified (this is done to keep doc/docdata in synch)
                        //
                        MemoryStream stream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(value));
                        Document doc = new Document();
                        doc.Load(stream);
                        this.Document = doc;
                    }
                    catch (Exception)
                    {
                        // Text that fails to load leaves an empty document rather than an
                        // exception, but the unreadable text stays cached.
                        this.Document = new Document();
                    }
                }
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual Stationery Stationery
        {
            get
            {
                return fDocument.Stationery;
            }
            set
            {
                ChangeStationery op = new ChangeStationery(this);
                // Changing stationery goes through an undoable edit and clears the selection.
                this.Selection = op.Do(StrokeSelection.CreateSelection(), fDocument, value);
                this.PushEdit(op);
            }
        }

        [DefaultValue(true)]
        [Category("Appearance")]
        [Description("Turns on drawing stationery title boxes on the first page.")]
        public bool RenderStationeryTitle
        {
            get
            {
                return fRenderTitle;
            }
            set
            {
                fRenderTitle = value;
                Invalidate();
            }
        }

        //
        // Highlight
        //
        [DefaultValue("Gold")]
        [Description("Set the highlight color.")]
        [Category("Appearance")]
        public Color HighlightColor
        {
            get
            {
                return fHighlightColor;
            }
            set
            {
                fHighlightColor = value;
            }
        }

        [Description("Turn on background ink analysis and recognition")]
        [Category("Behavior")]
        [DefaultValue(true)]
        public virtual bool BackgroundAnalyze
        {
            get
            {
                return fBackgroundAnalyze;
            }
            set
            {
                if (value != fBackgroundAnalyze)
                {
                    if (value)
                        fDocument.StartBackgroundAnalysis();
                    else
                        fDocument.StopBackgroundAnalysis();

                    fBackgroundAnalyze = value;
                }
            }
        }

        //
        // Scroll Size
        //
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public Size ScrollSize
        {
            get
            {
                return new Size(fHScrollBar.Maximum, fVScrollBar.Maximum);
            }
        }

        //
        // Scroll Position
        //
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Point ScrollPosition
        {
            get
            {
                return new Point(-fHScrollBar.Value, -fVScrollBar.Value);
            }
            set
            {
                // Values are clamped to 0..Maximum, since ScrollBar.Value throws outside its
                // range. The getter returns the negated offsets.
                fHScrollBar.Value = Math.Max(0, Math.Min(value.X, fHScrollBar.Maximum));
                fVScrollBar.Value = Math.Max(0, Math.Min(value.Y, fVScrollBar.Maximum));

                HScroll(new ScrollEventArgs(ScrollEventType.ThumbPosition, fHScrollBar.Value));
                VScroll(new ScrollEventArgs(ScrollEventType.ThumbPosition, fVScrollBar.Value));
            }
        }

        //
        // Scrolling Directions
        // 
        [DefaultValue(ScrollingDirections.Both)]
        [Category("Layout")]
        [Description("Controls automatic scrolling and extend functionality.")]
        public ScrollingDirections ScrollingDirections
        {
            get
            {
                return fScrollingDirections;
            }
            set
            {
                fScrollingDirections = value;
                this.UpdateScrollSize();
            }
        }

        //
        // Snap To Line
        // 
        [Category("Behavior")]
        [Description("Turns on snapping to lines on the page for move and insert operations.")]
        [DefaultValue(true)]
        public bool SnapToLine
        {
            get
            {
                return fSnapToLine;
            }
            set
            {
                fSnapToLine = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ColorCollection ColorCollection
        {
            get
            {
                return fColorCollection;
            }
            set
            {
                fColorCollection = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [Bindable(true)]
        public string ColorCollectionData
        {
            get
            {
                return fColorCollection.Save();
            }
            set
            {
                fColorCollection.Load(value);
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public WritingInstruments WritingInstruments
        {
            get
            {
                return fWritingInstruments;
            }
            set
            {
                fWritingInstruments = value;
            }
        }

        [Browsable(false)]
        [Bindable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string WritingInstrumentsData
        {
            get
            {
                return fWritingInstruments.Save();
            }
            set
            {
                fWritingInstruments.Load(value);
            }
        }

        /// <summary>
        /// Highlights a list of items that are either Rectangles or Stokes
        /// </summary>
        public virtual void Highlight(object[] objects)
        {
            // the parameters to this function are a list of object
            // that could be rectangles that need to be highlighted or
            // other objects to be highlighted like stokes, element, or other objects
            // that define the bounding box
            fHighlightRectangles = null;
            if (objects != null)
            {
                ArrayList rectList = new ArrayList();
                foreach (Object o in objects)
                {
                    if (o is Rectangle)
                    {
                        rectList.Add(o);
                    }
                    else if (o is Strokes)
                    {
                        Strokes strokes = o as Strokes;
                        rectList.Add(strokes.GetBoundingBox());
                    }
                    else if (o is Stroke)
                    {
                        rectList.Add((o as Stroke).GetBoundingBox());
                    }
                    else if (o is StrokeIds)
                    {
                        rectList.Add((o as StrokeIds).GetStrokes().GetBoundingBox());
                    }
                    else if (o is Element)
                    {
                        rectList.Add((o as Element).BoundingBox);
                    }
                    else if (o is string)
                    {
                        // does not allow you to change the case
                        // right now and searches are only based on words.  
                        // in the future, we can change this to find regular expressions
                        // and strings that contain white space
                        RectanglesMatchingWord(rectList, o as string, fDocument.Elements);
                    }
                }
                // Each rectangle, stroke, ids set, element or matching word becomes one highlight
                // box; null clears all highlights.
                fHighlightRectangles = (Rectangle[])rectList.ToArray(typeof(Rectangle));
            }
            Invalidate();
        }

        public virtual bool CanCopyAsText()
        {
            return CanCopy();
        }

        public void CopyAsText()
        {
            if (CanCopyAsText() && !this.Selection.IsEmpty)
            {
                // HACK: wait for the ink to analyze in the background
                this.Document.WaitForBackgroundAnalysis();

                // copy the current ink strokes to the clipboard
                HideSelection = false;
                ConvertInkToText dlg = new ConvertInkToText((this.Selection as StrokeSelection).GetStrokes(),
                    this.Document.Elements, this);
                dlg.Text = Strings.Load("CopyAsText");
                if (dlg.ShowDialog(Parent) == DialogResult.OK)
                {
                    Clipboard.SetDataObject(dlg.ConvertedText);
                }
                HideSelection = true;
            }
        }

        public void Format()
        {
            FormatInk dlg = new FormatInk();
            dlg.WritingInstruments = fWritingInstruments;
            dlg.Colors = fColorCollection;

            // The selection stays visible while the dialog is open and is restored afterwards.
            bool hideSelection = HideSelection;
            HideSelection = false;

            FormatCommand fc = new FormatCommand();
            this.GetCommandStatus(fc);
            dlg.Format = fc.State;

            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                fc.State = dlg.Format;
                this.ExecuteCommand(fc);
            }
            HideSelection = hideSelection;
        }

        /// <summary>
        /// Shows the find window so that the user can find a string in the ink
        /// </summary>
        public void Find()
        {
            fFindDialog.Show();
        }

        public bool CanFindNext()
        {
            return fFindDialog.FindWhat.Length > 0;
        }

        public bool CanFindPrevious()
        {
            return fFindDialog.FindWhat.Length > 0;
        }

        public void FindNext()
        {
            FindNext(false);
        }

        public void FindPrevious()
        {
            FindNext(true);
        }

        private void FindNext(bool reverse)
        {
            if (CanFindNext())
            {
                FindFlags opts = FindFlags.None;
                if (fFindDialog.MatchCase)
                {
                    opts |= FindFlags.MatchCase;
                }
                // Find Previous reverses whatever direction the dialog is set to.
                if ((!reverse && !fFindDialog.Down) || (reverse && fFindDialog.Down))
                {
                    opts |= FindFlags.Reverse;
                }

                // update our cursor
                fFindCursor = Find(fFindDialog.FindWhat, fFindCursor, opts);
            }
        }

        /// <summary>
        /// Used by user code to find text
        /// </summary>
        public FindCursor Find(string searchText)
        {
            // set the default options
            return Find(searchText, null, FindFlags.None);
        }

        public FindCursor Find(string searchText, FindFlags options)
        {
            return Find(searchText, null, options);
        }

        public FindCursor Find(string searchText, FindCursor start)
        {
            return Find(searchText, start, FindFlags.None);
        }

        public FindCursor Find(string searchText, FindCursor start, FindFlags options)
        {
            // dont find if the search text is null
            // or empty
            if (searchText == null || searchText.Length == 0)
            {
                fFindDialog.FindWhat = string.Empty;
                return null;
            }

            // update the dialog
            fFindDialog.FindWhat = searchText;
            fFindDialog.MatchCase = (options & FindFlags.MatchCase) != 0;
            fFindDialog.Down = (options & FindFlags.Reverse) == 0;

            // Words split on single spaces; repeated spaces produce empty entries that no
            // alternate matches.
            string[] words = searchText.Split(' ');
            ArrayList inkWords = new ArrayList();
            //
            // store the nodes in depth first order
            // 
            GetInkWords(inkWords, fDocument.Elements);
            FindCursor ret = null;
            int index = FindNext(inkWords, words, start, options);

            //
            // Not found? Wrap
            // 
            if (index == -1)
            {
                // No match after the cursor: search again from the start, which wraps around.
                index = FindNext(inkWords, words, null, options);
            }

            //
            // Set up the dialog box
            // then highlight the ink words
            //
            if (index == -1)
            {
                if ((options & FindFlags.NoPrompt) == 0)
                {
                    IWin32Window parent = this;
                    if (fFindDialog != null && fFindDialog.Visible)
                    {
                        parent = fFindDialog;
                    }
                    MessageBox.Show(parent, "Could not find \"" + searchText + "\"", "Find", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            else
            {
                // return the found index
                ArrayList foundlist = new ArrayList();
                // the words are allways the same regardless of 
                // direction
                if ((options & FindFlags.Reverse) != 0)
                {
                    // In reverse the returned index is the last matched word, so the slice runs
                    // backwards and Insert(0) keeps the words in document order.
                    for (int i = index; i > index - words.Length; i--)
                    {
                        foundlist.Insert(0, inkWords[i]);
                    }
                }
                else
                {
                    for (int i = index; i < index + words.Length; i++)
                    {
                        foundlist.Add(inkWords[i]);
                    }
                }
                ret = new FindCursor(foundlist);

                //
                // Highlight the words
                // 
                if ((options & FindFlags.NoHighlight) == 0)
                {
                    // highlight and show the search
                    Strokes strokes = Ink.CreateStrokes();
                    foreach (InkElement e in foundlist)
                    {
                        strokes.Add(e.GetStrokes());
                    }

                    this.Selection = StrokeSelection.CreateSelection(InkIds, strokes);
                    EnsureSelectionVisible();
                }
            }

            // update the cursor
            fFindCursor = ret;
            return ret;
        }

        /// <summary>
        /// Scrolls so that the current selection is on screen
        /// </summary>
        public override void EnsureSelectionVisible()
        {
            if (!this.Selection.IsEmpty)
            {
                Rectangle selectionRect = (this.Selection as StrokeSelection).GetBoundingBox();
                OnVisibilityEnsuring(new RectangleEventArgs(selectionRect));

                Rectangle viewRect = ClientRectangle;
                viewRect = Overlay.PixelToInkSpace(viewRect);
                if (!Rectangle.Intersect(viewRect, selectionRect).Equals(selectionRect))
                {
                    // leave a small margin around the selection
                    Point location = selectionRect.Location;
                    location.Offset(-256, -256);
                    // The scroll target is the selection's top-left less a 256 ink-unit margin,
                    // clamped so the view doesn't run past the scroll extent.
                    fHScrollBar.Value = Math.Max(fHScrollBar.Minimum, Math.Min(location.X, fHScrollBar.Maximum - viewRect.Width));
                    fVScrollBar.Value = Math.Max(fVScrollBar.Minimum, Math.Min(location.Y, fVScrollBar.Maximum - viewRect.Height));

                    HScroll(new ScrollEventArgs(ScrollEventType.ThumbPosition, fHScrollBar.Value));
                    VScroll(new ScrollEventArgs(ScrollEventType.ThumbPosition, fVScrollBar.Value));
                }
                OnVisibilityEnsured(new RectangleEventArgs(selectionRect));
            }
        }

        /// <summary>
        /// Extend the paper in a specififc direction
        /// </summary>
        public void Extend(ExtendPageDirection direction)
        {
            switch (direction)
            {
                // well this just like scrollbar max set
                case ExtendPageDirection.Right:
                    if ((fScrollingDirections & ScrollingDirections.Horizontal) != 0)
                    {
                        //
                        // set the new maximum and scroll. This is all that needs to be done
                        // for extend
                        // 
                        fHScrollBar.Maximum += EXTEND_AMOUNT;
                        // Extending raises the maximum and scrolls to the new end, showing the
                        // added EXTEND_AMOUNT of paper.
                        fHScrollBar.Value = fHScrollBar.Maximum - fHScrollBar.LargeChange;
                        HScroll(new ScrollEventArgs(ScrollEventType.ThumbPosition, fHScrollBar.Value));
                    }
                    break;
                case ExtendPageDirection.Down:
                // Any direction other than Right extends downward.
                default:
                    if ((fScrollingDirections & ScrollingDirections.Vertical) != 0)
                    {
                        //
                        // set the new maximum and scroll. This is all that needs to be done
                        // for extend
                        // 
                        fVScrollBar.Maximum += EXTEND_AMOUNT;
                        fVScrollBar.Value = fVScrollBar.Maximum - fVScrollBar.LargeChange;
                        VScroll(new ScrollEventArgs(ScrollEventType.ThumbPosition, fVScrollBar.Value));
                    }
                    break;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // Stop analysis and unhook events even when finalizing, so the document's thread stops
            // calling a disposed control.
            if (fDocument != null)
            {
                if (fBackgroundAnalyze)
                {
                    fDocument.StopBackgroundAnalysis();
                }
                fDocument.RecognitionChanged -= new EventHandler(Document_RecognitionChanged);
                fDocument.SizeChanged -= new EventHandler(Document_SizeChanged);
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            fSelectionTimer = new System.Windows.Forms.Timer(components);
            this.fHScrollBar = new System.Windows.Forms.HScrollBar();
            this.fVScrollBar = new System.Windows.Forms.VScrollBar();
            this.fScrollPanel = new System.Windows.Forms.Panel();
            this.SuspendLayout();

            // 
            // selectionTimer
            // 
            fSelectionTimer.Interval = 50;
            fSelectionTimer.Tick += new System.EventHandler(this.SelectionTimer_Tick);
            // 
            // hScrollBar
            // 
            this.fHScrollBar.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.fHScrollBar.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.fHScrollBar.Location = new System.Drawing.Point(0, 327);
            this.fHScrollBar.Name = "fHScrollBar";
            this.fHScrollBar.Size = new System.Drawing.Size(351, 17);
            this.fHScrollBar.TabIndex = 0;
            this.fHScrollBar.Enter += new System.EventHandler(this.Child_Enter);
            // 
            // fVScrollBar
            // 
            this.fVScrollBar.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.fVScrollBar.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.fVScrollBar.Location = new System.Drawing.Point(17, 17);
            this.fVScrollBar.Name = "fVScrollBar";
            this.fVScrollBar.Size = new System.Drawing.Size(17, 344);
            this.fVScrollBar.TabIndex = 0;
            this.fVScrollBar.Enter += new System.EventHandler(this.Child_Enter);
            // 
            // scrollPanel
            // 
            this.fScrollPanel.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.fScrollPanel.BackColor = System.Drawing.SystemColors.Control;
            this.fScrollPanel.Cursor = System.Windows.Forms.Cursors.Arrow;
            this.fScrollPanel.Location = new System.Drawing.Point(250, 17);
            this.fScrollPanel.Name = "fScrollPanel";
            this.fScrollPanel.TabIndex = 0;
            this.fScrollPanel.Visible = false;
            this.fScrollPanel.Enter += new System.EventHandler(this.Child_Enter);
            // 
            // Note
            // 
            this.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.Controls.Add(this.fHScrollBar);
            this.Controls.Add(this.fVScrollBar);
            this.Controls.Add(this.fScrollPanel);
            this.ResumeLayout(false);
        }
        #endregion

        public override ISite Site
        {
            get
            {
                return base.Site;
            }
            set
            {
                base.Site = value;
                if (this.DesignMode)
                {
                    //
                    // The early Doodle workspace removed handlers, but it achieved
                    // its results by having a static document.  We decided, that
                    // doc changing, later, would be good, so we now need to keep the
                    // member set to something non-null and just suspend thebackground
                    // analysis.  Null was bad
                    // 
                    this.Document.StopBackgroundAnalysis();
                }
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
                // Leaving the control clears any insert-space marker lines so none stay drawn.
                if (mode.StartY != -1)
                {
                    mode.StartY = -1;
                    mode.EndY = -1;
                    Invalidate();
                    Update();
                }
            }
        }

        protected override void PaintBackground(PaintEventArgs e)
        {
            base.PaintBackground(e);

            //
            // Paint the stationery only if the docVisual is a background row
            // There only is one stationery background row
            // 
            Size size = new Size(fHScrollBar.Maximum, fVScrollBar.Maximum);
            Size barSize = PixelToInkSpace(fBarSize);
            if (fVScrollBar.Visible)
            {
                size.Width -= barSize.Width;
            }
            if (fHScrollBar.Visible)
            {
                size.Height -= barSize.Height;
            }
            //
            // moved to then control itself because this is really all the element needs
            // to be able to render stationery and it removes a layer of abstraction
            // 
            StationeryRenderer renderer = new StationeryRenderer(this.Document.Stationery, this.Document.Date);
            renderer.Draw(e.Graphics, e.ClipRectangle, size);
        }

        /// <summary>
        /// Draws the actual ink control to the canvas
        /// </summary>
        protected override void PaintForeground(PaintEventArgs e)
        {
            base.PaintForeground(e);
            if (fHighlightRectangles != null && fHighlightRectangles.Length > 0)
            {
                // Alpha 100 of 255 lets the ink under a highlight show through.
                SolidBrush brush = new SolidBrush(Color.FromArgb(100, fHighlightColor));
                foreach (Rectangle rect in fHighlightRectangles)
                {
                    e.Graphics.FillRectangle(brush, rect);
                }
            }

            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
                Pen pen = new Pen(Color.Black);
                pen.DashStyle = DashStyle.Dash;

                if (mode.StartY != -1)
                {
                    e.Graphics.DrawLine(pen, new Point(Overlay.PixelToInkSpaceX(0), mode.StartY),
                        new Point(Overlay.PixelToInkSpaceX(ClientRectangle.Width), mode.StartY));
                }

                if (mode.EndY != -1)
                {
                    e.Graphics.DrawLine(pen, new Point(Overlay.PixelToInkSpaceX(0), mode.EndY),
                        new Point(Overlay.PixelToInkSpaceX(ClientRectangle.Width), mode.EndY));
                }

                // if they both are not active and they start is past the end
                if (mode.StartY != -1 && mode.EndY != -1 && mode.EndY < mode.StartY)
                {
                    // When the end is above the start (space being removed), the band between the
                    // two lines is shaded; a start above the end gets only the dashed lines.
                    Rectangle highlightArea = new Rectangle(Overlay.PixelToInkSpaceX(0), mode.EndY + 1, Overlay.PixelToInkSpaceX(ClientRectangle.Width), mode.StartY - mode.EndY - 1);

                    Color highlightColor = Color.FromKnownColor(KnownColor.InactiveCaption);
                    SolidBrush brush = new SolidBrush(Color.FromArgb(100, highlightColor.R, highlightColor.G, highlightColor.B));

                    e.Graphics.FillRectangle(brush, highlightArea);
                }
            }
        }

        public override bool GetCommandStatus(Command command)
        {
            if (command is ExtendPageCommand)
            {
                ExtendPageDirection dir = (command as ExtendPageCommand).Direction;
                if (dir == ExtendPageDirection.Right)
                {
                    return ((fScrollingDirections & ScrollingDirections.Horizontal) != 0);
                }
                else
                {
                    return ((fScrollingDirections & ScrollingDirections.Vertical) != 0);
                }
            }
            else if (command is FindCommand)
            {
                return true;
            }
            else if (command is FindNextCommand)
            {
                return CanFindNext();
            }
            else if (command is FindPreviousCommand)
            {
                return CanFindPrevious();
            }
            else if (command is HighlightCommand)
            {
                return true;
            }
            else if (command is CopyAsTextCommand)
            {
                return CanCopyAsText();
            }
            else if (command is SnapToGridCommand)
            {
                (command as SnapToGridCommand).State = this.SnapToLine;
                return true;
            }
            else if (command is ChangeStationeryCommand)
            {
                (command as ChangeStationeryCommand).Stationery = this.Stationery;
                return true;
            }
            return base.GetCommandStatus(command);
        }

        public override void ExecuteCommand(Command command)
        {
            if (command is ExtendPageCommand)
            {
                ExtendPageCommand ep = command as ExtendPageCommand;
                Extend(ep.Direction);
            }
            else if (command is FindCommand)
            {
                Find();
            }
            else if (command is FindNextCommand)
            {
                FindNext();
            }
            else if (command is FindPreviousCommand)
            {
                FindPrevious();
            }
            else if (command is HighlightCommand)
            {
                Highlight((command as HighlightCommand).Objects.ToArray());
            }
            else if (command is CopyAsTextCommand)
            {
                CopyAsText();
            }
            else if (command is SnapToGridCommand)
            {
                SnapToLine = (command as SnapToGridCommand).State;
            }
            else if (command is ChangeStationeryCommand)
            {
                Stationery stat = (command as ChangeStationeryCommand).Stationery;
                if (stat != null)
                {
                    this.Stationery = stat;
                }
            }
            else
            {
                base.ExecuteCommand(command);
            }
        }

        protected override void UpdateCursor(int x, int y)
        {
            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                this.Cursor = Cursors.HSplit;
            }
            else
            {
                base.UpdateCursor(x, y);
            }
        }

        protected override void ScaleCore(float dx, float dy)
        {
            // dont allow scaling
        }

        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);

            // OnSizeChanged fires during construction before the bars are set up; the flag skips
            // layout until then.
            if (fInitialized)
            {
                Size s = this.Size;
                // The border shrinks the client area, so the bar corner panel is moved inward by
                // the border width.
                switch (this.BorderStyle)
                {
                    case BorderStyle.FixedSingle:
                        s.Width -= 2;
                        s.Height -= 2;
                        break;
                    case BorderStyle.Fixed3D:
                        s.Width -= 1;
                        s.Height -= 1;
                        break;
                    case BorderStyle.None:
                        break;
                }

                this.fScrollPanel.Location = new Point(s.Width - fScrollPanel.Width,
                    s.Height - fScrollPanel.Height);

                this.fVScrollBar.Left = fScrollPanel.Left;
                this.fHScrollBar.Top = fScrollPanel.Top;

                // A page of scrolling (LargeChange) equals one visible screen in ink space.
                Size screenSize = this.PixelToInkSpace(this.Size);
                fHScrollBar.LargeChange = screenSize.Width;
                fVScrollBar.LargeChange = screenSize.Height;
                this.UpdateScrollSize();
            }
        }

        protected override bool IsInputKey(Keys keyData)
        {
            if (!this.Selection.IsEmpty)
            {
                switch (keyData)
                {
                    // page keys are handled by the control while there is a selection
                    case Keys.PageUp:
                    case Keys.PageDown:
                        return true;
                }
            }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            // just like word
            switch (e.KeyData)
            {
                // Shift+Ctrl+C or Shift+Ctrl+Insert copy as recognized text; Ctrl+F or the search
                // key open Find; F3 and Shift+F3 go forward and back.
                case Keys.Shift | Keys.Control | Keys.Insert:
                case Keys.Shift | Keys.Control | Keys.C:
                    CopyAsText();
                    break;
                case Keys.Control | Keys.F:
                case Keys.BrowserSearch:
                    Find();
                    break;
                case Keys.F3:
                    FindNext(false);
                    break;
                case Keys.Shift | Keys.F3:
                    FindNext(true);
                    break;
            }
            base.OnKeyDown(e);
        }

        protected override void OnStrokesAdded(StrokeSelectionEventArgs e)
        {
            // Document is told about new strokes, and old highlights are dropped because their
            // rectangles may no longer cover the same words.
            fDocument.StrokesAdded(e.Selection.GetStrokes());
            if (fHighlightRectangles != null)
            {
                fHighlightRectangles = null;
                Invalidate();
            }
            base.OnStrokesAdded(e);
        }

        protected override void OnStrokesDeleting(StrokeSelectionEventArgs e)
        {
            fDocument.StrokesDeleting(e.Selection.GetStrokes());
            base.OnStrokesDeleting(e);
        }

        protected override void OnStrokesDeleted(EventArgs e)
        {
            if (fHighlightRectangles != null)
            {
                fHighlightRectangles = null;
                Invalidate();
            }
            base.OnStrokesDeleted(e);
        }

        protected override void OnStrokesMoved(StrokeSelectionEventArgs e)
        {
            //
            // This is OK because the model has been updated
            // before the event is fired
            //
            fDocument.StrokesMoved(e.Selection.GetStrokes());
            if (fHighlightRectangles != null)
            {
                fHighlightRectangles = null;
                Invalidate();
            }
            base.OnStrokesMoved(e);
        }

        protected override void OnSelectionDragging(CancelEventArgs e)
        {
            base.OnSelectionDragging(e);
            fDragging = true;

            if (this.SnapToLine)
            {
                //
                // This is trickier than it looks.  When the selection starts to drag
                // we need to show where the location is that we are going to place
                // the selection.  To do this, we need to know two things, the last
                // offset that the selection is "allowed" to be placed at, and the line
                // that the selection will be placed in on the page (the row in which 
                // we round the Y offsets).
                // 
                Rectangle trackingRect = this.TrackingRectangle;
                if (!trackingRect.IsEmpty)
                {
                    //
                    // Init code for vertical line snaping...The LineSpaceBetween value from the document
                    // should always be up-2-date because we don't allow ink in the document
                    // until after stationery has been set (in which case, we wont snap correctly)
                    // This code grabs the line spacing from stationery (at any position on the page,
                    // because the line spacing should not change anywhere on the page -- video paper
                    // isnt going to get more liney on page 2 than on page 1) and use it as the divider
                    // for the page.  In this case, if we are less than 50% of the way in to the next line,
                    // the ink wont snap to the line, vica-versa if we are greater than 50% of the way in.
                    // 
                    int hLine = this.Document.Stationery.HorizontalLineSpaceBetween;
                    if (hLine <= 0)
                    {
                        hLine = DEFAULT_SNAP;
                    }
                    int vLine = this.Document.Stationery.VerticalLineSpaceBetween;
                    if (vLine <= 0)
                    {
                        vLine = DEFAULT_SNAP;
                    }
                    // Snap offset is the distance from the selection's bottom-left to the line
                    // above and the column left of it; e.g. Bottom 2000, hLine 952 gives hRound 3
                    // and Y offset 2000 - 2856 = -856. A zero or negative line spacing from
                    // stationery falls back to DEFAULT_SNAP so the divisions here never divide by
                    // zero.
                    int hRound = (SelectionBoundingBox.Bottom / hLine) + 1;
                    int vRound = (SelectionBoundingBox.Left / vLine);
                    fSnapOffset.Y = SelectionBoundingBox.Bottom - hLine * hRound;
                    fSnapOffset.X = SelectionBoundingBox.Left - vLine * vRound;
                }
            }
        }

        protected override void OnSelectionDragged(EventArgs e)
        {
            base.OnSelectionDragged(e);

            // ha ha ha...you're dead wrong if you think this is nessisary, but you
            // are wrong.  If you take it out, then you get strokes that half exsist with
            // old strokes and new strokes messing things up
            fSnapOffset = new Point(-1, -1);
            fTrackingPoint = new Point(-1, -1);
        }

        protected override void OnDragOver(DragEventArgs drgevent)
        {
            base.OnDragOver(drgevent);
            if (this.SnapToLine)
            {
                Rectangle trackingRect = this.TrackingRectangle;
                if (!trackingRect.IsEmpty)
                {
                    Point pt = new Point(drgevent.X, drgevent.Y);
                    pt = PointToClient(pt);
                    pt = Overlay.PixelToInkSpace(pt);
                    // drag user may come from outside this app, so dont
                    // count on this parameter
                    if (fTrackingPoint == new Point(-1, -1))
                    {
                        fTrackingPoint = pt;
                    }

                    // 
                    // Get the closest line without going past it at CLOSE_ENOUGH/CLOSE_ENOUGH resolution
                    //             
                    int hLine = this.Document.Stationery.HorizontalLineSpaceBetween;
                    if (hLine <= 0)
                    {
                        hLine = DEFAULT_SNAP;
                    }
                    int vLine = this.Document.Stationery.VerticalLineSpaceBetween;
                    if (vLine <= 0)
                    {
                        vLine = DEFAULT_SNAP;
                    }
                    // The tracking rectangle is moved so its bottom-left sits on the same
                    // line-relative offset recorded when the drag began, keeping the selection's
                    // position within its line as it jumps line to line.
                    int hRound = (TrackingRectangle.Bottom / hLine) + 1;
                    int vRound = TrackingRectangle.Left / vLine;
                    Rectangle newRect = TrackingRectangle;
                    newRect.Offset(vLine * vRound + fSnapOffset.X - TrackingRectangle.Left, hLine * hRound + fSnapOffset.Y - TrackingRectangle.Bottom);

                    // don't go beyond that line unless they have really 
                    // dragged off the line
                    if (Math.Abs(pt.X - fTrackingPoint.X) > vLine / 2 ||
                        Math.Abs(pt.Y - fTrackingPoint.Y) > hLine / 2)
                    {
                        if (!SelectionBoundingBox.Equals(newRect))
                        {
                            TrackingRectangle = newRect;
                        }
                    }
                }
            }
        }

        protected override void OnOverlayErasing()
        {
            // get rid of background analysis while we are erasing
            fDocument.SuspendBackgroundAnalysis();
            base.OnOverlayErasing();
        }

        protected override void OnOverlayErased(Rectangle[] rectangles)
        {
            base.OnOverlayErased(rectangles);
            fDocument.ResumeBackgroundAnalysis();
        }

        protected override void OnOverlayInAirPackets(InAirPacketsData e)
        {
            base.OnOverlayInAirPackets(e);
            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                // update the bounding box
                this.UpdateSelectionBoundingBox();

                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
                Graphics graphics = CreateGraphics();
                // The last packet in the buffer starts at Length - PacketPropertyCount; +1 takes
                // its second property, the Y coordinate in ink space.
                int y = e.GetData()[e.GetData().Length - e.PacketPropertyCount + 1];
                Rectangle rect = new Rectangle(0, Overlay.InkSpaceToPixelY(y) - 1, this.ClientRectangle.Width, 3);
                if (mode.StartY != -1)
                {
                    rect = Rectangle.Union(rect, new Rectangle(0, Overlay.InkSpaceToPixelY(mode.StartY) - 1, this.ClientRectangle.Width, 3));
                }
                Invalidate(rect);

                // In the air the line follows the pen, so StartY is only fixed once the pen
                // touches down.
                mode.StartY = y;
            }
        }

        protected override void OnOverlayPackets(PacketsData e)
        {
            base.OnOverlayPackets(e);
            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
                Graphics graphics = CreateGraphics();
                int y = e.GetData()[e.GetData().Length - e.PacketPropertyCount + 1];
                if (this.SnapToLine)
                {
                    int hLine = fDocument.Stationery.HorizontalLineSpaceBetween;
                    if (hLine <= 0)
                    {
                        hLine = DEFAULT_SNAP;
                    }
                    // lets try to do this by counting the number of lines between
                    // the start and the end from the starting (gouranteed) valid line
                    int lines = (int)Math.Round((double)(y - mode.StartY) / hLine);
                    // then we can just add to the start a certain number of lines
                    // of lines without worrying about lines
                    y = mode.StartY + lines * hLine;
                }
                Rectangle rect = new Rectangle(0, Overlay.InkSpaceToPixelY(mode.StartY) - 1, this.ClientRectangle.Width, 3);
                if (mode.EndY != -1)
                {
                    rect = Rectangle.Union(rect, new Rectangle(0, Overlay.InkSpaceToPixelY(mode.EndY) - 1, this.ClientRectangle.Width, 3));
                }
                rect = Rectangle.Union(rect, new Rectangle(0, Overlay.InkSpaceToPixelY(y) - 1, this.ClientRectangle.Width, 3));
                Invalidate(rect);
                mode.EndY = y;
            }
            else if (Overlay.CurrentMode is RubberBandMode)
            {
                //
                // compute the tracking rectangle
                //

                RubberBandMode mode = Overlay.CurrentMode as RubberBandMode;
                int i = e.GetData().Length - e.PacketPropertyCount;
                Point point = new Point(e.GetData()[i], e.GetData()[i + 1]);
                TrackingRectangle = new Rectangle(Math.Min(mode.Anchor.X, point.X), Math.Min(mode.Anchor.Y, point.Y), Math.Abs(mode.Anchor.X - point.X), Math.Abs(mode.Anchor.Y - point.Y));

                if (!this.TrackingRectangle.IsEmpty)
                {
                    if (TrackingRectangle.Width > 0 && TrackingRectangle.Height > 0)
                    {
                        //
                        // hit test this rectangle for strokes
                        //
                        fSelectionStrokes = Ink.HitTest(TrackingRectangle, 80);
                        //
                        // delay this by the selection timer or
                        // it takes a long time to update
                        // 
                        fSelectionTimer.Stop();
                        fSelectionTimer.Start();
                    }
                }
            }
        }

        protected override void OnOverlayStylusDown(StylusDownData e)
        {
            base.OnOverlayStylusDown(e);

            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                // change the end parameter order so it gets dawn right
                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
                // At touch-down the end starts equal to the start, so a tap with no movement
                // leaves StartY == EndY and the move below is skipped.
                mode.EndY = mode.StartY;
            }
            else if (Overlay.CurrentMode is MouseMode)
            {
                //
                // Initialize tracking
                //
                Point point = new Point(e.GetData()[0], e.GetData()[1]);
                Point pt = Overlay.InkSpaceToPixel(point);

                //
                // Should tracking be initialized
                //
                if (this.HitTestSelection(pt.X, pt.Y) == Microsoft.Ink.SelectionHitResult.None)
                {
                    // A mouse press outside the selection starts a rubber band anchored at the
                    // press point.
                    RubberBandMode mode = new RubberBandMode();
                    Overlay.CurrentMode = mode;
                    mode.Anchor = point;
                    this.TrackingRectangle = new Rectangle(point, new Size(1, 1));
                    this.StartDrawingTrackingRectangle();
                    if (!this.TrackingRectangle.IsEmpty)
                    {
                        if (TrackingRectangle.Width > 0 && TrackingRectangle.Height > 0)
                        {
                            //
                            // hit test this rectangle for strokes
                            //
                            fSelectionStrokes = Ink.HitTest(TrackingRectangle, 80);
                        }
                    }
                    //
                    // delay this by the selection timer or
                    // it takes a long time to update
                    // 
                    fSelectionTimer.Start();
                }
            }
        }

        protected override void OnOverlayStylusUp(StylusUpData e)
        {
            base.OnOverlayStylusUp(e);
            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                //
                // ok, now what we want to do is to select a rectangle whos width
                // is equal to the width of the control (screen width) and 
                // remove any ink that is in the active selected space and insert it
                // in between the start and the end to simulate what you get if you
                // press lift on paper. Since we already have the start and end points
                // becuase the overlay only draws, this should be easy

                // we start by creating a transaction here because the act of selecting
                // an area and moving the ink can possible cause more than one operation
                // (if softkeys come up), so wrap all of these operations in a transaction
                // 
                BeginEditBatch();
                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;

                Rectangle selectionRectangle = Rectangle.Empty;
                if (this.Ink.Strokes != null && this.Ink.Strokes.Count > 0)
                {
                    // the top boundry is the y of the second click
                    // the x is the left most edge of the first ink touch
                    // the width and bottom is the bottom most top of
                    // ink or the bottom of the screen
                    selectionRectangle = this.Ink.Strokes.GetBoundingBox();
                    int bottomY = Overlay.PixelToInkSpaceY(ClientRectangle.Bottom);
                    // The moved band runs from the start line down to whichever is lower, the
                    // bottom of all ink or the bottom of the visible area, so every stroke below
                    // the start line is caught.
                    selectionRectangle = new Rectangle(selectionRectangle.X, mode.StartY,
                        selectionRectangle.Width, Math.Max(selectionRectangle.Bottom, bottomY) - mode.StartY);

                    // oh, it's the case that the user can tap with a pen and not get
                    // any ink, we need to make sure that the width is non-zero
                    if (selectionRectangle.Width == 0)
                    {
                        selectionRectangle.Width = this.PixelToInkSpace(this.Size).Width;
                    }
                }

                //
                // Do move operation
                //
                if (selectionRectangle.Width > 0 && selectionRectangle.Height > 0 &&
                    mode.StartY != mode.EndY)
                {
                    Strokes strokes = Ink.HitTest(selectionRectangle, 100);
                    if (strokes != null && strokes.Count > 0)
                    {
                        Rectangle oldRect = strokes.GetBoundingBox();
                        Rectangle newRect = strokes.GetBoundingBox();
                        // Strokes shift by EndY - StartY; a negative value moves them up and
                        // closes space.
                        newRect.Y += mode.EndY - mode.StartY;
                        // first, select nothing
                        ChangeSelection op = new ChangeSelection(this);
                        this.Selection = op.Do(this.Selection, StrokeSelection.CreateSelection());
                        PushEdit(op);

                        // now move all the strokes in that rectangle
                        MoveStrokes opMove = new MoveStrokes(this);
                        // reselect
                        this.Selection = opMove.Do(StrokeSelection.CreateSelection(this.InkIds, strokes),
                            oldRect, newRect);
                        PushEdit(opMove);

                        // finally clear the selection again
                        ChangeSelection opSel = new ChangeSelection(this);
                        this.Selection = opSel.Do(this.Selection, StrokeSelection.CreateSelection());
                        PushEdit(opSel);
                    }
                }
                EndEditBatch();

                // remove the last few pixels
                PixelMapY pixels = new PixelMapY(CreateGraphics());
                // The invalidated band spans both marker lines plus a pixel either side so no
                // dashed line remains after the reset below.
                Rectangle rect = new Rectangle(0, Overlay.InkSpaceToPixelY(Math.Min(mode.EndY, mode.StartY)) - 1,
                    this.ClientRectangle.Width, pixels.H2P(Math.Abs(mode.EndY - mode.StartY)) + 2);

                // -1 means "no marker" to the painting code and mouse-leave handling, so both go
                // back to it before redrawing.
                mode.StartY = -1;
                mode.EndY = -1;

                // redraw because there still may be a line drawn
                Invalidate(rect);

                // after we are done, return the stylus to the previous mode
                this.StylusState.RestoreLastPermanentMode();
                Point absPoint = PointToClient(Cursor.Position);
                UpdateCursor(absPoint.X, absPoint.Y);
            }
            else if (Overlay.CurrentMode is RubberBandMode)
            {
                // eat any selection from the scroll ending
                fSelectionTimer.Stop();
                fSelectionStrokes = null;

                if (!this.TrackingRectangle.IsEmpty)
                {
                    if (TrackingRectangle.Width > 0 && TrackingRectangle.Height > 0)
                    {
                        // the rectangle has been selected, so close the dialog and bring
                        // up the string selector based on that
                        // get all ink strokes in the rectangle
                        Strokes strokes = Ink.HitTest(this.TrackingRectangle, 90);
                        if (strokes != null && strokes.Count > 0)
                        {
                            //
                            // select those strokes
                            //
                            SelectStrokes(strokes);
                        }
                        else
                        {
                            //
                            // select the last ink char
                            //
                            ClickSelect();
                        }
                    }
                }
                this.TrackingRectangle = Rectangle.Empty;

                //
                // revert to normal mode
                // 
                Overlay.CurrentMode = Overlay.StylusMode;
            }
            else if ((Overlay.CurrentMode is LassoMode) ||
                (Overlay.CurrentMode is MouseMode))
            {
                //
                // if the stroke hit test returns selection, then this is the correct time to do a click-select
                // the reason for checking for stroke id == 0 as well is because the managed code hittest wont do
                // a flag-test if you specify only one strokes, and this is what you want to do
                // 
                int i = e.GetData().Length - e.PacketPropertyCount;
                Point point = new Point(e.GetData()[i], e.GetData()[i + 1]);
                Point pt = this.InkSpaceToPixel(point);
                Microsoft.Ink.SelectionHitResult hit = HitTestSelection(pt.X, pt.Y);


                // A click on the current selection reselects by word or line, except for the right
                // button, just after a lasso, or at the end of a drag.
                if (!Overlay.RightButton &&
                    hit == Microsoft.Ink.SelectionHitResult.Selection &&
                    !fIgnoreClickSelectAfterLasso &&
                    !fDragging)
                {
                    this.ClickSelect();
                }

                //
                // reset flag
                //
                fIgnoreClickSelectAfterLasso = false;
            }

            // reset these flags
            fDragging = false;
            fTrackingPoint = new Point(-1, -1);
            fSnapOffset = new Point(-1, -1);
        }

        protected override void OnOverlayLassoed(Point[] points)
        {
            //
            // To be compatible with the way third party apps
            // work, insert this at the end so it fires after
            // the base.
            // 
            base.OnOverlayLassoed(points);

            //
            // If there is nothing selected, allow a single tap to select the ink
            //
            if (Overlay.StylusMode is LassoMode && this.Selection.IsEmpty)
            {
                //
                // first check to see if a double click occured on the same element at the last click
                // so that we can select the line above the first word
                //
                this.ClickSelect();
                // The lasso's own stylus-up would otherwise trigger a second click-select on the
                // selection just made; this flag suppresses that once.
                fIgnoreClickSelectAfterLasso = true;
            }
        }

        private void ClickSelect()
        {
            DateTime curTime = DateTime.Now;

            // clear state; we don't want to delay!
            fSelectionStrokes = null;
            fSelectionTimer.Stop();

            Point point = Cursor.Position;
            point = PointToClient(point);
            this.HitTestSelection(point.X, point.Y);
            point = Overlay.PixelToInkSpace(point);

            bool doubleClick = false;
            // A double click is two click-selects within the system double-click time; the first
            // click compares against a zero DateTime and so never counts.
            if (curTime.Subtract(fLastClickInfo.Time).TotalMilliseconds < SystemInformation.DoubleClickTime)
            {
                doubleClick = true;
            }

            LastClickInfo info = new LastClickInfo();
            info.Time = curTime;

            // info is freshly created, so its Element is always null here; the branch runs
            // whenever no drag is in progress.
            if (info.Element == null && !fDragging)
            {
                if (Overlay.StylusMode is LassoMode)
                {
                    // always select a word
                    // first check to see if the start of ink is HERE
                    // then select the word above the ink


                    InkElement wordEle = this.HitTestWord(point, fDocument.Elements);
                    // A second tap on the same word within the double-click time widens the
                    // selection to the whole line.
                    if (doubleClick && wordEle == fLastClickInfo.Element)
                    {
                        InkElement lineEle = this.HitTestLine(point, fDocument.Elements);
                        if (lineEle != null)
                        {
                            this.Selection = StrokeSelection.CreateSelection(InkIds, lineEle.GetStrokes());
                        }
                    }
                    else if (wordEle != null && !(Overlay.StylusMode is MouseMode))
                    {
                        this.Selection = StrokeSelection.CreateSelection(InkIds, wordEle.GetStrokes());
                    }
                    info.Element = wordEle;
                }
                else
                {
                    // did the user click before startOfInk, above, or below
                    InkElement ele = this.HitTestWord(point, fDocument.Elements);
                    info.Element = ele;
                    //
                    // if it is not a word, then test to see if a double click has occured
                    // 
                    if (doubleClick)
                    {
                        InkElement lineEle = this.HitTestLine(point, fDocument.Elements);
                        if (ele == fLastClickInfo.Element)
                        {
                            if (ele != null)
                            {
                                this.Selection = StrokeSelection.CreateSelection(InkIds, ele.GetStrokes());
                                // After a double click on a word the line is recorded, so a third
                                // quick tap on that line selects the line.
                                info.Element = lineEle;
                            }
                        }
                        else if (lineEle == fLastClickInfo.Element && lineEle != null)
                        {
                            this.Selection = StrokeSelection.CreateSelection(InkIds, lineEle.GetStrokes());
                            info.Element = lineEle;
                        }
                    }
                }
            }

            fLastClickInfo = info;
        }

        private void Document_RecognitionChanged(object sender, EventArgs e)
        {
            if (this.IsHandleCreated)
            {
                // Document analysis is updated on the background thread.
                // Since we can't screw with the GUI from here, create
                // a pending operation on our main message loop
                this.BeginInvoke(RecognitionUpdated, new object[] { sender, e });
            }
        }

        private void This_RecognitionUpdated(object sender, EventArgs e)
        {
            // New recognition marks the control modified so DocumentData serializes again instead
            // of returning the cached string.
            Modified = true;
        }

        private void Document_SizeChanged(object sender, EventArgs e)
        {
            if (this.IsHandleCreated)
            {
                // Document analysis is updated on the background thread.
                // Since we can't screw with the GUI from here, create
                // a pending operation on our main message loop
                this.BeginInvoke(SizeUpdated, new object[] { sender, e });
            }
        }

        private void This_SizeUpdated(object sender, EventArgs e)
        {
            bool oldHScroll = fHScrollBar.Visible;
            bool oldVScroll = fVScrollBar.Visible;
            UpdateScrollSize();
            // Repaint in full only when a scroll bar appears or disappears, since that changes the
            // painted page size.
            if (oldHScroll != fHScrollBar.Visible || oldVScroll != fVScrollBar.Visible)
            {
                Invalidate();
            }
        }

        private void SelectionTimer_Tick(object sender, System.EventArgs e)
        {
            // One-shot: the timer stops on its first tick, so each burst of packets applies at
            // most one selection.
            fSelectionTimer.Stop();
            if (fSelectionStrokes != null)
            {
                // we don't want to hide the selection when the scroll event was called
                this.Selection = StrokeSelection.CreateSelection(this.InkIds, fSelectionStrokes);
                fSelectionStrokes = null;
                Invalidate();
            }
        }

        private void CopyAsText_Clicked(object sender, EventArgs e)
        {
            CopyAsText();
        }

        private void Format_Clicked(Object sender, EventArgs e)
        {
            Format();
        }

        private void ContextMenu_Popup(Object sender, EventArgs e)
        {
            fCopyAsTextMenuItem.Enabled = CanCopyAsText();
            fFormatMenuItem.Enabled = true;
        }

        private void FindDialog_FindNext(Object sender, EventArgs e)
        {
            FindNext(false);
        }

        private void FindDialog_Activated(Object sender, EventArgs e)
        {
            HideSelection = false;
            Invalidate();
        }

        private void FindDialog_Deactivate(Object sender, EventArgs e)
        {
            HideSelection = true;
            Invalidate();
        }

        private void FindDialog_Closing(Object sender, CancelEventArgs e)
        {
            bool down = fFindDialog.Down;
            string findWhat = fFindDialog.FindWhat;
            bool matchCase = fFindDialog.MatchCase;

            // Solution to the bug of disposing the find dialog when it's hiding.
            fFindDialog = new Dialogs.Find();
            fFindDialog.Down = down;
            fFindDialog.FindWhat = findWhat;
            fFindDialog.MatchCase = matchCase;

            fFindDialog.Activated += new EventHandler(FindDialog_Activated);
            fFindDialog.Deactivate += new EventHandler(FindDialog_Deactivate);
            fFindDialog.FindNext += new EventHandler(FindDialog_FindNext);
            fFindDialog.Closing += new CancelEventHandler(FindDialog_Closing);
        }

        private void HScroll(ScrollEventArgs e)
        {
            //
            // Update the scroll bars
            // 
            fHScrollBar.Value = e.NewValue;

            //
            // Get the transform
            //  
            Matrix matrix = Overlay.ViewTransform;
            // Cancel the current horizontal offset, then prepend the new scroll offset, so the
            // view lands at -NewValue whatever it was before; the vertical part of the transform
            // is unchanged.
            matrix.Translate(-matrix.OffsetX, 0, MatrixOrder.Append);
            matrix.Translate(-e.NewValue, 0, MatrixOrder.Prepend);
            Overlay.ViewTransform = matrix;

            UpdateScrollSize();
            Invalidate();
        }

        private void HScrollBar_Scroll(object sender, ScrollEventArgs e)
        {
            HScroll(e);

            //
            // This is here because we cant override HScroll or VScroll, so the outside
            // client may make a call here which is NOT what we want
            // 
            this.Focus();
        }

        private void VScroll(ScrollEventArgs e)
        {
            //
            // Update the scroll bars
            // 
            fVScrollBar.Value = e.NewValue;

            //
            // Get the transform
            //  
            Matrix matrix = Overlay.ViewTransform;
            // Same as horizontal: reset the Y offset and apply -NewValue, leaving X alone.
            matrix.Translate(0, -matrix.OffsetY, MatrixOrder.Append);
            matrix.Translate(0, -e.NewValue, MatrixOrder.Prepend);
            Overlay.ViewTransform = matrix;

            UpdateScrollSize();
            Invalidate();
        }

        private void VScrollBar_Scroll(object sender, ScrollEventArgs e)
        {
            VScroll(e);

            //
            // This is here because we cant override HScroll or VScroll, so the outside
            // client may make a call here which is NOT what we want
            // 
            this.Focus();
        }

        private void Child_Enter(object sender, EventArgs e)
        {
            if (fInitialized)
            {
                // C# property setters are awful and this.Focus()
                // isn't going to work
                Focus();
            }
        }

        protected override void OnOverlayModeChanging()
        {
            base.OnOverlayModeChanging();
            if (Overlay.CurrentMode is InsertSpaceMode)
            {
                InsertSpaceMode mode = Overlay.CurrentMode as InsertSpaceMode;
                if (mode.StartY != -1)
                {
                    // remove the last few pixels
                    PixelMapY pixels = new PixelMapY(CreateGraphics());
                    Rectangle rect = new Rectangle(0, Overlay.InkSpaceToPixelY(Math.Min(mode.EndY, mode.StartY)) - 1,
                        this.ClientRectangle.Width, pixels.H2P(Math.Abs(mode.EndY - mode.StartY)) + 2);

                    mode.StartY = -1;
                    mode.EndY = -1;

                    // redraw because there still may be a line drawn
                    Invalidate(rect);
                }
            }
        }

        private EventHandler fDocumentChanging;
        public event EventHandler DocumentChanging
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.fDocumentChanging = (System.EventHandler)Delegate.Combine(this.fDocumentChanging, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.fDocumentChanging = (System.EventHandler)Delegate.Remove(this.fDocumentChanging, value);
            }
        }
        protected virtual void OnDocumentChanging(EventArgs e)
        {
            if (this.fDocumentChanging != null)
            {
                this.fDocumentChanging(this, e);
            }
        }

        private EventHandler fDocumentChanged;
        public event EventHandler DocumentChanged
        {
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            add
            {
                this.fDocumentChanged = (System.EventHandler)Delegate.Combine(this.fDocumentChanged, value);
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            remove
            {
                this.fDocumentChanged = (System.EventHandler)Delegate.Remove(this.fDocumentChanged, value);
            }
        }
        protected virtual void OnDocumentChanged(EventArgs e)
        {
            if (this.fDocumentChanged != null)
            {
                this.fDocumentChanged(this, e);
            }
        }


        private void UpdateScrollSize()
        {
            //
            // the max image size is loaded here, and then the width is adjusted on 
            // load depending on how the image size will interact with the screen size
            // thus, the scroll bars only get shown when they are needed
            // 
            Size maxSize = GetMinDocScrollSize();

            //
            // Compute maximum size that the scroll bars work with. This is the absolute
            // minimum that we would ever need to scroll to in any context. We take this
            // as the starting point. We will possibly raise the working area based
            // on a smaller ink size then the docmuent dictates.
            // 
            Size controlSize = GetInkSpaceClientAnchor();
            // Scroll extent is the larger of the document's minimum scroll size and the visible
            // client area in ink space, so the page never reads smaller than the window.
            Size workingArea = new Size(Math.Max(maxSize.Width, controlSize.Width),
                Math.Max(maxSize.Height, controlSize.Height));

            //
            // ok, this is a little confusing, because working area gives (W,H) as 
            // an absolute max, because we are controlling client rectangle position.
            // the bar is based on just the editable area that will get scrolled.  this means
            // that at it's max (width or height) if there is a horizontal scroll bar
            // needed for the width scroll, then the bar size must be subtracted from that width to 
            // get the theoretical maximum possible number to be rendered on screen.  this is the difference
            // between the screen scroll maximum for width and the true maximum for width that is stored
            // in the client area
            // 
            Size barSize = PixelToInkSpace(fBarSize);

            Size screenSize = PixelToInkSpace(Size);
            // A bar also stays visible while it is scrolled away from the start (Value > 1), so
            // content can still be scrolled back.
            bool horzVisible = (workingArea.Width > screenSize.Width) || fHScrollBar.Value > 1;
            if ((fScrollingDirections & ScrollingDirections.Horizontal) == 0) horzVisible = false;
            bool vertVisible = (workingArea.Height > screenSize.Height) || fVScrollBar.Value > 1;
            if ((fScrollingDirections & ScrollingDirections.Vertical) == 0) vertVisible = false;

            //
            // this little bit of logic catches a "too-close" situation where dynamic scroll
            // bars could be made visible because the horzVisible would change to true and 
            // the vertVisible would keep going in a loop that isn't really needed
            // 
            if (workingArea.Width == this.Document.Stationery.MinWidth + barSize.Width)
            {
                if (horzVisible && !vertVisible)
                {
                    workingArea.Width -= barSize.Width;
                    horzVisible = (workingArea.Width > screenSize.Width) || fHScrollBar.Value > 1;
                }
            }
            if (workingArea.Height == this.Document.Stationery.MinHeight + barSize.Height)
            {
                if (vertVisible && !horzVisible)
                {
                    workingArea.Height -= barSize.Height;
                    vertVisible = (workingArea.Height > screenSize.Height) || fVScrollBar.Value > 1;
                }
            }

            //
            // Layout the scroll bars
            // 
            if (horzVisible && vertVisible != false)
            {
                //
                // Display the scroll bars
                // 
                fScrollPanel.Visible = true;
                fHScrollBar.Width = this.Width - fScrollPanel.Width;
                fVScrollBar.Height = this.Height - fScrollPanel.Height;
            }
            else
            {
                //
                // Hide the scroll bar
                // 
                fScrollPanel.Visible = false;
                fVScrollBar.Height = this.Height;
                fHScrollBar.Width = this.Width;
            }

            //
            // Update the scroll bars
            // 
            fHScrollBar.Maximum = workingArea.Width - 1;
            fVScrollBar.Maximum = workingArea.Height - 1;
            fHScrollBar.Visible = horzVisible;
            fVScrollBar.Visible = vertVisible;
        }

        /// <summary>
        /// Recursive search to find the word container that contains 
        /// the point P.
        /// </summary>
        private InkElement HitTestWord(Point point, Elements units)
        {
            if (units == null) return null;

            foreach (InkElement unit in units)
            {
                if (unit is InkParagraphElement)
                {
                    InkElement ele = HitTestWord(point, (unit as InkParagraphElement).Elements);
                    if (ele != null)
                    {
                        return ele;
                    }
                }
                else if (unit is InkLineElement)
                {
                    InkElement ele = HitTestWord(point, (unit as InkLineElement).Elements);
                    if (ele != null)
                    {
                        return ele;
                    }
                }
                //
                // return the first word that is contained by the current point.  The algorithm
                // wont allow for more than one word to contain the point, but if it ever does
                // this is going to break, so don't do it!
                // 
                else if (unit is InkWordElement)
                {
                    // Returns the first word whose bounds contain the point, depth first.
                    if (unit.BoundingBox.Contains(point))
                    {
                        return unit;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Find the line that a point is contained within
        /// </summary>
        private InkElement HitTestLine(Point point, Elements units)
        {
            if (units == null) return null;

            foreach (InkElement unit in units)
            {
                if (unit is InkParagraphElement)
                {
                    InkElement ele = this.HitTestLine(point, (unit as InkParagraphElement).Elements);
                    if (ele != null)
                    {
                        return ele;
                    }
                }
                else if (unit is InkLineElement)
                {
                    if (unit.BoundingBox.Contains(point))
                    {
                        return unit;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Add the ink words contained in strokes that fall on
        /// the page.
        /// </summary>
        private void GetInkWords(ArrayList list, Elements units)
        {
            if (units == null) return;
            foreach (InkElement unit in units)
            {
                if (unit is InkWordElement)
                {
                    list.Add(unit);
                }
                // Every element is descended into, so words are collected depth-first in document
                // order, which the find index arithmetic relies on.
                GetInkWords(list, unit.Elements);
            }
        }

        private bool WordsMatch(InkWordElement inkWord, string word, bool matchCase)
        {
            bool found = false;
            // A word matches if any recognition alternate matches, not just the top result.
            foreach (Alternate alternate in inkWord.Alternates)
            {
                if (matchCase)
                {
                    found = alternate.Text == word;
                }
                else
                {
                    found = alternate.Text.ToLower(CultureInfo.CurrentCulture) == word.ToLower(CultureInfo.CurrentCulture);
                }
                if (found) break;
            }
            return found;
        }

        /// <summary>
        /// Searches for a sequence of words contained
        /// in the cursor.  If cursor is null, then the
        /// search starts at the beginning
        /// </summary>
        /// <param name="inkWords">A list of ink words</param>
        /// <param name="words">A list of words to find</param>
        /// <param name="cursor">The current position of the search.</param>
        /// <returns>If found, returns the index of the matching ink word, otherwise -1</returns>
        private int FindNext(ArrayList inkWords, string[] words, FindCursor cursor, FindFlags options)
        {
            //
            // We use the InkWord alternate tree here because the words may not 
            // often be perfectly sync'ed.  Eg. "I am field" may recognize if the
            // user was tired, but it may also recognize as "I en f jeld".  We need
            // to collect all the resonable chances the ink may have been recognized
            // as, and choose between these. By testing all alternates, we 
            // increase the percent accuracy of the hit. If we call this function multiple
            // times, we will always get the same results
            // 
            bool matchCase = (options & FindFlags.MatchCase) != 0;
            if ((options & FindFlags.Reverse) != 0)
            {
                // for reverse, we just swap the directions that we do the 
                // index assignments all around, but keep the orders the same
                bool found = false;

                for (int i = inkWords.Count - 1; i >= 0; i--)
                {
                    InkWordElement inkWord = (InkWordElement)inkWords[i];
                    int j = words.Length - 1;

                    if (WordsMatch(inkWord, words[j], matchCase))
                    {
                        // Reverse search: the cursor's last word is skipped the first time it is
                        // met, and matching starts only after it; otherwise the same hit would be
                        // returned again.
                        if (!found && cursor != null &&
                            cursor.Elements.Count > 0 && cursor.Elements[cursor.Elements.Count - 1] == inkWord)
                        {
                            found = true;
                        }
                        else if (found || cursor == null || cursor.Elements.Count == 0)
                        {
                            // try to match the rest of the words in the sequence
                            int cur = i - 1;
                            j = words.Length - 2;
                            // Remaining search words are compared backwards against earlier ink
                            // words; j reaching -1 means all matched, and i is then the index of
                            // the last matched word.
                            for (; j >= 0 && cur >= 0; j--, cur--)
                            {
                                InkWordElement lineInk = (InkWordElement)inkWords[cur];
                                if (!WordsMatch(lineInk, words[j], matchCase))
                                {
                                    break;
                                }
                            }

                            // check if the array was exhausted.  if we wrote the c# code
                            // correctly, then index must be -1.  we really dont need a for 
                            // loop, as we dont care what the index value is here (unless there
                            // is a bug)
                            if (j == -1)
                            {
                                return i;
                            }
                        }
                    }
                }
            }
            else
            {
                // only search forward
                bool found = false;

                for (int i = 0; i < inkWords.Count; i++)
                {
                    InkWordElement inkWord = (InkWordElement)inkWords[i];
                    // the start of the search 
                    int index = 0;

                    // first check to see if the first word equals 
                    if (WordsMatch(inkWord, words[index], matchCase))
                    {
                        // Forward search: the cursor's first word is passed over once, so the next
                        // match must start after the current one.
                        if (!found && cursor != null &&
                            cursor.Elements.Count > 0 && cursor.Elements[0] == inkWord)
                        {
                            // we already found the requested cursor's position and we are
                            // searching forward
                            found = true;
                        }
                        else if (found || cursor == null || cursor.Elements.Count == 0)
                        {
                            // if we've already found the position, and we are searching
                            // forward, we can start ignoring the cursor data  OR
                            // if we are not forward searching, but the cursor
                            // and elements do not exist, we can ignore the cursor data

                            index = 1;
                            // try to match the rest of the sequence, moving on as we go
                            for (; index < words.Length && i + index < inkWords.Count; index++)
                            {
                                InkWordElement lineInk = (InkWordElement)inkWords[i + index];
                                if (!WordsMatch(lineInk, words[index], matchCase))
                                {
                                    break;
                                }
                            }
                            // if the index is equal to the length, we found a positive
                            // match sequence, so return it!
                            if (index == words.Length)
                            {
                                return i;
                            }
                        }
                    }
                }
            }
            return -1;
        }

        private void RectanglesMatchingWord(ArrayList rectList, string word, Elements units)
        {
            if (units == null) return;
            foreach (InkElement unit in units)
            {
                if (unit is InkParagraphElement)
                {
                    RectanglesMatchingWord(rectList, word, (unit as InkParagraphElement).Elements);
                }
                else if (unit is InkLineElement)
                {
                    RectanglesMatchingWord(rectList, word, (unit as InkLineElement).Elements);
                }
                else if (unit is InkWordElement)
                {
                    InkWordElement inkWord = unit as InkWordElement;
                    // ok, there isn't anything better to do with strings than
                    // toLower them, because we might want to include things like
                    // string searching and regular expressions :)
                    foreach (Alternate alternate in inkWord.Alternates)
                    {
                        if (alternate.Text.ToLower(CultureInfo.CurrentCulture)
                            == word.ToLower(CultureInfo.CurrentCulture))
                        {
                            rectList.Add(inkWord.BoundingBox);
                            break;
                        }
                    }
                }
            }
        }

        private Size GetMinDocScrollSize()
        {
            Size size = this.Document.Size;

            //
            // this sucker is kind of a fudge number because we want to keep the scroll bars
            // hidden most of the time if there no real reason to be there.  this is how we control
            // that at the beginning of the documents creation.  fudge factor is necessary because if
            // there is a min size of the document AND the document size, then the scroll bars will bounce
            // on and off and get annoying.
            // 
            Size maxDocSize = this.Document.Stationery.MinSize;
            Size barSize = PixelToInkSpace(fBarSize);
            //
            // Compute the max scroll size based on the largest size that describes the document.
            // When the horizontal bar appears, it takes away some vertical space, so we are bound
            // to have +barsize diffs.  We deal with this in the UpdateScrollSize call. We add a
            // margin to identify a page that is the min width, but has ink extending past the page.
            // This leaves us an easy margin
            // 
            if (size.Width != maxDocSize.Width)
            {
                // Unless the document is exactly the stationery minimum, a margin is added so ink
                // running past the page edge still shows a little space beyond it.
                size.Width += SCROLL_MARGIN;
            }
            if (size.Height != maxDocSize.Height)
            {
                size.Height += SCROLL_MARGIN;
            }
            // Bar thickness is always added; UpdateScrollSize takes it back off when only one bar
            // is needed.
            return new Size(Math.Max(size.Width, maxDocSize.Width) + barSize.Width,
                Math.Max(size.Height, maxDocSize.Height) + barSize.Height);
        }

        /// <summary>
        /// Converts the ink space version of the transform parallelogram
        /// into an ink space rectangle that can be used to compute the actual
        /// size of the client rectangle that will take up the inkspace topological
        /// region of the pixel client rectangle.  Changes in one space will
        /// update the other.
        /// </summary>
        private Size GetInkSpaceClientAnchor()
        {
            Point point;

            Size size = this.Size;
            point = new Point(size.Width, Size.Height);
            point = Overlay.PixelToInkSpace(point);
            return new Size(point.X, point.Y);
        }

        private class LastClickInfo
        {
            public Element Element = null;
            public DateTime Time = new DateTime(0);
        }
    }
}
