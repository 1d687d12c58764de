using System.Drawing;

using Microsoft.Ink;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// Stylus mode used while selecting elements.
	/// </summary>
	internal class SelectionMode : RubberBandMode
	{
		#region Private attributes.

		/// <summary>
		/// New selection modes start in the Element state, not None.
		/// </summary>
		private SelectionModeState	fState = SelectionModeState.Element;
		private Page				fCursorPage;
		private TextElement			fCursorElement;
		/// <summary>
		/// A character index within CursorElement; it is not range checked here.
		/// </summary>
		private int					fCursor;
		private bool				fKeyboardMode;

		#endregion

		#region Constructors and destructor.

		/// <summary>
		/// Class constructor.
		/// </summary>
		public SelectionMode()
		{
		}
		#endregion

		#region Public properties.
		/// <summary>
		/// Gets or sets the selection page.
		/// </summary>
		/// <remarks>This is the page into which the text cursor will next be placed.</remarks>
		public Page CursorPage
		{
			get
			{
				return(fCursorPage);
			}

			set
			{
				fCursorPage = value;
			}
		}


		/// <summary>
		/// Gets or sets the selection element.
		/// </summary>
		/// <remarks>This is the text element into which the text cursor will next be placed.</remarks>
		public TextElement CursorElement
		{
			get
			{
				return(fCursorElement);
			}

			set
			{
				fCursorElement = value;
			}
		}


		/// <summary>
		/// Gets or sets the text cursor position.
		/// </summary>
		/// <remarks>This is the character position within the text element into which the text cursor will next be placed.</remarks>
		public int Cursor
		{
			get
			{
				return(fCursor);
			}

			set
			{
				fCursor = value;
			}
		}


		/// <summary>
		/// Gets or sets the current selection mode state.
		/// </summary>
		public SelectionModeState	State
		{
			get
			{
				return(fState);
			}

			set
			{
				fState = value;
			}
		}

		/// <summary>
		/// Gets or sets the keyboard mode flag.
		/// </summary>
		public bool KeyboardMode
		{
			get
			{
				return(fKeyboardMode);
			}

			set
			{
				fKeyboardMode = value;
			}
		}
		#endregion
	}

	internal class ColumnSizeMode : StylusMode
	{
		private TextElement		fElement;
		/// <summary>
		/// Minus one marks no column or position until the constructor sets them.
		/// </summary>
		private int				fColumn = -1;
		private int				fInitialXPosition = -1;
		private int				fTrackingXPosition = -1;
		private Rectangle		fColumnRectangle = Rectangle.Empty;

		public ColumnSizeMode(TextElement element, int column, int initialXPosition, Rectangle initialColumnRectangle) : base(true)
		{
			fElement = element;

			fColumn = column;
			fInitialXPosition = initialXPosition;
			// Tracking starts at the initial position, so a drag with no movement has zero width
			// change.
			fTrackingXPosition = initialXPosition;
			fColumnRectangle = initialColumnRectangle;
		}

		public TextElement Element
		{
			get { return(fElement); }
		}

		public int Column
		{
			get { return (fColumn); }
		}

		public int InitialXPosition
		{
			get { return (fInitialXPosition); }
		}

		public int TrackingXPosition
		{
			get { return (fTrackingXPosition); }
			set { fTrackingXPosition = value; }
		}

		public Rectangle ColumnRectangle
		{
			get { return (fColumnRectangle); }
			set { fColumnRectangle = value; }
		}
	}
}
