using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;

namespace Garviria.Ink
{
	using Microsoft.Ink;

	/// <summary>
	/// The user's set of five pens and five highlighters, kept as a string in the settings.
	/// </summary>
	public class WritingInstruments
	{
		private List<WritingInstrumentMode> fPens = new List<WritingInstrumentMode>();
		private List<WritingInstrumentMode> fHighlighters = new List<WritingInstrumentMode>();

		public WritingInstruments()
		{
			Color[] pens = { Color.Black, Color.Blue, Color.Red, Color.Green, Color.Black };
			int[] widths = { PenWidth.Fine, PenWidth.Fine, PenWidth.Fine, PenWidth.Medium, PenWidth.Marker1 };
			for (int i = 0; i < pens.Length; i++)
			{
				PenMode pen = new PenMode();
				pen.Attributes.Color = pens[i];
				pen.Size = new Size(widths[i], widths[i]);
				fPens.Add(pen);
			}
			Color[] highlighters = { Color.Yellow, Color.Lime, Color.Cyan, Color.Magenta, Color.Orange };
			foreach (Color color in highlighters)
			{
				HighlighterMode highlighter = new HighlighterMode();
				highlighter.Attributes.Color = color;
				fHighlighters.Add(highlighter);
			}
		}

		public List<WritingInstrumentMode> Pens
		{
			get { return fPens; }
		}

		public List<WritingInstrumentMode> Highlighters
		{
			get { return fHighlighters; }
		}

		/// <summary>
		/// One entry per instrument, pens first: colour, width, height, tip, pressure.
		/// </summary>
		public string Save()
		{
			StringBuilder text = new StringBuilder();
			foreach (WritingInstrumentMode mode in All())
			{
				DrawingAttributes a = mode.Attributes;
				text.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4};",
					a.Color.ToArgb(), a.Width, a.Height, (int)a.PenTip, a.IgnorePressure ? 1 : 0);
			}
			return text.ToString();
		}

		/// <summary>
		/// Restores what Save wrote. Text that doesn't parse leaves the instruments as they are.
		/// </summary>
		public void Load(string data)
		{
			if (data == null || data.Length == 0)
				return;
			string[] entries = data.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
			List<WritingInstrumentMode> all = All();
			for (int i = 0; i < entries.Length && i < all.Count; i++)
			{
				string[] v = entries[i].Split(',');
				if (v.Length < 5)
					return;
				DrawingAttributes a = all[i].Attributes;
				a.Color = Color.FromArgb(int.Parse(v[0], CultureInfo.InvariantCulture));
				a.Width = float.Parse(v[1], CultureInfo.InvariantCulture);
				a.Height = float.Parse(v[2], CultureInfo.InvariantCulture);
				a.PenTip = (PenTip)int.Parse(v[3], CultureInfo.InvariantCulture);
				a.IgnorePressure = v[4] == "1";
			}
		}

		private List<WritingInstrumentMode> All()
		{
			List<WritingInstrumentMode> all = new List<WritingInstrumentMode>(fPens);
			all.AddRange(fHighlighters);
			return all;
		}
	}
}
