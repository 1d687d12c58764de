/*
 * Hosts an RtsOverlay for stylus ink and lets the user select, move, resize, erase, copy and paste
 * strokes with undo and redo. Overlay events arrive in the Overlay_* handlers, which update
 * Selection and record EditOperation objects with PushEdit, either into the undo buffer or into
 * the EditBatch open between BeginEditBatch and EndEditBatch. A 50 ms mouse timer drives hovering,
 * drag starts and resizing, while fTrackingState, fTrackingRectangle and fTrackingPoint carry a
 * move or resize from stylus down to stylus up or drop. Several paths switch the overlay's ink
 * collection on and off, and fDeactivatedBySelection records which cause turned it off.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Text;
using System.Windows.Forms;
using System.Security.Permissions;

using Microsoft.Ink;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;

using Garviria.Common;
using Garviria.Ink.EditOperations;

namespace Garviria.Ink
{
	#region Summary

	//
	// Overview
	//

	/// <summary>
	/// This control provides a convenient dynamic ink enable container for ink
	/// input devices.  This container will automatically add ink to itself during
	/// when the user makes an input gesture with a composition device, such as
	/// a stylus tablet.
	/// </summary>

	#endregion Summary
	[ToolboxBitmap(typeof(Doodle))]
	[Designer(typeof(Garviria.Ink.Designer))]
	public class Doodle : Control, ICommandTarget
	{
		#region Constants


		internal static TraceSwitch TraceSwitch = new TraceSwitch("Infinotes", "Garviria Infinotes");
		/// <summary>
		/// Ink-space margin added on every side of the strokes' bounds to get the displayed
		/// selection box. The sizing code subtracts it from the pointer so a handle drag follows
		/// the tight edge, and the Selection setter adds it again when invalidating so the handles
		/// are repainted.
		/// </summary>
		private const int SELECTION_BUFFER = 128;

		/// <summary>
		/// Side length, in ink space, of each corner handle. Edge handles use 6/7 of it: (int)(200
		/// * 6.0 / 7.0) = 171, centred with an offset of 85.
		/// </summary>
		private const int HANDLE_SIZE = 200;
		/// <summary>
		/// Ink-space step for one arrow or Tab nudge, and for one arrow press while in
		/// KeyboardMoveMode.
		/// </summary>
		private const int MOVE_DISTANCE = 952;
		/// <summary>
		/// When true, a drop or a resize is clamped into the box from 0 to 19050 horizontally and
		/// from 0 to 24000 vertically before the strokes are moved.
		/// </summary>
		public bool m_bLimitBounds = false;
		/// <summary>
		/// Handed to each command through SetUpdateDelegate when it is undone or redone. While it
		/// is null, no delegate is passed.
		/// </summary>
		private UpdateThumbnail m_UpdateThumbnail = null;
		/// <summary>
		/// Called with true after an EditPages command is undone or redone.
		/// </summary>
		private UpdateEditPages m_UpdateEditPages = null;

		/// <summary>
		/// Pairs a handle's ink-space rectangle with the hit result it reports.
		/// UpdateSelectionBoundingBox builds these objects, and HitTestSelection,
		/// ShouldDeactivateOverlay and PaintSelectionBoundingBox read them.
		/// </summary>
		private class HandleRectangle
		{
			public SelectionHitResult fType;
			public Rectangle fRectangle;
		}

		/// <summary>
		/// The explicit gesture set installed by EnableApplicationGesture(AllGestures) and checked
		/// by IsApplicationGestureEnabled(AllGestures). The AllGestures value itself is never
		/// stored in fHandledApplicationGestures.
		/// </summary>
		private static ApplicationGesture[] ALL_GESTURES = new ApplicationGesture[]
		{
			Microsoft.Ink.ApplicationGesture.Scratchout,
			Microsoft.Ink.ApplicationGesture.Triangle,
			Microsoft.Ink.ApplicationGesture.Square,
			Microsoft.Ink.ApplicationGesture.Star,
			Microsoft.Ink.ApplicationGesture.Check,
			Microsoft.Ink.ApplicationGesture.Curlicue,
			Microsoft.Ink.ApplicationGesture.DoubleCurlicue,
			Microsoft.Ink.ApplicationGesture.Circle,
			Microsoft.Ink.ApplicationGesture.DoubleCircle,
			Microsoft.Ink.ApplicationGesture.SemiCircleLeft,
			Microsoft.Ink.ApplicationGesture.SemiCircleRight,
			Microsoft.Ink.ApplicationGesture.ChevronUp,
			Microsoft.Ink.ApplicationGesture.ChevronDown,
			Microsoft.Ink.ApplicationGesture.ChevronLeft,
			Microsoft.Ink.ApplicationGesture.ChevronRight,
			Microsoft.Ink.ApplicationGesture.ArrowUp,
			Microsoft.Ink.ApplicationGesture.ArrowDown,
			Microsoft.Ink.ApplicationGesture.ArrowLeft,
			Microsoft.Ink.ApplicationGesture.ArrowRight,
			Microsoft.Ink.ApplicationGesture.Up,
			Microsoft.Ink.ApplicationGesture.Down,
			Microsoft.Ink.ApplicationGesture.Left,
			Microsoft.Ink.ApplicationGesture.Right,
			Microsoft.Ink.ApplicationGesture.UpDown,
			Microsoft.Ink.ApplicationGesture.DownUp,
			Microsoft.Ink.ApplicationGesture.LeftRight,
			Microsoft.Ink.ApplicationGesture.RightLeft,
			Microsoft.Ink.ApplicationGesture.UpLeftLong,
			Microsoft.Ink.ApplicationGesture.UpRightLong,
			Microsoft.Ink.ApplicationGesture.DownLeftLong,
			Microsoft.Ink.ApplicationGesture.DownRightLong,
			Microsoft.Ink.ApplicationGesture.UpLeft,
			Microsoft.Ink.ApplicationGesture.UpRight,
			Microsoft.Ink.ApplicationGesture.DownLeft,
			Microsoft.Ink.ApplicationGesture.DownRight,
			Microsoft.Ink.ApplicationGesture.LeftUp,
			Microsoft.Ink.ApplicationGesture.LeftDown,
			Microsoft.Ink.ApplicationGesture.RightUp,
			Microsoft.Ink.ApplicationGesture.RightDown,
			Microsoft.Ink.ApplicationGesture.Exclamation,
			Microsoft.Ink.ApplicationGesture.Tap,
			Microsoft.Ink.ApplicationGesture.DoubleTap,
		};
		#endregion Constants

		/// <summary>
		/// Watched in WndProc, where it turns off the overlay's ink renderer before base handling
		/// of the message.
		/// </summary>
		private const int WM_DESTROY                =    0x02;

		#region Instance Variables

		/// <summary>
		/// When true and the control lacks focus, selected strokes are drawn without the outline
		/// highlight and the handles use border colours instead of caption colours.
		/// </summary>
		private bool fHideSelection = true;

		/// <summary>
		/// Owns the Ink, the transforms, the stylus modes and the ink collection. It is created in
		/// the constructor and disposed in Dispose.
		/// </summary>
		private RtsOverlay fOverlay;

		/// <summary>
		/// Wraps the overlay's Ink and is passed to every StrokeSelection.CreateSelection call. It
		/// must be rebuilt whenever the Ink is swapped, as the Ink setter does.
		/// </summary>
		private InkIds fInkIds;
		/// <summary>
		/// Reused on each paint. PaintStrokes copies the overlay's transforms into it before
		/// drawing.
		/// </summary>
		private Microsoft.Ink.Renderer fRenderer = new Microsoft.Ink.Renderer();

		private BorderStyle fBorderStyle;

		/// <summary>
		/// Never null after construction. Assign through the Selection property rather than this
		/// field, so that events, invalidation and overlay activation follow.
		/// </summary>
		private Selection fSelection;
		private StylusState fStylusState;

		/// <summary>
		/// Undo moves the newest entry from fUndoBuffer to fRedoBuffer, and Redo moves it back. Any
		/// fresh edit clears fRedoBuffer.
		/// </summary>
		private EditBatch fUndoBuffer;
		private EditBatch fRedoBuffer;
		/// <summary>
		/// Non-null only between the outermost BeginEditBatch and its matching EndEditBatch. While
		/// it is set, PushEdit and PopEdit work on it instead of the undo buffer.
		/// </summary>
		private EditBatch fBatchCmd;

		/// <summary>
		/// fUndoSize may exceed fMaxUndoSize when trimming would leave fewer than fMinUndoCount
		/// entries.
		/// </summary>
		private int fMaxUndoSize = 1000000; // in bytes (default is 1MB)
		private int fMinUndoCount = 5; // will always keep atleast this many commands in buffer
		/// <summary>
		/// Running total of Size over the entries in fUndoBuffer. PushEdit, EndEditBatch, PopEdit,
		/// Undo and Redo adjust it, and ClearUndoRedoBuffer resets it to 0.
		/// </summary>
		private int fUndoSize;
		/// <summary>
		/// Nesting depth of BeginEditBatch calls. Only the transition from 0 to 1 opens a batch,
		/// and only the return to 0 commits it.
		/// </summary>
		private int fBatch;
		/// <summary>
		/// Net count of recorded edits since the last save point. It rises on each push or redo and
		/// falls on each undo or PopEdit, so Modified is true while it is nonzero.
		/// </summary>
		private int fDirty;
		/// <summary>
		/// fErasing is true between the overlay's Erasing and Erased events. fErased becomes true
		/// when the first stroke deletion or split of that erase opens an edit batch, so
		/// OnOverlayErased closes the batch only if one was opened.
		/// </summary>
		private bool fErasing;
		private bool fErased;
		/// <summary>
		/// Set when the context menu opens and cleared on the next stylus down. While it is set,
		/// OnOverlayStylusUp leaves alone the arrow cursor the menu chose.
		/// </summary>
		private bool fContextMenuPopped;
		private Point fLastAutoScrollPos = new Point(-1, -1);

		/// <summary>
		/// The gestures currently handed to the overlay. Each enable or disable call rebuilds the
		/// array from this list.
		/// </summary>
		private ArrayList fHandledApplicationGestures = new ArrayList();
		/// <summary>
		/// fSelectionBoundingBoxNoBuffer holds the tight stroke bounds and is what moves and
		/// resizes act on. fSelectionBoundingBox is the same rectangle inflated by SELECTION_BUFFER
		/// and is used for hit tests and painting.
		/// </summary>
		private Rectangle fSelectionBoundingBoxNoBuffer = Rectangle.Empty;
		private Rectangle fSelectionBoundingBox = Rectangle.Empty;

		/// <summary>
		/// The handle rectangles for the current selection, in the order NE, SE, SW, NW, North,
		/// South, West, East. The list is empty when the selection has no bounds.
		/// </summary>
		private ArrayList fSizingRectangles = new ArrayList();

		/// <summary>
		/// The rectangle currently drawn on screen with DrawFocusRect, or empty when none is drawn.
		/// Drawing the same rectangle a second time removes it, because the focus rectangle is
		/// drawn with XOR.
		/// </summary>
		private Rectangle fLastTrackingRectangle = Rectangle.Empty;
		/// <summary>
		/// Target rectangle of a move or resize, in ink space, built from
		/// fSelectionBoundingBoxNoBuffer plus the pointer offset.
		/// </summary>
		private Rectangle fTrackingRectangle = Rectangle.Empty;
		/// <summary>
		/// Ink-space point where a move began. During sizing it instead holds the last pointer
		/// position that was processed.
		/// </summary>
		private Point fTrackingPoint = Point.Empty;
		private TrackingState fTrackingState;
		private SelectionHitResult fTrackingHit;
		/// <summary>
		/// Set by OnSelectionDragging when the drag is not cancelled and cleared by
		/// OnSelectionDragged. While it is set, the drag handlers treat a drop as a move of the
		/// selection rather than as a paste.
		/// </summary>
		private bool fDragging;
		/// <summary>
		/// Records why the overlay was last deactivated. True means a selection existed while a
		/// writing instrument was active; false means the pointer was over the selection or a
		/// handle. Each reactivation path tests this flag, so it only undoes the kind of
		/// deactivation it belongs to.
		/// </summary>
		private bool fDeactivatedBySelection = true;

		private Hashtable fStrokeMap;

		/// <summary>
		/// Ticks every 25 ms while a tracking rectangle is shown, redrawing it whenever
		/// fTrackingRectangle has changed.
		/// </summary>
		private Timer fTrackingRectangleTimer;
		/// <summary>
		/// Ticks every 25 ms during a lasso, recomputing the selection from the points gathered so
		/// far.
		/// </summary>
		private Timer fLassoSelectionTimer;

		private ContextMenu fContextMenu;
		private MenuItem fCutMenu;
		private MenuItem fCopyMenu;
		private MenuItem fPasteMenu;
		private MenuItem fDeleteMenu;
		private MenuItem fUndoMenu;
		private MenuItem fRedoMenu;

		#endregion Instance Variables

		#region Constructors

		public Doodle()
		{
			// Runs first because it creates the component container and both 25 ms timers that
			// later code uses.
			InitializeComponent();

			// Starts from an empty selection, so fSelection is never null.
			fSelection = Selection.CreateSelection();

			// Mouse moves only record the latest point. This one-shot 50 ms timer then processes
			// it, which coalesces bursts of moves into one update.
			fMouseTimer = new Timer();
			fMouseTimer.Tick += new EventHandler(MouseTimer_Tick);
			fMouseTimer.Interval = 50;

			fMousePoint = Point.Empty;
			fLastMousePoint = Point.Empty;

			fContextMenu = new ContextMenu();
			// Each item is also kept in a field, so that ContextMenu_Popup can enable or disable
			// it against the current Can* state.
			fContextMenu.MenuItems.AddRange(new MenuItem[] { fCutMenu = new MenuItem(Strings.Load("Cut"), new EventHandler(this.CutMenu_Click)), fCopyMenu = new MenuItem(Strings.Load("Copy"), new EventHandler(this.CopyMenu_Click)), fPasteMenu = new MenuItem(Strings.Load("Paste"), new EventHandler(this.PasteMenu_Click)), fDeleteMenu = new MenuItem(Strings.Load("Delete"), new EventHandler(this.DeleteMenu_Click)), new MenuItem("-"), fUndoMenu = new MenuItem(Strings.Load("Undo"), new EventHandler(this.UndoMenu_Click)), fRedoMenu = new MenuItem(Strings.Load("Redo"), new EventHandler(this.RedoMenu_Click)) });
			fContextMenu.Popup += new EventHandler(this.ContextMenu_Popup);

			ContextMenu = fContextMenu;

			fBorderStyle = BorderStyle.None;

			// Create and initialize the overlay.

			fOverlay = new RtsOverlay(this);
			fOverlay.StylusDown += new StylusDownEventHandler(this.Overlay_StylusDown);
			fOverlay.StylusUp += new StylusUpEventHandler(this.Overlay_StylusUp);
			fOverlay.StylusButtonDown += new StylusButtonDownEventHandler(this.Overlay_StylusButtonDown);
			fOverlay.StylusButtonUp += new StylusButtonUpEventHandler(this.Overlay_StylusButtonUp);
			fOverlay.InAirPackets += new InAirPacketsEventHandler(this.Overlay_InAirPackets);
			fOverlay.Packets += new PacketsEventHandler(this.Overlay_Packets);
			fOverlay.CustomStylusDataAdded += new CustomStylusDataAddedEventHandler(this.Overlay_CustomStylusDataAdded);
			fOverlay.SystemGesture += new SystemGestureEventHandler(this.Overlay_SystemGesture);
			fOverlay.ApplicationGesture += new ApplicationGestureEventHandler(this.Overlay_ApplicationGesture);
			fOverlay.Lassoing += new EventHandler(this.Overlay_Lassoing);
			fOverlay.LassoPoints += new LassoEventHandler(this.Overlay_LassoPoints);
			fOverlay.Lassoed += new LassoEventHandler(this.Overlay_Lassoed);
			fOverlay.StrokeAdding += new EventHandler(this.Overlay_StrokeAdding);
			fOverlay.StrokeAdded += new StrokeEventHandler(this.Overlay_StrokeAdded);
			fOverlay.StrokeDeleting += new StrokeEventHandler(this.Overlay_StrokeDeleting);
			fOverlay.StrokeDeleted += new EventHandler(this.Overlay_StrokeDeleted);
			fOverlay.StrokeSplitting += new StrokeEventHandler(this.Overlay_StrokeSplitting);
			fOverlay.StrokeSplit += new StrokesEventHandler(this.Overlay_StrokeSplit);
			fOverlay.Erasing += new EventHandler(this.Overlay_Erasing);
			fOverlay.EraserRectangles += new EraserEventHandler(this.Overlay_EraserRectangles);
			fOverlay.Erased += new EraserEventHandler(this.Overlay_Erased);
			fOverlay.ModeChanging += new EventHandler(this.Overlay_ModeChanging);
			fOverlay.ModeChanged += new EventHandler(this.Overlay_ModeChanged);

			// Built from the overlay's own Ink, so selections and the overlay refer to the same
			// strokes.
			fInkIds = new InkIds(fOverlay.Ink);

			fStylusState = new StylusState();
			// The handler is attached before the initial mode is assigned, so any ModeChanged
			// raised by that assignment already reaches OnStylusStateModeChanged.
			fStylusState.ModeChanged += new EventHandler(this.StylusState_StylusModeChanged);
			PenMode mode = new PenMode();
			mode.Attributes.Color = Color.Black;
			// Width is in ink-space units, like every other geometry value this control keeps.
			mode.Attributes.Width = 30.0f;
			fStylusState.StylusMode = mode;

			fUndoBuffer = new EditBatch(this);
			fRedoBuffer = new EditBatch(this);

			fStrokeMap = new Hashtable();

			// Double buffering with all painting in WM_PAINT avoids flicker. ResizeRedraw repaints
			// the whole client area on resize.
			SetStyle(ControlStyles.AllPaintingInWmPaint
			         | ControlStyles.DoubleBuffer
			         | ControlStyles.UserPaint
			         | ControlStyles.ResizeRedraw, true);
			UpdateStyles();

			// Starts with the overlay's cursor. UpdateCursor switches to sizing and moving cursors
			// later.
			Cursor = fOverlay.Cursor;

			// Puts every entry of ALL_GESTURES into fHandledApplicationGestures and hands them to
			// the overlay.
			EnableApplicationGesture(Microsoft.Ink.ApplicationGesture.AllGestures);
		}
		// ---------------------------------------------------------------------

		#endregion Public Constructors

		#region Protected Methods

		public override System.ComponentModel.ISite Site
		{
			get
			{
				return base.Site;
			}
			set
			{
				base.Site = value;

				// On a design surface the overlay is disabled, so clicks select the control
				// instead of collecting ink.
				if (DesignMode)
				{
					fOverlay.Enabled = false;
				}
			}
		}
		// ---------------------------------------------------------------------

		[
			System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		]
		public override Cursor Cursor
		{
			get
			{
				return base.Cursor;
			}

			set
			{
				base.Cursor = value;
			}
		}
		// ---------------------------------------------------------------------

		protected override void Dispose(bool disposing)
		{
			// Stops the mouse timer first, so no tick tries to use the overlay that is released
			// below.
			if (fMouseTimer != null)
			{
				fMouseTimer.Stop();
			}

			// The container also owns fTrackingRectangleTimer and fLassoSelectionTimer, so
			// disposing it disposes them.
			if (disposing && components != null)
			{
				components.Dispose();
			}

			if (fStylusState != null)
			{
				// Unhooks the mode handler before dropping the reference, so this control stops
				// receiving ModeChanged events.
				fStylusState.ModeChanged -= new EventHandler(StylusState_StylusModeChanged);
				fStylusState = null;
			}

			if (fOverlay != null)
			{
				// Setting the field to null lets RefreshOverlay, which BeginInvoke may run after
				// disposal, see that the overlay is gone.
				fOverlay.Dispose();
				fOverlay = null;
			}

			base.Dispose(disposing);
		}
		// ---------------------------------------------------------------------

		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			Invalidate();
		}
		// ---------------------------------------------------------------------

		protected override void OnLostFocus(EventArgs e)
		{
			base.OnLostFocus (e);
			Invalidate ();
		}
		// ---------------------------------------------------------------------

		protected override void OnGotFocus(EventArgs e)
		{
			base.OnGotFocus (e);
			Invalidate ();
		}
		// ---------------------------------------------------------------------

		private float Scale()
		{
			// Returns element m11 of the view transform, which is the horizontal zoom while the
			// view has no rotation or shear. OnMouseTimer passes it to its pixel maps.
			return Overlay.ViewTransform.Elements[0];
		}
		// ---------------------------------------------------------------------

		protected override void OnPaint(PaintEventArgs e)
		{
			// Painting runs in four layers. The background is drawn in ink space, then
			// base.OnPaint runs in pixels for Paint subscribers, then strokes and the selection
			// box are drawn in ink space, and last the XOR tracking rectangle is drawn.
			GraphicsState state = e.Graphics.Save();

			// Ink space counts 2540 units per inch, so Dpi/2540 turns ink units into pixels. At 96
			// DPI, 2540 units become 96 pixels. Both later transforms are prepended, so a point
			// goes through the view transform, then the object transform, then this scaling.
			e.Graphics.ScaleTransform(e.Graphics.DpiX / 2540, e.Graphics.DpiY / 2540);
			e.Graphics.MultiplyTransform(Overlay.ObjectTransform, MatrixOrder.Prepend);
			e.Graphics.MultiplyTransform(Overlay.ViewTransform, MatrixOrder.Prepend);

			// The clip rectangle is converted to ink space, so the paint methods get a clip in the
			// same units as their transformed Graphics.
			Rectangle clipRectangle = Overlay.PixelToInkSpace(e.ClipRectangle);

			PaintBackground (new PaintEventArgs (e.Graphics, clipRectangle));

			// Restored before base.OnPaint, so Paint subscribers draw in plain pixels.
			e.Graphics.Restore(state);

			base.OnPaint(e);

			state = e.Graphics.Save();

			e.Graphics.ScaleTransform(e.Graphics.DpiX / 2540, e.Graphics.DpiY / 2540);
			e.Graphics.MultiplyTransform(Overlay.ObjectTransform, MatrixOrder.Prepend);
			e.Graphics.MultiplyTransform(Overlay.ViewTransform, MatrixOrder.Prepend);

			PaintForeground (new PaintEventArgs (e.Graphics, clipRectangle));

			e.Graphics.Restore(state);

			// Painting just covered the XOR rectangle, so drawing it again puts it back on screen.
			// DrawTrackingRectangle also records it as the last one drawn.
			if (!fLastTrackingRectangle.IsEmpty)
			{
				DrawTrackingRectangle(e.Graphics, fLastTrackingRectangle);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void PaintBackground(PaintEventArgs e)
		{
			// ClipBounds is read in the ink-space transform set by OnPaint.
			e.Graphics.FillRectangle(new SolidBrush(BackColor), e.Graphics.ClipBounds);

			if (BackgroundImage != null)
			{
				GraphicsUnit units = GraphicsUnit.Pixel;
				// The image's bounds come back in pixels. They go through RectangleMap.P2H, and
				// the result is drawn under the ink-space transform.
				RectangleF bounds = BackgroundImage.GetBounds (ref units);

				RectangleMap map = new RectangleMap (CreateGraphics());

				Rectangle rectangle = map.P2H (Rectangle.Round (bounds));
				e.Graphics.DrawImage (BackgroundImage, rectangle);
			}
		}
		// ---------------------------------------------------------------------

		private void RefreshOverlay()
		{
			// Checked because this runs later through BeginInvoke, and Dispose may have set the
			// overlay to null by then.
			if (Overlay != null)
			{
				Overlay.Refresh();
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void PaintForeground(PaintEventArgs e)
		{
			PaintStrokes(e);
			// The selection box is hidden while the stylus is down in LassoMode or MouseMode, and
			// it is never drawn in RubberBandMode. In every other mode it is drawn whenever the
			// selection has bounds.
			if (!(Overlay.CurrentMode is LassoMode || Overlay.CurrentMode is MouseMode || Overlay.CurrentMode is RubberBandMode) || (!Overlay.IsStylusDown && !(Overlay.CurrentMode is RubberBandMode)))
			{
				if (!SelectionBoundingBox.IsEmpty)
				{
					PaintSelectionBoundingBox(e);
				}
			}

		}
		// ---------------------------------------------------------------------

		protected virtual void PaintStrokes(PaintEventArgs e)
		{
			// Copies the overlay's current transforms before drawing, so zoom and scroll changes
			// take effect in this paint.
			fRenderer.SetObjectTransform(Overlay.ObjectTransform);
			fRenderer.SetViewTransform(Overlay.ViewTransform);
			Microsoft.Ink.Strokes selectedStrokes = this.GetSelectionStrokes(this.Selection);
			bool rendered = false;
			// Selection highlighting only happens while the selection is shown, that is, when
			// HideSelection is false or the control has focus.
			if (!this.HideSelection || this.Focused)
			{
				// Highlight selected strokes
				if (selectedStrokes != null && selectedStrokes.Count > 0)
				{
					// The unselected strokes are drawn normally first, and each selected stroke is
					// drawn on top of them.
					Microsoft.Ink.Strokes unselectedStrokes = this.Ink.Strokes;
					unselectedStrokes.Remove(selectedStrokes);
					fRenderer.Draw(e.Graphics, unselectedStrokes);
					Microsoft.Ink.DrawingAttributes drawingAttributes;
					{
						// Mimic Ink Collector's selected stroke rendering
						foreach (Microsoft.Ink.Stroke selectedStroke in selectedStrokes)
						{
							if (!selectedStroke.Deleted)
							{
								// Each selected stroke is drawn twice. First it is drawn 100 units
								// wider and taller in its own colour, then again at its real size
								// in white, or in light gray for MaskPen strokes. For a width of
								// 30, the first pass is 130 wide and the second 30, so a rim of
								// about 50 units shows on each side.
								drawingAttributes = selectedStroke.DrawingAttributes.Clone();
								drawingAttributes.Height += 100f;
								drawingAttributes.Width += 100f;

								fRenderer.Draw(e.Graphics, selectedStroke, drawingAttributes);

								drawingAttributes.Height = selectedStroke.DrawingAttributes.Height;
								drawingAttributes.Width = selectedStroke.DrawingAttributes.Width;
								if (drawingAttributes.RasterOperation == Microsoft.Ink.RasterOperation.MaskPen)
								{
									drawingAttributes.Color = System.Drawing.Color.LightGray;
								}
								else
								{
									drawingAttributes.Color = System.Drawing.Color.White;
								}

								fRenderer.Draw(e.Graphics, selectedStroke, drawingAttributes);
							}
						}
					}
					rendered = true;
				}
			}

			// With no highlight pass, for example no selection or a hidden one, all strokes are
			// drawn with their own attributes.
			if (!rendered)
			{
				fRenderer.Draw(e.Graphics, Ink.Strokes);
			}

			// Queues an overlay refresh to run after this paint has finished, rather than inside
			// it.
			this.BeginInvoke ((VoidDelegate)RefreshOverlay);
		}
		// ---------------------------------------------------------------------

		private delegate void VoidDelegate ();

		// ---------------------------------------------------------------------

		protected virtual void PaintSelectionBoundingBox(PaintEventArgs e)
		{
			// Uses the buffered rectangle, so the dotted frame sits SELECTION_BUFFER outside the
			// strokes.
			Rectangle rectangle = fSelectionBoundingBox;

			Matrix originalTransform = e.Graphics.Transform;
			// ControlPaint draws in pixels, so the two corners are mapped through the ink-space
			// transform by hand and drawn under an identity transform. The original transform is
			// then put back for the handles.
			e.Graphics.Transform = new Matrix();

			Point[] points = new Point[] { rectangle.Location, new Point(rectangle.Right, rectangle.Bottom) };
			originalTransform.TransformPoints(points);

			ControlPaint.DrawFocusRectangle(e.Graphics, Rectangle.FromLTRB(points[0].X, points[0].Y, points[1].X, points[1].Y));
			e.Graphics.Transform = originalTransform;

			// Each handle is a rounded rectangle in ink space, built from four edges and four
			// quarter arcs of radius 40. The arcs run clockwise from the top-right corner,
			// starting at 270 degrees, then 0, 90 and 180.
			foreach (HandleRectangle sizingRectangle in fSizingRectangles)
			{
				GraphicsPath sizingPath = new GraphicsPath();
				Rectangle sizingRect = sizingRectangle.fRectangle;

				int radius = Math.Max(1, 40);
				sizingPath.AddLine(sizingRect.X + radius, sizingRect.Y, sizingRect.X + sizingRect.Width - radius*2, sizingRect.Y);
				sizingPath.AddArc(sizingRect.X + sizingRect.Width - radius*2, sizingRect.Y, radius*2, radius*2, 270, 90);
				sizingPath.AddLine(sizingRect.X + sizingRect.Width, sizingRect.Y + radius, sizingRect.X + sizingRect.Width, sizingRect.Y + sizingRect.Height - radius*2);
				sizingPath.AddArc(sizingRect.X + sizingRect.Width - radius*2, sizingRect.Y + sizingRect.Height - radius*2, radius*2, radius*2, 0, 90);
				sizingPath.AddLine(sizingRect.X + sizingRect.Width - radius*2, sizingRect.Y + sizingRect.Height, sizingRect.X + radius, sizingRect.Y + sizingRect.Height);
				sizingPath.AddArc(sizingRect.X, sizingRect.Y + sizingRect.Height - radius*2, radius*2, radius*2, 90, 90);
				sizingPath.AddLine(sizingRect.X, sizingRect.Y + sizingRect.Height - radius*2, sizingRect.X, sizingRect.Y + radius);
				sizingPath.AddArc(sizingRect.X, sizingRect.Y, radius*2, radius*2, 180, 90);

				sizingPath.CloseFigure();

				// Handles turn to the system border colours when the selection is hidden and the
				// control is unfocused. Otherwise they use the caption colours, both with a white
				// diagonal gradient.
				if (this.HideSelection && !this.Focused)
				{
					Color lightGray1 = Color.FromKnownColor(KnownColor.InactiveBorder);

					Color lightGray2 = Color.FromKnownColor(KnownColor.ActiveBorder);

                    LinearGradientBrush lgb1 = new LinearGradientBrush(
						sizingRect, Color.White, lightGray1,
						LinearGradientMode.ForwardDiagonal);

					e.Graphics.FillPath(lgb1, sizingPath);
					e.Graphics.DrawPath(new Pen(lightGray2), sizingPath);
				}
				else
				{

					Color lightGray1 = Color.FromKnownColor(KnownColor.InactiveCaption);
					Color lightGray2 = Color.FromKnownColor(KnownColor.ActiveCaption);

                    LinearGradientBrush lgb1 = new LinearGradientBrush(
						sizingRect, Color.White, lightGray1,
						LinearGradientMode.ForwardDiagonal);

					e.Graphics.FillPath(lgb1, sizingPath);
					e.Graphics.DrawPath(new Pen(lightGray2), sizingPath);

				}
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnMouseLeave(EventArgs e)
		{
			// Stops sampling once the pointer leaves, so a stale point is not processed for
			// hovering.
			if (fMouseTimer.Enabled)
			{
				fMouseTimer.Stop();
			}

			base.OnMouseLeave(e);
		}
		// ---------------------------------------------------------------------

		protected override void OnMouseMove(MouseEventArgs e)
		{
			// Only records the point. MouseTimer_Tick hands the latest point to OnMouseTimer, at
			// most once per 50 ms interval.
			fMousePoint = new Point(e.X, e.Y);

			if (!fMouseTimer.Enabled)
			{
				fMouseTimer.Start();
			}

			base.OnMouseMove(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void UpdateCursor(int x, int y)
		{
			// While a resize is in progress, the cursor comes from the stored handle
			// (fTrackingHit). When idle, it comes from a fresh hit test at (x, y). Off the
			// selection, the overlay's cursor is used while the overlay is active, and the arrow
			// otherwise.
			switch (fTrackingState)
			{
				case TrackingState.Moving:
				{
					Cursor = Cursors.SizeAll;
					break;
				}
				case TrackingState.Sizing:
				{
					switch (fTrackingHit)
					{
						case SelectionHitResult.West:
						case SelectionHitResult.East:
						{
							Cursor = Cursors.SizeWE;
							break;
						}
						case SelectionHitResult.NE:
						case SelectionHitResult.SW:
						{
							Cursor = Cursors.SizeNESW;
							break;
						}
						case SelectionHitResult.South:
						case SelectionHitResult.North:
						{
							Cursor = Cursors.SizeNS;
							break;
						}
						case SelectionHitResult.SE:
						case SelectionHitResult.NW:
						{
							Cursor = Cursors.SizeNWSE;
							break;
						}
						default:
						{
							if(!Overlay.Activated)
								Cursor = Cursors.Arrow;
							else
								Cursor = Overlay.Cursor;
							break;
						}
					}
					break;
				}
				case TrackingState.Dragging:
				{
					// During a drag the cursor set through drag feedback is kept.
					Cursor = Cursor.Current;
					break;
				}
				case TrackingState.None:
				{
					// x and y are client pixels; HitTestSelection converts them to ink space
					// itself.
					SelectionHitResult hitResult = HitTestSelection(x, y);
					switch (hitResult)
					{
						case SelectionHitResult.Selection:
						{
							Cursor = Cursors.SizeAll;
							break;
						}
						case SelectionHitResult.West:
						case SelectionHitResult.East:
						{
							Cursor = Cursors.SizeWE;
							break;
						}
						case SelectionHitResult.NE:
						case SelectionHitResult.SW:
						{
							Cursor = Cursors.SizeNESW;
							break;
						}
						case SelectionHitResult.South:
						case SelectionHitResult.North:
						{
							Cursor = Cursors.SizeNS;
							break;
						}
						case SelectionHitResult.SE:
						case SelectionHitResult.NW:
						{
							Cursor = Cursors.SizeNWSE;
							break;
						}
						default:
						{
							if(!Overlay.Activated)
								Cursor = Cursors.Arrow;
							else
								Cursor = Overlay.Cursor;
							break;
						}
					}
					break;
				}
				default:
				{
					if(!Overlay.Activated)
						Cursor = Cursors.Arrow;
					else
						Cursor = Overlay.Cursor;
					break;
				}
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnDragEnter(DragEventArgs drgevent)
		{
			base.OnDragEnter(drgevent);

			// The effect is reset to None first, so data that cannot be pasted is refused.
			drgevent.Effect = DragDropEffects.None;

			if (CanPaste(drgevent.Data))
			{
				// A keyboard move has no pointer press, so its MovePoint becomes the anchor that
				// later offsets are measured from.
				if (Overlay.CurrentMode is KeyboardMoveMode)
				{
					fTrackingPoint = ((KeyboardMoveMode)Overlay.CurrentMode).MovePoint;
				}

				// An internal move places the tight box offset by pointer minus anchor. With the
				// box at (1000,1000), the anchor at (1500,1200) and the pointer at (2000,1700),
				// the rectangle lands at (1500,1500).
				if (fDragging && (drgevent.AllowedEffect & DragDropEffects.Move) == DragDropEffects.Move)
				{
					Point mouse = new Point (drgevent.X, drgevent.Y);
					// Drag coordinates are screen pixels, so they are turned into client pixels
					// and then into ink space.
					mouse = PointToClient (mouse);
					mouse = Overlay.PixelToInkSpace (mouse);

					fTrackingRectangle = fSelectionBoundingBoxNoBuffer;

					fTrackingRectangle.X += (mouse.X - fTrackingPoint.X);
					fTrackingRectangle.Y += (mouse.Y - fTrackingPoint.Y);

					// Draws the rectangle now and starts the 25 ms timer that follows later
					// changes.
					StartDrawingTrackingRectangle();
					drgevent.Effect = DragDropEffects.Move;
				}
				else
				{
					// Data from elsewhere, or a drag with no Move allowed, is offered as a copy.
					if ((drgevent.AllowedEffect & DragDropEffects.Copy) == DragDropEffects.Copy)
					{
						drgevent.Effect = DragDropEffects.Copy;
					}
				}
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnDragOver(DragEventArgs drgevent)
		{
			base.OnDragOver(drgevent);

			drgevent.Effect = DragDropEffects.None;

			if (CanPaste(drgevent.Data))
			{
				if (fDragging && (drgevent.AllowedEffect & DragDropEffects.Move) == DragDropEffects.Move)
				{
					Point mouse = new Point (drgevent.X, drgevent.Y);
					mouse = PointToClient (mouse);
					mouse = Overlay.PixelToInkSpace (mouse);

					// Only fTrackingRectangle is updated here. The running tracking timer redraws
					// it on its next tick.
					fTrackingRectangle = fSelectionBoundingBoxNoBuffer;
					fTrackingRectangle.X += (mouse.X - fTrackingPoint.X);
					fTrackingRectangle.Y += (mouse.Y - fTrackingPoint.Y);

					drgevent.Effect = DragDropEffects.Move;
				}
				else
				{
					if ((drgevent.AllowedEffect & DragDropEffects.Copy) == DragDropEffects.Copy)
					{
						drgevent.Effect = DragDropEffects.Copy;
					}
				}
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnDragLeave(EventArgs e)
		{
			// Erases the XOR rectangle and stops its timer, so nothing stays behind when the drag
			// leaves the control.
			StopDrawingTrackingRectangle();

			base.OnDragLeave(e);
		}
		// ---------------------------------------------------------------------

		protected override void OnDragDrop(DragEventArgs drgevent)
		{
			base.OnDragDrop(drgevent);

			if (CanPaste(drgevent.Data))
			{
				if (fDragging && (drgevent.AllowedEffect & DragDropEffects.Move) == DragDropEffects.Move)
				{
					StopDrawingTrackingRectangle();
					drgevent.Effect = DragDropEffects.Move;

					// The rectangle is moved back inside the limits, and it is shrunk only if it
					// is too large. For X = 18000 and width 2000, X becomes 17050. For width
					// 20000, X would be -950, so the width becomes 19050 and X becomes 0.
					if (m_bLimitBounds)
					{
						if (fTrackingRectangle.X < 0)
							fTrackingRectangle.X = 0;
						else if (fTrackingRectangle.X + fTrackingRectangle.Width > 19050)
						{
							fTrackingRectangle.X = 19050 - fTrackingRectangle.Width;
							if (fTrackingRectangle.X < 0)
							{
								fTrackingRectangle.Width += fTrackingRectangle.X;
								fTrackingRectangle.X = 0;
							}
						}

						if (fTrackingRectangle.Y < 0)
							fTrackingRectangle.Y = 0;
						else if (fTrackingRectangle.Y + fTrackingRectangle.Height > 24000)
						{
							fTrackingRectangle.Y = 24000 - fTrackingRectangle.Height;
							if (fTrackingRectangle.Y < 0)
							{
								fTrackingRectangle.Height += fTrackingRectangle.Y;
								fTrackingRectangle.Y = 0;
							}
						}
					}

					Rectangle oldBoundingBox = fSelectionBoundingBoxNoBuffer;
					Rectangle newBoundingBox = fTrackingRectangle;
					// The whole move becomes one MoveStrokes entry in the undo buffer.
					MoveSelection(oldBoundingBox, newBoundingBox);
				}
				else if ((drgevent.AllowedEffect & DragDropEffects.Copy) == DragDropEffects.Copy)
				{
					// The current selection is cleared first, so the pasted strokes become the new
					// selection.
					if (!Selection.IsEmpty)
					{
						SelectNone();
					}

					drgevent.Effect = DragDropEffects.Copy;
					// Paste takes client pixels and converts them to ink space itself.
					Point mouse = PointToClient (new Point (drgevent.X, drgevent.Y));
					Paste(drgevent.Data, mouse.X, mouse.Y);
				}
			}
			else
			{
				drgevent.Effect = DragDropEffects.None;
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnGiveFeedback(GiveFeedbackEventArgs gfbevent)
		{
			base.OnGiveFeedback(gfbevent);

			// During a move the size-all cursor replaces the default drag cursors.
			if (gfbevent.Effect == DragDropEffects.Move)
			{
				gfbevent.UseDefaultCursors = false;
				Cursor = Cursors.SizeAll;
			}
			else
			{
				gfbevent.UseDefaultCursors = true;
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnQueryContinueDrag(QueryContinueDragEventArgs qcdevent)
		{
			base.OnQueryContinueDrag(qcdevent);

			if (qcdevent.EscapePressed)
			{
				//
				// Cancel if the escape key is pressed.
				//

				qcdevent.Action = DragAction.Cancel;
			}
			else if (fStylusDown)
			{
				//
				// Continue if the stylus is still down.
				//

				qcdevent.Action = DragAction.Continue;
			}
			else
			{
				//
				// Otherwise, do the drop operation.
				//

				qcdevent.Action = DragAction.Drop;
			}
		}
		// ---------------------------------------------------------------------

		protected override CreateParams CreateParams
		{
			[SecurityPermission(SecurityAction.LinkDemand, UnmanagedCode=true),SecurityPermission(SecurityAction.InheritanceDemand, UnmanagedCode=true)]
			get
			{
				CreateParams createParams = base.CreateParams;
				// BorderStyle.None adds no style bits, so the base parameters are returned
				// unchanged.
				switch (fBorderStyle)
				{
					case BorderStyle.FixedSingle:
	                {
		                // The BorderStyle setter calls UpdateStyles so these take effect.
		                createParams.Style |= WindowStyles.WS_BORDER;
			            break;
					}

					case BorderStyle.Fixed3D:
	                {
		                createParams.ExStyle |= WindowExStyles.WS_EX_CLIENTEDGE;
			            break;
					}
				}
				return createParams;
			}
		}
		// ---------------------------------------------------------------------

		protected override bool IsInputKey(Keys keyData)
		{
			// Arrow keys are claimed only while something is selected, so OnKeyDown receives them
			// for nudging instead of focus moving to the next control.
			if (!Selection.IsEmpty)
			{
				switch (keyData)
				{
					case Keys.Left:
					case Keys.Up:
					case Keys.Right:
					case Keys.Down:
					{
						return true;
					}
				}
			}

			return base.IsInputKey(keyData);
		}
		// ---------------------------------------------------------------------

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);

			// Stops here when a KeyDown subscriber has handled the key.
			if (e.Handled)
			{
				return;
			}

			if (e.Control)
			{
				switch (e.KeyCode)
				{
					case Keys.Left:
					case Keys.Right:
					case Keys.Down:
					case Keys.Up:
					{
						// Ctrl with an arrow enters KeyboardMoveMode, anchored at the selection's
						// top-left. A DragEnter is then simulated, so the mouse drag code draws
						// and follows the tracking rectangle.
						if (!(Overlay.CurrentMode is KeyboardMoveMode))
						{
							if (!Selection.IsEmpty)
							{
								CancelEventArgs args = new CancelEventArgs();
								// When not cancelled, this sets fDragging, which OnDragEnter needs
								// in order to take the move branch.
								OnSelectionDragging(args);
								if (!args.Cancel)
								{
									IDataObject data = GetDataObject();
									Point mouse = this.SelectionBoundingBox.Location;

									KeyboardMoveMode mode = new KeyboardMoveMode(mouse, data);
									Overlay.CurrentMode = mode;

									fTrackingPoint = mode.MovePoint;
									Point screen = PointToScreen(InkSpaceToPixel(mode.MovePoint));
									// The key state 8 is the Ctrl flag of DragEventArgs.KeyState,
									// and Move is both the allowed and the current effect.
									DragEventArgs dragargs = new DragEventArgs(mode.Data, 8, screen.X, screen.Y, DragDropEffects.Move, DragDropEffects.Move);
									OnDragEnter(dragargs);
								}
							}
						}
						break;
					}
				}
			}

			// In keyboard move mode each arrow shifts MovePoint by MOVE_DISTANCE and replays
			// OnDragOver. The key that entered the mode therefore moves one step as well. The
			// early return keeps the plain nudges below from also moving the strokes.
			if (Overlay.CurrentMode is KeyboardMoveMode)
			{
				KeyboardMoveMode mode = (KeyboardMoveMode)Overlay.CurrentMode;
				const int distance = MOVE_DISTANCE;
				switch (e.KeyCode)
				{
					case Keys.Left:
					{
						mode.X -= distance;
						break;
					}
					case Keys.Right:
					{
						mode.X += distance;
						break;
					}
					case Keys.Up:
					{
						mode.Y -= distance;
						break;
					}
					case Keys.Down:
					{
						mode.Y += distance;
						break;
					}
				}

				// The point goes from ink space to screen pixels and back inside OnDragOver, so
				// each step is about 952 units after rounding.
				Point screen = PointToScreen(InkSpaceToPixel(mode.MovePoint));
				DragEventArgs dragargs = new DragEventArgs(mode.Data, 8, screen.X, screen.Y, DragDropEffects.Move, DragDropEffects.Move);
				OnDragOver(dragargs);

				e.Handled = true;

				return;
			}

			// KeyData includes the modifier keys, so Ctrl+Right does not match the plain Right
			// case below.
			switch (e.KeyData)
			{
				case Keys.X | Keys.Control:
				case Keys.Delete | Keys.Shift:
				{
					if (!CanCut())
					{
						break;
					}
					Cut();
					break;
				}
				case Keys.C | Keys.Control:
				case Keys.Insert | Keys.Control:
				{
					if (!CanCopy())
					{
						break;
					}
					Copy();
					break;
				}
				case Keys.V | Keys.Control:
				case Keys.Insert | Keys.Shift:
				{
					if (!CanPaste())
					{
						break;
					}
					Paste();
					break;
				}
				case Keys.Delete:
				case Keys.Back:
				{
					if (!CanDelete())
					{
						break;
					}
					Delete();
					break;
				}
				case Keys.Z | Keys.Control:
				case Keys.Back | Keys.Alt:
				{
					if (!CanUndo())
					{
						break;
					}
					Undo();
					break;
				}
				case Keys.Y | Keys.Control:
				case Keys.Back | Keys.Shift | Keys.Alt:
				{
					if (!CanRedo())
					{
						break;
					}
					Redo();
					break;
				}
				case Keys.A | Keys.Control:
				{
					SelectAll();
					break;
				}
				case Keys.Escape:
				{
					// Escape first leaves a temporary stylus mode, if one is active. The cursor is
					// then refreshed at the current pointer position, and the selection is
					// cleared.
					if (StylusState.StylusMode.Temporary)
					{
						StylusState.RestoreLastPermanentMode();

						// update cursor

						Point position = PointToClient(Cursor.Position);
						UpdateCursor(position.X, position.Y);
					}

					if (!Selection.IsEmpty)
					{
						SelectNone();
					}
					break;
				}
				case Keys.Right:
				case Keys.Tab:
				{
					if (Selection.IsEmpty)
					{
						break;
					}

					// Each nudge moves the tight box by MOVE_DISTANCE and records its own
					// MoveSelection entry, so each one can be undone separately.
					Rectangle rectangle = fSelectionBoundingBoxNoBuffer;
					Rectangle newRect = rectangle;
					newRect.X += MOVE_DISTANCE;

					MoveSelection(rectangle, newRect);
					break;
				}
				case Keys.Left:
				case Keys.Tab | Keys.Shift:
				{
					if (Selection.IsEmpty)
					{
						break;
					}

					Rectangle rectangle = fSelectionBoundingBoxNoBuffer;
					Rectangle newRect = rectangle;
					newRect.X -= MOVE_DISTANCE;

					MoveSelection(rectangle, newRect);
					break;
				}
				case Keys.Up:
				{
					if (Selection.IsEmpty)
					{
						break;
					}

					Rectangle rectangle = fSelectionBoundingBoxNoBuffer;
					Rectangle newRect = rectangle;
					newRect.Y -= MOVE_DISTANCE;

					MoveSelection(rectangle, newRect);
					break;
				}
				case Keys.Down:
				{
					if (Selection.IsEmpty)
					{
						break;
					}

					Rectangle rectangle = fSelectionBoundingBoxNoBuffer;
					Rectangle newRect = rectangle;
					newRect.Y += MOVE_DISTANCE;

					MoveSelection(rectangle, newRect);
					break;
				}
				default:
				{
					break;
				}
			}
		}
		// ---------------------------------------------------------------------

		protected override void OnKeyUp(KeyEventArgs e)
		{
			// Releasing Ctrl ends a keyboard move with a simulated drop at MovePoint, while
			// fDragging is still set, so OnDragDrop takes the move branch. Only then is the
			// overlay's stylus mode restored and SelectionDragged raised, which clears fDragging.
			if (e.KeyData == Keys.ControlKey)
			{
				if (Overlay.CurrentMode is KeyboardMoveMode)
				{
					KeyboardMoveMode mode = (KeyboardMoveMode)Overlay.CurrentMode;
					Point screen = PointToScreen(InkSpaceToPixel(mode.MovePoint));
					DragEventArgs args = new DragEventArgs(mode.Data, 8, screen.X, screen.Y, DragDropEffects.Move, DragDropEffects.Move);
					OnDragDrop(args);

					Overlay.CurrentMode = Overlay.StylusMode;
					fTrackingPoint = new Point(0, 0);
					OnSelectionDragged(new EventArgs());
				}
			}

			base.OnKeyUp(e);
		}
		// ---------------------------------------------------------------------

		#endregion Protected Methods

		#region Private Methods

		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();

			fTrackingRectangleTimer = new Timer(components);
			fLassoSelectionTimer = new Timer(components);

			this.fTrackingRectangleTimer.Interval = 25;
			this.fTrackingRectangleTimer.Tick += new System.EventHandler(this.TrackingRectangleTimer_Tick);

			this.fLassoSelectionTimer.Interval = 25;
			this.fLassoSelectionTimer.Tick += new System.EventHandler(this.LassoSelectionTimer_Tick);

			AllowDrop = true;
			BackColor = Color.White;
			Size = new Size(368, 344);
		}

		// ---------------------------------------------------------------------

		#endregion Private Methods

		#region Public Properties

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected internal virtual InkIds InkIds
		{
			get
			{
				return fInkIds;
			}

			set
			{
				// Only swaps the Ink. Unlike the Ink setter, it leaves the undo history and the
				// selection as they are.
				fOverlay.Ink = value.Ink;
				fInkIds = value;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual Microsoft.Ink.Ink Ink
		{
			get
			{
				return fInkIds.Ink;
			}

			set
			{
				// The overlay gets the new Ink first, so the rebuilt InkIds wraps the overlay's
				// own Ink.
				fOverlay.Ink = value;
				fInkIds = new InkIds(fOverlay.Ink);

				// Undo entries and the selection refer to strokes of the old Ink, so both are
				// discarded.
				ClearUndoRedoBuffer();
				fSelection = Selection.CreateSelection();

				Invalidate();
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual Microsoft.Ink.Renderer Renderer
		{
			get
			{
				return fRenderer;
			}

			set
			{
				fRenderer = value;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual StylusState StylusState
		{
			get
			{
				return fStylusState;
			}

			set
			{
				if (fStylusState != null)
				{
					// The handler moves from the old state to the new one, and the new mode is
					// applied at once.
					fStylusState.ModeChanged -= new EventHandler(StylusState_StylusModeChanged);
				}

				fStylusState = value;
				fStylusState.ModeChanged += new EventHandler(StylusState_StylusModeChanged);
				OnStylusStateModeChanged();
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Bindable(true)]
		public string InkData
		{
			get
			{
				// The serialized bytes are read as UTF-8 text, leaving out the buffer's last byte.
				byte[] data = this.Ink.Save(PersistenceFormat.Base64InkSerializedFormat);

				return Encoding.UTF8.GetString (data, 0, data.Length - 1);
			}

			set
			{
				Microsoft.Ink.Ink ink = new Microsoft.Ink.Ink ();

				try
				{
					// Data that fails to load gives an empty Ink. Going through the Ink setter
					// also clears undo and the selection.
					ink.Load (Encoding.UTF8.GetBytes(value));
				}
				catch (Exception)
				{
					ink = new Microsoft.Ink.Ink ();
				}

				this.Ink = ink;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual StylusMode StylusMode
		{
			get
			{
				return Overlay.StylusMode;
			}

			set
			{
				// The overlay's mode is copied into fStylusState, so both hold the same mode. Any
				// ModeChanged this raises reapplies it through OnStylusStateModeChanged.
				Overlay.StylusMode = value;
				fStylusState.StylusMode = Overlay.StylusMode;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual Selection Selection
		{
			get
			{
				return fSelection;
			}

			set
			{
				// SelectionChanging handlers may replace the selection in the event args, and that
				// replacement is what gets applied. The Changed args carry the previous selection.
				SelectionEventArgs selectionChangingEventArgs = new SelectionEventArgs(value);
				OnSelectionChanging(selectionChangingEventArgs);
				Selection selection = selectionChangingEventArgs.Selection;

				SelectionEventArgs selectionChangedEventArgs = new SelectionEventArgs(fSelection);

				Rectangle rectangle = fSelectionBoundingBox;
				if (!rectangle.IsEmpty)
				{
					// The old area is inflated by another SELECTION_BUFFER, because the handles
					// stick out 100 units past the buffered box. The extra 128 covers them.
					rectangle.Inflate(SELECTION_BUFFER, SELECTION_BUFFER);
					Overlay.Invalidate(rectangle);
				}

				fSelection = selection;
				UpdateSelectionBoundingBox();

				// A non-empty selection turns off ink collection while a writing instrument is
				// active and the stylus is up, so a press on the selection is not taken as ink.
				// Clearing the selection turns collection back on only if the selection had turned
				// it off.
				if (!fSelection.IsEmpty && Overlay.StylusMode is WritingInstrumentMode && !Overlay.IsStylusDown)
				{
					if (Overlay.Activated)
					{
						fDeactivatedBySelection = true;
						Overlay.Activated = false;
					}
				}
				else if (fSelection.IsEmpty && !Overlay.Activated && fDeactivatedBySelection && !Overlay.IsStylusDown)
				{
					Overlay.Activated = true;
				}

				OnSelectionChanged(selectionChangedEventArgs);

				// The new area is invalidated after the event, so the new box and handles are
				// drawn.
				rectangle = fSelectionBoundingBox;
				if (!rectangle.IsEmpty)
				{
					rectangle.Inflate(SELECTION_BUFFER, SELECTION_BUFFER);
					Overlay.Invalidate(rectangle);
				}
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool HasSelection
		{
			get
			{
				return !Selection.IsEmpty;
			}
		}


		// ---------------------------------------------------------------------

		[Category("Focus")]
		[DefaultValue(true)]
		[Description("Sets whether the current selection remains highlighted when the control loses focus.")]
		public bool HideSelection
		{
			get
			{
				return fHideSelection;
			}

			set
			{
				fHideSelection = value;

				if (!Focused)
				{
					Invalidate();
				}
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Rectangle SelectionBoundingBox
		{
			get
			{
				return fSelectionBoundingBoxNoBuffer;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected Rectangle SelectionDisplayBoundingBox
		{
			get
			{
				return fSelectionBoundingBox;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool Modified
		{
			get
			{
				return fDirty != 0;
			}

			set
			{
				if (value)
				{
					// Count + 1 keeps the flag set even after every possible undo. With 3 entries
					// fDirty becomes 4, and three undos leave it at 1.
					fDirty = fUndoBuffer.Count + 1;
				}
				else
				{
					fDirty = 0;
				}
			}
		}
		// ---------------------------------------------------------------------

		[
	        DefaultValue (BorderStyle.None),
			Category ("Appearance"),
			Description ("The border style for the control"),
		]
		public BorderStyle BorderStyle
		{
			get
			{
				return fBorderStyle;
			}

			set
			{
				if (value != fBorderStyle)
				{
					fBorderStyle = value;

					// UpdateStyles makes Windows Forms read CreateParams again, which applies the
					// new border bits.
					UpdateStyles();
					Invalidate();
				}
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public RtsOverlay Overlay
		{
			get
			{
				return fOverlay;
			}
		}
		// ---------------------------------------------------------------------

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected Rectangle TrackingRectangle
		{
			get
			{
				return fTrackingRectangle;
			}

			set
			{
				fTrackingRectangle = value;
			}
		}

		#endregion Public Properties

		#region Public Methods

		public virtual void EnsureSelectionVisible()
		{
		}
		// ---------------------------------------------------------------------

		public virtual void SelectNone()
		{
			Selection = Selection.CreateSelection();
		}
		// ---------------------------------------------------------------------

		public virtual void SelectAll()
		{
			// With no strokes the selection becomes empty instead of a StrokeSelection over an
			// empty collection.
			if (this.Ink.Strokes.Count > 0)
			{
				Selection = StrokeSelection.CreateSelection(InkIds, this.Ink.Strokes);
			}
			else
			{
				Selection = Selection.CreateSelection();
			}
		}
		// ---------------------------------------------------------------------

		public virtual void SelectStrokes(Microsoft.Ink.Strokes strokes)
		{
			Selection = StrokeSelection.CreateSelection(InkIds, strokes);
		}
		// ---------------------------------------------------------------------

		public void ClearUndoRedoBuffer()
		{
			// Also drops any open batch and resets the nesting depth, the dirty count and the size
			// total.
			fUndoBuffer.Clear();
			fRedoBuffer.Clear();

			fBatchCmd = null;
			fBatch = 0;
			fDirty = 0;
			fUndoSize = 0;
		}
		// ---------------------------------------------------------------------

		protected virtual Microsoft.Ink.Strokes GetSelectionStrokes(Selection selection)
		{
			// Only a StrokeSelection has strokes. For any other kind this returns null, which
			// callers check.
			if (selection is StrokeSelection)
			{
				return ((StrokeSelection)selection).GetStrokes();
			}
			return null;
		}
		// ---------------------------------------------------------------------

		internal Microsoft.Ink.Strokes InternalGetSelectionStrokes(Selection selection)
		{
			// Lets edit operations in this assembly reach the protected virtual, including any
			// override of it.
			return GetSelectionStrokes(selection);
		}
		// ---------------------------------------------------------------------

		protected virtual Rectangle GetSelectionBoundingBox(Selection selection)
		{
			if (selection is StrokeSelection)
			{
				return ((StrokeSelection)selection).GetBoundingBox();
			}
			return Rectangle.Empty;
		}
		// ---------------------------------------------------------------------

		internal Rectangle InternalGetSelectionBoundingBox(Selection selection)
		{
			return GetSelectionBoundingBox(selection);
		}
		// ---------------------------------------------------------------------

		internal void InternalInvalidate (Rectangle rectangle)
		{
			Overlay.Invalidate (rectangle);
		}
		// ---------------------------------------------------------------------

		public void EnableApplicationGesture(ApplicationGesture gesture)
		{
			// AllGestures and NoGesture replace the whole list; any other value is added once. The
			// full list is then handed to the overlay.
			if (gesture == Microsoft.Ink.ApplicationGesture.AllGestures)
			{
				fHandledApplicationGestures.Clear();
				fHandledApplicationGestures.AddRange(ALL_GESTURES);
			}
			else if (gesture == Microsoft.Ink.ApplicationGesture.NoGesture)
			{
				fHandledApplicationGestures.Clear();
			}
			else if (!fHandledApplicationGestures.Contains(gesture))
			{
				fHandledApplicationGestures.Add(gesture);
			}
			Overlay.SetApplicationGestures((ApplicationGesture[])fHandledApplicationGestures.ToArray(typeof(ApplicationGesture)));
		}
		// ---------------------------------------------------------------------

		public void DisableApplicationGesture(ApplicationGesture gesture)
		{
			// Mirrors EnableApplicationGesture: disabling NoGesture enables every entry of
			// ALL_GESTURES, and disabling AllGestures empties the list.
			if (gesture == Microsoft.Ink.ApplicationGesture.NoGesture)
			{
				fHandledApplicationGestures.Clear();
				fHandledApplicationGestures.AddRange(ALL_GESTURES);
			}
			else if (gesture == Microsoft.Ink.ApplicationGesture.AllGestures)
			{
				fHandledApplicationGestures.Clear();
			}
			else if (fHandledApplicationGestures.Contains(gesture))
			{
				fHandledApplicationGestures.Remove(gesture);
			}
			Overlay.SetApplicationGestures((ApplicationGesture[])fHandledApplicationGestures.ToArray(typeof(ApplicationGesture)));
		}
		// ---------------------------------------------------------------------

		public bool IsApplicationGestureEnabled(ApplicationGesture gesture)
		{
			// NoGesture counts as enabled when the list is empty, and AllGestures when each entry
			// of ALL_GESTURES is present.
			if (gesture == Microsoft.Ink.ApplicationGesture.NoGesture)
			{
				return fHandledApplicationGestures.Count == 0;
			}
			else if (gesture == Microsoft.Ink.ApplicationGesture.AllGestures)
			{
				foreach (ApplicationGesture key in ALL_GESTURES)
				{
					if (!fHandledApplicationGestures.Contains(key))
					{
						return false;
					}
				}
				return true;
			}
			else
			{
				return fHandledApplicationGestures.Contains(gesture);
			}
		}
		// ---------------------------------------------------------------------

		public int PixelToInkSpaceX(int x)
		{
			// These conversions forward to the overlay, which holds the view transform that links
			// client pixels and ink space.
			return Overlay.PixelToInkSpaceX (x);
		}
		// ---------------------------------------------------------------------

		public int PixelToInkSpaceY(int y)
		{
			return Overlay.PixelToInkSpaceY (y);
		}
		// ---------------------------------------------------------------------

		public int InkSpaceToPixelX(int x)
		{
			return Overlay.InkSpaceToPixelX (x);
		}
		// ---------------------------------------------------------------------

		public int InkSpaceToPixelY(int y)
		{
			return Overlay.InkSpaceToPixelY (y);
		}
		// ---------------------------------------------------------------------

		public Point PixelToInkSpace(Point point)
		{
			return Overlay.PixelToInkSpace (point);
		}
		// ---------------------------------------------------------------------

		public Point InkSpaceToPixel(Point point)
		{
			return Overlay.InkSpaceToPixel (point);
		}
		// ---------------------------------------------------------------------

		public Size PixelToInkSpace(Size size)
		{
			return Overlay.PixelToInkSpace (size);
		}
		// ---------------------------------------------------------------------

		public Size InkSpaceToPixel(Size size)
		{
			return Overlay.InkSpaceToPixel (size);
		}
		// ---------------------------------------------------------------------

		public Rectangle PixelToInkSpace(Rectangle rectangle)
		{
			return Overlay.PixelToInkSpace (rectangle);
		}
		// ---------------------------------------------------------------------

		public Rectangle InkSpaceToPixel(Rectangle rectangle)
		{
			return Overlay.InkSpaceToPixel (rectangle);
		}
		// ---------------------------------------------------------------------

		#endregion Public Methods

		#region Commands

		public virtual bool CanCopy()
		{
			return !fSelection.IsEmpty;
		}
		// ---------------------------------------------------------------------

		public virtual bool CanCut()
		{
			return !fSelection.IsEmpty;
		}
		// ---------------------------------------------------------------------

		public virtual bool CanDelete()
		{
			return !fSelection.IsEmpty;
		}
		// ---------------------------------------------------------------------

		public virtual bool CanPaste()
		{
			// Checks the clipboard's contents through Ink.CanPaste.
			return Ink.CanPaste();
		}
		// ---------------------------------------------------------------------

		public virtual bool CanPaste(IDataObject data)
		{
			return Ink.CanPaste(data);
		}
		// ---------------------------------------------------------------------

		public virtual bool CanRedo()
		{
			return fRedoBuffer.Count > 0;
		}
		// ---------------------------------------------------------------------

		public virtual bool CanUndo()
		{
			return fUndoBuffer.Count > 0;
		}
		// ---------------------------------------------------------------------

		public virtual void Copy()
		{
			if (CanCopy())
			{
				//
				// Puts data object on clipboard.
				//

				Clipboard.SetDataObject(PlainDataObject(GetDataObject()), false);
			}
		}
		// ---------------------------------------------------------------------

		public virtual void Cut()
		{
			if (CanCut())
			{
				// The batch makes the deletion one undo step. Copy records nothing.
				BeginEditBatch();
				Copy();
				Delete();
				EndEditBatch();
			}
		}
		// ---------------------------------------------------------------------

		public virtual void Delete()
		{
			Delete(1);
		}
		// ---------------------------------------------------------------------

		public virtual void Delete(int repeat)
		{
			if (CanDelete())
			{
				// CanDelete is checked once. Each pass records its own EditStrokes, and the
				// selection the command returns replaces the current one before the next pass.
				for (int i = 0; i < repeat; ++i)
				{
					EditStrokes command = new EditStrokes(this);

					Selection = command.Delete(this.Selection);

					PushEdit(command);
				}
			}
		}
		// ---------------------------------------------------------------------

		public virtual void Paste()
		{
			if (CanPaste())
			{
				// Pastes at client pixel (0,0).
				Paste(Clipboard.GetDataObject(), 0, 0);
			}
		}
		// ---------------------------------------------------------------------

		public virtual void Paste(IDataObject data, int x, int y)
		{
			if (CanPaste(data))
			{
				// Runs inside a batch, so the paste enters the undo buffer as one EditBatch entry.
				BeginEditBatch();

				Point mouse = Overlay.PixelToInkSpace(new Point(x, y));

				if (!Selection.IsEmpty)
				{
					Selection = Selection.CreateSelection();
				}

				EditStrokes command = new EditStrokes(this);
				// The visible client area, in ink space, goes to the command along with the
				// pointer position.
				Rectangle viewport = Overlay.PixelToInkSpace(ClientRectangle);
				Selection = command.Paste(Selection, mouse.X, mouse.Y, viewport, data);

				PushEdit(command);

				EndEditBatch();
			}
		}
		// ---------------------------------------------------------------------

		public virtual void MoveSelection (Rectangle oldBoundingBox, Rectangle newBoundingBox)
		{
			// Used for plain moves, where the rectangles have the same size, and for resizes from
			// the sizing handles, where they differ. Each call records one undo entry.
			MoveStrokes command = new MoveStrokes(this);
			Selection = command.Do(Selection, oldBoundingBox, newBoundingBox);
			PushEdit(command);
		}
		// ---------------------------------------------------------------------

		public virtual void Undo()
		{
			if (CanUndo())
			{
				// The entry moves to the redo buffer before it is undone. Its size leaves the
				// running total, and fDirty drops by one.
				EditOperation command = fUndoBuffer.PopBack();
				fUndoSize -= command.Size;

				fRedoBuffer.PushBack(command);
				if (m_UpdateThumbnail != null)
					command.SetUpdateDelegate(m_UpdateThumbnail);
				Selection = command.Undo(Selection);

				if (command is EditPages && m_UpdateEditPages != null)
					m_UpdateEditPages(true);

				fDirty--;
			}
		}
		// ---------------------------------------------------------------------

		public virtual void Redo()
		{
			if (CanRedo())
			{
				// The mirror of Undo. The entry returns to the undo buffer, its size is counted
				// again and fDirty rises by one. The undo buffer is not trimmed here.
				EditOperation command = fRedoBuffer.PopBack();

				fUndoBuffer.PushBack(command);
				if (m_UpdateThumbnail != null)
					command.SetUpdateDelegate(m_UpdateThumbnail);

				fUndoSize += command.Size;

				Selection = command.Redo(Selection);
				fDirty++;

				if (command is EditPages && m_UpdateEditPages != null)
					m_UpdateEditPages(true);
			}
		}

		// ---------------------------------------------------------------------
		public void SetUpdateTumbnail(UpdateThumbnail in_update)
		{
			m_UpdateThumbnail = in_update;
		}

		// ---------------------------------------------------------------------
		public void SetEditPages(UpdateEditPages in_update)
		{
			m_UpdateEditPages = in_update;
		}

		public virtual void Format(Format newFormat)
		{
			Microsoft.Ink.Strokes strokes = GetSelectionStrokes(Selection);

			if (strokes != null && strokes.Count > 0)
			{
				// With strokes selected, the mask records which fields of the format are valid and
				// the style carries bold and italic. Both are attached to the attributes, and
				// FormatStrokes applies them as one undo entry.
				Microsoft.Ink.DrawingAttributes attributes = new Microsoft.Ink.DrawingAttributes();
				FormatFlags style = FormatFlags.None;
				FormatFlags mask = FormatFlags.None;

				if (newFormat.BoldValid)
				{
					mask |= FormatFlags.Bold;

					if (newFormat.Bold)
					{
						style |= FormatFlags.Bold;
					}
				}
				if (newFormat.ItalicValid)
				{
					mask |= FormatFlags.Italic;

					if (newFormat.Italic)
					{
						style |= FormatFlags.Italic;
					}
				}
				if (newFormat.ColorValid)
				{
					mask |= FormatFlags.Color;

					attributes.Color = newFormat.Color;
				}
				if (newFormat.SizeValid)
				{
					mask |= FormatFlags.Size;

					attributes.Width = newFormat.Size.Width;
					attributes.Height = newFormat.Size.Height;
				}
				if (newFormat.PenTipValid)
				{
					mask |= FormatFlags.PenTip;

					attributes.PenTip = newFormat.PenTip;
				}

				Garviria.Ink.Format.SetStyle(attributes, style);
				Garviria.Ink.Format.SetMask(attributes, mask);

				FormatStrokes command = new FormatStrokes(this);
				Selection = command.Do(Selection, attributes);
				PushEdit(command);
			}
			else
			{
				// Without selected strokes, only the defaults for new ink change: colour, size and
				// pen tip. Bold and italic have no effect here, and nothing is recorded for undo.
				if (newFormat.ColorValid)
				{
					Overlay.DefaultDrawingAttributes.Color = newFormat.Color;
				}

				if (newFormat.SizeValid)
				{
					Overlay.DefaultDrawingAttributes.Width = newFormat.Size.Width;
					Overlay.DefaultDrawingAttributes.Height = newFormat.Size.Height;
				}

				if (newFormat.PenTipValid)
				{
					Overlay.DefaultDrawingAttributes.PenTip = newFormat.PenTip;
				}
			}
		}
		// ---------------------------------------------------------------------

		public virtual SelectionHitResult HitTestSelection(int x, int y)
		{
			// Handles are tested before the box, in list order, so a handle that overlaps the box
			// or another handle wins. Handles also reach up to 100 units outside the buffered box.
			Point point = Overlay.PixelToInkSpace(new Point(x, y));
			Rectangle rectangle = Rectangle.Empty;

			foreach (HandleRectangle sizingRectangle in fSizingRectangles)
			{
				rectangle = sizingRectangle.fRectangle;
				if (rectangle.Contains(point))
				{
					return sizingRectangle.fType;
				}
			}

			rectangle = fSelectionBoundingBox;
			if (rectangle.Contains(point))
			{
				return SelectionHitResult.Selection;
			}

			return SelectionHitResult.None;
		}
		// ---------------------------------------------------------------------

		#endregion Commands

		#region Events

		public event SelectionEventHandler SelectionChanging;
		// ---------------------------------------------------------------------

		protected virtual void OnSelectionChanging(SelectionEventArgs e)
		{
			if (SelectionChanging != null)
			{
				SelectionChanging(this, e);
			}
		}
		// ---------------------------------------------------------------------

		public event SelectionEventHandler SelectionChanged;
		// ---------------------------------------------------------------------

		protected virtual void OnSelectionChanged(SelectionEventArgs e)
		{
			if (SelectionChanged != null)
			{
				SelectionChanged(this, e);
			}
		}
		// ---------------------------------------------------------------------

		public event CancelEventHandler SelectionDragging;
		// ---------------------------------------------------------------------

		protected virtual void OnSelectionDragging(CancelEventArgs e)
		{
			if (SelectionDragging != null)
			{
				SelectionDragging(this, e);
			}

			// The flag is set after the handlers run, so a handler that cancels keeps it clear.
			if (!e.Cancel)
			{
				fDragging = true;
			}
		}
		// ---------------------------------------------------------------------

		public event EventHandler SelectionDragged;
		// ---------------------------------------------------------------------

		protected virtual void OnSelectionDragged(EventArgs e)
		{
			// Cleared before the handlers run, so they already see the drag as finished.
			fDragging = false;

			if (SelectionDragged != null)
			{
				SelectionDragged(this, e);
			}
		}
		// ---------------------------------------------------------------------

		public event SelectionEventHandler SelectionSizing;
		// ---------------------------------------------------------------------

		protected virtual void OnSelectionSizing(SelectionEventArgs e)
		{
			if (SelectionSizing != null)
			{
				SelectionSizing(this, e);
			}
		}
		// ---------------------------------------------------------------------

		public event SelectionEventHandler SelectionSized;
		// ---------------------------------------------------------------------

		protected virtual void OnSelectionSized(SelectionEventArgs e)
		{
			if (SelectionSized != null)
			{
				SelectionSized(this, e);
			}
		}
		// ---------------------------------------------------------------------

		public event EventHandler StrokesAdding;
		// ---------------------------------------------------------------------

		public event StrokeSelectionEventHandler StrokesAdded;
		// ---------------------------------------------------------------------

		public event StrokeSelectionEventHandler StrokesDeleting;
		// ---------------------------------------------------------------------

		public event EventHandler StrokesDeleted;
		// ---------------------------------------------------------------------

		public event StrokeSelectionEventHandler StrokesMoving;
		// ---------------------------------------------------------------------

		public event StrokeSelectionEventHandler StrokesMoved;
		// ---------------------------------------------------------------------

		public event EventHandler Changed;
		// ---------------------------------------------------------------------

		public event SystemGestureEventHandler SystemGesture;
		// ---------------------------------------------------------------------

		public event ApplicationGestureEventHandler ApplicationGesture;
		// ---------------------------------------------------------------------

		public event RectangleEventHandler VisibilityEnsuring;
		// ---------------------------------------------------------------------

		protected virtual void OnVisibilityEnsuring(RectangleEventArgs e)
		{
			if (VisibilityEnsuring != null)
			{
				VisibilityEnsuring(this, e);
			}
		}
		// ---------------------------------------------------------------------

		public event RectangleEventHandler VisibilityEnsured;
		// ---------------------------------------------------------------------

		protected virtual void OnVisibilityEnsured(RectangleEventArgs e)
		{
			if (VisibilityEnsured != null)
			{
				VisibilityEnsured(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStrokesAdding(EventArgs e)
		{
			if (StrokesAdding != null)
			{
				StrokesAdding(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStrokesAdded(StrokeSelectionEventArgs e)
		{
			if (StrokesAdded != null)
			{
				StrokesAdded(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStrokesDeleting(StrokeSelectionEventArgs e)
		{
			if (StrokesDeleting != null)
			{
				StrokesDeleting(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStrokesDeleted(EventArgs e)
		{
			if (StrokesDeleted != null)
			{
				StrokesDeleted(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStrokesMoving(StrokeSelectionEventArgs e)
		{
			if (StrokesMoving != null)
			{
				StrokesMoving(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStrokesMoved(StrokeSelectionEventArgs e)
		{
			if (StrokesMoved != null)
			{
				StrokesMoved(this, e);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnChanged(EventArgs e)
		{
			if (Changed != null)
			{
				Changed(this, e);
			}
		}
		// ---------------------------------------------------------------------

		internal void InternalChanged()
		{
			// Lets edit operations in this assembly raise Changed.
			OnChanged(new EventArgs());
		}
		// ---------------------------------------------------------------------

		#endregion Events

		#region Protected Instance Methods

		internal void PushEdit(EditOperation cmd)
		{
			// Outside a batch, the entry goes to the undo buffer and entries are dropped with
			// Dequeue while the total exceeds fMaxUndoSize and more than fMinUndoCount remain.
			// With 5 entries of 300,000, a sixth makes 1,800,000, one entry is dropped, and the
			// loop stops at 5.
			if (fBatchCmd == null)
			{
				fUndoBuffer.PushBack(cmd);
				fUndoSize += cmd.Size;

				while (fUndoSize > fMaxUndoSize && fUndoBuffer.Count > fMinUndoCount)
				{
					EditOperation removed = fUndoBuffer.Dequeue();
					fUndoSize -= removed.Size;
				}

				// A fresh edit makes the redo history invalid.
				fRedoBuffer.Clear();
				fDirty++;
			}
			else
			{
				// Inside a batch the entry is only collected; EndEditBatch commits the batch as a
				// whole.
				fBatchCmd.PushBack(cmd);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void PopEdit()
		{
			if (fBatchCmd == null)
			{
				// Removes the newest entry without moving it to the redo buffer.
				EditOperation cmd = fUndoBuffer.PopBack();
				fUndoSize -= cmd.Size;
				fRedoBuffer.Clear();
				fDirty--;
			}
			else
			{
				fBatchCmd.PopBack();
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void BeginEditBatch()
		{
			// The post-increment makes only the outermost call create a batch. Nested calls, such
			// as the split inside an erase, add to the same batch.
			if (fBatch++ == 0)
			{
				fBatchCmd = new EditBatch(this);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void EndEditBatch()
		{
			// Only the outermost call commits. An empty batch is dropped without touching the redo
			// buffer, the dirty count or the size.
			if (--fBatch == 0)
			{
				if (fBatchCmd.Count > 0)
				{
					fUndoBuffer.PushBack(fBatchCmd);
					fUndoSize += fBatchCmd.Size;

					while (fUndoSize > fMaxUndoSize && fUndoBuffer.Count > fMinUndoCount)
					{
						EditOperation removed = fUndoBuffer.Dequeue();
						fUndoSize -= removed.Size;
					}

					fRedoBuffer.Clear();
					fDirty++;
				}
				fBatchCmd = null;
			}
		}
		// ---------------------------------------------------------------------

		protected virtual IDataObject GetDataObject()
		{
			// Subclasses can override this to supply a different data object for copying and for
			// dragging.
			return EditStrokes.Copy(Selection);
		}
		// ---------------------------------------------------------------------

		/// <summary>
		/// A plain DataObject with the same formats and data: Mono's clipboard serves the strings
		/// of any other data object serialized, so other programs would paste garbage. A format
		/// that can't be made here (Mono saves no multi-frame TIFF) is left out.
		/// </summary>
		protected static DataObject PlainDataObject(IDataObject data)
		{
			// Formats whose data throws NotImplementedException are left out of the copy.
			DataObject plain = new DataObject();
			foreach (string format in data.GetFormats())
			{
				try
				{
					plain.SetData(format, data.GetData(format));
				}
				catch (NotImplementedException)
				{
				}
			}
			return plain;
		}
		// ---------------------------------------------------------------------

		protected void UpdateSelectionBoundingBox()
		{
			// Both fields start from the tight bounds. Only fSelectionBoundingBox is inflated,
			// below.
			fSelectionBoundingBox = GetSelectionBoundingBox(Selection);
			fSelectionBoundingBoxNoBuffer = fSelectionBoundingBox;
			ArrayList sizeHandles = new ArrayList();
			// Every SelectionHitResult value is offered, including None and Selection, which never
			// get a handle. OnUpdateSizeHandles may remove values to hide handles.
			foreach (SelectionHitResult result in Enum.GetValues(typeof(SelectionHitResult)))
			{
				sizeHandles.Add(result);
			}
			OnUpdateSizeHandles(sizeHandles);

			fSizingRectangles.Clear();
			if (!fSelectionBoundingBox.IsEmpty)
			{
				int handleSize = HANDLE_SIZE;
				// Handles are centred on the corners and edge midpoints of the buffered box. For a
				// tight box (1000,1000,2000,1000), the buffered box is (872,872,2256,1256). NE is
				// then (3028,772,200,200), and North is (1915,787,171,171).
				fSelectionBoundingBox.Inflate(SELECTION_BUFFER, SELECTION_BUFFER);

				if (sizeHandles.IndexOf(SelectionHitResult.NE) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.NE;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Right - handleSize/2, fSelectionBoundingBox.Top - handleSize/2, handleSize, handleSize);
					fSizingRectangles.Add(rect);
				}

				if (sizeHandles.IndexOf(SelectionHitResult.SE) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.SE;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Right - handleSize/2, fSelectionBoundingBox.Bottom - handleSize/2, handleSize, handleSize);
					fSizingRectangles.Add(rect);
				}

				if (sizeHandles.IndexOf(SelectionHitResult.SW) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.SW;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Left - handleSize/2, fSelectionBoundingBox.Bottom - handleSize/2, handleSize, handleSize);
					fSizingRectangles.Add(rect);
				}

				if (sizeHandles.IndexOf(SelectionHitResult.NW) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.NW;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Left - handleSize/2, fSelectionBoundingBox.Top - handleSize/2, handleSize, handleSize);
					fSizingRectangles.Add(rect);
				}
				int innerHandleSize = (int)(handleSize * 6.0 / 7.0);
				int innerOffset = innerHandleSize / 2;

				if (sizeHandles.IndexOf(SelectionHitResult.North) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.North;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Left + fSelectionBoundingBox.Width / 2 - innerOffset, fSelectionBoundingBox.Top - innerOffset, innerHandleSize, innerHandleSize);
					fSizingRectangles.Add(rect);
				}

				if (sizeHandles.IndexOf(SelectionHitResult.South) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.South;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Left + fSelectionBoundingBox.Width / 2 - innerOffset, fSelectionBoundingBox.Bottom - innerOffset, innerHandleSize, innerHandleSize);
					fSizingRectangles.Add(rect);
				}

				if (sizeHandles.IndexOf(SelectionHitResult.West) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.West;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Left - innerOffset, fSelectionBoundingBox.Top + fSelectionBoundingBox.Height / 2 - innerOffset, innerHandleSize, innerHandleSize);
					fSizingRectangles.Add(rect);
				}

				if (sizeHandles.IndexOf(SelectionHitResult.East) != -1)
				{
					HandleRectangle rect = new HandleRectangle();
					rect.fType = SelectionHitResult.East;
					rect.fRectangle = new Rectangle(fSelectionBoundingBox.Right - innerOffset, fSelectionBoundingBox.Top + fSelectionBoundingBox.Height / 2 - innerOffset, innerHandleSize, innerHandleSize);
					fSizingRectangles.Add(rect);
				}
			}
		}
		// ---------------------------------------------------------------------

		protected virtual void OnUpdateSizeHandles(ArrayList sizeHandles)
		{

		}
		// ---------------------------------------------------------------------

		private void StylusState_StylusModeChanged(object sender, EventArgs e)
		{
			// Forwards ModeChanged from fStylusState to the overridable handler.
			OnStylusStateModeChanged();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnStylusStateModeChanged()
		{
			// Uses the same activation rule as the Selection setter, without the stylus-down
			// check. A writing instrument with something selected stops ink collection; otherwise
			// collection resumes if the selection had stopped it.
			if (!fSelection.IsEmpty && fStylusState.StylusMode is WritingInstrumentMode)
			{
				if (Overlay.Activated)
				{
					fDeactivatedBySelection = true;
					Overlay.Activated = false;
				}
			}
			else if (!Overlay.Activated && fDeactivatedBySelection)
			{
				Overlay.Activated = true;
			}

			// Pushes the whole state into the overlay. A writing instrument's attributes become
			// the defaults for new ink, and the eraser settings follow the state's eraser mode.
			Overlay.StylusMode = fStylusState.StylusMode;

			WritingInstrumentMode mode = fStylusState.StylusMode as WritingInstrumentMode;
			if (mode != null)
			{
				Overlay.DefaultDrawingAttributes = mode.Attributes;
			}
			Overlay.EraserMode = fStylusState.EraserMode.Mode;
			Overlay.EraserWidth = fStylusState.EraserMode.Size;

			// Lasso mode shows the arrow. Any other mode drops points left from an unfinished
			// lasso.
			if (fStylusState.StylusMode is LassoMode)
			{
				Cursor = Cursors.Arrow;
			}
			else
			{
				fLassoPoints.Clear();
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_Lassoing(object sender, EventArgs e)
		{
			OnOverlayLassoing();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayLassoing()
		{
			// A new lasso starts from no points and turns on live selection updates.
			fLassoPoints.Clear();
			fLassoSelectionTimer.Start();
		}
		// ---------------------------------------------------------------------

		private void Overlay_LassoPoints(object sender, LassoEventArgs e)
		{
			OnOverlayLassoPoints(e.Points);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayLassoPoints(Point[] points)
		{
			fLassoPoints.AddRange(points);
		}
		// ---------------------------------------------------------------------

		private void Overlay_Lassoed(object sender, LassoEventArgs e)
		{
			// The live updates stop, and the final selection comes from the complete point list in
			// the event.
			fLassoPoints.Clear();
			fLassoSelectionTimer.Stop();

			OnOverlayLassoed(e.Points);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayLassoed(Point[] points)
		{

			// The dirty area is the union of 1x1 rectangles at each point, which is the points'
			// bounds plus one unit. For (10,10) and (50,30) it is (10,10,41,21).
			Selection = CreateSelectionFromLasso(points, true);

			Rectangle dirty = Rectangle.Empty;
			foreach (Point point in points)
			{
				Rectangle bounds = Rectangle.FromLTRB(point.X, point.Y, point.X + 1, point.Y + 1);

				if (dirty.IsEmpty)
				{
					dirty = bounds;
				}
				else
				{
					dirty = Rectangle.Union(dirty, bounds);
				}
			}
			Overlay.Invalidate(dirty);
		}
		// ---------------------------------------------------------------------

		protected virtual Selection CreateSelectionFromLasso(Point[] points, bool lassoComplete)
		{
			// With fewer than three points there is no area, so the result is an empty selection.
			if (points.Length > 2)
			{
				// Ink.HitTest with 80 picks strokes of which at least 80 percent lies inside the
				// lasso.
				Microsoft.Ink.Strokes strokes = Ink.HitTest(points, 80);
				if (strokes != null)
				{
					if (strokes.Count > 0)
					{
						return StrokeSelection.CreateSelection(InkIds, strokes);
					}
				}
			}

			return Selection.CreateSelection();
		}
		// ---------------------------------------------------------------------

		private void Overlay_StylusDown(object sender, StylusDownData e)
		{
			// fStylusDown keeps the mouse timer running and a drag going. A new press also forgets
			// an earlier context menu.
			fStylusDown = true;
			fContextMenuPopped = false;
			OnOverlayStylusDown(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStylusDown(StylusDownData e)
		{
			// The first two packet values are the ink-space X and Y. They are converted to pixels
			// because HitTestSelection takes client pixels.
			Point data = new Point(e.GetData()[0], e.GetData()[1]);
			Point mouse = Overlay.InkSpaceToPixel(data);
			SelectionHitResult result = HitTestSelection(mouse.X, mouse.Y);
			switch (result)
			{
				case SelectionHitResult.Selection:
				{
					// A press inside the box only arms a move. OnMouseTimer starts the drag once
					// the pointer passes the drag threshold.
					fTrackingState = TrackingState.Moving;
					fTrackingPoint = data;

					break;
				}
				case SelectionHitResult.NW:
				case SelectionHitResult.North:
				case SelectionHitResult.NE:
				case SelectionHitResult.East:
				case SelectionHitResult.SE:
                case SelectionHitResult.South:
                case SelectionHitResult.SW:
				case SelectionHitResult.West:
				{
					// Sizing starts from the tight box and shows the tracking rectangle at once.
					fTrackingRectangle = fSelectionBoundingBoxNoBuffer;
					fTrackingState = TrackingState.Sizing;
					fTrackingPoint = data;
					fTrackingHit = result;
					StartDrawingTrackingRectangle();

					break;
				}
				default:
				{
					// A press outside clears the selection and repaints at once. The tracking
					// state is reset only when nothing was selected.
					if (!Selection.IsEmpty)
					{
						Selection = Selection.CreateSelection();
						Update();
					}
					else
					{
						fTrackingState = TrackingState.None;
					}
					break;
				}
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_StylusUp(object sender, StylusUpData data)
		{
			// While dragging, the drag code erases the rectangle itself.
			if (!fDragging)
			{
				StopDrawingTrackingRectangle();
			}

			OnOverlayStylusUp(data);

			// Cleared after the handler, so OnOverlayStylusUp still sees the stylus as down.
			fStylusDown = false;
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStylusUp(StylusUpData e)
		{
			switch (fTrackingState)
			{
				case TrackingState.Moving:
				{
					// A move is carried out by the drag and drop, so a plain release only drops
					// the rectangle.
					fTrackingRectangle = new Rectangle(0, 0, 0, 0);
					break;
				}
				case TrackingState.Sizing:
				{
					// Uses the same clamping into 0..19050 by 0..24000 as OnDragDrop.
					if (m_bLimitBounds)
					{
						if (fTrackingRectangle.X < 0)
							fTrackingRectangle.X = 0;
						else if (fTrackingRectangle.X + fTrackingRectangle.Width > 19050)
						{
							fTrackingRectangle.X = 19050 - fTrackingRectangle.Width;
							if (fTrackingRectangle.X < 0)
							{
								fTrackingRectangle.Width += fTrackingRectangle.X;
								fTrackingRectangle.X = 0;
							}
						}

						if (fTrackingRectangle.Y < 0)
							fTrackingRectangle.Y = 0;
						else if (fTrackingRectangle.Y + fTrackingRectangle.Height > 24000)
						{
							fTrackingRectangle.Y = 24000 - fTrackingRectangle.Height;
							if (fTrackingRectangle.Y < 0)
							{
								fTrackingRectangle.Height += fTrackingRectangle.Y;
								fTrackingRectangle.Y = 0;
							}
						}
					}

					Rectangle oldBoundingBox = fSelectionBoundingBoxNoBuffer;
					Rectangle newBoundingBox = fTrackingRectangle;
					// The resize is one MoveSelection, wrapped in the SelectionSizing and
					// SelectionSized events.
					OnSelectionSizing(new SelectionEventArgs(Selection));
					MoveSelection(oldBoundingBox, newBoundingBox);
					OnSelectionSized(new SelectionEventArgs(Selection));
					fTrackingRectangle = new Rectangle(0, 0, 0, 0);
					break;
				}
			}

			if (!fDragging)
			{
				fTrackingState = TrackingState.None;
				fTrackingHit = SelectionHitResult.None;
				fTrackingPoint = new Point(0, 0);
			}

			// Packets are stored back to back with PacketPropertyCount values each, so the last
			// one starts at Length minus that count. For 3 packets of 4 values, it starts at index
			// 8.
			int pCount = e.GetData().Length - e.PacketPropertyCount;
			Point data = new Point(e.GetData()[pCount], e.GetData()[pCount + 1]);

			// The release point is in ink space, as ShouldDeactivateOverlay expects. Over the
			// selection or a handle, collection stops and the pointer is recorded as the cause.
			// Elsewhere, collection resumes only if the pointer had stopped it.
			if (ShouldDeactivateOverlay(data))
			{
				if (Overlay.Activated)
				{
					fDeactivatedBySelection = false;
					Overlay.Activated = false;
				}
			}
			else if (!Overlay.Activated && !fDeactivatedBySelection)
			{
				Overlay.Activated = true;
			}

			// The selection rule is applied last, so a non-empty selection with a writing
			// instrument stops collection whatever the pointer rule decided.
			if (fSelection.IsEmpty)
			{
				if (!Overlay.Activated && fDeactivatedBySelection)
				{
					Overlay.Activated = true;
				}
			}
			else if (Overlay.StylusMode is WritingInstrumentMode && Overlay.Activated)
			{
				fDeactivatedBySelection = true;
				Overlay.Activated = false;
			}

			// When the context menu opened during this press, the arrow cursor it set is kept.
			if (!fContextMenuPopped)
			{
				Point mouse = PointToClient(Cursor.Position);
				UpdateCursor(mouse.X, mouse.Y);
			}
		}
		// ---------------------------------------------------------------------

		protected virtual bool ShouldDeactivateOverlay(Point point)
		{
			// Takes an ink-space point. It is true inside the buffered box or inside any handle.
			if (fSelectionBoundingBox.Contains(point))
			{
				return true;
			}
			foreach (HandleRectangle sizingRectangle in fSizingRectangles)
			{
				if (sizingRectangle.fRectangle.Contains(point))
				{
					return true;
				}
			}
			return false;
		}
		// ---------------------------------------------------------------------

		private void Overlay_StylusButtonDown(object sender, StylusButtonDownData e)
		{
			OnOverlayStylusButtonDown(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStylusButtonDown(StylusButtonDownData e)
		{
			String name = e.Stylus.Buttons.GetName(e.ButtonIndex);

			// A barrel-switch press undoes a selection-caused deactivation, then deactivates
			// again, marked as pointer-caused, if the pointer is over the selection. The last
			// branch turns collection back on when the pointer is elsewhere.
			if (name == "Barrel Switch")
			{
				Point data = PointToClient(Cursor.Position);
				bool shouldDeactivateOverlay = ShouldDeactivateOverlay(Overlay.PixelToInkSpace(data));

				if (!Overlay.Activated && fDeactivatedBySelection)
				{
					Overlay.Activated = true;
					if (shouldDeactivateOverlay)
					{
						fDeactivatedBySelection = false;
						Overlay.Activated = false;
					}
				}

				if (!shouldDeactivateOverlay && !Overlay.Activated && !fDeactivatedBySelection)
				{
					fDeactivatedBySelection = false;
					Overlay.Activated = true;
				}
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_StylusButtonUp(object sender, StylusButtonUpData e)
		{
			OnOverlayStylusButtonUp(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStylusButtonUp(StylusButtonUpData e)
		{
			String name = e.Stylus.Buttons.GetName(e.ButtonIndex);

			if (name == "Barrel Switch")
			{
				// Releasing the switch reapplies the selection rule, then the pointer rule, both
				// only while the stylus is up.
				if (!fSelection.IsEmpty && Overlay.StylusMode is WritingInstrumentMode && !Overlay.IsStylusDown)
				{
					if (Overlay.Activated)
					{
						fDeactivatedBySelection = true;
						Overlay.Activated = false;
					}
				}

				bool shouldDeactivateOverlay = ShouldDeactivateOverlay(Overlay.PixelToInkSpace(PointToClient(Cursor.Position)));
				if (shouldDeactivateOverlay && !Overlay.IsStylusDown)
				{
					if(Overlay.Activated)
					{
						fDeactivatedBySelection = false;
						Overlay.Activated = false;
					}
				}
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_InAirPackets(object sender, InAirPacketsData e)
		{
			OnOverlayInAirPackets(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayInAirPackets(InAirPacketsData e)
		{

		}
		// ---------------------------------------------------------------------

		private void Overlay_Packets(object sender, PacketsData e)
		{
			OnOverlayPackets(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayPackets(PacketsData e)
		{

		}
		// ---------------------------------------------------------------------

		private void Overlay_SystemGesture(object sender, SystemGestureData e)
		{
			OnOverlaySystemGesture(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlaySystemGesture(SystemGestureData e)
		{
			if (SystemGesture != null)
			{
				SystemGesture(this, e);
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_ApplicationGesture(object sender, ApplicationGestureEventArgs e)
		{
			OnOverlayApplicationGesture(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayApplicationGesture(ApplicationGestureEventArgs e)
		{
			// Subscribers run first and may set Handled to stop the built-in handling below.
			if (ApplicationGesture != null)
			{
				ApplicationGesture(this, e);
			}

			// Built-in handling needs strong confidence and a single gesture stroke that still
			// exists.
			if (!e.Handled &&
				e.Confidence == RecognitionConfidence.Strong &&
				e.Strokes.Count == 1 &&
				!e.Strokes[0].Deleted)
			{
				switch (e.Gesture)
				{
					case Microsoft.Ink.ApplicationGesture.Scratchout:
					{
						// In pen mode a scratch-out erases the ink under it. Strokes with at least
						// 30 percent inside the gesture's bounding box are selected. The selection
						// change is recorded and the strokes are deleted, and the batch makes both
						// one undo step, so undo also restores the earlier selection.
						if (this.StylusMode is PenMode)
						{
							//erase ink under gesture
							BeginEditBatch();

							Rectangle rect = e.Strokes.GetBoundingBox();

							Microsoft.Ink.Strokes ret = this.Ink.HitTest(
								rect,
								30f);

							ChangeSelection selCmd = new ChangeSelection(this);
							Selection oldSel = this.Selection;
							this.SelectStrokes(ret);  
							selCmd.Do(oldSel, this.Selection);
							this.PushEdit(selCmd);
							this.Delete();

							EndEditBatch();
							Invalidate();
							e.Handled = true;
						}
						break;
					}
				}
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_CustomStylusDataAdded(object sender, CustomStylusData e)
		{
			OnOverlayCustomStylusDataAdded(e);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayCustomStylusDataAdded(CustomStylusData e)
		{

		}

		// ---------------------------------------------------------------------

		private void Overlay_StrokeAdding(object sender, EventArgs e)
		{
			OnOverlayStrokeAdding();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStrokeAdding()
		{
			OnStrokesAdding(new EventArgs());
		}
		// ---------------------------------------------------------------------

		private void Overlay_StrokeAdded(object sender, StrokeEventArgs e)
		{
			OnOverlayStrokeAdded(e.Stroke);
		}
		// ---------------------------------------------------------------------

		public virtual void OnOverlayStrokeAdded(Microsoft.Ink.Stroke stroke)
		{
			// Each collected stroke is recorded as an insertion. Outside a batch it is its own
			// undo step.
			EditStrokes command = new EditStrokes(this);
			StrokeSelection selection = command.Inserted (stroke) as StrokeSelection;
			PushEdit(command);

			OnStrokesAdded(new StrokeSelectionEventArgs(selection));
		}
		// ---------------------------------------------------------------------

		private void Overlay_StrokeDeleting(object sender, StrokeEventArgs e)
		{
			// The first deletion during an erase opens a batch. Every later deletion and split
			// until Erased then joins it, giving one undo step per erase.
			if (fErasing && !fErased)
			{
				BeginEditBatch();
				fErased = true;
			}
			OnOverlayStrokeDeleting(e.Stroke);
			// The stroke's area is repainted so it disappears from the screen.
			Overlay.Invalidate(e.Stroke.GetBoundingBox());
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStrokeDeleting(Microsoft.Ink.Stroke stroke)
		{
			EditStrokes command = new EditStrokes(this);
			StrokeSelection selection = command.Deleting (stroke) as StrokeSelection;
			PushEdit(command);

			OnStrokesDeleting(new StrokeSelectionEventArgs(selection));
		}
		// ---------------------------------------------------------------------

		private void Overlay_StrokeDeleted(object sender, EventArgs e)
		{
			OnOverlayStrokeDeleted();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStrokeDeleted()
		{
			OnStrokesDeleted(new EventArgs());
		}
		// ---------------------------------------------------------------------

		private void Overlay_StrokeSplitting(object sender, StrokeEventArgs e)
		{
			if (fErasing && !fErased)
			{
				BeginEditBatch();
				fErased = true;
			}
			OnOverlayStrokeSplitting(e.Stroke);
			Overlay.Invalidate(e.Stroke.GetBoundingBox());
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStrokeSplitting(Microsoft.Ink.Stroke stroke)
		{
			EditStrokes command = new EditStrokes(this);
			// The original stroke is recorded as deleted and the deleting and adding events are
			// raised. OnOverlayStrokeSplit then records the pieces as insertions.
			StrokeSelection selection = command.Deleting (stroke) as StrokeSelection;
			PushEdit(command);

			StrokeSelectionEventArgs e2 = new StrokeSelectionEventArgs(selection);
			OnStrokesDeleting(e2);
			OnStrokesAdding(new EventArgs());
		}
		// ---------------------------------------------------------------------

		private void Overlay_StrokeSplit(object sender, StrokesEventArgs e)
		{
			OnOverlayStrokeSplit(e.Strokes);
			Overlay.Invalidate(e.Strokes.GetBoundingBox());
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayStrokeSplit(Microsoft.Ink.Strokes strokes)
		{
			OnStrokesDeleted(new EventArgs());
			if (strokes.Count>0)
			{
				// The nested batch only deepens an open erase batch, so the pieces join it.
				// Outside an erase, they become one entry of their own.
				BeginEditBatch();
				foreach (Microsoft.Ink.Stroke stroke in strokes)
				{
					EditStrokes command = new EditStrokes(this);
					StrokeSelection selection = command.Inserted (stroke) as StrokeSelection;
					PushEdit(command);

					OnStrokesAdded(new StrokeSelectionEventArgs(selection));
				}
				EndEditBatch();
			}
		}
		// ---------------------------------------------------------------------

		private void Overlay_Erasing(object sender, EventArgs e)
		{
			// Starts a new erase with no batch opened yet.
			fErasing = true;
			fErased = false;
			OnOverlayErasing();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayErasing()
		{

		}
		// ---------------------------------------------------------------------

		private void Overlay_EraserRectangles(object sender, EraserEventArgs e)
		{
			OnOverlayEraserRectangles(e.Rectangles);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayEraserRectangles(Rectangle[] rectangles)
		{

		}
		// ---------------------------------------------------------------------

		private void Overlay_Erased(object sender, EraserEventArgs e)
		{
			OnOverlayErased(e.Rectangles);
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayErased(Rectangle[] rectangles)
		{
			// The batch is closed only if a deletion or split opened one. The whole control is
			// repainted afterwards.
			if (fErased)
			{
				EndEditBatch();
				Invalidate();
			}

			fErasing = false;
			fErased = false;
		}
		// ---------------------------------------------------------------------

		private void Overlay_ModeChanging(object sender, EventArgs e)
		{
			OnOverlayModeChanging();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayModeChanging()
		{

		}
		// ---------------------------------------------------------------------

		private void Overlay_ModeChanged(object sender, EventArgs e)
		{
			OnOverlayModeChanged();
		}
		// ---------------------------------------------------------------------

		protected virtual void OnOverlayModeChanged()
		{

		}
		// ---------------------------------------------------------------------

		#endregion Protected Instance Methods

		#region Other

		protected void StartDrawingTrackingRectangle()
		{
			// Runs one tick at once, which draws the rectangle and starts the timer.
			TrackingRectangleTimer_Tick(this, new EventArgs());
		}
		// ---------------------------------------------------------------------

		protected void StopDrawingTrackingRectangle()
		{
			// Drawing the last rectangle a second time erases it, since focus rectangles are drawn
			// with XOR. The field is then reset, because DrawTrackingRectangle records each
			// rectangle it draws.
			fTrackingRectangleTimer.Stop();

			if (!fLastTrackingRectangle.IsEmpty)
			{
				DrawTrackingRectangle(CreateGraphics(), fLastTrackingRectangle);
			}
			fLastTrackingRectangle = Rectangle.Empty;
		}
		// ---------------------------------------------------------------------

		protected bool IsDrawingTrackingRectangle
		{
			get
			{
				return !fLastTrackingRectangle.IsEmpty;
			}
		}
		// ---------------------------------------------------------------------

		private void DrawTrackingRectangle(Graphics graphics, Rectangle rectangle)
		{
			IntPtr hdc = graphics.GetHdc ();

			// The ink-space rectangle is converted to client pixels for the Win32 call.
			Rectangle rect = Overlay.InkSpaceToPixel (rectangle);

            Win32.RECT r = new Win32.RECT();
			r.left = rect.Left;
			r.top = rect.Top;
			r.right = rect.Right;
			r.bottom = rect.Bottom;
            Win32.DrawFocusRect(hdc, ref r);

			graphics.ReleaseHdc(hdc);

			fLastTrackingRectangle = rectangle;
		}
		// ---------------------------------------------------------------------

		private void TrackingRectangleTimer_Tick(object sender, EventArgs e)
		{
			// Redraws only when the rectangle changed: the old one is drawn again to erase it,
			// then the new one is drawn. The timer restarts after the work, so the 25 ms are
			// counted from the end of each update.
			fTrackingRectangleTimer.Stop();
			if (!fLastTrackingRectangle.Equals(fTrackingRectangle))
			{
				using (Graphics graphics = CreateGraphics())
				{
					if (!fLastTrackingRectangle.IsEmpty)
					{
						DrawTrackingRectangle(graphics, fLastTrackingRectangle);
					}
					DrawTrackingRectangle(graphics, fTrackingRectangle);
				}
			}
			fTrackingRectangleTimer.Start();
		}
		// ---------------------------------------------------------------------

		private void LassoSelectionTimer_Tick(object sender, EventArgs e)
		{
			// Live updates need at least three points. The selection is replaced only when the
			// lasso result differs from the current one.
			fLassoSelectionTimer.Stop();
			if (fLassoPoints.Count > 2)
			{
				Selection selection = CreateSelectionFromLasso((Point[])fLassoPoints.ToArray(typeof(Point)), false);
				if (!this.Selection.Equals(selection))
				{
					this.Selection = selection;
					// The lasso line is turned off during the synchronous repaint of the points'
					// area, then turned back on before the overlay refresh.
					fOverlay.LassoRenderer.DrawLine = false;
					Rectangle dirty = Rectangle.Empty;
					foreach (Point point in fLassoPoints)
					{
						Rectangle bounds = Rectangle.FromLTRB(point.X, point.Y, point.X + 1, point.Y + 1);
						if (dirty.IsEmpty)
						{
							dirty = bounds;
						}
						else
						{
							dirty = Rectangle.Union(dirty, bounds);
						}
					}
					Overlay.Invalidate(dirty);
					Update();
					fOverlay.LassoRenderer.DrawLine = true;
					Overlay.Refresh();
				}
			}
			fLassoSelectionTimer.Start();
		}
		// ---------------------------------------------------------------------

		private void ContextMenu_Popup(object sender, EventArgs e)
		{
			// Each menu item is enabled from the matching Can* check. The flag tells
			// OnOverlayStylusUp to keep the arrow cursor.
			Cursor = Cursors.Arrow;

			fCutMenu.Enabled = CanCut();
			fCopyMenu.Enabled = CanCopy();
			fPasteMenu.Enabled = CanPaste();
			fDeleteMenu.Enabled = CanDelete();
			fUndoMenu.Enabled = CanUndo();
			fRedoMenu.Enabled = CanRedo();

			fContextMenuPopped = true;
		}
		// ---------------------------------------------------------------------

		protected override void WndProc(ref Message m)
		{
			// The flag is cleared first on every message, so it is true only while base.WndProc
			// handles a WM_IME_CHAR.
			ignorIMEChars = false;

			// The overlay's ink renderer is turned off before the window is destroyed.
			if (m.Msg == WM_DESTROY && fOverlay != null && fOverlay.InkRenderer != null)
			{
				fOverlay.InkRenderer.Enabled = false;
			}
			else if (m.Msg == 0x286) // WM_IME_CHAR
			{
				ignorIMEChars = true;
			}
			else if (m.Msg != 0x102) // WM_CHAR
			{
				ignorIMEChars = false;
			}

			base.WndProc(ref m);

			// Trap mouse activation to focus the doodle window

			if (m.Msg == MouseMessages.WM_MOUSEACTIVATE)
			{
				// After base handling, an unfocused control takes focus when the click activates
				// it. An already focused control forces MA_ACTIVATE, so the click is not
				// swallowed.
				if (!Focused)
				{
					if (m.Result == (IntPtr)MouseActivate.MA_ACTIVATE || m.Result == (IntPtr)MouseActivate.MA_ACTIVATEANDEAT)
					{
						Focus();
					}
				}
				else
				{
					m.Result = (IntPtr)MouseActivate.MA_ACTIVATE;
				}
			}
		}
		// ---------------------------------------------------------------------

		internal Hashtable StrokeMap
		{
			get
			{
				// Exposes the stroke map to edit operations in this assembly.
				return fStrokeMap;
			}
		}
		// ---------------------------------------------------------------------

		internal void InternalStrokesAdding()
		{
			OnStrokesAdding (new EventArgs());
		}
		// ---------------------------------------------------------------------

		internal void InternalStrokesAdded (Microsoft.Ink.Strokes strokes)
		{
			// These Internal* methods let edit operations wrap strokes in a StrokeSelection and
			// raise the public stroke events.
			StrokeSelection selection = StrokeSelection.CreateSelection (fInkIds, strokes);
			OnStrokesAdded (new StrokeSelectionEventArgs (selection));
		}
		// ---------------------------------------------------------------------

		internal void InternalStrokesDeleting (Microsoft.Ink.Strokes strokes)
		{
			StrokeSelection selection = StrokeSelection.CreateSelection (fInkIds, strokes);
			OnStrokesDeleting (new StrokeSelectionEventArgs (selection));
		}
		// ---------------------------------------------------------------------

		internal void InternalStrokesDeleted ()
		{
			OnStrokesDeleted (new EventArgs());
		}
		// ---------------------------------------------------------------------

		internal void InternalStrokesMoving (Microsoft.Ink.Strokes strokes)
		{
			StrokeSelection selection = StrokeSelection.CreateSelection (fInkIds, strokes);
			OnStrokesMoving (new StrokeSelectionEventArgs (selection));
		}
		// ---------------------------------------------------------------------

		internal void InternalStrokesMoved (Microsoft.Ink.Strokes strokes)
		{
			StrokeSelection selection = StrokeSelection.CreateSelection (fInkIds, strokes);
			OnStrokesMoved (new StrokeSelectionEventArgs (selection));
		}
		// ---------------------------------------------------------------------


		#region Commands

		public virtual bool GetCommandStatus(Command command)
		{
			// Each edit command maps to its Can* check. The select commands are always available,
			// and unknown commands report false.
			if (command is CutCommand)
			{
				return CanCut();
			}

			if (command is CopyCommand)
			{
				return CanCopy();
			}

			if (command is PasteCommand)
			{
				return CanPaste();
			}

			if (command is DeleteCommand)
			{
				return CanDelete();
			}

			if (command is UndoCommand)
			{
				return CanUndo();
			}

			if (command is RedoCommand)
			{
				return CanRedo();
			}

			if (command is SelectNoneCommand || command is SelectPageCommand || command is SelectAllCommand)
			{
				return true;
			}

			if (command is FormatCommand)
			{
				// Format state comes from the first selected stroke. Bold strokes are stored 1.5
				// times wider, so the width is divided back: a bold width of 45 reports 30. Any
				// stroke that differs clears the valid flag for that property.
				Microsoft.Ink.Strokes strokes = GetSelectionStrokes(Selection);
				Format format = ((FormatCommand)command).State;

				if (strokes != null && strokes.Count > 0)
				{
					FormatFlags style = Garviria.Ink.Format.GetStyle(strokes[0].DrawingAttributes);

					format.Bold = (style & FormatFlags.Bold) != FormatFlags.None;
					format.Italic = (style & FormatFlags.Italic) != FormatFlags.None;
					format.Color = strokes[0].DrawingAttributes.Color;
					format.Size = new Size((int)strokes[0].DrawingAttributes.Width, (int)strokes[0].DrawingAttributes.Height);
					format.PenTip = strokes[0].DrawingAttributes.PenTip;

					if ((style & FormatFlags.Bold) != FormatFlags.None)
					{
						format.Size = new Size((int)(format.Size.Width / 1.5f), format.Size.Height);
					}

					foreach (Microsoft.Ink.Stroke stroke in strokes)
					{
						FormatFlags strokeStyle = Garviria.Ink.Format.GetStyle(stroke.DrawingAttributes);

						if ((strokeStyle & FormatFlags.Bold) != (style & FormatFlags.Bold))
						{
							format.Bold = false;
							format.BoldValid = false;
						}
						if ((strokeStyle & FormatFlags.Italic) != (style & FormatFlags.Italic))
						{
							format.Italic = false;
							format.ItalicValid = false;
						}

						if (stroke.DrawingAttributes.Color != format.Color)
						{
							format.Color = Color.Empty;
							format.ColorValid = false;
						}

						Size strokeSize = new Size((int)stroke.DrawingAttributes.Width, (int)stroke.DrawingAttributes.Height);

						if ((strokeStyle & FormatFlags.Bold) != FormatFlags.None)
						{
							strokeSize.Width = (int)(strokeSize.Width / 1.5f);
						}

						if (strokeSize != format.Size)
						{
							format.SizeValid = false;
						}

						if (stroke.DrawingAttributes.PenTip != format.PenTip)
						{
							format.PenTipValid = false;
						}
					}
				}
				else
				{
					// Without selected strokes, the defaults for new ink are reported.
					format.Color = Overlay.DefaultDrawingAttributes.Color;
					format.Size =
						new Size(
							(int)Overlay.DefaultDrawingAttributes.Width,
							(int)Overlay.DefaultDrawingAttributes.Height);

					format.PenTip = Overlay.DefaultDrawingAttributes.PenTip;
				}

				((FormatCommand)command).EnabledProperties = FormatFlags.Bold | FormatFlags.Italic | FormatFlags.Size | FormatFlags.Color | FormatFlags.PenTip;

				return true;
			}

			return false;
		}
		// ---------------------------------------------------------------------

		public virtual void ExecuteCommand(Command command)
		{
			// SelectPage and SelectAll both select all strokes. Unknown commands are ignored.
			if (command is CutCommand)
			{
				Cut();
				return;
			}

			if (command is CopyCommand)
			{
				Copy();
				return;
			}

			if (command is PasteCommand)
			{
				Paste();
				return;
			}

			if (command is DeleteCommand)
			{
				Delete();
				return;
			}

			if (command is UndoCommand)
			{
				Undo();
				return;
			}

			if (command is RedoCommand)
			{
				Redo();
				return;
			}

			if (command is FormatCommand)
			{
				Format(((FormatCommand)command).State);
				return;
			}

			if (command is SelectNoneCommand)
			{
				SelectNone();
				return;
			}

			if (command is SelectPageCommand || command is SelectAllCommand)
			{
				SelectAll();
				return;
			}

		}
		// ---------------------------------------------------------------------

		#endregion Commands

		private void CutMenu_Click(object sender, EventArgs e)
		{
			// The menu handlers run the same public methods as the keyboard shortcuts.
			Cut();
		}
		// ---------------------------------------------------------------------

		private void CopyMenu_Click(object sender, EventArgs e)
		{
			Copy();
		}


		private void PasteMenu_Click(object sender, EventArgs e)
		{
			Paste();
		}
		// ---------------------------------------------------------------------

		private void DeleteMenu_Click(object sender, EventArgs e)
		{
			Delete();
		}
		// ---------------------------------------------------------------------

		private void UndoMenu_Click(object sender, EventArgs e)
		{
			Undo();
		}
		// ---------------------------------------------------------------------

		private void RedoMenu_Click(object sender, EventArgs e)
		{
			Redo();
		}

		#endregion Other

		/// <summary>
		/// fMousePoint is the latest client point from OnMouseMove, and fLastMousePoint the last
		/// one processed. fStylusDown is set by the overlay's stylus down and cleared on stylus up.
		/// </summary>
		private Timer fMouseTimer;
		private Point fMousePoint;
		private Point fLastMousePoint;
		private bool fStylusDown;

		protected virtual void OnMouseTimer(int x, int y)
		{
			// Does nothing unless the point changed since the last tick.
			if (fLastMousePoint.X != x || fLastMousePoint.Y != y)
			{
				fLastMousePoint = new Point(x, y);
				Point inkPoint = Overlay.PixelToInkSpace(new Point(x, y));

				// While hovering, ink collection stops over the selection or a handle, with the
				// pointer recorded as the cause, and resumes elsewhere if the pointer had stopped
				// it.
				if (!Overlay.IsStylusDown)
				{
					if (ShouldDeactivateOverlay(inkPoint))
					{
						if (Overlay.Activated)
						{
							fDeactivatedBySelection = false;
							Overlay.Activated = false;
						}
					}
					else if (!Overlay.Activated && !fDeactivatedBySelection)
					{
						Overlay.Activated = true;
					}
				}
				else
				{
					//
					// If the stylus is down while the mouse moves, then
					// we may be starting a drag.  Determine if the drag
					// is larger than the configured drag threshold, and
					// if it is, then start the drag in the appropriate
					// direction.
					//

					Graphics graphics = CreateGraphics();
					// Both maps turn pixel distances into ink space at the current zoom, through
					// P2H.
					PixelMapX xMap = new PixelMapX (graphics, Scale());
					PixelMapY yMap = new PixelMapY (graphics, Scale());

					switch (fTrackingState)
					{
						case TrackingState.Moving:
						{
							// The drag starts only once the pointer has moved more than the system
							// drag size from the press point, measured in ink space.
							if (System.Math.Abs (inkPoint.X - fTrackingPoint.X) >
								xMap.P2H (SystemInformation.DragSize.Width) ||
							    System.Math.Abs (inkPoint.Y - fTrackingPoint.Y) >
							    yMap.P2H (SystemInformation.DragSize.Height))
							{
								//
								// Make sure that the selection can be moved.
								//

								CancelEventArgs cancelArgs = new CancelEventArgs();
								OnSelectionDragging(cancelArgs);

								if (!cancelArgs.Cancel)
								{
									IDataObject data = GetDataObject();

									if (data != null)
									{
										fTrackingRectangle = fSelectionBoundingBoxNoBuffer;
										fTrackingRectangle.X += (inkPoint.X - fTrackingPoint.X);
										fTrackingRectangle.Y += (inkPoint.Y - fTrackingPoint.Y);
										// DoDragDrop returns only when the drag ends. The tracking
										// state is Dragging for its whole run, and everything is
										// reset once it returns.
										fTrackingState = TrackingState.Dragging;

										DoDragDrop(data, DragDropEffects.Move | DragDropEffects.Copy);

										fTrackingState = TrackingState.None;
										OnSelectionDragged(new EventArgs());
										StopDrawingTrackingRectangle();
										fTrackingHit = SelectionHitResult.None;
										fTrackingRectangle = new Rectangle (0, 0, 0, 0);
										fTrackingPoint = new Point (0, 0);
									}
								}
							}
							break;
						}
						case TrackingState.Sizing:
						{
							switch (fTrackingHit)
							{
								case SelectionHitResult.NW:
								case SelectionHitResult.SW:
								case SelectionHitResult.West:
								{
									// Handles sit SELECTION_BUFFER outside the tight box, so the
									// pointer is moved back by that amount toward the box.
									// Dragging the West handle to x then puts the tight left edge
									// at x + 128.
									inkPoint.X += SELECTION_BUFFER;
									break;
								}
								case SelectionHitResult.NE:
								case SelectionHitResult.SE:
								case SelectionHitResult.East:
								{
									inkPoint.X -= SELECTION_BUFFER;
									break;
								}
							}

							switch (fTrackingHit)
							{
								case SelectionHitResult.NW:
								case SelectionHitResult.NE:
								case SelectionHitResult.North:
								{

									inkPoint.Y += SELECTION_BUFFER;
									break;
								}
								case SelectionHitResult.SW:
								case SelectionHitResult.SE:
								case SelectionHitResult.South:
								{
									inkPoint.Y -= SELECTION_BUFFER;
									break;
								}
							}

							// Only pointer moves that change the pixel position are processed.
							// fTrackingPoint then holds this position for the next comparison.
							if(Overlay.InkSpaceToPixel(fTrackingPoint) != Overlay.InkSpaceToPixel(inkPoint))
							{
								fTrackingPoint = inkPoint;
								Rectangle start = new Rectangle(0, 0, 0, 0);
								// Corner handles keep the aspect ratio. The offsets place the
								// pointer on one side of a line of slope H/W through the corner,
								// which decides whether X or Y drives the size.
								double ratio1 = (double)fTrackingRectangle.Width / fTrackingRectangle.Height;
								double ratio2 = (double)fTrackingRectangle.Height / fTrackingRectangle.Width;
								double slope = ratio2;
								int offset1 = (fTrackingRectangle.Bottom) - (int)(fTrackingRectangle.Right * slope);
								int offset2 = inkPoint.Y - (int)(inkPoint.X * slope);
								int offset3 = (fTrackingRectangle.Top) - (int)(fTrackingRectangle.Right * -slope);
								int offset4 = inkPoint.Y - (int)(inkPoint.X * -slope);
								switch (fTrackingHit)
								{
									case SelectionHitResult.SE:
									{
										// For the tracking rectangle (0,0,2000,1000): offset1 is
										// 0. A pointer at (3000,1200) gives offset2 = -300, so X
										// drives and the result is 3000 by 1500. A pointer at
										// (2200,2000) gives 900, so Y drives and the result is
										// 4000 by 2000.
										if(offset2 < offset1)
											start = new Rectangle(fTrackingRectangle.Left, fTrackingRectangle.Top, inkPoint.X - fTrackingRectangle.Left, (int)(fTrackingRectangle.Height + (inkPoint.X - fTrackingRectangle.Right) * ratio2));
										else
											start = new Rectangle(fTrackingRectangle.Left, fTrackingRectangle.Top, (int)(fTrackingRectangle.Width + (inkPoint.Y - fTrackingRectangle.Bottom) * ratio1), inkPoint.Y - fTrackingRectangle.Top);
										break;
									}
									case SelectionHitResult.NE:
									{
										if(offset4 > offset3)
										{
											int newOffset = (int)((inkPoint.X - fTrackingRectangle.Right) * ratio2);
											start = new Rectangle(fTrackingRectangle.Left, fTrackingRectangle.Top - newOffset, inkPoint.X - fTrackingRectangle.Left, fTrackingRectangle.Height + newOffset);
										}
										else
											start = new Rectangle(fTrackingRectangle.Left, inkPoint.Y, (int)(fTrackingRectangle.Width - (inkPoint.Y - fTrackingRectangle.Top) * ratio1), fTrackingRectangle.Height + (fTrackingRectangle.Top - inkPoint.Y));
										break;
									}
									case SelectionHitResult.NW:
									{
										if(offset2 > offset1)
											start = new Rectangle(inkPoint.X, fTrackingRectangle.Top + (int)((inkPoint.X - fTrackingRectangle.Left) * ratio2), fTrackingRectangle.Width + (fTrackingRectangle.Left - inkPoint.X), fTrackingRectangle.Height - (int)((inkPoint.X - fTrackingRectangle.Left) * ratio2));
										else
											start = new Rectangle(fTrackingRectangle.Left + (int)((inkPoint.Y - fTrackingRectangle.Top) * ratio1), inkPoint.Y, fTrackingRectangle.Right - (fTrackingRectangle.Left + (int)((inkPoint.Y - fTrackingRectangle.Top) * ratio1)), fTrackingRectangle.Height + (fTrackingRectangle.Top - inkPoint.Y));
										break;
									}
									case SelectionHitResult.SW:
									{
										if(offset4 < offset3)
											start = new Rectangle(inkPoint.X, fTrackingRectangle.Top, fTrackingRectangle.Right - inkPoint.X, (int)(fTrackingRectangle.Height - (inkPoint.X - fTrackingRectangle.Left) * ratio2));
										else
											start = new Rectangle(fTrackingRectangle.Left - (int)((inkPoint.Y - fTrackingRectangle.Bottom) * ratio1), fTrackingRectangle.Top, fTrackingRectangle.Width + (int)((inkPoint.Y - fTrackingRectangle.Bottom) * ratio1), fTrackingRectangle.Height + (inkPoint.Y - fTrackingRectangle.Bottom));
										break;
									}
									case SelectionHitResult.East:
									{
										// Edge handles change only one dimension, and the opposite
										// edge stays where it is.
										start = new Rectangle(fTrackingRectangle.X, fTrackingRectangle.Y, fTrackingRectangle.Width + (inkPoint.X - fTrackingRectangle.Right), fTrackingRectangle.Height);
										break;
									}
									case SelectionHitResult.West:
									{
										start = new Rectangle(inkPoint.X, fTrackingRectangle.Y, fTrackingRectangle.Width + (fTrackingRectangle.Left - inkPoint.X), fTrackingRectangle.Height);
										break;
									}
									case SelectionHitResult.North:
									{
										start = new Rectangle(fTrackingRectangle.X, inkPoint.Y, fTrackingRectangle.Width, fTrackingRectangle.Height + (fTrackingRectangle.Y - inkPoint.Y));
										break;
									}
									case SelectionHitResult.South:
									{
										start = new Rectangle(fTrackingRectangle.X, fTrackingRectangle.Y, fTrackingRectangle.Width, fTrackingRectangle.Height + (inkPoint.Y - fTrackingRectangle.Bottom));
										break;
									}
								}

								// A rectangle is taken only if it is wider and taller than twice
								// the system border size in ink space. Otherwise the previous one
								// stays.
								if (start.Width > xMap.P2H (SystemInformation.BorderSize.Width * 2))
								{
									if (start.Height > yMap.P2H (SystemInformation.BorderSize.Height * 2))
									{
										fTrackingRectangle = start;
									}
								}
							}

							break;
						}
					}
					graphics.Dispose();
				}

				// The cursor is refreshed for the new tracking state or hit result.
				UpdateCursor(x, y);
			}
		}

		/// <summary>
		/// Set in WndProc and visible to subclasses while a WM_IME_CHAR is being handled.
		/// </summary>
		protected bool ignorIMEChars = false;

		private void MouseTimer_Tick(object sender, System.EventArgs e)
		{
			// The timer is one-shot. It restarts itself only while the stylus is down, so drags
			// and resizes keep updating without new mouse moves; otherwise the next OnMouseMove
			// starts it.
			if (fMouseTimer.Enabled)
			{
				fMouseTimer.Stop();

				if (!IsDisposed)
				{
					OnMouseTimer(fMousePoint.X, fMousePoint.Y);
					if (fStylusDown)
					{
						fMouseTimer.Start();
					}
				}
			}
		}

		/// <summary>
		/// Points of the lasso in progress. They are appended by OnOverlayLassoPoints and read by
		/// LassoSelectionTimer_Tick.
		/// </summary>
		private ArrayList fLassoPoints = new ArrayList();

		/// <summary>
		/// Moving is set on a press inside the selection, and becomes Dragging once the drag
		/// threshold is passed. Sizing lasts from a handle press until stylus up.
		/// </summary>
		private enum TrackingState
		{
			None,
			Sizing,
			Moving,
			Dragging
		}
		/// <summary>
		/// Owns the tracking and lasso timers, so Dispose can release them together.
		/// </summary>
		private IContainer components;
	}
}
