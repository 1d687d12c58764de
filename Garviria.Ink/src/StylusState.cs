/*
 * Tracks the current stylus mode, the last non-temporary mode and the last eraser mode chosen.
 * Each change through the StylusMode setter raises ModeChanging before the field changes and
 * ModeChanged after, even when the same mode is set again. RestoreLastPermanentMode goes back from
 * a temporary mode to the remembered permanent one.
 */
using System;

namespace Garviria.Ink
{
	/// <summary>
	/// StylusState.
	/// </summary>
	public class StylusState
	{
		public StylusState()
		{
			Init();
		}

		public void RestoreLastPermanentMode()
		{
			// Does nothing, and raises no events, unless a temporary mode differs from the
			// remembered permanent one.
			if (fMode.Temporary && fMode != fLastPermanentMode)
			{
                OnModeChanging(EventArgs.Empty);
				fMode = fLastPermanentMode;
                OnModeChanged(EventArgs.Empty);
			}
		}

		public StylusMode StylusMode
		{
			get { return fMode; }
			set 
			{ 
                OnModeChanging(EventArgs.Empty);
				fMode = value; 
				if (!fMode.Temporary)
				{
					fLastPermanentMode = fMode;
				}
				// Any eraser mode that is set is also remembered for the EraserMode property.
				if (fMode is EraserMode)
				{
					fEraserMode = fMode as EraserMode;
				}
                OnModeChanged(EventArgs.Empty);
            }
		}

		public EraserMode EraserMode
		{
			get { return fEraserMode; }
			set
			{
				fEraserMode = value;
			}
		}

        public event EventHandler ModeChanging;
        public event EventHandler ModeChanged;

        protected virtual void OnModeChanging(EventArgs e)
        {
            if (ModeChanging != null)
            {
                ModeChanging(this, e);
            }
        }

        protected virtual void OnModeChanged(EventArgs e)
        {
            if (ModeChanged != null)
            {
                ModeChanged(this, e);
            }
        }

        // fields
		private StylusMode fMode;
		private StylusMode fLastPermanentMode;
		private EraserMode fEraserMode;

		// methods
		private void Init()
		{
			// Starts in pen mode, with that mode as the permanent one and a new default eraser
			// mode.
			fMode = new PenMode();
			fLastPermanentMode = fMode;
			fEraserMode = new EraserMode();
		}
	}
}
