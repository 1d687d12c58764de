using System.Drawing;

namespace Garviria.Ink 
{
	using Microsoft.Ink;

	/// <summary>
	/// The base StylusMode class
	/// </summary>
	public abstract class StylusMode
	{
		/// <summary>
		/// False unless the temporary constructor is used.
		/// </summary>
		private bool fTemporary;

		/// <summary>
		/// The constructor.
		/// </summary>
		protected StylusMode()
		{
		}

		/// <summary>
		/// Constructs a StylusMode.
		/// </summary>
		/// <param name="temporary">True if the mode is temporarily active.</param>
		protected StylusMode(bool temporary)
		{
			fTemporary = temporary;
		}

		/// <summary>
		/// True if the mode is a temporarily active mode.
		/// </summary>
		public bool Temporary
		{
			get { return(fTemporary); }
		}
	}
 
	/// <summary>
	///  Base class for a Highlighter or Pen.
	/// </summary>
	public abstract class WritingInstrumentMode : StylusMode
	{
		private DrawingAttributes fAttributes;

		/// <summary>
		/// Basic constructor.
		/// </summary>
		protected WritingInstrumentMode()
		{
			fAttributes = new DrawingAttributes();
			fAttributes.Color = Color.Black;
			fAttributes.IgnorePressure = false;
			fAttributes.PenTip = PenTip.Ball;
			// Width and height are in ink units, so the default pen tip is 30 by 30 units.
			fAttributes.Height = 30;
			fAttributes.Width = 30;
			fAttributes.RasterOperation = RasterOperation.CopyPen;
		}

		/// <summary>
		/// Gets the Microsoft.Ink.DrawingAttributes used to configure the drawing attributes, such as pen tip shape,for an Ink object.
		/// </summary>
		public DrawingAttributes Attributes
		{
			get { return(fAttributes); }
		}

		/// <summary>
		/// Gets or sets the size of the drawing point.
		/// </summary>
		/// <remarks>The Microsoft.Ink.DrawingAttributes Height and Width properties are 
		/// used to read or set the Size property.</remarks>
		public Size Size 
		{
			get
			{
				// The ink attributes hold floats; reading Size truncates them to whole units.
				return(new Size((int)fAttributes.Width, (int)fAttributes.Height));
			}

			set
			{
				fAttributes.Width = value.Width;
				fAttributes.Height = value.Height;
			}
		}
	}
}
