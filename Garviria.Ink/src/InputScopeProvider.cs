/*
 * Extends every WinForms control in the designer with an InputScope property. The chosen value is
 * kept per control in a Hashtable and passed to the text input framework through SetInputScope in
 * msctf.dll. Controls that were never assigned a value report InputScope.Default.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Garviria.Ink 
{
	[ProvideProperty("InputScope", typeof(Control))]
	public class InputScopeProvider : Component, IExtenderProvider 
	{
		private System.ComponentModel.Container components;

		[DllImport("msctf.dll")]
		private static extern int SetInputScope(IntPtr hwnd, InputScope inputScope);

		private Hashtable fExtendees = new Hashtable();

		public InputScopeProvider(IContainer container)
		{
			container.Add(this);
			InitializeComponent();
		}

		public InputScopeProvider()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing) 
		{
			if (disposing && components != null) 
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() 
		{
			components = new System.ComponentModel.Container();
		}
    
		public bool CanExtend(object extendee)	
		{
			// Only controls can take the extended property; any other object is refused.
			return extendee is Control;
		}

		[DefaultValue(InputScope.Default)]
		[Category("Behavior")]
		[Description("InputScope for field")]
		public InputScope GetInputScope(Control control)	
		{
			if (fExtendees.Contains(control))
				return ((InputScopeInfo)fExtendees[control]).InputScope;
			else
				return InputScope.Default;
		}
    
		public void SetInputScope(Control control, InputScope inputScope) 
		{
			// The first assignment stores a new holder, and later assignments change that holder
			// in place.
			if (!fExtendees.Contains(control))
				fExtendees[control] = new InputScopeInfo(inputScope);
			else
				((InputScopeInfo)fExtendees[control]).InputScope = inputScope;

			try
			{
				// Reading Handle creates the control's window if it does not exist yet. If the
				// library or its entry point is missing, the exception is swallowed, so the value
				// is still recorded and GetInputScope still returns it.
				SetInputScope(control.Handle, inputScope);
			}
			catch (DllNotFoundException){}
			catch (EntryPointNotFoundException){}
		}
    
		class InputScopeInfo 
		{
			// fields
			InputScope fInputScope;

			// constructors
			internal InputScopeInfo(InputScope inputScope)
			{
				fInputScope = inputScope;
			}

			// properties

			internal InputScope InputScope
			{
				get { return fInputScope; }
				set { fInputScope = value; }
			}
		}
	}
}
