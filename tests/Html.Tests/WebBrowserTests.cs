using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using Garviria.Html;
using Xunit;
using WebBrowser = Garviria.Html.WebBrowser;

public class WebBrowserTests : IDisposable
{
	readonly string folder = Path.Combine(Path.GetTempPath(), "HtmlTests" + Guid.NewGuid().ToString("N"));
	readonly Form form = new Form();
	readonly WebBrowser browser = new WebBrowser();
	readonly List<string> events = new List<string>();
	readonly string first;
	readonly string second;

	public WebBrowserTests()
	{
		Directory.CreateDirectory(folder);
		first = Page("first.html", "<html><head><title>First page</title></head><body><p>Hello &amp; welcome</p></body></html>");
		second = Page("second.html", "<html><head><title>Second page</title></head><body>Two</body></html>");
		browser.Dock = DockStyle.Fill;
		form.Controls.Add(browser);
		form.Show();
		browser.BeforeNavigate += (s, e) => events.Add("Before " + Path.GetFileName(e.Url));
		browser.NavigateComplete += (s, e) => events.Add("Navigated " + Path.GetFileName(e.Url));
		browser.TitleChanged += (s, e) => events.Add("Title " + e.Text);
		browser.DocumentComplete += (s, e) => events.Add("Complete " + Path.GetFileName(e.Url));
		browser.NavigateError += (s, e) => events.Add("Error " + Path.GetFileName(e.Url) + " " + e.StatusCode);
	}

	public void Dispose()
	{
		form.Dispose();
		Directory.Delete(folder, true);
	}

	string Page(string name, string html)
	{
		string path = Path.Combine(folder, name);
		File.WriteAllText(path, html);
		return new Uri(path).AbsoluteUri;
	}

	// Serves the form's messages until the browser has raised the event, as a program's message loop does.
	void WaitFor(string prefix)
	{
		DateTime end = DateTime.Now.AddSeconds(10);
		while (!events.Exists(e => e.StartsWith(prefix)) && DateTime.Now < end)
		{
			Application.DoEvents();
			Thread.Sleep(5);
		}
		Assert.Contains(events, e => e.StartsWith(prefix));
	}

	void Load(string url)
	{
		events.Clear();
		browser.Navigate(url);
		WaitFor("Complete");
	}

	[Fact]
	public void NavigatesToLocalPagesAndBackAndForwardWithTheEventsInOrder()
	{
		Load(first);
		Load(second);

		events.Clear();
		browser.GoBack();
		WaitFor("Complete");
		Assert.Equal(new[] { "Before first.html", "Navigated first.html", "Title First page", "Complete first.html" }, events);

		events.Clear();
		browser.GoForward();
		WaitFor("Complete");
		Assert.Equal(new[] { "Before second.html", "Navigated second.html", "Title Second page", "Complete second.html" }, events);
	}

	[Fact]
	public void MissingPageRaisesNavigateError()
	{
		events.Clear();
		browser.Navigate(new Uri(Path.Combine(folder, "missing.html")).AbsoluteUri);
		WaitFor("Complete");
		Assert.Contains("Error missing.html " + unchecked((int) 0x800C0005), events);
	}

	[Fact]
	public void CancelledBeforeNavigateKeepsTheDocument()
	{
		Load(first);
		browser.BeforeNavigate += (s, e) => e.Cancel = true;
		events.Clear();
		browser.Navigate(second);
		for (int i = 0; i < 20; i++)
		{
			Application.DoEvents();
		}
		Assert.Equal(new[] { "Before second.html" }, events);
		Assert.Contains("First page", browser.GetSource());
	}

	[Fact]
	public void GetSourceReturnsThePage()
	{
		Load(first);
		Assert.Equal(File.ReadAllText(Path.Combine(folder, "first.html")), browser.GetSource());
	}

	[Fact]
	public void FrameNavigatesAndGivesItsSource()
	{
		Load(Page("framed.html", "<html><body>Outer<iframe src=\"first.html\"></iframe></body></html>"));
		IWebBrowser frame = browser.Frames[0];
		Assert.Contains("First page", frame.GetSource());

		events.Clear();
		frame.Navigate(second);
		WaitFor("Complete second.html");
		Assert.Equal(File.ReadAllText(Path.Combine(folder, "second.html")), frame.GetSource());
		Assert.Contains("Outer", browser.GetSource());
	}

	[Fact]
	public void SelectAllMakesCopyEnabled()
	{
		Load(first);
		Assert.Equal(CommandStatus.Supported, browser.QueryCommandStatus(Command.Copy));
		Assert.False(browser.CanCopy);

		browser.Execute(Command.SelectAll);

		Assert.Equal(CommandStatus.Supported | CommandStatus.Enabled, browser.QueryCommandStatus(Command.Copy));
		Assert.True(browser.CanCopy);
		Assert.False(browser.CanCut);
	}

	[Fact]
	public void EmfHoldsThePageAsDrawn()
	{
		Load(first);
		MemoryStream stream = new MemoryStream();
		new Emf(browser).Save(stream);

		stream.Position = 0;
		using (Metafile metafile = new Metafile(stream))
		{
			Assert.Equal(MetafileType.Emf, metafile.GetMetafileHeader().Type);
		}
		// The page's text is drawn dark on white: the bitmap after the headers has both.
		byte[] bytes = stream.ToArray();
		int dark = 0, light = 0;
		for (int i = 108 + 80 + 40; i + 4 <= bytes.Length - 20; i += 4)
		{
			if (bytes[i] < 128 && bytes[i + 1] < 128 && bytes[i + 2] < 128)
				dark++;
			else if (bytes[i] > 200 && bytes[i + 1] > 200 && bytes[i + 2] > 200)
				light++;
		}
		Assert.True(dark > 0 && light > dark);
	}
}
