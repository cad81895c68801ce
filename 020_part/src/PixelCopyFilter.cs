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
    public Bitmap Apply(Bitmap data)
    {
        // The source and the template must share a pixel format. A mismatch throws before any bits
        // are locked.
        if (data.PixelFormat != template.PixelFormat)
        {
            throw new ArgumentException();
        }

        int width = data.Width;
        int height = data.Height;

        // Any format other than 8bpp indexed is read as 24bpp RGB, so the copy always has one of
        // these two layouts.
        PixelFormat greyscale = (data.PixelFormat == PixelFormat.Format8bppIndexed) ? PixelFormat.Format8bppIndexed : PixelFormat.Format24bppRgb;

        BitmapData srcData = data.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, greyscale);
        // An 8bpp copy is built with AForge's grayscale helper so that it carries a grey palette.
        Bitmap dstImage = (greyscale == PixelFormat.Format8bppIndexed) ? AForge.Imaging.Image.CreateGrayscaleImage(width, height) : new Bitmap(width, height, greyscale);
        BitmapData dstData = dstImage.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, greyscale);

        // Copies whole rows including padding, stride times height bytes. For example, a stride of
        // 300 and a height of 100 gives 30000 bytes.
        NativeMemory.Memcpy(dstData.Scan0, srcData.Scan0, srcData.Stride * height);

        // process the filter
        Apply(dstData, greyscale);

        // Both bitmaps stay locked until the filter has run on the copy.
        dstImage.UnlockBits(dstData);
        data.UnlockBits(srcData);

        return dstImage;
    }

    // Process image
    public void ApplyInPlace(Bitmap data)
    {
        if (data.PixelFormat != template.PixelFormat)
        {
            throw new ArgumentException();
        }

        // Only 8bpp indexed and 24bpp RGB input gets past this point.
        if ((data.PixelFormat != PixelFormat.Format8bppIndexed) && (data.PixelFormat != PixelFormat.Format24bppRgb))
        {
            throw new ArgumentException();
        }

        int width = data.Width;
        int height = data.Height;

        // process the filter
        BitmapData srcData = data.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, data.PixelFormat);
        // The bits are locked in the bitmap's own format, which Apply receives.
        Apply(srcData, data.PixelFormat);
        data.UnlockBits(srcData);
    }
    #endregion
}
