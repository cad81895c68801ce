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
    public void ApplyInPlace(Bitmap data)
    {
        // The target must match the template's pixel format, or it throws before locking.
        if (data.PixelFormat != template.PixelFormat)
        {
            throw new ArgumentException();
        }

        // Only 8bpp indexed and 24bpp RGB pass this point. Anything else throws.
        if ((data.PixelFormat != PixelFormat.Format8bppIndexed) && (data.PixelFormat != PixelFormat.Format24bppRgb))
        {
            throw new ArgumentException();
        }

        int width = data.Width;
        int height = data.Height;

        // process the filter
        BitmapData srcData = data.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, data.PixelFormat);
        // Apply gets the bitmap's own format, the one the bits are locked in. The bits
        // stay locked until it returns.
        Apply(srcData, data.PixelFormat);
        data.UnlockBits(srcData);
    }

    #endregion
}
