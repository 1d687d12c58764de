using System.Drawing;
using System.Windows.Forms;

namespace Garviria.Ink
{
	using Microsoft.Ink;

	/// <summary>
	/// Writes ink with a pen.
	/// </summary>
	public class PenMode : WritingInstrumentMode
	{
		public PenMode()
		{
		}

		/// <summary>
		/// The name shown in the pen lists: the word Pen and the size's name.
		/// </summary>
		public string GetDisplayName()
		{
			return Strings.Load("Pen") + " (" + PenWidth.GetInfoByHeight(Size.Height).Name + ")";
		}
	}

	/// <summary>
	/// Writes transparent highlighter ink (the pen colour is masked with what lies beneath).
	/// </summary>
	public class HighlighterMode : WritingInstrumentMode
	{
		public HighlighterMode()
		{
			Attributes.Color = Color.Yellow;
			Attributes.PenTip = PenTip.Rectangle;
			Attributes.RasterOperation = RasterOperation.MaskPen;
			Attributes.IgnorePressure = true;
			Size = new Size(HighlighterWidth.Medium / 2, HighlighterWidth.Medium);
		}

		public string GetDisplayName()
		{
			return Strings.Load("Highlighter") + " (" + HighlighterWidth.GetInfoByHeight(Size.Height).Name + ")";
		}
	}

	/// <summary>
	/// Erases whole strokes or the points under the eraser.
	/// </summary>
	public class EraserMode : StylusMode
	{
		private InkOverlayEraserMode fMode = InkOverlayEraserMode.StrokeErase;
		private int fSize = 212;

		public EraserMode()
		{
		}

		/// <param name="mode">Stroke or point erasing.</param>
		/// <param name="size">The eraser width in ink units.</param>
		public EraserMode(InkOverlayEraserMode mode, int size)
		{
			fMode = mode;
			fSize = size;
		}

		public InkOverlayEraserMode Mode
		{
			get { return fMode; }
		}

		public int Size
		{
			get { return fSize; }
		}
	}

	/// <summary>
	/// Selects ink by drawing a lasso around it.
	/// </summary>
	public class LassoMode : StylusMode
	{
		public LassoMode()
		{
		}
	}

	/// <summary>
	/// The stylus acts as a mouse: it selects, moves and places the cursor.
	/// </summary>
	public class MouseMode : StylusMode
	{
		public MouseMode()
		{
		}
	}

	/// <summary>
	/// Drags a line to insert or remove vertical space. StartY of -1 means no drag is running.
	/// </summary>
	public class InsertSpaceMode : StylusMode
	{
		private int fStartY = -1;
		private int fEndY = -1;
		private int fOffsetY;

		public InsertSpaceMode()
		{
		}

		public int StartY
		{
			get { return fStartY; }
			set { fStartY = value; }
		}

		public int EndY
		{
			get { return fEndY; }
			set { fEndY = value; }
		}

		public int OffsetY
		{
			get { return fOffsetY; }
			set { fOffsetY = value; }
		}
	}

	/// <summary>
	/// Temporary mode of a drag made with the arrow keys: the data dragged and the point it has
	/// reached, in ink space.
	/// </summary>
	public class KeyboardMoveMode : StylusMode
	{
		private Point fMovePoint;
		private IDataObject fData;

		public KeyboardMoveMode(Point movePoint, IDataObject data) : base(true)
		{
			fMovePoint = movePoint;
			fData = data;
		}

		public Point MovePoint
		{
			get { return fMovePoint; }
			set { fMovePoint = value; }
		}

		public IDataObject Data
		{
			get { return fData; }
		}

		public int X
		{
			get { return fMovePoint.X; }
			set { fMovePoint.X = value; }
		}

		public int Y
		{
			get { return fMovePoint.Y; }
			set { fMovePoint.Y = value; }
		}
	}
}
