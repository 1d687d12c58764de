/*
 * Describes a page background, made of a background color and image, ruled horizontal and vertical
 * lines, left and right margin lines and a title box, and converts it to and from an XML element.
 * Stock factories build ruled and grid presets whose spacings are in units of 2540 per inch, and a
 * titled variant adds a title rectangle and pushes the first ruled line below it. The background
 * image is held either as encoded bytes or as a decoded Image, and each form is built lazily from
 * the other under a lock on the instance; equality, cloning and saving all go through these two
 * forms. Equality compares every setting, including the image as bytes, while cloning copies every
 * field and shares the image objects. Load applies only the attributes and elements it finds and
 * leaves other fields as they were, and Save writes the element shape that Load reads.
 */
using System;
using System.Globalization;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Xml;

namespace Garviria.Ink
{
  /// <summary>
  /// Equality is defined by the == operator, which Equals forwards to, and GetHashCode hashes the
  /// same settings except the image content. The ICloneable implementation makes a shallow copy.
  /// </summary>
  public class Stationery : ICloneable
  {
    /// <summary>
    /// Starts as empty rather than null, because GetHashCode calls GetHashCode on it and Save
    /// checks its Length.
    /// </summary>
    private string fDisplayName = String.Empty;
    /// <summary>
    /// Minimum page size. CreateStockStationeryWithTitle sets it to the given width and to the
    /// bottom of the title rectangle, and Save always writes both parts.
    /// </summary>
    private Size fMinSize;
    private StationeryColorStyle fBackgroundColorStyle;
    private Color fBackgroundColor;
    private StationeryImageStyle fBackgroundImageStyle;
    /// <summary>
    /// Defaults to 1. Save writes it and Load reads it with the invariant culture, so a value such
    /// as 0.5 survives a round trip under any locale.
    /// </summary>
    private float fBackgroundImageTransparency;
    private bool fBackgroundImageAlignWithMinSize;
    /// <summary>
    /// Together with fBackgroundImage this is a two-way cache. Setting either property clears the
    /// other field, and the getters rebuild the missing form on demand. When both are null there is
    /// no image.
    /// </summary>
    private byte[] fBackgroundImageData;
    private Image fBackgroundImage;
    /// <summary>
    /// The constructor never sets this field, so it starts as Size.Empty, which means "not known
    /// yet". BackgroundImageSize fills it from the image, and Load can set it from attributes.
    /// </summary>
    private Size fBackgroundImageSize;
    private StationeryLineStyle fHorizontalLineStyle;
    private Color fHorizontalLineColor;
    /// <summary>
    /// Offset of the first line and distance between lines, in the units SixteenthInch produces.
    /// Ruled presets set both values, and grid presets set only the distance.
    /// </summary>
    private int fHorizontalLineSpaceBefore;
    private int fHorizontalLineSpaceBetween;
    private StationeryLineStyle fVerticalLineStyle;
    private Color fVerticalLineColor;
    private int fVerticalLineSpaceBefore;
    private int fVerticalLineSpaceBetween;
    private StationeryLineStyle fLeftMarginLineStyle;
    private Color fLeftMarginLineColor;
    /// <summary>
    /// The titled ruled presets set this to 1270, which is half of the 2540 units per inch that
    /// SixteenthInch uses.
    /// </summary>
    private int fLeftMarginLineSpacing;
    private StationeryLineStyle fRightMarginLineStyle;
    private Color fRightMarginLineColor;
    private int fRightMarginLineSpacing;
    private StationeryRectangleStyle fTitleRectangleStyle;
    private StationeryDateStyle fTitleDateStyle;
    private Color fTitleForegroundColor;
    private Color fTitleBackgroundColor;
    /// <summary>
    /// Must stay non-null, because IsBlank, GetHashCode and Save read its Length or hash without
    /// checking for null.
    /// </summary>
    private string fTitleText;
    private Rectangle fTitleRectangle;
    /// <summary>
    /// The titled ruled presets subtract this value from the bottom of the title rectangle when
    /// they place the first horizontal line.
    /// </summary>
    private int fTitleBaselineSpaceAfter;

    /// <summary>
    /// Sets every line style, title style and image style to None, so a new instance counts as
    /// blank in IsBlank. The colors are preset so that a style switched on later already has a
    /// color unless one is assigned.
    /// </summary>
    public Stationery()
    {
      fMinSize = Size.Empty;
      fBackgroundColorStyle = StationeryColorStyle.None;
      fBackgroundColor = Color.White;
      fBackgroundImageStyle = StationeryImageStyle.None;
      fBackgroundImageTransparency = 1;
      fBackgroundImageAlignWithMinSize = false;
      fBackgroundImageData = null;
      fBackgroundImage = null;

      fHorizontalLineStyle = StationeryLineStyle.None;
      // Horizontal and vertical lines start with one shared default color, and both margin lines
      // start with another.
      fHorizontalLineColor = ColorTranslator.FromHtml("#99ccff");
      fHorizontalLineSpaceBefore = 0;
      fHorizontalLineSpaceBetween = 0;

      fVerticalLineStyle = StationeryLineStyle.None;
      fVerticalLineColor = ColorTranslator.FromHtml("#99ccff");
      fVerticalLineSpaceBefore = 0;
      fVerticalLineSpaceBetween = 0;

      fLeftMarginLineStyle = StationeryLineStyle.None;
      fLeftMarginLineColor = ColorTranslator.FromHtml("#be6482");
      fLeftMarginLineSpacing = 0;

      fRightMarginLineStyle = StationeryLineStyle.None;
      fRightMarginLineColor = ColorTranslator.FromHtml("#be6482");
      fRightMarginLineSpacing = 0;

      fTitleRectangleStyle = StationeryRectangleStyle.None;
      fTitleDateStyle = StationeryDateStyle.None;
      fTitleForegroundColor = ColorTranslator.FromHtml("#999999");
      fTitleBackgroundColor = Color.White;
      fTitleText = "";
      fTitleRectangle = Rectangle.Empty;
      fTitleBaselineSpaceAfter = 0;
    }

    /// <summary>
    /// Converts a count of sixteenths of an inch into units of 2540 per inch. It multiplies before
    /// dividing, so the integer division truncates only once. For example, 4 gives 4*2540/16 = 635,
    /// 5 gives 12700/16 = 793 (793.75 truncated), 6 gives 952, 9 gives 1428 and 3 gives 476.
    /// </summary>
    static int SixteenthInch(int part)
    {
      return part * 2540 / 16;
    }

    /// <summary>
    /// Builds a preset on top of the constructor defaults. Ruled types turn on solid horizontal
    /// lines whose first-line offset equals the line pitch. Grid types turn on both directions with
    /// the same pitch and no offset. Blank only gets a name. Each name comes from Strings.Load with
    /// a fixed key, and a type value outside the listed cases returns a default instance with an
    /// empty name.
    /// </summary>
    public static Stationery CreateStockStationery(StationeryStockType type)
    {
      Stationery s = new Stationery();

      switch (type)
      {
        case StationeryStockType.Blank:
          s.fDisplayName = Strings.Load("BlankStationery");
          break;
        case StationeryStockType.Narrow:
          s.fDisplayName = Strings.Load("NarrowRuledStationery");
          s.fHorizontalLineStyle = StationeryLineStyle.Solid;
          // The first line sits one pitch below the top edge, so narrow rule uses 635 for both the
          // offset and the pitch.
          s.fHorizontalLineSpaceBetween = SixteenthInch(4);
          s.fHorizontalLineSpaceBefore = SixteenthInch(4);
          break;
        case StationeryStockType.College:
          s.fDisplayName = Strings.Load("CollegeRuledStationery");
          s.fHorizontalLineStyle = StationeryLineStyle.Solid;
          s.fHorizontalLineSpaceBetween = SixteenthInch(5);
          s.fHorizontalLineSpaceBefore = SixteenthInch(5);
          break;
        case StationeryStockType.Standard:
          s.fDisplayName = Strings.Load("StandardRuledStationery");
          s.fHorizontalLineStyle = StationeryLineStyle.Solid;
          s.fHorizontalLineSpaceBetween = SixteenthInch(6);
          s.fHorizontalLineSpaceBefore = SixteenthInch(6);
          break;
        case StationeryStockType.Wide:
          s.fDisplayName = Strings.Load("WideRuledStationery");
          s.fHorizontalLineStyle = StationeryLineStyle.Solid;
          s.fHorizontalLineSpaceBetween = SixteenthInch(9);
          s.fHorizontalLineSpaceBefore = SixteenthInch(9);
          break;
        case StationeryStockType.SmallGrid:
          s.fDisplayName = Strings.Load("SmallGridStationery");
          s.fVerticalLineStyle = StationeryLineStyle.Solid;
          // Grid presets leave both SpaceBefore values at 0, so the first line in each direction
          // starts at the edge. The pitch is 476 for the small grid and 952 for the grid.
          s.fVerticalLineSpaceBetween = SixteenthInch(3);
          s.fHorizontalLineStyle = StationeryLineStyle.Solid;
          s.fHorizontalLineSpaceBetween = SixteenthInch(3);
          break;
        case StationeryStockType.Grid:
          s.fDisplayName = Strings.Load("GridStationery");
          s.fVerticalLineStyle = StationeryLineStyle.Solid;
          s.fVerticalLineSpaceBetween = SixteenthInch(6);
          s.fHorizontalLineStyle = StationeryLineStyle.Solid;
          s.fHorizontalLineSpaceBetween = SixteenthInch(6);
          break;
      }

      return s;
    }

    /// <summary>
    /// Adds a title box to a stock preset for a page of the given width. The box is inset 318 from
    /// the left, top and right, so its width is width - 636, and a width under 636 gives a negative
    /// box width. Its height is 2412, so its bottom is 318 + 2412 = 2730, which also becomes
    /// MinHeight.
    /// </summary>
    public static Stationery CreateStockStationeryWithTitle(StationeryStockType type, int width)
    {
      Stationery s = Stationery.CreateStockStationery(type);

      s.TitleRectangleStyle = StationeryRectangleStyle.SolidRoundRectangleDottedBaseline;
      s.TitleRectangle = new Rectangle(318, 318, width - 318 - 318, 2412);
      s.TitleBaselineSpaceAfter = 550;
      s.TitleText = String.Empty;
      s.TitleDateStyle = StationeryDateStyle.Short;
      s.MinWidth = width;
      s.MinHeight = s.TitleRectangle.Bottom;

      // The order matters here, because the line offset below reads TitleRectangle and
      // TitleBaselineSpaceAfter, so both must be set first.
      switch (type)
      {
        case StationeryStockType.Standard:
        case StationeryStockType.Narrow:
        case StationeryStockType.College:
        case StationeryStockType.Wide:
          // Places the first ruled line one pitch below the title baseline: bottom minus baseline
          // gap plus pitch. For Standard that is 2730 - 550 + 952 = 3132, and for Narrow it is
          // 2730 - 550 + 635 = 2815.
          s.HorizontalLineSpaceBefore = s.TitleRectangle.Bottom - s.TitleBaselineSpaceAfter + s.HorizontalLineSpaceBetween;
          s.LeftMarginLineStyle = StationeryLineStyle.Solid;
          // The left margin line is set at 1270, half an inch in these units.
          s.LeftMarginLineSpacing = 1270;
          break;
        // Grid and blank presets keep their original line offsets and get no margin line; only the
        // title box and minimum size are added.
        case StationeryStockType.Grid:
        case StationeryStockType.SmallGrid:
        case StationeryStockType.Blank:
          break;
      }

      return s;
    }

    #region PROPERTIES

    public string DisplayName
    {
      get
      {
        return fDisplayName;
      }
      set
      {
        fDisplayName = value;
      }
    }

    public Size MinSize
    {
      get
      {
        return fMinSize;
      }
      set
      {
        fMinSize = value;
      }
    }

    /// <summary>
    /// Assigns the Width of the field in place. This works because fMinSize is a field; a Size
    /// returned from a property is a copy, and the compiler would reject assigning its member.
    /// </summary>
    public int MinWidth
    {
      get
      {
        return fMinSize.Width;
      }
      set
      {
        fMinSize.Width = value;
      }
    }

    public int MinHeight
    {
      get
      {
        return fMinSize.Height;
      }
      set
      {
        fMinSize.Height = value;
      }
    }

    public bool AlignImageWithMinSize
    {
      get
      {
        return fBackgroundImageAlignWithMinSize;
      }
      set
      {
        fBackgroundImageAlignWithMinSize = value;
      }
    }

    public StationeryColorStyle BackgroundColorStyle
    {
      get
      {
        return fBackgroundColorStyle;
      }
      set
      {
        fBackgroundColorStyle = value;
      }
    }

    public Color BackgroundColor
    {
      get
      {
        return fBackgroundColor;
      }
      set
      {
        fBackgroundColor = value;
      }
    }

    public StationeryImageStyle BackgroundImageStyle
    {
      get
      {
        return fBackgroundImageStyle;
      }
      set
      {
        fBackgroundImageStyle = value;
      }
    }

    public float BackgroundImageTransparency
    {
      get
      {
        return fBackgroundImageTransparency;
      }
      set
      {
        fBackgroundImageTransparency = value;
      }
    }

    /// <summary>
    /// Returns the image as encoded bytes in a new stream positioned at the start, or null when
    /// there is no image. If only a decoded Image is held, it is first encoded as PNG and the bytes
    /// are cached, so later calls, Save and == reuse them without encoding again.
    /// </summary>
    public Stream BackgroundImageData
    {
      get
      {
        // The lock keeps the lazy encoding and the cache write together when several threads read
        // or set the image.
        lock (this)
        {
          if (fBackgroundImageData == null && fBackgroundImage != null)
          {
            Stream s = new MemoryStream();

            fBackgroundImage.Save(s, ImageFormat.Png);
            // Rewinds before copying the bytes out. Image.Save leaves the position at the end, so
            // without the Seek the Read would copy nothing.
            s.Seek(0, SeekOrigin.Begin);

            fBackgroundImageData = new byte[s.Length];
            s.Read(fBackgroundImageData, 0, fBackgroundImageData.Length);
          }

          if (fBackgroundImageData == null)
            return null;

          // Each call wraps the cached bytes in its own stream. A caller can therefore dispose the
          // stream, as == does, and the cache stays usable.
          return new MemoryStream(fBackgroundImageData);
        }
      }
      // Copies value.Length bytes from the stream's current position into a new array, so the
      // stream should be at its start, and a null value throws. Dropping the decoded Image makes
      // the next BackgroundImage read decode these bytes. fBackgroundImageSize is left unchanged.
      set
      {
        lock (this)
        {
          fBackgroundImageData = new byte[value.Length];
          value.Read(fBackgroundImageData, 0, fBackgroundImageData.Length);
          fBackgroundImage = null;
        }
      }
    }

    /// <summary>
    /// Decodes the cached bytes on the first read and keeps the result, so repeated reads return
    /// the same Image instance until either image property is set.
    /// </summary>
    public Image BackgroundImage
    {
      get
      {
        lock (this)
        {
          if (fBackgroundImageData != null && fBackgroundImage == null)
          {
            Stream s = new MemoryStream(fBackgroundImageData);

            fBackgroundImage = Image.FromStream(s);
          }

          return fBackgroundImage;
        }
      }
      // Clears the bytes so that the next BackgroundImageData read encodes this Image as PNG.
      // Assigning null clears both forms, leaving no image.
      set
      {
        lock (this)
        {
          fBackgroundImageData = null;
          fBackgroundImage = value;
        }
      }
    }

    /// <summary>
    /// Computed only while the cached size is Size.Empty and an image exists. The image's pixel
    /// width and height go through PixelMapX and PixelMapY, built on a screen Graphics with factor
    /// 1f, and the result is cached. A size loaded from XML or assigned through the setter is
    /// returned as it is.
    /// </summary>
    public Size BackgroundImageSize
    {
      get
      {
        // Reading BackgroundImage inside this lock works, because a thread can re-enter a lock it
        // already holds, and that getter takes the same lock.
        lock (this)
        {
          if (fBackgroundImageSize == Size.Empty && BackgroundImage != null)
          {
            // FromHwnd(IntPtr.Zero) gives a Graphics for the screen, and the using block disposes
            // it right after the conversion.
            using (Graphics g = System.Drawing.Graphics.FromHwnd(IntPtr.Zero))
            {
              fBackgroundImageSize = new Size(
                new PixelMapX(g, 1f).P2H(BackgroundImage.Width),
                new PixelMapY(g, 1f).P2H(BackgroundImage.Height));
            }
          }

          return fBackgroundImageSize;
        }
      }
      set
      {
        fBackgroundImageSize = value;
      }
    }

    public StationeryLineStyle HorizontalLineStyle
    {
      get
      {
        return fHorizontalLineStyle;
      }
      set
      {
        fHorizontalLineStyle = value;
      }
    }

    public Color HorizontalLineColor
    {
      get
      {
        return fHorizontalLineColor;
      }
      set
      {
        fHorizontalLineColor = value;
      }
    }

    public int HorizontalLineSpaceBefore
    {
      get
      {
        return fHorizontalLineSpaceBefore;
      }
      set
      {
        fHorizontalLineSpaceBefore = value;
      }
    }

    public int HorizontalLineSpaceBetween
    {
      get
      {
        return fHorizontalLineSpaceBetween;
      }
      set
      {
        fHorizontalLineSpaceBetween = value;
      }
    }

    public StationeryLineStyle VerticalLineStyle
    {
      get
      {
        return fVerticalLineStyle;
      }
      set
      {
        fVerticalLineStyle = value;
      }
    }

    public Color VerticalLineColor
    {
      get
      {
        return fVerticalLineColor;
      }
      set
      {
        fVerticalLineColor = value;
      }
    }

    public int VerticalLineSpaceBefore
    {
      get
      {
        return fVerticalLineSpaceBefore;
      }
      set
      {
        fVerticalLineSpaceBefore = value;
      }
    }

    public int VerticalLineSpaceBetween
    {
      get
      {
        return fVerticalLineSpaceBetween;
      }
      set
      {
        fVerticalLineSpaceBetween = value;
      }
    }

    public StationeryLineStyle LeftMarginLineStyle
    {
      get
      {
        return fLeftMarginLineStyle;
      }
      set
      {
        fLeftMarginLineStyle = value;
      }
    }

    public Color LeftMarginLineColor
    {
      get
      {
        return fLeftMarginLineColor;
      }
      set
      {
        fLeftMarginLineColor = value;
      }
    }

    public int LeftMarginLineSpacing
    {
      get
      {
        return fLeftMarginLineSpacing;
      }
      set
      {
        fLeftMarginLineSpacing = value;
      }
    }

    public StationeryLineStyle RightMarginLineStyle
    {
      get
      {
        return fRightMarginLineStyle;
      }
      set
      {
        fRightMarginLineStyle = value;
      }
    }

    public Color RightMarginLineColor
    {
      get
      {
        return fRightMarginLineColor;
      }
      set
      {
        fRightMarginLineColor = value;
      }
    }

    public int RightMarginLineSpacing
    {
      get
      {
        return fRightMarginLineSpacing;
      }
      set
      {
        fRightMarginLineSpacing = value;
      }
    }

    public StationeryRectangleStyle TitleRectangleStyle
    {
      get
      {
        return fTitleRectangleStyle;
      }
      set
      {
        fTitleRectangleStyle = value;
      }
    }

    public StationeryDateStyle TitleDateStyle
    {
      get
      {
        return fTitleDateStyle;
      }
      set
      {
        fTitleDateStyle = value;
      }
    }

    public Color TitleForegroundColor
    {
      get
      {
        return fTitleForegroundColor;
      }
      set
      {
        fTitleForegroundColor = value;
      }
    }

    public Color TitleBackgroundColor
    {
      get
      {
        return fTitleBackgroundColor;
      }
      set
      {
        fTitleBackgroundColor = value;
      }
    }

    public String TitleText
    {
      get
      {
        return fTitleText;
      }
      set
      {
        fTitleText = value;
      }
    }

    public Rectangle TitleRectangle
    {
      get
      {
        return fTitleRectangle;
      }
      set
      {
        fTitleRectangle = value;
      }
    }

    public int TitleBaselineSpaceAfter
    {
      get
      {
        return fTitleBaselineSpaceAfter;
      }
      set
      {
        fTitleBaselineSpaceAfter = value;
      }
    }

    /// <summary>
    /// True when every image, line, title-rectangle and date style is None and the title text is
    /// empty. The background color style and color, the display name and the minimum size are not
    /// checked, so a colored page still counts as blank.
    /// </summary>
    public bool IsBlank
    {
      get
      {
        if (fBackgroundImageStyle == StationeryImageStyle.None &&
            fHorizontalLineStyle == StationeryLineStyle.None &&
            fVerticalLineStyle == StationeryLineStyle.None &&
            fLeftMarginLineStyle == StationeryLineStyle.None &&
            fRightMarginLineStyle == StationeryLineStyle.None &&
            fTitleRectangleStyle == StationeryRectangleStyle.None &&
            fTitleDateStyle == StationeryDateStyle.None &&
            fTitleText.Length == 0)
        {
          return true;
        }

        return false;
      }
    }

    #endregion

    #region CLONING - GetHashCode, operator==, operator!=

    /// <summary>
    /// Forwards to ==, so the same field-by-field and image-byte comparison applies. An obj that is
    /// null or not a Stationery gives false.
    /// </summary>
    public override bool Equals(object obj)
    {
      return obj is Stationery && this == (Stationery) obj;
    }

    /// <summary>
    /// XORs the hashes of every field that == compares, except the image bytes and the decoded
    /// Image. Two instances that differ only in image content therefore collide, which is allowed.
    /// The hash changes with any setting, so an instance should not be changed while it is a key in
    /// a hash table, and fDisplayName must not be null here.
    /// </summary>
    public override int GetHashCode()
    {
      return
        fDisplayName.GetHashCode() ^
        fMinSize.GetHashCode() ^
        fBackgroundColorStyle.GetHashCode() ^
        fBackgroundColor.GetHashCode() ^
        fBackgroundImageStyle.GetHashCode() ^
        fBackgroundImageTransparency.GetHashCode() ^
        fBackgroundImageAlignWithMinSize.GetHashCode() ^
        fBackgroundImageSize.GetHashCode() ^
        fHorizontalLineStyle.GetHashCode() ^
        fHorizontalLineColor.GetHashCode() ^
        fHorizontalLineSpaceBefore.GetHashCode() ^
        fHorizontalLineSpaceBetween.GetHashCode() ^
        fVerticalLineStyle.GetHashCode() ^
        fVerticalLineColor.GetHashCode() ^
        fVerticalLineSpaceBefore.GetHashCode() ^
        fVerticalLineSpaceBetween.GetHashCode() ^
        fLeftMarginLineStyle.GetHashCode() ^
        fLeftMarginLineColor.GetHashCode() ^
        fLeftMarginLineSpacing.GetHashCode() ^
        fRightMarginLineStyle.GetHashCode() ^
        fRightMarginLineColor.GetHashCode() ^
        fRightMarginLineSpacing.GetHashCode() ^
        fTitleRectangleStyle.GetHashCode() ^
        fTitleDateStyle.GetHashCode() ^
        fTitleForegroundColor.GetHashCode() ^
        fTitleBackgroundColor.GetHashCode() ^
        fTitleText.GetHashCode() ^
        fTitleRectangle.GetHashCode() ^
        fTitleBaselineSpaceAfter.GetHashCode();
    }

    /// <summary>
    /// The first check casts one side to object, so it compares references instead of calling this
    /// operator again. That makes two nulls, or one instance compared with itself, equal. If
    /// exactly one side is null, control reaches the final false.
    /// </summary>
    public static bool operator ==(Stationery stationery1, Stationery stationery2)
    {
      if (stationery1 == (object) stationery2)
        return true;

      // From here on both operands are non-null, and the comparison returns false at the first
      // setting that differs.
      if ((object) stationery1 != null && (object) stationery2 != null)
      {
        if (stationery1.DisplayName != stationery2.DisplayName)
          return false;

        if (stationery1.fMinSize != stationery2.fMinSize)
          return false;

        if (stationery1.fBackgroundColorStyle != stationery2.fBackgroundColorStyle ||
          stationery1.fBackgroundColor != stationery2.fBackgroundColor)
          return false;

        // This compares the cached size field, not the computed BackgroundImageSize. An instance
        // whose size was computed differs from one whose size was never read.
        if (stationery1.fBackgroundImageStyle != stationery2.fBackgroundImageStyle ||
            stationery1.fBackgroundImageTransparency != stationery2.fBackgroundImageTransparency ||
            stationery1.fBackgroundImageAlignWithMinSize != stationery2.fBackgroundImageAlignWithMinSize ||
            stationery1.fBackgroundImageSize != stationery2.fBackgroundImageSize)
          return false;

        // Force each stationery's image to be serialized, thereby generating fBackgroundImageData
        if (stationery1.fBackgroundImageData == null && stationery1.BackgroundImage != null)
        {
          // The returned stream is disposed at once; the lasting effect is the cached PNG bytes. A
          // comparison can therefore change the state of both operands, each under its own lock.
          using (stationery1.BackgroundImageData) { }
        }
        if (stationery2.fBackgroundImageData == null && stationery2.BackgroundImage != null)
        {
          using (stationery2.BackgroundImageData) { }
        }
        // The same array reference, whether both null or shared through Clone, counts as equal
        // without a byte loop. Otherwise both arrays must exist, have the same length and hold
        // identical bytes. Encoded bytes are compared, not pixels, so one picture stored in two
        // different encodings compares unequal.
        if (stationery1.fBackgroundImageData != stationery2.fBackgroundImageData)
        {
          if (stationery1.fBackgroundImageData == null || stationery2.fBackgroundImageData == null)
            return false;

          if (stationery1.fBackgroundImageData.Length != stationery2.fBackgroundImageData.Length)
            return false;

          for (int i = 0, c = stationery1.fBackgroundImageData.Length; i < c; i++)
          {
            if (stationery1.fBackgroundImageData[i] != stationery2.fBackgroundImageData[i])
              return false;
          }
        }

        // Line settings are compared even when a style is None, although Save omits the color and
        // spacing of such a line.
        if (stationery1.fHorizontalLineStyle != stationery2.fHorizontalLineStyle ||
            stationery1.fHorizontalLineColor != stationery2.fHorizontalLineColor ||
            stationery1.fHorizontalLineSpaceBefore != stationery2.fHorizontalLineSpaceBefore ||
            stationery1.fHorizontalLineSpaceBetween != stationery2.fHorizontalLineSpaceBetween)
          return false;

        if (stationery1.fVerticalLineStyle != stationery2.fVerticalLineStyle ||
            stationery1.fVerticalLineColor != stationery2.fVerticalLineColor ||
            stationery1.fVerticalLineSpaceBefore != stationery2.fVerticalLineSpaceBefore ||
            stationery1.fVerticalLineSpaceBetween != stationery2.fVerticalLineSpaceBetween)
          return false;

        if (stationery1.fLeftMarginLineStyle != stationery2.fLeftMarginLineStyle ||
            stationery1.fLeftMarginLineColor != stationery2.fLeftMarginLineColor ||
            stationery1.fLeftMarginLineSpacing != stationery2.fLeftMarginLineSpacing)
          return false;

        if (stationery1.fRightMarginLineStyle != stationery2.fRightMarginLineStyle ||
            stationery1.fRightMarginLineColor != stationery2.fRightMarginLineColor ||
            stationery1.fRightMarginLineSpacing != stationery2.fRightMarginLineSpacing)
          return false;

        // fTitleText uses string equality, and the Rectangle comparison checks X, Y, Width and
        // Height together.
        if (stationery1.fTitleRectangleStyle != stationery2.fTitleRectangleStyle ||
            stationery1.fTitleDateStyle != stationery2.fTitleDateStyle ||
            stationery1.fTitleForegroundColor != stationery2.fTitleForegroundColor ||
            stationery1.fTitleBackgroundColor != stationery2.fTitleBackgroundColor ||
            stationery1.fTitleText != stationery2.fTitleText ||
            stationery1.fTitleRectangle != stationery2.fTitleRectangle ||
            stationery1.fTitleBaselineSpaceAfter != stationery2.fTitleBaselineSpaceAfter)
          return false;

        return true;
      }

      return false;
    }

    /// <summary>
    /// Defined through ==, so the two operators cannot disagree.
    /// </summary>
    public static bool operator !=(Stationery stationery1, Stationery stationery2)
    {
      return !(stationery1 == stationery2);
    }

    #endregion

    #region ICloneable Members

    /// <summary>
    /// Copies every field into a fresh instance while holding this instance's lock, so the image
    /// bytes and Image are read as a consistent pair. The copy is shallow: the byte array and the
    /// Image are shared references, so disposing the clone's image also affects the original, while
    /// value fields and strings are independent.
    /// </summary>
    public object Clone()
    {
      Stationery clone = new Stationery();

      lock (this)
      {
        clone.fDisplayName = this.fDisplayName;
        clone.fMinSize = this.fMinSize;

        clone.fBackgroundImageAlignWithMinSize = this.fBackgroundImageAlignWithMinSize;
        clone.fBackgroundColorStyle = this.fBackgroundColorStyle;
        clone.fBackgroundColor = this.fBackgroundColor;
        clone.fBackgroundImageStyle = this.fBackgroundImageStyle;
        clone.fBackgroundImageTransparency = this.fBackgroundImageTransparency;
        clone.fBackgroundImageData = this.fBackgroundImageData;
        clone.fBackgroundImage = this.fBackgroundImage;
        clone.fBackgroundImageSize = this.fBackgroundImageSize;

        clone.fHorizontalLineStyle = this.fHorizontalLineStyle;
        clone.fHorizontalLineColor = this.fHorizontalLineColor;
        clone.fHorizontalLineSpaceBefore = this.fHorizontalLineSpaceBefore;
        clone.fHorizontalLineSpaceBetween = this.fHorizontalLineSpaceBetween;

        clone.fVerticalLineStyle = this.fVerticalLineStyle;
        clone.fVerticalLineColor = this.fVerticalLineColor;
        clone.fVerticalLineSpaceBefore = this.fVerticalLineSpaceBefore;
        clone.fVerticalLineSpaceBetween = this.fVerticalLineSpaceBetween;

        clone.fLeftMarginLineStyle = this.fLeftMarginLineStyle;
        clone.fLeftMarginLineColor = this.fLeftMarginLineColor;
        clone.fLeftMarginLineSpacing = this.fLeftMarginLineSpacing;

        clone.fRightMarginLineStyle = this.fRightMarginLineStyle;
        clone.fRightMarginLineColor = this.fRightMarginLineColor;
        clone.fRightMarginLineSpacing = this.fRightMarginLineSpacing;

        clone.fTitleRectangleStyle = this.fTitleRectangleStyle;
        clone.fTitleDateStyle = this.fTitleDateStyle;
        clone.fTitleForegroundColor = this.fTitleForegroundColor;
        clone.fTitleBackgroundColor = this.fTitleBackgroundColor;
        clone.fTitleText = this.fTitleText;
        clone.fTitleRectangle = this.fTitleRectangle;
        clone.fTitleBaselineSpaceAfter = this.fTitleBaselineSpaceAfter;
      }

      return clone;
    }

    #endregion

    #region Serialization - Load, Save

    /// <summary>
    /// Parses a whole document. MoveToContent skips the declaration, comments and whitespace to
    /// reach the root element, whose name is not checked, and Load(XmlReader) then reads that
    /// element.
    /// </summary>
    public void Load(Stream stream)
    {
      XmlTextReader xml = new XmlTextReader(stream);
      // With no resolver, external DTDs and entities named in the document are not fetched.
      xml.XmlResolver = null;

      xml.MoveToContent();
      Load(xml);
      xml.Close();
    }

    /// <summary>
    /// Expects the reader on the stationery element. Only the attributes and child elements present
    /// are applied, and every other field keeps its current value, so loading into a new instance
    /// gives constructor defaults for anything missing. Unknown attributes are ignored and unknown
    /// elements skipped. A non-empty element leaves the reader just past its end tag, while an
    /// empty one leaves it on the element.
    /// </summary>
    public void Load(XmlReader xml)
    {
      // Read attributes

      while (xml.MoveToNextAttribute())
      {
        switch (xml.Name)
        {
          case "displayName":
            fDisplayName = xml.Value;
            break;
          case "minWidth":
            // Numbers are parsed with the invariant culture to match Save, and text that is not an
            // integer makes Convert throw a FormatException.
            fMinSize.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
            break;
          case "minHeight":
            fMinSize.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
            break;
        }
      }
      // Returns from the attribute list to the element itself, so that IsEmptyElement and Read act
      // on the element.
      xml.MoveToElement();

      // Read elements

      if (!xml.IsEmptyElement)
      {
        // Steps onto the first child node. Every branch of the loop below must leave the reader on
        // the next sibling or on the parent's end tag; otherwise the loop would end early or read
        // a node twice.
        xml.Read();

        while (xml.NodeType != XmlNodeType.EndElement)
        {
          switch (xml.NodeType)
          {
            case XmlNodeType.Element:
              {
                switch (xml.Name)
                {
                  #region background

                  case "background":
                    {
                      // Read attributes

                      while (xml.MoveToNextAttribute())
                      {
                        switch (xml.Name)
                        {
                          case "style":
                            // Enum names are matched ignoring case. An unknown name makes
                            // Enum.Parse throw, which ends the load with the fields read so far
                            // already changed.
                            fBackgroundColorStyle = (StationeryColorStyle) Enum.Parse(typeof(StationeryColorStyle), xml.Value, true);
                            break;
                          case "color":
                            // FromHtml accepts both the hex strings and the color names that
                            // ColorTranslator.ToHtml produces in Save.
                            fBackgroundColor = ColorTranslator.FromHtml(xml.Value);
                            break;
                        }
                      }
                      xml.MoveToElement();

                      // Read elements

                      if (!xml.IsEmptyElement)
                      {
                        xml.Read();

                        while (xml.NodeType != XmlNodeType.EndElement)
                        {
                          // Only an image child is read here, and any other node inside background
                          // is skipped.
                          if (xml.NodeType == XmlNodeType.Element && xml.Name == "image")
                          {
                            // Read attributes

                            while (xml.MoveToNextAttribute())
                            {
                              switch (xml.Name)
                              {
                                case "style":
                                  fBackgroundImageStyle = (StationeryImageStyle) Enum.Parse(typeof(StationeryImageStyle), xml.Value, true);
                                  break;
                                case "transparency":
                                  fBackgroundImageTransparency = Convert.ToSingle(xml.Value, CultureInfo.InvariantCulture);
                                  break;
                                case "alignWithMinSize":
                                  fBackgroundImageAlignWithMinSize = Convert.ToBoolean(xml.Value, CultureInfo.InvariantCulture);
                                  break;
                                case "width":
                                  fBackgroundImageSize.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                  break;
                                case "height":
                                  fBackgroundImageSize.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                  break;
                              }
                            }
                            xml.MoveToElement();

                            // Read elements

                            if (!xml.IsEmptyElement)
                            {
                              xml.Read();

                              while (xml.NodeType != XmlNodeType.EndElement)
                              {
                                if (xml.NodeType == XmlNodeType.Element && xml.Name == "data")
                                {
                                  // ReadElementString consumes the whole data element and leaves
                                  // the reader on the next node, so this branch needs no extra
                                  // Read.
                                  string backgroundImageData = xml.ReadElementString();

                                  // A leading "base64:" marks the older text form. Both forms hold
                                  // base64, and the older one has its seven-character prefix
                                  // removed before decoding. A value shorter than the prefix
                                  // compares unequal and is decoded as a whole.
                                  if (String.Compare(backgroundImageData, 0, "base64:", 0, 7) == 0)
                                  {
                                    // Read the legacy format
                                    fBackgroundImageData = System.Convert.FromBase64String(backgroundImageData.Substring(7));
                                  }
                                  else
                                  {
                                    // Read the latest XML-compatible format
                                    fBackgroundImageData = System.Convert.FromBase64String(backgroundImageData);
                                  }
                                }
                                else
                                  xml.Skip();
                              }
                            }
                            // Moves past the image end tag, or past the image element itself when
                            // it is empty.
                            xml.Read();
                          }
                          else
                            xml.Skip();
                        }
                      }
                      // Moves past the background end tag, or past an empty background element, so
                      // the outer loop sees the next sibling.
                      xml.Read();
                      break;
                    }

                  #endregion

                  #region lineLayout

                  // lineLayout has no attributes of its own, and only its four known children
                  // change fields.
                  case "lineLayout":
                    {
                      if (!xml.IsEmptyElement)
                      {
                        xml.Read();

                        while (xml.NodeType != XmlNodeType.EndElement)
                        {
                          switch (xml.NodeType)
                          {
                            case XmlNodeType.Element:
                              {
                                switch (xml.Name)
                                {
                                  case "horizontal":
                                    {
                                      // Read attributes

                                      while (xml.MoveToNextAttribute())
                                      {
                                        switch (xml.Name)
                                        {
                                          case "style":
                                            fHorizontalLineStyle = (StationeryLineStyle) Enum.Parse(typeof(StationeryLineStyle), xml.Value, true);
                                            break;
                                          case "color":
                                            fHorizontalLineColor = ColorTranslator.FromHtml(xml.Value);
                                            break;
                                          case "spaceBefore":
                                            fHorizontalLineSpaceBefore = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                            break;
                                          case "spaceBetween":
                                            fHorizontalLineSpaceBetween = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                            break;
                                        }
                                      }
                                      xml.MoveToElement();

                                      // Skip moves past this element and any content it has, so
                                      // nested nodes inside a line element are ignored.
                                      xml.Skip();
                                      break;
                                    }

                                  case "vertical":
                                    {
                                      // Read attributes

                                      while (xml.MoveToNextAttribute())
                                      {
                                        switch (xml.Name)
                                        {
                                          case "style":
                                            fVerticalLineStyle = (StationeryLineStyle) Enum.Parse(typeof(StationeryLineStyle), xml.Value, true);
                                            break;
                                          case "color":
                                            fVerticalLineColor = ColorTranslator.FromHtml(xml.Value);
                                            break;
                                          case "spaceBefore":
                                            fVerticalLineSpaceBefore = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                            break;
                                          case "spaceBetween":
                                            fVerticalLineSpaceBetween = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                            break;
                                        }
                                      }
                                      xml.MoveToElement();

                                      xml.Skip();
                                      break;
                                    }

                                  case "leftMargin":
                                    {
                                      // Read attributes

                                      while (xml.MoveToNextAttribute())
                                      {
                                        switch (xml.Name)
                                        {
                                          case "style":
                                            fLeftMarginLineStyle = (StationeryLineStyle) Enum.Parse(typeof(StationeryLineStyle), xml.Value, true);
                                            break;
                                          case "color":
                                            fLeftMarginLineColor = ColorTranslator.FromHtml(xml.Value);
                                            break;
                                          case "spacing":
                                            fLeftMarginLineSpacing = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                            break;
                                        }
                                      }
                                      xml.MoveToElement();

                                      xml.Skip();
                                      break;
                                    }

                                  case "rightMargin":
                                    {
                                      // Read attributes

                                      while (xml.MoveToNextAttribute())
                                      {
                                        switch (xml.Name)
                                        {
                                          case "style":
                                            fRightMarginLineStyle = (StationeryLineStyle) Enum.Parse(typeof(StationeryLineStyle), xml.Value, true);
                                            break;
                                          case "color":
                                            fRightMarginLineColor = ColorTranslator.FromHtml(xml.Value);
                                            break;
                                          case "spacing":
                                            fRightMarginLineSpacing = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                                            break;
                                        }
                                      }
                                      xml.MoveToElement();

                                      xml.Skip();
                                      break;
                                    }

                                  // Unknown child elements are skipped as whole subtrees, and
                                  // non-element nodes such as whitespace are stepped over.
                                  default:
                                    xml.Skip();
                                    break;
                                }
                                break;
                              }

                            default:
                              xml.Skip();
                              break;
                          }
                        }
                      }
                      // Moves past the lineLayout end tag, or past an empty lineLayout element.
                      xml.Read();
                      break;
                    }

                  #endregion

                  #region title

                  case "title":
                    {
                      // Read attributes

                      while (xml.MoveToNextAttribute())
                      {
                        switch (xml.Name)
                        {
                          case "style":
                            fTitleRectangleStyle = (StationeryRectangleStyle) Enum.Parse(typeof(StationeryRectangleStyle), xml.Value, true);
                            break;
                          case "dateStyle":
                            fTitleDateStyle = (StationeryDateStyle) Enum.Parse(typeof(StationeryDateStyle), xml.Value, true);
                            break;
                          case "foreColor":
                            fTitleForegroundColor = ColorTranslator.FromHtml(xml.Value);
                            break;
                          case "backColor":
                            fTitleBackgroundColor = ColorTranslator.FromHtml(xml.Value);
                            break;
                          // The rectangle's parts are set one at a time, so if x, y, width or
                          // height is left out, that part keeps its previous value.
                          case "x":
                            fTitleRectangle.X = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                            break;
                          case "y":
                            fTitleRectangle.Y = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                            break;
                          case "width":
                            fTitleRectangle.Width = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                            break;
                          case "height":
                            fTitleRectangle.Height = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                            break;
                          case "baselineSpaceAfter":
                            fTitleBaselineSpaceAfter = Convert.ToInt32(xml.Value, CultureInfo.InvariantCulture);
                            break;
                        }
                      }
                      xml.MoveToElement();

                      // Read elements

                      if (!xml.IsEmptyElement)
                      {
                        xml.Read();

                        while (xml.NodeType != XmlNodeType.EndElement)
                        {
                          // Only a text child is read. Without one, the title text keeps its
                          // previous value.
                          if (xml.NodeType == XmlNodeType.Element && xml.Name == "text")
                            fTitleText = xml.ReadElementString();
                          else
                            xml.Skip();
                        }
                      }
                      xml.Read();
                      break;
                    }

                  #endregion

                  default:
                    xml.Skip();
                    break;

                }
                break;
              }

            default:
              // Non-element nodes at this level, such as whitespace or comments, are stepped over
              // one at a time.
              xml.Read();
              break;
          }
        }
        // Moves past the stationery end tag, so the caller's reader lands on the node that
        // follows.
        xml.Read();
      }
    }

    /// <summary>
    /// Writes the settings as one indented UTF-8 stationery element. Close flushes the writer so
    /// that all output reaches the stream.
    /// </summary>
    public void Save(Stream stream)
    {
      XmlTextWriter xml = new XmlTextWriter(stream, System.Text.Encoding.UTF8);
      xml.Formatting = Formatting.Indented;
      Save(xml);
      xml.Close();
    }

    /// <summary>
    /// Writes the background, lineLayout and title children in that order, in the layout
    /// Load(XmlReader) reads. Load picks children by name, so it does not rely on this order.
    /// </summary>
    public void Save(XmlWriter xml)
    {
      xml.WriteStartElement("stationery");

      // The display name is omitted when it is null or empty, and loading the output then leaves
      // the field as it was.
      if (fDisplayName != null && fDisplayName.Length > 0)
      {
        xml.WriteAttributeString("displayName", fDisplayName);
      }
      xml.WriteAttributeString("minWidth", fMinSize.Width.ToString(CultureInfo.InvariantCulture));
      xml.WriteAttributeString("minHeight", fMinSize.Height.ToString(CultureInfo.InvariantCulture));

      // background

      xml.WriteStartElement("background");
      xml.WriteAttributeString("style", fBackgroundColorStyle.ToString(CultureInfo.InvariantCulture));
      xml.WriteAttributeString("color", ColorTranslator.ToHtml(fBackgroundColor));
      // Reading BackgroundImageData here encodes an Image held only in decoded form as PNG and
      // caches the bytes, which the base64 step below reads straight from the field. The image
      // element is written only when an image style is set and an image exists, so an image with
      // style None is not saved.
      if (fBackgroundImageStyle != StationeryImageStyle.None && BackgroundImageData != null)
      {
        xml.WriteStartElement("image");
        xml.WriteAttributeString("style", fBackgroundImageStyle.ToString(CultureInfo.InvariantCulture));
        // Writes the cached size field as it stands, without the screen-based computation that
        // BackgroundImageSize performs, so a size that was never computed or loaded is saved as 0.
        xml.WriteAttributeString("width", fBackgroundImageSize.Width.ToString(CultureInfo.InvariantCulture));
        xml.WriteAttributeString("height", fBackgroundImageSize.Height.ToString(CultureInfo.InvariantCulture));
        xml.WriteAttributeString("transparency", fBackgroundImageTransparency.ToString(CultureInfo.InvariantCulture));
        xml.WriteAttributeString("alignWithMinSize", fBackgroundImageAlignWithMinSize.ToString(CultureInfo.InvariantCulture));
        // The background image data is stored as base64
        string backgroundImageData = System.Convert.ToBase64String(fBackgroundImageData);
        // The text has no "base64:" prefix, so Load takes its newer branch when it reads the data
        // back.
        Element.WriteLongString(xml, "data", backgroundImageData);
        xml.WriteEndElement();
      }
      xml.WriteEndElement();

      // lineLayout

      xml.WriteStartElement("lineLayout");
      xml.WriteStartElement("horizontal");
      xml.WriteAttributeString("style", fHorizontalLineStyle.ToString());
      // Color and spacing are written only when the style is not None. Loading a None line
      // therefore leaves those fields at their defaults or prior values, and the same holds for
      // the other three line elements.
      if (fHorizontalLineStyle != StationeryLineStyle.None)
      {
        xml.WriteAttributeString("color", ColorTranslator.ToHtml(fHorizontalLineColor));
        xml.WriteAttributeString("spaceBefore", fHorizontalLineSpaceBefore.ToString(CultureInfo.InvariantCulture));
        xml.WriteAttributeString("spaceBetween", fHorizontalLineSpaceBetween.ToString(CultureInfo.InvariantCulture));
      }
      xml.WriteEndElement();

      xml.WriteStartElement("vertical");
      xml.WriteAttributeString("style", fVerticalLineStyle.ToString());
      if (fVerticalLineStyle != StationeryLineStyle.None)
      {
        xml.WriteAttributeString("color", ColorTranslator.ToHtml(fVerticalLineColor));
        xml.WriteAttributeString("spaceBefore", fVerticalLineSpaceBefore.ToString(CultureInfo.InvariantCulture));
        xml.WriteAttributeString("spaceBetween", fVerticalLineSpaceBetween.ToString(CultureInfo.InvariantCulture));
      }
      xml.WriteEndElement();

      xml.WriteStartElement("leftMargin");
      xml.WriteAttributeString("style", fLeftMarginLineStyle.ToString());
      if (fLeftMarginLineStyle != StationeryLineStyle.None)
      {
        xml.WriteAttributeString("color", ColorTranslator.ToHtml(fLeftMarginLineColor));
        xml.WriteAttributeString("spacing", fLeftMarginLineSpacing.ToString(CultureInfo.InvariantCulture));
      }
      xml.WriteEndElement();

      xml.WriteStartElement("rightMargin");
      xml.WriteAttributeString("style", fRightMarginLineStyle.ToString());
      if (fRightMarginLineStyle != StationeryLineStyle.None)
      {
        xml.WriteAttributeString("color", ColorTranslator.ToHtml(fRightMarginLineColor));
        xml.WriteAttributeString("spacing", fRightMarginLineSpacing.ToString(CultureInfo.InvariantCulture));
      }
      xml.WriteEndElement();

      xml.WriteEndElement();

      // title

      xml.WriteStartElement("title");
      // Every title attribute is written even when the title style is None, so the rectangle and
      // colors come back unchanged on load.
      xml.WriteAttributeString("style", fTitleRectangleStyle.ToString());
      xml.WriteAttributeString("dateStyle", fTitleDateStyle.ToString());
      xml.WriteAttributeString("foreColor", ColorTranslator.ToHtml(fTitleForegroundColor));
      xml.WriteAttributeString("backColor", ColorTranslator.ToHtml(fTitleBackgroundColor));
      xml.WriteAttributeString("x", fTitleRectangle.X.ToString(CultureInfo.InvariantCulture));
      xml.WriteAttributeString("y", fTitleRectangle.Y.ToString(CultureInfo.InvariantCulture));
      xml.WriteAttributeString("width", fTitleRectangle.Width.ToString(CultureInfo.InvariantCulture));
      xml.WriteAttributeString("height", fTitleRectangle.Height.ToString(CultureInfo.InvariantCulture));
      xml.WriteAttributeString("baselineSpaceAfter", fTitleBaselineSpaceAfter.ToString(CultureInfo.InvariantCulture));
      // Empty text writes no text element, and Load then keeps the field's current value, which is
      // empty on a fresh instance.
      if (fTitleText.Length > 0)
      {
        xml.WriteElementString("text", fTitleText);
      }
      xml.WriteEndElement();

      // single stationery
      xml.WriteEndElement();
    }

    #endregion
  }
}
