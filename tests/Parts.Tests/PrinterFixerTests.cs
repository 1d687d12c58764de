using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

public class PrinterFixerTests
{
	static readonly string Work = Isolation.Work;

	public PrinterFixerTests()
	{
		Isolation.Ensure();
	}

	static void Click(Form form, string handler)
	{
		form.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, EventArgs.Empty });
	}

	static T Get<T>(Form form, string field)
	{
		return (T)form.GetType().GetField(field, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
	}

	[Fact]
	public void DiagnoseFixCopyAndExit()
	{
		using (var apps = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Garviria Labs\GoBinder\Applications"))
		{
			apps.SetValue("GoBinder 2006", "");
			apps.SetValue("Backpack", "");
		}
		// GoBinder's printer is installed, Backpack's is missing.
		Directory.CreateDirectory(Path.Combine(Work, "stub"));
		File.WriteAllText(Path.Combine(Work, "stub", "printers"), "Garviria GoBinder\n");
		using (var printer = Registry.LocalMachine.CreateSubKey(@"SYSTEM\CurrentControlSet\Control\Print\Printers\Garviria GoBinder"))
		{
			printer.SetValue("Attributes", 0x240);
			printer.SetValue("Printer Driver", "Other");
		}
		Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Ports").Close();

		var form = new PrinterFixer.Form1();
		form.Show();
		var log = Get<TextBox>(form, "textBox1");
		Assert.Contains("GoBinder 2006 is installed.", log.Text);

		Click(form, "buttonDiagnose_Click");
		// PrinterUtil's own log reaches the form's log box.
		Assert.Contains("HKLM\\...\\Garviria GoBinder\\Printer Driver = \"Other\"", log.Text);
		Assert.Contains("The Garviria Capture Port does NOT exist.", log.Text);
		Assert.Equal("Error", Get<Label>(form, "labelPrintDriverKey").Text);
		Assert.Equal("Warning", Get<Label>(form, "labelKeepPrintedDocuments").Text);
		Assert.Contains("Windows reports that the printer is valid: \"Garviria GoBinder\"", log.Text);
		Assert.Contains("Windows reports the printer is INVALID: \"Blackboard Backpack\"", log.Text);
		Assert.Equal("Error", Get<Label>(form, "labelPrinterValid").Text);
		Assert.True(Get<Button>(form, "buttonFix").Enabled);

		Click(form, "buttonFix_Click");
		Assert.Contains("Re-installed the Blackboard Backpack Printer.", log.Text);
		Assert.Contains("Set the registry value for the Garviria Capture Port", log.Text);
		Assert.Contains("Set the registry value for Garviria GoBinder \"Printer Driver\".", log.Text);
		// No driver folder holds AgilPrt.dll here, so its copy is not reported as fixed.
		Assert.DoesNotContain("Fixed the Garviria Printer Port", log.Text);
		Assert.Equal("Fixed", Get<Label>(form, "labelCapturePort").Text);
		Assert.False(Get<Button>(form, "buttonFix").Enabled);
		using (var ports = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion\Ports"))
			Assert.NotNull(ports.GetValue("Garviria Capture Port"));
		// The net.exe stand-in restarted the spooler; the clean-up kept the installed printer's key.
		Assert.Equal("running", File.ReadAllText(Path.Combine(Work, "stub", "spooler")).Trim());
		Assert.NotNull(Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Control\Print\Printers\Garviria GoBinder"));

		Click(form, "buttonDiagnose_Click");
		Assert.Contains("Windows reports that the printer is valid: \"Blackboard Backpack\"", log.Text);
		Assert.Equal("OK", Get<Label>(form, "labelPrinterValid").Text);

		Click(form, "buttonCopyLog_Click");
		Assert.Equal(log.Text, Clipboard.GetText());

		Click(form, "buttonExit_Click");
		Assert.True(form.IsDisposed);
	}
}
