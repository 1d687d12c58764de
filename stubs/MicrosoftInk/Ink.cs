// Stand-in for Microsoft.Ink (Tablet PC SDK): ink data, strokes, rendering, recognition.
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Microsoft.Ink
{
    public enum PenTip { Ball = 0, Rectangle = 1 }
    public enum RasterOperation { Black = 1, NotMergePen, MaskNotPen, NotCopyPen, MaskPenNot, Not, XOrPen, NotMaskPen, MaskPen, NotXOrPen, NoOperation, MergeNotPen, CopyPen, MergePenNot, MergePen, White }
    [Flags] public enum InkClipboardFormats { None = 0, InkSerializedFormat = 1, SketchInk = 2, TextInk = 6, EnhancedMetafile = 8, Metafile = 32, Bitmap = 64, PasteMask = 7, CopyMask = 127, Default = 127 }
    [Flags] public enum InkClipboardModes { Copy = 0, Cut = 1, ExtractOnly = 48, DelayedCopy = 32, Default = 0 }
    public enum PersistenceFormat { InkSerializedFormat = 0, Base64InkSerializedFormat = 1, Gif = 2, Base64Gif = 3 }
    public enum CompressionMode { Default = 0, Maximum = 1, NoCompression = 2 }
    public enum InkOverlayEraserMode { StrokeErase = 0, PointErase = 1 }
    public enum SelectionHitResult { None = 0, NW = 1, SE = 2, NE = 3, SW = 4, East = 5, West = 6, North = 7, South = 8, Selection = 9 }
    public enum CollectionMode { InkOnly = 0, GestureOnly = 1, InkAndGesture = 2 }
    public enum RecognitionConfidence { Strong = 0, Intermediate = 1, Poor = 2 }
    public enum InkDivisionType { Segment = 0, Line = 1, Paragraph = 2, Drawing = 3 }
    [Flags] public enum RecognitionModes { None = 0, WordMode = 1, Coerce = 2, TopInkBreaksOnly = 4, LineMode = 8, DisablePersonalization = 16, AutoSpace = 32 }
    public enum RecognitionStatus { NoError = 0, Interrupted = 1, ProcessFailed = 2, InkAddedFailed = 4, SetAutoCompletionModeFailed = 8, SetStrokesFailed = 16, SetGuideFailed = 32, SetFlagsFailed = 64, SetFactoidFailed = 128, SetPrefixSuffixFailed = 256, SetWordListFailed = 512 }
    public enum ApplicationGesture
    {
        AllGestures = 0, NoGesture = 61440, Scratchout = 61441, Triangle = 61442, Square = 61443, Star = 61444,
        Check = 61445, Curlicue = 61456, DoubleCurlicue = 61457, Circle = 61472, DoubleCircle = 61473,
        SemiCircleLeft = 61480, SemiCircleRight = 61481, ChevronUp = 61488, ChevronDown = 61489, ChevronLeft = 61490,
        ChevronRight = 61491, ArrowUp = 61496, ArrowDown = 61497, ArrowLeft = 61498, ArrowRight = 61499,
        Up = 61528, Down = 61529, Left = 61530, Right = 61531, UpDown = 61536, DownUp = 61537, LeftRight = 61538,
        RightLeft = 61539, UpLeftLong = 61540, UpRightLong = 61541, DownLeftLong = 61542, DownRightLong = 61543,
        UpLeft = 61544, UpRight = 61545, DownLeft = 61546, DownRight = 61547, LeftUp = 61548, LeftDown = 61549,
        RightUp = 61550, RightDown = 61551, Exclamation = 61604, Tap = 61680, DoubleTap = 61681
    }

    public static class PacketProperty
    {
        public static readonly Guid X = new Guid("598a6a8f-52c0-4ba0-93af-af357411a561");
        public static readonly Guid Y = new Guid("b53f9f75-04e0-4498-a7ee-c30dbb5a9011");
        public static readonly Guid NormalPressure = new Guid("7307502d-f9f4-4e18-b3f2-2ce1b1a3610c");
        public static readonly Guid PacketStatus = new Guid("6e0e07bf-afe7-4cf7-87d1-af6446208418");
    }

}

namespace Microsoft.Ink
{
    public class StylusButtons
    {
        private static readonly string[] Names = { "Tip Switch", "Barrel Switch" };

        public int Count { get { return Names.Length; } }

        public string GetName(int index)
        {
            return index >= 0 && index < Names.Length ? Names[index] : "";
        }
    }

    /// <summary>
    /// The stylus of the stand-in's only tablet: the mouse.
    /// </summary>
    public class Stylus
    {
        private int id;
        private string name;
        private int tabletContextId;
        private StylusButtons buttons = new StylusButtons();

        public Stylus(int id, string name, int tabletContextId)
        {
            this.id = id;
            this.name = name;
            this.tabletContextId = tabletContextId;
        }

        public int Id { get { return id; } }
        public string Name { get { return name; } }
        public int TabletContextId { get { return tabletContextId; } }
        public bool Inverted { get { return false; } }
        public StylusButtons Buttons { get { return buttons; } }
    }

    public class Tablet
    {
        public string Name { get { return "Mouse"; } }
    }
}
