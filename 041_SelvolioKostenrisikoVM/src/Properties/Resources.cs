namespace Selvolio.Kostenrisiko.VM.Properties
{
    /// <summary>
    /// The images that the assembly carries (Resources\*.png, embedded under the file's name). ram_logo_128 is
    /// a plain square in place of the product logo, which is not in the source.
    /// </summary>
    internal static class Resources
    {
        internal static System.Drawing.Bitmap ram_logo_128
        {
            get
            {
                using (var stream = typeof(Resources).Assembly.GetManifestResourceStream("Selvolio.Kostenrisiko.VM.ram_logo_128.png"))
                using (var image = System.Drawing.Image.FromStream(stream))
                {
                    return new System.Drawing.Bitmap(image);
                }
            }
        }
    }
}
