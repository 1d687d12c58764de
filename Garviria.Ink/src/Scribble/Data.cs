/*
 * Serves data through the Windows Forms IDataObject interface, producing it only when asked: names
 * registered with AddFormat answer GetFormats and GetDataPresent, every GetData overload ends in
 * the abstract GetDelayedData, and SetData stores nothing.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace Garviria.Ink.Scribble {
	internal abstract class Data : IDataObject {
		/// <summary>
		/// Format names are kept in the order they were added, and duplicates are not removed.
		/// </summary>
		private ArrayList fFormats = new ArrayList();

		public Data() {
		}

		public void AddFormat( string format ) {
			fFormats.Add( format );
		}

		#region IDataObject Members

		public object GetData( string format, bool autoConvert ) {
			return GetDelayedData( format, autoConvert );
		}

		public string[] GetFormats( bool autoConvert ) {
			return (string[])fFormats.ToArray( typeof( string ) );
		}

		/// <summary>
		/// Checks for an exact, case-sensitive match against the registered names, and autoConvert
		/// is ignored.
		/// </summary>
		public bool GetDataPresent( string format, bool autoConvert ) {
			foreach( string f in fFormats ) {
				if( format == f ) {
					return true;
				}
			}
			return false;
		}

		public void SetData( string format, bool autoConvert, object data ) {
			// not supported
		}

		#endregion

		public object GetData( string format ) {
			return GetData( format, true );
		}

		/// <summary>
		/// The format reaches GetDelayedData as the type's full name, taken from Type.ToString.
		/// </summary>
		public object GetData( Type format ) {
			return GetData( format.ToString(), true );
		}

		public string[] GetFormats() {
			return GetFormats( true );
		}

		public bool GetDataPresent( string format ) {
			return GetDataPresent( format, true );
		}

		public bool GetDataPresent( Type format ) {
			return GetDataPresent( format.ToString(), true );
		}

		public void SetData( object data ) {
			SetData( data.ToString(), true, data );
		}

		public void SetData( Type format, object data ) {
			SetData( data.ToString(), true, data );
		}

		public void SetData( string format, object data ) {
			SetData( format, true, data );
		}

		public abstract object GetDelayedData( string format, bool autoConvert );
	}
}
