// Stand-in for AForge.Imaging.Filters: the filters that 020_part builds, with the constructors it calls.
using System.Drawing;

namespace AForge.Imaging.Filters
{
    /// <summary>Trims the border of the given colour off an image.</summary>
    public class Shrink
    {
        public Color ColorToRemove;

        public Shrink(Color colorToRemove)
        {
            ColorToRemove = colorToRemove;
        }
    }

    public class Invert
    {
    }

    /// <summary>Makes pixels at or above the threshold white and the others black.</summary>
    public class Threshold
    {
        public int ThresholdValue = 128;
    }

    public class Intersect
    {
    }

    public class Subtract
    {
    }

    public class Crop
    {
    }
}
