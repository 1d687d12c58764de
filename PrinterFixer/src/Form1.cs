/*
 * Builds a Windows Forms tool that checks and repairs a virtual capture printer. At construction
 * it reads HKLM registry keys to find which supported applications are installed, then keeps only
 * the installed Windows printers whose names match them. "Check for Errors" runs CheckForErrors,
 * which asks a fresh PrinterUtil to test each printing component and stores each result in the
 * public flag fields, then sets every status label to OK, Error or Warning. Any failing flag
 * enables "Fix Errors", and FixErrors repairs only the components whose flags are false. Because
 * the fix handler reads the flags left by the last check, a check must run first, and running the
 * check again is what confirms the repair.
 */
using System;
using System.Drawing;
using System.IO;
using Microsoft.Win32;
using System.Collections.Specialized;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing.Printing;
using System.Threading;

namespace PrinterFixer
	{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
		{
		private System.Windows.Forms.Button buttonDiagnose;
		private System.Windows.Forms.TextBox textBox1;

		// These members help see what is the latest version of the Garviria Printer
		private const string BackpackAppName= "Backpack 2.5";
		/// <summary>
		/// Stored in fInstalledApps as-is, so it must equal the printer's display name for the
		/// printer match at the end of the constructor to find it.
		/// </summary>
		public const string BackpackPrinterName = "Backpack Capture";
		private string fGarviriaAppsRegistryPath = @"SOFTWARE\Garviria Labs\GoBinder\Applications";
		private string fBlackboardAppsRegistryPath = @"SOFTWARE\Blackboard\Backpack";
		/// <summary>
		/// Application names that also serve as expected printer names; filled once in the
		/// constructor and passed to every PrinterUtil.
		/// </summary>
		public StringCollection fInstalledApps = new StringCollection();
		/// <summary>
		/// Subset of the installed Windows printers whose names matched an entry in fInstalledApps.
		/// </summary>
		public StringCollection fInstalledPrinters = new StringCollection();

		/// <summary>
		/// This flag drives the "Garviria Printer Port" label (labelPrinterPort) and the CopyAgilPrt
		/// repair.
		/// </summary>
		public bool fLatestAgilPrtVersion = false;
		/// <summary>
		/// Each flag is written only by CheckForErrors and read by both button handlers, so they
		/// hold the outcome of the most recent check. For fIsRegCleanupNeeded, true means a
		/// problem; for the others, false does.
		/// </summary>
		public bool fValidPrinter = false;
		public bool fValidSpoolDirectory = false;
		public bool fValidSpoolRegistry = false;
		public bool fValidPrinterDriverRegistry = false;
		public bool fValidGarviriaCapturePort = false;
		public bool fKeepPrintedDocuments = false;
		public bool fIsRegCleanupNeeded = false;
		/// <summary>
		/// Set by FixErrors so that a later clean check shows the reboot notice.
		/// </summary>
		public  bool fFixedSomething = false;

		private System.Windows.Forms.Button buttonFix;

		private System.Windows.Forms.Button buttonExit;

		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.GroupBox groupBox2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label labelPrinterPort;
		private System.Windows.Forms.Label labelSpoolKey;
		private System.Windows.Forms.Label labelSpoolDirectory;
		private System.Windows.Forms.Label labelPrintDriverKey;
		private System.Windows.Forms.Label labelPrinterValid;
		private System.Windows.Forms.Button buttonCopyLog;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label labelCapturePort;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label labelKeepPrintedDocuments;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label labelPrinterRegistryClean;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

			/// <summary>
			/// Detects installed applications, then installed matching printers; both lists must be
			/// filled before any PrinterUtil is built from them.
			/// </summary>
			public Form1()
			{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			string version;
			using (RegistryKey blackboardKey = Registry.LocalMachine.OpenSubKey(fBlackboardAppsRegistryPath))
			{
				try
				{
					// If the key is absent, OpenSubKey returns null and this line throws; a
					// non-numeric version part also throws in VersionComparer, and both are
					// swallowed by the empty catch below.
					version = blackboardKey.GetValue("ProductVersion").ToString();  // error if not installed
					// Strictly newer only: "2.5.2300" passes, but "2.5.2200" itself and
					// "2.5.2200.1" (four parts) do not.
					if (VersionComparer(version, "2.5.2200"))
					{
						fInstalledApps.Add(BackpackPrinterName);
						textBox1.Text += "Backpack 2.5 is installed" + System.Environment.NewLine;
					}
				}
				catch
				{
						// nothing
				}
			}
		
			// get list of Software linked to Garviria Virtual Printer
			RegistryKey installedSoftware;
			using (installedSoftware= Registry.LocalMachine.OpenSubKey(fGarviriaAppsRegistryPath))
			{
				try
				{
					// Matching is on registry value names only; the values themselves are never
					// read.
					foreach (string softwareName in installedSoftware.GetValueNames())
					{
						// Currently we only support Backpack, GoBinder, and PlanPlus
						if (softwareName == "Backpack")
						{
							fInstalledApps.Add("Blackboard Backpack");
							textBox1.Text += "Backpack 2.0 is installed." + System.Environment.NewLine;
						}
						if (softwareName == "GoBinder 2006")
						{
							fInstalledApps.Add("Garviria GoBinder");
							textBox1.Text += "GoBinder 2006 is installed." + System.Environment.NewLine;
						}
						if (softwareName == "PlanPlus for Windows")
						{
							fInstalledApps.Add("PlanPlus for Windows");
							textBox1.Text += "PlanPlus for Windows 5.0 is installed." + System.Environment.NewLine;
						}
					}
					if (fInstalledApps.Count < 1)
					{
						textBox1.Text += "There are no applications installed that use the Garviria Virtual Printer!" + Environment.NewLine;
					}
				}
				catch(Exception ex)
				{
					// Errors are logged only when nothing was found, including by the earlier
					// version check, so a failure here after a successful detection stays silent.
					if (fInstalledApps.Count < 1)
					{
						textBox1.Text += "Error looking for installed Garviria products." + System.Environment.NewLine;
						textBox1.Text +=  "    " + ex.Message + System.Environment.NewLine +
							ex.StackTrace + System.Environment.NewLine;
					}
				}
			}
			// fInstalledApps array should have names that match what is seen in the Client's printer list.
		
			foreach(string printer in System.Drawing.Printing.PrinterSettings.InstalledPrinters)
			{
				// eliminate printers who's names are not in the fInstalledApps array
				foreach (string software in fInstalledApps)
				{
					string name = software;  // local copy so the value stored in fInstalledApps stays unchanged
					// This one application's printer name differs from its stored name, so the
					// comparison uses the longer printer name instead.
					if (software == "PlanPlus for Windows")
						name = "QuadeLin PlanPlus for Windows";
					// Exact, case-sensitive comparison against the printer name Windows reports.
					if (name == printer)
					{
						fInstalledPrinters.Add(printer);
						textBox1.Text += "The printer \"" + printer + "\" is installed." + System.Environment.NewLine;
					}
				}
			}
		}  // Form1()

			/// <summary>
			/// Clean up any resources being used.
			/// </summary>
			protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
			{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Form1));
			this.buttonDiagnose = new System.Windows.Forms.Button();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.buttonFix = new System.Windows.Forms.Button();
			this.buttonExit = new System.Windows.Forms.Button();
			this.groupBox1 = new System.Windows.Forms.GroupBox();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.labelPrinterRegistryClean = new System.Windows.Forms.Label();
			this.label9 = new System.Windows.Forms.Label();
			this.labelKeepPrintedDocuments = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.labelCapturePort = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.labelPrinterValid = new System.Windows.Forms.Label();
			this.labelPrintDriverKey = new System.Windows.Forms.Label();
			this.labelSpoolDirectory = new System.Windows.Forms.Label();
			this.labelSpoolKey = new System.Windows.Forms.Label();
			this.labelPrinterPort = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.buttonCopyLog = new System.Windows.Forms.Button();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// buttonDiagnose
			// 
			this.buttonDiagnose.Location = new System.Drawing.Point(8, 456);
			this.buttonDiagnose.Name = "buttonDiagnose";
			this.buttonDiagnose.Size = new System.Drawing.Size(96, 23);
			this.buttonDiagnose.TabIndex = 0;
			this.buttonDiagnose.Text = "Check for Errors";
			this.buttonDiagnose.Click += new System.EventHandler(this.buttonDiagnose_Click);
			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(16, 256);
			this.textBox1.Multiline = true;
			this.textBox1.Name = "textBox1";
			this.textBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.textBox1.Size = new System.Drawing.Size(336, 184);
			this.textBox1.TabIndex = 2;
			this.textBox1.Text = "";
			this.textBox1.WordWrap = false;
			// 
			// buttonFix
			// 
			this.buttonFix.Enabled = false;
			this.buttonFix.Location = new System.Drawing.Point(113, 456);
			this.buttonFix.Name = "buttonFix";
			this.buttonFix.Size = new System.Drawing.Size(72, 23);
			this.buttonFix.TabIndex = 3;
			this.buttonFix.Text = "Fix Errors";
			this.buttonFix.Click += new System.EventHandler(this.buttonFix_Click);
			// 
			// buttonExit
			// 
			this.buttonExit.Location = new System.Drawing.Point(280, 456);
			this.buttonExit.Name = "buttonExit";
			this.buttonExit.TabIndex = 4;
			this.buttonExit.Text = "Exit";
			this.buttonExit.Click += new System.EventHandler(this.buttonExit_Click);
			// 
			// groupBox1
			// 
			this.groupBox1.Location = new System.Drawing.Point(8, 240);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.Size = new System.Drawing.Size(352, 208);
			this.groupBox1.TabIndex = 5;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Printer Diagnostic Log";
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.labelPrinterRegistryClean);
			this.groupBox2.Controls.Add(this.label9);
			this.groupBox2.Controls.Add(this.labelKeepPrintedDocuments);
			this.groupBox2.Controls.Add(this.label7);
			this.groupBox2.Controls.Add(this.labelCapturePort);
			this.groupBox2.Controls.Add(this.label6);
			this.groupBox2.Controls.Add(this.labelPrinterValid);
			this.groupBox2.Controls.Add(this.labelPrintDriverKey);
			this.groupBox2.Controls.Add(this.labelSpoolDirectory);
			this.groupBox2.Controls.Add(this.labelSpoolKey);
			this.groupBox2.Controls.Add(this.labelPrinterPort);
			this.groupBox2.Controls.Add(this.label5);
			this.groupBox2.Controls.Add(this.label4);
			this.groupBox2.Controls.Add(this.label3);
			this.groupBox2.Controls.Add(this.label2);
			this.groupBox2.Controls.Add(this.label1);
			this.groupBox2.Location = new System.Drawing.Point(8, 8);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(352, 216);
			this.groupBox2.TabIndex = 6;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Printing Components";
			// 
			// labelPrinterRegistryClean
			// 
			this.labelPrinterRegistryClean.Location = new System.Drawing.Point(216, 192);
			this.labelPrinterRegistryClean.Name = "labelPrinterRegistryClean";
			this.labelPrinterRegistryClean.Size = new System.Drawing.Size(100, 16);
			this.labelPrinterRegistryClean.TabIndex = 15;
			this.labelPrinterRegistryClean.Text = "?";
			// 
			// label9
			// 
			this.label9.Location = new System.Drawing.Point(16, 192);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(192, 16);
			this.label9.TabIndex = 14;
			this.label9.Text = "Printer Registry Clean";
			// 
			// labelKeepPrintedDocuments
			// 
			this.labelKeepPrintedDocuments.Location = new System.Drawing.Point(216, 168);
			this.labelKeepPrintedDocuments.Name = "labelKeepPrintedDocuments";
			this.labelKeepPrintedDocuments.TabIndex = 13;
			this.labelKeepPrintedDocuments.Text = "?";
			// 
			// label7
			// 
			this.label7.Location = new System.Drawing.Point(16, 168);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(192, 23);
			this.label7.TabIndex = 12;
			this.label7.Text = "Keep Printed Documents";
			// 
			// labelCapturePort
			// 
			this.labelCapturePort.Location = new System.Drawing.Point(216, 144);
			this.labelCapturePort.Name = "labelCapturePort";
			this.labelCapturePort.TabIndex = 11;
			this.labelCapturePort.Text = "?";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(16, 144);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(192, 23);
			this.label6.TabIndex = 10;
			this.label6.Text = "Garviria Capture Port";
			// 
			// labelPrinterValid
			// 
			this.labelPrinterValid.Location = new System.Drawing.Point(216, 120);
			this.labelPrinterValid.Name = "labelPrinterValid";
			this.labelPrinterValid.TabIndex = 9;
			this.labelPrinterValid.Text = "?";
			// 
			// labelPrintDriverKey
			// 
			this.labelPrintDriverKey.Location = new System.Drawing.Point(216, 96);
			this.labelPrintDriverKey.Name = "labelPrintDriverKey";
			this.labelPrintDriverKey.TabIndex = 8;
			this.labelPrintDriverKey.Text = "?";
			// 
			// labelSpoolDirectory
			// 
			this.labelSpoolDirectory.Location = new System.Drawing.Point(216, 72);
			this.labelSpoolDirectory.Name = "labelSpoolDirectory";
			this.labelSpoolDirectory.TabIndex = 7;
			this.labelSpoolDirectory.Text = "?";
			// 
			// labelSpoolKey
			// 
			this.labelSpoolKey.Location = new System.Drawing.Point(216, 48);
			this.labelSpoolKey.Name = "labelSpoolKey";
			this.labelSpoolKey.TabIndex = 6;
			this.labelSpoolKey.Text = "?";
			// 
			// labelPrinterPort
			// 
			this.labelPrinterPort.Location = new System.Drawing.Point(216, 24);
			this.labelPrinterPort.Name = "labelPrinterPort";
			this.labelPrinterPort.TabIndex = 5;
			this.labelPrinterPort.Text = "?";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(16, 120);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(192, 23);
			this.label5.TabIndex = 4;
			this.label5.Text = "Windows reports the printer is valid";
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 72);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(192, 23);
			this.label4.TabIndex = 3;
			this.label4.Text = "Spool Directory Exists";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 96);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(192, 23);
			this.label3.TabIndex = 2;
			this.label3.Text = "Printer Driver Registry Key";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(16, 48);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(192, 23);
			this.label2.TabIndex = 1;
			this.label2.Text = "SpoolDirectory Registry Key";
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 24);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(192, 23);
			this.label1.TabIndex = 0;
			this.label1.Text = "Garviria Printer Port";
			// 
			// buttonCopyLog
			// 
			this.buttonCopyLog.Location = new System.Drawing.Point(194, 456);
			this.buttonCopyLog.Name = "buttonCopyLog";
			this.buttonCopyLog.TabIndex = 7;
			this.buttonCopyLog.Text = "Copy Log";
			this.buttonCopyLog.Click += new System.EventHandler(this.buttonCopyLog_Click);
			// 
			// Form1
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(368, 484);
			this.Controls.Add(this.buttonCopyLog);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.buttonExit);
			this.Controls.Add(this.buttonFix);
			this.Controls.Add(this.textBox1);
			this.Controls.Add(this.buttonDiagnose);
			this.Controls.Add(this.groupBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.Name = "Form1";
			this.Text = "Garviria Printer Diagnostic and Fixup";
			this.groupBox2.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

			/// <summary>
			/// The main entry point for the application.
			/// </summary>
		[STAThread]
		static void Main() 
		{
			// [STAThread] on Main is needed both for Windows Forms and for the clipboard call in
			// buttonCopyLog_Click.
			Application.Run(new Form1());
		}

		private void buttonExit_Click(object sender, System.EventArgs e)
		{
			// Disposing the main form destroys its handle, which ends the Application.Run loop in
			// Main.
			this.Dispose();
		}

		private void buttonCopyLog_Click(object sender, System.EventArgs e)
		{
			// Passing true keeps the text on the clipboard after this program exits.
			Clipboard.SetDataObject(this.textBox1.Text, true);   // put text on clipboard
		}

		private void buttonDiagnose_Click(object sender, System.EventArgs e)
			{
			// Remember data structures store state information
			CheckForErrors();
			// Keep Printed Documents and registry cleanup only show "Warning", yet either one
			// still enables the Fix button.
			if (! fLatestAgilPrtVersion || ! fValidPrinter ||
				! fValidSpoolDirectory || ! fValidSpoolRegistry || ! fValidPrinterDriverRegistry ||
				! fValidGarviriaCapturePort || ! fKeepPrintedDocuments || fIsRegCleanupNeeded)
				buttonFix.Enabled = true;  // Show button 
			else
			{
				// Everything fine
				textBox1.Text += System.Environment.NewLine + "No printer installation errors detected.";
				textBox1.Text += System.Environment.NewLine + "If the printer still doesn't work please copy the contents of this textbox and email it to support@vendor.example," + System.Environment.NewLine;
				// fFixedSomething is set only by a previous fix, so this notice appears only on a
				// clean check that follows a repair.
				if(fFixedSomething) 
				{
					System.Windows.Forms.MessageBox.Show("This utility fixed at least one printer configuration problem." + System.Environment.NewLine +
						"A Reboot may be required to complete the fix." + System.Environment.NewLine +
						"If printing doesn't work please Restart your computer and try again." + System.Environment.NewLine +
						"     Thank You!","Reboot May Be Required");
				}

			}

			if (! fLatestAgilPrtVersion)
			{
				this.labelPrinterPort.Text = "Error";
				this.labelPrinterPort.ForeColor = System.Drawing.Color.Red;
			}
			else
			{
				this.labelPrinterPort.Text = "OK";
				this.labelPrinterPort.ForeColor = System.Drawing.Color.Green;
			}

			if (! fValidSpoolDirectory)
			{
				this.labelSpoolDirectory.Text = "Error";
				this.labelSpoolDirectory.ForeColor = System.Drawing.Color.Red;
			}
			else
			{
				this.labelSpoolDirectory.Text = "OK";
				this.labelSpoolDirectory.ForeColor = System.Drawing.Color.Green;
			}

			if (! fValidPrinter)
			{
				this.labelPrinterValid.Text = "Error";
				this.labelPrinterValid.ForeColor = System.Drawing.Color.Red;
			}
			else
			{
				this.labelPrinterValid.Text = "OK";
				this.labelPrinterValid.ForeColor = System.Drawing.Color.Green;
			}

			if (! fValidSpoolRegistry)
			{
				this.labelSpoolKey.Text = "Error";
				this.labelSpoolKey.ForeColor = System.Drawing.Color.Red;
			}
			else
			{
				this.labelSpoolKey.Text = "OK";
				this.labelSpoolKey.ForeColor = System.Drawing.Color.Green;
			}

			if (! fValidPrinterDriverRegistry)
			{
				this.labelPrintDriverKey.Text = "Error";
				this.labelPrintDriverKey.ForeColor = System.Drawing.Color.Red;
			}
			else
			{
				this.labelPrintDriverKey.Text = "OK";
				this.labelPrintDriverKey.ForeColor = System.Drawing.Color.Green;
			}
			if (! fValidGarviriaCapturePort)
			{
				this.labelCapturePort.Text = "Error";
				this.labelCapturePort.ForeColor = System.Drawing.Color.Red;
			}
			else
			{
				this.labelCapturePort.Text = "OK";
				this.labelCapturePort.ForeColor = System.Drawing.Color.Green;
			}
			if (! fKeepPrintedDocuments)
			{
				this.labelKeepPrintedDocuments.Text = "Warning";
				this.labelKeepPrintedDocuments.ForeColor = System.Drawing.Color.OliveDrab;
			}
			else
			{
				this.labelKeepPrintedDocuments.Text = "OK";
				this.labelKeepPrintedDocuments.ForeColor = System.Drawing.Color.Green;
			}
			if (fIsRegCleanupNeeded)
			{
				this.labelPrinterRegistryClean.Text = "Warning";
				this.labelPrinterRegistryClean.ForeColor = System.Drawing.Color.OliveDrab;
			}
			else
			{
				this.labelPrinterRegistryClean.Text = "OK";
				this.labelPrinterRegistryClean.ForeColor = System.Drawing.Color.Green;
			}
		}

		/// <summary>
		/// FixErrors does not update the flags, so these branches read the results of the last
		/// check and mark as "Fixed" each component a repair was attempted for. The registry-clean
		/// label is not touched here.
		/// </summary>
		private void buttonFix_Click(object sender, System.EventArgs e)
			{
			FixErrors();
			if (! fValidGarviriaCapturePort)
			{
				this.labelCapturePort.Text = "Fixed";
				this.labelCapturePort.ForeColor = System.Drawing.Color.DarkOrange;
			}
			if (! fLatestAgilPrtVersion)
			{
				this.labelPrinterPort.Text = "Fixed";
				this.labelPrinterPort.ForeColor = System.Drawing.Color.DarkOrange;
			}
			if (! fValidPrinter)
			{
				this.labelPrinterValid.Text = "Fixed";
				this.labelPrinterValid.ForeColor = System.Drawing.Color.DarkOrange;
			}
			if (! fValidSpoolDirectory)
			{
				this.labelSpoolDirectory.Text = "Fixed";
				this.labelSpoolDirectory.ForeColor = System.Drawing.Color.DarkOrange;
			}
			if (! fValidSpoolRegistry)
			{
				this.labelSpoolKey.Text = "Fixed";
				this.labelSpoolKey.ForeColor = System.Drawing.Color.DarkOrange;
			}
			if (! fValidPrinterDriverRegistry)
			{
				this.labelPrintDriverKey.Text = "Fixed";
				this.labelPrintDriverKey.ForeColor = System.Drawing.Color.DarkOrange;
			}
			if (! fKeepPrintedDocuments)
			{
				this.labelKeepPrintedDocuments.Text = "Fixed";
				this.labelKeepPrintedDocuments.ForeColor = System.Drawing.Color.DarkOrange;
			}
		}

		/// <summary>
		/// A new PrinterUtil is built from the shared collections on each call; the flags decide
		/// which repairs run.
		/// </summary>
		private void FixErrors()
			{
			// Remember data structures store state information
			PrinterUtil printerUtil = new PrinterUtil(fInstalledApps,fInstalledPrinters);
			// The capture port entry is created before the printer install below.
			if (! fValidGarviriaCapturePort)
				printerUtil.CreateCapturePortRegistryKey();

			if ( ! fLatestAgilPrtVersion)
				printerUtil.CopyAgilPrt();

			if (! fValidPrinter)
			{
				// The two-second pause gives Windows time to register the new printer before the
				// spool registry key is written for it.
				printerUtil.InstallPrinter();
				// We need to wait so the Printers folder can see the new printer
				Thread.Sleep(2000);	
				
				// If the spool registry flag is also false, CreateSpoolRegistryKey runs a second
				// time further down.
				printerUtil.CreateSpoolRegistryKey();   //Optimistically in case install is slow
			}

			if ( ! fValidSpoolDirectory)
				printerUtil.CreateSpoolDirectory();

			if ( ! fValidSpoolRegistry)
				printerUtil.CreateSpoolRegistryKey();
			
			if ( ! fValidPrinterDriverRegistry)
				printerUtil.CreatePrinterDriverRegistryKey();

			if (! fKeepPrintedDocuments)
				printerUtil.EnableKeepPrintedDocuments();

			// always cleanup the registry to remove unnecessary returns
			printerUtil.CleanupPrinterRegistry();
			// All repair messages are appended to the log in one piece, after every step has run.
			textBox1.Text += printerUtil.logText;

            // Disable the fix button
            buttonFix.Enabled = false;
			// The fix button stays disabled until the next check finds a problem again.
			fFixedSomething = true;
		}

		private void CheckForErrors()
			{
			// The previous cursor is saved so it can be restored after the checks finish.
			System.Windows.Forms.Cursor currentCursor = this.Cursor;
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
			// Remember data structures store state information
			PrinterUtil printerUtil = new PrinterUtil(fInstalledApps,fInstalledPrinters);
			fLatestAgilPrtVersion = printerUtil.CheckAgilPrtVersion();
			fValidPrinterDriverRegistry = printerUtil.CheckPrinterDriverRegistryValue();
			// One registry check sets both flags, so the spool directory and spool key labels
			// always show the same result.
			fValidSpoolDirectory = fValidSpoolRegistry = printerUtil.CheckSpoolDirectoryRegistryValue();
			fValidPrinter = printerUtil.CheckIfPrinterIsValid();
			fValidGarviriaCapturePort=printerUtil.CheckGarviriaCapturePort();
			fKeepPrintedDocuments = printerUtil.CheckKeepPrintedDocuments();
			fIsRegCleanupNeeded = printerUtil.IsRegCleanupNeeded();
			textBox1.Text += printerUtil.logText;
			this.Cursor = currentCursor;
		}

		/// <summary>
		/// Returns true only when version1 is strictly newer than version2 and both have the same
		/// number of dot-separated parts. Parts are compared as integers from left to right, and
		/// the first part that differs decides the result. For "2.5.2300" against "2.5.2200": 2
		/// equals 2, 5 equals 5, then 2300 &gt; 2200, so the result is true. Equal versions fall
		/// through to false. A non-numeric part makes Convert.ToInt32 throw.
		/// </summary>
		private bool VersionComparer(string version1, string version2) 
		{
			string[] v1 = version1.Split('.');
			string[] v2 = version2.Split('.');
			// Different part counts are never compared, so "2.6" against "2.5.2200" returns false.
			if (v1.Length != v2.Length)
				return false;
			for (int i = 0; i < v1.Length; i++)
			{
				if (Convert.ToInt32(v1[i]) > Convert.ToInt32(v2[i]))
					return true;
				if (Convert.ToInt32(v1[i]) < Convert.ToInt32(v2[i]))
					return false;
			}
			return false;
		}

	}
}
