/*
 * Declares the shared vocabulary of the ink library: enums for formatting, alignment, find,
 * scrolling, stationery and input scope, the ICommandTarget contract, and delegates for stylus,
 * tablet, gesture, selection and stroke events. Nothing here holds state. These types only fix the
 * shapes that controls and handlers agree on. Several enums are [Flags] sets combined bitwise, so
 * their members must stay distinct bits except for the named unions. ProgressCallback's bool
 * return is read by the ISF converters as a cancel request.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.StylusInput.PluginData;

namespace Garviria.Ink {
  public enum Alignment {
    Left   = 0,
    Center = 1,
    Right  = 2
  }
  public delegate void ApplicationGestureEventHandler(object sender, ApplicationGestureEventArgs e);
  public enum Baseline {
    Normal      = 0,
    Superscript = 1,
    Subscript   = 2
  }
  public delegate void ColorChangedEventHandler(object sender, ColorChangedEventArgs e);
  public delegate void CustomStylusDataAddedEventHandler(object sender, CustomStylusData e);
  public delegate void EraserEventHandler(object sender, EraserEventArgs e);
  public delegate void ErrorEventHandler(object sender, ErrorData e);
  public enum ExtendPageDirection {
    Down  = 0,
    Right = 1
  }
  /// <summary>
  /// Each option is its own bit, so MatchCase|Reverse is 5 and None is the empty set.
  /// </summary>
  [Flags]
  public enum FindFlags {
    None         = 0,
    MatchCase    = 1,
    NoHighlight  = 2,
    Reverse      = 4,
    NoPrompt     = 8
  }
  /// <summary>
  /// Style bits sit at 0 to 3 and property bits at 8 to 17, with bits 4 to 7 unused. AllStyles is
  /// 0xF, AllProperties covers all ten property bits (0x3FF00), and All is their union (0x3FF0F). A
  /// new property flag must also be added to AllProperties or All will not include it.
  /// </summary>
  [Flags]
	public enum FormatFlags
	{
    None            = 0,
    Bold            = 1 << 0,
    Italic          = 1 << 1,
    Underline       = 1 << 2,
    Strikeout       = 1 << 3,
    AllStyles       = Bold|Italic|Underline|Strikeout,
    Size            = 1 << 8,
    Color           = 1 << 9,
    FontName        = 1 << 10,
    FontSize        = 1 << 11,
    Link            = 1 << 12,
    Baseline        = 1 << 13,
    Alignment       = 1 << 14,
    ListFormat      = 1 << 15,
    FillColor       = 1 << 16,
    PenTip          = 1 << 17,
    AllProperties   = FontName|FontSize|Color|Size|Link|Baseline|Alignment|ListFormat|FillColor|PenTip,
    All             = AllStyles|AllProperties
	}
  /// <summary>
  /// Implemented by whatever can act on the Command objects declared with the edit and view
  /// commands. GetCommandStatus returns a bool for a given command, and ExecuteCommand carries it
  /// out.
  /// </summary>
  public interface ICommandTarget {
    bool GetCommandStatus(Command command);
    void ExecuteCommand(Command command);
  }
  public delegate void InAirPacketsEventHandler(object sender, InAirPacketsData e);
  public enum InputScope {
    Default              = 0,
    Url                  = 1,
    FileFullFilePath     = 2,
    FileFilename         = 3,
    EmailUsername        = 4,
    EmailSmtpEmailAddress= 5,
    LoginName            = 6,
    PersonalNameFullName = 7,
    PersonalNamePrefix   = 8,
    PersonalNameGivenName = 9,
    PersonalNameMiddleName = 10,
    PersonalNameSurname  = 11,
    PersonalNameSuffix   = 12,
    AddressFullPostalAddress = 13,
    AddressPostalCode     = 14,
    AddressStreet         = 15,
    AddressStateOrProvince= 16,
    AddressCity           = 17,
    AddressCountryName    = 18,
    AddressCountryShortName= 19,
    CurrencyAmountAndSymbol= 20,
    CurrencyAmount         = 21,
    DateFullDate           = 22,
    DateMonth              = 23,
    DateDay                = 24,
    DateYear               = 25,
    DateMonthName          = 26,
    DateDayName            = 27,
    Digits                 = 28,
    Number                 = 29,
    OneChar                = 30,
    Password               = 31,
    TelephoneFullTelephoneNumber= 32,
    TelephoneCountryCode   = 33,
    TelephoneAreaCode      = 34,
    TelephoneLocalNumber   = 35,
    TimeFullTime           = 36,
    TimeHour               = 37,
    TimeMinOrSec           = 38,
    NumberFullWidth        = 39,
    AlphanumericHalfWidth  = 40,
    AlphanumericFullWidth  = 41
  }
  public delegate void LassoEventHandler(object sender, LassoEventArgs e);
  public enum ListFormat {
    None     = 0,
    Bullet   = 1,
    Numbered = 2
  }
  public delegate void PacketsEventHandler(object sender, PacketsData e);
  /// <summary>
  /// The ISF importers call this at fixed points, such as 25, 50, 90 and 100 in ImportNote. A true
  /// return stops the import at that point: ImportNote then returns null and ImportPage returns
  /// without touching the page. The 100% report in ImportPage is not checked.
  /// </summary>
  public delegate bool ProgressCallback(int percent);
  public delegate void RealTimeStylusDisabledEventHandler(object sender, RealTimeStylusDisabledData e);
  public delegate void RealTimeStylusEnabledEventHandler(object sender, RealTimeStylusEnabledData e);
  internal delegate void ReconstituteHandler();
  public delegate void RectangleEventHandler(object sender, RectangleEventArgs e);
  /// <summary>
  /// Both is the union Vertical|Horizontal (1|2 = 3), so a test such as (value &amp; Vertical) != 0
  /// is also true for Both.
  /// </summary>
  [Flags]
  public enum ScrollingDirections {
    None = 0,
    Vertical = 1,
    Horizontal = 2,
    Both = 3,
  }
  public delegate void SelectionEventHandler(object sender, SelectionEventArgs e);
  public enum StationeryColorStyle {
    None  = 0,
    Solid = 1
  }
  public enum StationeryDateStyle {
    None  = 0,
    Short = 1
  }
  public enum StationeryImageStyle {
    None        = 0, 
    Tile        = 1, 
    Center      = 2, 
    Stretch     = 3,
    TopLeft     = 4,
    TopRight    = 5,
    BottomLeft  = 6,
    BottomRight = 7,
    Top         = 8,
    Bottom      = 9,
    Left        = 10,
    Right       = 11
  }
  public enum StationeryLineStyle {
    None        = 0,
    Solid       = 1,
    Dash        = 2,
    Dot         = 3,
    DashDot     = 4,
    DashDotDot  = 5,
    Double      = 6
  }
  public enum StationeryRectangleStyle {
    None                         = 0,
    SolidSquare                  = 1,
    OutlineSquare                = 2,
    SolidRoundRectangle          = 3,
    OutlineRoundRectangle        = 4,
    SolidRoundRectangleDottedBaseline = 5
  }
  public enum StationeryStockType {
    Blank     = 0,
    Standard  = 1,
    Narrow    = 2,
    College   = 3,
    Wide      = 4,
    Grid      = 5,
    SmallGrid = 6
  }
  public delegate void StrokeEventHandler(object sender, StrokeEventArgs e);
  public delegate void StrokeSelectionEventHandler(object sender, StrokeSelectionEventArgs e);
  public delegate void StrokesEventHandler(object sender, StrokesEventArgs e);
  public delegate void StylusButtonDownEventHandler(object sender, StylusButtonDownData e);
  public delegate void StylusButtonUpEventHandler(object sender, StylusButtonUpData e);
  public delegate void StylusDownEventHandler(object sender, StylusDownData e);
  public delegate void StylusInRangeEventHandler(object sender, StylusInRangeData e);
  public delegate void StylusOutOfRangeEventHandler(object sender, StylusOutOfRangeData e);
  public delegate void StylusUpEventHandler(object sender, StylusUpData e);
  public delegate void SystemGestureEventHandler(object sender, SystemGestureData e);
  public delegate void TabletAddedEventHandler(object sender, TabletAddedData e);
  public delegate void TabletRemovedEventHandler(object sender, TabletRemovedData e);
  public enum TriangleType {
    IsoscelesUp   = 0,
    IsoscelesDown = 1
  }
  public delegate void UpdateEditPages(bool toRemoveAll);
}
