using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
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

    #endregion
}
