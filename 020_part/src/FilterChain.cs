using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
using System.Runtime.InteropServices;
using AForge.Imaging;
using AForge.Imaging.Filters;

public sealed class FilterChain
{
    #region // variables

    // Preprocessing tools
    private int mode;
    /// <summary>
    /// Public and built with black, the colour Shrink treats as the border to trim.
    /// </summary>
    public Shrink Shrinker = new Shrink(Color.Black);
    private Invert invert = new Invert();
    private Threshold threshold = new Threshold();

    #endregion

    #region // subroutines
    /// <summary>
    /// Static, so one list is shared by every chain.
    /// </summary>
    private static ArrayList symbolList = new ArrayList();

    // Mark the pixels whose grey level lies in [min, max]: a new 8bpp grey image, white on
    // black, so that Shrinker trims the black around them
    public Bitmap ac(Bitmap image, int min, int max)
    {
        int width = image.Width;
        int height = image.Height;
        Bitmap mask = AForge.Imaging.Image.CreateGrayscaleImage(width, height);
        BitmapData srcData = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
        BitmapData dstData = mask.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
        byte[] pixels = new byte[srcData.Stride];
        byte[] marks = new byte[dstData.Stride];
        for (int y = 0; y < height; y++)
        {
            Marshal.Copy(srcData.Scan0 + y * srcData.Stride, pixels, 0, pixels.Length);
            for (int x = 0; x < width; x++)
            {
                // a 24bpp row holds blue, green and red; the grey level weighs them as BT.709 does
                int grey = (int)(0.2125 * pixels[3 * x + 2] + 0.7154 * pixels[3 * x + 1] + 0.0721 * pixels[3 * x]);
                marks[x] = (grey >= min && grey <= max) ? (byte)255 : (byte)0;
            }
            Marshal.Copy(marks, 0, dstData.Scan0 + y * dstData.Stride, marks.Length);
        }
        image.UnlockBits(srcData);
        mask.UnlockBits(dstData);
        return mask;
    }

    #endregion
}
