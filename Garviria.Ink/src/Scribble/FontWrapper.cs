/*
 * Wraps the bytes of an embedded font file. It reads and writes them as a font element with a
 * filename attribute and base64 data, and parses them lazily into a TrueTypeFont. Register and
 * Unregister make the font usable by the process. The first registration of a file name writes the
 * bytes to a BinderFonts folder under the temp path and adds it as a font resource. A static table
 * keyed by file name counts registrations, and the last Unregister removes the resource and
 * deletes the file.
 */
using System;
using System.Collections;
using System.IO;
using System.Xml;

using Garviria.Common;

namespace Garviria.Ink.Scribble
{
	/// <summary>
	/// FontWrapper.
	/// </summary>

	// classes

	internal class FontWrapper
	{
		private FontWrapper()
		{
		}

		public FontWrapper(string fileName, byte[] fontBytes)
		{
			fFileName = fileName;
			fFontBytes = fontBytes;
		}

		public static FontWrapper FromXml(XmlReader xml)
		{
			// Expects the reader to be on the font element; attributes other than filename are
			// ignored.
			FontWrapper fw = new FontWrapper();

			while (xml.MoveToNextAttribute())
			{
				switch (xml.Name)
				{
					case "filename":
						fw.fFileName = xml.Value;
						break;
					default:
						break;
				}
			}

			if (!xml.IsEmptyElement)
			{
				xml.Read();
				while (xml.NodeType != XmlNodeType.EndElement)
				{
					if (xml.NodeType == XmlNodeType.Element)
					{
						switch (xml.Name)
						{
							case "data":
								string s = xml.ReadElementString();
								// The data text may begin with "base64:", which is stripped before
								// decoding.
								if (String.Compare(s, 0, "base64:", 0, 7) == 0)
									fw.fFontBytes = Convert.FromBase64String(s.Substring(7));
								else
									fw.fFontBytes = Convert.FromBase64String(s);
								break;
							default:
								xml.Skip();
								break;
						}
					}
					else
					{
						xml.Skip();
					}
				}
			}

			// Moves past the end tag, or past the element itself when it is empty, so the caller
			// continues with the next node.
			xml.Read();
			return fw;
		}

		internal void Save(XmlWriter xml)
		{
			xml.WriteStartElement("font");
			xml.WriteAttributeString("filename", fFileName);						

			string s = Convert.ToBase64String(fFontBytes);
			Element.WriteLongString(xml, "data", s);

			xml.WriteEndElement();
		}

		// properties

		public TrueTypeFont TrueTypeFont
		{
			get
			{
				// The lock makes concurrent first reads parse the bytes only once.
				lock (this)
				{
					if (fTtf == null)
						fTtf = new TrueTypeFont(fFontBytes);
				}
				return fTtf;
			}
		}

		public string FileName
		{
			get { return fFileName; }
		}

		// methods

		public void Register()
		{
			// The static lock serializes registration across all instances.
			lock (RegisteredList)
			{
				if (RegisteredList.Contains(fFileName))
				{
					FontWrapper fw = (FontWrapper)RegisteredList[fFileName];
					// A repeat registration counts on the instance already in the table, not on
					// this one.
					fw.fRegisterCount += 1;
				}
				else
				{
					String tempDir = Path.GetTempPath();
					
					tempDir = Path.Combine(tempDir, "BinderFonts");
					if (!Directory.Exists(tempDir))
						Directory.CreateDirectory(tempDir);

					tempDir = GetFontPath(tempDir, fFileName);

					// A file left at the target path is unloaded and deleted before rewriting; a
					// failed delete is ignored.
					if (File.Exists(tempDir))
					{
						Win32.RemoveFontResourceEx(tempDir, 32u, IntPtr.Zero);
						try
						{
							File.Delete(tempDir);
						}
						catch (Exception){}
					}

					FileStream fs = File.OpenWrite(tempDir);
					fs.Write(fFontBytes, 0, fFontBytes.Length);
					fs.Close();

					Win32.AddFontResourceEx(tempDir, 32u, IntPtr.Zero);

					fRegisterCount += 1;
					RegisteredList.Add(fFileName, this);
				}
			}
		}

		public void Unregister()
		{
			lock (RegisteredList)
			{
				if (RegisteredList.Contains(fFileName))
				{
					FontWrapper fw = (FontWrapper)RegisteredList[fFileName];

					// The count belongs to the registered instance, so any wrapper with the same
					// file name can release it.
					if ((fw.fRegisterCount -= 1) == 0)
					{
						RegisteredList.Remove(fFileName);

						String tempDir = Path.GetTempPath();
					
						tempDir = Path.Combine(tempDir, "BinderFonts");
						tempDir = GetFontPath(tempDir, fFileName);

						Win32.RemoveFontResourceEx(tempDir, 32u, IntPtr.Zero);
						try
						{
							File.Delete(tempDir);
						}
						catch (Exception){}
					}
				}
			}
		}

		private static string GetFontPath(string fontDir, string fileName)
		{
			// Resolves the name inside the folder and requires the result to lie strictly below
			// it, ignoring case. For a base of C:\Temp\BinderFonts\, "a.ttf" gives
			// C:\Temp\BinderFonts\a.ttf and passes, while "..\a.ttf" gives C:\Temp\a.ttf and
			// throws ArgumentException, as does an empty name.
			string baseDir = Path.GetFullPath(fontDir).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
			string path = Path.GetFullPath(Path.Combine(baseDir, fileName));
			if (path.Length <= baseDir.Length || String.Compare(path, 0, baseDir, 0, baseDir.Length, true) != 0)
				throw new ArgumentException("Invalid font file name.", "fileName");
			return path;
		}

		// fields
		private string fFileName = String.Empty;
		private byte[] fFontBytes = new byte[0];
		private int fRegisterCount;
		private TrueTypeFont fTtf;

		// statics
		private static Hashtable RegisteredList = new Hashtable();
	}
}
