/*
 * Defines the event-argument and command objects that ink controls pass around, a dialog for
 * picking one of ten flags, a design-time About verb, helpers that copy structures to and from raw
 * bytes, and a stroke-identity layer. In that layer, InkIds hands out exactly one StrokeId object
 * per integer stroke id. StrokeIds keeps an ordered, duplicate-free list of those shared objects,
 * along with a cached Strokes collection that it rebuilds when needed. Because Remap changes each
 * StrokeId in place, every StrokeIds list that holds it follows the new id without being touched.
 * ZoomCommand keeps the set of allowed zoom operations apart from the single requested one.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Resources;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Collections;
using System.Web;
using Microsoft.Ink;
using Garviria.Ink.Dialogs;
using System.Security;
using System.Security.Permissions;
using Garviria.Ink.Scribble;
namespace Garviria.Ink
{
	#region Event Arguments
	/// <summary>
	/// Carries one stroke; unlike the other argument classes here, its value can be replaced after
	/// construction through the setter.
	/// </summary>
	public class StrokeEventArgs : System.EventArgs
	{
		private Stroke fStroke = null;
		public Stroke Stroke
		{
			get
			{
				return fStroke;
			}
			set
			{
				fStroke = value;
			}
		}
		
		public StrokeEventArgs(Stroke stroke) : base()
		{
			fStroke = stroke;
		}
	}
	
	public class StrokesEventArgs : System.EventArgs
	{
		private Strokes fStrokes = null;
		
		public Strokes Strokes
		{
			get
			{
				return fStrokes;
			}
		}
		
		public StrokesEventArgs(Strokes strokes) : base()
		{
			fStrokes = strokes;
		}
	}
	
	/// <summary>
	/// The points array is stored as passed, so changes the caller makes to it later are visible
	/// through Points.
	/// </summary>
	public class LassoEventArgs : System.EventArgs
	{
		private Point[] fPoints = null;
		
		public Point[] Points
		{
			get
			{
				return fPoints;
			}
		}
		
		public LassoEventArgs(Point[] points) : base()
		{
			fPoints = points;
		}
	}
	
	public class EraserEventArgs : System.EventArgs
	{
		private Rectangle[] fRectangles = null;
		
		public Rectangle[] Rectangles
		{
			get
			{
				return fRectangles;
			}
		}
		
		public EraserEventArgs(Rectangle[] rectangles) : base()
		{
			fRectangles = rectangles;
		}
	}
	
	/// <summary>
	/// Gesture, confidence and strokes are fixed at construction. Handled and DeleteStrokes are the
	/// only writable members, so they are what a handler can pass back to the raiser, and both
	/// start false.
	/// </summary>
	public class ApplicationGestureEventArgs : System.EventArgs
	{
		private ApplicationGesture	fGesture;
		private RecognitionConfidence fConfidence;
		private Strokes fStrokes;
		private bool fHandled = false;
		private bool fDeleteStrokes;
		
		public ApplicationGestureEventArgs(ApplicationGesture gesture, RecognitionConfidence confidence, Strokes strokes) : base()
		{
			fGesture = gesture;
			fConfidence = confidence;
			fStrokes = strokes;
		}
		
		public ApplicationGesture Gesture
		{
			get
			{
				return fGesture;
			}
		}
		
		public RecognitionConfidence Confidence
		{
			get
			{
				return fConfidence;
			}
		}
		
		public Strokes Strokes
		{
			get
			{
				return fStrokes;
			}
		}
		
		public bool Handled
		{
			get
			{
				return fHandled;
			}
			set
			{
				fHandled = value;
			}
		}
		
		public bool DeleteStrokes
		{
			get
			{
				return fDeleteStrokes;
			}
			set
			{
				fDeleteStrokes = value;
			}
		}
	}
	
	/// <summary>
	/// The parameterless constructor leaves Direction at the enum's default value until it is set.
	/// </summary>
	public class ExtendPageCommand : Command
	{
		private ExtendPageDirection	fDirection;
		
		public ExtendPageCommand() {}
		
		public ExtendPageCommand(ExtendPageDirection direction)
		{
			fDirection = direction;
		}

		public ExtendPageDirection Direction
		{
			get
			{
				return fDirection;
			}
			set
			{
				fDirection = value;
			}
		}
	}
	
	/// <summary>
	/// DrawFlags starts true. The two-argument constructor passes a null selection and the same
	/// highlight colour as the field initializer, so either constructor yields RGB 189, 208, 220
	/// unless another colour is given.
	/// </summary>
	public class DrawElementArgs
	{
		private bool fDrawFlags = true;
		private Graphics fGraphics = null;
		private Rectangle fClipRectangle = Rectangle.Empty;
		private Selection fSelection = null;
		private Color fHighlightElementColor = Color.FromArgb(189, 208, 220);
		
		public DrawElementArgs(Graphics graphics, Rectangle clipRectangle) : this(graphics, clipRectangle, null, Color.FromArgb(189, 208, 220))
		{
		}
		
		public DrawElementArgs(Graphics graphics, Rectangle clipRectangle, Selection selection, Color highlightElementColor) : base()
		{
			fGraphics = graphics;
			fClipRectangle = clipRectangle;
			fSelection = selection;
			fHighlightElementColor = highlightElementColor;
		}
		
		public Graphics Graphics
		{
			get
			{
				return fGraphics;
			}
			set
			{
				fGraphics = value;
			}
		}
		
		public Rectangle ClipRectangle
		{
			get
			{
				return fClipRectangle;
			}
			set
			{
				fClipRectangle = value;
			}
		}
		
		public Selection Selection
		{
			get
			{
				return fSelection;
			}
			set
			{
				fSelection = value;
			}
		}
		
		public Color HighlightElementColor
		{
			get
			{
				return fHighlightElementColor;
			}
			set
			{
				fHighlightElementColor = value;
			}
		}
		
		public bool DrawFlags
		{
			get
			{
				return fDrawFlags;
			}
			set
			{
				fDrawFlags = value;
			}
		}
	}
	#endregion Event Arguments
}

namespace Garviria.Ink.Dialogs
{
	#region Apply a flag to a selected region
	/// <summary>
	/// Modal dialog that lists ten checkable flags; OK and Cancel close it with DialogResult.OK and
	/// DialogResult.Cancel, which are set in InitializeComponent.
	/// </summary>
	internal class ApplyFlag : Form
	{
		private Button fOK;
		private Button fCancel;
		private ListView fListView;

		public ApplyFlag()
		{
			InitializeComponent();

			//  Populate the list
			fListView.Columns.Add("Name", 100, HorizontalAlignment.Left);

			ImageList images = new ImageList();
			// Each pass adds image i and then an item whose image index is i, so item "Flag 3"
			// shows FlagImages.GetImage(3); the indexes match only because both are appended in
			// the same order.
			for (int i=0; i<10; i++)
			{
				images.Images.Add(FlagImages.GetImage(i));
				fListView.Items.Add("Flag " + i.ToString(CultureInfo.InvariantCulture), i);
			}
			fListView.SmallImageList = images;
		}

		/// <summary>
		/// Most layout values come from the ResourceManager for this type, so size, position and
		/// text can vary by culture; only the dialog results, checkboxes, detail view, hidden
		/// header and border style are fixed in code.
		/// </summary>
		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(ApplyFlag));
			this.fOK = new System.Windows.Forms.Button();
			this.fCancel = new System.Windows.Forms.Button();
			this.fListView = new System.Windows.Forms.ListView();
			this.SuspendLayout();
			// 
			// fOK
			// 
			this.fOK.AccessibleDescription = resources.GetString("fOK.AccessibleDescription");
			this.fOK.AccessibleName = resources.GetString("fOK.AccessibleName");
			this.fOK.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fOK.Anchor")));
			this.fOK.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fOK.BackgroundImage")));
			this.fOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.fOK.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fOK.Dock")));
			this.fOK.Enabled = ((bool)(resources.GetObject("fOK.Enabled")));
			this.fOK.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fOK.FlatStyle")));
			this.fOK.Font = ((System.Drawing.Font)(resources.GetObject("fOK.Font")));
			this.fOK.Image = ((System.Drawing.Image)(resources.GetObject("fOK.Image")));
			this.fOK.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fOK.ImageAlign")));
			this.fOK.ImageIndex = ((int)(resources.GetObject("fOK.ImageIndex")));
			this.fOK.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fOK.ImeMode")));
			this.fOK.Location = ((System.Drawing.Point)(resources.GetObject("fOK.Location")));
			this.fOK.Name = "fOK";
			this.fOK.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fOK.RightToLeft")));
			this.fOK.Size = ((System.Drawing.Size)(resources.GetObject("fOK.Size")));
			this.fOK.TabIndex = ((int)(resources.GetObject("fOK.TabIndex")));
			this.fOK.Text = resources.GetString("fOK.Text");
			this.fOK.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fOK.TextAlign")));
			this.fOK.Visible = ((bool)(resources.GetObject("fOK.Visible")));
			// 
			// fCancel
			// 
			this.fCancel.AccessibleDescription = resources.GetString("fCancel.AccessibleDescription");
			this.fCancel.AccessibleName = resources.GetString("fCancel.AccessibleName");
			this.fCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fCancel.Anchor")));
			this.fCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fCancel.BackgroundImage")));
			this.fCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.fCancel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fCancel.Dock")));
			this.fCancel.Enabled = ((bool)(resources.GetObject("fCancel.Enabled")));
			this.fCancel.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fCancel.FlatStyle")));
			this.fCancel.Font = ((System.Drawing.Font)(resources.GetObject("fCancel.Font")));
			this.fCancel.Image = ((System.Drawing.Image)(resources.GetObject("fCancel.Image")));
			this.fCancel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCancel.ImageAlign")));
			this.fCancel.ImageIndex = ((int)(resources.GetObject("fCancel.ImageIndex")));
			this.fCancel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fCancel.ImeMode")));
			this.fCancel.Location = ((System.Drawing.Point)(resources.GetObject("fCancel.Location")));
			this.fCancel.Name = "fCancel";
			this.fCancel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fCancel.RightToLeft")));
			this.fCancel.Size = ((System.Drawing.Size)(resources.GetObject("fCancel.Size")));
			this.fCancel.TabIndex = ((int)(resources.GetObject("fCancel.TabIndex")));
			this.fCancel.Text = resources.GetString("fCancel.Text");
			this.fCancel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCancel.TextAlign")));
			this.fCancel.Visible = ((bool)(resources.GetObject("fCancel.Visible")));
			// 
			// fListView
			// 
			this.fListView.AccessibleDescription = resources.GetString("fListView.AccessibleDescription");
			this.fListView.AccessibleName = resources.GetString("fListView.AccessibleName");
			this.fListView.Alignment = ((System.Windows.Forms.ListViewAlignment)(resources.GetObject("fListView.Alignment")));
			this.fListView.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fListView.Anchor")));
			this.fListView.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fListView.BackgroundImage")));
			this.fListView.CheckBoxes = true;
			this.fListView.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fListView.Dock")));
			this.fListView.Enabled = ((bool)(resources.GetObject("fListView.Enabled")));
			this.fListView.Font = ((System.Drawing.Font)(resources.GetObject("fListView.Font")));
			this.fListView.FullRowSelect = true;
			this.fListView.GridLines = true;
			this.fListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.fListView.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fListView.ImeMode")));
			this.fListView.LabelWrap = ((bool)(resources.GetObject("fListView.LabelWrap")));
			this.fListView.Location = ((System.Drawing.Point)(resources.GetObject("fListView.Location")));
			this.fListView.Name = "fListView";
			this.fListView.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fListView.RightToLeft")));
			this.fListView.Size = ((System.Drawing.Size)(resources.GetObject("fListView.Size")));
			this.fListView.TabIndex = ((int)(resources.GetObject("fListView.TabIndex")));
			this.fListView.Text = resources.GetString("fListView.Text");
			this.fListView.View = System.Windows.Forms.View.Details;
			this.fListView.Visible = ((bool)(resources.GetObject("fListView.Visible")));
			// 
			// ApplyFlag
			// 
			this.AcceptButton = this.fOK;
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.CancelButton = this.fCancel;
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.ControlBox = false;
			this.Controls.Add(this.fListView);
			this.Controls.Add(this.fCancel);
			this.Controls.Add(this.fOK);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "ApplyFlag";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.ResumeLayout(false);
		}
	}
	#endregion
}

namespace Garviria.Ink
{
	#region Designer
	/// <summary>
	/// Verbs builds a new collection on each read, holding a single About verb that opens the About
	/// dialog modally, owned by the control being designed.
	/// </summary>
	[PermissionSet(SecurityAction.LinkDemand, Name="FullTrust")]
	public sealed class Designer : ControlDesigner
	{
		public override System.ComponentModel.Design.DesignerVerbCollection Verbs
		{
			get
			{
				return new System.ComponentModel.Design.DesignerVerbCollection(new System.ComponentModel.Design.DesignerVerb[]{new System.ComponentModel.Design.DesignerVerb("About...", new EventHandler(About_Clicked))});
			}
		}
		
		private void About_Clicked(object sender, System.EventArgs args)
		{
			new About().ShowDialog(this.Control);
		}
	}
	#endregion
}

namespace Garviria.Common
{
	/// <summary>
	/// The private constructor keeps this a holder of static methods only.
	/// </summary>
	internal class MemTools
	{
		private MemTools() {}
		#region RawSerialize
		/// <summary>
		/// Serialize a structure to raw memory format, according to the alignment
		/// </summary>
		/// <param name="anything">The structure that will be serialize</param>
		/// <returns>The bytes array</returns>
		public static byte[] RawSerialize(object anything)
		{
			// Marshal.SizeOf gives the unmanaged size of the structure, which sets both the buffer
			// size and the length of the returned array.
			int rawsize = Marshal.SizeOf(anything);
			IntPtr buffer = Marshal.AllocHGlobal(rawsize);
			// The last argument is false because the buffer was just allocated and holds no old
			// structure to release.
			Marshal.StructureToPtr(anything, buffer, false);
			byte[] rawdatas = new byte[rawsize];
			Marshal.Copy(buffer, rawdatas, 0, rawsize);
			Marshal.FreeHGlobal(buffer);
			return rawdatas;
		}
		/// <summary>
		/// Serialize a structure to raw memory format, according to the alignment
		/// and then write the serialized data to the specified stream.
		/// </summary>
		/// <param name="anything">The structure that will be serialize</param>
		/// <param name="stream">The stream where the data is written</param>
		public static void RawSerialize(object anything, Stream stream)
		{
			byte[] rawDatas = RawSerialize(anything);
			stream.Write(rawDatas, 0, rawDatas.Length);
		}
		#endregion
		#region RawDeserialize
		/// <summary>
		/// deserializes raw data to a structure
		/// </summary>
		/// <param name="rawdatas">raw data to be deserialized</param>
		/// <param name="anytype">type to be deserialized to</param>
		/// <returns>a structure of type anytype</returns>
		public static object RawDeserialize(byte[] rawdatas, Type anytype)
		{
			// Input shorter than the structure gives null, and any bytes beyond it are ignored:
			// for an 8-byte structure, a 10-byte array uses its first 8 bytes and a 6-byte array
			// returns null.
			int rawsize = Marshal.SizeOf(anytype);
			if(rawsize > rawdatas.Length)
				return null;
			IntPtr buffer = Marshal.AllocHGlobal(rawsize);
			Marshal.Copy(rawdatas, 0, buffer, rawsize);
			object retobj = Marshal.PtrToStructure(buffer, anytype);
			Marshal.FreeHGlobal(buffer);
			return retobj;
		}
		/// <summary>
		/// deserializes raw data to a structure
		/// </summary>
		/// <param name="stream">reads data from a stream</param>
		/// <param name="anytype">type to be deserialized to</param>
		/// <returns>a structure of type anytype</returns>
		public static object RawDeserialize(Stream stream, Type anytype)
		{
			byte[] buf = new byte[Marshal.SizeOf(anytype)];
			int read = 0, n;
			// Stream.Read may return fewer bytes than asked, so this loops until the buffer is
			// full or Read returns 0 at the end of the stream. A short stream yields null, and any
			// bytes already read stay consumed.
			while (read < buf.Length && (n = stream.Read(buf, read, buf.Length - read)) > 0)
				read += n;
			if (read < buf.Length)
				return null;
			return RawDeserialize(buf, anytype);
		}
		#endregion
	}
}

namespace Garviria.Ink
{
	/// <summary>
	/// fValid holds the allowed operations as combined bits, set through the Can properties, while
	/// fCurrent holds one requested operation. ZoomIn, ZoomOut and ZoomTo replace fCurrent rather
	/// than adding to it, so only the last request survives. Only ZoomTo, the Scale setter and
	/// Reset change fScale.
	/// </summary>
	public class ZoomCommand : Command
	{
		/// <summary>
		/// The values are distinct powers of two so that the permission bits in fValid can be
		/// combined and tested on their own.
		/// </summary>
		[Flags]
		public enum Operations
		{
			None = 0,
			In = 1,
			Out = 2,
			Scale = 4
		}
		
		private Operations fValid = Operations.None;
		private Operations fCurrent = Operations.None;
		private float fScale = 1.0f;
		
		public ZoomCommand()
		{
			Reset();
		}
		
		public void ZoomIn()
		{
			fCurrent = Operations.In;
		}
		
		public void ZoomOut()
		{
			fCurrent = Operations.Out;
		}
		
		public void ZoomTo(float scale)
		{
			fCurrent = Operations.Scale;
			fScale = scale;
		}
		
		public bool CanZoom
		{
			get
			{
				// With fValid = In | Scale (5), 5 & 4 is 4, so CanZoom is true while CanZoomOut is
				// false.
				return (fValid & Operations.Scale) == Operations.Scale;
			}
			set
			{
				// Each setter sets or clears only its own bit and leaves the other permissions
				// unchanged.
				if (value)
					fValid |= Operations.Scale;
				else
					fValid &= ~Operations.Scale;
			}
		}
		
		public bool CanZoomIn
		{
			get
			{
				return (fValid & Operations.In) == Operations.In;
			}
			set
			{
				if (value)
					fValid |= Operations.In;
				else
					fValid &= ~Operations.In;
			}
		}
		
		public bool CanZoomOut
		{
			get
			{
				return (fValid & Operations.Out) == Operations.Out;
			}
			set
			{
				if (value)
					fValid |= Operations.Out;
				else
					fValid &= ~Operations.Out;
			}
		}
		
		public void Reset()
		{
			fValid = Operations.None;
			fCurrent = Operations.None;
			fScale = 1.0f;
		}
		
		public float Scale
		{
			get
			{
				return fScale;
			}
			set
			{
				fScale = value;
			}
		}
		
		public Operations Operation
		{
			get
			{
				return fCurrent;
			}
		}
	}
	
	/// <summary>
	/// Keeps one StrokeId object per integer id, so two StrokeId references are equal exactly when
	/// they stand for the same stroke; StrokeIds relies on this for its Contains and IndexOf
	/// checks.
	/// </summary>
	public class InkIds
	{
		private Microsoft.Ink.Ink fInk = null;
		private Hashtable fMap = null;
		
		public InkIds(Microsoft.Ink.Ink ink) : base()
		{
			fInk = ink;
			fMap = new Hashtable();
		}
		
		public Microsoft.Ink.Ink Ink
		{
			get
			{
				return fInk;
			}
		}
		
		public StrokeId GetStrokeId(int id)
		{
			lock (this)
			{
				// The Hashtable indexer returns null for a missing key, so a miss creates and
				// stores a new StrokeId. GetStrokeId therefore never returns null, and even a
				// lookup such as Contains registers an unseen id.
				StrokeId strokeId = fMap[id] as StrokeId;
				if (strokeId == null)
				{
					strokeId = new StrokeId(id);
					fMap.Add(id, strokeId);
				}
				return strokeId;
			}
		}
		
		public StrokeId GetStrokeId(Stroke stroke)
		{
			return GetStrokeId(stroke.Id);
		}
		
		public StrokeIds CreateStrokeIds()
		{
			return new StrokeIds(this);
		}
		
		public StrokeIds CreateStrokeIds(Stroke stroke)
		{
			return new StrokeIds(this, stroke);
		}
		
		public StrokeIds CreateStrokeIds(Strokes strokes)
		{
			return new StrokeIds(this, strokes);
		}
		
		/// <summary>
		/// Re-keys each StrokeId after the ink is reloaded, pairing strokes[i] with strokeIds[i] by
		/// position, so strokes must hold at least strokeIds.Count items in the same order.
		/// All old keys are removed before any new one is set, so renumbered ids do not clash.
		/// </summary>
		internal void Remap(Strokes strokes, StrokeIds strokeIds)
		{
			lock (this)
			{
				for (int i=0; i<strokeIds.Count; i++)
					fMap.Remove(strokeIds[i].Id);

				for (int i=0; i<strokeIds.Count; i++)
				{
					
					//  Use the new ID to stroke id association
					int id = strokes[i].Id;
					
					// Update changes the shared object, so every list holding it sees the new id.
					// For example, if stroke 7 reloads as 3, key 7 is dropped and key 3 maps to
					// the same object, whose Id now reads 3.
					strokeIds[i].Update(id);
				
					fMap[id] = strokeIds[i];
				}
			}
		}
	}

	/// <summary>
	/// The list never holds the same StrokeId twice. Changes made with a Stroke also update the
	/// fStrokes cache directly, while changes made with a StrokeId or an index set it to null,
	/// because no Stroke object is at hand; GetStrokes rebuilds it later.
	/// </summary>
	public sealed class StrokeIds : IList
	{
		private InkIds fInkIds = null;
		private ArrayList fIds = null;
		private Strokes fStrokes = null;
		
		internal StrokeIds(InkIds inkIds) : base()
		{
			fInkIds = inkIds;
			fIds = new ArrayList();
			fStrokes = null;
		}
		
		internal StrokeIds(InkIds inkIds, Stroke stroke) : this(inkIds)
		{
			fIds.Add(fInkIds.GetStrokeId(stroke));
			fStrokes = fInkIds.Ink.CreateStrokes();
			fStrokes.Add(stroke);
		}

		/// <summary>
		/// A null strokes argument leaves an empty list with no cache; otherwise the cache is
		/// created from the passed collection's own Ink.
		/// </summary>
		internal StrokeIds(InkIds inkIds, Strokes strokes) : this(inkIds)
		{
			if (strokes != null)
				foreach (Stroke stroke in strokes)
					fIds.Add(fInkIds.GetStrokeId(stroke));
			
			if (strokes != null)
			{
				fStrokes = strokes.Ink.CreateStrokes();
				fStrokes.Add(strokes);
			}
		}
		
		public StrokeId this[int index]
		{
			get
			{
				lock (this)
				{
					return fIds[index] as StrokeId;
				}
			}
			set
			{
				lock (this)
				{
					fIds[index] = value;
				}
			}
		}

		/// <summary>
		/// The non-generic indexer casts its value, so storing anything other than a StrokeId
		/// throws InvalidCastException.
		/// </summary>
		object IList.this[int index]
		{
			get
			{
				return this[index];
			}
			set
			{
				this[index] = (StrokeId)value;
			}
		}
		
		public InkIds InkIds
		{
			get
			{
				return fInkIds;
			}
		}
		
		public Microsoft.Ink.Ink Ink
		{
			get
			{
				return fInkIds.Ink;
			}
		}
		
		public int Count
		{
			get
			{
				lock (this)
				{
					return fIds.Count;
				}
			}
		}
		
		bool ICollection.IsSynchronized
		{
			get
			{
				return true;
			}
		}
		
		/// <summary>
		/// Members that lock do so on this same object, so a caller locking SyncRoot shares their
		/// lock.
		/// </summary>
		object ICollection.SyncRoot
		{
			get
			{
				return this;
			}
		}

		bool IList.IsFixedSize
		{
			get
			{
				return false;
			}
		}

		bool IList.IsReadOnly
		{
			get
			{
				return false;
			}
		}
		
		public System.Collections.IEnumerator GetEnumerator()
		{
			lock (this)
			{
				// The enumerator walks a snapshot array, so changing the list during a foreach
				// does not invalidate it; Add(StrokeIds) and Remove(StrokeIds) depend on this when
				// they iterate.
				return (fIds.ToArray(typeof(StrokeId)) as StrokeId[]).GetEnumerator();
			}
		}
		
		void ICollection.CopyTo(Array array, int index)
		{
			fIds.CopyTo(array, index);
		}
		
		public void CopyTo(StrokeId[] array, int index)
		{
			((ICollection)this).CopyTo(array, index);
		}

		public bool Contains(Stroke stroke)
		{
			return Contains(fInkIds.GetStrokeId(stroke));
		}
		
		public bool Contains(int id)
		{
			return Contains(fInkIds.GetStrokeId(id));
		}
		
		public bool Contains(StrokeId strokeId)
		{
			lock (this)
			{
				return fIds.Contains(strokeId);
			}
		}

		bool IList.Contains(object item)
		{
			return Contains((StrokeId)item);
		}
		
		public int IndexOf(Stroke stroke)
		{
			lock (this)
			{
				return IndexOf(fInkIds.GetStrokeId(stroke));
			}
		}
		
		public int IndexOf(int id)
		{
			lock (this)
			{
				return IndexOf(fInkIds.GetStrokeId(id));
			}
		}
		
		public int IndexOf(StrokeId strokeId)
		{
			lock (this)
			{
				return fIds.IndexOf(strokeId);
			}
		}

		int IList.IndexOf(object item)
		{
			return IndexOf((StrokeId)item);
		}
		
		/// <summary>
		/// Returns the new index, or -1 if the stroke is already present; an existing cache
		/// receives the stroke so it does not need to be rebuilt.
		/// </summary>
		public int Add(Stroke stroke)
		{
			lock (this)
			{
				StrokeId strokeId = fInkIds.GetStrokeId(stroke);
				if (!fIds.Contains(strokeId))
				{
					int index = fIds.Add(strokeId);
					
					if (fStrokes != null)
						fStrokes.Add(stroke);
					
					return index;
				}
				
				return -1;
			}
		}
		
		public void Add(Strokes strokes)
		{
			foreach (Stroke stroke in strokes)
				Add(stroke);
		}
		
		public int Add(int id)
		{
			return Add(fInkIds.GetStrokeId(id));
		}

		/// <summary>
		/// The cache is dropped because a StrokeId alone gives no Stroke object to add to it.
		/// </summary>
		public int Add(StrokeId strokeId)
		{
			lock (this)
			{
				if (!fIds.Contains(strokeId))
				{
					int index = fIds.Add(strokeId);

					fStrokes = null;
					
					return index;
				}
				
				return -1;
			}
		}
		
		public void Add(StrokeIds strokeIds)
		{
			foreach (StrokeId strokeId in strokeIds)
				Add(strokeId);
		}

		int IList.Add(object item)
		{
			return Add((StrokeId)item);
		}
		
		public void Insert(int index, Stroke stroke)
		{
			lock (this)
			{
				StrokeId strokeId = fInkIds.GetStrokeId(stroke);
				if (!fIds.Contains(strokeId))
				{
					fIds.Insert(index, strokeId);
					
					if (fStrokes != null)
						fStrokes.Add(stroke);
				}
			}
		}
		
		/// <summary>
		/// Incrementing index keeps the batch in its own order: inserting a and b at 2 puts a at 2
		/// and b at 3. A duplicate is skipped, but it still uses up an index.
		/// </summary>
		public void Insert(int index, Strokes strokes)
		{
			foreach (Stroke stroke in strokes)
				Insert(index++, stroke);
		}
		
		public void Insert(int index, int id)
		{
			Insert(index, fInkIds.GetStrokeId(id));
		}

		public void Insert(int index, StrokeId strokeId)
		{
			lock (this)
			{
				if (!fIds.Contains(strokeId))
				{
					fIds.Insert(index, strokeId);

					fStrokes = null;
				}
			}
		}
		
		public void Insert(int index, StrokeIds strokeIds)
		{
			foreach (StrokeId strokeId in strokeIds)
				Insert(index++, strokeId);
		}

		void IList.Insert(int index, object item)
		{
			Insert(index, (StrokeId)item);
		}

		/// <summary>
		/// ArrayList.Remove ignores a missing item, so removing a stroke that is not in the list
		/// has no effect.
		/// </summary>
		public void Remove(Stroke stroke)
		{
			lock (this)
			{
				fIds.Remove(fInkIds.GetStrokeId(stroke));
				
				if (fStrokes != null)
					fStrokes.Remove(stroke);
			}
		}
		
		public void Remove(Strokes strokes)
		{
			foreach (Stroke stroke in strokes)
				Remove(stroke);
		}

		public void Remove(int id)
		{
			Remove(fInkIds.GetStrokeId(id));
		}

		public void Remove(StrokeId strokeId)
		{
			lock (this)
			{
				fIds.Remove(strokeId);
				
				fStrokes = null;
			}
		}

		public void Remove(StrokeIds strokeIds)
		{
			foreach (StrokeId strokeId in strokeIds)
				Remove(strokeId);
		}
		
		void IList.Remove(object item)
		{
			Remove((StrokeId)item);
		}

		public void RemoveAt(int index)
		{
			lock (this)
			{
				fIds.RemoveAt(index);
				
				fStrokes = null;
			}
		}

		public void Clear()
		{
			lock (this)
			{
				fIds.Clear();
				
				fStrokes = null;
			}
		}
		
		//  Since we cannot retrieve strokes from an ink object using an ID, we maintain a local
		//  cache of strokes, that need to be regenerated any time the ids[] array changes.
		public Strokes GetStrokes()
		{
			// The cache is rebuilt when it is null or holds any deleted stroke. If CreateStrokes
			// rejects the ids, for example because one is no longer in the ink, only the ids
			// still in the ink are kept.
			lock (this)
			{
				// The cache is reused only if it exists and none of its strokes has been deleted
				// from the ink.
				bool valid = (fStrokes != null);
				if (valid)
				{
					foreach (Stroke stroke in fStrokes)
					{
						if (stroke.Deleted)
						{
							valid = false;
							break;
						}
					}
				}
				
				if (!valid)
				{
					// Collects the current ids in list order, giving the input for CreateStrokes.
					int[] newIds = new int[fIds.Count];
					for (int i=0; i<fIds.Count; i++)
						newIds[i] = ((StrokeId)fIds[i]).Id;
					
					try
					{
						fStrokes = fInkIds.Ink.CreateStrokes(newIds);
					} catch (Exception)
					{
						// fIds is not trimmed here, so with ids 4, 9 and 12 where 9 is gone, Count
						// stays 3 while the cache holds only 4 and 12.
						fStrokes = fInkIds.Ink.CreateStrokes();
						foreach (int newId in newIds)
						{
							try
							{
								fStrokes.Add(fInkIds.Ink.CreateStrokes(new int[] { newId }));
							} catch (Exception)
							{
							}
						}
					}
				}
				
				// Returns a fresh collection, so callers that add to or remove from it leave the
				// cache unchanged.
				Strokes strokes = fStrokes.Ink.CreateStrokes();
				
				strokes.Add(fStrokes);
				
				return strokes;
			}
		}
		
		public StrokeId[] ToArray()
		{
			lock (this)
			{
				return fIds.ToArray(typeof(StrokeId)) as StrokeId[];
			}
		}
		
		/// <summary>
		/// Two lists are equal when they share the same InkIds object and hold the same ids in the
		/// same order, so 1,2 and 2,1 are not equal.
		/// </summary>
		public override bool Equals(object obj)
		{
			if (obj is StrokeIds)
			{
				StrokeIds other = obj as StrokeIds;
				
				if (other.fInkIds != fInkIds)
					return false;
				
				int[] a = new int[fIds.Count];
				for (int i=0; i<fIds.Count; i++)
					a[i] = ((StrokeId)fIds[i]).Id;
				
				int[] b = new int[other.fIds.Count];
				for (int i=0; i<other.fIds.Count; i++)
					b[i] = ((StrokeId)other.fIds[i]).Id;
				
				if (b.Length != a.Length)
					return false;
				
				for (int i=0; i<a.Length; i++)
					if (b[i] != a[i])
						return false;
				
				return true;
			} else {
				return false;
			}
		}
		
		/// <summary>
		/// The hash uses only fInkIds, which keeps equal lists at equal hashes; every list from one
		/// InkIds gets the same hash.
		/// </summary>
		public override int GetHashCode()
		{
			return fInkIds.GetHashCode();
		}
	}
	
	/// <summary>
	/// Identity object for a stroke whose integer id can change. It has no Equals override, so it
	/// compares by reference, which works because InkIds hands out a single instance per id.
	/// </summary>
	public class StrokeId
	{
		private int fId;

		internal StrokeId(int id) : base()
		{
			fId = id;
		}

		public int Id
		{
			get
			{
				lock (this)
				{
					return fId;
				}
			}
		}

		/// <summary>
		/// Called from InkIds.Remap, which also re-keys the map so that lookups by the new id find
		/// this object.
		/// </summary>
		internal void Update(int id)
		{
			lock (this)
			{
				fId = id;
			}
		}
	}
}
