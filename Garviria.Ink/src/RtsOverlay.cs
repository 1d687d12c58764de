/*
 * Turns stylus input from a RealTimeStylus into ink, lasso selections and erasures, and raises
 * events for each step. The constructors, or the Handle and AttachedControl setters, build the
 * stylus and its synchronous renderer and gesture plugins, then call Initialize, which registers
 * this object as the asynchronous plugin. Each stroke flows through StylusDown, Packets and
 * StylusUp. These handlers rewrite packet X and Y from device space into ink space with the
 * inverse view and object transforms, and buffer the packets in fRawPackets and fCurrentPackets.
 * What happens when the pen lifts depends on CurrentMode: a writing mode adds a Stroke to fInk,
 * lasso mode reports the lasso path, and eraser mode deletes or splits strokes. Mode, button and
 * inversion flags are shared across handlers, as are the tracking points and a cached cursor.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;
using System.Drawing;
using System.Diagnostics;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using Microsoft.Win32;
using Microsoft.Ink;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;
using Garviria.Common;

//////////////////////////////////////////////////////////
//
// DESCRIPTION:
// Note: It is recommended that you NEVER call 
// RtsOverlay.RealTimeStylus.Dispose() directly.
// Instead, defer the dispose to RtsOverlay.Dispose so
// that this wrapper will not be left in an invalid state
// by design.

namespace Garviria.Ink
{
	/// <summary>
	/// Mode is tracked in two fields. fEditingMode is the mode the application chose through
	/// StylusMode. fCurrentMode is what the pen does right now, which can be a temporary EraserMode
	/// (inverted pen) or LassoMode (barrel button) until the handlers switch back to fEditingMode.
	/// </summary>
	public sealed class RtsOverlay : IStylusAsyncPlugin, IDisposable
	{
		/// <summary>
		/// A new lasso point is emitted only when a packet lies more than this many ink-space units
		/// from the last emitted point along X or along Y.
		/// </summary>
		private const int LASSO_MIN_DELTA = 200;

		/// <summary>
		/// Initialize replaces this with the DynamicRenderer's own DrawingAttributes object, so the
		/// renderer and this field share one instance from then on.
		/// </summary>
		private Microsoft.Ink.DrawingAttributes fDefaultDrawingAttributes = new Microsoft.Ink.DrawingAttributes(System.Drawing.Color.Black);
		private Microsoft.Ink.Ink fInk = new Microsoft.Ink.Ink();

		/// <summary>
		/// Initialize and the CollectionMode setter force this to InkOnly when no recognizer is
		/// installed.
		/// </summary>
		private CollectionMode fCollectionMode = CollectionMode.InkAndGesture;

		private RealTimeStylus fRealTimeStylus;
		private IStylusSyncPlugin fInkRenderer;
		private IStylusSyncPlugin fLassoRenderer;
		private GestureRecognizer fGestureRecognizer;
		private RendererPreventer fRendererPreventer;
		
		/// <summary>
		/// fEditingMode and fCurrentMode start as separate PenMode instances of the same type. The
		/// StylusMode setter compares their types to decide whether a temporary mode is in effect.
		/// </summary>
		private StylusMode fEditingMode = new PenMode();
		private StylusMode fCurrentMode = new PenMode();
		/// <summary>
		/// Holds a StylusMode assigned while a stroke is active. StylusUp applies it once
		/// fActiveStroke is false.
		/// </summary>
		private StylusMode fAfterStrokeMode = null;
		/// <summary>
		/// True from StylusDown until near the end of StylusUp. While true, StylusMode assignments
		/// are deferred and barrel-button presses are ignored.
		/// </summary>
		private bool fActiveStroke = false;

		private bool fActivated = true;

		private	InkOverlayEraserMode fEraserMode;
		
		/// <summary>
		/// Enable counter behind the Enabled property. The stylus is on while it is above zero.
		/// </summary>
		private int fEnableStylus = 0;

		/// <summary>
		/// Ink-space position of the last packet seen by any packet handler.
		/// </summary>
		private Point fLastPoint = new Point(0, 0);
		private int fEraserWidth = 212;		// HIMETRIC
		
		private bool fInvertedMode = false;
		private bool fRightMode = false;

		/// <summary>
		/// Each matrix is also used as the lock object for reads and writes of that same transform.
		/// </summary>
		private Matrix fObjectTransform = new Matrix();
		private Matrix fViewTransform = new Matrix();

		private bool fCanRecognize = true;
		/// <summary>
		/// Starts as a one-element array holding the enum's default value. This is what Initialize
		/// passes to EnableGestures.
		/// </summary>
		private ApplicationGesture[] fApplicationGestures = new ApplicationGesture[1];

		private bool fStylusDown = false;
		/// <summary>
		/// Ink-space packets of the current stroke, stored as a flat int list with
		/// PacketPropertyCount values per packet. Lasso and erase results for the whole stroke are
		/// rebuilt from it at stylus up.
		/// </summary>
		private ArrayList fCurrentPackets = new ArrayList();
		/// <summary>
		/// The same packets in device coordinates, copied before the in-place transform. StylusUp
		/// builds the Stroke from these so the stroke's own Transform calls do the mapping.
		/// </summary>
		private ArrayList fRawPackets = new ArrayList();

		private System.Windows.Forms.Control fAttachedControl;
		private IntPtr fHandle;

		private System.Windows.Forms.Cursor fCursor = System.Windows.Forms.Cursor.Current;
		/// <summary>
		/// Describes the cursor that UpdateCursor last built, so the bitmap is only rebuilt when
		/// the mode or its size, colour or eraser settings change.
		/// </summary>
		private LastCursor fLastCursor = null;

		/// <summary>
		/// Last point of the eraser walk in ProcessEraserRectangles. A value of (0,0) means no walk
		/// has started, and it is reset to (0,0) at stylus down and up.
		/// </summary>
		private Point fTrackingPoint = new System.Drawing.Point(0, 0);
		/// <summary>
		/// Position of the previous eraser packet. Packets uses it to skip packets that moved 30
		/// units or less.
		/// </summary>
		private Point fEraserPoint = new System.Drawing.Point(0, 0);
		private Icon fStrokeEraseIcon;

		/// <summary>
		/// Index 1 holds the most recent added stroke and index 0 the one before it. Gesture
		/// handling offers these to ApplicationGesture handlers.
		/// </summary>
		private Stroke[] fGestureStrokes = new Stroke[2];

		/// <summary>
		/// Last lasso point emitted. The 200-unit spacing test is measured from here across packet
		/// batches.
		/// </summary>
		private Point fLassoPoint = new System.Drawing.Point(0, 0);

		/// <summary>
		/// Must run after fRealTimeStylus, fInkRenderer (a DynamicRenderer) and fLassoRenderer are
		/// set, because it reads and registers all three.
		/// </summary>
		private void Initialize()
		{
			// From here on, DefaultDrawingAttributes and the live renderer refer to the same
			// attributes object.
			fDefaultDrawingAttributes = (fInkRenderer as DynamicRenderer).DrawingAttributes;
			
			// Recognizer availability decides whether gestures are possible at all. With none
			// installed, fGestureRecognizer stays null and SetApplicationGestures does nothing.
			fCanRecognize = new Microsoft.Ink.Recognizers().Count > 0;

			if (!fCanRecognize)
			    fCollectionMode = CollectionMode.InkOnly;
			else
			{
    		fGestureRecognizer = new GestureRecognizer();
    		fGestureRecognizer.EnableGestures(fApplicationGestures);
    		fGestureRecognizer.Enabled = true;
			}

			// RendererPreventer is added to the synchronous collection ahead of the
			// DynamicRenderer. RealTimeStylus runs synchronous plugins in collection order, so it
			// sees each packet before the renderer does.
			fRendererPreventer = new RendererPreventer(this, fInkRenderer as DynamicRenderer);

			fRealTimeStylus.SyncPluginCollection.Add(fRendererPreventer);

			fRealTimeStylus.SyncPluginCollection.Add(fInkRenderer);
			fRealTimeStylus.SyncPluginCollection.Add(fLassoRenderer);

			// The gesture recognizer comes after the renderers. Its results reach this object as
			// CustomStylusData holding GestureRecognitionData.
			if (fCanRecognize)
			    fRealTimeStylus.SyncPluginCollection.Add(fGestureRecognizer);

			// Registering as the asynchronous plugin is what routes StylusDown, Packets, StylusUp
			// and the other notifications into the interface methods below.
			fRealTimeStylus.AsyncPluginCollection.Add(this);

			// X and Y are requested first, which is why every handler reads a packet's X at offset
			// 0 and Y at offset 1 and steps by PacketPropertyCount.
			fRealTimeStylus.SetDesiredPacketDescription(new Guid[]
			{
				PacketProperty.X,
				PacketProperty.Y,
				PacketProperty.NormalPressure,
				PacketProperty.PacketStatus,
			});

			// Goes through the counting setter. Because the Handle and AttachedControl setters
			// zero fEnableStylus first, the count is exactly 1 after each Initialize.
			Enabled = true;

			UpdateCursor();
		}

		/// <summary>
		/// Disposes the cursor icon, renderer, gesture recognizer and stylus, then suppresses the
		/// finalizer.
		/// </summary>
		public void Dispose()
		{
		  Dispose(true);

		  System.GC.SuppressFinalize(this);
		}

        	/// <summary>
        	/// The disposing flag is not consulted, and every field is set to null after release.
        	/// This lets the Handle and AttachedControl setters call it and then rebuild.
        	/// </summary>
        	private void Dispose( bool disposing ) 
        	{ 
        		// fLastCursor is released here only when it still owns an icon handle.
        		if (fLastCursor != null
        		    && fLastCursor.Icon != IntPtr.Zero)
				{
					fLastCursor.Dispose ();
					fLastCursor = null;
				}

				if (fInkRenderer != null)
        		{
					if (fInkRenderer is DynamicRenderer)
						(fInkRenderer as DynamicRenderer).Dispose();
					fInkRenderer = null;
				}

				if (fGestureRecognizer != null)
				{
					fGestureRecognizer.Dispose();
					fGestureRecognizer = null;
				}

				fLassoRenderer = null;

				// An ArgumentException thrown by RealTimeStylus.Dispose is swallowed, so the
				// reference is still cleared and the rest of the rebuild can go on.
				if (fRealTimeStylus != null)
				{
					try
					{
					    fRealTimeStylus.Dispose();
					}
					catch(System.ArgumentException)
					{
					}
					fRealTimeStylus = null;
				}
		}

		/// <summary>
		/// The finalizer runs the same release path with disposing false.
		/// </summary>
		~RtsOverlay()
		{
		    Dispose(false);
		}

		/// <summary>
		/// Leaves the stylus and renderers unset. Assigning Handle or AttachedControl afterwards
		/// builds them, because Dispose(true) skips null fields.
		/// </summary>
		public RtsOverlay()
		{

		}

		/// <summary>
		/// Each of the six constructors builds the RealTimeStylus in its own way, then creates a
		/// DynamicRenderer (enabled) and a LassoRenderer (disabled until lasso mode) for the same
		/// window, and finishes with Initialize.
		/// </summary>
		public RtsOverlay(IntPtr handle) {
            this.fAttachedControl = null;
            this.fRealTimeStylus = new RealTimeStylus(handle);
            DynamicRenderer dynamicRenderer1 = new DynamicRenderer(handle);
            dynamicRenderer1.Enabled = true;
            this.fInkRenderer = dynamicRenderer1;
            LassoRenderer lassoRenderer1 = new LassoRenderer(handle);
            lassoRenderer1.Enabled = false;
            this.fLassoRenderer = lassoRenderer1;
            this.fHandle = handle;
            this.Initialize();
        }

        /// <summary>
        /// Passes useMouseForInput to RealTimeStylus. The rest matches the handle-only constructor.
        /// </summary>
        public RtsOverlay(IntPtr handle, bool useMouseForInput) {
            this.fAttachedControl = null;
            this.fRealTimeStylus = new RealTimeStylus(handle, useMouseForInput);
            DynamicRenderer dynamicRenderer1 = new DynamicRenderer(handle);
            dynamicRenderer1.Enabled = true;
            this.fInkRenderer = dynamicRenderer1;
            LassoRenderer lassoRenderer1 = new LassoRenderer(handle);
            lassoRenderer1.Enabled = false;
            this.fLassoRenderer = lassoRenderer1;
            this.fHandle = handle;
            this.Initialize();
        }

        /// <summary>
        /// Restricts the RealTimeStylus to the given tablet. The rest matches the handle-only
        /// constructor.
        /// </summary>
        public RtsOverlay(IntPtr handle, Tablet tablet) {
            this.fAttachedControl = null;
            this.fRealTimeStylus = new RealTimeStylus(handle, tablet);
            DynamicRenderer dynamicRenderer1 = new DynamicRenderer(handle);
            dynamicRenderer1.Enabled = true;
            this.fInkRenderer = dynamicRenderer1;
            LassoRenderer lassoRenderer1 = new LassoRenderer(handle);
            lassoRenderer1.Enabled = false;
            this.fLassoRenderer = lassoRenderer1;
            this.fHandle = handle;
            this.Initialize();
        }

        /// <summary>
        /// The control-based constructors record attachedControl and take fHandle from its Handle.
        /// fHandle is what coordinate conversion and Invalidate use.
        /// </summary>
        public RtsOverlay(Control attachedControl) {
            this.fAttachedControl = attachedControl;
            this.fRealTimeStylus = new RealTimeStylus(attachedControl);
            DynamicRenderer dynamicRenderer1 = new DynamicRenderer(attachedControl);
            dynamicRenderer1.Enabled = true;
            this.fInkRenderer = dynamicRenderer1;
            LassoRenderer lassoRenderer1 = new LassoRenderer(attachedControl);
            lassoRenderer1.Enabled = false;
            this.fLassoRenderer = lassoRenderer1;
            this.fHandle = attachedControl.Handle;
            this.Initialize();
        }

        public RtsOverlay(Control attachedControl, bool useMouseForInput) {
            this.fAttachedControl = attachedControl;
            this.fRealTimeStylus = new RealTimeStylus(attachedControl, useMouseForInput);
            DynamicRenderer dynamicRenderer1 = new DynamicRenderer(attachedControl);
            dynamicRenderer1.Enabled = true;
            this.fInkRenderer = dynamicRenderer1;
            LassoRenderer lassoRenderer1 = new LassoRenderer(attachedControl);
            lassoRenderer1.Enabled = false;
            this.fLassoRenderer = lassoRenderer1;
            this.fHandle = attachedControl.Handle;
            this.Initialize();
        }

        public RtsOverlay(Control attachedControl, Tablet tablet) {
            this.fAttachedControl = attachedControl;
            this.fRealTimeStylus = new RealTimeStylus(attachedControl, tablet);
            DynamicRenderer dynamicRenderer1 = new DynamicRenderer(attachedControl);
            dynamicRenderer1.Enabled = true;
            this.fInkRenderer = dynamicRenderer1;
            LassoRenderer lassoRenderer1 = new LassoRenderer(attachedControl);
            lassoRenderer1.Enabled = false;
            this.fLassoRenderer = lassoRenderer1;
            this.fHandle = attachedControl.Handle;
            this.Initialize();
        }


		public bool RecognizersAvailable
		{
			get
			{
				return fCanRecognize;
			}
		}

		public IntPtr Handle
		{
			get
			{
				return fHandle;
			}
			// Builds a fresh stylus and renderers for the new window and runs Initialize again.
			// The previous ones are disposed first.
			set
			{
                Dispose(true);
                // Resetting the counter before Initialize means the new stylus starts enabled with
                // a count of 1, whatever the old count was.
                fEnableStylus = 0;
                this.fAttachedControl = null;
                this.fRealTimeStylus = new RealTimeStylus(value);
                DynamicRenderer dynamicRenderer1 = new DynamicRenderer(value);
                dynamicRenderer1.Enabled = true;
                this.fInkRenderer = dynamicRenderer1;
                LassoRenderer lassoRenderer1 = new LassoRenderer(value);
                lassoRenderer1.Enabled = false;
                this.fLassoRenderer = lassoRenderer1;
                this.fHandle = value;
                this.Initialize();
			}
		}
		public System.Windows.Forms.Control AttachedControl
		{
			get
			{
				return fAttachedControl;
			}
			set
			{
                // Same rebuild as the Handle setter, but it keeps the control and reads fHandle
                // from value.Handle.
                Dispose(true);
                fEnableStylus = 0;
                this.fAttachedControl = value;
                this.fRealTimeStylus = new RealTimeStylus(value);
                DynamicRenderer dynamicRenderer1 = new DynamicRenderer(value);
                dynamicRenderer1.Enabled = true;
                this.fInkRenderer = dynamicRenderer1;
                LassoRenderer lassoRenderer1 = new LassoRenderer(value);
                lassoRenderer1.Enabled = false;
                this.fLassoRenderer = lassoRenderer1;
                this.fHandle = value.Handle;
                this.Initialize();
			}
		}

		public Rectangle WindowInputRectangle
		{
			get
			{
				return fRealTimeStylus.WindowInputRectangle;
			}
			// Sets both the stylus input area and the renderer's clip rectangle, so ink is drawn
			// only where input is accepted.
			set
			{
				fRealTimeStylus.WindowInputRectangle = value;
				if (fInkRenderer is DynamicRenderer)
					(fInkRenderer as DynamicRenderer).ClipRectangle = value;
			}
		}

		public DynamicRenderer InkRenderer
		{
			get
			{
				return fInkRenderer as DynamicRenderer;
			}
		}

		public LassoRenderer LassoRenderer
		{
			get
			{
				return fLassoRenderer as LassoRenderer;
			}
		}

		public RealTimeStylus RealTimeStylus
		{
			get
			{
				return fRealTimeStylus;
			}
		}

		public Microsoft.Ink.Ink Ink
		{
			get
			{
				return fInk;
			}
			// Clears the gesture history so a gesture on the new Ink is never offered strokes from
			// the previous Ink object.
			set
			{
				fGestureStrokes = new Stroke[2];
				fInk = value;
			}
		}

		public Matrix ObjectTransform
		{
			get
			{
				// Returns a clone taken under the lock, so callers can change the returned matrix
				// without affecting the overlay.
				Matrix transform;
				lock (fObjectTransform)
				{
					transform = fObjectTransform.Clone();
				}

				return transform;
			}
			// Stores the given matrix object itself. ObjectTransformChanged is raised, outside the
			// lock, only when at least one of the six elements differs from the current matrix.
			set
			{
				bool oldValue = false;
				lock (fObjectTransform)
				{
					// Equality is exact float comparison, element by element, through MatrixEqual.
					if (!MatrixEqual(value, fObjectTransform))
					{
						fObjectTransform = value;
						oldValue = true;
					}
				}
				if (oldValue)
				{
					OnObjectTransformChanged(new EventArgs());
				}
			}
		}

		public Matrix ViewTransform
		{
			get
			{
				// Same clone-under-lock pattern as ObjectTransform.
				Matrix transform;
				lock (fViewTransform)
				{
					transform = fViewTransform.Clone();
				}

				return transform;
			}
			// Raises ViewTransformChanged only when an element actually changes, as
			// ObjectTransform does.
			set
			{
				bool changed = false;
				lock (fViewTransform)
				{
					if (!MatrixEqual(value, fViewTransform))
					{
						fViewTransform = value;
						changed = true;
					}
				}
				if (changed)
				{
					OnViewTransformChanged(new EventArgs());
				}
			}
		}

		public CollectionMode CollectionMode
		{
			get
			{
				return fCollectionMode;
			}
			set
			{
			    // Without recognizers the requested value is ignored and InkOnly is kept.
			    if (!fCanRecognize)
    				fCollectionMode = CollectionMode.InkOnly;
				else
				{
    				fCollectionMode = value;
    				// Re-assigns the current editing mode so the StylusMode setter runs again: it
    				// fires the mode events, re-applies lasso and drawing settings and refreshes
    				// the cursor.
    				StylusMode = StylusMode;
				}
			}
		}

		public Microsoft.Ink.DrawingAttributes DefaultDrawingAttributes
		{
			get
			{
				return fDefaultDrawingAttributes;
			}
			// Also pushes the attributes to the live renderer. The cursor is not rebuilt here, but
			// the next UpdateCursor call sees the changed width, height or colour in its cache
			// check and redraws it.
			set
			{
				fDefaultDrawingAttributes = value;
				if (fInkRenderer is DynamicRenderer)
					(fInkRenderer as DynamicRenderer).DrawingAttributes = fDefaultDrawingAttributes;
			}
		}


		public bool Activated
		{
			get
			{
				return fActivated;
			}
			// Deactivating disables the lasso renderer. Reactivating turns it back on only if
			// CurrentMode is a LassoMode. The packet handlers also check Activated before
			// lassoing, erasing or adding strokes.
			set
			{
				fActivated = value;
				if (fActivated == true)
				{
					LassoRenderer.Enabled = CurrentMode is LassoMode;
				}
				else
				{
					LassoRenderer.Enabled = false;
				}
			}
		}

		public bool RightButton
		{
			get
			{
				return fRightMode;
			}
		}


		public bool Inverted
		{
			get
			{
				return fInvertedMode;
			}
		}

		public bool IsStylusDown
		{
			get
			{
				return fStylusDown;
			}
		}

		public StylusMode StylusMode
		{
			get
			{
				return fEditingMode;
			}
			// Three cases apply. During a stroke the value is parked in fAfterStrokeMode. When no
			// temporary mode is active (editing and current modes have the same type), the current
			// mode switches too and the mode events fire. Otherwise only fEditingMode changes, and
			// the temporary eraser or lasso mode stays until the handlers restore StylusMode.
			set
			{
				if (fActiveStroke)
				{
					fAfterStrokeMode = value;
				}
				else if (fEditingMode.GetType() == fCurrentMode.GetType())
				{
					OnModeChanging(new EventArgs());

					fCurrentMode = value;
					if (fCurrentMode is WritingInstrumentMode)
					{
						WritingInstrumentMode writingMode = fCurrentMode as WritingInstrumentMode;
						if (fLassoRenderer is LassoRenderer)
						    (fLassoRenderer as LassoRenderer).Enabled = false;
						// A writing mode carries its own attributes, and assigning them here also
						// updates the renderer.
						DefaultDrawingAttributes = writingMode.Attributes;
					}
					else
					{
						if (fLassoRenderer is LassoRenderer)
						    (fLassoRenderer as LassoRenderer).Enabled = fCurrentMode is LassoMode;
					}
					fEditingMode = value;

					OnModeChanged(new EventArgs());
				}
				else
				{
					fEditingMode = value;
				}

				UpdateCursor();
			}
		}

		public StylusMode CurrentMode
		{
			get
			{
				return fCurrentMode;
			}
			// Unlike StylusMode, this setter always applies immediately and fires both mode
			// events, even mid-stroke. It does not touch drawing attributes, so switching back to
			// a writing mode keeps whatever attributes the last StylusMode assignment set.
			set
			{
				OnModeChanging(new EventArgs());

				fCurrentMode = value;
				if (fCurrentMode is WritingInstrumentMode)
				{
					if (fLassoRenderer is LassoRenderer)
					    (fLassoRenderer as LassoRenderer).Enabled = false;
				}
				else
				{
					if (fLassoRenderer is LassoRenderer)
					    (fLassoRenderer as LassoRenderer).Enabled = fCurrentMode is LassoMode;
				}

				UpdateCursor();

				OnModeChanged(new EventArgs());
			}
		}
		
		public bool Enabled
		{
			get
			{
				return fEnableStylus > 0;
			}
			// This is a counter, not a flag. The stylus turns on when the count goes from 0 to 1
			// and off when it drops back to 0. For example, starting at 1 after Initialize, true
			// brings it to 2, false to 1 (still on), and false again to 0 (off).
			set
			{
				if (value)
				{
					if (fEnableStylus++ == 0)
						fRealTimeStylus.Enabled = true;
				}
				else
				{
					if (--fEnableStylus == 0)
						fRealTimeStylus.Enabled = false;
				}
			}
		}


		public System.Windows.Forms.Cursor Cursor
		{
			get
			{
				return fCursor;
			}
		}

		public InkOverlayEraserMode EraserMode
		{
			get
			{
				return fEraserMode;
			}
			set
			{
				fEraserMode = value;
			}
		}

		// HIMETRIC
		public int EraserWidth
		{
			get
			{
				return fEraserWidth;
			}
			set
			{
				fEraserWidth = value;
			}
		}

		public ApplicationGesture[] GetApplicationGestures()
		{
			return fApplicationGestures;
		}

		/// <summary>
		/// When no recognizer is available, the call is ignored and the stored array keeps its
		/// previous value.
		/// </summary>
		public void SetApplicationGestures(Microsoft.Ink.ApplicationGesture[] gestures)
		{
			if (fCanRecognize)
			{
    			fApplicationGestures = gestures;
    			fGestureRecognizer.EnableGestures(gestures);
			}
		}

		public Guid[] GetDesiredPacketDescription()
		{
			return fRealTimeStylus.GetDesiredPacketDescription();
		}

		public void SetDesiredPacketDescription(Guid[] packetDescription)
		{
			fRealTimeStylus.SetDesiredPacketDescription(packetDescription);
		}

		/// <summary>
		/// Converts x with PixelMapX.P2H, then runs the point (x, 0) through the inverse view and
		/// object transforms and returns only X. The other axis is therefore taken as 0 in any
		/// rotation or shear.
		/// </summary>
		public int PixelToInkSpaceX(int x)
		{
			using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
				Point[] points = new Point[] { new Point(
				    new PixelMapX(graphics).P2H(x), 0) };
				TransformPoints(points, true);
				return points[0].X;
			}
		}

		public int PixelToInkSpaceY(int y)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
                Point[] points = new Point[] { new Point(0,
                    new PixelMapY(graphics).P2H(y)) };
                TransformPoints(points, true);
                return points[0].Y;
            }
		}

		/// <summary>
		/// The reverse of PixelToInkSpaceX: forward object and view transforms on (x, 0), then
		/// PixelMapX.H2P.
		/// </summary>
		public int InkSpaceToPixelX(int x)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
			    Point[] points = new Point[] { new Point(x, 0) };
			    TransformPoints(points, false);
				return new PixelMapX(graphics).H2P(points[0].X);
			}
		}

		public int InkSpaceToPixelY(int y)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
                Point[] points = new Point[] { new Point(0, y) };
                TransformPoints(points, false);
                return new PixelMapY(graphics).H2P(points[0].Y);
            }
		}

		/// <summary>
		/// Maps both axes with PixelMapX and PixelMapY, then applies the inverse transforms, so
		/// translation in either matrix moves the result.
		/// </summary>
		public Point PixelToInkSpace(Point point)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
                var mapX = new PixelMapX(graphics);
                var mapY = new PixelMapY(graphics);
                Point[] points = new Point[] { new Point(
                    mapX.P2H(point.X), mapY.P2H(point.Y)) };
                TransformPoints(points, true);
                return points[0];
            }
		}

		public Point InkSpaceToPixel(Point point)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
                var mapX = new PixelMapX(graphics);
                var mapY = new PixelMapY(graphics);
                Point[] points = new Point[] { new Point(point.X, point.Y) };
                TransformPoints(points, false);
                return new Point(mapX.H2P(points[0].X), mapY.H2P(points[0].Y));
            }
		}

		/// <summary>
		/// Sizes go through TransformVectors, which ignores the translation part of the matrices. A
		/// view that only shifts by (500, 0) leaves a size unchanged but moves a point by 500.
		/// </summary>
		public Size PixelToInkSpace(Size size)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
                var mapX = new PixelMapX(graphics);
                var mapY = new PixelMapY(graphics);
                Point[] points = new Point[] { new Point(
                    mapX.P2H(size.Width), mapY.P2H(size.Height)) };
                TransformVectors(points, true);
                return new Size(points[0].X, points[0].Y);
            }
		}

		public Size InkSpaceToPixel(Size size)
		{
            using (Graphics graphics = Graphics.FromHwnd(fHandle)) {
                var mapX = new PixelMapX(graphics);
                var mapY = new PixelMapY(graphics);
                Point[] points = new Point[] { new Point(size.Width, size.Height) };
                TransformVectors(points, false);
                return new Size(mapX.H2P(points[0].X), mapY.H2P(points[0].Y));
            }
		}

		/// <summary>
		/// Converts the location as a point and the size as a vector. For example, with a view
		/// translation of (100, 0), a rectangle's origin shifts while its width and height only
		/// scale.
		/// </summary>
		public Rectangle PixelToInkSpace(Rectangle rectangle)
		{
			Point origin = PixelToInkSpace(rectangle.Location);
			Size size = PixelToInkSpace(rectangle.Size);
			return new Rectangle (origin, size);
		}

		public Rectangle InkSpaceToPixel(Rectangle rectangle)
		{
            Point origin = InkSpaceToPixel(rectangle.Location);
            Size size = InkSpaceToPixel(rectangle.Size);
            return new Rectangle(origin, size);
		}

		public void TransformPoints(Point[] points)
		{
			TransformPoints(points, false);
		}

		/// <summary>
		/// The forward direction applies the object transform, then the view transform. The inverse
		/// direction undoes them in reverse order. Example: object scale 2 and view offset (100, 0)
		/// send (10, 0) to (20, 0) and then (120, 0); the inverse maps (120, 0) back to (20, 0) and
		/// then (10, 0). A non-invertible matrix is skipped in the inverse direction.
		/// </summary>
		public void TransformPoints(Point[] points, bool inverse)
		{
			if (inverse)
			{
				lock (fViewTransform)
				{
					if (fViewTransform.IsInvertible)
					{
						Matrix inverted = fViewTransform.Clone();
						inverted.Invert();
						inverted.TransformPoints(points);
					}
				}
				lock (fObjectTransform)
				{
					if (fObjectTransform.IsInvertible)
					{
						Matrix inverted = fObjectTransform.Clone();
						inverted.Invert();
						inverted.TransformPoints(points);
					}
				}
			}
			else
			{
				lock (fObjectTransform)
				{
				    fObjectTransform.TransformPoints(points);
				}
				lock (fViewTransform)
				{
				    fViewTransform.TransformPoints(points);
				}
			}
		}

		private void TransformVectors(Point[] points)
		{
			TransformVectors(points, false);
		}
		/// <summary>
		/// Same order as TransformPoints, but through Matrix.TransformVectors, so only scale,
		/// rotation and shear apply. Used for sizes and for cursor dimensions.
		/// </summary>
		private void TransformVectors(Point[] points, bool inverse)
		{
			if (inverse)
			{
				lock (fViewTransform)
				{
					if (fViewTransform.IsInvertible)
					{
						Matrix inverted = fViewTransform.Clone();
						inverted.Invert();
						inverted.TransformVectors(points);
					}
				}
				lock (fObjectTransform)
				{
					if (fObjectTransform.IsInvertible)
					{
						Matrix inverted = fObjectTransform.Clone();
						inverted.Invert();
						inverted.TransformVectors(points);
					}
				}
			}
			else
			{
				lock (fObjectTransform)
				{
				    fObjectTransform.TransformVectors(points);
				}
				lock (fViewTransform)
				{
					ViewTransform.TransformVectors(points);
				}
			}
		}

		/// <summary>
		/// Takes an ink-space rectangle, converts it to pixels, and grows it by 7 pixels on every
		/// side (14 wider and 14 taller) before invalidating the control that owns fHandle.
		/// </summary>
		public void Invalidate(Rectangle rectangle)
		{
			Rectangle rectangle2 = InkSpaceToPixel(rectangle);
			rectangle2.Inflate (7, 7);
			System.Windows.Forms.Control.FromHandle(fHandle).Invalidate(rectangle2);
		}

		public void Refresh()
		{
			if (fInkRenderer is DynamicRenderer)
				(fInkRenderer as DynamicRenderer).Refresh();

			if (fLassoRenderer is LassoRenderer)
				(fLassoRenderer as LassoRenderer).Refresh();
		}


		/// <summary>
		/// Each On* helper raises its event only when at least one handler is attached. All events
		/// pass this overlay as the sender.
		/// </summary>
		public event EventHandler				ModeChanging;
		private void OnModeChanging(EventArgs e)
		{
			if (ModeChanging != null)
				ModeChanging(this, e);
		}

		public event EventHandler				ModeChanged;
		private void OnModeChanged(EventArgs e)
		{
			if (ModeChanged != null)
				ModeChanged(this, e);
		}

		public event StrokeEventHandler			StrokeDeleting;
		private void OnStrokeDeleting(StrokeEventArgs e)
		{
			if (StrokeDeleting != null)
				StrokeDeleting(this, e);
		}

		public event EventHandler				StrokeDeleted;
		private void OnStrokeDeleted(EventArgs e)
		{
			if (StrokeDeleted != null)
				StrokeDeleted(this, e);
		}

		public event EventHandler				StrokeAdding;
		private void OnStrokeAdding(EventArgs e)
		{
			if (StrokeAdding != null)
				StrokeAdding(this, e);
		}

		public event StrokeEventHandler			StrokeAdded;
		private void OnStrokeAdded(StrokeEventArgs e)
		{
			if (StrokeAdded != null)
				StrokeAdded(this, e);
		}

		public event StrokeEventHandler			StrokeSplitting;
		private void OnStrokeSplitting(StrokeEventArgs e)
		{
			if (StrokeSplitting != null)
				StrokeSplitting(this, e);
		}

		public event StrokesEventHandler		StrokeSplit;
		private void OnStrokeSplit(StrokesEventArgs e)
		{
			if (StrokeSplit != null)
				StrokeSplit(this, e);
		}

		public event LassoEventHandler			LassoPoints;
		private void OnLassoPoints(LassoEventArgs e)
		{
			if (LassoPoints != null)
				LassoPoints(this, e);
		}

		public event EventHandler				Lassoing;
		private void OnLassoing(EventArgs e)
		{
			if (Lassoing != null)
				Lassoing(this, e);
		}

		public event LassoEventHandler			Lassoed;
		private void OnLassoed(LassoEventArgs e)
		{
			if (Lassoed != null)
				Lassoed(this, e);
		}

		public event EraserEventHandler			EraserRectangles;
		private void OnEraserRectangles(EraserEventArgs e)
		{
			if (EraserRectangles != null)
				EraserRectangles(this, e);
		}

		public event EventHandler				Erasing;
		private void OnErasing(EventArgs e)
		{
			if (Erasing != null)
				Erasing(this, e);
		}

		public event EraserEventHandler			Erased;
		private void OnErased(EraserEventArgs e)
		{
			if (Erased != null)
				Erased(this, e);
		}

		public event EventHandler				ViewTransformChanged;
		private void OnViewTransformChanged(EventArgs e)
		{
			if (ViewTransformChanged != null)
				ViewTransformChanged(this, e);
		}

		public event EventHandler				ObjectTransformChanged;
		private void OnObjectTransformChanged(EventArgs e)
		{
			if (ObjectTransformChanged != null)
				ObjectTransformChanged(this, e);
		}

		void IStylusAsyncPlugin.TabletRemoved(RealTimeStylus sender, TabletRemovedData data)
		{
			OnTabletRemoved(data);
		}
		public event TabletRemovedEventHandler TabletRemoved;
		private void OnTabletRemoved(TabletRemovedData data)
		{
			if (TabletRemoved != null)
				TabletRemoved(this, data);
		}


		/// <summary>
		/// Barrel-button changes and gesture results can arrive here as custom data, so the payload
		/// is dispatched on its runtime type name. CustomStylusDataAdded is raised afterwards for
		/// every payload, whatever its type.
		/// </summary>
		void IStylusAsyncPlugin.CustomStylusDataAdded(RealTimeStylus sender, CustomStylusData data)
		{
			Type type = data.Data.GetType();
			if (type.Name == "StylusButtonDownData")
			{
                // Mirrors the StylusButtonDown handler: it is ignored mid-stroke or when right
                // mode is already on, and it enters lasso mode only while Activated.
                if (!fRightMode && !fActiveStroke) {
                    OnStylusButtonDown ((StylusButtonDownData)data.Data);
                    fRightMode = true;

                    if (Activated)
                    {
                        CurrentMode = new LassoMode ();
                        UpdateCursor ();
                    }
                }
			}
			else if (type.Name == "StylusButtonUpData")
			{
			    // Leaving right mode does not switch the mode back here. The in-range, in-air and
			    // stylus-up handlers restore StylusMode when they see fRightMode false with a
			    // temporary lasso.
			    if (fRightMode) {
			        OnStylusButtonUp ((StylusButtonUpData)data.Data);
			        fRightMode = false;
                }
			}
			else if (type.Name == "GestureRecognitionData")
			{
				// Only the first alternate is used, because the loop breaks after one pass.
				GestureRecognitionData gestures = data.Data as GestureRecognitionData;
				foreach (GestureAlternate gesture in gestures)
				{
					// The latest stroke is always offered if it still exists. The previous stroke
					// is added only when the gesture spans more than one stroke. Strokes already
					// deleted are skipped.
					Strokes gestureStrokes = this.Ink.CreateStrokes();
					if (fGestureStrokes[1] != null && !fGestureStrokes[1].Deleted)
						gestureStrokes.Add(fGestureStrokes[1]);

					if (gesture.StrokeCount > 1 && fGestureStrokes[0] != null && !fGestureStrokes[0].Deleted)
						gestureStrokes.Add(fGestureStrokes[0]);

					ApplicationGestureEventArgs e = new ApplicationGestureEventArgs(gesture.Id, gesture.Confidence, gestureStrokes);
					OnApplicationGesture(e);
					// A handler that sets DeleteStrokes gets one StrokeDeleting per stroke before
					// the batch delete, then the same number of StrokeDeleted events after it.
					if (e.DeleteStrokes)
					{
						foreach (Stroke stroke in gestureStrokes)
						{
							OnStrokeDeleting(new StrokeEventArgs(stroke));
						}
						this.Ink.DeleteStrokes(gestureStrokes);
						for (int i = 0; i < gestureStrokes.Count; i++)
						{
							OnStrokeDeleted(new EventArgs());
						}
					}
					break;
				}
			}
			OnCustomStylusDataAdded(data);
		}
		public event CustomStylusDataAddedEventHandler CustomStylusDataAdded;
		private void OnCustomStylusDataAdded(CustomStylusData data)
		{
			if (CustomStylusDataAdded != null)
				CustomStylusDataAdded(this, data);
		}

		public event ApplicationGestureEventHandler ApplicationGesture;
		private void OnApplicationGesture(ApplicationGestureEventArgs data)
		{
			if (ApplicationGesture != null)
				ApplicationGesture(this, data);
		}

		void IStylusAsyncPlugin.RealTimeStylusDisabled(RealTimeStylus sender, RealTimeStylusDisabledData data)
		{
			OnRealTimeStylusDisabled(data);
		}
		public event RealTimeStylusDisabledEventHandler RealTimeStylusDisabled;
		private void OnRealTimeStylusDisabled(RealTimeStylusDisabledData data)
		{
			if (RealTimeStylusDisabled != null)
				RealTimeStylusDisabled(this, data);
		}


		void IStylusAsyncPlugin.StylusOutOfRange(RealTimeStylus sender, StylusOutOfRangeData data)
		{
			UpdateCursor();

			OnStylusOutOfRange(data);
		}
		public event StylusOutOfRangeEventHandler StylusOutOfRange;
		private void OnStylusOutOfRange(StylusOutOfRangeData data)
		{
			if (StylusOutOfRange != null)
				StylusOutOfRange(this, data);
		}


		/// <summary>
		/// The event is raised first. Right mode ends only for a button named "Barrel Switch", and
		/// the lasso is left later, as in the custom-data path.
		/// </summary>
		void IStylusAsyncPlugin.StylusButtonUp(RealTimeStylus sender, StylusButtonUpData data)
		{
			OnStylusButtonUp(data);
			string buttonName = data.Stylus.Buttons.GetName(data.ButtonIndex);

			if (buttonName == "Barrel Switch" &&
			    fRightMode) {
				fRightMode = false;
			}
		}
		public event StylusButtonUpEventHandler StylusButtonUp;
		private void OnStylusButtonUp(StylusButtonUpData data)
		{
			if (StylusButtonUp != null)
				StylusButtonUp(this, data);
		}


		/// <summary>
		/// Pressing the barrel switch outside a stroke turns on right mode. While Activated, it
		/// also makes a fresh LassoMode current, which enables the lasso renderer through the
		/// CurrentMode setter.
		/// </summary>
		void IStylusAsyncPlugin.StylusButtonDown(RealTimeStylus sender, StylusButtonDownData data)
		{
			OnStylusButtonDown(data);
			string buttonName = data.Stylus.Buttons.GetName(data.ButtonIndex);

			if (buttonName == "Barrel Switch" &&
			    !fRightMode &&
			    !fActiveStroke) {
				fRightMode = true;
				if (Activated) {
					CurrentMode = new LassoMode ();
					UpdateCursor();
				}
			}
		}
		public event StylusButtonDownEventHandler StylusButtonDown;
		private void OnStylusButtonDown(StylusButtonDownData data)
		{
			if (StylusButtonDown != null)
				StylusButtonDown(this, data);
		}


		/// <summary>
		/// Checks inversion (the eraser end of the pen) only when it changes: turning it on makes a
		/// new EraserMode current, and turning it off restores the editing mode. A deactivated
		/// overlay is treated as not inverted.
		/// </summary>
		void IStylusAsyncPlugin.StylusInRange(RealTimeStylus sender, StylusInRangeData data)
		{
			bool inverted = data.Stylus.Inverted && Activated;

			if (fInvertedMode != inverted)
			{
				fInvertedMode = inverted;

				if (inverted)
				{
				    CurrentMode = new EraserMode();
				}
				else
				{
					CurrentMode = StylusMode;
				}

			}

            // The first branch enters lasso for a held barrel button. The second leaves a
            // temporary lasso; the reference test keeps a lasso that is itself the editing mode.
            // Otherwise the cursor cache is cleared and rebuilt.
            bool right = fRightMode && Activated;
            if (right && !(CurrentMode is LassoMode)) {
                CurrentMode = new LassoMode();
                UpdateCursor();
            }
            else if (!fRightMode && CurrentMode is LassoMode && CurrentMode != StylusMode) {
                CurrentMode = StylusMode;
                UpdateCursor();
            }
            else {
                UpdateCursor(true);
            }

			OnStylusInRange(data);
			

		}
		public event StylusInRangeEventHandler StylusInRange;
		private void OnStylusInRange(StylusInRangeData data)
		{
			if (StylusInRange != null)
				StylusInRange(this, data);
		}


		void IStylusAsyncPlugin.RealTimeStylusEnabled(RealTimeStylus sender, RealTimeStylusEnabledData data)
		{
			OnRealTimeStylusEnabled(data);
		}
		public event RealTimeStylusEnabledEventHandler RealTimeStylusEnabled;
		private void OnRealTimeStylusEnabled(RealTimeStylusEnabledData data)
		{
			if (RealTimeStylusEnabled != null)
				RealTimeStylusEnabled(this, data);
		}


		void IStylusAsyncPlugin.SystemGesture(RealTimeStylus sender, SystemGestureData data)
		{
			OnSystemGesture(data);
		}
		public event SystemGestureEventHandler SystemGesture;
		private void OnSystemGesture(SystemGestureData data)
		{
			if (SystemGesture != null)
				SystemGesture(this, data);
		}


		void IStylusAsyncPlugin.TabletAdded(RealTimeStylus sender, TabletAddedData data)
		{
			OnTabletAdded(data);
		}
		public event TabletAddedEventHandler TabletAdded;
		private void OnTabletAdded(TabletAddedData data)
		{
			if (TabletAdded != null)
				TabletAdded(this, data);
		}


		void IStylusAsyncPlugin.Error(RealTimeStylus sender, ErrorData data)
		{
			OnError(data);
		}
		public event ErrorEventHandler Error;
		private void OnError(ErrorData data)
		{
			if (Error != null)
				Error(this, data);
		}


		/// <summary>
		/// Rewrites X and Y of every hover packet into ink space in place, so InAirPackets handlers
		/// receive ink coordinates.
		/// </summary>
		void IStylusAsyncPlugin.InAirPackets(RealTimeStylus sender, InAirPacketsData data)
		{
			for (int index = 0; index < data.GetData().Length; index += data.PacketPropertyCount)
			{
			    var point = new System.Drawing.Point(data.GetData()[index],
					data.GetData()[index + 1]);
				Point[] points = new Point[] { point };
				TransformPoints(points, true);

				data.GetData()[index] = points[0].X;
				data.GetData()[index + 1] = points[0].Y;
			}

			// Assumes at least one packet. lastIndex points at the first value of the final
			// packet; with 3 packets of 4 values it is 12 - 4 = 8.
			int lastIndex = data.GetData().Length - data.PacketPropertyCount;
			fLastPoint = new Point(data.GetData()[lastIndex], data.GetData()[lastIndex + 1]);

            // Repeats the inversion and barrel-button mode checks from StylusInRange, so a change
            // made while hovering takes effect before the pen touches down.
            bool inverted = data.Stylus.Inverted && Activated;

            if (fInvertedMode != inverted)
            {
                fInvertedMode = inverted;

                if (inverted)
                {
                    CurrentMode = new EraserMode();
                }
                else
                {
                    CurrentMode = StylusMode;
                }
            }

            bool right = fRightMode && Activated;
            if (right && !(CurrentMode is LassoMode))
            {
                CurrentMode = new LassoMode();
            }
            else if (!fRightMode && CurrentMode is LassoMode && CurrentMode != StylusMode)
            {
                CurrentMode = StylusMode;
            }
			UpdateCursor();


			OnInAirPackets(data);
		}
		public event InAirPacketsEventHandler InAirPackets;
		private void OnInAirPackets(InAirPacketsData data)
		{
			if (InAirPackets != null)
				InAirPackets(this, data);
		}


		/// <summary>
		/// A null packet array ends the call before any event is raised.
		/// </summary>
		void IStylusAsyncPlugin.Packets(RealTimeStylus sender, PacketsData data)
		{
			if (data.GetData() == null)
				return;

			// The device-space copy must be taken before the loop below overwrites X and Y in the
			// same array.
			fRawPackets.AddRange(data.GetData());

			for (int index = 0; index < data.GetData().Length; index += data.PacketPropertyCount)
			{
				Point[] points = new Point[] { new Point(data.GetData()[index], data.GetData()[index + 1]) };
				TransformPoints(points, true);
				data.GetData()[index] = points[0].X;
				data.GetData()[index + 1] = points[0].Y;
			}
			int lastIndex = data.GetData().Length - data.PacketPropertyCount;
			fLastPoint = new Point(data.GetData()[lastIndex], data.GetData()[lastIndex + 1]);

			// fCurrentPackets receives the transformed values, so it holds ink coordinates.
			fCurrentPackets.AddRange(data.GetData());

		
			// Packets handlers run before the lasso and eraser work, so they see the batch before
			// any lasso points or erasures are derived from it.
			OnPackets(data);

			if (CurrentMode is LassoMode && Activated)
			{
				ArrayList lassoPoints = new ArrayList();

				for (int i = 0; i < data.GetData().Length; i += data.PacketPropertyCount)
				{
					Point point = new Point(data.GetData()[i], data.GetData()[i + 1]);
					// Starting from fLassoPoint = (0, 0), the packets (150, 50), (250, 10) and
					// (300, 100) emit only (250, 10). 150 and 50 are within 200, and 300 - 250 =
					// 50 and 100 - 10 = 90 are too.
					if (Math.Abs(point.X - fLassoPoint.X) > LASSO_MIN_DELTA /* 200 HIMETRICS */ ||
						Math.Abs(point.Y - fLassoPoint.Y) > LASSO_MIN_DELTA)
					{
						lassoPoints.Add(point);
						fLassoPoint = point;
					}
				}
				if (lassoPoints.Count > 0)
				{
					Point[] points = (Point[])lassoPoints.ToArray(typeof(Point));
					OnLassoPoints(new LassoEventArgs(points));
				}
			}
			else if (CurrentMode is EraserMode && Activated)
			{
				ArrayList rectangles = new ArrayList();

				// Stroke erase always tests 100-unit squares. Point erase uses EraserWidth. Each
				// square is centred on its packet, so a width of 212 gives (x - 106, y - 106, 212,
				// 212).
				int checkEraserWidth = (EraserMode == InkOverlayEraserMode.StrokeErase) ? 100 : EraserWidth;
				int[] data_io = data.GetData();
				int ppc = data.PacketPropertyCount;
				for (int i = 0; i < data_io.Length; i += ppc) 
					{
						// A square is added only when the packet moved more than 30 units on an
						// axis since the previous packet, but fEraserPoint follows every packet.
						if (Math.Abs(data_io[i] - fEraserPoint.X) > 30 ||
							Math.Abs(data_io[i + 1] - fEraserPoint.Y) > 30)
						{
							rectangles.Add(new Rectangle(data_io[i] - checkEraserWidth / 2,
								data_io[i + 1] - checkEraserWidth / 2, checkEraserWidth, checkEraserWidth));
						}
						fEraserPoint.X = data_io[i];
						fEraserPoint.Y = data_io[i + 1];
					}
				Rectangle[] eared = (Rectangle[])rectangles.ToArray(typeof(Rectangle));
				// EraserRectangles is raised even when every packet was filtered out and the array
				// is empty, and ProcessEraserRectangles then does nothing.
				OnEraserRectangles(new EraserEventArgs(eared));
				ProcessEraserRectangles(eared);
			}
		}
		public event PacketsEventHandler Packets;
		private void OnPackets(PacketsData data)
		{
			if (Packets != null)
				Packets(this, data);
		}


		void IStylusAsyncPlugin.StylusDown(RealTimeStylus sender, StylusDownData data)
		{
			fStylusDown = true;
			fActiveStroke = true;
			// Resetting the tracking point to (0,0) marks the eraser walk as unstarted, so the
			// first rectangle of this stroke starts it afresh.
			fTrackingPoint = new Point(0, 0);
			fCurrentPackets.Clear();
			fRawPackets.Clear();

			fRawPackets.AddRange(data.GetData());
			for (int index = 0; index < data.GetData().Length; index += data.PacketPropertyCount)
			{
				Point[] points = new Point[] { new Point(data.GetData()[index], data.GetData()[index + 1]) };
				TransformPoints(points, true);
				data.GetData()[index] = points[0].X;
				data.GetData()[index + 1] = points[0].Y;
			}
			int lastIndex = data.GetData().Length - data.PacketPropertyCount;
			fLastPoint = new Point(data.GetData()[lastIndex], data.GetData()[lastIndex + 1]);



			// Lassoing and Erasing are raised before the StylusDown event, so their handlers run
			// first.
			if (CurrentMode is LassoMode && Activated)
			{
				OnLassoing(new EventArgs());
			}
			else if (CurrentMode is EraserMode && Activated)
			{
				OnErasing(new EventArgs());
			}
			fCurrentPackets.AddRange(data.GetData());
			
			OnStylusDown(data);

			if (CurrentMode is LassoMode && Activated)
			{
				// Seeds the spacing test for a new lasso. A first point is emitted when it lies
				// more than 200 from (-200, -200) on some axis, so (300, 0) is emitted but (0, 0)
				// is not.
				fLassoPoint = new Point(-200, -200);
				ArrayList lassoPoints = new ArrayList();
				
				for (int i = 0; i < data.GetData().Length; i += data.PacketPropertyCount)
				{
					Point point = new Point(data.GetData()[i], data.GetData()[i + 1]);
					if (Math.Abs(point.X - fLassoPoint.X) > LASSO_MIN_DELTA /* 200 HIMETRICS */ ||
						Math.Abs(point.Y - fLassoPoint.Y) > LASSO_MIN_DELTA)
					{
						lassoPoints.Add(point);
						fLassoPoint = point;
					}
				}
				if (lassoPoints.Count > 0)
				{
					Point[] points = (Point[])lassoPoints.ToArray(typeof(Point));
					OnLassoPoints(new LassoEventArgs(points));
				}
			}
			else if (CurrentMode is EraserMode && Activated)
			{
				ArrayList rectangles = new ArrayList();
				int checkEraserWidth = (EraserMode == InkOverlayEraserMode.StrokeErase) ? 100 : EraserWidth;
				// At pen-down every packet gets a square, without the 30-unit filter that Packets
				// applies.
				for (int i = 0; i < data.GetData().Length; i += data.PacketPropertyCount)
				{
						rectangles.Add(new Rectangle(data.GetData()[i] - checkEraserWidth / 2,
							data.GetData()[i + 1] - checkEraserWidth / 2, checkEraserWidth, checkEraserWidth));
				}
				Rectangle[] eared = (Rectangle[])rectangles.ToArray(typeof(Rectangle));
				OnEraserRectangles(new EraserEventArgs(eared));
				ProcessEraserRectangles(eared);
			}
		}
		public event StylusDownEventHandler StylusDown;
		private void OnStylusDown(StylusDownData data)
		{
			if (StylusDown != null)
				StylusDown(this, data);
		}


		void IStylusAsyncPlugin.StylusUp(RealTimeStylus sender, StylusUpData data)
		{
			// A first packet value of int.MinValue means the stroke is not kept. Lasso and eraser
			// processing still run.
			bool keepStroke = !(data[0] == int.MinValue);

			// As in Packets, the raw copy is taken before X and Y are overwritten, so fRawPackets
			// holds the whole stroke in device space.
			fRawPackets.AddRange(data.GetData());
			for (int index = 0; index < data.GetData().Length; index += data.PacketPropertyCount)
			{
				Point[] points = new Point[] { new Point(data.GetData()[index], data.GetData()[index + 1]) };
				TransformPoints(points, true);
				data.GetData()[index] = points[0].X;
				data.GetData()[index + 1] = points[0].Y;
			}
			int lastIndex = data.GetData().Length - data.PacketPropertyCount;
			fLastPoint = new Point(data.GetData()[lastIndex], data.GetData()[lastIndex + 1]);

			fCurrentPackets.AddRange(data.GetData());

			
			// A stroke is created only in a writing mode while Activated. It is built from raw
			// packets and the property description of the stylus's tablet context.
			if (CurrentMode is WritingInstrumentMode)
			{
				if (keepStroke && Activated)
				{
					OnStrokeAdding(new EventArgs());

					// Converts rawPackets from device space packets into ink space packets
					// via the transform property.
			    Stroke stroke = fInk.CreateStroke(
			        (int[])fRawPackets.ToArray(typeof(int)),
					fRealTimeStylus.GetTabletPropertyDescriptionCollection(data.Stylus.TabletContextId));

					// Undoes the view transform, then the object transform, in the same order as
					// TransformPoints with inverse. Pen width is scaled only for the view step.
					lock (fViewTransform)
					{
						if (fViewTransform.IsInvertible)
						{
							Matrix transform = fViewTransform.Clone();
							transform.Invert();
							stroke.Transform(transform, true);
						}
					}

					lock (fObjectTransform)
					{
						if (fObjectTransform.IsInvertible)
						{
							Matrix transform = fObjectTransform.Clone();
							transform.Invert();
							stroke.Transform(transform, false);

						}
					}

				    // assume all inked (not submitted) strokes are written with the drawing
				    // attributes
					stroke.DrawingAttributes = fDefaultDrawingAttributes.Clone();

					// flush out the previous gesture stroke (as it is no longer gestural)
					fGestureStrokes[0] = fGestureStrokes[1];
					// The new stroke becomes the latest gesture candidate, so a gesture result
					// arriving afterwards can offer it for deletion.
					fGestureStrokes[1] = stroke;

					StrokeEventArgs e = new StrokeEventArgs(stroke);
					OnStrokeAdded(e);
				}
			}

			if (CurrentMode is LassoMode && Activated)
			{
                ArrayList lassoPoints = new ArrayList();

                for (int i = 0; i < data.GetData().Length; i += data.PacketPropertyCount)
				{
					Point point = new Point(data.GetData()[i], data.GetData()[i + 1]);
					if (Math.Abs(point.X - fLassoPoint.X) > LASSO_MIN_DELTA /* 200 HIMETRICS */ ||
						Math.Abs(point.Y - fLassoPoint.Y) > LASSO_MIN_DELTA)
					{
						lassoPoints.Add(point);
						fLassoPoint = point;
					}
				}
				if (lassoPoints.Count > 0)
				{
					Point[] points = (Point[])lassoPoints.ToArray(typeof(Point));
					OnLassoPoints(new LassoEventArgs(points));
				}

				// After the last incremental points, the whole lasso is recomputed from (0, 0)
				// over every ink-space packet of the stroke. Lassoed receives that complete path.
				fLassoPoint = Point.Empty;
				lassoPoints.Clear();

				for (int i = 0; i < fCurrentPackets.Count; i += data.PacketPropertyCount)
				{
				    Point point = new Point((int)fCurrentPackets[i],
						(int)fCurrentPackets[i + 1]);
					if (Math.Abs(point.X - fLassoPoint.X) > LASSO_MIN_DELTA /* 200 HIMETRICS */ ||
						Math.Abs(point.Y - fLassoPoint.Y) > LASSO_MIN_DELTA)
					{
						lassoPoints.Add(new Point((int)fCurrentPackets[i],
							(int)fCurrentPackets[i + 1]));
						fLassoPoint = point;
					}
				}
				if (lassoPoints.Count > 0)
				{
					Point[] points = (Point[])lassoPoints.ToArray(typeof(Point));
					OnLassoed(new LassoEventArgs(points));
				}
			}
			else if (CurrentMode is EraserMode && Activated)
			{
				ArrayList rectangles = new ArrayList();
				// Erasing at stylus up has two parts. The last batch goes through the same path as
				// Packets (without the 30-unit filter), and Erased then reports a square for every
				// packet of the stroke.
				int checkEraserWidth = (EraserMode == InkOverlayEraserMode.StrokeErase) ? 100 : EraserWidth;
				for (int i = 0; i < data.GetData().Length; i += data.PacketPropertyCount)
				{
					rectangles.Add(new Rectangle(data.GetData()[i] - checkEraserWidth / 2,
						data.GetData()[i + 1] - checkEraserWidth / 2, checkEraserWidth, checkEraserWidth));
				}
				Rectangle[] eared = (Rectangle[])rectangles.ToArray(typeof(Rectangle));
				OnEraserRectangles(new EraserEventArgs(eared));
				ProcessEraserRectangles(eared);

				rectangles.Clear();
				for (int i = 0; i < fCurrentPackets.Count; i += data.PacketPropertyCount)
				{
					rectangles.Add(new Rectangle((int)fCurrentPackets[i] - checkEraserWidth / 2,
						(int)fCurrentPackets[i + 1] - checkEraserWidth / 2, checkEraserWidth, checkEraserWidth));
				}
				eared = (Rectangle[])rectangles.ToArray(typeof(Rectangle));
				OnErased(new EraserEventArgs(eared));
			}

			// Leaves a temporary lasso once the barrel button is no longer held. A lasso that is
			// the editing mode is kept.
			if (!fRightMode && CurrentMode is LassoMode && CurrentMode != StylusMode)
			{
				CurrentMode = StylusMode;
				UpdateCursor();
			}

			// fActiveStroke must be false before the deferred mode is applied. Otherwise the
			// StylusMode setter would park the value in fAfterStrokeMode again.
			fActiveStroke = false;
			fTrackingPoint = new Point(0, 0);
			fCurrentPackets.Clear();
			fRawPackets.Clear();

			if (fAfterStrokeMode != null)
			{
				StylusMode = fAfterStrokeMode;
				fAfterStrokeMode = null;
			}




			// continue firing event
			OnStylusUp(data);

			// Cleared only after the StylusUp event, so handlers still see IsStylusDown as true.
			fStylusDown = false;
		}
		public event StylusUpEventHandler StylusUp;
		private void OnStylusUp(StylusUpData data)
		{
			if (StylusUp != null)
				StylusUp(this, data);
		}


		/// <summary>
		/// Requesting all stylus data makes RealTimeStylus call every IStylusAsyncPlugin method on
		/// this object.
		/// </summary>
		public DataInterestMask DataInterest
		{
			get
			{
				return DataInterestMask.AllStylusData;
			}
		}












		private void UpdateCursor()
		{
			UpdateCursor(false);
		}
		/// <summary>
		/// Rebuilds fCursor, exposed through Cursor, only when fLastCursor does not match the
		/// current mode's settings. Passing true discards the cache first so the cursor is always
		/// rebuilt.
		/// </summary>
		private void UpdateCursor(bool clearCache)
		{
		    if (clearCache && fLastCursor != null)
		    {
                fLastCursor.Dispose();
                fLastCursor = null;
            }

			PixelMapX mapX;
			PixelMapY mapY;
            // A Graphics for the zero window handle is used only to build the PixelMapX and
            // PixelMapY objects. It is released right away.
            using (Graphics graphics = Graphics.FromHwnd(IntPtr.Zero)) {
                mapX = new PixelMapX(graphics);
                mapY = new PixelMapY(graphics);
            }

			if (CurrentMode is WritingInstrumentMode)
			{
			    // The cache is rebuilt when the mode kind, the pen width, the pen height or the
			    // colour differ. Colours are compared by ARGB value.
			    if (fLastCursor == null ||
				!(fLastCursor.Mode is WritingInstrumentMode) ||
				fLastCursor.Width != fDefaultDrawingAttributes.Width ||
				fLastCursor.Height != fDefaultDrawingAttributes.Height ||
				fLastCursor.Color.ToArgb() != fDefaultDrawingAttributes.Color.ToArgb()) {
			        if (fLastCursor != null) {
						fLastCursor.Dispose();

			            fLastCursor = null;
			        }

                    // Pen size in ink units is scaled by the transforms and then mapped to pixels.
                    // Each side is at least 2 pixels, so a very thin pen still shows a cursor.
                    Point point = new Point((int) fDefaultDrawingAttributes.Width,
                        (int) fDefaultDrawingAttributes.Height);
                    Point[] points = new Point[] { point };
    			
    			    TransformVectors(points);
    			    point.X = Math.Max(2, mapX.H2P(points[0].X));
    			    point.Y = Math.Max(2, mapY.H2P(points[0].Y));

                    Rectangle cursorRectangle = new Rectangle(0, 0, point.X,
                        point.Y);
			    
    			    // Moving the shape in by 1 and growing a copy by 1 on each side leaves a
    			    // 1-pixel white rim. For a 5 by 5 pen this gives a shape at (1, 1, 5, 5), a
    			    // rim at (0, 0, 7, 7) and an 8 by 8 bitmap.
    			    cursorRectangle.Offset(1, 1);

    				Rectangle inflateRectangle = cursorRectangle;
    				inflateRectangle.Inflate(1,1);
    			    
    			    Bitmap bitmap = new Bitmap(inflateRectangle.Width + 1, inflateRectangle.Height + 1);

                    try
                    {
                        using (Graphics graphics = Graphics.FromImage(bitmap))
                        {
                            if (fDefaultDrawingAttributes.PenTip == Microsoft.Ink.PenTip.Ball)
                            {
                                graphics.FillEllipse(Brushes.White, inflateRectangle);
                                graphics.FillEllipse(new SolidBrush(fDefaultDrawingAttributes.Color), cursorRectangle);
                            }
                            else
                            {
                                graphics.FillRectangle(Brushes.White, inflateRectangle);
                                graphics.FillRectangle(new SolidBrush(fDefaultDrawingAttributes.Color), cursorRectangle);
                            }
                        }
                        // The icon handle is kept in fLastCursor.Icon so LastCursor.Dispose can
                        // pass it to Win32.DestroyIcon when the cursor is replaced.
                        IntPtr iconHandle = bitmap.GetHicon();
                        fCursor = new System.Windows.Forms.Cursor(iconHandle);

                        fLastCursor = new LastCursor();
                        fLastCursor.Mode = CurrentMode;
                        fLastCursor.Width = (int)fDefaultDrawingAttributes.Width;
                        fLastCursor.Height = (int)fDefaultDrawingAttributes.Height;
                        fLastCursor.Color = fDefaultDrawingAttributes.Color;
                        fLastCursor.Icon = iconHandle;
                    }
                    finally
                    {
                        bitmap.Dispose ();
                    }
                    return;
                }
            }
			else if (CurrentMode is EraserMode)
			{
                IntPtr iconHandle = IntPtr.Zero;
                // The eraser cursor depends on the eraser mode and EraserWidth, not on the drawing
                // attributes.
                if (fLastCursor == null ||
                    !(fLastCursor.Mode is EraserMode) ||
                    fLastCursor.EraserMode != EraserMode ||
                    fLastCursor.Width != EraserWidth)
                {
					if (fLastCursor != null)
						fLastCursor.Dispose();
                    fLastCursor = null;

                    // Stroke erase uses the icon embedded in this assembly under the shown
                    // resource name. The width plays no part in it.
                    if (EraserMode == InkOverlayEraserMode.StrokeErase)
                    {
                        fStrokeEraseIcon = new Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream("Garviria.Ink.strokeerase.ico"));

            			iconHandle = fStrokeEraseIcon.Handle;
                    }
                    else
                    {
                        // The width goes through the transforms, then from HIMETRIC to pixels at
                        // 2540 units per inch. At 96 DPI the default 212 gives round(212 × 96 /
                        // 2540) = 8 pixels, with a minimum of 2.
                        Point checkEraserPoint = new Point(EraserWidth, EraserWidth);
                        Point[] checkEraserPoints = new Point[] { checkEraserPoint };
                        
                        TransformVectors(checkEraserPoints);
                        // HIMETRIC to pixel conversion
            			checkEraserPoint.X = Math.Max(2, (int)Math.Round(checkEraserPoints[0].X *
                                (float)mapX.Dpi / 2540.0F));
			            checkEraserPoint.Y = Math.Max(2, (int)Math.Round(checkEraserPoints[0].Y *
                                (float)mapY.Dpi / 2540.0F));

                        Rectangle cursorRectangle = new Rectangle(0, 0, checkEraserPoint.X,
                                checkEraserPoint.Y);
                        
					    // The bitmap is one pixel larger than the rectangle so the right and
					    // bottom edges of DrawRectangle fall inside it.
					    Bitmap bitmap = new Bitmap(cursorRectangle.Width + 1, cursorRectangle.Height + 1);

					    try
					    {
						    using (Graphics graphics = Graphics.FromImage(bitmap))
						    {
							    graphics.FillRectangle(new SolidBrush(Color.White), cursorRectangle);
							    graphics.DrawRectangle(new Pen(Color.Black), cursorRectangle);
						    }
						    iconHandle = bitmap.GetHicon();
                        }
                        finally
                        {
                            bitmap.Dispose ();
                        }
                    }
                    fCursor = new System.Windows.Forms.Cursor(iconHandle);

                    fLastCursor = new LastCursor();
                    fLastCursor.Mode = CurrentMode;
                    fLastCursor.EraserMode = EraserMode;
                    fLastCursor.Width = EraserWidth;
            		fLastCursor.Icon = iconHandle;

			        return;
                }
            }
			else if (CurrentMode is LassoMode)
			{
                // Lasso mode uses the standard arrow. The cache records only the mode, so repeated
                // calls return early.
                if (fLastCursor == null ||
					!(fLastCursor.Mode is LassoMode))
				{
					if (fLastCursor != null)
					{
						fLastCursor.Dispose();

						fLastCursor = null;
					}
                    fCursor = System.Windows.Forms.Cursors.Arrow;

					fLastCursor = new LastCursor();
				    fLastCursor.Mode = CurrentMode;

                    return;
                }
            }
			else
			{
				// Any other mode always resets to the arrow and a fresh cache entry, with no early
				// check.
				if (fLastCursor != null)
				{
					fLastCursor.Dispose();

					fLastCursor = null;
				}
                fCursor = System.Windows.Forms.Cursors.Arrow;

                fLastCursor = new LastCursor();
                fLastCursor.Mode = CurrentMode;
            }
		}

		
		/// <summary>
		/// Rectangles are in ink space and arrive in packet order. Both branches walk from
		/// fTrackingPoint towards each rectangle in fixed steps, so fast pen moves between packets
		/// still erase along the path.
		/// </summary>
		private void ProcessEraserRectangles(Rectangle[] rectangles)
		{
			if (EraserMode == InkOverlayEraserMode.StrokeErase)
			{
				Rectangle deleteRectangle = new Rectangle(0,0,0,0);

				foreach (Rectangle rectangle in rectangles)
				{    
					// The first rectangle of a stroke starts the walk one width and one height up
					// and to the left of its corner.
					if ((fTrackingPoint.X == 0) && (fTrackingPoint.Y == 0))
					{
						fTrackingPoint = new Point(rectangle.X - rectangle.Width, rectangle.Y - rectangle.Height);
					}
					int dx = rectangle.X - fTrackingPoint.X;  
					int dy = rectangle.Y - fTrackingPoint.Y; 
					int width = rectangle.Width;

					// Example: a 100-wide rectangle at (400, 0) with the tracking point at (100,
					// 0) gives dx = 300 and length 300. The step is (100, 0), and hit tests happen
					// at x = 200, 300 and 400 before length reaches 0.
					int length = (int)(Math.Sqrt(dx * dx + (double)(dy * dy)));
					if (length >= width)
					{
						int moveX = (int)(width * (float)dx / length);
						int moveY = (int)(width * (float)dy / length);

						while (length >= width)
						{
							Rectangle four = new Rectangle(fTrackingPoint + new System.Drawing.Size(moveX,
								moveY ), rectangle.Size);
							// The very small intersection fraction lets a stroke count as hit when
							// almost none of it lies inside the step rectangle. Each hit stroke is
							// deleted whole, with StrokeDeleting before and StrokeDeleted after.
							Strokes strokes = fInk.HitTest(four, 1e-26F);
							foreach (Microsoft.Ink.Stroke stroke in strokes)
							{
								if (deleteRectangle.IsEmpty)
									deleteRectangle = stroke.GetBoundingBox();
								else
									deleteRectangle = Rectangle.Union(deleteRectangle, stroke.GetBoundingBox());
								
								OnStrokeDeleting(new StrokeEventArgs(stroke));
								Ink.DeleteStroke(stroke);
								OnStrokeDeleted(new EventArgs());
							}
							// The tracking point keeps any leftover distance shorter than a step,
							// and the next rectangle's walk measures from there.
							fTrackingPoint.X += moveX;
							fTrackingPoint.Y += moveY;
							length -= width;
						}
					}
				}

				// One invalidation covers the union of the bounding boxes of every deleted stroke.
				if (!deleteRectangle.IsEmpty)
					Invalidate(deleteRectangle);
			}
			else
			{
				ArrayList rects = new ArrayList();
				foreach (Rectangle rect in rectangles)
				{
					// Point erase starts half a width to the left of the first rectangle and walks
					// in half-width steps. The resulting squares overlap, so no gap is left
					// between them.
					if ((fTrackingPoint.X == 0) && (fTrackingPoint.Y == 0))
					{
						fTrackingPoint.X = rect.X  - rect.Width / 2;
						fTrackingPoint.Y = rect.Y;
					}

					int dx = rect.X - fTrackingPoint.X;  
					int dy = rect.Y - fTrackingPoint.Y; 
					int wid = rect.Width / 2;
					int length = (int)(Math.Sqrt(dx * (double) dx + dy * (double) dy));
					if (length >= wid)
					{
						int moveX = (int)(wid * (float)dx / length);
						int moveY = (int)(wid * (float)dy / length);
						while (length >= wid)
						{
							rects.Add(new Rectangle(fTrackingPoint + new System.Drawing.Size(moveX,
								moveY ), rect.Size));

                    		fTrackingPoint.X += moveX;
							fTrackingPoint.Y += moveY;
							length -= wid;
						}
					}
				}

				// The union of all step squares is hit tested once to find candidate strokes. Each
				// candidate is then cut against the individual squares.
				Rectangle deleteRectangle = new Rectangle(0,0,0,0);
				foreach (Rectangle rect in rects)
				{
					if (deleteRectangle.IsEmpty)
						deleteRectangle = rect;
					else
						deleteRectangle = Rectangle.Union(rect, deleteRectangle);
				}

				Strokes strokes = null;
				if (!deleteRectangle.IsEmpty)
					strokes = fInk.HitTest(deleteRectangle, 1e-24F);
				if (strokes != null && strokes.Count > 0)
				{
					// The invalidation area is taken from the hit strokes' bounds before any
					// splitting, so it covers their full former extent.
					deleteRectangle = strokes.GetBoundingBox();
				
					foreach (Microsoft.Ink.Stroke stroke in strokes)
					{	
						// Builds a sorted list of (begin, end) float point indices that the eraser
						// covers on this stroke. These are the parts to remove.
						ArrayList deleteDInkIndeces = new ArrayList();
						// need to break up intersections in non-intersecting segments
						foreach (Rectangle rect in rects)
						{
							StrokeIntersection[] intersections = stroke.GetRectangleIntersections(rect);
							foreach (StrokeIntersection intersection in intersections)
							{
								float begin = intersection.BeginIndex;
								float end = intersection.EndIndex;
								// A negative end index becomes float.MaxValue, meaning the covered
								// part runs to the stroke's end. A negative begin is kept and
								// later means the part starts at the stroke's beginning.
								if (end < 0)
									end = float.MaxValue;

								int j;
								// Inserts before the first interval that starts after this one
								// ends, or merges with the first interval it overlaps. For
								// example, (0.5, 1.0) goes in front of (2, 5), while (3.0, 6.0)
								// merges with (2, 5) into (2, 6).
								for (j=0;j<deleteDInkIndeces.Count;j++)
								{
									float point0 = ((PointF)deleteDInkIndeces[j]).X;
									float point1 = ((PointF)deleteDInkIndeces[j]).Y;
									if (end < point0)
									{
										deleteDInkIndeces.Insert(j, new PointF(begin, end));
										break;
									}
									else if ((begin >= point0  &&  begin <= point1)   ||
											(end <= point1  &&  end >= point0)   ||
											(begin <= point0  &&  end >= point1))
									{
										deleteDInkIndeces[j] = new PointF(Math.Min(begin, point0),
											Math.Max(end, point1));
										break;
									}
								}
								if (j == deleteDInkIndeces.Count)
									deleteDInkIndeces.Add(new PointF(begin, end));
							}
						}

						// consolidate
						for (bool consolidated=false; !consolidated;)
						{
							// A merge can make the widened interval overlap its next neighbour, so
							// passes repeat until one finds nothing to merge. After merging, j is
							// moved back so the widened interval is checked again.
							consolidated = true;
							int j = 0;
							for (int iterator=deleteDInkIndeces.Count; j<iterator - 1;j++)
							{
								float begin1, begin2, end1, end2;
								begin1 = ((PointF)deleteDInkIndeces[j]).X;
								end1 = ((PointF)deleteDInkIndeces[j]).Y;
								begin2 = ((PointF)deleteDInkIndeces[j + 1]).X;
								end2 = ((PointF)deleteDInkIndeces[j + 1]).Y;

								if (end1 < begin2)
									continue;
								if ((begin1 >= begin2  &&  begin1 <= end2)   ||
									(end1 <= end2  &&  end1 >= begin2)   ||
									(begin1 <= begin2  &&  end1 >= end2))
								{
									deleteDInkIndeces[j] = new PointF(Math.Min(begin1, begin2),
										Math.Max(end1, end2));
									deleteDInkIndeces.RemoveAt(j + 1);
									j--;
									iterator--;
									consolidated = false;
								}
							}
						}

						// Intervals are processed from last to first, so splitting off a later
						// part never shifts the point indices of earlier intervals on the original
						// stroke.
						for (int j = deleteDInkIndeces.Count - 1; j >= 0; j--)
						{
							float begin = ((PointF)deleteDInkIndeces[j]).X;
							float end = ((PointF)deleteDInkIndeces[j]).Y;
							// A covered part strictly inside the stroke is handled by two splits.
							// The first keeps the part after end, the second takes out the middle,
							// which is deleted. The front stays in the original stroke, and
							// StrokeSplit lists the front and the tail.
							if (begin >= 0.0F  &&  end < float.MaxValue)
							{
								// split and delete middle
								OnStrokeSplitting(new StrokeEventArgs(stroke));
								Stroke secondHalf = stroke.Split(end);
								Stroke middle = stroke.Split(begin);
								Ink.DeleteStroke(middle);
								Strokes after = Ink.CreateStrokes(new int[] { stroke.Id, secondHalf.Id } );
								OnStrokeSplit(new StrokesEventArgs(after));
							}
							else if (end < float.MaxValue)
							{
								// The covered part starts at the stroke's beginning: the front up
								// to end is deleted and only the tail remains.
								OnStrokeSplitting(new StrokeEventArgs(stroke));
								Stroke secondHalf = stroke.Split(end);
								Ink.DeleteStroke(stroke);
								Strokes after = Ink.CreateStrokes(new int[] { secondHalf.Id });
								OnStrokeSplit(new StrokesEventArgs(after));
							}
							else if (begin >= 0.0F)
							{
								// The covered part runs to the stroke's end: the tail split off at
								// begin is deleted and the original stroke keeps the front.
								OnStrokeSplitting(new StrokeEventArgs(stroke));
								Stroke firstHalf = stroke.Split(begin);
								Ink.DeleteStroke(firstHalf);
								Strokes after = Ink.CreateStrokes(new int[] { stroke.Id });
								OnStrokeSplit(new StrokesEventArgs(after));
							}
							else
							{
								// The covered part spans the whole stroke, so it is deleted
								// outright with the regular delete events instead of split events.
								OnStrokeDeleting(new StrokeEventArgs(stroke));
								Ink.DeleteStroke(stroke);
								OnStrokeDeleted(new EventArgs());
							}

						}
					}
					Invalidate(deleteRectangle);
				}
			}

		}

		/// <summary>
		/// Compares the six matrix elements of a and b by exact float equality, returning false at
		/// the first difference.
		/// </summary>
		private bool MatrixEqual (Matrix a, Matrix b
)		{
			for (int i=0; i<a.Elements.Length; i++)
			{
				if (a.Elements[i] != b.Elements[i])
					return false;
			}
			return true;
		}

	    /// <summary>
	    /// Records what the cached cursor was built for, together with the icon handle it owns.
	    /// </summary>
	    private class LastCursor : IDisposable
	    {
			public void Dispose ()
			{
				// Destroys the icon once and zeroes the handle, so a second Dispose does nothing.
				if (Icon != IntPtr.Zero)
				{
					Win32.DestroyIcon (Icon);
					Icon = IntPtr.Zero;
				}
			}

			public StylusMode Mode;
			public Microsoft.Ink.InkOverlayEraserMode EraserMode;
			public int Width
			{
				get {
					return Size.Width;
				}
				set {
					Size = new System.Drawing.Size (value, Size.Height);
				}
			}
			public int Height
			{
				get {
					return Size.Height;
				}
				set {
					Size = new System.Drawing.Size (Size.Width, value);
				}
			}
			/// <summary>
			/// Width and Height read and write this Size, each replacing one dimension while
			/// keeping the other.
			/// </summary>
			public System.Drawing.Size Size = Size.Empty;
			public System.Drawing.Color Color = Color.Empty;
			public IntPtr Icon = IntPtr.Zero;
	    }
	};
}
