using System;
using System.Drawing;
using System.Windows.Forms;
using Garviria.Html;
using WebBrowser = Garviria.Html.WebBrowser;

// A caller of Garviria.Html: a window with the browser control, an address box, and buttons to go
// back and forward, reload, stop, go home, find text, save, print and capture the page as EMF, and
// to send the page's first frame to the address and show that frame's source.
// Run: HtmlExample [address]
static class Program
{
	static ToolStripButton Button(ToolStrip tools, string text, EventHandler click)
	{
		ToolStripButton button = new ToolStripButton(text);
		button.Click += click;
		tools.Items.Add(button);
		return button;
	}

	[STAThread]
	static void Main(string[] args)
	{
		Form form = new Form();
		form.Size = new Size(1100, 600);
		WebBrowser browser = new WebBrowser();
		browser.Dock = DockStyle.Fill;
		ToolStrip tools = new ToolStrip();
		StatusStrip status = new StatusStrip();
		ToolStripStatusLabel statusText = new ToolStripStatusLabel();
		status.Items.Add(statusText);

		ToolStripButton back = Button(tools, "Back", delegate { browser.GoBack(); });
		ToolStripButton forward = Button(tools, "Forward", delegate { browser.GoForward(); });
		back.Enabled = forward.Enabled = false;
		Button(tools, "Refresh", delegate { browser.Refresh(); });
		Button(tools, "Stop", delegate { browser.Stop(); });
		Button(tools, "Home", delegate { browser.GoHome(); });
		ToolStripTextBox address = new ToolStripTextBox();
		address.Size = new Size(300, 25);
		// Under Mono a tool-strip text box is as wide as its text box's text: give both boxes their width.
		address.TextBox.MinimumSize = address.TextBox.MaximumSize = new Size(300, 0);
		address.KeyDown += delegate(object sender, KeyEventArgs e) { if (e.KeyCode == Keys.Enter) browser.Navigate(address.Text); };
		tools.Items.Add(address);
		ToolStripTextBox find = new ToolStripTextBox();
		find.TextBox.MinimumSize = find.TextBox.MaximumSize = new Size(100, 0);
		tools.Items.Add(find);
		Button(tools, "Find", delegate
		{
			if (!Equals(browser.Execute(Command.Find, ExecuteOption.DontPromptUser, find.Text), true))
				statusText.Text = "Not found: " + find.Text;
		});
		Button(tools, "Save As", delegate { browser.Execute(Command.SaveAs, ExecuteOption.PromptUser); });
		Button(tools, "Print", delegate { browser.Execute(Command.Print, ExecuteOption.PromptUser); });
		Button(tools, "Frame", delegate { if (browser.Frames.Count > 0) browser.Frames[0].Navigate(address.Text); });
		Button(tools, "Frame Source", delegate
		{
			if (browser.Frames.Count > 0)
				MessageBox.Show(form, browser.Frames[0].GetSource(), "Source of the first frame");
		});
		Button(tools, "EMF", delegate
		{
			using (SaveFileDialog dialog = new SaveFileDialog())
			{
				dialog.Filter = "Enhanced metafile (*.emf)|*.emf";
				if (dialog.ShowDialog(form) == DialogResult.OK)
					new Emf(browser).Save(dialog.FileName);
			}
		});

		browser.CommandStateChanged += delegate(object sender, CommandStateChangedEventArgs e)
		{
			if (e.Command == CommandStateChangedConstants.NavigateBack)
				back.Enabled = e.Enable;
			else if (e.Command == CommandStateChangedConstants.NavigateForward)
				forward.Enabled = e.Enable;
		};
		browser.TitleChanged += delegate(object sender, TitleChangedEventArgs e) { form.Text = e.Text; };
		browser.NavigateComplete += delegate(object sender, NavigateCompleteEventArgs e)
		{
			if (e.WebBrowser == browser)
				address.Text = e.Url;
		};
		browser.NavigateError += delegate(object sender, NavigateErrorEventArgs e)
		{
			statusText.Text = "Could not load " + e.Url + " (" + e.StatusCode.ToString("X8") + ")";
		};
		browser.DocumentComplete += delegate(object sender, DocumentCompleteEventArgs e)
		{
			if (e.WebBrowser == browser)
				statusText.Text = "Done, " + browser.Frames.Count + " frame(s)";
		};

		form.Controls.Add(browser);
		form.Controls.Add(tools);
		form.Controls.Add(status);
		browser.Navigate(args.Length > 0 ? args[0]
			: "about:<html><head><title>Html example</title></head><body>Type an address above and press Enter.</body></html>");
		Application.Run(form);
	}
}
