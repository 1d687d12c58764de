/*
 * Shows a borderless, topmost, semi-transparent handwriting pad over a parent control and turns
 * what is written there into an InkString. ShowPopup measures the font, scales the ink view so one
 * ruled line fits the text height, then positions the window. Format lays out the current text on
 * ruled lines and pastes each stored ink word back onto the doodle. Stroke events keep a
 * RecognizerContext up to date, and a short timer starts numbered background recognitions. When
 * the popup hides, MergeText waits for the latest result and rebuilds the InkString from the plain
 * text plus one encoded ink word per recognized segment. As a stylus plugin, the form clamps each
 * stroke to the line it started on; an insert-space mode lets a drag add space in a line or add
 * and remove lines.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Threading;
using System.Text;
using System.Text.RegularExpressions;
using System.Timers;
using System.Windows.Forms;

using Microsoft.Ink;
using Microsoft.StylusInput;
using Microsoft.StylusInput.PluginData;

using Timer = System.Timers.Timer;

using Garviria.Common;

namespace Garviria.Ink
{
    /// <summary>
    /// Interacts with the user in a handwriting input area and collects the results.
    /// </summary>
    /// <remarks>Not using recognizer abstraction since this is only meant to be used w/ InkTextBox</remarks>
    internal class InkTextBoxPopup: Form, IStylusSyncPlugin
    {
        /// <summary>
        /// Doodle subclass that drives InsertTextSpaceMode. It picks the pan cursor, feeds the mode
        /// its start point from in-air packets and its end point from contact packets, and paints
        /// the mode's preview. It keeps the selection visible and has no context menu.
        /// </summary>
        [ToolboxItem(false)]
        private class ScrollDoodle: Doodle
        {
            public ScrollDoodle()
            {
                HideSelection = false;
                ContextMenu = null;
            }

            /// <summary>
            /// Re-exposes the base overlay through a public property, so the popup and the mode can
            /// reach the overlay through a ScrollDoodle reference.
            /// </summary>
            new public RtsOverlay Overlay
            {
                get
                {
                    return base.Overlay;
                }
            }

            /// <summary>
            /// While insert-space mode is active but no drag has begun, the hover position picks
            /// the direction. It is horizontal by default and becomes vertical when vertical moves
            /// are allowed and the pointer is within 3 pixels of a ruled line or of the top edge.
            /// For example, with lines at 30 and 62 and y = 61, |61 - 62| = 1 &lt; 3 gives
            /// PanSouth. Once the drag has started, the cursor only reflects the locked direction.
            /// </summary>
            protected override void UpdateCursor( int x, int y )
            {
                if ( Overlay.CurrentMode is InsertTextSpaceMode )
                {
                    InsertTextSpaceMode mode;
                    mode = (InsertTextSpaceMode)Overlay.CurrentMode;
                    if ( mode.Started )
                    {
                        if ( mode.Horizontal )
                        {
                            Cursor = Cursors.PanEast;
                        }
                        else
                        {
                            Cursor = Cursors.PanSouth;
                        }
                    }
                    else
                    {
                        // Reset on every hover move so the direction is worked out afresh from the
                        // current position rather than kept from an earlier hover.
                        mode.Horizontal = true;
                        Cursor = Cursors.PanEast;

                        if ( mode.AllowVertical )
                        {
                            foreach ( int lineY in mode.Lines )
                            {
                                if ( Math.Abs( y - lineY ) < 3 )
                                {
                                    mode.Horizontal = false;
                                    Cursor = Cursors.PanSouth;
                                    break;
                                }
                            }

                            if ( y <= 3 )
                            {
                                mode.Horizontal = false;
                                Cursor = Cursors.PanSouth;
                            }
                        }
                    }
                }
                else
                {
                    base.UpdateCursor( x, y );
                }
            }

            protected override void OnMouseLeave( EventArgs e )
            {
                base.OnMouseLeave( e );
            }

            /// <summary>
            /// Capturing the mouse keeps mouse-up coming to this control when the button is
            /// released outside it; FadeTimer_Elapsed also reads Capture to keep the popup opaque
            /// during such a drag.
            /// </summary>
            protected override void OnMouseDown( MouseEventArgs e )
            {
                base.OnMouseDown( e );
                Capture = true;
            }

            protected override void OnMouseUp( MouseEventArgs e )
            {
                base.OnMouseUp( e );
                Capture = false;
            }

            /// <summary>
            /// The insert-space preview is drawn after the base foreground so it sits on top of the
            /// ink.
            /// </summary>
            protected override void PaintForeground( PaintEventArgs e )
            {
                base.PaintForeground( e );

                if ( Overlay.CurrentMode is InsertTextSpaceMode )
                {
                    ((InsertTextSpaceMode)Overlay.CurrentMode).PaintDoodle( e );
                }
            }

            /// <summary>
            /// Before the pen touches, each in-air batch moves the mode's Start to the latest hover
            /// point, so the snapped marker follows the pen. The last packet begins at Length -
            /// PacketPropertyCount, and its first two values are read as ink-space X and Y; for
            /// example, with 3 properties and 9 values the last packet's X and Y are at indexes 6
            /// and 7.
            /// </summary>
            protected override void OnOverlayInAirPackets( InAirPacketsData e )
            {
                base.OnOverlayInAirPackets( e );

                if ( Overlay.CurrentMode is InsertTextSpaceMode )
                {
                    InsertTextSpaceMode mode;
                    mode = ((InsertTextSpaceMode)Overlay.CurrentMode);
                    if ( !mode.Started )
                    {
                        int pixelX, pixelY;
                        pixelX = e.GetData()[ e.GetData().Length - e.PacketPropertyCount ];
                        pixelY = e.GetData()[ e.GetData().Length - e.PacketPropertyCount + 1 ];

                        Point pixel;
                        pixel = Overlay.InkSpaceToPixel( new Point( pixelX, pixelY ) );
                        mode.Start = pixel;
                    }
                }
            }

            /// <summary>
            /// While the pen is down, each packet batch moves End to the newest point until Ended
            /// is set at stylus up.
            /// </summary>
            protected override void OnOverlayPackets( PacketsData e )
            {
                base.OnOverlayPackets( e );

                if ( Overlay.CurrentMode is InsertTextSpaceMode )
                {
                    InsertTextSpaceMode mode;
                    mode = ((InsertTextSpaceMode)Overlay.CurrentMode);
                    if ( mode.Started && !mode.Ended )
                    {
                        int pixelX, pixelY;
                        pixelX = e.GetData()[ e.GetData().Length - e.PacketPropertyCount ];
                        pixelY = e.GetData()[ e.GetData().Length - e.PacketPropertyCount + 1 ];

                        Point pixel;
                        pixel = Overlay.InkSpaceToPixel( new Point( pixelX, pixelY ) );
                        mode.End = pixel;
                    }
                }
            }

            /// <summary>
            /// Setting Started freezes Start, because the in-air handler only moves Start while
            /// Started is false.
            /// </summary>
            protected override void OnOverlayStylusDown( StylusDownData e )
            {
                base.OnOverlayStylusDown( e );

                if ( Overlay.CurrentMode is InsertTextSpaceMode )
                {
                    InsertTextSpaceMode mode;
                    mode = ((InsertTextSpaceMode)Overlay.CurrentMode);
                    mode.Started = true;
                }
            }

            /// <summary>
            /// After Ended is set, restoring the previous mode lets StylusState_ModeChanging read
            /// the finished Start and End from this mode and apply the edit.
            /// </summary>
            protected override void OnOverlayStylusUp( StylusUpData e )
            {
                base.OnOverlayStylusUp( e );
                
                if ( Overlay.CurrentMode is InsertTextSpaceMode )
                {
                    InsertTextSpaceMode mode;
                    mode = ((InsertTextSpaceMode)Overlay.CurrentMode);
                   
                    mode.Ended = true;
                    StylusState.RestoreLastPermanentMode();
                }
            }

            protected override void OnOverlayModeChanging()
            {
                base.OnOverlayModeChanging ();
            }
        }

        // Ink Space picture
        // http://msdn.microsoft.com/library/default.asp?url=/library/en-us/tpcsdk/html/tpconInkSpaceInitialInkSpaceCoordinateSystem.asp
        private class InsertTextSpaceMode : StylusMode
        {
            /// <summary>
            /// True for inserting space inside a line; false for inserting or removing whole lines.
            /// </summary>
            private bool fHorizontal = true;
            /// <summary>
            /// Copied from the popup's Multiline flag; only when it is true can UpdateCursor switch
            /// to vertical.
            /// </summary>
            private bool fAllowVertical;
            /// <summary>
            /// Snapped start point in doodle pixels; Point.Empty means no valid start, and
            /// PaintDoodle then draws nothing.
            /// </summary>
            private Point fStart = Point.Empty;
            private Point fEnd = Point.Empty;
            private InkTextBoxPopup fPopup;
            private Pen fStartPen;
            /// <summary>
            /// Pixel baseline y of every ruled line in ascending order, filled by
            /// InsertSpace_Click. Both setters read fLines[0] or the last entry, so the list must
            /// not be empty when they run.
            /// </summary>
            private ArrayList fLines = new ArrayList();
            /// <summary>
            /// Pixel caret position of every character index in the formatter; the horizontal Start
            /// setter snaps to the nearest of these on the chosen line.
            /// </summary>
            private ArrayList fInsertionPoints = new ArrayList();
            private bool fStarted;
            private bool fEnded;
            /// <summary>
            /// Height in pixels of the preview band and marker above the baseline;
            /// InsertSpace_Click sets it to ascent plus descent.
            /// </summary>
            private int fAscent;

            public InsertTextSpaceMode( InkTextBoxPopup popup ): base( true )
            {
                // The dashed pen in the popup's text color draws the start marker in PaintDoodle.
                fPopup = popup;
                fStartPen = new Pen( fPopup.ForeColor );
                fStartPen.DashStyle = DashStyle.Dash;
            }

            public bool Horizontal
            {
                get
                {
                    return fHorizontal;
                }
                set
                {
                    fHorizontal = value;
                }
            }

            public bool AllowVertical
            {
                get
                {
                    return fAllowVertical;
                }
                set
                {
                    fAllowVertical = value;
                }
            }

            public Point Start
            {
                get
                {
                    return fStart;
                }
                set
                {
                    // Snaps the raw hover point before storing it. Horizontally, it first picks
                    // the nearest baseline at or below the point, or the last line when the point
                    // is below every line. Then it picks the insertion point on that baseline,
                    // within 5 pixels vertically, that is closest in x. If no insertion point lies
                    // on that line, start becomes Point.Empty.
                    Point start = value;
                    if ( start != Point.Empty )
                    {
                        if ( Horizontal )
                        {
                            // snap to line
                            int y;
                            y = (int)fLines[ fLines.Count - 1 ];
                            for ( int n = fLines.Count - 1; n >= 0; n-- )
                            {
                                if ( (int)fLines[n] < start.Y )
                                    break;
                                y = (int)fLines[n];
                            }
                            start.Y = y;

                            // snap to character in the line
                            Point insertionPoint;
                            insertionPoint = Point.Empty;
                            foreach ( Point point in fInsertionPoints )
                            {
                                if ( Math.Abs( point.Y - start.Y ) < 5 )
                                {
                                    if ( insertionPoint == Point.Empty ||
                                            Math.Abs( start.X - point.X ) < Math.Abs( start.X - insertionPoint.X ) )
                                        insertionPoint = point;
                                }
                            }

                            start = insertionPoint;
                        }
                        else
                        {
                           int y;
                            y = (int)fLines[0];
                            if ( fLines.Count > 1 )
                               y -= (int)fLines[1] - (int)fLines[0];
                            foreach ( int lineY in fLines )
                            {
                                if ( Math.Abs( start.Y - lineY ) < Math.Abs( start.Y - y ) )
                                    y = lineY;
                            }

                            start = new Point( 0, y );
                        }
                    }

                    // Only a real change resets End to the new start and repaints, so a stream of
                    // in-air packets that snap to the same point causes no redraws.
                    if ( start != fStart )
                    {
                        fStart = start;
                        fEnd = start;

                        fPopup.Doodle.Invalidate();
                    }
                }
            }

            public int Ascent
            {
                get
                {
                    return fAscent;
                }
                set
                {
                    fAscent = value;
                }
            }

            public Point End
            {
                get
                {
                    return fEnd;
                }
                set
                {
                    // Horizontally, End is pinned to the start's baseline and cannot lie left of
                    // the start. For example, start (120, 62) and a raw end of (80, 70) give (120,
                    // 62). Vertically, End snaps to the nearest line, including the virtual line
                    // above the first, with x set to 0, just as Start does.
                    Point end = value;
                    if ( Horizontal )
                    {
                        if ( end != Point.Empty )
                        {
                            end.Y = fStart.Y;
                            end.X = Math.Max( end.X, fStart.X );
                        }
                    }
                    else
                    {
                        int y;
                        y = (int)fLines[0];
                        if ( fLines.Count > 1 )
                            y -= (int)fLines[1] - (int)fLines[0];
                        foreach ( int lineY in fLines )
                        {
                            if ( Math.Abs( end.Y - lineY ) < Math.Abs( end.Y - y ) )
                                y = lineY;
                        }

                        end = new Point( 0, y );
                    }

                    // As in Start, the doodle is repainted only when the snapped value actually
                    // changes.
                    if ( end != fEnd )
                    {
                        fEnd = end;

                        fPopup.Doodle.Invalidate();
                    }
                }
            }

            public bool Started
            {
                get
                {
                    return fStarted;
                }
                set
                {
                    fStarted = value;
                }
            }

            public bool Ended
            {
                get
                {
                    return fEnded;
                }
                set
                {
                    fEnded = value;
                }
            }

            public ArrayList Lines
            {
                get
                {
                    return fLines;
                }
            }

            public ArrayList InsertionPoints
            {
                get
                {
                    return fInsertionPoints;
                }
            }

            /// <summary>
            /// Stored positions are pixels, and each shape is passed through PixelToInkSpace before
            /// it is drawn on e.Graphics. The horizontal preview is a translucent band from start
            /// to end plus a dashed vertical marker at the start. The vertical preview is a band
            /// across the popup between the two lines plus a dashed horizontal line at the start.
            /// </summary>
            public void PaintDoodle( PaintEventArgs e )
            {
                if ( fStart != Point.Empty )
                {
                    if ( Horizontal )
                    {
                        if ( fEnd != Point.Empty && fEnd.X > fStart.X )
                        {
                            Color color = Color.FromKnownColor( KnownColor.InactiveCaption );
                            Rectangle backRect;
                            // The band rises Ascent pixels above the baseline. For example, start
                            // (100, 62), end (160, 62) and ascent 28 give the rectangle (100, 34,
                            // 60, 28).
                            backRect = new Rectangle( fStart.X, fStart.Y - fAscent, fEnd.X - fStart.X, fAscent );
                            using ( Brush brush = new SolidBrush( Color.FromArgb( 150, color ) ) )
                            {
                                e.Graphics.FillRectangle( brush, 
                                    fPopup.Doodle.Overlay.PixelToInkSpace( backRect ) );
                            }
                        }
                        
                        Point begin, other;
                        begin = fPopup.Doodle.Overlay.PixelToInkSpace( fStart );
                        other = new Point( fStart.X, fStart.Y - fAscent );
                        other = fPopup.Doodle.Overlay.PixelToInkSpace( other );
                        e.Graphics.DrawLine( fStartPen, begin, other );
                    }
                    else
                    {
                        if ( fEnd != Point.Empty )
                        {
                            Color color = Color.FromKnownColor( KnownColor.InactiveCaption );
                            Rectangle backRect;
                            // The band spans the popup width with a 5-pixel margin on each side.
                            // For example, start y 62, end y 126 and width 600 give (5, 62, 590,
                            // 64); Min and Abs also cover an upward drag.
                            backRect = new Rectangle( 5,
                                Math.Min( fStart.Y, fEnd.Y ),
                                fPopup.Width - 10,
                                Math.Abs( fEnd.Y - fStart.Y ) );
                            using ( Brush brush = new SolidBrush( Color.FromArgb( 150, color ) ) )
                            {
                                e.Graphics.FillRectangle( brush, 
                                    fPopup.Doodle.Overlay.PixelToInkSpace( backRect ) );
                            }
                        }

		                Point left, right;
                        left = fPopup.Doodle.Overlay.PixelToInkSpace( new Point( 5, fStart.Y ) );
		                right = fPopup.Doodle.Overlay.PixelToInkSpace( new Point( fPopup.Width - 5, fStart.Y ) );
		                e.Graphics.DrawLine( fStartPen, left, right );
                    }
                }
            }
        }

        /// <summary>
        /// Character index range in the formatter text marked by a scratch-out. MergeText treats
        /// Start as inclusive and End as exclusive.
        /// </summary>
        private class Selection
        {
            private int fStart;
            private int fEnd;

            public Selection( int start, int end )
            {
                fStart = start;
                fEnd = end;
            }

            public int Start
            {
                get
                {
                    return fStart;
                }
            }

            public int End
            {
                get
                {
                    return fEnd;
                }
            }
        }

        /// <summary>
        /// Ticks every 50 ms on the form's thread, because SynchronizingObject is the form; it
        /// drives the fade-in and fade-out.
        /// </summary>
        private Timer                       fFadeTimer;
        [ThreadStatic]
        private static ThreadPriority       sPriority;
        /// <summary>
        /// Pixel ascent of the popup font from GetTextMetrics in ShowPopup.
        /// </summary>
        private float                       fAscent;
        /// <summary>
        /// Pixel descent, raised to at least a third of the ascent so ink below the baseline has
        /// room.
        /// </summary>
        private float                       fDescent;
        private float                       fLineHeight;
        /// <summary>
        /// A third of the line height; used as the top margin and as the gap between ruled lines,
        /// so the line pitch is fLineHeight + fPadHeight.
        /// </summary>
        private float                       fPadHeight;
        /// <summary>
        /// Ink view scale chosen so 500 ink units display as one line height in pixels; it is also
        /// passed to every formatter call.
        /// </summary>
        private float                       fScale;
        /// <summary>
        /// Ruled line count including lines scrolled out of view; Scroll keeps fFirstVisibleLine +
        /// fVisibleLines &lt;= fTotalLines.
        /// </summary>
        private int                         fTotalLines         = 1;
        private int                         fVisibleLines       = 1;
        private int                         fFirstVisibleLine;
        private bool                        fMultiline;
        /// <summary>
        /// Starts true so the fade timer does not fade the popup before any range event arrives.
        /// </summary>
        private bool                        fStylusInRange      = true;
        /// <summary>
        /// Forces the first fade tick to bring the popup up to full opacity whatever the stylus is
        /// doing.
        /// </summary>
        private bool                        fStarting;
        /// <summary>
        /// Set by every stroke or layout edit; MergeText does nothing while it is false.
        /// </summary>
        private bool                        fModified;
        /// <summary>
        /// The popup's content: it is set by the owner before showing and rebuilt by MergeText on
        /// hide.
        /// </summary>
        private InkString                   fInkString          = InkString.Empty;
        /// <summary>
        /// Layout lines from the last fFormatter.Format call; every point-to-index and
        /// index-to-point conversion uses them.
        /// </summary>
        private ArrayList                   fLines              = new ArrayList();
        /// <summary>
        /// Pending scratch-out selections. They are painted over in the background color, skipped
        /// by MergeText, and cleared by Format because reformatting changes the indexes.
        /// </summary>
        private ArrayList                   fDeleteList         = new ArrayList();
        /// <summary>
        /// Ink-space vertical band for the current stroke; a height of 0 means no clipping.
        /// </summary>
        private Rectangle                   fClipRectangle      = Rectangle.Empty;
        /// <summary>
        /// Converts y between ink space and pixels for the plugin callbacks; it is built in
        /// OnHandleCreated from the doodle's device context.
        /// </summary>
        private PixelMapY                   fPixelMapY;
        private ScrollDoodle                fDoodle;
        /// <summary>
        /// Editable text for the current session; it is rebuilt from fInkString in ShowPopup and
        /// InsertSpace_Click.
        /// </summary>
        private InkTextFormatter            fFormatter;
        private Rectangle                   fBoundingBox;
        private IContainer components;
        private Control                     fFocusControl;
        /// <summary>
        /// Window shape built in InkTextBoxPopup_SizeChanged; fDrawPath is the matching outline
        /// drawn in Doodle_Paint.
        /// </summary>
        private GraphicsPath                fRegionPath;
        private GraphicsPath                fDrawPath;
        private StylusMode                  fStylusMode;
        /// <summary>
        /// The doodle's own pen mode, captured in the constructor. StylusMode hands back this
        /// object whenever any PenMode is assigned, so the ink color that Format sets on it
        /// persists.
        /// </summary>
        private StylusMode                  fPenMode;
        /// <summary>
        /// The owner's stylus state; MouseMode_Click switches it to a MouseMode.
        /// </summary>
        private StylusState                 fParentStylusState;
        private Panel                       fUpPanel;
        private Panel                       fDownPanel;
        private Panel                       fInsertSpace;
        private Panel                       fMouseMode;
        private Panel                       fClosePanel;
        private RecognizerContext           fContext;
        /// <summary>
        /// Latest background recognition result, stored by RecognizerContext_Recognition and read
        /// by MergeText.
        /// </summary>
        private RecognitionResult           fResults;

        /// <summary>
        /// Per-thread number of visible popups; the first one shown plays the wire-rectangle
        /// animation.
        /// </summary>
        [ThreadStatic]
        private static int                  sPopupCount;
        /// <summary>
        /// Popup most recently shown on this thread; it is dimmed when another popup appears.
        /// </summary>
        [ThreadStatic]
        private static InkTextBoxPopup      sLastPopup;
        /// <summary>
        /// 200 ms UI timer that delays recognition until stroke edits pause.
        /// </summary>
        private System.Windows.Forms.Timer  fRecoTimer;
        /// <summary>
        /// fRecoStarted numbers the latest background request and fRecoFinished records the highest
        /// number whose result was stored; MergeText waits while fRecoStarted is greater than
        /// fRecoFinished.
        /// </summary>
        private int                         fRecoStarted;
        private int                         fRecoFinished;
        private ToolTip                     fToolTip;

        /// <summary>
        /// Corner radius of the window shape, and also the number of animation steps in
        /// DrawWireRects.
        /// </summary>
        private const int                   CornerSize          = 20;
        /// <summary>
        /// Recognition text of ink words created by InsertSpace; Format does not paste these words
        /// back onto the doodle.
        /// </summary>
        private const string                SpacePlaceholder    = "_space_";

        /// <summary>
        /// InitializeComponent must run first because it creates the panels and the doodle used
        /// here. The pen mode is saved before anything can replace it. Inserting this form at
        /// position 0 of the sync plugin collection means the packet clipping below runs before the
        /// other sync plugins see the data.
        /// </summary>
        public InkTextBoxPopup()
        {
            InitializeComponent();

            fInsertSpace.Tag = Images.InsertSpace;
            fMouseMode.Tag = Images.Mouse;
            fClosePanel.Tag = Images.Close;
            fUpPanel.Tag = Images.UpArrow;
            fDownPanel.Tag = Images.DownArrow;

            fPenMode = fDoodle.StylusMode;
            fStylusMode = fPenMode;

            fDoodle.StylusState.ModeChanged += new EventHandler(StylusState_ModeChanged);
            fDoodle.StylusState.ModeChanging += new EventHandler(StylusState_ModeChanging);
            fDoodle.Overlay.StylusOutOfRange += new StylusOutOfRangeEventHandler(Doodle_StylusOutOfRange);
            fDoodle.Overlay.StylusInRange += new StylusInRangeEventHandler(Doodle_StylusInRange);
            fDoodle.Overlay.RealTimeStylus.SyncPluginCollection.Insert( 0, this );
        }

        /// <summary>
        /// fPixelMapY needs a device context from the doodle, so it is built once the window handle
        /// exists; the stylus plugin callbacks depend on it.
        /// </summary>
        protected override void OnHandleCreated( EventArgs e )
        {
            base.OnHandleCreated (e);
            using ( Graphics g = Graphics.FromHwnd( Doodle.Handle ) )
            {
                fPixelMapY = new PixelMapY( g );
            }
        }

        protected override void Dispose( bool disposing )
        {
            if ( disposing )
            {
                if ( components != null ) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        protected override CreateParams CreateParams
        {
            get 
            {
                CreateParams cp = base.CreateParams;
                cp.ExStyle |= 0x00000008; // WS_EX_TOPMOST
                return cp;
            }
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Designer-built layout. The popup starts with opacity 0, no border and no taskbar entry,
        /// and the fade timer later raises the opacity. InkTextBoxPopup_SizeChanged moves the
        /// panels, so the locations set here only last until the first resize.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.fFadeTimer = new System.Timers.Timer();
            this.fDoodle = new ScrollDoodle();
            this.fUpPanel = new System.Windows.Forms.Panel();
            this.fDownPanel = new System.Windows.Forms.Panel();
            this.fInsertSpace = new System.Windows.Forms.Panel();
            this.fMouseMode = new System.Windows.Forms.Panel();
            this.fClosePanel = new System.Windows.Forms.Panel();
            this.fRecoTimer = new System.Windows.Forms.Timer(this.components);
            this.fToolTip = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.fFadeTimer)).BeginInit();
            this.SuspendLayout();
            // 
            // fFadeTimer
            // 
            this.fFadeTimer.Interval = 50;
            this.fFadeTimer.SynchronizingObject = this;
            this.fFadeTimer.Elapsed += new System.Timers.ElapsedEventHandler(this.FadeTimer_Elapsed);
            // 
            // fDoodle
            // 
            this.fDoodle.AllowDrop = true;
            this.fDoodle.BackColor = System.Drawing.Color.White;
            this.fDoodle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.fDoodle.HideSelection = false;
            this.fDoodle.Location = new System.Drawing.Point(0, 0);
            this.fDoodle.Name = "fDoodle";
            this.fDoodle.Size = new System.Drawing.Size(600, 184);
            this.fDoodle.TabIndex = 1;
            this.fDoodle.Text = "fDoodle";
            this.fDoodle.StrokesDeleting += new StrokeSelectionEventHandler(this.Doodle_StrokesDeleting);
            this.fDoodle.StrokesAdded += new StrokeSelectionEventHandler(this.Doodle_StrokesAdded);
            this.fDoodle.StrokesMoved += new StrokeSelectionEventHandler(this.Doodle_StrokesMoved);
            this.fDoodle.StrokesMoving += new StrokeSelectionEventHandler(this.Doodle_StrokesMoving);
            this.fDoodle.Paint += new System.Windows.Forms.PaintEventHandler(this.Doodle_Paint);
            this.fDoodle.ApplicationGesture += new Garviria.Ink.ApplicationGestureEventHandler(this.Doodle_ApplicationGesture);
            // 
            // fUpPanel
            // 
            this.fUpPanel.BackColor = System.Drawing.Color.White;
            this.fUpPanel.Location = new System.Drawing.Point(512, 16);
            this.fUpPanel.Name = "fUpPanel";
            this.fUpPanel.Size = new System.Drawing.Size(20, 20);
            this.fUpPanel.TabIndex = 2;
            this.fUpPanel.Click += new System.EventHandler(this.UpPanel_Click);
            this.fUpPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
            // 
            // fDownPanel
            // 
            this.fDownPanel.BackColor = System.Drawing.Color.White;
            this.fDownPanel.Location = new System.Drawing.Point(520, 56);
            this.fDownPanel.Name = "fDownPanel";
            this.fDownPanel.Size = new System.Drawing.Size(20, 20);
            this.fDownPanel.TabIndex = 3;
            this.fDownPanel.Click += new System.EventHandler(this.DownPanel_Click);
            this.fDownPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
            // 
            // fInsertSpace
            // 
            this.fInsertSpace.BackColor = System.Drawing.Color.Transparent;
            this.fInsertSpace.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fInsertSpace.ForeColor = System.Drawing.Color.Blue;
            this.fInsertSpace.Location = new System.Drawing.Point(450, 56);
            this.fInsertSpace.Name = "fInsertSpace";
            this.fInsertSpace.Size = new System.Drawing.Size(20, 20);
            this.fInsertSpace.TabIndex = 4;
            this.fToolTip.SetToolTip(this.fInsertSpace, "Insert space");
            this.fInsertSpace.Click += new System.EventHandler(this.InsertSpace_Click);
            this.fInsertSpace.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
            this.fInsertSpace.MouseEnter += new System.EventHandler(this.Panel_MouseEnter);
            this.fInsertSpace.MouseLeave += new System.EventHandler(this.Panel_MouseLeave);
            // 
            // fMouseMode
            // 
            this.fMouseMode.BackColor = System.Drawing.Color.Transparent;
            this.fMouseMode.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fMouseMode.ForeColor = System.Drawing.Color.Blue;
            this.fMouseMode.Location = new System.Drawing.Point(390, 56);
            this.fMouseMode.Name = "fMouseMode";
            this.fMouseMode.Size = new System.Drawing.Size(20, 20);
            this.fMouseMode.TabIndex = 4;
            this.fToolTip.SetToolTip(this.fMouseMode, "Mouse mode");
            this.fMouseMode.Click += new System.EventHandler(this.MouseMode_Click);
            this.fMouseMode.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
            this.fMouseMode.MouseEnter += new System.EventHandler(this.Panel_MouseEnter);
            this.fMouseMode.MouseLeave += new System.EventHandler(this.Panel_MouseLeave);
            // 
            // fClosePanel
            // 
            this.fClosePanel.BackColor = System.Drawing.Color.Transparent;
            this.fClosePanel.Cursor = System.Windows.Forms.Cursors.Hand;
            this.fClosePanel.ForeColor = System.Drawing.Color.Blue;
            this.fClosePanel.Location = new System.Drawing.Point(390, 56);
            this.fClosePanel.Name = "fClosePanel";
            this.fClosePanel.Size = new System.Drawing.Size(20, 20);
            this.fClosePanel.TabIndex = 4;
            this.fToolTip.SetToolTip(this.fClosePanel, "Close");
            this.fClosePanel.Click += new System.EventHandler(this.Close_Click);
            this.fClosePanel.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
            this.fClosePanel.MouseEnter += new System.EventHandler(this.Panel_MouseEnter);
            this.fClosePanel.MouseLeave += new System.EventHandler(this.Panel_MouseLeave);
            // 
            // fRecoTimer
            // 
            this.fRecoTimer.Interval = 200;
            this.fRecoTimer.Tick += new System.EventHandler(this.RecoTimer_Tick);
            // 
            // fToolTip
            // 
            this.fToolTip.ShowAlways = true;
            // 
            // InkTextBoxPopup
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(600, 184);
            this.ControlBox = false;
            this.Controls.Add(this.fUpPanel);
            this.Controls.Add(this.fDownPanel);
            this.Controls.Add(this.fInsertSpace);
            this.Controls.Add(this.fMouseMode);
            this.Controls.Add(this.fClosePanel);
            this.Controls.Add(this.fDoodle);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "InkTextBoxPopup";
            this.Opacity = 0;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "InkTextBoxPopup";
            this.SizeChanged += new System.EventHandler(this.InkTextBoxPopup_SizeChanged);
            ((System.ComponentModel.ISupportInitialize)(this.fFadeTimer)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Prepares and shows the popup over parent. It needs a RecognizerContext assigned first,
        /// and the owner should set InkString, Multiline and ForeColor beforehand because layout
        /// reads them here.
        /// </summary>
        public void ShowPopup( Control parent, StylusState stylusState )
        {
			if ( RecognizerContext == null )
			{
				throw new InvalidOperationException( "Cannot use InkTextBoxPopup on systems without recognizers." );
			}

			fParentStylusState = stylusState;

            fFocusControl = parent;
            // Focus stays with the parent control; the popup itself never takes activation (see
            // WndProc).
            if ( ! fFocusControl.ContainsFocus )
            {
                fFocusControl.Focus();
            }
            // Losing focus in the parent hides the popup; OnVisibleChanged removes this handler
            // again on hide.
            fFocusControl.Leave += new EventHandler(LooseFocus);

            // Font metrics come from GDI on a screen DC. The created font is selected only for the
            // measurement, then swapped back out and deleted.
            using ( Graphics g = Graphics.FromHwnd( IntPtr.Zero ) )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );
                Win32.TEXTMETRIC tm;
                tm = new Win32.TEXTMETRIC();
                Win32.GetTextMetrics( dc, ref tm );

                fAscent = tm.tmAscent;
                // For example, ascent 12 and descent 3 give max(3, 4) = 4.
                fDescent = Math.Max( tm.tmDescent, fAscent / 3f );

                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }

            // With ascent 12 and descent 4, the line height is 16 and the pad is about 5.33
            // pixels.
            fLineHeight = fAscent + fDescent;
            fPadHeight = fLineHeight / 3f;

            RtsOverlay overlay;
            overlay = fDoodle.Overlay;

            // The transform is reset to identity first, so PixelToInkSpace measures the line
            // height unscaled before fScale is derived from it and applied.
            Matrix matrix;
            matrix = overlay.ViewTransform;
            matrix.Reset();
            overlay.ViewTransform = matrix;

            Size PixelSize;
            PixelSize = fDoodle.PixelToInkSpace( new Size( 0, (int)Math.Round( fLineHeight ) ) );
            fScale = PixelSize.Height / 500f;

            matrix.Scale( fScale, fScale );
            
            overlay.ViewTransform = matrix;

            int height;
            // One line plus a pad above and below: 16 + 2 * 5.33 rounds up to 27 pixels.
            height = (int)Math.Ceiling( fLineHeight + fPadHeight * 2 );

            int width;
            width = this.Width;

            Point location;
            location = parent.PointToScreen( new Point( 0, 0 ) );
            // The width is clipped at the right edge of the working area. If that leaves less than
            // 3/4 of the designed width, the popup moves left by as much as the left edge allows.
            // For example, with width 600, parent x 1700 and right edge 1920, the width drops to
            // 220, which is under 450, so extra = min(380, 1700) = 380, giving x 1320 and width
            // 600.
            if ( location.X + width > Screen.FromPoint( location ).WorkingArea.Right )
            {
                width = Screen.FromPoint( location ).WorkingArea.Right - location.X;
            }
            if ( width < this.Width * 3 / 4 )
            {
                int extra;
                extra = Math.Min( this.Width - width,
                    location.X - Screen.FromPoint( location ).WorkingArea.Left );
                location.X -= extra;
                width += extra;
            }

            fFormatter = new InkTextFormatter( fInkString, ForeColor, true );

            // Bounds are set before Format because Format lays text out in ClientRectangle and may
            // change Height.
            Bounds = new Rectangle( location.X, 0, width, height );
            
            Format();

            // After Format has fixed the height, the popup is centered vertically on the parent
            // and then pushed back inside the working area.
            location.Y -= ( Height - parent.Height ) / 2;
            if ( location.Y < Screen.FromPoint( Location ).WorkingArea.Top )
            {
                location.Y = Screen.FromPoint( Location ).WorkingArea.Top;
            }
            else if ( location.Y + Height > Screen.FromPoint( Location ).WorkingArea.Bottom )
            {
                location.Y = Screen.FromPoint( Location ).WorkingArea.Bottom - Height;
            }
            Location = new Point( Location.X, location.Y );

            // Recognition numbering restarts for the new session.
            fRecoStarted = 0;
            fRecoFinished = 0;

            Win32.ShowWindow( Handle, 8 ); // SW_SHOWNA
            // The recognizer works on the doodle's strokes, which Format has just refilled with
            // the existing ink words.
            RecognizerContext.Strokes = fDoodle.Ink.Strokes;
            RecognizerContext.RecognitionWithAlternates += new RecognizerContextRecognitionWithAlternatesEventHandler( this.RecognizerContext_Recognition );
        }
        
        public InkString InkString
        {
            get
            {
                return fInkString;
            }
            set
            {
                // A newly assigned string counts as unmodified, so hiding without edits leaves it
                // as given.
                fInkString = value;
                Modified = false;
            }
        }

        public bool Modified
        {
            get
            {
                return fModified;
            }
            set
            {
                fModified = value;
            }
        }

        public bool Multiline
        {
            get
            {
                return fMultiline;
            }
            set
            {
                fMultiline = value;
            }
        }

        public StylusMode StylusMode
        {
            get
            {
                return fStylusMode;
            }
            // Any PenMode request maps to the saved fPenMode instance, which keeps the color that
            // Format applies; other modes are used as given.
            set
            {
                if ( value is PenMode )
                {
                    fStylusMode = fPenMode;
                }
                else
                {
                    fStylusMode = value;
                }
                fDoodle.StylusMode = fStylusMode;
            }
        }

        public RecognizerContext RecognizerContext
        {
            get
            {
                return fContext;
            }
            set
            {
                fContext = value;
            }
        }

        internal Doodle Doodle
        {
            get
            {
                return fDoodle;
            }
        }

        /// <summary>
        /// On show, the first popup on the thread animates from the parent, saves the thread
        /// priority and starts almost transparent. A later popup starts at 0.8 opacity and dims the
        /// previous one to 0.05. The fade timer then runs. On hide, edits are merged, the priority
        /// is restored when no popup remains visible, and the recognition and focus handlers are
        /// detached.
        /// </summary>
        protected override void OnVisibleChanged( EventArgs e )
        {
            if ( Visible )
            {
                if ( sPopupCount++ == 0 )
                {
                    DrawWireRects( fFocusControl.RectangleToScreen( fFocusControl.ClientRectangle ), Bounds );

                    sPriority = Thread.CurrentThread.Priority;
                    Opacity = .05;
                }
                else
                {
                    Opacity = .8;
                    sLastPopup.Opacity = .05;
                }
                sLastPopup = this;
                fStarting = true;
                fStylusInRange = true;
                fFadeTimer.Enabled = true;
            }
            else if ( ! Visible )
            {
                MergeText();

                if ( --sPopupCount == 0 )
                {
                    Thread.CurrentThread.Priority = sPriority;
                }
                RecognizerContext.RecognitionWithAlternates -= new RecognizerContextRecognitionWithAlternatesEventHandler( this.RecognizerContext_Recognition );

                fFocusControl.Leave -= new EventHandler(LooseFocus);
            }
            
            base.OnVisibleChanged (e);
        }

        /// <summary>
        /// The popup counts as in use while the stylus is in range, while the cursor is over a
        /// visible child control other than the last one in the collection, or while the doodle has
        /// mouse capture. In use or still starting, it jumps straight to 0.8, since any opacity
        /// plus 0.8 is capped there. Otherwise it loses 0.1 every 50 ms, so from 0.8 it hides after
        /// about eight ticks.
        /// </summary>
        private void FadeTimer_Elapsed( object sender, ElapsedEventArgs e )
        {
            bool inside;
            inside = fStylusInRange;
            if ( ! inside )
            {
                for ( int i = 0; i < Controls.Count - 1; i++ )
                {
                    Control control;
                    control = Controls[ i ];
                    if ( control.Visible )
                    {
                        if ( RectangleToScreen( control.Bounds ).Contains( Cursor.Position ) )
                        {
                            inside = true;
                        }
                    }
                }
            }

            if ( fStarting || inside || fDoodle.Capture )
            {
                double newOpacity;
                newOpacity = Opacity + .8;
                if ( newOpacity >= .8 )
                {
                    newOpacity = .8;
                    fStarting = false;
                }
                Opacity = newOpacity;
            }
            else
            {
                Opacity -= .1;
                if ( Opacity <= .01 )
                {
                    fFadeTimer.Enabled = false;
                    Hide();
                }
            }
        }

        /// <summary>
        /// The two range handlers only record whether the stylus is near; FadeTimer_Elapsed reads
        /// the flag.
        /// </summary>
        private void Doodle_StylusOutOfRange( object sender, StylusOutOfRangeData e )
        {
            fStylusInRange = false;
        }

        private void Doodle_StylusInRange( object sender, StylusInRangeData e )
        {
            fStylusInRange = true;
        }

        /// <summary>
        /// Only a strong-confidence scratch-out counts; its strokes' bounding box decides which
        /// characters are marked for deletion.
        /// </summary>
        private void Doodle_ApplicationGesture( object sender, ApplicationGestureEventArgs e )
        {
            if ( e.Confidence == Microsoft.Ink.RecognitionConfidence.Strong && e.Gesture == Microsoft.Ink.ApplicationGesture.Scratchout )
            {
                Scratchout( e.Strokes.GetBoundingBox() );
            }
        }
        
        /// <summary>
        /// Paints the rounded outline, the formatted text shifted up by the scroll offset, the
        /// background-colored boxes that hide scratched-out text, and the dotted ruled lines for
        /// the visible lines.
        /// </summary>
        private void Doodle_Paint( object sender, PaintEventArgs e )
        {
            base.OnPaint (e);

            e.Graphics.SmoothingMode = SmoothingMode.HighQuality;
            if ( fDrawPath != null )
            {
                e.Graphics.DrawPath( new Pen( ForeColor ), fDrawPath );
            }

            IntPtr dc;
            dc = e.Graphics.GetHdc();
            IntPtr oldFont;
            oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );

            RectangleF bounds;
            bounds = new RectangleF( 10f, fPadHeight - ( fAscent + fDescent + fPadHeight ) * fFirstVisibleLine, float.MaxValue, float.MaxValue );
            fFormatter.Draw( dc, fLines, bounds, fScale, 3, fAscent, fDescent, fPadHeight, StringAlignment.Near,
                e.ClipRectangle, 0, 0, false );

            ArrayList boxes;
            boxes = new ArrayList();
            // Deletion boxes are computed while the font is selected into the held HDC, then
            // filled only after ReleaseHdc, because GDI+ drawing on e.Graphics cannot be mixed
            // with an open HDC.
            foreach ( Selection selection in fDeleteList )
            {
                Point begin;
                begin = Point.Round( fFormatter.GetIndexPoint( dc, fLines, bounds, fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, selection.Start ) );

                Point end;
                end = Point.Round( fFormatter.GetIndexPoint( dc, fLines, bounds, fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, selection.End ) );

                // Each box starts half a pad above the ascent and is one full pitch tall, so it
                // covers the glyphs and half the gap on each side.
                boxes.Add( new Rectangle( begin.X, (int)Math.Round( begin.Y - fAscent - fPadHeight / 2 ),
                    end.X - begin.X, (int)Math.Round( fAscent + fDescent + fPadHeight ) ) );
            }

            Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

            e.Graphics.ReleaseHdc( dc );

            using ( Brush br = new SolidBrush( BackColor ) )
            {
                foreach ( Rectangle box in boxes )
                {
                    e.Graphics.FillRectangle( br, box );
                }
            }

            e.Graphics.SmoothingMode = SmoothingMode.None;

            using ( Pen pen = new Pen( ForeColor ) )
            {
                pen.DashStyle = DashStyle.Dot;
                {
                    // Baselines sit at pad + ascent + pitch * n; for n = 1 that is 5.33 + 12 +
                    // 21.33, which rounds to 39. Lines stop CornerSize pixels from the right edge
                    // so they clear the buttons.
                    for ( int n = 0; n < fVisibleLines; n++ )
                    {
                        int lineY;
                        lineY = (int)Math.Round( fPadHeight + fAscent +
                            ( fAscent + fDescent + fPadHeight ) * n );
                        e.Graphics.DrawLine( pen, 10, lineY, Width - CornerSize, lineY );
                    }
                }
            }
        }

        /// <summary>
        /// Answering MA_NOACTIVATE means a click in the popup does not activate it, so keyboard
        /// focus stays in the parent control, which is refocused first if needed.
        /// </summary>
        protected override void WndProc( ref Message m )
        {
            base.WndProc (ref m);
            if ( m.Msg == MouseMessages.WM_MOUSEACTIVATE )
            {
                if ( ! fFocusControl.ContainsFocus )
                {
                    fFocusControl.Focus();
                }
                m.Result = (IntPtr)MouseActivate.MA_NOACTIVATE;
            }
        }

        /// <summary>
        /// Rebuilds the clipping region and the drawn outline for the new size, and pins the
        /// buttons to the corners. Close is at the top right, up and down are beside the right
        /// edge, and insert-space and mouse mode are at the bottom right.
        /// </summary>
        private void InkTextBoxPopup_SizeChanged( object sender, EventArgs e )
        {
            fRegionPath = new GraphicsPath();
            fDrawPath = new GraphicsPath();

            fRegionPath.AddArc( Width - CornerSize - 1, - 1, 21, 21, 270, 90 );
            fRegionPath.AddArc( Width - CornerSize - 1, Height - CornerSize - 1, 21, 21, 0, 90 );
            fRegionPath.AddArc( - 1, Height - CornerSize, CornerSize, CornerSize, 90, 90 );
            fRegionPath.AddArc( - 1, - 1, CornerSize, CornerSize, 180, 90 );
            fRegionPath.CloseFigure();
            Region region;
            region = new Region( fRegionPath );

            fDrawPath.AddArc( Width - CornerSize - 1, 0, CornerSize, CornerSize, 270, 90 );
            fDrawPath.AddArc( Width - CornerSize - 1, Height - CornerSize - 1, CornerSize, CornerSize, 0, 90 );
            fDrawPath.AddArc( 0, Height - CornerSize - 1, CornerSize, CornerSize, 90, 90 );
            fDrawPath.AddArc( 0, 0, CornerSize, CornerSize, 180, 90 );
            fDrawPath.CloseFigure();

            fClosePanel.Location = new Point( Width - 24, 4 );
		    fInsertSpace.Location = new Point( Width - 24, Height - 24 );
		    fMouseMode.Location = new Point( Width - 44, Height - 24 );
            fUpPanel.Location = new Point( Width - 24, 24 );
            fDownPanel.Location = new Point( Width - 24, Height - 44 );
            
            Region = region;
        }

        /// <summary>
        /// Any running background recognition is stopped, the recognizer gets the new strokes, and
        /// the debounce timer restarts. A line is added when the strokes reach near the right edge,
        /// or, in multiline mode, wherever they are written, provided they lie on the last visible
        /// line and no lines are hidden below it.
        /// </summary>
        private void Doodle_StrokesAdded( object sender, StrokeSelectionEventArgs e )
        {
            RecognizerContext.StopBackgroundRecognition();
            RecognizerContext.Strokes.Add( e.Selection.GetStrokes() );
            fRecoTimer.Start();
            Modified = true;

            Rectangle bounds;
            bounds = fDoodle.InkSpaceToPixel( e.Selection.GetStrokes().GetBoundingBox() );
            int extra;
            // Margin of 3000 ink units in pixels. For example, with Width 600, a right edge of 400
            // (more than 360) and an extra of 250, 400 + 250 > 600, so the line is added.
            extra = fDoodle.InkSpaceToPixelX( 3000 );
            if ( bounds.Right > Width * 3 / 5 && bounds.Right + extra > Width &&
                    GetLineOf( ( bounds.Top + bounds.Bottom ) / 2 ) >= fVisibleLines - 1 &&
                    fFirstVisibleLine + fVisibleLines >= fTotalLines )
            {
                Expand();
            }
            else if ( fMultiline && GetLineOf( ( bounds.Top + bounds.Bottom ) / 2 ) >= fVisibleLines - 1 &&
                    fFirstVisibleLine + fVisibleLines >= fTotalLines )
            {
                Expand();
            }
        }

        private void Doodle_StrokesDeleting( object sender, StrokeSelectionEventArgs e )
        {
            RecognizerContext.StopBackgroundRecognition();
            RecognizerContext.Strokes.Remove( e.Selection.GetStrokes() );
            fRecoTimer.Start();
            Modified = true;
        }

        /// <summary>
        /// A move removes the strokes from the recognizer here and adds them back in
        /// Doodle_StrokesMoved, so recognition sees the new positions; only the second step
        /// restarts the timer.
        /// </summary>
        private void Doodle_StrokesMoving( object sender, StrokeSelectionEventArgs e )
        {
            RecognizerContext.StopBackgroundRecognition();
            RecognizerContext.Strokes.Remove( e.Selection.GetStrokes() );
            Modified = true;
        }

        private void Doodle_StrokesMoved( object sender, StrokeSelectionEventArgs e )
        {
            RecognizerContext.Strokes.Add( e.Selection.GetStrokes() );
            fRecoTimer.Start();
            Modified = true;
        }

        /// <summary>
        /// Adds count lines; a count of zero or less adds none.
        /// </summary>
        private void Expand( int count ) // add count
        {
            while ( --count >= 0 )
            {
                Expand();
            }
        }

        /// <summary>
        /// Adds one ruled line. If the taller window still fits above the bottom of the working
        /// area it grows and shows one more line; otherwise only the down arrow appears and the new
        /// line is reached by scrolling. For example, 2 lines at pitch 21.33 plus a pad of 5.33
        /// give a height of 48.
        /// </summary>
        private void Expand()
        {
            new InkTextLine( 0, 0, 0, 0, 0, 0 );
            fTotalLines++;

            int height;
            height = (int)Math.Ceiling( ( fLineHeight + fPadHeight ) * fTotalLines + fPadHeight );

            if ( Location.Y + height > Screen.FromPoint( Location ).WorkingArea.Bottom )
            {
                fDownPanel.Visible = true;
            }
            else
            {
                Height = height;
                fVisibleLines++;
            }
        }

        private int GetLineOf( int y )
        {
            return (int)( y / ( fLineHeight + fPadHeight ) );
        }

        private void UpPanel_Click( object sender, EventArgs e )
        {
            Scroll( -1 );
        }

        private void DownPanel_Click( object sender, EventArgs e )
        {
            Scroll( 1 );
        }

        /// <summary>
        /// Scrolls only when the new first line keeps the visible window inside 0 to fTotalLines,
        /// then updates both arrow buttons and the ink view offset.
        /// </summary>
        private void Scroll( int lines )
        {
            if ( fFirstVisibleLine + lines >= 0 &&
                    fFirstVisibleLine + lines + fVisibleLines <= fTotalLines )
            {
                fFirstVisibleLine += lines;
                fUpPanel.Visible = fFirstVisibleLine > 0;
                fDownPanel.Visible = fFirstVisibleLine + fVisibleLines < fTotalLines;
	            RtsOverlay overlay;
                overlay = fDoodle.Overlay;

                Size p2i;
	            // The scroll distance is the pixel height of the lines above the first visible
	            // one, converted to ink space.
	            p2i = overlay.PixelToInkSpace( new Size( 0, (int)( ( fLineHeight + fPadHeight ) * fFirstVisibleLine ) ) );

                Matrix viewTransform;
                viewTransform = overlay.ViewTransform;
		        // The appended translation cancels the current vertical offset so scrolls do not
		        // pile up; the prepended one then applies the new offset for the first visible
		        // line.
		        viewTransform.Translate( 0 , - viewTransform.OffsetY, MatrixOrder.Append );
                viewTransform.Translate( 0 , - p2i.Height, MatrixOrder.Prepend );
		        overlay.ViewTransform = viewTransform;

		        fDoodle.Invalidate();
            }
        }
        
        /// <summary>
        /// Inserts a blank ink word at the caret nearest start so later text moves right by about
        /// width pixels. Start is a point in the unscrolled layout. The word is a single flat
        /// stroke of width minus one space width, at least 1 pixel, tagged with SpacePlaceholder;
        /// the leading space in the inserted text supplies the rest. For example, a 60-pixel drag
        /// with a 4-pixel space gives a 56-pixel stroke.
        /// </summary>
        private void InsertSpace( Point start, int width )
        {
            int index;
            index = 0;
            int charWidth;

            using ( Graphics g = CreateGraphics() )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );

                index = fFormatter.GetPointIndex( dc, fLines,
                    new RectangleF( 10f, fPadHeight, float.MaxValue, float.MaxValue ), fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, start );
                charWidth = InkTextFormatter.GetCharWidth( dc, ' ' );

                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }

            Strokes strokes;
            Microsoft.Ink.Ink ink;
            ink = new Microsoft.Ink.Ink();
            strokes = ink.Strokes;
            strokes.Add( ink.CreateStroke( new Point[] {
                                              new Point( 0, 0 ),
                                              new Point( fDoodle.Overlay.PixelToInkSpaceX(
                                              Math.Max( 1, width - charWidth ) ), 0 ) } ) );
            byte[] b;
            b = ink.Save( PersistenceFormat.Base64InkSerializedFormat );
            // The inserted text is a space followed by an encoded ink word: an opening brace, the
            // recognition text, a bar, the saved ink text, and a closing brace.
            fFormatter.Insert( index, InkString.FromEncodedText( String.Format(
                " {0}{1}{2}{3}{4}", '{', SpacePlaceholder, '|',
                Encoding.UTF8.GetString( b, 7, b.Length - 8 ), '}' ) ) );

            Format();

            fRecoStarted = 0;
            fRecoFinished = 0;
            // Format replaced the doodle's strokes, so the recognizer is pointed at the new set
            // with fresh numbering, and recognition restarts only if there is ink.
            RecognizerContext.Strokes = fDoodle.Ink.Strokes;
            if ( RecognizerContext.Strokes.Count > 0 )
            {
                fRecoTimer.Start();
            }

            fDoodle.Invalidate();
            Modified = true;
        }

        /// <summary>
        /// Inserts count line breaks. Start is a snapped baseline with x 0; moving it down one
        /// pitch selects the start of the next line, so the blank lines go after the chosen rule.
        /// Snapping to the virtual line above the first places them at the very beginning.
        /// </summary>
        private void InsertLines( Point start, int count )
        {
            start.Y += (int)( fAscent + fDescent + fPadHeight );
            int index;
            index = 0;
            using ( Graphics g = CreateGraphics() )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );
                index = fFormatter.GetPointIndex( dc, fLines,
                    new RectangleF( 10f, fPadHeight, float.MaxValue, float.MaxValue ), fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, start );
                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }

            for ( int i = 0; i < count; i++ )
            {
                fFormatter.Insert( index, InkString.FromPlainText( "\r\n" ) );
            }

            Format();

            fRecoStarted = 0;
            fRecoFinished = 0;
            RecognizerContext.Strokes = fDoodle.Ink.Strokes;
            if ( RecognizerContext.Strokes.Count > 0 )
            {
                fRecoTimer.Start();
            }

            fDoodle.Invalidate();
            Modified = true;
        }

        /// <summary>
        /// Removes count lines below the rule at end. It takes the index at the start of the next
        /// line and the index count pitches lower, and deletes the characters between them; when
        /// begin is not below last, only a repaint happens.
        /// </summary>
        private void RemoveLines( Point end, int count )
        {
            end.Y += (int)( fAscent + fDescent + fPadHeight );
            int begin;
            int last;
            using ( Graphics g = CreateGraphics() )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );
                begin = fFormatter.GetPointIndex( dc, fLines,
                    new RectangleF( 10f, fPadHeight, float.MaxValue, float.MaxValue ), fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, end );
                last = fFormatter.GetPointIndex( dc, fLines,
                    new RectangleF( 10f, fPadHeight, float.MaxValue, float.MaxValue ), fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, new Point( 0,
                        (int)( end.Y + ( fAscent + fDescent + fPadHeight ) * count ) ) );
                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }

            if ( begin < last )
            {
                fFormatter.Remove( begin, last - begin );

                Format();

                fRecoStarted = 0;
                fRecoFinished = 0;
                RecognizerContext.Strokes = fDoodle.Ink.Strokes;
                if ( RecognizerContext.Strokes.Count > 0 )
                {
                    fRecoTimer.Start();
                }

                Modified = true;
            }

            fDoodle.Invalidate();
        }

        /// <summary>
        /// Maps the scratch-out's horizontal midline to a character range in the scrolled layout
        /// and queues it in fDeleteList. Ranges longer than two characters grow by one letter at
        /// either end when that completes a word. For example, in "cat dog" a range [1, 4) grows to
        /// [0, 4), because 'c' starts the text, while 'd' is not added because 'o' follows it.
        /// </summary>
        private void Scratchout( Rectangle box )
        {
            using ( Graphics g = CreateGraphics() )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );

                Point begin;
                begin = fDoodle.InkSpaceToPixel( new Point( box.Left, box.Y + box.Height / 2 ) );
                Point end;
                end = fDoodle.InkSpaceToPixel( new Point( box.Right, box.Y + box.Height / 2 ) );

                RectangleF bounds;
                bounds = new RectangleF( 10f, fPadHeight - ( fAscent + fDescent + fPadHeight ) * fFirstVisibleLine,
                    float.MaxValue, float.MaxValue );
                int first;
                first = fFormatter.GetPointIndex( dc, fLines, bounds, fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, begin );
                int last;
                last = fFormatter.GetPointIndex( dc, fLines, bounds, fScale, 3,
                    fAscent, fDescent, fPadHeight, StringAlignment.Near, end );

                if ( first < last )
                {
                    if ( last - first > 2 )
                    {
                        if ( first >= 1 && Char.IsLetterOrDigit( fFormatter[ first - 1 ] ) )
                        {
                            if ( first >= 2 )
                            {
                                if ( !Char.IsLetterOrDigit( fFormatter[ first - 2 ] ) )
                                {
                                    first--;
                                }
                            }
                            else
                            {
                                first--;
                            }
                        }
                        if ( last + 1 < fFormatter.Length && Char.IsLetterOrDigit( fFormatter[ last ] ) &&
                                !Char.IsLetterOrDigit( fFormatter[ last + 1 ] ) )
                        {
                            last++;
                        }
                    }
                    fDeleteList.Add( new Selection( first, last ) );
                }

                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }
        }

        /// <summary>
        /// Rebuilds fInkString from this session, and only when something changed. Plain characters
        /// not inside a deletion go to a builder, while textMap records where each formatter index
        /// lands in it. Ink characters are not copied: their ink comes back through the doodle
        /// strokes that Format pasted and the recognizer reads. Each recognized segment is then
        /// inserted as an encoded ink word at its mapped position.
        /// </summary>
        private void MergeText()
        {
            if ( ! Modified )
            {
                return;
            }

            StringBuilder builder;
            builder = new StringBuilder();
            int[] textMap;
            textMap = new int[ fFormatter.Length ];
            // The final formatter index is handled after the loop: it is mapped to the builder's
            // end and its character is not copied.
            for ( int n = 0; n < fFormatter.Length - 1; n++ )
            {
                if ( fFormatter[ n ] == InkTextFormatter.InkChar )
                {
                    textMap[ n ] = builder.Length;
                }
                else
                {
                    textMap[ n ] = builder.Length;
                    bool found;
                    found = false;
                    foreach ( Selection sel in fDeleteList )
                    {
                        if ( n >= sel.Start && n < sel.End )
                        {
                            found = true;
                            break;
                        }
                    }
                    
                    if ( ! found )
                    {
                        builder.Append( fFormatter[ n ] );
                    }
                }
            }
            textMap[ fFormatter.Length - 1 ] = builder.Length;

            InkTextFormatter cleanText;
            cleanText = new InkTextFormatter( InkString.FromPlainText( builder.ToString() ), Color.Black, true );
            
            // With no ink on the doodle, the result is just the cleaned plain text.
            if ( fDoodle.Ink.Strokes.Count == 0 )
            {
                fInkString = FixSpaces( cleanText );
                return;
            }

            // Strokes are recolored black before serialization so stored ink does not carry the
            // display color; Format recolors it with ForeColor when it is shown again.
            Color color = ForeColor;
            if ( color.ToArgb() != Color.Black.ToArgb() )
            {
                fDoodle.SelectAll();
                Format format;
                format = new Format();
                format.Color = Color.Black;
                fDoodle.Format( format );
                fDoodle.SelectNone();
            }

            // A pending debounce is run at once, then the method polls in 50 ms sleeps until the
            // latest numbered request has reported, so fResults covers every stroke.
            if ( fRecoTimer.Enabled )
            {
                RecoTimer_Tick( fRecoTimer, EventArgs.Empty );
            }
            while ( fRecoStarted > fRecoFinished )
            {
                Thread.Sleep( 50 );
            }

            try
            {
                using ( Graphics g = Graphics.FromHwnd( Handle ) )
                {
                    IntPtr dc;
                    dc = g.GetHdc();
                    IntPtr oldFont;
                    oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );
                    int end;
                    end = fResults.TopString.Length;
                    int n;
                    n = 0;
                    int lastIndex;
                    lastIndex = 0;
                    int lastLineNum;
                    lastLineNum = 0;
                    // Walks the top recognition string one segment at a time. The first alternate
                    // for position n covers a whole segment, and its length moves n to the next
                    // segment.
                    while ( n < end )
                    {
                        RecognitionAlternates alternates;
                        alternates = fResults.GetAlternatesFromSelection( n, 1, 10 );
                        n += alternates[0].ToString().Length;

                        if ( alternates[0].Strokes.Count == 0 )
                        {
                            // a manually inserted _space_
                            cleanText.Insert( textMap[ lastIndex ], InkString.FromPlainText( " " ) );
                            UpdateTextMap( textMap, lastIndex );
                            continue;
                        }

                        Microsoft.Ink.Ink ink;
                        ink = new Microsoft.Ink.Ink();

                        Strokes strokes;
                        strokes = alternates[0].Strokes;

                        Rectangle bounds;
                        bounds = strokes.GetBoundingBox();

                        Point begin;
                        begin = fDoodle.InkSpaceToPixel( new Point( bounds.X, bounds.Y + bounds.Height / 2 ) );

                        int index;
                        index = 0;
                        int lineNum;
                        lineNum = 0;

                        if ( begin.Y >= (int)( fAscent + fDescent + fPadHeight ) * fLines.Count )
                        {
                            index = textMap.Length - 1;
                            lineNum = (int)( begin.Y / ( fAscent + fDescent + fPadHeight ) );
                            if ( fMultiline && lineNum > lastLineNum )
                            {
                                cleanText.Insert( textMap[ index ], InkString.FromPlainText( "\r\n" ) );
                                UpdateTextMap( textMap, index );
                                lastLineNum = lineNum;
                            }
                        }
                        else
                        {
                            // Otherwise the segment goes at the caret index under its left
                            // midpoint, and its line number comes from the formatter.
                            index = fFormatter.GetPointIndex( dc, fLines,
                                new RectangleF( 10f, fPadHeight, float.MaxValue, float.MaxValue ), fScale, 3,
                                fAscent, fDescent, fPadHeight, StringAlignment.Near, begin );
                            TextIndex textLine;
                            textLine = fFormatter.GetIndexLine( fLines, index );
                            lineNum = textLine.Index;
                        }

                        int lineY;
                        // Baseline of the segment's line in ink space. The ink is pasted with its
                        // top relative to that baseline, which is the offset Format later adds
                        // when it pastes the word back.
                        lineY = fDoodle.PixelToInkSpaceY( (int)( fPadHeight + fAscent + ( fAscent + fDescent + fPadHeight ) * lineNum ) );

                        IDataObject ido;
                        ido = strokes.Ink.ClipboardCopy( strokes, InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly );
                        ink.ClipboardPaste( new Point( 0, strokes.GetBoundingBox().Y - lineY ), ido );
                        byte[] data;
                        data = ink.Save( PersistenceFormat.Base64InkSerializedFormat );

                        StringBuilder recognition;
                        recognition = new StringBuilder();
                        RecognitionConfidence confidence;
                        try
                        {
                            confidence = alternates[0].Confidence;
                        }
                        catch ( Exception )
                        {
                            confidence = RecognitionConfidence.Strong;
                        }

                        // Weaker recognition keeps more alternates: 3 for strong, 5 for
                        // intermediate and 10 otherwise, never more than the alternates returned.
                        // When Confidence throws, the segment is treated as strong.
                        int count;
                        switch ( confidence )
                        {
                            case RecognitionConfidence.Strong:
                                count = 3;
                                break;
                            case RecognitionConfidence.Intermediate:
                                count = 5;
                                break;
                            default:
                                count = 10;
                                break;
                        }
                        count = Math.Min( count, alternates.Count );
                        for ( int k = 0; k < count; k++ )
                        {
                            // Backslash, braces and bar are escaped with a backslash so alternates
                            // cannot break the encoded word; each alternate ends with a bar.
                            recognition.Append( Regex.Replace( alternates[ k ].ToString(), @"([\\\{\}\|])", @"\$1" ) );
                            recognition.Append( '|' );
                        }

                        cleanText.Insert( textMap[ index ], InkString.FromEncodedText( String.Format( "{0}{1}{2}{3}",
                            '{', recognition.ToString(),
                            Encoding.UTF8.GetString( data, 7, data.Length - 8 ), '}' ) ) );
                        // Later map entries shift by one for the inserted word, and lastIndex
                        // remembers where a following space segment belongs.
                        UpdateTextMap( textMap, index );
                        lastIndex = index;
                    }
                    Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );
                    g.ReleaseHdc( dc );
                }
            }
            catch ( InvalidOperationException )
            {
            }

            // When an InvalidOperationException occurs, the words inserted so far are kept and
            // spacing is still normalized.
            fInkString = FixSpaces( cleanText );
        }

        // trim out extra spaces
        private InkString FixSpaces( InkTextFormatter text )
        {
            // be sure there's at least one space around each embedded object
            for ( int n = 0; n < text.Length; n++ )
            {
                // For example, "ab■cd" becomes "ab ■ cd"; each insert moves n so the loop
                // continues past the ink character.
                if ( text[ n ] == InkTextFormatter.InkChar )
                {
                    if ( n > 0 && text[ n - 1 ] != ' ' )
                    {
                        text.Insert( n, InkString.FromPlainText( " " ) );
                        n++;
                    }
                    if ( n < text.Length - 1 && text[ n + 1 ] != ' ' )
                    {
                        text.Insert( n + 1, InkString.FromPlainText( " " ) );
                        n++;
                    }
                }
            }

            // remove any spaces that we can remove
            bool deleteNext;
            // Keeps one space from each run and drops leading spaces, because deleteNext starts
            // true; trailing spaces go in the final Trim. For example, "  a   b " becomes "a b ".
            deleteNext = true;
            for ( int n = 0; n < text.Length; )
            {
                if ( text[ n ] == ' ' )
                {
                    if ( deleteNext )
                    {
                        text.Remove( n, 1 );
                    }
                    else
                    {
                        deleteNext = true;
                        n++;
                    }
                }
                else
                {
                    deleteNext = false;
                    n++;
                }
            }

            return new InkString( text.ToInkString().ToString().Trim() );
        }

        /// <summary>
        /// Shifts every builder position from startIndex onward by one after a one-character
        /// insert, so the next insert at the same index goes after it.
        /// </summary>
        private void UpdateTextMap( int[] map, int startIndex )
        {
            for ( int n = startIndex; n < map.Length; n++ )
            {
                map[ n ] = map[ n ] + 1;
            }
        }

        /// <summary>
        /// Lays the formatter text out again from scratch. The window returns to one line and grows
        /// by one line per laid-out line beyond the first. Multiline mode adds one spare line, and
        /// single-line mode adds one when the end caret is within about one character width of the
        /// right edge. Pending deletions are then dropped, and the doodle ink is replaced by the
        /// stored ink words at their layout positions.
        /// </summary>
        private void Format()
        {
            fTotalLines = 1;
            fVisibleLines = 1;
            fFirstVisibleLine = 0;

            fUpPanel.Visible = false;
            fDownPanel.Visible = false;

            Height = (int)Math.Ceiling( fLineHeight + fPadHeight * 2 );

            using ( Graphics g = Graphics.FromHwnd( Handle ) )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );

                // Text is laid out in the client area inset 10 pixels on each side.
                fBoundingBox = ClientRectangle;
                fBoundingBox.Inflate( -10, 0 );

                fLines = fFormatter.Format( dc, fBoundingBox, true, fScale, 3 );

                if ( fLines.Count > fTotalLines )
                {
                    Expand( fLines.Count - fTotalLines );
                }
                if ( fMultiline )
                {
                    Expand();
                }
                else
                {
                    PointF cursorPos;
                    cursorPos = fFormatter.GetIndexPoint( dc, fLines, fBoundingBox, fScale, 3,
                        fAscent, fDescent, fPadHeight, StringAlignment.Near, fFormatter.Length - 1 );
                    int charWidth;
                    // Roughly one character width in pixels, derived from the DC's horizontal DPI
                    // times the ink scale.
                    charWidth = (int)( InkTextFormatter.DpiX( dc ) * fScale );
                    if ( cursorPos.X + charWidth > fBoundingBox.Right )
                    {
                        // for single line expand before they type off end of box
                        Expand();
                    }
                }

                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }

            fDeleteList = new ArrayList();
            fDoodle.Ink.DeleteStrokes();

            using ( Graphics g = CreateGraphics() )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );

                for ( int n = 0; n < fFormatter.Length; n++ )
                {
                    if ( fFormatter[ n ] == InkTextFormatter.InkChar )
                    {
                        InkTextWord word;
                        word = fFormatter.GetInkTextWord( n );
                        // Space placeholder words are laid out by the formatter but not pasted
                        // onto the doodle, so the recognizer never sees them as handwriting.
                        if ( word.Recognition[ 0 ] != SpacePlaceholder )
                        {
                            PointF cursorPos;
                            cursorPos = fFormatter.GetIndexPoint( dc, fLines, new Rectangle( 10,
                                (int)Math.Round( fPadHeight ), int.MaxValue, int.MaxValue ), fScale, 3,
                                fAscent, fDescent, fPadHeight, StringAlignment.Near, n );
                            Point pixel;
                            // The caret position is converted to ink space and shifted by the
                            // word's stored bounding-box offset, which puts the ink back where it
                            // sat relative to its baseline.
                            pixel = fDoodle.PixelToInkSpace( new Point( (int)cursorPos.X, (int)cursorPos.Y ) );
                            pixel = new Point( pixel.X + word.BoundingBox.X, pixel.Y + word.BoundingBox.Y );
                            IDataObject ido;
                            ido = word.Ink.ClipboardCopy( InkClipboardFormats.InkSerializedFormat, InkClipboardModes.ExtractOnly );
                            fDoodle.Ink.ClipboardPaste( pixel, ido );
                        }
                    }
                }

                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }

		    fDoodle.BackColor = BackColor;
            fDownPanel.BackColor = BackColor;
            fUpPanel.BackColor = BackColor;
		    ( fPenMode as PenMode ).Attributes.Color = ForeColor;
            
            Color color = ForeColor;
            if ( color.ToArgb() != Color.Black.ToArgb() )
            {
                fDoodle.SelectAll();
                Format format;
                format = new Format();
                format.Color = ForeColor;
                fDoodle.Format( format );
                fDoodle.SelectNone();
            }
        }

        /// <summary>
        /// Each request carries the next number as its custom data. With no strokes, all earlier
        /// requests are marked finished so MergeText does not wait.
        /// </summary>
        private void RecoTimer_Tick( object sender, EventArgs e )
        {
            fRecoTimer.Stop();
            if ( RecognizerContext.Strokes.Count > 0 )
            {
                RecognizerContext.BackgroundRecognizeWithAlternates( ++fRecoStarted );
            }
            else
            {
                fRecoFinished = fRecoStarted;
            }
        }

        /// <summary>
        /// Results for a request older than the newest stored one are ignored, so a late result
        /// cannot overwrite a newer one; the lock guards both fields.
        /// </summary>
        private void RecognizerContext_Recognition( object sender, RecognizerContextRecognitionWithAlternatesEventArgs e )
        {
            lock( this )
            {
                int context;
                context = (int)e.CustomData;
                if ( context > fRecoFinished )
                {
                	fResults = e.Result;
                    fRecoFinished = context;
                }
            }
        }

        /// <summary>
        /// Each button is just its Tag image drawn unscaled at the top-left corner.
        /// </summary>
        private void Panel_Paint( object sender, PaintEventArgs e )
        {
            Panel panel;
            panel = sender as Panel;
            e.Graphics.DrawImageUnscaled( panel.Tag as Image, 0, 0 );
        }

        private void InsertSpace_Click( object sender, EventArgs e )
        {
            // A second click while insert-space mode is active cancels it.
            if ( fDoodle.StylusState.StylusMode is InsertTextSpaceMode )
            {
                fDoodle.StylusState.RestoreLastPermanentMode();
                return;
            }

            // Pending edits are merged and laid out first, so the lines and caret positions handed
            // to the mode match the text that InsertSpace and InsertLines will index into.
            if ( Modified )
            {
                MergeText();
                fFormatter = new InkTextFormatter( fInkString, Color.Black, true );
                Format();

                fRecoStarted = 0;
                fRecoFinished = 0;
                RecognizerContext.Strokes = fDoodle.Ink.Strokes;
                if ( RecognizerContext.Strokes.Count > 0 )
                {
                    fRecoTimer.Start();
                }
            }

            InsertTextSpaceMode mode;
            mode = new InsertTextSpaceMode( this );
            mode.AllowVertical = Multiline;
            fDoodle.StylusState.StylusMode = mode;

            // The preview band is one text height tall, and the line list holds the baseline of
            // every ruled line, including hidden ones.
            mode.Ascent = (int)Math.Round( fAscent + fDescent );
            for ( int i = 0; i < fTotalLines; i++ )
            {
                int y;
                y = (int)Math.Round( fPadHeight + fAscent + ( fAscent + fDescent + fPadHeight ) * i );
                mode.Lines.Add( y );
            }
            
            fInkString.ToString();

            using ( Graphics g = CreateGraphics() )
            {
                IntPtr dc;
                dc = g.GetHdc();
                IntPtr oldFont;
                oldFont = Win32.SelectObject( dc, InkTextFormatter.CreateFont( dc, Font ) );
                
                // Caret positions are taken in the unscrolled layout, with the top at fPadHeight,
                // as are the indexes used by InsertSpace and InsertLines.
                for ( int n = 0; n < fFormatter.Length; n++ )
                {
                    Point p;
                    p = Point.Round( fFormatter.GetIndexPoint( dc, fLines, new Rectangle( 10,
                        (int)Math.Round( fPadHeight ), int.MaxValue, int.MaxValue ), fScale, 3,
                        fAscent, fDescent, fPadHeight, StringAlignment.Near, n ) );
                    mode.InsertionPoints.Add( p );
                }

                Win32.DeleteObject( Win32.SelectObject( dc, oldFont ) );

                g.ReleaseHdc( dc );
            }
        }

        private void Close_Click( object sender, EventArgs e )
        {
            // Hiding triggers OnVisibleChanged, which merges the edits.
            Visible = false;
        }

        private void MouseMode_Click( object sender, EventArgs e )
        {
            // Switches the owner's stylus state, not this doodle's, to mouse input.
            fParentStylusState.StylusMode = new MouseMode();
        }

        private void Panel_MouseEnter( object sender, EventArgs e )
        {
            Panel panel = sender as Panel;
            panel.Font = new Font( panel.Font.FontFamily, panel.Font.Size, Font.Style | FontStyle.Underline );
            panel.Invalidate();
        }

        private void Panel_MouseLeave( object sender, EventArgs e )
        {
            Panel panel = sender as Panel;
            panel.Font = new Font( panel.Font.FontFamily, panel.Font.Size, Font.Style );
            panel.Invalidate();
        }

        /// <summary>
        /// Turns a finished insert-space drag into an edit as the mode is left. Horizontal with no
        /// drag or less than 5 pixels of drag inserts a default width of 2540 ink units in pixels;
        /// otherwise the dragged width is used. Vertical with no movement inserts one line;
        /// dragging down inserts round(distance / pitch) lines and dragging up removes that many,
        /// at least one. For example, 62 to 126 at pitch 21.33 gives 3 lines.
        /// </summary>
        private void StylusState_ModeChanging( object sender, EventArgs e )
        {
            if ( fDoodle.StylusState.StylusMode is InsertTextSpaceMode )
            {
                InsertTextSpaceMode mode;
                mode = fDoodle.StylusState.StylusMode as InsertTextSpaceMode;
                if ( mode.Ended && mode.Start != Point.Empty )
                {
                    if ( mode.Horizontal )
                    {
                        int width;
                        width = ( mode.End == Point.Empty || mode.End.X < mode.Start.X + 5 ) ?
                            fDoodle.Overlay.InkSpaceToPixelX( 2540 ) : mode.End.X - mode.Start.X;

                        InsertSpace( mode.Start, width );
                    }
                    else
                    {
                        if ( mode.End == Point.Empty || mode.End.Y == mode.Start.Y )
                        {
                            InsertLines( mode.Start, 1 );
                        }
                        else if ( mode.End.Y > mode.Start.Y )
                        {
                            int lineCount;
                            lineCount = Math.Max( 1, (int)Math.Round(
                                (double)( mode.End.Y - mode.Start.Y ) / ( fAscent + fDescent + fPadHeight ) ) );
                            InsertLines( mode.Start, lineCount );
                        }
                        else
                        {
                            int lineCount;
                            lineCount = Math.Max( 1, (int)Math.Round(
                                (double)( mode.Start.Y - mode.End.Y ) / ( fAscent + fDescent + fPadHeight ) ) );
                            RemoveLines( mode.End, lineCount );
                        }
                    }
                }
            }
        }

        private void StylusState_ModeChanged( object sender, EventArgs e )
        {
            // The insert-space button shows a stop image while the mode is active, which matches
            // the cancel behavior in InsertSpace_Click.
            if ( fDoodle.StylusState.StylusMode is InsertTextSpaceMode )
            {
                fInsertSpace.Tag = Images.Stop;
            }
            else
            {
                fInsertSpace.Tag = Images.InsertSpace;
            }
            fInsertSpace.Invalidate();
        }

        /// <summary>
        /// Raised when the parent control loses focus; hiding merges the text.
        /// </summary>
        private void LooseFocus( object sender, EventArgs e )
        {
            if ( Visible )
            {
                Visible = false;
            }
        }

        /// <summary>
        /// Animates a rectangle from the parent's bounds to the popup's bounds directly on the
        /// screen. R2_NOT inverts pixels, so drawing the same frame twice restores them. Each pass
        /// draws frame n and erases frame n - 3, leaving a three-frame trail, and the three extra
        /// passes erase the tail.
        /// </summary>
        private void DrawWireRects( Rectangle from, Rectangle to )
        {
            int steps = CornerSize;

            Win32.GdiFlush();
            Thread.Sleep( 50 );

            IntPtr hDC;
            hDC = Win32.GetDC( IntPtr.Zero );
            IntPtr hPen;
            hPen = Win32.CreatePen( Win32.PS_SOLID, 1, 0x00000000 );
            int oldROP2;
            oldROP2 = Win32.SetROP2(hDC, Win32.R2_NOT);
            IntPtr hOrgPen;
            hOrgPen = Win32.SelectObject( hDC, hPen );
            for ( int n = 0; n < steps + 3; n++)
            {
                Draw( hDC, from, to, n, steps);
                Draw( hDC, from, to, n - 3, steps);
                Thread.Sleep(10);
            }
            Win32.SetROP2( hDC, oldROP2 );
            Win32.SelectObject( hDC, hOrgPen );
            Win32.ReleaseDC( IntPtr.Zero, hDC );
        }

        /// <summary>
        /// Frames outside 0 to numSteps - 1 are skipped, which is what lets the caller draw and
        /// erase without bounds checks. Each edge moves linearly: i = 10 of 20 puts every edge
        /// halfway between the two rectangles.
        /// </summary>
        private void Draw( IntPtr hDC, Rectangle from, Rectangle to, int i, int numSteps )
        {
            if ( i < 0 || i >= numSteps )
            {
                return;
            }

            double d;
            d = i / (double)numSteps;
            int left;
            left = from.Left + (int)((to.Left - from.Left) * d );
            int right;
            right = from.Right + (int)((to.Right - from.Right) * d );
            int top;
            top = from.Top + (int)((to.Top - from.Top) * d );
            int bottom;
            bottom = from.Bottom + (int)((to.Bottom - from.Bottom) * d );

            Win32.POINT[] p = {
                new Win32.POINT(left, top ),new Win32.POINT(right, top ),new Win32.POINT(right , bottom ),new Win32.POINT(left , bottom ), new Win32.POINT(left, top )};

            Win32.Polyline( hDC, p, p.Length );
            Win32.GdiFlush();
        }

        /// <summary>
        /// Notifications not requested by DataInterest are left empty.
        /// </summary>
        public void TabletRemoved( RealTimeStylus sender, TabletRemovedData data )
        {
        }

        public void CustomStylusDataAdded( RealTimeStylus sender, CustomStylusData data )
        {
        }

        public void RealTimeStylusDisabled( RealTimeStylus sender, RealTimeStylusDisabledData data )
        {
        }

        public void StylusOutOfRange( RealTimeStylus sender, StylusOutOfRangeData data )
        {
        }

        public void StylusButtonUp( RealTimeStylus sender, StylusButtonUpData data )
        {
        }

        public void StylusInRange( RealTimeStylus sender, StylusInRangeData data )
        {
        }

        public void RealTimeStylusEnabled( RealTimeStylus sender, RealTimeStylusEnabledData data )
        {
        }

        public void SystemGesture( RealTimeStylus sender, SystemGestureData data )
        {
        }

        public void StylusButtonDown( RealTimeStylus sender, StylusButtonDownData data )
        {
        }

        public void TabletAdded( RealTimeStylus sender, TabletAddedData data )
        {
        }

        public void Error( RealTimeStylus sender, ErrorData data )
        {
        }

        public void InAirPackets( RealTimeStylus sender, InAirPacketsData data )
        {
        }

        /// <summary>
        /// Only stylus down, packets and stylus up reach this plugin; those three callbacks do the
        /// clipping.
        /// </summary>
        public DataInterestMask DataInterest
        {
            get
            {
               return DataInterestMask.StylusDown | DataInterestMask.StylusUp | DataInterestMask.Packets;
            }
        }
        
        public void StylusDown( RealTimeStylus sender, StylusDownData data )
        {
            int locationY;
            locationY = fPixelMapY.H2P( data[ 1 ] );
            int line;
            line = GetLineOf( locationY - (int)( fPadHeight / 2 ) );
            line = Math.Max( line, 0 );
            line = Math.Min( line, fVisibleLines - 1 );
            int ascent;
            ascent = (int)( fPadHeight + ( fLineHeight + fPadHeight ) * line );
            fClipRectangle = new Rectangle( 0, fPixelMapY.P2H( ascent ), 1, fPixelMapY.P2H( (int)fLineHeight ) );

            ClipData( data );
        }

        public void Packets( RealTimeStylus sender, PacketsData data )
        {
            ClipData( data );
        }

        public void StylusUp( RealTimeStylus sender, StylusUpData data )
        {
            ClipData( data );
            // Clearing the band after the last packet means no clipping applies until the next pen
            // down.
            fClipRectangle = Rectangle.Empty;
        }

        /// <summary>
        /// Clamps the y value of every packet (index 1, then every PacketPropertyCount values) into
        /// the current band, so a stroke cannot leave the line where it started; it does nothing
        /// when no band is set.
        /// </summary>
        private void ClipData( StylusDataBase data )
        {
            if ( fClipRectangle.Height == 0 )
            {
                return;
            }

            for ( int i = 1; i < data.Count; i += data.PacketPropertyCount )
            {
                if ( data[ i ] < fClipRectangle.Top )
                {
                    data[ i ] = fClipRectangle.Top;
                }
                else if ( data[ i ] > fClipRectangle.Bottom )
                {
                    data[ i ] = fClipRectangle.Bottom;
                }
            }
       }        
    }
}
