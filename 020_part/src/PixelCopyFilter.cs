/*
 * Runs a filter that needs a template bitmap of the same pixel format, either into a new copy or
 * in place. An Apply overload that takes locked bits and their format does the filtering. The
 * copying path first memcpy's the source rows into a fresh bitmap of the same size.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using AForge.Imaging;
using AForge.Imaging.Filters;

public sealed partial class PixelCopyFilter : IFilter, IInPlaceFilter
{
    #region // variables

    // Template image
    private Bitmap template;
    // Processing Regions
    private Point region = new Point(0, 0);

    #endregion

    #region // subroutines

    // Initialize filter with pattern
    public PixelCopyFilter() { }
    public PixelCopyFilter(Bitmap pattern)
    {
        template = pattern;
    }
    public PixelCopyFilter(Bitmap pattern, Point roi)
    {
        template = pattern;
        region = roi;
    }

    // Process image and make a copy of it
    public Bitmap Apply(Bitmap image)
    {
        if (image.PixelFormat != template.PixelFormat)
        {
            throw new ArgumentException();
        }

        int width = image.Width;
        int height = image.Height;

        // Any format but 8bpp indexed is locked as 24bpp RGB, so LockBits converts it and the copy
        // is grey or 24bpp.
        PixelFormat pixelFormat = (image.PixelFormat == PixelFormat.Format8bppIndexed) ? PixelFormat.Format8bppIndexed : PixelFormat.Format24bppRgb;

        BitmapData srcData = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, pixelFormat);
        // The grey image gives 8bpp output a grey palette.
        Bitmap dstImage = (pixelFormat == PixelFormat.Format8bppIndexed) ? AForge.Imaging.Image.CreateGrayscaleImage(width, height) : new Bitmap(width, height, pixelFormat);
        BitmapData dstData = dstImage.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, pixelFormat);

        // The same width and format give both bitmaps the same stride, so one copy moves every row
        // with its padding. For example, width 10 at 24bpp pads 30 bytes to a 32-byte stride, so 5
        // rows copy 160 bytes.
        NativeMemory.Memcpy(dstData.Scan0, srcData.Scan0, srcData.Stride * height);

        // process the filter
        Apply(dstData, pixelFormat);

        dstImage.UnlockBits(dstData);
        image.UnlockBits(srcData);

        return dstImage;
    }

    // Process image
    public void ApplyInPlace(Bitmap image)
    {
        if (image.PixelFormat != template.PixelFormat)
        {
            throw new ArgumentException();
        }

        // Locking here keeps the image's own format with no conversion, so only these two formats
        // pass.
        if ((image.PixelFormat != PixelFormat.Format8bppIndexed) && (image.PixelFormat != PixelFormat.Format24bppRgb))
        {
            throw new ArgumentException();
        }

        int width = image.Width;
        int height = image.Height;

        // process the filter
        BitmapData srcData = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, image.PixelFormat);
        // The bits are locked in the bitmap's own format, which Apply receives.
        Apply(srcData, image.PixelFormat);
        image.UnlockBits(srcData);
    }
    #endregion
}
