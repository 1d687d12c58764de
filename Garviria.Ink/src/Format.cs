/*
 * Holds a set of text and pen format values together with a bit mask, fFlags, that records which
 * of them have been assigned. Each setter stores its value and sets its bit. Each getter returns
 * the stored value only when its bit is set, and otherwise a fixed default, so a Format can
 * describe a partial format where unset attributes mean unspecified. The Valid properties, Mask
 * and ResetFlags edit that mask directly without touching stored values. The static helpers store
 * FormatFlags style and mask values in a DrawingAttributes' extended properties so they travel
 * with the ink. GetSafeFontStyle fits a FontStyle to what a font family supports when the Font
 * getter builds a font.
 */
using System;
using Microsoft.Ink;

namespace Garviria.Ink
{
	/// <summary>
	/// Format describes the current default pen & format options such as
	/// size, color, font, bold, etc.
	/// </summary>
	public sealed class Format
	{
		#region Per-format static methods

		/// <summary>
		/// Property guid for format flags data
		/// </summary>
		private static System.Guid StyleGuid 
		{
			get { return new System.Guid("72A8785F-C243-4886-8FFD-86E2DE29E425"); }
		}

		/// <summary>
		/// Property Guid for mask flags data.
		/// </summary>
		private static System.Guid MaskGuid 
		{
			get { return new System.Guid("7212680D-BB97-4a11-9325-3520B18E9EBA"); }
		}

		/// <summary>
		/// Applies the provided font style to the provided drawing attributes - peristence is supported through
		/// serializing the attributes.
		/// </summary>
		/// <param name="attributes"></param>
		/// <param name="style"></param>
		public static void SetStyle(DrawingAttributes attributes, FormatFlags style)
		{
			// Extended property keys are unique, so an existing entry is removed before the new
			// value is added, making SetStyle a replace.
			if (attributes.ExtendedProperties.DoesPropertyExist(StyleGuid))
				attributes.ExtendedProperties.Remove(StyleGuid);
			attributes.ExtendedProperties.Add(StyleGuid, style);
		}

		/// <summary>
		/// Gets a format style from drawing attributes.
		/// </summary>
		/// <param name="attributes"></param>
		/// <returns></returns>
		public static FormatFlags GetStyle(DrawingAttributes attributes)
		{
			// Attributes without the property read as FormatFlags.None, exactly as if None had
			// been stored.
			if (attributes.ExtendedProperties.DoesPropertyExist(StyleGuid))
				return (FormatFlags)attributes.ExtendedProperties[StyleGuid].Data;
			return FormatFlags.None;
		}

		/// <summary>
		/// Applies a mask to the given attributes.
		/// </summary>
		/// <param name="attributes"></param>
		/// <param name="mask"></param>
		public static void SetMask(DrawingAttributes attributes, FormatFlags mask)
		{
			// Same replace pattern as SetStyle, under the mask key.
			if (attributes.ExtendedProperties.DoesPropertyExist(MaskGuid))
				attributes.ExtendedProperties.Remove(MaskGuid);
			attributes.ExtendedProperties.Add(MaskGuid, mask);
		}

		/// <summary>
		/// Gets the mask of the provided attributes.
		/// </summary>
		/// <param name="attributes"></param>
		/// <returns></returns>
		public static FormatFlags GetMask(DrawingAttributes attributes)
		{
			if (attributes.ExtendedProperties.DoesPropertyExist(MaskGuid))
				return (FormatFlags)attributes.ExtendedProperties[MaskGuid].Data;
			return FormatFlags.None;
		}

		/// <summary>
		/// Gets the font style for a font family, making sure that the style is valid
		/// for the supplied font family.
		/// </summary>
		internal static System.Drawing.FontStyle GetSafeFontStyle(System.Drawing.FontFamily family, System.Drawing.FontStyle style) 
		{
			bool boldItalic = family.IsStyleAvailable(System.Drawing.FontStyle.Bold) && family.IsStyleAvailable(System.Drawing.FontStyle.Italic);
			// Each style bit the family lacks is stripped from the request, one style at a time.
			if (!family.IsStyleAvailable(System.Drawing.FontStyle.Bold)) 
			{
				if ((style & System.Drawing.FontStyle.Bold) == System.Drawing.FontStyle.Bold && boldItalic)
					style |= System.Drawing.FontStyle.Italic;
				style &= ~System.Drawing.FontStyle.Bold;
			}
			if (!family.IsStyleAvailable(System.Drawing.FontStyle.Italic)) 
			{
				if ((style & System.Drawing.FontStyle.Italic) == System.Drawing.FontStyle.Italic && boldItalic)
					style |= System.Drawing.FontStyle.Italic;
				style &= ~System.Drawing.FontStyle.Italic;
			}
			if (!family.IsStyleAvailable(System.Drawing.FontStyle.Underline))
				style &= ~System.Drawing.FontStyle.Underline;
			if (!family.IsStyleAvailable(System.Drawing.FontStyle.Strikeout))
				style &= ~System.Drawing.FontStyle.Strikeout;

			// if the style ends up 0, the resulting style is not valid for the family.
			// In this case, we "fake it" by getting a non-zero style if we can.
			if (style == 0 && !family.IsStyleAvailable(style)) 
			{
				style = System.Drawing.FontStyle.Italic;
				if (!family.IsStyleAvailable(style)) 
				{
					style = System.Drawing.FontStyle.Bold;
					if (!family.IsStyleAvailable(style))
						throw new System.InvalidOperationException("No valid style for font family.");
				}
			}
			return style;
		}

		#endregion

		#region Member Fields

		/// <summary>
		/// The bold factor used for applying a bold style
		/// </summary>
		public const float BoldFactor = 1.5f;

		/// <summary>
		/// The shear to apply to compute italic text.
		/// </summary>
		public const float ItalicShear = 0.35f;

		private FormatFlags					fStyle;			// temporary copy of style to be able to check bold/italic independently
		private PenTip						fPenTip;
		private float						fFontSize;
		private Baseline					fBaseline;
		private Alignment					fAlignment;
		private ListFormat					fListFormat;
		
		/// <summary>
		/// Stored values start at these defaults but stay hidden behind their getters until their
		/// mask bit is set.
		/// </summary>
		private System.Drawing.Size			fSize = new System.Drawing.Size(0, 0);
		private string						fFontName = string.Empty;
		private System.Drawing.Color		fColor = System.Drawing.Color.Empty;
		private System.Drawing.Color		fFillColor = System.Drawing.Color.Empty;
		private string						fLink = string.Empty;

		/// <summary>
		/// One bit per attribute, set once that attribute has been assigned. For Bold, Italic,
		/// Underline and Strikeout it uses the same bits that fStyle uses for their on/off state.
		/// </summary>
		private FormatFlags					fFlags;

		#endregion

		#region Format Methods

		public Format() {}

		/// <summary>
		/// Clears only the mask. Stored values remain and become visible again if a bit is later
		/// set through Mask or a Valid property.
		/// </summary>
		public void ResetFlags() 
		{
			fFlags = FormatFlags.None;
		}
			
		#endregion

		#region Format Properties

		public bool Bold
		{
			// True only when bold is both specified and on; unspecified reads as false.
			get { return this.BoldValid && (fStyle & FormatFlags.Bold) == FormatFlags.Bold; }
			set 
			{ 
				// The bit is set even when clearing, so assigning false records an explicit "not
				// bold" rather than leaving bold unspecified.
				fFlags |= FormatFlags.Bold; 
				if (value)
					fStyle |= FormatFlags.Bold; 
				else 
					fStyle &= ~FormatFlags.Bold; 
			}
		}

		public bool Italic
		{
			get { return this.ItalicValid && (fStyle & FormatFlags.Italic) == FormatFlags.Italic; }
			set 
			{ 
				// As with Bold, assigning false still marks italic as specified; Underline and
				// Strikeout follow the same pattern.
				fFlags |= FormatFlags.Italic; 
				if (value)
					fStyle |= FormatFlags.Italic; 
				else 
					fStyle &= ~FormatFlags.Italic; 
			}
		}

		public bool Underline
		{
			get { return this.UnderlineValid && (fStyle & FormatFlags.Underline) == FormatFlags.Underline; }
			set 
			{ 
				fFlags |= FormatFlags.Underline; 
				if (value) 
					fStyle |= FormatFlags.Underline; 
				else 
					fStyle &= ~FormatFlags.Underline; 
			}
		}

		public bool Strikeout
		{
			get { return this.StrikeoutValid && (fStyle & FormatFlags.Strikeout) == FormatFlags.Strikeout; }
			set
			{ 
				fFlags |= FormatFlags.Strikeout; 
				if (value)
					fStyle |= FormatFlags.Strikeout; 
				else
					fStyle &= ~FormatFlags.Strikeout; 
			}
		}

		public Baseline Baseline
		{
			get 
			{ 
				// An unspecified baseline reads as Baseline.Normal.
				return this.BaselineValid ? fBaseline : Baseline.Normal;
			}
			set 
			{ 
				fFlags |= FormatFlags.Baseline; 
				fBaseline = value; 
			}
		}

		public System.Drawing.Size Size
		{
			get 
			{ 
				return this.SizeValid ? fSize : System.Drawing.Size.Empty;
			}
			set
			{ 
				fFlags |= FormatFlags.Size; 
				fSize = value; 
			}
		}

		public Microsoft.Ink.PenTip PenTip
		{
			get 
			{ 
				// An unspecified pen tip reads as PenTip.Ball.
				return this.PenTipValid ? fPenTip : Microsoft.Ink.PenTip.Ball;
			}
			set 
			{ 
				fFlags |= FormatFlags.PenTip; 
				fPenTip = value; 
			}
		}

		public System.Drawing.Color Color
		{
			get 
			{ 
				// Color.Empty doubles as the unspecified value, so this getter alone can't tell an
				// assigned Empty from an unassigned color; ColorValid distinguishes them.
				return this.ColorValid ? fColor : System.Drawing.Color.Empty;
			}
			set 
			{ 
				fFlags |= FormatFlags.Color; 
				fColor = value; 
			}
		}

		public System.Drawing.Color FillColor
		{
			get
			{
				return this.FillColorValid ? fFillColor : System.Drawing.Color.Empty;
			}
			set 
			{ 
				fFlags |= FormatFlags.FillColor; 
				fFillColor = value; 
			}
		}

		public string FontName
		{
			get 
			{ 
				return this.FontNameValid ? fFontName : string.Empty;
			}
			set 
			{ 
				fFlags |= FormatFlags.FontName; 
				fFontName = value; 
			}
		}

		public float FontSize
		{
			get 
			{ 
				// 0 means unspecified, and the Font getter treats 0 or less as no font.
				return this.FontSizeValid ? fFontSize : 0f;
			}
			set 
			{ 
				fFlags |= FormatFlags.FontSize; 
				fFontSize = value; 
			}
		}

		public System.Drawing.Font Font
		{
			get 
			{ 
				// Needs both a specified non-empty name and a positive size, otherwise the result
				// is null. For example, a name of "Arial" with FontSize unspecified gives null.
				if (this.FontName.Length > 0 && this.FontSize > 0) 
				{
					System.Drawing.FontFamily family;
					try 
					{
						// An unknown family name makes FontFamily throw ArgumentException, which
						// is caught below to fall back to the generic sans serif family.
						family = new System.Drawing.FontFamily(fFontName);
					}
					catch(System.ArgumentException)
					{
						family = new System.Drawing.FontFamily(System.Drawing.Text.GenericFontFamilies.SansSerif) ;
					}
					// fStyle is cast straight to FontStyle, so this relies on the Bold, Italic,
					// Underline and Strikeout bits of FormatFlags having FontStyle's values. Style
					// bits are used here even when not marked valid.
					return new System.Drawing.Font(family, fFontSize, Format.GetSafeFontStyle(family, (System.Drawing.FontStyle)fStyle));
				}
				return null;
			}
			set 
			{ 
				// A font fixes the name, size and all four style bits, so all six become specified
				// at once.
				fFlags |= FormatFlags.Bold | FormatFlags.Italic | FormatFlags.Underline | FormatFlags.Strikeout | FormatFlags.FontName | FormatFlags.FontSize; 
				fFontName = value.FontFamily.Name;
				fFontSize = value.SizeInPoints;
				// The reverse of the getter's cast: FontStyle bits are stored as FormatFlags bits.
				fStyle = (FormatFlags)value.Style; 
			}
		}

		public string Link
		{
			get 
			{ 
				return this.LinkValid ? fLink : string.Empty;
			}
			set 
			{ 
				fFlags |= FormatFlags.Link; 
				// Null is stored as an empty string, so the getter never returns null.
				fLink = value;
				if (value == null)
					fLink = string.Empty;
			}
		}

		public FormatFlags Style
		{
			get 
			{ return this.fStyle & this.fFlags; }
			set 
			{ 
				// Assigning a whole style specifies every bit in AllStyles, including those that
				// value leaves cleared.
				fFlags |= FormatFlags.AllStyles; 
				fStyle = value; 
			}
		}

		public Alignment Alignment
		{
			get 
			{ 
				return this.AlignmentValid ? fAlignment : Alignment.Left;
			}
			set
			{ 
				fFlags |= FormatFlags.Alignment; 
				fAlignment = value; 
			}
		}

		public ListFormat ListFormat
		{
			get 
			{ 
				// An unspecified list format reads as ListFormat.None.
				return this.ListFormatValid ? fListFormat : Ink.ListFormat.None;
			}
			set
			{ 
				fFlags |= FormatFlags.ListFormat; 
				fListFormat = value; 
			}
		}

		public FormatFlags Mask
		{
			get { return fFlags; }
			// Replaces the whole mask but keeps stored values, so a bit set here exposes whatever
			// value was last stored, or the field default if the value was never assigned.
			set { fFlags = value; }
		}

		public bool BoldValid
		{
			// Each Valid getter tests one mask bit, and its setter sets or clears that bit without
			// changing the stored value.
			get { return (this.fFlags & FormatFlags.Bold) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.Bold;
				else 
					this.fFlags &= ~FormatFlags.Bold;
			}
		}

		public bool ItalicValid
		{
			get { return (this.fFlags & FormatFlags.Italic) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.Italic;
				else 
					this.fFlags &= ~FormatFlags.Italic;
			}
		}

		public bool UnderlineValid
		{
			get { return (this.fFlags & FormatFlags.Underline) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.Underline;
				else 
					this.fFlags &= ~FormatFlags.Underline;
			}
		}

		public bool StrikeoutValid
		{
			get { return (this.fFlags & FormatFlags.Strikeout) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.Strikeout;
				else 
					this.fFlags &= ~FormatFlags.Strikeout;
			}
		}

		public bool BaselineValid
		{
			get { return (this.fFlags & FormatFlags.Baseline) != 0; }
			set 
			{
				if (value)
					this.fFlags |= FormatFlags.Baseline;
				else 
					this.fFlags &= ~FormatFlags.Baseline;
			}
		}

		public bool AlignmentValid
		{
			get { return (this.fFlags & FormatFlags.Alignment) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.Alignment;
				else 
					this.fFlags &= ~FormatFlags.Alignment;
			}
		}

		public bool SizeValid
		{
			get { return (this.fFlags & FormatFlags.Size) != 0; }
			set 
			{
				if (value)
					this.fFlags |= FormatFlags.Size;	
				else 
					this.fFlags &= ~FormatFlags.Size;	
			}
		}

		public bool PenTipValid
		{
			get { return (this.fFlags & FormatFlags.PenTip) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.PenTip;	
				else 
					this.fFlags &= ~FormatFlags.PenTip;	
			}
		}

		public bool ColorValid
		{
			get { return (this.fFlags & FormatFlags.Color) != 0; }
			set
			{
				if (value) 
					this.fFlags |= FormatFlags.Color;	
				else
					this.fFlags &= ~FormatFlags.Color;	
			}
		}

		public bool FillColorValid
		{
			get { return (this.fFlags & FormatFlags.FillColor) != 0; }
			set 
			{
				if (value)
					this.fFlags |= FormatFlags.FillColor;	
				else
					this.fFlags &= ~FormatFlags.FillColor;	
			}
		}

		public bool FontNameValid
		{
			get { return (this.fFlags & FormatFlags.FontName) != 0; }
			set 
			{
				if (value)
					this.fFlags |= FormatFlags.FontName;	
				else
					this.fFlags &= ~FormatFlags.FontName;	
			}
		}

		public bool FontSizeValid
		{
			get { return (this.fFlags & FormatFlags.FontSize) != 0; }
			set 
			{
				if (value)
					this.fFlags |= FormatFlags.FontSize;	
				else
					this.fFlags &= ~FormatFlags.FontSize;	
			}
		}

		public bool LinkValid
		{
			get { return (this.fFlags & FormatFlags.Link) != 0; }
			set 
			{
				if (value)
					this.fFlags |= FormatFlags.Link;	
				else
					this.fFlags &= ~FormatFlags.Link;	
			}
		}

		public bool ListFormatValid
		{
			get { return (this.fFlags & FormatFlags.ListFormat) != 0; }
			set
			{
				if (value)
					this.fFlags |= FormatFlags.ListFormat;
				else 
					this.fFlags &= ~FormatFlags.ListFormat;
			}
		}

		#endregion
	}
}
