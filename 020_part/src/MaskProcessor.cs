/*
 * Turns a copy of the given image into a mask. FormatImage normalises the copy, then
 * FilterChain.ac makes grey levels 0 to 127 white and all others black.
 */
using System.Drawing;
using AForge.Imaging.Filters;

public sealed class MaskProcessor
{
    #region // variables

    /// <summary>
    /// These fields are static, so each new instance overwrites the one image that every instance
    /// sees.
    /// </summary>
    private static Bitmap currentImage;
    private static Bitmap originalImage;
    private static Bitmap backgroundImage;
    private static Intersect intersect = new Intersect();
    private static Subtract subtract = new Subtract();
    private static Crop crop = new Crop();
    private static FilterChain filterChain = new FilterChain();

    #endregion

    #region // subroutines

    public MaskProcessor() { }

    public MaskProcessor(Bitmap image)
    {
        // Source
        originalImage = new Bitmap(image);

        AForge.Imaging.Image.FormatImage(ref originalImage);
        originalImage = filterChain.ac(originalImage, 0, 127);
    }

    #endregion
}
