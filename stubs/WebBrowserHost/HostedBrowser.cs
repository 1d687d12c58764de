// Stand-in for the web browser ActiveX control and its HTML document, which Garviria.Html's WebBrowser
// hosts. The real one is a renderer that is not to be had here. This plain one loads documents
// (about:, file:, http: and https:), keeps each document's source, text and title, raises the
// navigation events to the control, carries out the commands the control sends, and shows the
// document as plain text in a read-only text box. Frames of a document get browsers of their own.
// It is compiled into Garviria.Html (linked by Garviria.Html/Garviria.Html.csproj).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.Win32;
using Garviria.Html;

namespace WebBrowserHost
{
	internal class HostedBrowser : TextBox
	{
		private const int E_FAIL = unchecked((int) 0x80004005);
		private const int INET_E_CANNOT_CONNECT = unchecked((int) 0x800C0004);
		private const int INET_E_RESOURCE_NOT_FOUND = unchecked((int) 0x800C0005);
		private const int INET_E_UNKNOWN_PROTOCOL = unchecked((int) 0x800C000D);
		private const int OLECMDERR_E_NOTSUPPORTED = unchecked((int) 0x80040100);

		private class Navigation
		{
			public string Url;
			public BrowserNavigateConstants Flags;
			public string Target;
			public byte[] PostData;
			public string Headers;
			public int HistoryIndex = -1;
		}

		private GCHandle self;
		private IBrowserEvents events;
		private HostedBrowser parent;
		private HostedDocument document;
		private List<HostedBrowser> frames = new List<HostedBrowser>();
		private List<string> history = new List<string>();
		private int current = -1;
		private Navigation pending;
		private Dictionary<string, object> properties = new Dictionary<string, object>();

		public bool Offline;
		public string PrinterName;

		/// <summary>
		/// A browser for a page (parent null) or for a frame of the parent's document. Events go to
		/// the events sink, with this browser's pointer saying which browser they are about.
		/// </summary>
		public HostedBrowser(IBrowserEvents events, HostedBrowser parent)
		{
			this.events = events;
			this.parent = parent;
			self = GCHandle.Alloc(this);
			Multiline = true;
			ReadOnly = true;
			// A match that Find selects shows while the find box has the focus.
			HideSelection = false;
			ScrollBars = ScrollBars.Vertical;
			BackColor = SystemColors.Window;
		}

		public unsafe IWebBrowser2* Pointer
		{
			get { return (IWebBrowser2*) GCHandle.ToIntPtr(self).ToPointer(); }
		}

		public static unsafe HostedBrowser FromPointer(IWebBrowser2* browser)
		{
			return (HostedBrowser) GCHandle.FromIntPtr(new IntPtr(browser)).Target;
		}

		public HostedDocument Document
		{
			get { return document; }
		}

		public List<HostedBrowser> Frames
		{
			get { return frames; }
		}

		public void Navigate2(string url, BrowserNavigateConstants flags, string targetFrameName, byte[] postData, string headers)
		{
			Navigation navigation = new Navigation();
			navigation.Url = url;
			navigation.Flags = flags;
			navigation.Target = targetFrameName;
			navigation.PostData = postData;
			navigation.Headers = headers;
			Start(navigation);
		}

		public void GoBack()
		{
			GoTo(current - 1);
		}

		public void GoForward()
		{
			GoTo(current + 1);
		}

		public void GoHome()
		{
			Navigate2(SettingsPage("Start Page"), BrowserNavigateConstants.None, null, null, null);
		}

		public void GoSearch()
		{
			Navigate2(SettingsPage("Search Page"), BrowserNavigateConstants.None, null, null, null);
		}

		/// <summary>
		/// Reloads the document, and those of its frames, from where they came. No cache is kept, so
		/// every level reloads them.
		/// </summary>
		public void Refresh2(RefreshConstants level)
		{
			if (document == null)
			{
				return;
			}
			events._DownloadBegin();
			int status;
			string source = Read(document.Url, null, null, out status);
			if (source != null)
			{
				document = new HostedDocument(document.Url, source, this);
				Select(0, 0);
				Text = document.Text;
				if (parent == null)
				{
					RaiseTitleChange();
				}
			}
			foreach (HostedBrowser frame in frames)
			{
				frame.Refresh2(level);
			}
			events._DownloadComplete();
		}

		/// <summary>
		/// Drops the navigation that has not loaded yet.
		/// </summary>
		public void Stop()
		{
			pending = null;
		}

		public object GetProperty(string property)
		{
			object value;
			properties.TryGetValue(property, out value);
			return value;
		}

		public unsafe void PutProperty(string property, object value)
		{
			properties[property] = value;
			fixed (char* name = property)
			{
				events._PropertyChange((ushort*) name);
			}
		}

		public CommandStatus QueryStatusWB(Command cmd)
		{
			CommandStatus enabled = CommandStatus.Supported | CommandStatus.Enabled;
			switch (cmd)
			{
				case Command.SelectAll:
				case Command.Find:
				case Command.Print:
				case Command.SaveAs:
				case Command.Refresh:
					return document != null ? enabled : CommandStatus.Supported;
				case Command.Copy:
				case Command.ClearSelection:
					return SelectionLength > 0 ? enabled : CommandStatus.Supported;
				case Command.Stop:
					return pending != null ? enabled : CommandStatus.Supported;
				case Command.Cut:
				case Command.Paste:
				case Command.Delete:
				case Command.Undo:
				case Command.Redo:
					// The page is read-only.
					return CommandStatus.Supported;
				default:
					return 0;
			}
		}

		/// <summary>
		/// Carries out a command. A command that is supported but not enabled does nothing.
		/// </summary>
		public object ExecWB(Command cmd, ExecuteOption option, object arg)
		{
			CommandStatus status = QueryStatusWB(cmd);
			if ((status & CommandStatus.Supported) == 0)
			{
				throw new COMException("The command is not supported.", OLECMDERR_E_NOTSUPPORTED);
			}
			if ((status & CommandStatus.Enabled) == 0)
			{
				return null;
			}
			switch (cmd)
			{
				case Command.SelectAll:
					SelectAll();
					break;
				case Command.ClearSelection:
					Select(0, 0);
					break;
				case Command.Copy:
					Copy();
					break;
				case Command.Find:
					return Find(arg as string);
				case Command.Print:
					return Print(option);
				case Command.SaveAs:
					return SaveAs(option, arg as string);
				case Command.Refresh:
					Refresh2(RefreshConstants.Normal);
					break;
				case Command.Stop:
					Stop();
					break;
			}
			return null;
		}

		protected override void Dispose(bool disposing)
		{
			if (self.IsAllocated)
			{
				DisposeFrames();
				self.Free();
			}
			base.Dispose(disposing);
		}

		private void GoTo(int index)
		{
			if (index < 0 || index >= history.Count)
			{
				throw new COMException("There is no page to go to.", E_FAIL);
			}
			Navigation navigation = new Navigation();
			navigation.Url = history[index];
			navigation.HistoryIndex = index;
			Start(navigation);
		}

		private static string SettingsPage(string name)
		{
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Internet Explorer\Main"))
			{
				string page = (key != null) ? key.GetValue(name) as string : null;
				return page ?? "about:blank";
			}
		}

		/// <summary>
		/// BeforeNavigate is raised at once; the document loads once the window's messages are
		/// served, or at once in a browser without a window (a frame).
		/// </summary>
		private unsafe void Start(Navigation navigation)
		{
			bool cancel;
			fixed (char* url = navigation.Url, target = navigation.Target, headers = navigation.Headers)
			{
				cancel = events._BeforeNavigate2((IDispatch*) Pointer, (ushort*) url, (ushort*) target,
					navigation.PostData, (ushort*) headers, false);
			}
			if (cancel)
			{
				return;
			}
			pending = navigation;
			if (IsHandleCreated)
			{
				BeginInvoke(new MethodInvoker(Load));
			}
			else
			{
				Load();
			}
		}

		private unsafe void Load()
		{
			Navigation navigation = pending;
			if (navigation == null)
			{
				return;
			}
			pending = null;
			events._DownloadBegin();

			int status;
			string source = Read(navigation.Url, navigation.PostData, navigation.Headers, out status);
			if (source == null)
			{
				bool cancel;
				fixed (char* url = navigation.Url, target = navigation.Target)
				{
					cancel = events._NavigateError((IDispatch*) Pointer, (ushort*) url, (ushort*) target, status, false);
				}
				if (cancel)
				{
					events._DownloadComplete();
					return;
				}
				source = "<title>" + WebUtility.HtmlEncode(navigation.Url) + "</title>The page could not be loaded (error "
					+ status.ToString("X8") + ").";
			}

			SetDocument(navigation.Url, source);
			if (navigation.HistoryIndex >= 0)
			{
				current = navigation.HistoryIndex;
			}
			else if ((navigation.Flags & BrowserNavigateConstants.NoHistory) == 0)
			{
				history.RemoveRange(current + 1, history.Count - current - 1);
				history.Add(navigation.Url);
				current++;
			}

			fixed (char* url = navigation.Url)
			{
				events._NavigateComplete2((IDispatch*) Pointer, (ushort*) url);
			}
			NavigateFrames();
			if (parent == null)
			{
				RaiseTitleChange();
				events._CommandStateChanged((int) CommandStateChangedConstants.NavigateBack, current > 0);
				events._CommandStateChanged((int) CommandStateChangedConstants.NavigateForward, current < history.Count - 1);
			}
			events._DownloadComplete();
			fixed (char* url = navigation.Url)
			{
				events._DocumentComplete((IDispatch*) Pointer, (ushort*) url);
			}
		}

		/// <summary>
		/// Reads a document. Null when it can't be had, with status the HTTP status or the error.
		/// </summary>
		private string Read(string url, byte[] postData, string headers, out int status)
		{
			status = 0;
			if (url.StartsWith("about:", StringComparison.OrdinalIgnoreCase))
			{
				return string.Equals(url, "about:blank", StringComparison.OrdinalIgnoreCase) ? "" : url.Substring(6);
			}
			Uri uri;
			if (!Uri.TryCreate(url, UriKind.Absolute, out uri))
			{
				status = INET_E_RESOURCE_NOT_FOUND;
				return null;
			}
			if (uri.IsFile)
			{
				if (!File.Exists(uri.LocalPath))
				{
					status = INET_E_RESOURCE_NOT_FOUND;
					return null;
				}
				return File.ReadAllText(uri.LocalPath);
			}
			if (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps)
			{
				status = INET_E_UNKNOWN_PROTOCOL;
				return null;
			}
			if (Offline || InternetSession.GetGlobalOffline())
			{
				status = INET_E_CANNOT_CONNECT;
				return null;
			}

			HttpWebRequest request = (HttpWebRequest) WebRequest.Create(uri);
			if (headers != null)
			{
				foreach (string line in headers.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.RemoveEmptyEntries))
				{
					int colon = line.IndexOf(':');
					if (colon <= 0)
					{
						continue;
					}
					string name = line.Substring(0, colon).Trim();
					string value = line.Substring(colon + 1).Trim();
					if (string.Equals(name, "Content-Type", StringComparison.OrdinalIgnoreCase))
					{
						request.ContentType = value;
					}
					else
					{
						request.Headers[name] = value;
					}
				}
			}
			try
			{
				if (postData != null)
				{
					request.Method = "POST";
					if (request.ContentType == null)
					{
						request.ContentType = "application/x-www-form-urlencoded";
					}
					using (Stream body = request.GetRequestStream())
					{
						body.Write(postData, 0, postData.Length);
					}
				}
				using (WebResponse response = request.GetResponse())
				using (StreamReader reader = new StreamReader(response.GetResponseStream()))
				{
					return reader.ReadToEnd();
				}
			}
			catch (WebException e)
			{
				HttpWebResponse response = e.Response as HttpWebResponse;
				status = (response != null) ? (int) response.StatusCode : INET_E_CANNOT_CONNECT;
				return null;
			}
		}

		/// <summary>
		/// Shows a new document; its frames get new browsers, which load once NavigateFrames runs.
		/// </summary>
		private void SetDocument(string url, string source)
		{
			document = new HostedDocument(url, source, this);
			// Mono's text box throws when its text is replaced while a selection spans lines and
			// the view is scrolled: the selection goes first.
			Select(0, 0);
			Text = document.Text;
			DisposeFrames();
			foreach (string frameUrl in document.FrameUrls)
			{
				frames.Add(new HostedBrowser(events, this));
			}
		}

		private void NavigateFrames()
		{
			for (int i = 0; i < frames.Count; i++)
			{
				frames[i].Navigate2(document.FrameUrls[i], BrowserNavigateConstants.None, null, null, null);
			}
		}

		private void DisposeFrames()
		{
			foreach (HostedBrowser frame in frames)
			{
				frame.Dispose();
			}
			frames.Clear();
		}

		private unsafe void RaiseTitleChange()
		{
			fixed (char* title = document.Title)
			{
				events._TitleChange((ushort*) title);
			}
		}

		/// <summary>
		/// Selects the next match of the text after the selection, from the top again when there is
		/// none below. Returns whether it was found.
		/// </summary>
		private object Find(string text)
		{
			if (string.IsNullOrEmpty(text))
			{
				return false;
			}
			// Mono counts line breaks extra in SelectionLength (after a select all it runs past the text).
			int start = Text.IndexOf(text, Math.Min(SelectionStart + SelectionLength, Text.Length), StringComparison.CurrentCultureIgnoreCase);
			if (start < 0)
			{
				start = Text.IndexOf(text, StringComparison.CurrentCultureIgnoreCase);
			}
			if (start < 0)
			{
				return false;
			}
			Select(start, text.Length);
			ScrollToCaret();
			return true;
		}

		private object Print(ExecuteOption option)
		{
			PrintDocument print = new PrintDocument();
			print.DocumentName = document.Title;
			if (PrinterName != null)
			{
				print.PrinterSettings.PrinterName = PrinterName;
			}
			string[] lines = Text.Split('\n');
			int next = 0;
			print.PrintPage += delegate(object sender, PrintPageEventArgs e)
			{
				float height = Font.GetHeight(e.Graphics);
				float y = e.MarginBounds.Top;
				while (next < lines.Length && y + height <= e.MarginBounds.Bottom)
				{
					e.Graphics.DrawString(lines[next++].TrimEnd('\r'), Font, Brushes.Black, e.MarginBounds.Left, y);
					y += height;
				}
				e.HasMorePages = next < lines.Length;
			};
			if (option == ExecuteOption.PromptUser)
			{
				using (PrintDialog dialog = new PrintDialog())
				{
					dialog.Document = print;
					if (dialog.ShowDialog(this) != DialogResult.OK)
					{
						return false;
					}
				}
			}
			print.Print();
			return true;
		}

		/// <summary>
		/// Saves the document's source to the file given, or to one the user picks.
		/// </summary>
		private object SaveAs(ExecuteOption option, string fileName)
		{
			if (fileName == null || option == ExecuteOption.PromptUser)
			{
				using (SaveFileDialog dialog = new SaveFileDialog())
				{
					dialog.FileName = fileName;
					dialog.Filter = "Web page (*.htm;*.html)|*.htm;*.html|All files (*.*)|*.*";
					if (dialog.ShowDialog(this) != DialogResult.OK)
					{
						return false;
					}
					fileName = dialog.FileName;
				}
			}
			File.WriteAllText(fileName, document.Source);
			return true;
		}
	}

	/// <summary>
	/// A loaded document: its source, its title, its plain text and the addresses of its frames. It
	/// draws itself (as the text) through IHTMLElementRender.
	/// </summary>
	internal class HostedDocument : IHTMLElementRender
	{
		private HostedBrowser browser;

		public string Url;
		public string Source;
		public string Title;
		public string Text;
		public List<string> FrameUrls = new List<string>();

		public HostedDocument(string url, string source, HostedBrowser browser)
		{
			this.browser = browser;
			Url = url;
			Source = source;

			Match title = Regex.Match(source, @"<title[^>]*>(.*?)</title\s*>", RegexOptions.IgnoreCase | RegexOptions.Singleline);
			Title = title.Success ? Regex.Replace(WebUtility.HtmlDecode(title.Groups[1].Value), @"\s+", " ").Trim() : url;
			Text = (source.IndexOf('<') < 0) ? source : ToText(source);

			Uri baseUri;
			Uri.TryCreate(url, UriKind.Absolute, out baseUri);
			foreach (Match frame in Regex.Matches(source, @"<i?frame\b[^>]*?\bsrc\s*=\s*[""']?([^""'\s>]+)", RegexOptions.IgnoreCase))
			{
				string src = WebUtility.HtmlDecode(frame.Groups[1].Value);
				Uri frameUri;
				FrameUrls.Add((baseUri != null && Uri.TryCreate(baseUri, src, out frameUri)) ? frameUri.AbsoluteUri : src);
			}
		}

		public void DrawToDC(IntPtr hDC)
		{
			using (Graphics graphics = Graphics.FromHdc(hDC))
			using (Brush brush = new SolidBrush(browser.ForeColor))
			{
				graphics.Clear(browser.BackColor);
				graphics.DrawString(Text, browser.Font, brush, new RectangleF(PointF.Empty, browser.ClientSize));
			}
		}

		public void SetDocumentPrinter(string bstrPrinterName, IntPtr hDC)
		{
			browser.PrinterName = bstrPrinterName;
		}

		/// <summary>
		/// The text of an HTML source: white space runs become one space, blocks start new lines,
		/// head, scripts and styles are left out, tags dropped and character references decoded.
		/// </summary>
		private static string ToText(string source)
		{
			string text = Regex.Replace(source, @"\s+", " ");
			text = Regex.Replace(text, @"<(head|script|style)\b.*?</\1\s*>", "", RegexOptions.IgnoreCase);
			text = Regex.Replace(text, @"</?(br|p|div|h[1-6]|li|tr|table|pre|blockquote)\b[^>]*>", "\r\n", RegexOptions.IgnoreCase);
			text = Regex.Replace(text, @"<[^>]*>", "");
			text = WebUtility.HtmlDecode(text);
			text = Regex.Replace(text, @" *\r\n *", "\r\n");
			text = Regex.Replace(text, @"(\r\n){3,}", "\r\n\r\n");
			return text.Trim();
		}
	}
}
