/*
 * Defines command objects for editing and viewing, handed to an ICommandTarget for status checks
 * and execution. Most carry no data, and the command's type alone says what to do. A few hold a
 * parameter: a rotation angle, a snap-to-grid on/off state, or the stationery to apply. Each
 * parameter is settable after construction, so one instance can be reused with new values.
 */
using System.Windows.Forms;
using Garviria.Ink;

namespace Garviria.Ink {
  public class CutCommand : Command
  {
    public CutCommand() : base() {}
  }

  /// <summary>
  /// The ink turns a quarter turn, 90 degrees, when built with no argument.
  /// </summary>
  public class RotateInkCommand : Command
  {
    float fAngle = 90f;

    public RotateInkCommand() : base() {}

    public RotateInkCommand(float angle) : base() {
      this.fAngle = angle;
    }

    public float Angle {
      get { return this.fAngle; }
      set { this.fAngle = value; }
    }
  }

	public class CopyCommand : Command
	{
		public CopyCommand() : base() {}
	}

	public class PasteCommand : Command
	{
		public PasteCommand() : base() {}
  }

	public class DeleteCommand : Command
	{
		public DeleteCommand() : base() {}
  }

	public class UndoCommand : Command
	{
		public UndoCommand() : base() {}
  }

	public class RedoCommand : Command
	{
		public RedoCommand() : base() {}
  }

  public class CopyAsTextCommand : Command
  {
    public CopyAsTextCommand() : base() {}
  }

  public class SnapToGridCommand : Command
  {
    /// <summary>
    /// Defaults to true, so the no-argument constructor means snapping on.
    /// </summary>
    bool fState = true;

    public SnapToGridCommand() : base() {}

    public SnapToGridCommand(bool state) : base() {
      this.fState = state;
    }

    public bool State {
      get { return this.fState; }
      set { this.fState = value; }
    }
  }

  public class InsertPageCommand : Command
  {
    public InsertPageCommand() : base() {}
  }

  public class ChangeStationeryCommand : Command
  {
    /// <summary>
    /// Given at construction and replaceable through the property. Nothing here checks it for null.
    /// </summary>
    private Stationery fStationery;

    public ChangeStationeryCommand(Stationery stationery) : base()
    {
      fStationery = stationery;
    }

    public Stationery Stationery {
      get { return fStationery; }
      set { fStationery = value; }
    }
  }

  public class FitToWidthCommand : Command
  {
    public FitToWidthCommand() : base() {}
  }

  public class FitToHeightCommand : Command
  {
    public FitToHeightCommand() : base() {}
  }

  public class FitToPageCommand : Command
  {
    public FitToPageCommand() : base() {}
  }
}
