/*
 * xUnit tests that build small solid images in memory, run PixelCopyFilter, InPlaceTransform,
 * FilterChain.ac and MaskProcessor on them, and check single pixels with GetPixel. The Rgb, Grey
 * and Image helpers make the 24bpp and 8bpp inputs, so one theory can run the same checks on both
 * formats.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Xunit;

public class FiltersTests
{
    // A 24bpp RGB image of one colour
    static Bitmap Rgb(int width, int height, Color colour)
    {
        Bitmap image = new Bitmap(width, height, PixelFormat.Format24bppRgb);
        using (Graphics g = Graphics.FromImage(image))
            g.Clear(colour);
        return image;
    }

    // An 8bpp grey image of one grey level
    static Bitmap Grey(int width, int height, byte level)
    {
        Bitmap image = AForge.Imaging.Image.CreateGrayscaleImage(width, height);
        // Rows can be padded to Stride, so each byte is placed at y * Stride + x rather than y *
        // width + x.
        BitmapData data = image.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, image.PixelFormat);
        for (int y = 0; y < height; y++)
            for (int x = 0; x < width; x++)
                Marshal.WriteByte(data.Scan0, y * data.Stride + x, level);
        image.UnlockBits(data);
        return image;
    }

    /// <summary>
    /// Turns one level into a matching input for either format, so a check on R fits both grey and
    /// RGB images.
    /// </summary>
    static Bitmap Image(PixelFormat format, int width, int height, int level) =>
        format == PixelFormat.Format8bppIndexed ? Grey(width, height, (byte)level) : Rgb(width, height, Color.FromArgb(level, level, level));

    [Fact]
    public void ApplyGivesACopyWithTheTemplateAtTheRegion()
    {
        Bitmap source = Rgb(10, 8, Color.White);
        Bitmap copy = new PixelCopyFilter(Rgb(3, 2, Color.Red), new Point(4, 5)).Apply(source);

        // The 3x2 template at (4,5) covers x 4 to 6 and y 5 to 6, so (4,5) and (6,6) are its
        // corners and (7,5) and (4,4) lie just outside it.
        Assert.Equal(Color.Red.ToArgb(), copy.GetPixel(4, 5).ToArgb());
        Assert.Equal(Color.Red.ToArgb(), copy.GetPixel(6, 6).ToArgb());
        Assert.Equal(Color.White.ToArgb(), copy.GetPixel(7, 5).ToArgb());
        Assert.Equal(Color.White.ToArgb(), copy.GetPixel(4, 4).ToArgb());
        // Apply must leave the source untouched.
        Assert.Equal(Color.White.ToArgb(), source.GetPixel(4, 5).ToArgb());
    }

    [Theory]
    [InlineData(false, PixelFormat.Format24bppRgb)]
    [InlineData(true, PixelFormat.Format24bppRgb)]
    [InlineData(false, PixelFormat.Format8bppIndexed)]
    [InlineData(true, PixelFormat.Format8bppIndexed)]
    public void ApplyInPlaceWritesTheTemplateIntoTheImage(bool transform, PixelFormat format)
    {
        Bitmap image = Image(format, 10, 8, 255);
        Bitmap template = Image(format, 3, 2, 40);
        if (transform)
            new InPlaceTransform(template, new Point(1, 2)).ApplyInPlace(image);
        else
            new PixelCopyFilter(template, new Point(1, 2)).ApplyInPlace(image);

        // The template at (1,2) covers x 1 to 3 and y 2 to 3, so (4,3) lies just right of it and
        // (1,4) just below.
        Assert.Equal(40, image.GetPixel(1, 2).R);
        Assert.Equal(40, image.GetPixel(3, 3).R);
        Assert.Equal(255, image.GetPixel(4, 3).R);
        Assert.Equal(255, image.GetPixel(1, 4).R);
    }

    [Fact]
    public void ATemplateOverTheEdgeIsCutThere()
    {
        // For a 4x4 template at (8,6) in a 10x8 image, TemplateWriter gives right = min(4, 10 - 8)
        // = 2 and bottom = min(4, 8 - 6) = 2, so only x 8 to 9 and y 6 to 7 are written.
        Bitmap copy = new PixelCopyFilter(Rgb(4, 4, Color.Red), new Point(8, 6)).Apply(Rgb(10, 8, Color.White));

        Assert.Equal(Color.Red.ToArgb(), copy.GetPixel(9, 7).ToArgb());
        Assert.Equal(Color.White.ToArgb(), copy.GetPixel(7, 7).ToArgb());
    }

    [Fact]
    public void ATemplateOfAnotherFormatIsRefused()
    {
        Bitmap template = Grey(3, 2, 0);
        Assert.Throws<ArgumentException>(() => new PixelCopyFilter(template).Apply(Rgb(10, 8, Color.White)));
        Assert.Throws<ArgumentException>(() => new PixelCopyFilter(template).ApplyInPlace(Rgb(10, 8, Color.White)));
        Assert.Throws<ArgumentException>(() => new InPlaceTransform(template).ApplyInPlace(Rgb(10, 8, Color.White)));
    }

    [Fact]
    public void AcMarksThePixelsInRangeWhiteOnBlack()
    {
        Bitmap picture = Rgb(4, 1, Color.Black);
        picture.SetPixel(1, 0, Color.FromArgb(50, 50, 50));
        picture.SetPixel(2, 0, Color.FromArgb(100, 100, 100));
        picture.SetPixel(3, 0, Color.FromArgb(101, 101, 101));

        // The expected values show that both ends of the range, 50 and 100, count as inside, while
        // 101 falls outside.
        Bitmap mask = new FilterChain().ac(picture, 50, 100);

        Assert.Equal(PixelFormat.Format8bppIndexed, mask.PixelFormat);
        Assert.Equal(new[] { 0, 255, 255, 0 }, new[] { 0, 1, 2, 3 }.Select(x => (int)mask.GetPixel(x, 0).R));
    }

    [Fact]
    public void MaskProcessorThresholdsThePicture()
    {
        Bitmap picture = Rgb(6, 4, Color.White);
        picture.SetPixel(2, 1, Color.DarkBlue);

        new MaskProcessor(picture);

        // The mask is only reachable through the private static field originalImage, so the test
        // reads it by reflection.
        Bitmap mask = (Bitmap)typeof(MaskProcessor).GetField("originalImage", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
        Assert.Equal(255, mask.GetPixel(2, 1).R);
        Assert.Equal(0, mask.GetPixel(3, 1).R);
    }
}
