using System;
using System.Collections;

namespace Garviria.Ink
{
    /// <summary>
    /// Holds information about a particular pen size.
    /// </summary>
    /// <remarks>
    /// This object primary stores the height and human readable
    /// name of the pen size.  It also holds a value, MenuSize,
    /// which stores the suggested offset into the pen width menus.
    /// </remarks>
    public class PenSizeInformation
    {
        /// <summary>
        /// Localised display name, loaded when the owning size table is built.
        /// </summary>
        private string fName;
        private int fIndex;
        private int fHeight;
        private int fMenuSize;

        /// <summary>
        /// Only the width tables in this assembly create instances.
        /// </summary>
        internal PenSizeInformation(int height, string name, int index, int menusize)
        {
            fHeight = height;
            fName = name;
            fIndex = index;
            fMenuSize = menusize;
        }

        /// <summary>
        /// The height (thinness) of the pen.
        /// </summary>
        public int Height
        {
            get
            {
                return fHeight;
            }
        }

        /// <summary>
        /// The human readable name of the pen size, i.e. (Medium)
        /// </summary>
        public string Name
        {
            get
            {
                return fName;
            }
        }

        /// <summary>
        /// 0 based index of the pen sizes.  0 is the thinnest, while increasing
        /// values are increasing thickness.
        /// </summary>
        public int Index
        {
            get
            {
                return fIndex;
            }
        }

        /// <summary>
        /// A suggested position in the size menus that corresponds with this entry.
        /// </summary>
        public int MenuSize
        {
            get
            {
                return fMenuSize;
            }
        }
    }

    /// <summary>
    /// Enumerates pen sizes allowed by Scribble
    /// </summary>
    public sealed class PenWidth
    {
        /// <summary>Extra fine</summary>
        public const int ExtraFine = 10;
        /// <summary>Very fine</summary>
        public const int VeryFine = 20;
        /// <summary>Fine</summary>
        public const int Fine = 30;
        /// <summary>Medium</summary>
        public const int Medium = 50;
        /// <summary>Marker 1</summary>
        public const int Marker1 = 100;
        /// <summary>Marker 2</summary>
        public const int Marker2 = 200;
        /// <summary>Marker 3</summary>
        public const int Marker3 = 350;
        /// <summary>Marker 8</summary>
        public const int Marker8 = 800;
        /// <summary>Marker 10</summary>
        public const int Marker10 = 1050;

        /// <summary>
        /// Keyed by height for GetInfoByHeight.
        /// </summary>
        private static Hashtable fLookup;
        /// <summary>
        /// Ordered so that each entry's Index equals its array position. GetInfoByIndex relies on
        /// this.
        /// </summary>
        private static PenSizeInformation[] fInfos;
        private static PenSizeInformation fUnknown;

        private PenWidth()
        {
        }

        static PenWidth()
        {
            fLookup = new Hashtable();
            // The last argument is the suggested menu slot. ExtraFine and VeryFine share slot 1.
            fInfos = new PenSizeInformation[] {
                                new PenSizeInformation(ExtraFine, Strings.Load("ExtraFine"), 0, 1),
                                new PenSizeInformation(VeryFine, Strings.Load("VeryFine"), 1, 1),
                                new PenSizeInformation(Fine, Strings.Load("Fine"), 2, 2),
                                new PenSizeInformation(Medium, Strings.Load("Medium"), 3, 3),
                                new PenSizeInformation(Marker1, Strings.Load("Marker1"), 4, 4),
                                new PenSizeInformation(Marker2, Strings.Load("Marker2"), 5, 6),
                                new PenSizeInformation(Marker3, Strings.Load("Marker3"), 6, 8),
                                new PenSizeInformation(Marker8, Strings.Load("Marker8"), 7, 11),
                                new PenSizeInformation(Marker10, Strings.Load("Marker10"), 8, 14),
            };

            // Fallback for unmatched heights and indices. It reports height 0 but Medium's index
            // and menu slot (3, 3).
            fUnknown = new PenSizeInformation(0, Strings.Load("Unknown"), 3, 3);

            foreach (PenSizeInformation info in fInfos)
            {
                // Hashtable.Add throws on a duplicate key, so each height constant must be unique.
                fLookup.Add(info.Height, info);
            }
        }

        /// <summary>
        /// Look up sizing information by pen height.  The height is the
        /// pen's thinness.
        /// </summary>
        /// <param name="height">Pen height</param>
        public static PenSizeInformation GetInfoByHeight(int height)
        {
            // The int key is boxed; a height with no entry yields null and falls through to the
            // fallback.
            PenSizeInformation info = fLookup[height] as PenSizeInformation;
            if (info != null)
            {
                return info;
            }
            return fUnknown;
        }

        /// <summary>
        /// Look up sizing information by pen index.  The index is the pen's
        /// type, starting at thinnest (0, extra-fine) and increasing thickness.
        /// </summary>
        /// <param name="index">Pen index (0..8)</param>
        public static PenSizeInformation GetInfoByIndex(int index)
        {
            // Indices outside 0..8 get the fallback instead of an exception.
            if (index >= 0 && index < fInfos.Length)
            {
                return fInfos[index];
            }

            return fUnknown;
        }
    }

    /// <summary>
    /// Enumerates highlighter sizes allowed by Scribble
    /// </summary>
    public sealed class HighlighterWidth
    {
        /// <summary>Extra Thin</summary>
        public const int ExtraThin = 200;
        /// <summary>Thin</summary>
        public const int Thin = 350;
        /// <summary>Medium</summary>
        public const int Medium = 500;
        /// <summary>Thick</summary>
        public const int Thick = 800;
        /// <summary>Extra Thick</summary>
        public const int ExtraThick = 1050;

        private static Hashtable fLookup;
        private static PenSizeInformation[] fInfos;
        private static PenSizeInformation fUnknown;

        private HighlighterWidth()
        {
        }

        static HighlighterWidth()
        {
            fLookup = new Hashtable();
            fInfos = new PenSizeInformation[] {
                                new PenSizeInformation(ExtraThin, Strings.Load("ExtraThin"), 0, 4),
                                new PenSizeInformation(Thin, Strings.Load("Thin"), 1, 6),
                                new PenSizeInformation(Medium, Strings.Load("Medium"), 2, 8),
                                new PenSizeInformation(Thick, Strings.Load("Thick"), 3, 11),
                                new PenSizeInformation(ExtraThick, Strings.Load("ExtraThick"), 4, 14),
            };
            // Fallback for unmatched values: height 0 with Medium's index and menu slot (2, 8).
            fUnknown = new PenSizeInformation(0, Strings.Load("Unknown"), 2, 8);

            foreach (PenSizeInformation info in fInfos)
            {
                // Hashtable.Add throws on a duplicate key, so each highlighter height must be
                // unique.
                fLookup.Add(info.Height, info);
            }
        }

        /// <summary>
        /// Look up sizing information by pen height.  The height is the pen's
        /// thinness.  
        /// </summary>
        /// <param name="height">Pen height</param>
        public static PenSizeInformation GetInfoByHeight(int height)
        {
            PenSizeInformation info = fLookup[height] as PenSizeInformation;
            if (info != null)
            {
                return info;
            }
            return fUnknown;
        }

        /// <summary>
        /// Look up sizing information by pen index.  The index is the pen's type,
        /// starting at thinnest (0, extra-thin) and increasing thickness.
        /// </summary>
        /// <param name="index">Pen index (0..4)</param>
        public static PenSizeInformation GetInfoByIndex(int index)
        {
            // Indices outside 0..4 get the fallback.
            if (index >= 0 && index < fInfos.Length)
            {
                return fInfos[index];
            }

            return fUnknown;
        }
    }

    /// <summary>
    /// Enumerates eraser sized allowed by Scribble
    /// </summary>
    public sealed class EraserWidth
    {
        /// <summary>Small</summary>
        public const int Small = 212;
        /// <summary>Medium</summary>
        public const int Medium = 400;
        /// <summary>Large</summary>
        public const int Large = 800;

        private EraserWidth()
        {
        }
    }
}
