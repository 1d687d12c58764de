/*
 * Base for undoable edits on a Doodle: subclasses reverse or reapply themselves given a Selection
 * and return a Selection.
 */
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Ink;

namespace Garviria.Ink.EditOperations
{
	internal abstract class EditOperation 
	{
		private Doodle fDoodle;
		/// <summary>
		/// Stays null until SetUpdateDelegate is called.
		/// </summary>
		protected UpdateThumbnail m_UpdateThumbnail;

		public EditOperation(Doodle doodle) 
		{
			fDoodle = doodle;
		}
		public Doodle Doodle
		{
			get
			{
				return fDoodle;
			}
		}
		/// <summary>
		/// Returns 1000 unless a subclass overrides it.
		/// </summary>
		public virtual int Size
		{
			get
			{
				return 1000;
			}
		}

		public void SetUpdateDelegate(UpdateThumbnail in_Update)
		{	
			m_UpdateThumbnail = in_Update;
		}
		public abstract Selection Undo(Selection selection);
		public abstract Selection Redo(Selection selection);
	}
}
