/*
 * Builds an editable, formatted text from handwriting and typed elements, and lets the user check
 * each recognized word against its ink. A constructor fills fText through BuildStringFromElements
 * and AddTextRange, and records in fMap the character range of every ink word. Trim then strips
 * outer whitespace while Text_TextChanged keeps fMap in step. Once the form is loaded, a timer
 * polls the selection: when it lies inside a mapped word, that word's strokes are drawn in
 * fInkPanel, selected in the optional doodle, and its recognizer alternates are listed. Choosing
 * an alternate rewrites the word and shifts the ranges after it, with two ignore flags keeping the
 * handlers from reacting to these programmatic changes.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Text;
using System.Windows.Forms;
using Microsoft.Ink;
using Garviria.Ink;
using Garviria.Ink.Scribble;

namespace Garviria.Ink.Dialogs
{
	/// <summary>
	/// fCopy closes the form with DialogResult.OK and fCancel with DialogResult.Cancel; they are
	/// also its accept and cancel buttons.
	/// </summary>
	public class ConvertInkToText : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ListBox fAlternates;
		private System.Windows.Forms.Button fCancel;
		private System.Windows.Forms.Button fCopy;
		private System.Windows.Forms.RichTextBox fText;
		private System.Windows.Forms.Timer fSelectionTimer;
		private System.Windows.Forms.Panel fInkPanel;
		private System.Windows.Forms.Panel fBorderPanel;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Each entry ties an ink word to its inclusive StartIndex..EndIndex in fText; -1 marks a
		/// word whose text was removed.
		/// </summary>
		private System.Collections.ArrayList fMap = new ArrayList();
		/// <summary>
		/// Holds only elements with selected ranges; other text elements are copied whole.
		/// </summary>
		private System.Collections.Hashtable fRangeHash = new Hashtable();

		/// <summary>
		/// fIgnoreTextChange is raised while an alternate is written into the box, so neither map
		/// shifting nor selection polling runs mid-replacement; fIgnoreAlternateChange is raised
		/// while code, not the user, selects the current reading in the list.
		/// </summary>
		private bool fIgnoreTextChange,fIgnoreAlternateChange;
		/// <summary>
		/// Text as of the last map update; Text_TextChanged compares the new text against it to
		/// locate each edit. It stays null while the text is first built.
		/// </summary>
		private string fLastText;
		/// <summary>
		/// -1 never equals a real selection, so the first tick always fills the alternates.
		/// </summary>
		private int fLastSelectionStart = -1,
					fLastSelectionLength = -1;
		// for scribbles & doodles
		private Scribble.Scribble fScribble;
		/// <summary>
		/// Note whose strokes are selected to show the word under the caret; when null, words are
		/// only drawn in fInkPanel.
		/// </summary>
		private Doodle fDoodle;
		/// <summary>
		/// Doodle selection taken at construction and restored when the form closes.
		/// </summary>
		private Selection fOldSelection;
		/// <summary>
		/// Strokes of the word that holds the current selection, drawn by InkPanel_Paint; null
		/// leaves the panel blank.
		/// </summary>
		private Strokes fWordStrokes;

		/// <summary>
		/// Converts only the ink words that use one of the given strokes. fLastText is set before
		/// Trim so the whitespace Trim removes passes through Text_TextChanged and shifts the map
		/// with it.
		/// </summary>
		public ConvertInkToText(Strokes strokes, Elements elements, Doodle doodle)
		{
			InitializeComponent();
			Elements exportElements = GetElementsFromStrokes(elements, strokes);
			BuildStringFromElements(exportElements.ToArray());
			fLastText = fText.Text;
			Trim(fText);
			fText.Focus();
			fLastText = fText.Text;
			fDoodle = doodle;
			if(fDoodle != null) 
				fOldSelection = fDoodle.Selection;
		}

		/// <summary>
		/// Converts a scribble selection, typed text included. The scribble serves as the doodle
		/// for stroke highlighting only when showSelection is true.
		/// </summary>
		public ConvertInkToText(ScribbleSelection selection,
								Scribble.Scribble scribble,
								bool showSelection)
		{
			InitializeComponent();
			fScribble = scribble;
			BuildStringFromSelection(selection);
			fLastText = fText.Text;
			Trim(fText);
			fText.Focus();
			fLastText = fText.Text;
			if(showSelection) {
				fDoodle = scribble;
				fOldSelection = fDoodle.Selection;
			}
		}
		/// <summary>
		/// Uses a ready-made text and map. With no doodle, no strokes are highlighted in a note.
		/// </summary>
		internal ConvertInkToText(string text, ArrayList map) 
		{
			InitializeComponent();
			fText.Text = text;
			// The caller's list is kept as is, not copied, so its ranges must already index into
			// text.
			fMap = map;
			fText.Focus();
			fLastText = fText.Text;
			fDoodle = null;
		}
		/// <summary>
		/// Plain text as it stands in the box, after any edits and alternate choices.
		/// </summary>
		public string ConvertedText
		{
			get {
				return fText.Text;
			}
		}
		/// <summary>
		/// The same content as RTF, keeping the colours, fonts, alignment and offsets set while
		/// building.
		/// </summary>
		public string ConvertedRtf 
		{
			get 
			{
				return fText.Rtf;
			}
		}

		#region Build string from ink
		/// <summary>
		/// Walks the element tree depth first, appending to fText and fMap as it goes, so map
		/// entries end up in text order. Ink words add their recognized text, typed text goes
		/// through AddTextRange, and ink lines add a break; other kinds add nothing of their own.
		/// </summary>
		private void BuildStringFromElements(Element[] elements) 
		{
			foreach(Element e in elements) 
			{
				// Children are written before this element's own text, in the order given.
				BuildStringFromElements(e.Elements.ToArray());
				if(e is InkWordElement) 
				{
					// The separating space is appended before StartIndex is taken, so it lies
					// outside the word's range; a word after whitespace or at the very start gets
					// none.
					if(fText.Text.Length > 0 && 
						!Char.IsWhiteSpace(fText.Text[fText.Text.Length-1]))
						fText.AppendText(" ");
					InkWordElement inkElement = e as InkWordElement;
					Mapping map = new Mapping();
					map.Word = inkElement;
					string text = inkElement.Text;
					// An empty reading becomes "?", so every word keeps at least one character to
					// select and map.
					if(text.Length == 0)
						text = "?";
					// EndIndex is inclusive, so a word of length 3 starting at 10 ends at 11 + 1 =
					// 12.
					map.StartIndex = fText.Text.Length; // starts with the text index before this text is apended
					map.EndIndex = map.StartIndex + text.Length - 1;
					fMap.Add(map);
					// A word with no strokes keeps whatever selection format was set last.
					Strokes strokes = inkElement.GetStrokes();
					if(strokes.Count > 0) 
					{
						Stroke s = strokes[0];
						System.Drawing.FontStyle style = System.Drawing.FontStyle.Regular;
						// Only the first stroke sets the style and colour of the whole word. The
						// selection format is set before AppendText so the appended word takes it.
						FormatFlags formatFlags = Format.GetStyle(s.DrawingAttributes);
						if((formatFlags&FormatFlags.Bold) == FormatFlags.Bold) 
							style |= System.Drawing.FontStyle.Bold;
						if((formatFlags&FormatFlags.Italic) == FormatFlags.Italic) 
							style |= System.Drawing.FontStyle.Italic;
						fText.SelectionColor = s.DrawingAttributes.Color;
						System.Drawing.FontFamily family = new System.Drawing.FontFamily(GenericFontFamilies.Serif);
						fText.SelectionFont = new System.Drawing.Font(family, 
							10, Format.GetSafeFontStyle(family, style));
					}
					fText.AppendText(text);
				}
				else if(e is TextElement) 
				{
					TextElement textElement = e as TextElement;
					// Only elements with selected ranges are in fRangeHash. Each range is copied
					// with its ends put in order, since the cursor may lie before or after the
					// anchor.
					ElementSelectionElement selection = fRangeHash[e] as ElementSelectionElement;
					if(selection != null) 
					{
						foreach(ElementSelectionRange range in selection) 
							AddTextRange(e as TextElement, 
										Math.Min(range.Cursor, range.Anchor), 
										Math.Max(range.Cursor, range.Anchor));
					}
					else 
						AddTextRange(e as TextElement, 0, textElement.Length);
				}
				else if(e is InkLineElement) 
				{
					// The line's words were written by the recursive call above, so the break
					// falls after them.
					fText.AppendText("\r\n");
				}
			}
		}
		/// <summary>
		/// Copies typed text one run at a time, where a run ends at the paragraph end or just after
		/// the current character-format run, whichever comes first. With a paragraph at 0..10 and a
		/// run ending at 3, starting at 0 gives length min(10, 4) - 0 = 4, and the next pass starts
		/// at 4.
		/// </summary>
		private void AddTextRange(TextElement textElement, int cursor, int endCursor) 
		{
			do 
			{ // for each line, copy text plus attributes
				TextIndex paragraph = textElement.GetCursorParagraph(cursor);
				int p = paragraph.Index;
				int p0 = textElement.GetStartOfParagraphCursor(p);
				int p1 = textElement.GetEndOfParagraphCursor(p);
				TextIndex chrIdx = textElement.GetCursorCharacter(cursor);
				int c = chrIdx.Index;
				int c0 = textElement.GetStartOfCharacterCursor(c);
				int c1 = textElement.GetEndOfCharacterCursor(c);
				// A cursor lying before the start of its paragraph or run is moved forward to that
				// start.
				cursor = Math.Max(Math.Max(p0, c0), cursor);
				int length = Math.Min(p1, c1+1) - cursor;
				// An empty run still advances the cursor so the loop ends. The int.MaxValue check
				// stops the increment from overflowing.
				if(length == 0 && cursor < int.MaxValue) 
					cursor++;
				else 
				{
					// Format is read at cursor+1 and applied to the box's selection before the run
					// is appended, so the run takes it.
					TextAttributes attr = textElement.GetCursorAttributes(cursor+1);
					fText.SelectionColor = attr.Color;
					fText.SelectionFont = attr.Font;
                
					// Any alignment not listed falls back to Left.
					switch (attr.Alignment)
					{
						case Alignment.Center:
							fText.SelectionAlignment = HorizontalAlignment.Center;
							break;
						case Alignment.Left:
							fText.SelectionAlignment=HorizontalAlignment.Left;
							break;
						case Alignment.Right:
							fText.SelectionAlignment=HorizontalAlignment.Right;
							break;
						default:
							fText.SelectionAlignment=HorizontalAlignment.Left;
							break;
					}
				
					// Superscript raises the run by 5 and subscript lowers it by 5; any other
					// baseline uses 0.
					switch (attr.Baseline)
					{
						case Baseline.Normal:
							fText.SelectionCharOffset = 0;
							break;
						case Baseline.Superscript:
							fText.SelectionCharOffset = 5;
							break;
						case Baseline.Subscript:
							fText.SelectionCharOffset = -5;
							break;
						default:
							fText.SelectionCharOffset = 0;
							break;
					}
				
					// The number counts earlier numbered paragraphs at the same level. With two
					// such paragraphs before this one, the prefix is "3. ".
					if(attr.ListFormat != ListFormat.None && cursor == p0) 
					{
						// The prefix is written only at the paragraph's first run and begins with
						// one tab per paragraph level.
						int count = textElement.GetParagraphLevel(p);
						for(int i = 0;i < count;i++) 
						{
							fText.AppendText("\t");
						}
				
						int n = 1;
						for(int iPara=0;iPara < p;iPara++)
						{
							if( textElement.GetParagraphLevel(iPara) != count )
								continue;
							int k = textElement.GetStartOfParagraphCursor(iPara);		
							// get new attributes
							TextAttributes a = textElement.GetCursorAttributes(k);
							// just check the first character, because the entire 
							// paragraph has the same format
							if( a.ListFormat != ListFormat.Numbered )
								continue;
							n++;
						}
						// Numbered paragraphs get "n." and every other list format a bullet.
						string tok = attr.ListFormat == ListFormat.Numbered ?
							string.Format(System.Globalization.CultureInfo.CurrentCulture, "{0}.",n) : "\u2022";
						fText.AppendText(tok + " ");
					}
					fText.AppendText(textElement.GetPlainText(cursor, length));
					cursor += length;
					// A run that reaches the paragraph end closes it with a line break.
					if(cursor == p1) 
						fText.AppendText("\r\n");
				}
			} while(cursor <= endCursor);
			// Ends the range on whitespace so the next word or range does not run into it.
			if(fText.Text.Length > 0 &&
				!Char.IsWhiteSpace(fText.Text[fText.Text.Length-1]))
				fText.AppendText("\r\n");
		}

		/// <summary>
		/// Only element and page selections produce text; any other selection leaves the box empty.
		/// </summary>
		private void BuildStringFromSelection(ScribbleSelection selection) 
		{
			ElementSelection elementSelection = selection as ElementSelection;
			if(elementSelection == null) 
			{
				PageSelection pageSelection = selection as PageSelection;
				if(pageSelection == null) 
					return;
				// A page selection takes every draw element and every ink stroke on each page, in
				// sorted page order.
				ArrayList pageCopy = new ArrayList(pageSelection);
				// A copy is sorted, so the page selection itself keeps its order.
				pageCopy.Sort();
				ArrayList elementPages = new ArrayList();
				foreach(Page page in pageCopy) 
				{
					ArrayList elementPages2 = new ArrayList();
					foreach(DrawElement drawElement in page.DrawElements) 
						elementPages2.Add(new ElementSelectionElement(drawElement));							
					elementPages.Add(new ElementSelectionPage(page, page.InkIds.CreateStrokeIds(
						page.Ink.Strokes), (ElementSelectionElement[])elementPages2.ToArray(
						typeof(ElementSelectionElement))));
				}
				// The page selection becomes an element selection covering the whole of each page,
				// so both kinds then go through the same loop.
				elementSelection = ElementSelection.CreateSelection(selection.CursorPage, 
					(ElementSelectionPage[])elementPages.ToArray(typeof(ElementSelectionPage)));
			}
			foreach(ElementSelectionPage page in elementSelection) 
			{
				// Text from different pages is separated by a line break.
				if(fText.Text.Length > 0) 
					fText.AppendText("\r\n");
				ArrayList sorted = new ArrayList();
				// Ink is filtered to the page's selected strokes, while typed elements go in whole
				// and are recorded in fRangeHash if they carry ranges.
				sorted.AddRange(GetElementsFromStrokes(page.Page.InkElements, 
					page.GetStrokes()).ToArray());
				
				foreach(ElementSelectionElement element in page) 
				{
					sorted.Add(element.Element);
					// Hashtable.Add throws if the same element is listed twice.
					if(element.Count > 0)
						fRangeHash.Add(element.Element, element);
				}
				// Ink and typed elements are merged into one list here, so their order in the text
				// is the order Sort gives them.
				sorted.Sort();
				BuildStringFromElements((Element[])sorted.ToArray(typeof(Element)));
			}
		}
		/// <summary>
		/// Keeps only paragraphs and lines that still hold a word using one of the strokes, rebuilt
		/// around those children. Words stay the original instances, so the map refers to live
		/// elements. Other element kinds are dropped.
		/// </summary>
		private Elements GetElementsFromStrokes(Elements elements, 
			Strokes strokes)
		{
			// The result shares the source collection's SyncRoot and holds InkElement items.
			Elements ret = new Elements(elements.SyncRoot, typeof(InkElement));
			foreach(Element e in elements) 
			{
				// Children are filtered first; a paragraph or line is kept whenever any child
				// survives, without its own strokes being checked.
				Elements clone = GetElementsFromStrokes(e.Elements, strokes);
				bool hasStrokes = clone.Count > 0;
				if(!hasStrokes && e is InkWordElement) 
				{
					InkWordElement inkWord = e as InkWordElement;
					foreach(Stroke stroke in strokes) 
					{
						// A word is kept if it owns at least one of the given strokes; with an
						// empty stroke collection nothing is kept.
						if(inkWord.GetStrokes().Contains(stroke)) 
						{
							hasStrokes = true;
							break;
						}
					}
				}
				if(hasStrokes) 
				{
					if(e is InkParagraphElement) 
					{
						InkParagraphElement paragraph = e as InkParagraphElement;
						InkParagraphElement clone2 = 
							new InkParagraphElement(elements.SyncRoot, paragraph.BoundingBox, 
							paragraph.InkIds, paragraph.Transform, clone);
						ret.Add(clone2);
					}
					else if(e is InkLineElement) 
					{
						InkLineElement line = e as InkLineElement;
						InkLineElement clone2 = new InkLineElement(elements.SyncRoot, 
							line.BoundingBox, line.InkIds, clone);
						ret.Add(clone2);
					}
					else if(e is InkWordElement) 
						ret.Add(e);
				}
			}
			return ret;
		}
		#endregion
		#region Component designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ConvertInkToText));
			this.fAlternates = new System.Windows.Forms.ListBox();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.fCancel = new System.Windows.Forms.Button();
			this.fCopy = new System.Windows.Forms.Button();
			this.fSelectionTimer = new System.Windows.Forms.Timer(this.components);
			this.fText = new System.Windows.Forms.RichTextBox();
			this.fInkPanel = new System.Windows.Forms.Panel();
			this.fBorderPanel = new System.Windows.Forms.Panel();
			this.fBorderPanel.SuspendLayout();
			this.SuspendLayout();
			// 
			// fAlternates
			// 
			this.fAlternates.AccessibleDescription = resources.GetString("fAlternates.AccessibleDescription");
			this.fAlternates.AccessibleName = resources.GetString("fAlternates.AccessibleName");
			this.fAlternates.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fAlternates.Anchor")));
			this.fAlternates.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fAlternates.BackgroundImage")));
			this.fAlternates.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.fAlternates.ColumnWidth = ((int)(resources.GetObject("fAlternates.ColumnWidth")));
			this.fAlternates.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fAlternates.Dock")));
			this.fAlternates.Enabled = ((bool)(resources.GetObject("fAlternates.Enabled")));
			this.fAlternates.Font = ((System.Drawing.Font)(resources.GetObject("fAlternates.Font")));
			this.fAlternates.HorizontalExtent = ((int)(resources.GetObject("fAlternates.HorizontalExtent")));
			this.fAlternates.HorizontalScrollbar = ((bool)(resources.GetObject("fAlternates.HorizontalScrollbar")));
			this.fAlternates.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fAlternates.ImeMode")));
			this.fAlternates.IntegralHeight = ((bool)(resources.GetObject("fAlternates.IntegralHeight")));
			this.fAlternates.ItemHeight = ((int)(resources.GetObject("fAlternates.ItemHeight")));
			this.fAlternates.Location = ((System.Drawing.Point)(resources.GetObject("fAlternates.Location")));
			this.fAlternates.Name = "fAlternates";
			this.fAlternates.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fAlternates.RightToLeft")));
			this.fAlternates.ScrollAlwaysVisible = ((bool)(resources.GetObject("fAlternates.ScrollAlwaysVisible")));
			this.fAlternates.Size = ((System.Drawing.Size)(resources.GetObject("fAlternates.Size")));
			this.fAlternates.TabIndex = ((int)(resources.GetObject("fAlternates.TabIndex")));
			this.fAlternates.Visible = ((bool)(resources.GetObject("fAlternates.Visible")));
			this.fAlternates.SelectedIndexChanged += new System.EventHandler(this.Alternates_SelectedIndexChanged);
			// 
			// label1
			// 
			this.label1.AccessibleDescription = resources.GetString("label1.AccessibleDescription");
			this.label1.AccessibleName = resources.GetString("label1.AccessibleName");
			this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label1.Anchor")));
			this.label1.AutoSize = ((bool)(resources.GetObject("label1.AutoSize")));
			this.label1.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label1.Dock")));
			this.label1.Enabled = ((bool)(resources.GetObject("label1.Enabled")));
			this.label1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label1.Font = ((System.Drawing.Font)(resources.GetObject("label1.Font")));
			this.label1.Image = ((System.Drawing.Image)(resources.GetObject("label1.Image")));
			this.label1.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.ImageAlign")));
			this.label1.ImageIndex = ((int)(resources.GetObject("label1.ImageIndex")));
			this.label1.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label1.ImeMode")));
			this.label1.Location = ((System.Drawing.Point)(resources.GetObject("label1.Location")));
			this.label1.Name = "label1";
			this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label1.RightToLeft")));
			this.label1.Size = ((System.Drawing.Size)(resources.GetObject("label1.Size")));
			this.label1.TabIndex = ((int)(resources.GetObject("label1.TabIndex")));
			this.label1.Text = resources.GetString("label1.Text");
			this.label1.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label1.TextAlign")));
			this.label1.Visible = ((bool)(resources.GetObject("label1.Visible")));
			// 
			// label2
			// 
			this.label2.AccessibleDescription = resources.GetString("label2.AccessibleDescription");
			this.label2.AccessibleName = resources.GetString("label2.AccessibleName");
			this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label2.Anchor")));
			this.label2.AutoSize = ((bool)(resources.GetObject("label2.AutoSize")));
			this.label2.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label2.Dock")));
			this.label2.Enabled = ((bool)(resources.GetObject("label2.Enabled")));
			this.label2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label2.Font = ((System.Drawing.Font)(resources.GetObject("label2.Font")));
			this.label2.Image = ((System.Drawing.Image)(resources.GetObject("label2.Image")));
			this.label2.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.ImageAlign")));
			this.label2.ImageIndex = ((int)(resources.GetObject("label2.ImageIndex")));
			this.label2.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label2.ImeMode")));
			this.label2.Location = ((System.Drawing.Point)(resources.GetObject("label2.Location")));
			this.label2.Name = "label2";
			this.label2.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label2.RightToLeft")));
			this.label2.Size = ((System.Drawing.Size)(resources.GetObject("label2.Size")));
			this.label2.TabIndex = ((int)(resources.GetObject("label2.TabIndex")));
			this.label2.Text = resources.GetString("label2.Text");
			this.label2.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label2.TextAlign")));
			this.label2.Visible = ((bool)(resources.GetObject("label2.Visible")));
			// 
			// label3
			// 
			this.label3.AccessibleDescription = resources.GetString("label3.AccessibleDescription");
			this.label3.AccessibleName = resources.GetString("label3.AccessibleName");
			this.label3.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("label3.Anchor")));
			this.label3.AutoSize = ((bool)(resources.GetObject("label3.AutoSize")));
			this.label3.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("label3.Dock")));
			this.label3.Enabled = ((bool)(resources.GetObject("label3.Enabled")));
			this.label3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.label3.Font = ((System.Drawing.Font)(resources.GetObject("label3.Font")));
			this.label3.Image = ((System.Drawing.Image)(resources.GetObject("label3.Image")));
			this.label3.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.ImageAlign")));
			this.label3.ImageIndex = ((int)(resources.GetObject("label3.ImageIndex")));
			this.label3.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("label3.ImeMode")));
			this.label3.Location = ((System.Drawing.Point)(resources.GetObject("label3.Location")));
			this.label3.Name = "label3";
			this.label3.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("label3.RightToLeft")));
			this.label3.Size = ((System.Drawing.Size)(resources.GetObject("label3.Size")));
			this.label3.TabIndex = ((int)(resources.GetObject("label3.TabIndex")));
			this.label3.Text = resources.GetString("label3.Text");
			this.label3.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("label3.TextAlign")));
			this.label3.Visible = ((bool)(resources.GetObject("label3.Visible")));
			// 
			// fCancel
			// 
			this.fCancel.AccessibleDescription = resources.GetString("fCancel.AccessibleDescription");
			this.fCancel.AccessibleName = resources.GetString("fCancel.AccessibleName");
			this.fCancel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fCancel.Anchor")));
			this.fCancel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fCancel.BackgroundImage")));
			this.fCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.fCancel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fCancel.Dock")));
			this.fCancel.Enabled = ((bool)(resources.GetObject("fCancel.Enabled")));
			this.fCancel.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fCancel.FlatStyle")));
			this.fCancel.Font = ((System.Drawing.Font)(resources.GetObject("fCancel.Font")));
			this.fCancel.Image = ((System.Drawing.Image)(resources.GetObject("fCancel.Image")));
			this.fCancel.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCancel.ImageAlign")));
			this.fCancel.ImageIndex = ((int)(resources.GetObject("fCancel.ImageIndex")));
			this.fCancel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fCancel.ImeMode")));
			this.fCancel.Location = ((System.Drawing.Point)(resources.GetObject("fCancel.Location")));
			this.fCancel.Name = "fCancel";
			this.fCancel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fCancel.RightToLeft")));
			this.fCancel.Size = ((System.Drawing.Size)(resources.GetObject("fCancel.Size")));
			this.fCancel.TabIndex = ((int)(resources.GetObject("fCancel.TabIndex")));
			this.fCancel.Text = resources.GetString("fCancel.Text");
			this.fCancel.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCancel.TextAlign")));
			this.fCancel.Visible = ((bool)(resources.GetObject("fCancel.Visible")));
			// 
			// fCopy
			// 
			this.fCopy.AccessibleDescription = resources.GetString("fCopy.AccessibleDescription");
			this.fCopy.AccessibleName = resources.GetString("fCopy.AccessibleName");
			this.fCopy.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fCopy.Anchor")));
			this.fCopy.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fCopy.BackgroundImage")));
			this.fCopy.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.fCopy.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fCopy.Dock")));
			this.fCopy.Enabled = ((bool)(resources.GetObject("fCopy.Enabled")));
			this.fCopy.FlatStyle = ((System.Windows.Forms.FlatStyle)(resources.GetObject("fCopy.FlatStyle")));
			this.fCopy.Font = ((System.Drawing.Font)(resources.GetObject("fCopy.Font")));
			this.fCopy.Image = ((System.Drawing.Image)(resources.GetObject("fCopy.Image")));
			this.fCopy.ImageAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCopy.ImageAlign")));
			this.fCopy.ImageIndex = ((int)(resources.GetObject("fCopy.ImageIndex")));
			this.fCopy.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fCopy.ImeMode")));
			this.fCopy.Location = ((System.Drawing.Point)(resources.GetObject("fCopy.Location")));
			this.fCopy.Name = "fCopy";
			this.fCopy.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fCopy.RightToLeft")));
			this.fCopy.Size = ((System.Drawing.Size)(resources.GetObject("fCopy.Size")));
			this.fCopy.TabIndex = ((int)(resources.GetObject("fCopy.TabIndex")));
			this.fCopy.Text = resources.GetString("fCopy.Text");
			this.fCopy.TextAlign = ((System.Drawing.ContentAlignment)(resources.GetObject("fCopy.TextAlign")));
			this.fCopy.Visible = ((bool)(resources.GetObject("fCopy.Visible")));
			// 
			// fSelectionTimer
			// 
			this.fSelectionTimer.Tick += new System.EventHandler(this.SelectionTimer_Tick);
			// 
			// fText
			// 
			this.fText.AccessibleDescription = resources.GetString("fText.AccessibleDescription");
			this.fText.AccessibleName = resources.GetString("fText.AccessibleName");
			this.fText.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fText.Anchor")));
			this.fText.AutoSize = ((bool)(resources.GetObject("fText.AutoSize")));
			this.fText.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fText.BackgroundImage")));
			this.fText.BulletIndent = ((int)(resources.GetObject("fText.BulletIndent")));
			this.fText.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fText.Dock")));
			this.fText.Enabled = ((bool)(resources.GetObject("fText.Enabled")));
			this.fText.Font = ((System.Drawing.Font)(resources.GetObject("fText.Font")));
			this.fText.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fText.ImeMode")));
			this.fText.Location = ((System.Drawing.Point)(resources.GetObject("fText.Location")));
			this.fText.MaxLength = ((int)(resources.GetObject("fText.MaxLength")));
			this.fText.Multiline = ((bool)(resources.GetObject("fText.Multiline")));
			this.fText.Name = "fText";
			this.fText.RightMargin = ((int)(resources.GetObject("fText.RightMargin")));
			this.fText.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fText.RightToLeft")));
			this.fText.ScrollBars = ((System.Windows.Forms.RichTextBoxScrollBars)(resources.GetObject("fText.ScrollBars")));
			this.fText.Size = ((System.Drawing.Size)(resources.GetObject("fText.Size")));
			this.fText.TabIndex = ((int)(resources.GetObject("fText.TabIndex")));
			this.fText.Text = resources.GetString("fText.Text");
			this.fText.Visible = ((bool)(resources.GetObject("fText.Visible")));
			this.fText.WordWrap = ((bool)(resources.GetObject("fText.WordWrap")));
			this.fText.ZoomFactor = ((float)(resources.GetObject("fText.ZoomFactor")));
			this.fText.TextChanged += new System.EventHandler(this.Text_TextChanged);
			// 
			// fInkPanel
			// 
			this.fInkPanel.AccessibleDescription = resources.GetString("fInkPanel.AccessibleDescription");
			this.fInkPanel.AccessibleName = resources.GetString("fInkPanel.AccessibleName");
			this.fInkPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fInkPanel.Anchor")));
			this.fInkPanel.AutoScroll = ((bool)(resources.GetObject("fInkPanel.AutoScroll")));
			this.fInkPanel.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("fInkPanel.AutoScrollMargin")));
			this.fInkPanel.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("fInkPanel.AutoScrollMinSize")));
			this.fInkPanel.BackColor = System.Drawing.Color.White;
			this.fInkPanel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fInkPanel.BackgroundImage")));
			this.fInkPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.fInkPanel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fInkPanel.Dock")));
			this.fInkPanel.Enabled = ((bool)(resources.GetObject("fInkPanel.Enabled")));
			this.fInkPanel.Font = ((System.Drawing.Font)(resources.GetObject("fInkPanel.Font")));
			this.fInkPanel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fInkPanel.ImeMode")));
			this.fInkPanel.Location = ((System.Drawing.Point)(resources.GetObject("fInkPanel.Location")));
			this.fInkPanel.Name = "fInkPanel";
			this.fInkPanel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fInkPanel.RightToLeft")));
			this.fInkPanel.Size = ((System.Drawing.Size)(resources.GetObject("fInkPanel.Size")));
			this.fInkPanel.TabIndex = ((int)(resources.GetObject("fInkPanel.TabIndex")));
			this.fInkPanel.Text = resources.GetString("fInkPanel.Text");
			this.fInkPanel.Visible = ((bool)(resources.GetObject("fInkPanel.Visible")));
			this.fInkPanel.Paint += new System.Windows.Forms.PaintEventHandler(this.InkPanel_Paint);
			// 
			// fBorderPanel
			// 
			this.fBorderPanel.AccessibleDescription = resources.GetString("fBorderPanel.AccessibleDescription");
			this.fBorderPanel.AccessibleName = resources.GetString("fBorderPanel.AccessibleName");
			this.fBorderPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(resources.GetObject("fBorderPanel.Anchor")));
			this.fBorderPanel.AutoScroll = ((bool)(resources.GetObject("fBorderPanel.AutoScroll")));
			this.fBorderPanel.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("fBorderPanel.AutoScrollMargin")));
			this.fBorderPanel.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("fBorderPanel.AutoScrollMinSize")));
			this.fBorderPanel.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("fBorderPanel.BackgroundImage")));
			this.fBorderPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.fBorderPanel.Controls.Add(this.fAlternates);
			this.fBorderPanel.Dock = ((System.Windows.Forms.DockStyle)(resources.GetObject("fBorderPanel.Dock")));
			this.fBorderPanel.Enabled = ((bool)(resources.GetObject("fBorderPanel.Enabled")));
			this.fBorderPanel.Font = ((System.Drawing.Font)(resources.GetObject("fBorderPanel.Font")));
			this.fBorderPanel.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("fBorderPanel.ImeMode")));
			this.fBorderPanel.Location = ((System.Drawing.Point)(resources.GetObject("fBorderPanel.Location")));
			this.fBorderPanel.Name = "fBorderPanel";
			this.fBorderPanel.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("fBorderPanel.RightToLeft")));
			this.fBorderPanel.Size = ((System.Drawing.Size)(resources.GetObject("fBorderPanel.Size")));
			this.fBorderPanel.TabIndex = ((int)(resources.GetObject("fBorderPanel.TabIndex")));
			this.fBorderPanel.Text = resources.GetString("fBorderPanel.Text");
			this.fBorderPanel.Visible = ((bool)(resources.GetObject("fBorderPanel.Visible")));
			// 
			// ConvertInkToText
			// 
			this.AcceptButton = this.fCopy;
			this.AccessibleDescription = resources.GetString("$this.AccessibleDescription");
			this.AccessibleName = resources.GetString("$this.AccessibleName");
			this.AutoScaleBaseSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScaleBaseSize")));
			this.AutoScroll = ((bool)(resources.GetObject("$this.AutoScroll")));
			this.AutoScrollMargin = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMargin")));
			this.AutoScrollMinSize = ((System.Drawing.Size)(resources.GetObject("$this.AutoScrollMinSize")));
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.CancelButton = this.fCancel;
			this.ClientSize = ((System.Drawing.Size)(resources.GetObject("$this.ClientSize")));
			this.ControlBox = false;
			this.Controls.Add(this.fBorderPanel);
			this.Controls.Add(this.fInkPanel);
			this.Controls.Add(this.fText);
			this.Controls.Add(this.fCopy);
			this.Controls.Add(this.fCancel);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Enabled = ((bool)(resources.GetObject("$this.Enabled")));
			this.Font = ((System.Drawing.Font)(resources.GetObject("$this.Font")));
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.ImeMode = ((System.Windows.Forms.ImeMode)(resources.GetObject("$this.ImeMode")));
			this.Location = ((System.Drawing.Point)(resources.GetObject("$this.Location")));
			this.MaximizeBox = false;
			this.MaximumSize = ((System.Drawing.Size)(resources.GetObject("$this.MaximumSize")));
			this.MinimizeBox = false;
			this.MinimumSize = ((System.Drawing.Size)(resources.GetObject("$this.MinimumSize")));
			this.Name = "ConvertInkToText";
			this.RightToLeft = ((System.Windows.Forms.RightToLeft)(resources.GetObject("$this.RightToLeft")));
			this.ShowInTaskbar = false;
			this.StartPosition = ((System.Windows.Forms.FormStartPosition)(resources.GetObject("$this.StartPosition")));
			this.Text = resources.GetString("$this.Text");
			this.Closing += new System.ComponentModel.CancelEventHandler(this.ConvertInkToText_Closing);
			this.Load += new System.EventHandler(this.ConvertInkToText_Load);
			this.fBorderPanel.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Polling starts only once the form is loaded, after the text and map are complete.
		/// </summary>
		private void ConvertInkToText_Load(object sender, System.EventArgs e)
		{
			fSelectionTimer.Start();

			fText.Focus();
		}
		/// <summary>
		/// The box's selection is polled on each tick, not taken from an event. Stop and Start keep
		/// ticks out while the word is being looked up.
		/// </summary>
		private void SelectionTimer_Tick(object sender, System.EventArgs e)
		{
			fSelectionTimer.Stop();
			Text_SelectionChanged(fText, new EventArgs());
			fSelectionTimer.Start();
		}
		private void Text_SelectionChanged(object sender, System.EventArgs e)
		{
			// Skipped while an alternate is being written, when the selection and text are briefly
			// out of step with the map.
			if(fIgnoreTextChange)
				return;
			// if the selection hasn't changed then don't update
			if(fLastSelectionStart == fText.SelectionStart &&
				fLastSelectionLength == fText.SelectionLength)
				return;
			fLastSelectionStart = fText.SelectionStart;
			fLastSelectionLength = fText.SelectionLength;

			// State is cleared first, so a selection outside every word leaves the list empty, the
			// note with nothing selected and the panel blank.
			fWordStrokes = null;
			fAlternates.Items.Clear();
			if(fDoodle != null)
				fDoodle.SelectNone();
			// The first entry whose range holds the selection wins; entries at -1 are skipped.
			for(int i = 0;i < fMap.Count;i++) 
			{
				Mapping map = (Mapping)fMap[i];
				// A mapped word matches when it fully contains the selection. A word at 4..6
				// matches a selection starting at 5 with length 2, because 4 <= 5 and 7 >= 7.
				if(map.StartIndex >= 0 &&
					map.StartIndex <= fText.SelectionStart &&
					map.EndIndex + 1 >= fText.SelectionStart + fText.SelectionLength) 
				{
					fWordStrokes = map.Word.GetStrokes();
					if(fDoodle != null) 
					{
						fDoodle.SelectStrokes(fWordStrokes);
						fDoodle.EnsureSelectionVisible();
					}
					// Both ends are clamped to the last character in case a range has been left
					// past the end of the text.
					int startIndex = Math.Min(map.StartIndex, fText.Text.Length-1);
					int endIndex = Math.Min(map.EndIndex, fText.Text.Length-1);
					// The word's current text, trimmed, is compared with each alternate, so a
					// reading already chosen shows as selected.
					string text = fText.Text.Substring(startIndex, 
						endIndex-startIndex+1).Trim();
					foreach(Alternate curAlt in map.Word.Alternates) 
					{
						fAlternates.Items.Add(curAlt.Text);
						if(curAlt.Text == text) 
						{
							// Selecting the current reading here must not count as the user
							// picking an alternate, or the word would be rewritten.
							fIgnoreAlternateChange = true;
							fAlternates.SelectedItem = text;
							fIgnoreAlternateChange = false;
						}
					}
					break;
				}
			}
			// Repaints fInkPanel with the new fWordStrokes, or blank.
			fInkPanel.Invalidate();
		}

		private void Text_TextChanged(object sender, System.EventArgs e)
		{
			// fLastText is set only after the text is built, so appends made while building
			// the text never shift the map; from then on, every edit shifts it.
			if(fIgnoreTextChange || fLastText == null)
				return;
			// Shared prefix plus length change give the edit. Inserting one character at index 4
			// gives diff 1 and index 4, so a word mapped at 4..6 moves to 5..7.
			int diff = fText.Text.Length - fLastText.Length;
			// index ends at the first position where the texts differ, or at the shorter length.
			// Deleting 3 characters at 4 gives diff -3: words starting at 4, 5 or 6 become -1, and
			// a word at 10..12 moves to 7..9.
			int index = 0;
			for(;index < fText.Text.Length && index < fLastText.Length;index++) 
			{
				if(fText.Text[index] != fLastText[index])
					break;
			}
			foreach(Mapping map in fMap) 
			{
				// A start inside the deleted text marks the word as gone (-1); the selection and
				// alternate searches skip such entries.
				if(map.StartIndex >= index && map.StartIndex < index - diff) 
				{
					map.StartIndex = map.EndIndex = -1;
					continue;
				}
				if(map.StartIndex >= index)
					map.StartIndex += diff;
				// A word that straddles the edit keeps its start and only moves its end; a word at
				// 2..6 with one character inserted at 4 becomes 2..7.
				if(map.EndIndex >= index) 
				{
					map.EndIndex += diff;
					if(map.EndIndex >= fText.TextLength)
						map.EndIndex = fText.TextLength-1;
				}
			}
			fLastText = fText.Text;
		}

		/// <summary>
		/// Writes the chosen alternate over the word that holds the selection, found with the same
		/// containment test as Text_SelectionChanged.
		/// </summary>
		private void Alternates_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(fAlternates.SelectedItem == null || fIgnoreAlternateChange)
				return;
			string text = (string)fAlternates.SelectedItem;
			bool foundMap = false;
			int foundLengthDiff = 0;
			// modify the text
			for(int i = 0;i < fMap.Count;i++) 
			{
				Mapping map = (Mapping)fMap[i];
				if(map.StartIndex >= 0 &&
					map.StartIndex <= fText.SelectionStart &&
					map.EndIndex + 1 >= fText.SelectionStart + fText.SelectionLength) 
				{
					foundMap = true;
					// Replacing "cat" with "coat" gives 1; every later mapped word moves right by
					// that amount.
					foundLengthDiff = text.Length -
						(map.EndIndex - map.StartIndex + 1);
					// The replacement shifts the maps itself, so TextChanged must not also apply
					// its diff. fLastText is refreshed below so the next edit compares against the
					// new text.
					fIgnoreTextChange = true;
					fText.SelectionStart = map.StartIndex;
					fText.SelectionLength = map.EndIndex - map.StartIndex + 1;
					fText.SelectedText = text;
					// The word's end follows its new length; its start is unchanged.
					map.EndIndex = map.StartIndex + text.Length-1;
					fLastText = fText.Text;
					// The new word is left selected; if this differs from the last polled
					// selection, the next tick rebuilds the list with the new reading selected.
					fText.SelectionStart = map.StartIndex;
					fText.SelectionLength = text.Length;

					fText.ScrollToCaret();
					fText.Focus();
					fIgnoreTextChange = false;
				}
				else if(foundMap && map.StartIndex > 0) 
				{
					// Entries after the replaced one in fMap, which is in text order, move by the
					// length change; entries at -1 are left as they are.
					map.StartIndex += foundLengthDiff;
					map.EndIndex += foundLengthDiff;
				}
			}
		}

		private void ConvertInkToText_Closing(object sender, 
			System.ComponentModel.CancelEventArgs e)
		{
			// Browsing words replaced the note's selection; closing restores what the user had
			// before.
			if(fDoodle != null)
				fDoodle.Selection = fOldSelection;
		}
		private void InkPanel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			if(fWordStrokes != null) 
			{
				// A new Renderer is made on each paint, so Move and Scale start from its default
				// view instead of adding to the last paint's.
				Microsoft.Ink.Renderer renderer = new Microsoft.Ink.Renderer();
				Rectangle wordRect = fWordStrokes.GetBoundingBox();
				Rectangle clientRect = fInkPanel.ClientRectangle;
				Point size = new Point(clientRect.Width-2, 
					fInkPanel.ClientRectangle.Height-2);
				Point offset = new Point(1, 1);
				// The panel size and the 1-pixel margin are converted into ink space, where the
				// word's bounding box is measured.
				renderer.PixelToInkSpace(e.Graphics, ref size);
				renderer.PixelToInkSpace(e.Graphics, ref offset);
				// With a positive panel size, a zero-width or zero-height word gives an infinite
				// ratio on that axis, which Math.Min discards.
				float scaleX = size.X / (float)wordRect.Width;
				float scaleY = size.Y / (float)wordRect.Height;
				Point origin = wordRect.Location;
				// The word is shrunk to fit the panel inside a 1-pixel margin, never enlarged, and
				// centred. If ink space is 2000 wide and the word 4000, the scale is 0.5 and the
				// horizontal gap is 0 plus the offset.
				float scale = Math.Min(1, Math.Min(scaleX, scaleY));
				origin.X -= (int)((size.X - wordRect.Width * scale) / 
					2) + offset.X;
				origin.Y -= (int)((size.Y - wordRect.Height * scale) / 
					2) + offset.Y;
				// The shift and scale change only the renderer's view; the strokes are drawn
				// through it and not altered.
				renderer.Move(-origin.X, -origin.Y);
				renderer.Scale(scale, scale);
				renderer.Draw(e.Graphics, fWordStrokes);
			}
		}

		/// <summary>
		/// Whitespace is removed through the selection rather than by resetting Text, which keeps
		/// the formatting of the remaining text. The caret ends at the start with nothing selected.
		/// </summary>
		private void Trim(RichTextBox box) 
		{
			// trim the beginning
			while(box.TextLength > 0)
			{
				// Each pass selects one character at an end and deletes it while it is whitespace.
				// Each deletion raises TextChanged, so removing one leading space moves a word
				// mapped at 1..3 to 0..2.
				box.SelectionStart = 0;
				box.SelectionLength = 1;
				if(box.SelectionLength == 1 && 
					Char.IsWhiteSpace(box.SelectedText, 0))
					box.SelectedText = "";
				else
					break;
			}
			// trim the end
			while(box.TextLength > 0)
			{
				box.SelectionStart = box.TextLength-1;
				box.SelectionLength = 1;
				if(box.SelectionLength == 1 && 
					Char.IsWhiteSpace(box.SelectedText, 0))
					box.SelectedText = "";
				else
					break;
			}
			box.SelectionStart = 0;
			box.SelectionLength = 0;
		}
	}
}
