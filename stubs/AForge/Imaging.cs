// Stand-in for AForge.Imaging: the filter interfaces and the image helpers that 020_part calls.
using System.Drawing;
using System.Drawing.Imaging;

namespace AForge.Imaging
{
    /// <summary>A filter that gives a new image and leaves its source as it was.</summary>
    public interface IFilter
    {
        Bitmap Apply(Bitmap image);
    }

    /// <summary>A filter that changes the image itself.</summary>
    public interface IInPlaceFilter
    {
        void ApplyInPlace(Bitmap image);
    }

    public static class Image
    {
        /// <summary>Leaves a 24bpp RGB or 8bpp grey image as it is; any other becomes a 24bpp RGB copy.</summary>
        public static void FormatImage(ref Bitmap image)
        {
            if (image.PixelFormat == PixelFormat.Format24bppRgb || IsGrayscale(image))
                return;
            Bitmap copy = new Bitmap(image.Width, image.Height, PixelFormat.Format24bppRgb);
            using (Graphics g = Graphics.FromImage(copy))
                g.DrawImage(image, 0, 0, image.Width, image.Height);
            image = copy;
        }

        /// <summary>An 8bpp indexed image whose palette runs from black to white.</summary>
        public static Bitmap CreateGrayscaleImage(int width, int height)
        {
            Bitmap image = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
            ColorPalette palette = image.Palette;
            for (int i = 0; i < 256; i++)
                palette.Entries[i] = Color.FromArgb(i, i, i);
            image.Palette = palette;
            return image;
        }

        private static bool IsGrayscale(Bitmap image)
        {
            if (image.PixelFormat != PixelFormat.Format8bppIndexed)
                return false;
            Color[] entries = image.Palette.Entries;
            for (int i = 0; i < entries.Length; i++)
                if (entries[i].R != i || entries[i].G != i || entries[i].B != i)
                    return false;
            return true;
        }
    }
}
