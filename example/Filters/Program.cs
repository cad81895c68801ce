// Example of 020_part's filters: Filters IMAGE TEMPLATE X Y
// Writes to the working folder copy.png (PixelCopyFilter.Apply: the template at X,Y on a copy),
// pixelcopy-inplace.png and transform-inplace.png (ApplyInPlace of PixelCopyFilter and
// InPlaceTransform on the image itself), and builds a MaskProcessor from the image.
using System;
using System.Drawing;
using System.Drawing.Imaging;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length != 4)
        {
            Console.WriteLine("Usage: Filters IMAGE TEMPLATE X Y");
            return 2;
        }
        Point region = new Point(int.Parse(args[2]), int.Parse(args[3]));
        Bitmap template = Load(args[1]);

        Bitmap image = Load(args[0]);
        Save(new PixelCopyFilter(template, region).Apply(image), "copy.png");
        new PixelCopyFilter(template, region).ApplyInPlace(image);
        Save(image, "pixelcopy-inplace.png");

        image = Load(args[0]);
        new InPlaceTransform(template, region).ApplyInPlace(image);
        Save(image, "transform-inplace.png");

        new MaskProcessor(Load(args[0]));
        Console.WriteLine("MaskProcessor built from " + args[0]);
        return 0;
    }

    // An image in the layout that the filters take: 24bpp RGB or 8bpp grey
    static Bitmap Load(string path)
    {
        Bitmap image = new Bitmap(path);
        AForge.Imaging.Image.FormatImage(ref image);
        return image;
    }

    static void Save(Bitmap image, string path)
    {
        image.Save(path, ImageFormat.Png);
        Console.WriteLine("Wrote " + path + " (" + image.Width + "x" + image.Height + ", " + image.PixelFormat + ")");
    }
}
