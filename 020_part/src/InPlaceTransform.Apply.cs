using System.Drawing.Imaging;

public sealed partial class InPlaceTransform
{
    // Write the template into the locked image data
    private void Apply(BitmapData data, PixelFormat format)
    {
        TemplateWriter.Write(template, region, data, format);
    }
}
