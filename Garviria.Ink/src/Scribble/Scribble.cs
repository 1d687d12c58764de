/*
 * Provides an ink editing control built on Doodle that owns a Document of Pages and shows and
 * edits one Page at a time. The constructor builds a one-page document, hooks the document's
 * recognition, size and stationery events, places the caret, and adds extra context menu items.
 * Changing PageIndex reloads the state tied to a page: ink ids, selection bounds, scroll size and
 * position, bubbles, highlights, font swap settings and the find box. Search results pass from
 * Highlight through UpdateHighlighting into a sorted rectangle array for the current page, and
 * ShowNextHighlight and ShowPreviousHighlight step through that array and move on to other pages.
 * DocumentData turns the whole document into a UTF-8 string and back, and caches the string until
 * Modified is set.
 */
using System;
using System.IO;
using System.Web;
using System.Text;
using System.Drawing;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Collections;
using System.Windows.Forms;
using Microsoft.Ink;
using Garviria.Common;
using Garviria.Ink;
using Garviria.Ink.EditOperations;
using Garviria.Ink.Dialogs;

namespace Garviria.Ink.Scribble {
	/// <summary>
	/// Visual ink editor control.
	/// </summary>
	[ToolboxBitmap(typeof(Scribble))]
	[System.ComponentModel.Designer(typeof(Designer))]
	public partial class Scribble : Doodle {
		/// <summary>
		/// Set to true only as the last step of the constructor, after every field has been given
		/// its value.
		/// </summary>
		bool fInitialized = false;
		/// <summary>
		/// Stays -1 until the constructor adds the default page and sets it to 0. After that it
		/// indexes fDocument.Pages and matches fPage.
		/// </summary>
		int fPageIndex = -1;
		bool fBackgroundAnalyze = true;
		bool fSnapToLine = true;
		bool fSnapToElement = true;

		/// <summary>
		/// The document and the page shown from it, which PageIndex keeps in step. fPage is always
		/// fDocument.Pages[fPageIndex] once a page switch completes.
		/// </summary>
		Document fDocument = null;
		Page fPage = null;
		bool fRenderTitle = true;
		/// <summary>
		/// Both font swap values are pushed to the page binder only when that binder is an
		/// EmfImage, through the FontSwapLevel and ForceSwapFont setters and UpdateFontSwap.
		/// </summary>
		FontSwapLevel fFontSwapLevel = FontSwapLevel.None;
		Font fForceSwapFont = new Font(FontFamily.GenericSerif, 10.0f);

		Selection fPreOperationSelection = null;
		Point fTrackingPoint = new Point(-1,-1);
		Point fSnapOffset = new Point(-1, -1);
		Point fStylusDownPoint = new Point(-1, -1);
		bool fHotSpot;
		bool fHyperlinkHotSpot;
		bool fDragging;
		bool fMoving;
		ElementData.MetaData fDragMetaData;
		ScrollingDirections fScrollingDirections = ScrollingDirections.Both;

		bool fIgnoreLassoed = false;
		bool fIgnoreClickSelect = false;
		bool fKeepPageSelectionAfterClick = false;
		bool fRightButtonOnStylusDown = false;

		LastClickInfo fLastClickInfo = new LastClickInfo();
		ArrayList fBubbles = new ArrayList();
		Rectangle fClickFlag = Rectangle.Empty;

		System.Drawing.Color fHighlightColor = System.Drawing.Color.Gold;
		System.Drawing.Color fHighlightElementColor = System.Drawing.Color.LightSteelBlue;
		System.Drawing.Color fGrabHandleColor = System.Drawing.Color.FromKnownColor(KnownColor.Highlight);
		Rectangle fSelectionBox = Rectangle.Empty;
		/// <summary>
		/// Rectangles for fHighlightObjects on the current page, sorted by Rectangle2DComparer.
		/// fLastHighlightIndex indexes this array, with -1 meaning nothing is shown yet.
		/// </summary>
		Rectangle[] fHighlightRectangles = null;
		object[] fHighlightObjects = null;
		FindCursor fFindCursor = new FindCursor();
		int fLastHighlightIndex = -1;

		DeleteGroupStrokes fDeleteGroupStrokesEdit = null;
		/// <summary>
		/// Starts at 0 when the overlay's current mode is MouseMode and at -1 otherwise.
		/// </summary>
		int fShowCaret = 0;
		bool fHideCaret = false;
		CaretPlacement fCaretPlacement;
		Point fCaretGuide;
		TextAttributes fCurrentAttributes;
		TextAttributes fNowhereAttributes;
		ColorCollection fColorCollection = new ColorCollection();
		WritingInstruments fWritingInstruments = new WritingInstruments();
		bool fWaitCursor = false;

		public Find fFindDialog = null;
		MenuItem fCopyAsTextMenuItem = null;
		MenuItem fInsertPictureMenuItem = null;
		MenuItem fGroupMenuItem = null;
		MenuItem fUngroupMenuItem = null;
		MenuItem fConvertMenuItem = null;
		MenuItem fHyperlinkMenuItem = null;
		MenuItem fFormatMenuItem = null;
		PageEventHandler SizeUpdated = null;
		private ShapeRecognizer fShapeRecognizer = null;

		Size fSmallChange = new Size(SCROLL_SMALL_CHANGE,SCROLL_SMALL_CHANGE);
		Size fLargeChange;
		private System.ComponentModel.IContainer components;

		// Scrollbar data
		Size fScrollMax = Size.Empty;
		int fHScrollPos = 0;
		int fVScrollPos = 0;
		bool fHScrollVisible = false;
		bool fVScrollVisible = false;

		/// <summary>
		/// Constants in ink-space units, the same space that fLargeChange is converted into. Values
		/// derived by integer division: DEFAULT_SNAP = 635*3/2 = 952, BUBBLE_SIZE = 317,
		/// GRIPPER_BUBBLE_SIZE = 79, ARROW_WIDTH = 317*3/10 = 95. C# allows a constant to refer to
		/// one declared after it.
		/// </summary>
		const int EXTEND_AMOUNT = 4680;
		const int DEFAULT_SNAP = MAX_SNAP_DISTANCE * 3 / 2;
		const int MAX_SNAP_DISTANCE = 635;
		const int BUBBLE_SIZE = MAX_SNAP_DISTANCE / 2;
		const int GRIPPER_BUBBLE_SIZE = BUBBLE_SIZE / 4;
		const int ARROW_WIDTH = BUBBLE_SIZE * 3 / 10;
		const int SCROLL_SMALL_CHANGE = MAX_SNAP_DISTANCE;
		const int SCROLL_MARGIN = BUBBLE_SIZE;

		// Flic specific data
		private System.Windows.Forms.ToolTip fFlagToolTip;
		/// <summary>
		/// Last serialized document string. DocumentData returns it instead of saving again while
		/// Modified is false.
		/// </summary>
		string fCachedData = null;
		System.Windows.Forms.Timer fDragTimer = null;
		Point fLastMousePoint = Point.Empty;
		Point fDragPoint = Point.Empty;
		float fCachedBinderScaleX = 1f;
		float fCachedBinderScaleY = 1f;
		/// <summary>
		/// GDI handles owned by this control. Dispose frees them with Win32.DeleteObject and then
		/// resets them to IntPtr.Zero.
		/// </summary>
		IntPtr fCachedBinderBitmap = IntPtr.Zero;
		IntPtr fCachedCompatBitmap = IntPtr.Zero;
		Size fLastPageSize = Size.Empty;
		IBinder fCachedBinder = null;

		const int SHAPE_DEFAULT_SIZE = 2000;
		const int SHAPE_MIN_SIZE = 300;
		bool fInModalDialog = false;

		#region Constructors
		/// <summary>
		/// Order matters here: the document and its first page must exist before InkIds, the
		/// selection and the caret placement are derived from fPage.
		/// </summary>
		public Scribble() : base() {
			InitializeComponent();

			fDragTimer = new System.Windows.Forms.Timer();
			fDragTimer.Tick += new EventHandler(DragTimer_Tick);
			// Ticks every 50 ms, which is about 20 times a second, while the drag timer is
			// enabled.
			fDragTimer.Interval = 50;
			fDragPoint = Point.Empty;

			SizeUpdated = new PageEventHandler(This_SizeUpdated);

			fDocument = new Document();
			fDocument.RecognitionChanged += new PageEventHandler(this.Document_RecognitionChanged);
			fDocument.SizeChanged += new PageEventHandler(this.Document_SizeChanged);
			fDocument.StationeryChanged += new PageEventHandler(this.Document_StationeryChanged);
			// Add a default note page.
			fDocument.Pages.Add(new Page(fDocument));
			fPageIndex = 0;
			fPage = fDocument.Pages[fPageIndex];

			InkIds = fPage.InkIds;
			fLastPageSize = fPage.Size;

			base.Selection = CreateSelection(fPage);
			fNowhereAttributes = new TextAttributes(this.Font, this.ForeColor);
			fCurrentAttributes = fNowhereAttributes;
			// The caret state depends on which overlay mode is active when the control is created.
			fShowCaret = (this.Overlay.CurrentMode is MouseMode) ? 0 : -1;
			fHideCaret = false;
			SetCaretPlacement(DefaultCaretPosition(fPage));
			// The caret guide starts at the same location as the caret.
			fCaretGuide = fCaretPlacement.Location;

			fFindDialog = new Find();
			fFindDialog.Activated += new EventHandler(FindDialog_Activated);
			fFindDialog.Deactivate += new EventHandler(FindDialog_Deactivate);
			fFindDialog.FindNext += new EventHandler(FindDialog_FindNext);
			fFindDialog.Closing += new System.ComponentModel.CancelEventHandler(FindDialog_Closing);

			// Additional context menu items.
			fCopyAsTextMenuItem = new MenuItem(Strings.Load("CopyAsTextMenu"), new EventHandler(CopyAsText_Clicked));
			fInsertPictureMenuItem = new MenuItem(Strings.Load("InsertPictureMenu"), new EventHandler(InsertPicture_Clicked));
			fGroupMenuItem = new MenuItem(Strings.Load("Group"), new EventHandler(Group_Clicked));
			fUngroupMenuItem = new MenuItem(Strings.Load("Ungroup"), new EventHandler(Ungroup_Clicked));
			fConvertMenuItem = new MenuItem(Strings.Load("ConvertToText"), new EventHandler(Convert_Clicked));
			fHyperlinkMenuItem = new MenuItem(Strings.Load("EditHyperlinkMenu"), new EventHandler(Hyperlink_Clicked));
			fFormatMenuItem = new MenuItem(Strings.Load("FormatMenu"), new EventHandler(Format_Clicked));

			int i;
			MenuItem item;
			// Puts "Copy as text" directly after the first item whose text is exactly "Copy". If
			// no such item exists, it is not added at all. The break keeps it from being inserted
			// twice.
			for (i = 0; i < ContextMenu.MenuItems.Count; i++) {
				item = ContextMenu.MenuItems[i];
				if (item.Text == "Copy") {
					ContextMenu.MenuItems.Add(i + 1, fCopyAsTextMenuItem);
					break;
				}
			}

			// Copy as text goes here.
			ContextMenu.MenuItems.Add("-");
			ContextMenu.MenuItems.Add(fInsertPictureMenuItem);
			ContextMenu.MenuItems.Add(fGroupMenuItem);
			ContextMenu.MenuItems.Add(fUngroupMenuItem);
			ContextMenu.MenuItems.Add("-");
			ContextMenu.MenuItems.Add(fConvertMenuItem);
			ContextMenu.MenuItems.Add(fHyperlinkMenuItem);
			ContextMenu.MenuItems.Add(fFormatMenuItem);

			ContextMenu.Popup += new EventHandler(ContextMenu_Popup);

			// Set large change to screen size.
			Size s = PixelToInkSpace(this.ClientSize);
			fLargeChange = new Size(s.Width, s.Height);
			// and default scroll max.
			fScrollMax = fLargeChange;

			this.ScrollingDirections = ScrollingDirections.Both;

			this.fShapeRecognizer = new ShapeRecognizer(this);

			fInitialized = true;
		}

		protected override void Dispose(bool disposing) {
			if (disposing && components != null) {
				components.Dispose();
			}

			if (fDocument != null) {
				// Stop analysis before releasing the document.
				if (fBackgroundAnalyze && fDocument.AnalysisRunning) {
					fDocument.StopBackgroundAnalysis();
				}
				// Removing a new delegate works because delegates compare equal when they have the
				// same target and method.
				fDocument.RecognitionChanged -= new PageEventHandler(this.Document_RecognitionChanged);
				fDocument.SizeChanged -= new PageEventHandler(this.Document_SizeChanged);
				fDocument.StationeryChanged -= new PageEventHandler(this.Document_StationeryChanged);
			}

			// Resetting each handle to IntPtr.Zero means a second Dispose call will not delete the
			// same GDI object again.
			if (fCachedBinderBitmap != IntPtr.Zero) {
				Win32.DeleteObject(fCachedBinderBitmap);
				fCachedBinderBitmap = IntPtr.Zero;
			}
			if (fCachedCompatBitmap != IntPtr.Zero) {
				Win32.DeleteObject(fCachedCompatBitmap);
				fCachedCompatBitmap = IntPtr.Zero;
			}

			base.Dispose (disposing);
		}
		#endregion Constructors

		#region Document, Page, Stationery
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public override Microsoft.Ink.Ink Ink {
			get {
				return base.Ink;
			}
			set {
				// The new ink gets new ink ids, so the selection is rebuilt for them. It is then
				// assigned through the Selection setter so that SetSelection runs, and the view
				// scrolls back to the top-left.
				fPage.Ink = value;
				InkIds = fPage.InkIds;
				base.Selection = CreateSelection(fPage);
				Selection = base.Selection;
				UpdateScrollSize();
				OnChanged(new EventArgs());
				ScrollPosition = Point.Empty;
				Invalidate();
			}
		}

		[Bindable(true), Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public string DocumentData {
			get {
				// Reading this property can change Modified: if the document was saved here,
				// Modified is set to false, so a later read while unmodified returns the cached
				// string.
				if (!Modified && fCachedData != null) {
					return fCachedData;
				}

				MemoryStream ms = new MemoryStream();
				this.Document.Save(ms);
				fCachedData = System.Text.Encoding.UTF8.GetString(ms.ToArray());
				Modified = false;
				return fCachedData;
			}
			set {
				// An identical string while unmodified is ignored, so assigning the same data
				// again does not reload the document.
				if (!Modified && fCachedData == value) {
					return;
				}

				fCachedData = value;
				// On any load exception, an empty Document is put in place so the control still
				// has a usable document.
				try {
					// Convert string to stream.
					MemoryStream ms = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(value));
					Document doc = new Document();
					doc.Load(ms);

					this.Document = doc;

				}
				catch (Exception) {
					this.Document = new Document();
					// Should not fail here, but in case it does, let them silently happen
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public override Selection Selection {
			set {
				// Both flags are passed as true on every external assignment. base.Selection is
				// left to SetSelection.
				SetSelection(value, true, true);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public virtual Document Document {
			get {
				return this.fDocument;
			}
			set {
				this.SetDocument(value);
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual int PageIndex {
			get {
				return fPageIndex;
			}
			set {
				// Valid range is 0 to Pages.Count - 1. Anything outside it throws before any state
				// changes.
				if (value < 0 || value >= fDocument.Pages.Count) {
					throw new IndexOutOfRangeException();
				}
				// The switch also runs for the same index when the page stored there is no longer
				// fPage, for example after the page list was changed.
				if (value != fPageIndex || fDocument.Pages[fPageIndex] != fPage) {
					// OnPageChanging fires before any field moves to the new page, and
					// OnPageChanged fires only after all page-bound state has been rebuilt.
					OnPageChanging(new EventArgs());
					fPageIndex = value;
					fPage = fDocument.Pages[fPageIndex];
					InkIds = fPage.InkIds;
					fLastPageSize = fPage.Size;

					UpdateSelectionBoundingBox();
					UpdateScrollSize();
					// Point.Empty scrolls to the top-left, because the setter clamps to
					// non-negative positions.
					ScrollPosition = Point.Empty;
					ClearBubbles();
					UpdateHighlighting();
					UpdateFontSwap();
					if (fFindCursor != null) {
						if (!fFindCursor.Box.IsEmpty) {
							fFindCursor.Box = Rectangle.Empty;
						}
					}
					Invalidate();

					// If we added a page this is necessary.
					if (Selection.IsEmpty) {
						SetSelection(ScribbleSelection.CreateSelection(fPage, DefaultCaretPosition(fPage)), true, true);
					}
					// The view only scrolls to the selection when the selection's cursor is on the
					// page just shown.
					if (fPage == (Selection as ScribbleSelection).CursorPage) {
						EnsureSelectionVisible();
					}
					OnPageChanged(new EventArgs());
				}
			}
		}

		/// <summary>
		/// Public property accessing the current page for this note.
		/// Used primarily by the drag and drop framework.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public Page Page {
			get {
				return fPage;
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public Stationery Stationery {
			get {
				return fPage.Stationery;
			}
			set {
				ScribbleSelection sel = (Selection as ScribbleSelection);
				// If you are changing the stationery of a page that the user is
				// not currently editing we need to create a new selection for that page.
				if (sel.CursorPage != fPage) {
					sel = ScribbleSelection.CreateSelection(fPage, DefaultCaretPosition(fPage));
				}

				ChangeStationery edit = new ChangeStationery(this);
				// The edit is applied first and its result becomes the selection. Only then is it
				// passed to PushEdit.
				Selection = edit.Do(sel, fPage, value);
				PushEdit(edit);
			}
		}

		[Category("Appearance"), DefaultValue(true), Description("Turns on drawing stationery title boxes on the first page.")]
		public bool RenderStationeryTitle {
			get {
				return fRenderTitle;
			}
			set {
				fRenderTitle = value;
				this.Invalidate();
			}
		}

		#endregion Document, Page, Stationery

		#region Font Swap
		/// <summary>
		/// Level of swapping glyph based fonts with true-type fonts. Possible values are:
		/// -None, no font swap is done
		/// -Replace, adapt system font to the font type from the recorded ink
		/// -ForceReplace, use the font specified by ForceSwapFont
		/// </summary>
		[Category("Behavior"), DefaultValue(FontSwapLevel.None), Description("Sets the level of support for swapping glyph based fonts with true-type fonts.")]
		public FontSwapLevel FontSwapLevel {
			get {
				return fFontSwapLevel;
			}
			set {
				fFontSwapLevel = value;
				// Only EmfImage binders support font swapping. Setting the level also clears
				// fCachedBinder.
				if (Page.IBinder is EmfImage) {
					(Page.IBinder as EmfImage).FontSwapLevel = fFontSwapLevel;
					fCachedBinder = null;
				}
				Invalidate();
			}
		}

		[Category("Behavior"), Description("Sets the the font to use when FontSwapLevel ForceReplace.")]
		public Font ForceSwapFont {
			get {
				return fForceSwapFont;
			}
			set {
				fForceSwapFont = value;
				if (Page.IBinder is EmfImage) {
					(Page.IBinder as EmfImage).ForceFontName = fForceSwapFont.Name;
				}
				Invalidate();
			}
		}

		private void UpdateFontSwap() {
			// Called on every page switch, because each page has its own binder and the new one
			// must get the current swap level and font name.
			if (Page.IBinder is EmfImage) {
				(Page.IBinder as EmfImage).FontSwapLevel = fFontSwapLevel;
				(Page.IBinder as EmfImage).ForceFontName = fForceSwapFont.Name;
			}
		}
		#endregion Font Swap

		#region Scrolling
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Size ScrollSize {
			get {
				return fScrollMax;
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Point ScrollPosition {
			get {
				// The getter returns negated internal offsets, but the setter clamps negative
				// input to 0. To restore a position read from here, negate it first, as SetZoom
				// does.
				return new Point(-fHScrollPos, -fVScrollPos);
			}
			set {
				int h = Math.Max(0, value.X);
				int v = Math.Max(0, value.Y);
				SetScrollPosition(h, v);
			}
		}
		#endregion Scrolling

		#region Highlight
		[Category("Appearance"), Description("Set the highlight color."), DefaultValue(typeof(System.Drawing.Color), "Gold")]
		public System.Drawing.Color HighlightColor {
			get {
				return fHighlightColor;
			}
			set {
				fHighlightColor = value;
			}
		}

		[Category("Appearance"), Description("Set the highlight element color."), DefaultValue(typeof(System.Drawing.Color), "LightSteelBlue")]
		public System.Drawing.Color HighlightElementColor {
			get {
				return fHighlightElementColor;
			}
			set {
				fHighlightElementColor = value;
			}
		}

		[Category("Appearance"), Description("Set the grab handle color."), DefaultValue(typeof(System.Drawing.Color), "Highlight")]
		public System.Drawing.Color GrabHandleColor {
			get {
				return fGrabHandleColor;
			}
			set {
				fGrabHandleColor = value;
			}
		}
		#endregion

		#region Line and Element Snapping
		[DefaultValue(true), Category("Behavior"), Description("Turn on background ink analysis and recognition")]
		public virtual bool BackgroundAnalyze {
			get {
				return fBackgroundAnalyze;
			}
			set {
				if (value != fBackgroundAnalyze) {
					// Turning analysis off stops any run in progress. Turning it on does not start
					// analysis here.
					if (!value && fDocument.AnalysisRunning) {
						fDocument.StopBackgroundAnalysis();
					}
					fBackgroundAnalyze = value;
				}
			}
		}
		#endregion Line and Element Snapping

		#region Focus and flow support
		[DefaultValue(ScrollingDirections.Both), Category("Layout"), Description("Controls automatic scrolling and extend functionality.")]
		public ScrollingDirections ScrollingDirections {
			get {
				return fScrollingDirections;
			}
			set {
				fScrollingDirections = value;
				// Changing the allowed directions can change the scroll extent, so it is
				// recomputed right away.
				UpdateScrollSize();
			}
		}

		[Category("Behavior"), DefaultValue(true), Description("Turns on snapping to lines on the page for move and insert operations.")]
		public bool SnapToLine {
			get {
				return fSnapToLine;
			}
			set {
				fSnapToLine = value;
			}
		}

		[DefaultValue(true), Category("Behavior"), Description("Turns on snapping to elements on the page for move and insert operations.")]
		public bool SnapToElement {
			get {
				return fSnapToElement;
			}
			set {
				fSnapToElement = value;
			}
		}
		#endregion Focus and flow support

		#region Zoom Support
		[Category("Appearance"), Description("Zoom level"), DefaultValue(1.0f)]
		public float Zoom {
			get {
				// Reads the X scale, element 0 of the view transform, so it assumes the zoom is
				// uniform.
				return this.Overlay.ViewTransform.Elements[0];
			}
			set {
				// Values outside 0.1 to 10 are ignored without error. Others are rounded to two
				// decimals, so 1.234 becomes 1.23.
				if (value >= 0.1f && value <= 10f) {
					float newZoom = (float)Math.Round(value, 2);
					SetZoom(newZoom);
				}
			}
		}

		private void SetZoom(float newZoom) {
			HideCaret();
			// Clamped again, because SetZoom can be reached without going through the Zoom setter.
			newZoom = Math.Max(0.1f, Math.Min(10.0f, newZoom));
			float oldZoom = this.Zoom;

			System.Drawing.Drawing2D.Matrix transform = Overlay.ViewTransform;
			Point pos = ScrollPosition;
			// Both scales are prepended, so the old zoom is divided out and the rest of the
			// transform is kept. For example, going from 2.0 to 1.5 multiplies by 0.5 and then by
			// 1.5, leaving an X scale of 1.5.
			transform.Scale(1f / oldZoom, 1f / oldZoom, System.Drawing.Drawing2D.MatrixOrder.Prepend);
			transform.Scale(newZoom, newZoom, System.Drawing.Drawing2D.MatrixOrder.Prepend);
			Overlay.ViewTransform = transform;
			// Sizes are recalculated and bubbles, the find box and highlight rectangles are
			// rebuilt, because each depends on the scale.
			OnSizeChanged(new EventArgs());
			ClearBubbles();

			if (fFindCursor != null) {
				if (!fFindCursor.Box.IsEmpty) {
					fFindCursor.Box = Rectangle.Empty;
				}
			}
			UpdateHighlighting();
			// pos holds negated offsets from the getter, so negating it again gives the original
			// positive scroll position.
			ScrollPosition = new Point(-pos.X, -pos.Y);
			ShowCaret();
		}
		#endregion

		#region User preferences
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public ColorCollection ColorCollection {
			get {
				return fColorCollection;
			}
			set {
				fColorCollection = value;
			}
		}

		[Bindable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public string ColorCollectionData {
			get {
				return fColorCollection.Save();
			}
			set {
				fColorCollection.Load(value);
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public WritingInstruments WritingInstruments {
			get {
				return fWritingInstruments;
			}
			set {
				fWritingInstruments = value;
			}
		}

		[Bindable(true), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
		public string WritingInstrumentsData {
			get {
				return fWritingInstruments.Save();
			}
			set {
				fWritingInstruments.Load(value);
			}
		}
		#endregion User preferences

		#region Highlighting
		/// <summary>
		/// Strokes and single Strokes in the caller's array are replaced in place by StrokeIds
		/// bound to the current page's InkIds, so the same array later matches only that page.
		/// Passing null clears highlighting.
		/// </summary>
		public virtual void Highlight(object[] objects) {
			if (objects != null) {
				for (int i = 0; i < objects.Length; i++) {
					object o = objects[i];
					if (o is Strokes) {
						StrokeIds ids = new StrokeIds(Page.InkIds, o as Strokes);
						objects[i] = ids;
					}
					else if (o is Stroke) {
						StrokeIds ids = new StrokeIds(Page.InkIds, o as Stroke);
						objects[i] = ids;
					}
				}
			}

			fHighlightObjects = objects;
			UpdateHighlighting();
		}

		private void UpdateHighlighting() {
			// Resetting the index makes the next ShowNextHighlight start at the first rectangle.
			// The old area is invalidated before the array is dropped so stale highlights are
			// erased.
			fLastHighlightIndex = -1;
			if (fHighlightRectangles != null) {
				Invalidate();
			}
			fHighlightRectangles = null;
			if (fHighlightObjects != null) {
				ArrayList list = GetHighlightRectangles(Page);
				list.Sort(new Rectangle2DComparer());
				fHighlightRectangles = (Rectangle[])list.ToArray(typeof(Rectangle));
				Invalidate();
			}
		}

		/// <summary>
		/// Walks the element tree depth-first and adds a rectangle for each match of the normalized
		/// term s. Text elements give one rectangle per occurrence. Ink words and drawings give at
		/// most one each.
		/// </summary>
		void FindHighlightRects(ArrayList rectList, Elements elements, string s) {
			foreach (Element e in elements) {
				if (e is TextElement) {
					TextElement text = (TextElement)e;
					Scale2d scale = GetScale();
					TextTermParser parser = new TextTermParser(text.GetRawText());
					while (parser.MoveNext()) {
						if (parser.Term == s) {
							// The box runs from the caret before the term to the caret after it,
							// and spans ascent above and descent below the baseline. A term at
							// index 4 with length 5 uses the carets at 4 and 9.
							CaretPlacement start = text.GetCursorCaret(parser.TermIndex, scale.X, scale.Y);
							CaretPlacement end = text.GetCursorCaret(parser.TermIndex + parser.TermLength, scale.X, scale.Y);
							rectList.Add(Rectangle.FromLTRB(start.X, start.Y - start.Ascent, end.X, end.Y + end.Descent));
						}
					}
				}
				else if (e is InkWordElement) {
					InkWordElement word = (InkWordElement)e;
					if (word.Alternates.Count > 0) {
						// The top alternate is compared as a whole normalized string first. Only
						// if that fails are the terms of all alternates scanned, stopping at the
						// first match.
						if (TermParser.Normalize(word.Alternates[0].Text) == s) {
							rectList.Add(e.BoundingBox);
						}
						else {
							bool match = false;
							foreach (Alternate alt in word.Alternates) {
								TextTermParser parser = new TextTermParser(alt.Text);
								while (parser.MoveNext()) {
									if (parser.Term == s) {
										rectList.Add(e.BoundingBox);
										match = true;
										break;
									}
								}
								if (match) {
									break;
								}
							}
						}
					}
				}
				else if (e is InkDrawingElement) {
					InkDrawingElement ink = (InkDrawingElement)e;
					if (ink.Alternates != null && ink.Alternates.Count > 0) {
						bool match = false;
						foreach (Alternate alt in ink.Alternates) {
							TextTermParser parser = new TextTermParser(alt.Text);
							while (parser.MoveNext()) {
								if (parser.Term == s) {
									// Only AlternateBox alternates carry a box. A match on any
									// other alternate ends the search without adding a rectangle.
									if (alt is AlternateBox) {
										rectList.Add(((AlternateBox)alt).BoundingBox);
									}
									match = true;
									break;
								}
							}
							if (match) {
								break;
							}
						}
					}
				}
				// Children are searched for every element, whatever its type and whether or not it
				// matched.
				FindHighlightRects(rectList, e.Elements, s);
			}
		}
		#endregion Highlighting

		#region Navigation support
		public Size LargeChange {
			get {
				return fLargeChange;
			}
		}

		/// <summary>
		/// Moves to the next found highlight, or select any typed recognition alternate (only for page search types).
		/// </summary>
		public bool ShowNextHighlight() {
			// Get rid of the old selection.
			if (fLastHighlightIndex != -1) {
				InternalInvalidate(fHighlightRectangles[fLastHighlightIndex]);
			}

			// If the current page contains the object, use it.
			if (fHighlightRectangles != null && fHighlightRectangles.Length > 0) {
				// -1 means nothing has been shown yet, so stepping starts at rectangle 0.
				int index = fLastHighlightIndex == -1 ? 0 : fLastHighlightIndex + 1;
				if (index < fHighlightRectangles.Length) {
					ShowHighlightRectangle(fHighlightRectangles[index]);
					fLastHighlightIndex = index;
					return true;
				}
			}

			// Otherwise search for a page that has the object.
			for (int pageIndex = PageIndex + 1; pageIndex < fDocument.Pages.Count; pageIndex++) {
				Page page = fDocument.Pages[pageIndex];
				ArrayList rectangles = GetHighlightRectangles(page);
				if (rectangles.Count > 0) {
					// Setting PageIndex rebuilds fHighlightRectangles for that page and resets
					// fLastHighlightIndex to -1, so the next step shows the page's first
					// rectangle.
					PageIndex = pageIndex;
					if (fHighlightRectangles != null && fHighlightRectangles.Length > 0) {
						int index = fLastHighlightIndex == -1 ? 0 : fLastHighlightIndex + 1;
						if (index < fHighlightRectangles.Length) {
							ShowHighlightRectangle(fHighlightRectangles[index]);
							fLastHighlightIndex = index;
						}
					}
					return true;
				}
			}

			// If no further pages found use last.
			if (fHighlightRectangles != null && fHighlightRectangles.Length > 0) { // Use the last one.
				ShowHighlightRectangle(fHighlightRectangles[fHighlightRectangles.Length - 1]);
				fLastHighlightIndex = fHighlightRectangles.Length - 1;
			}

			return false;
		}

		/// <summary>
		/// Moves to the previous found highlight, or select previous typed recognition alternate
		/// </summary>
		public bool ShowPreviousHighlight() {
			// Get rid of the old selection.
			if (fLastHighlightIndex != -1) {
				InternalInvalidate(fHighlightRectangles[fLastHighlightIndex]);
			}

			// If the current page contains the object, use it.
			if (fHighlightRectangles != null && fHighlightRectangles.Length > 0) {
				// Moving backwards with nothing shown yet starts from the last rectangle on the
				// page.
				int index = fLastHighlightIndex == -1 ? fHighlightRectangles.Length - 1 : fLastHighlightIndex - 1;
				if (index >= 0) {
					ShowHighlightRectangle(fHighlightRectangles[index]);
					fLastHighlightIndex = index;
					return true;
				}
			}

			// Otherwise search for a page that has the object.
			for (int pageIndex = PageIndex - 1; pageIndex >= 0; pageIndex--) {
				Page page = fDocument.Pages[pageIndex];
				ArrayList rectangles = GetHighlightRectangles(page);
				if (rectangles.Count > 0) {
					// After the page switch the index is -1, so the last rectangle of that earlier
					// page is shown.
					PageIndex = pageIndex;
					if (fHighlightRectangles != null && fHighlightRectangles.Length > 0) {
						int index = fLastHighlightIndex == -1 ? fHighlightRectangles.Length - 1 : fLastHighlightIndex - 1;
						if (index < fHighlightRectangles.Length) {
							ShowHighlightRectangle(fHighlightRectangles[index]);
							fLastHighlightIndex = index;
						}
					}
					return true;
				}
			}

			// If no further pages found use first.
			if (fHighlightRectangles != null && fHighlightRectangles.Length > 0) { // Use the first one.
				ShowHighlightRectangle(fHighlightRectangles[0]);
				fLastHighlightIndex = 0;
			}

			return false;
		}

		/// <summary>
		/// Scan page for rectangles.
		/// Return the rectangles found.
		/// </summary>
		private ArrayList GetHighlightRectangles(Page page) {
			// Builds rectangles for one page without changing any fields. This lets the navigation
			// methods check other pages before switching to them.
			ArrayList rects = new ArrayList();
			if (fHighlightObjects == null) {
				return rects;
			}

			foreach (object o in fHighlightObjects) {
				if (o is Rectangle) {
					// Plain rectangles have no page of their own, so they are returned for every
					// page.
					rects.Add(o);
				}
				else if (o is StrokeIds) {
					StrokeIds ids = o as StrokeIds;
					// Stroke ids count only on the page whose InkIds they were created from.
					if (ids != null && ids.InkIds == page.InkIds) {
						if (ids.Count > 0) {
							rects.Add(ids.GetStrokes().GetBoundingBox());
						}
					}
				}
				else if (o is Element) {
					Element element = o as Element;
					if (page.DrawElements.Contains(element) || page.InkElements.Contains(element)) {
						rects.Add(element.BoundingBox);
					}
				}
				else if (o is string) {
					// handle page search highlighting
					string term = TermParser.Normalize((string)o);
					FindHighlightRects(rects, page.InkElements, term);
					FindHighlightRects(rects, page.DrawElements, term);
					if (page.IBinder != null) {
						IBinderTermEnumerator termEnm = page.IBinder.GetTermEnumerator();
						while (termEnm.MoveNext()) {
							if (TermParser.Normalize(termEnm.Term) == term) {
								rects.Add(termEnm.BoundingBox);
							}
						}
					}
				}
			}
			return rects;
		}

		/// <summary>
		/// Show the specified item by scrolling to it and selecting it.
		/// </summary>
		void ShowHighlightRectangle(Rectangle highlight) {
			Rectangle newArea = highlight;
			// Adds 200 ink units of margin on each side, then centers that area in the view. The
			// result is clamped between 0 and fScrollMax minus one screen. For example, a
			// highlight at x = 10000 with width 1000 becomes 9800..11200 with center 10500, and in
			// a view 8000 wide that gives x = 6500.
			newArea.Inflate(200, 200);

			Rectangle scrollArea = Overlay.PixelToInkSpace(this.ClientRectangle);
			int x = Math.Max(0, Math.Min(newArea.Left + newArea.Width / 2 - scrollArea.Width / 2, fScrollMax.Width - fLargeChange.Width));
			int y = Math.Max(0, Math.Min(newArea.Top + newArea.Height / 2 - scrollArea.Height / 2, fScrollMax.Height - fLargeChange.Height));

			SetScrollPosition(x, y);
			// Clicking at the highlight's top-left corner selects what is under it, and the padded
			// area is redrawn.
			ClickSelect(highlight.Location);
			InternalInvalidate(newArea);
		}

		/// <summary>
		/// Check to see if a paste is currently available.
		/// </summary>
		public override bool CanPaste() {
			// Clipboard access can throw ExternalException when the data cannot be read. That
			// case, an empty clipboard and a SerializationException all report false instead of
			// propagating.
			try {
				IDataObject iData = Clipboard.GetDataObject();
				if (iData == null) {
					return false;
				}
				return CanPaste(iData);
			}
			catch (ExternalException) {
				return false;
			}
			catch (System.Runtime.Serialization.SerializationException) {
				// One time a user got this exception when data was copied to the clipboard
				// from a slate control. Ignore.
				return false;
			}
		}
		#endregion Navigation support
	}
}
