/*
 * Serves 32-pixel square tiles cut from one embedded Flags.png sheet. The static constructor loads
 * the sheet and sizes a cache with one slot per whole tile. GetImage fills each slot on first
 * request and returns the same Image afterwards.
 */
using System;
using System.Drawing;

namespace Garviria.Ink.Scribble
{
    public sealed class FlagImages
    {
        static private Image[] fImages;
        static private Bitmap fMainImage;
        static private int fImagesAcross;
        static private int fImagesDown;

        private FlagImages() { }

        // Static Ctor
        static FlagImages()
        {
            fMainImage = new Bitmap(typeof(FlagImages), "Flags.png");
            int size = 32;
            // Integer division drops any partial tile at the right or bottom edge.
            fImagesAcross = fMainImage.Width / size;
            fImagesDown = fMainImage.Height / size;
            int imagesCount = fImagesAcross * fImagesDown;
            fImages = new Image[imagesCount];
        }

        // Create Image of the selected particular index
        static private Image CreateImage(int index)
        {
            int imageSize = 32;
            // Tiles are numbered down each column first: with 2 tiles down, index 5 gives rowIndex
            // 2 and columnIndex 1, so the tile is cut at x 64, y 32.
            int columnIndex = index % fImagesDown;
            int rowIndex = index / fImagesDown;
            Rectangle rect = new Rectangle(imageSize * rowIndex, imageSize * columnIndex, imageSize, imageSize);
            return fMainImage.Clone(rect, fMainImage.PixelFormat);
        }

        // Get Image with the selected index
        public static Image GetImage(int index)
        {
            // An index below zero or not less than the tile count throws IndexOutOfRangeException.
            // Callers all share the cached Image instance.
            if (fImages[index] == null)
            {
                fImages[index] = CreateImage(index);
            }
            return fImages[index];
        }
    }
}
