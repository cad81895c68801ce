using System;
using System.Drawing;
using System.Drawing.Imaging;
using AForge.Imaging;
using AForge.Imaging.Filters;

public sealed partial class InPlaceTransform : IInPlaceFilter
{
    #region // variables

    // Template image
    private Bitmap template;
    // Processing Regions
    private Point region = new Point(0, 0);

    #endregion

    #region // subroutines

    // Initialize filter with pattern
    public InPlaceTransform() { }
    public InPlaceTransform(Bitmap pattern)
    {
        template = pattern;
    }
    public InPlaceTransform(Bitmap pattern, Point roi)
    {
        template = pattern;
        region = roi;
    }

    // Process image
    public void ApplyInPlace(Bitmap image)
    {
        // The target must match the template's pixel format, or it throws before locking.
        if (image.PixelFormat != template.PixelFormat)
        {
            throw new ArgumentException();
        }

        // Only 8bpp indexed and 24bpp RGB pass this point. Anything else throws.
        if ((image.PixelFormat != PixelFormat.Format8bppIndexed) && (image.PixelFormat != PixelFormat.Format24bppRgb))
        {
            throw new ArgumentException();
        }

        int width = image.Width;
        int height = image.Height;

        // process the filter
        BitmapData srcData = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, image.PixelFormat);
        // Apply gets the bitmap's own format, the one the bits are locked in. The bits
        // stay locked until it returns.
        Apply(srcData, image.PixelFormat);
        image.UnlockBits(srcData);
    }

    #endregion
}
