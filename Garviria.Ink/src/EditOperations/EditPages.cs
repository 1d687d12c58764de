/*
 * Records a page insertion, deletion or paste against the scribble's document so that it can be
 * undone and redone. Insert, Delete and Paste fill fPages, set fInsert and then call InsertPages
 * or DeletePages. Undo replays the opposite helper from that stored map, and Redo replays the same
 * one. Copy and SerializePages turn pages into XML clipboard data, and LoadPagesFromXmlStream
 * reads that data back for Paste. fPages is never cleared, so each instance holds the pages of one
 * operation.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

using Garviria.Ink.Scribble;

namespace Garviria.Ink.EditOperations
{
	/// <summary>
	/// Adds or deletes pages.
	/// </summary>
	internal class EditPages : EditOperation
	{
		//
		// Internal states.
		//
		private Scribble.Scribble fScribble;
		private ScribbleSelection fSelection;
		private Page fCursorPage;
		/// <summary>
		/// Keys are the document indexes the pages occupy while present, kept in ascending order;
		/// for example, deleting pages 2 and 5 stores {2:p2, 5:p5}.
		/// </summary>
		private SortedList fPages = new SortedList();
		private bool fInsert;
		private bool fSelect;
		/// <summary>
		/// Set when a delete removes every page; the document then gets a fresh page, which
		/// InsertPages removes again before restoring the deleted ones.
		/// </summary>
		private bool fAllPages;

		public EditPages(Scribble.Scribble scribble) : base(scribble)
		{
			fScribble = scribble;
		}

		//
		// Implementation of EditOperation
		//

		public override Selection Undo(Selection selection)
		{
			if (fInsert)
			{
				return DeletePages();
			}
			else
			{
				return InsertPages();
			}
		}

		public override Selection Redo(Selection selection)
		{
			if (fInsert)
			{
				return InsertPages();
			}
			else
			{
				return DeletePages();
			}
		}

		public Selection Insert(Selection selection, int beginIndex, Page[] pages)
		{
			fSelection = selection as ScribbleSelection;
			// The cursor goes to the first inserted page, so pages must hold at least one element.
			fCursorPage = pages[0];
			fInsert = true;
			fSelect = false;
			for (int i = 0; i < pages.Length; i++)
			{
				fPages.Add(beginIndex + i, pages[i]);
			}
			return InsertPages();
		}

		public Selection Delete(Selection selection)
		{
			if (!(selection is PageSelection))
			{
				return selection;
			}
			fSelection = selection as ScribbleSelection;
			PageSelection pageSelection = selection as PageSelection;

			// Determine next page for cursor.
			int pageIndex = fScribble.Document.Pages.IndexOf(pageSelection[0]) + 1;
			while (pageIndex < fScribble.Document.Pages.Count)
			{
				Page page = fScribble.Document.Pages[pageIndex];
				bool pageFound = false;
				foreach (Page p in pageSelection)
				{
					if (page == p)
					{
						pageFound = true;
						break;
					}
				}
				if (!pageFound)
				{
					break;
				}
				++pageIndex;
			}
			// Null means no surviving page follows, and DeletePages then uses the last remaining
			// page.
			fCursorPage = null;
			if (pageIndex < fScribble.Document.Pages.Count)
			{
				fCursorPage = fScribble.Document.Pages[pageIndex];
			}

			fInsert = false;
			fSelect = false;
			foreach (Page p in pageSelection)
			{
				// Indexes are taken before any removal, so they are the positions that undo
				// restores.
				fPages.Add(fScribble.Document.Pages.IndexOf(p), p);
			}
			if (fPages.Count == fScribble.Document.Pages.Count)
			{
				fAllPages = true;
			}
			return DeletePages();
		}

		public Selection Paste(Selection selection, IDataObject data)
		{
			if (!CanPaste(data))
			{
				return selection;
			}

			fSelection = selection as ScribbleSelection;

			// Pasted pages start at the cursor page's index, which pushes that page and later ones
			// back.
			int beginIndex = fScribble.Document.Pages.IndexOf(fSelection.CursorPage);
			if (data.GetDataPresent(PageData.ClipboardFormat.Name))
			{
				TextReader reader = new StringReader((string)data.GetData(PageData.ClipboardFormat.Name));
				LoadPagesFromXmlStream(beginIndex, reader);
			}
			if (fPages.Count == 0)
			{
				return selection;
			}

			// Paste pages.
			fInsert = true;
			fSelect = true;
			// The first entry in the sorted list is the lowest index.
			fCursorPage = fPages.GetByIndex(0) as Page;
			return InsertPages();
		}

		//
		// Helper functions.
		//

		public static bool CanPaste(IDataObject data)
		{
			if (data.GetDataPresent(PageData.ClipboardFormat.Name))
			{
				return true;
			}
			return false;
		}

		public static IDataObject Copy(Selection selection)
		{
			ArrayList list = new ArrayList(selection as PageSelection);
			list.Sort();
			PageData data = new PageData(list.ToArray(typeof(Page)) as Page[]);
			return data;
		}

		private Selection InsertPages()
		{
			// Remove first page.
			if (fAllPages)
			{
				// Drops the page that DeletePages inserted at 0 when every page had been deleted.
				fScribble.Document.Pages.RemoveAt(0);
			}

			// Insert pages.
			for (int i = 0; i < fPages.Count; i++)
			{
				int pageIndex = (int)fPages.GetKey(i);
				fScribble.Document.Pages.Insert(pageIndex, fPages[pageIndex] as Page);
			}
			fScribble.Invalidate();
			fScribble.InternalChanged();

			// Create new selection.
			if (fInsert)
			{
				if (fSelect)
				{
					ArrayList list = new ArrayList();
					list.AddRange(fPages.Values);
					return PageSelection.CreateSelection(fCursorPage, list.ToArray(typeof(Page)) as Page[]);
				}
				else
				{
					return ScribbleSelection.CreateSelection(fCursorPage, fScribble.DefaultCaretPosition(fCursorPage));
				}
			}
			// Undoing a delete brings back the selection that was active when the delete ran.
			return fSelection;
		}

		private Selection DeletePages()
		{
			// Delete pages.
			for (int i = fPages.Count - 1; i >= 0; i--)
			{
				fScribble.Document.Pages.RemoveAt((int)fPages.GetKey(i));
			}

			// Ensure at least 1 page is kept.
			if (fAllPages)
			{
				// The replacement page reuses the stationery of the lowest-indexed deleted page.
				Page page = new Page(fScribble.Document, (fPages.GetByIndex(0) as Page).Stationery);
				fScribble.Document.Pages.Insert(0, page);
			}
			fScribble.Invalidate();
			fScribble.InternalChanged();

			// Create new selection.
			if (!fInsert)
			{
				if (fCursorPage == null)
				{
					Page page = fScribble.Document.Pages[fScribble.Document.Pages.Count - 1];
					return ScribbleSelection.CreateSelection(page, fScribble.DefaultCaretPosition(page));
				}
				else
				{
					return ScribbleSelection.CreateSelection(fCursorPage, fScribble.DefaultCaretPosition(fCursorPage));
				}
			}
			// Undoing an insert or paste returns the selection from before it.
			return fSelection;
		}

		internal static void SerializePages(TextWriter writer, Page[] pages)
		{
			// Wait for background analysis here.
			pages[0].Document.WaitForBackgroundAnalysis();
			lock (pages[0].Document)
			{
				XmlTextWriter xmlWriter = new XmlTextWriter(writer);
				xmlWriter.Formatting = Formatting.Indented;
				xmlWriter.WriteStartElement("pages");
				xmlWriter.WriteAttributeString("xmlns", "http://www.notes.example/namespace/ink");
				xmlWriter.WriteAttributeString("version", "1.0");

				// Gather stationeries.
				ArrayList stationeries = new ArrayList();
				foreach (Page p in pages)
				{
					if (!stationeries.Contains(p.Stationery))
					{
						stationeries.Add(p.Stationery);
					}
				}
				xmlWriter.WriteStartElement("stationeries");
				foreach (Stationery s in stationeries)
				{
					s.Save(xmlWriter);
				}
				xmlWriter.WriteEndElement();

				// Save the pages.
				foreach (Page p in pages)
				{
					p.Save(xmlWriter, stationeries);
				}
				xmlWriter.WriteEndElement();
				xmlWriter.Flush();
			}
		}

		private void LoadPagesFromXmlStream(int beginIndex, TextReader reader)
		{
			XmlTextReader xmlReader = new XmlTextReader(reader);
			// With no resolver, external references in the pasted XML are not fetched.
			xmlReader.XmlResolver = null;
			xmlReader.MoveToContent();
			// A root that is not a non-empty pages element leaves fPages empty, and Paste then
			// returns the selection unchanged.
			if (xmlReader.IsEmptyElement || xmlReader.Name != "pages")
			{
				return;
			}
			xmlReader.Read();

			// Open pages.
			ArrayList stationeries = new ArrayList();
			// Walks the children of pages until its end tag.
			while (xmlReader.NodeType != XmlNodeType.EndElement)
			{
				if (xmlReader.NodeType != XmlNodeType.Element)
				{
					xmlReader.Skip();
				}
				else
				{
					switch (xmlReader.Name)
					{
						case "stationeries":
							if (!xmlReader.IsEmptyElement)
							{
								xmlReader.Read();
								while (xmlReader.NodeType != XmlNodeType.EndElement)
								{
									if (xmlReader.NodeType == XmlNodeType.Element)
									{
										switch (xmlReader.Name)
										{
											case "stationery":
												Stationery stationery = new Stationery();
												stationery.Load(xmlReader);
												stationeries.Add(stationery);
												break;
											default:
												xmlReader.Skip();
												break;
										}
									}
									else
									{
										xmlReader.Skip();
									}
								}
							}
							// Moves past the stationeries end tag, or past the element itself when
							// it is empty.
							xmlReader.Read();
							break;
						case "page":
							Page page = new Page(fScribble.Document);
							page.Load(xmlReader, stationeries);
							// Pages get consecutive indexes from beginIndex in the order they
							// appear.
							fPages.Add(beginIndex++, page);
							break;
						default:
							xmlReader.Skip();
							break;
					}
				}
			}
		}
	}
}
