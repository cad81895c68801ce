using System.Drawing;
using System.Drawing.Imaging;

/// <summary>
/// Writes a template's pixels into locked image data, for PixelCopyFilter and InPlaceTransform.
/// </summary>
internal static class TemplateWriter
{
    /// <summary>
    /// Copies the template into data with its top left corner at region, cut at the image's edges;
    /// one byte a pixel for Format8bppIndexed, three for Format24bppRgb.
    /// </summary>
    public static void Write(Bitmap template, Point region, BitmapData data, PixelFormat format)
    {
        int pixelSize = (format == PixelFormat.Format8bppIndexed) ? 1 : 3;
        int left = System.Math.Max(0, -region.X);
        int top = System.Math.Max(0, -region.Y);
        int right = System.Math.Min(template.Width, data.Width - region.X);
        int bottom = System.Math.Min(template.Height, data.Height - region.Y);
        if (left >= right || top >= bottom)
            return;

        BitmapData templateData = template.LockBits(new Rectangle(0, 0, template.Width, template.Height), ImageLockMode.ReadOnly, format);
        for (int y = top; y < bottom; y++)
        {
            System.IntPtr source = templateData.Scan0 + y * templateData.Stride + left * pixelSize;
            System.IntPtr target = data.Scan0 + (region.Y + y) * data.Stride + (region.X + left) * pixelSize;
            NativeMemory.Memcpy(target, source, (right - left) * pixelSize);
        }
        template.UnlockBits(templateData);
    }
}
