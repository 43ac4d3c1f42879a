// Stand-in for the LEADTOOLS imaging SDK (Leadtools, Leadtools.Codecs, Leadtools.Drawing, Leadtools.ImageProcessing),
// which no registry serves. Only the members the output library calls; images are System.Drawing bitmaps.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;

namespace Leadtools
{
    /// <summary>Image file formats of the codecs (values as the callers pass them).</summary>
    public enum RasterImageFormat { Unknown = 0, Png = 1, Jpeg = 2, Tif = 3, TifLzw = 4, Gif = 5, Bmp = 84, CcittGroup4 = 116 }

    public enum RasterDitheringMethod { None, Ordered, FloydStein }
    public enum RasterKnownColor { Black, White }
    public enum RasterRegionCombineMode { Set, Or }

    public struct RasterColor
    {
        public byte R, G, B;
        public RasterColor(int r, int g, int b) { R = (byte)r; G = (byte)g; B = (byte)b; }
        public static RasterColor FromKnownColor(RasterKnownColor c) => c == RasterKnownColor.White ? new RasterColor(255, 255, 255) : new RasterColor(0, 0, 0);
        public Color ToColor() => Color.FromArgb(R, G, B);
    }

    public struct LeadRect
    {
        public int X, Y, Width, Height;
        public LeadRect(int x, int y, int width, int height) { X = x; Y = y; Width = width; Height = height; }
    }

    /// <summary>A one- or multi-page image; Page (1-based) selects the page that commands and the painter use.</summary>
    public class RasterImage : IDisposable
    {
        internal readonly List<Bitmap> Pages = new List<Bitmap>();
        internal readonly object Sync = new object();
        private int _page = 1;
        private bool[] _region;

        internal RasterImage() { }
        internal RasterImage(Bitmap first) { Pages.Add(first); XResolution = (int)first.HorizontalResolution; YResolution = (int)first.VerticalResolution; BitsPerPixel = Image.GetPixelFormatSize(first.PixelFormat); }

        public int PageCount { get { lock (Sync) return Pages.Count; } }
        public int Page
        {
            get => _page;
            set { if (value < 1 || value > PageCount) throw new ArgumentOutOfRangeException(nameof(Page)); _page = value; _region = null; }
        }
        internal Bitmap Current { get { lock (Sync) return Pages[_page - 1]; } set { lock (Sync) Pages[_page - 1] = value; } }
        internal Bitmap CurrentGet() => Current;
        internal void CurrentSet(Bitmap b) { var old = Current; Current = b; if (XResolution > 0 && YResolution > 0) b.SetResolution(XResolution, YResolution); if (!ReferenceEquals(old, b)) old.Dispose(); }
        public int Width => Current.Width;
        public int Height => Current.Height;
        public int XResolution { get; set; } = 96;
        public int YResolution { get; set; } = 96;
        public int BitsPerPixel { get; set; } = 24;
        public RasterImageFormat OriginalFormat { get; internal set; } = RasterImageFormat.Unknown;
        public RasterDitheringMethod DitheringMethod { get; set; }

        /// <summary>Adds the pixels of exactly this color (R, G, B) to the region of the current page.</summary>
        public void AddColorToRegion(RasterColor color, RasterRegionCombineMode mode)
        {
            var bmp = Current;
            if (_region == null || mode == RasterRegionCombineMode.Set) _region = new bool[bmp.Width * bmp.Height];
            for (int y = 0; y < bmp.Height; y++)
                for (int x = 0; x < bmp.Width; x++)
                {
                    var p = bmp.GetPixel(x, y);
                    if (p.R == color.R && p.G == color.G && p.B == color.B) _region[y * bmp.Width + x] = true;
                }
        }

        /// <summary>Number of pixels in the region.</summary>
        public long CalculateRegionArea()
        {
            if (_region == null) return 0;
            long n = 0;
            foreach (var b in _region) if (b) n++;
            return n;
        }

        public void Dispose()
        {
            lock (Sync) { foreach (var p in Pages) p.Dispose(); Pages.Clear(); }
        }
    }
}

namespace Leadtools.Codecs
{
    public enum CodecsLoadByteOrder { Rgb, Bgr }
    public enum CodecsSavePageMode { Append, Replace, Insert, Overwrite }
    public enum CodecsPageEventState { Before, After }

    public class CodecsPageEventArgs : EventArgs
    {
        public CodecsPageEventState State { get; internal set; }
        public int Page { get; internal set; }
    }

    public class CodecsLoadAsyncCompletedEventArgs : EventArgs
    {
        public bool Cancelled { get; internal set; }
        public Exception Error { get; internal set; }
        public RasterImage Image { get; internal set; }
    }

    public class CodecsImageInfo : IDisposable
    {
        public int TotalPages { get; internal set; }
        public int BitsPerPixel { get; internal set; }
        public int Width { get; internal set; }
        public int Height { get; internal set; }
        public RasterImageFormat Format { get; internal set; }
        public void Dispose() { }
    }

    public class CodecsSaveOptions
    {
        public bool UseImageDitheringMethod { get; set; }
        public bool GrayOutput { get; set; }
        public bool InitAlpha { get; set; }
    }

    public class CodecsOptions
    {
        public CodecsSaveOptions Save { get; } = new CodecsSaveOptions();
    }

    /// <summary>Loads and saves image files (BMP, PNG, JPEG, GIF, TIFF) through System.Drawing.</summary>
    public class RasterCodecs : IDisposable
    {
        public event EventHandler<CodecsPageEventArgs> LoadPage;
        public event EventHandler<CodecsLoadAsyncCompletedEventArgs> LoadAsyncCompleted;
        public CodecsOptions Options { get; } = new CodecsOptions();
        private volatile bool _cancel;

        internal static RasterImageFormat FormatOf(Image img)
        {
            var f = img.RawFormat.Guid;
            if (f == ImageFormat.Png.Guid) return RasterImageFormat.Png;
            if (f == ImageFormat.Jpeg.Guid) return RasterImageFormat.Jpeg;
            if (f == ImageFormat.Tiff.Guid) return RasterImageFormat.TifLzw;
            if (f == ImageFormat.Gif.Guid) return RasterImageFormat.Gif;
            if (f == ImageFormat.Bmp.Guid) return RasterImageFormat.Bmp;
            return RasterImageFormat.Unknown;
        }

        private static Image Open(string fileName) => Image.FromStream(new System.IO.MemoryStream(System.IO.File.ReadAllBytes(fileName)));

        private static int FrameCount(Image img)
        {
            try { return img.GetFrameCount(FrameDimension.Page); } catch { return 1; }
        }

        private static Bitmap Frame(Image img, int index)
        {
            if (FrameCount(img) > 1) img.SelectActiveFrame(FrameDimension.Page, index);
            var bmp = new Bitmap(img.Width, img.Height, PixelFormat.Format32bppArgb);
            if (img.HorizontalResolution > 0 && img.VerticalResolution > 0) bmp.SetResolution(img.HorizontalResolution, img.VerticalResolution);
            using (var g = Graphics.FromImage(bmp)) g.DrawImage(img, 0, 0, img.Width, img.Height);
            return bmp;
        }

        public CodecsImageInfo GetInformation(string fileName, bool totalPages)
        {
            using (var img = Open(fileName))
                return new CodecsImageInfo { TotalPages = totalPages ? FrameCount(img) : 1, BitsPerPixel = Image.GetPixelFormatSize(img.PixelFormat), Width = img.Width, Height = img.Height, Format = FormatOf(img) };
        }

        public RasterImage Load(string fileName)
        {
            using (var img = Open(fileName))
            {
                var r = new RasterImage { OriginalFormat = FormatOf(img), BitsPerPixel = Image.GetPixelFormatSize(img.PixelFormat), XResolution = (int)img.HorizontalResolution, YResolution = (int)img.VerticalResolution };
                for (int i = 0; i < FrameCount(img); i++) r.Pages.Add(Frame(img, i));
                return r;
            }
        }

        /// <summary>Returns the image at once and loads pages firstPage..lastPage (1-based) on a background thread,
        /// raising LoadPage after each and LoadAsyncCompleted at the end.</summary>
        public RasterImage LoadAsync(string fileName, int bitsPerPixel, CodecsLoadByteOrder order, int firstPage, int lastPage, object userState)
        {
            // bitsPerPixel, order and userState are ignored, so every page comes as a 32-bit ARGB
            // bitmap. LEADTOOLS converts each page to the bits per pixel asked for, and 0 keeps
            // the file's own.
            var r = new RasterImage();
            _cancel = false;
            var t = new System.Threading.Thread(() =>
            {
                var done = new CodecsLoadAsyncCompletedEventArgs { Image = r };
                try
                {
                    using (var img = Open(fileName))
                    {
                        r.OriginalFormat = FormatOf(img);
                        r.BitsPerPixel = Image.GetPixelFormatSize(img.PixelFormat);
                        r.XResolution = (int)img.HorizontalResolution;
                        r.YResolution = (int)img.VerticalResolution;
                        int last = Math.Min(lastPage, FrameCount(img));
                        for (int p = firstPage; p <= last; p++)
                        {
                            if (_cancel) { done.Cancelled = true; break; }
                            var bmp = Frame(img, p - 1);
                            lock (r.Sync) r.Pages.Add(bmp);
                            // LoadPage is raised only with State After, while LEADTOOLS raises it
                            // for each page with Before as well.
                            LoadPage?.Invoke(this, new CodecsPageEventArgs { State = CodecsPageEventState.After, Page = p - firstPage + 1 });
                        }
                    }
                }
                catch (Exception ex) { done.Error = ex; }
                LoadAsyncCompleted?.Invoke(this, done);
            }) { IsBackground = true, Name = "RasterCodecs.LoadAsync" };
            t.Start();
            return r;
        }

        public void CancelAsync() => _cancel = true;

        public void Save(RasterImage image, string fileName, RasterImageFormat format, int bitsPerPixel)
            => Save(image, fileName, format, bitsPerPixel, 1, image.PageCount, 1, CodecsSavePageMode.Overwrite);

        /// <summary>Writes pages firstPage..lastPage (1-based). TIFF keeps several pages; Insert adds them to an existing TIFF.</summary>
        public void Save(RasterImage image, string fileName, RasterImageFormat format, int bitsPerPixel, int firstPage, int lastPage, int firstSavePage, CodecsSavePageMode pageMode)
        {
            var pages = new List<Bitmap>();
            for (int p = firstPage; p <= lastPage; p++) { image.Page = p; pages.Add(image.Current); }
            bool tiff = format == RasterImageFormat.TifLzw || format == RasterImageFormat.Tif || format == RasterImageFormat.CcittGroup4;
            var prepared = new List<Image>();
            // pageMode and firstSavePage count only for Insert into an existing TIFF, and there
            // the new pages go after the old ones, not at firstSavePage as in LEADTOOLS. Append
            // overwrites the file here, where LEADTOOLS adds the pages at its end.
            if (tiff && pageMode == CodecsSavePageMode.Insert && System.IO.File.Exists(fileName))
                using (var old = Open(fileName)) for (int i = 0; i < FrameCount(old); i++) prepared.Add(Frame(old, i));
            // Bits per pixel other than 1 are ignored, so the pages keep 32-bit ARGB. Options.Save
            // (GrayOutput, UseImageDitheringMethod) is never read, so no grey or dithered output
            // is made as LEADTOOLS would.
            foreach (var b in pages) prepared.Add(bitsPerPixel == 1 || format == RasterImageFormat.CcittGroup4 ? ToBitonal(b) : (Image)new Bitmap(b));
            try
            {
                if (!tiff) { prepared[0].Save(fileName, ImageFormatOf(format)); return; }
                var codec = Array.Find(ImageCodecInfo.GetImageEncoders(), c => c.FormatID == ImageFormat.Tiff.Guid);
                var compression = (long)(format == RasterImageFormat.CcittGroup4 || bitsPerPixel == 1 ? EncoderValue.CompressionCCITT4 : EncoderValue.CompressionLZW);
                using (var first = new EncoderParameters(2))
                {
                    first.Param[0] = new EncoderParameter(Encoder.SaveFlag, (long)EncoderValue.MultiFrame);
                    first.Param[1] = new EncoderParameter(Encoder.Compression, compression);
                    prepared[0].Save(fileName, codec, first);
                    if (prepared.Count == 1) return;
                    using (var next = new EncoderParameters(2))
                    {
                        next.Param[0] = new EncoderParameter(Encoder.SaveFlag, (long)EncoderValue.FrameDimensionPage);
                        next.Param[1] = new EncoderParameter(Encoder.Compression, compression);
                        for (int i = 1; i < prepared.Count; i++) prepared[0].SaveAdd(prepared[i], next);
                    }
                    using (var flush = new EncoderParameters(1))
                    {
                        flush.Param[0] = new EncoderParameter(Encoder.SaveFlag, (long)EncoderValue.Flush);
                        prepared[0].SaveAdd(flush);
                    }
                }
            }
            finally { foreach (var i in prepared) i.Dispose(); }
        }

        private static ImageFormat ImageFormatOf(RasterImageFormat f)
        {
            switch (f)
            {
                case RasterImageFormat.Png: return ImageFormat.Png;
                case RasterImageFormat.Jpeg: return ImageFormat.Jpeg;
                case RasterImageFormat.Gif: return ImageFormat.Gif;
                case RasterImageFormat.Bmp: return ImageFormat.Bmp;
                default: return ImageFormat.Tiff;
            }
        }

        /// <summary>Black and white copy (luminance threshold 128).</summary>
        internal static Bitmap ToBitonal(Bitmap src)
        {
            var dst = new Bitmap(src.Width, src.Height, PixelFormat.Format1bppIndexed);
            if (src.HorizontalResolution > 0 && src.VerticalResolution > 0) dst.SetResolution(src.HorizontalResolution, src.VerticalResolution);
            var data = dst.LockBits(new Rectangle(0, 0, dst.Width, dst.Height), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed);
            var row = new byte[data.Stride];
            for (int y = 0; y < src.Height; y++)
            {
                Array.Clear(row, 0, row.Length);
                for (int x = 0; x < src.Width; x++)
                {
                    var c = src.GetPixel(x, y);
                    if (c.R * 299 + c.G * 587 + c.B * 114 >= 128000) row[x >> 3] |= (byte)(0x80 >> (x & 7));
                }
                System.Runtime.InteropServices.Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, row.Length);
            }
            dst.UnlockBits(data);
            return dst;
        }

        public void Dispose() => CancelAsync();
    }
}

namespace Leadtools.Drawing
{
    public enum ConvertFromImageOptions { None }
    public enum ConvertToImageOptions { None }
    [Flags] public enum RasterPaintDisplayModeFlags { None = 0, Resample = 1 }

    public class RasterPaintProperties
    {
        public const int SourceCopy = 0x00CC0020;
        public RasterPaintDisplayModeFlags PaintDisplayMode { get; set; }
        public int RasterOperation { get; set; } = SourceCopy;
    }

    public static class RasterImageConverter
    {
        public static RasterImage ConvertFromImage(Image image, ConvertFromImageOptions options)
        {
            var bmp = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb);
            if (image.HorizontalResolution > 0 && image.VerticalResolution > 0) bmp.SetResolution(image.HorizontalResolution, image.VerticalResolution);
            using (var g = Graphics.FromImage(bmp)) g.DrawImage(image, 0, 0, image.Width, image.Height);
            return new RasterImage(bmp);
        }

        public static Image ConvertToImage(RasterImage image, ConvertToImageOptions options) => new Bitmap(image.Current);
    }

    /// <summary>Draws the current page into a rectangle of a Graphics.</summary>
    public static class RasterImagePainter
    {
        public static void Paint(RasterImage image, Graphics graphics, LeadRect destRect, RasterPaintProperties properties)
        {
            var old = graphics.InterpolationMode;
            if ((properties.PaintDisplayMode & RasterPaintDisplayModeFlags.Resample) != 0) graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
            // RasterOperation is ignored and the page is always drawn as a plain copy, whatever
            // raster operation LEADTOOLS would apply.
            graphics.DrawImage(image.Current, new Rectangle(destRect.X, destRect.Y, destRect.Width, destRect.Height));
            graphics.InterpolationMode = old;
        }
    }
}

namespace Leadtools.ImageProcessing
{
    [Flags] public enum RotateCommandFlags { None = 0, Resize = 1 }

    public abstract class RasterCommand
    {
        public void Run(RasterImage image) => image.CurrentSet(Apply(image.CurrentGet()));
        protected abstract Bitmap Apply(Bitmap bmp);
    }

    /// <summary>Turns the current page by Angle (hundredths of a degree; multiples of 90 degrees).</summary>
    public class RotateCommand : RasterCommand
    {
        public int Angle { get; set; }
        public RasterColor FillColor { get; set; }
        public RotateCommandFlags Flags { get; set; }
        protected override Bitmap Apply(Bitmap bmp)
        {
            var b = new Bitmap(bmp);
            // Only whole multiples of 90 degrees turn the page; any other angle leaves it
            // unchanged, and FillColor and Flags are ignored. LEADTOOLS rotates by any angle,
            // fills the uncovered corners with FillColor and enlarges the image with Resize. For
            // example, -9000 gives ((-90 % 360) + 360) % 360 = 270, a quarter turn the other way.
            switch ((((Angle / 100) % 360) + 360) % 360)
            {
                case 90: b.RotateFlip(RotateFlipType.Rotate90FlipNone); break;
                case 180: b.RotateFlip(RotateFlipType.Rotate180FlipNone); break;
                case 270: b.RotateFlip(RotateFlipType.Rotate270FlipNone); break;
            }
            return b;
        }
    }
}

namespace Leadtools.ImageProcessing.Core
{
    /// <summary>Median filter over a Dimension x Dimension neighbourhood (per channel).</summary>
    public class MedianCommand : RasterCommand
    {
        public int Dimension { get; set; } = 3;
        protected override Bitmap Apply(Bitmap src)
        {
            var dst = new Bitmap(src.Width, src.Height, PixelFormat.Format32bppArgb);
            int r = Math.Max(1, Dimension) / 2;
            var rs = new List<int>(); var gs = new List<int>(); var bs = new List<int>();
            for (int y = 0; y < src.Height; y++)
                for (int x = 0; x < src.Width; x++)
                {
                    rs.Clear(); gs.Clear(); bs.Clear();
                    for (int dy = -r; dy <= r; dy++)
                        for (int dx = -r; dx <= r; dx++)
                        {
                            int xx = x + dx, yy = y + dy;
                            if (xx < 0 || yy < 0 || xx >= src.Width || yy >= src.Height) continue;
                            var c = src.GetPixel(xx, yy); rs.Add(c.R); gs.Add(c.G); bs.Add(c.B);
                        }
                    rs.Sort(); gs.Sort(); bs.Sort();
                    dst.SetPixel(x, y, System.Drawing.Color.FromArgb(rs[rs.Count / 2], gs[gs.Count / 2], bs[bs.Count / 2]));
                }
            return dst;
        }
    }
}

namespace Leadtools.ImageProcessing.Color
{
    /// <summary>Black and white by a local threshold: a pixel turns black when it is darker than the mean
    /// of its Dimension neighbourhood by more than LocalContrast (0..255).</summary>
    public class DynamicBinaryCommand : RasterCommand
    {
        public int Dimension { get; set; } = 8;
        public int LocalContrast { get; set; } = 16;
        protected override Bitmap Apply(Bitmap src)
        {
            int w = src.Width, h = src.Height;
            var lum = new int[w * h];
            for (int y = 0; y < h; y++) for (int x = 0; x < w; x++) { var c = src.GetPixel(x, y); lum[y * w + x] = (c.R * 299 + c.G * 587 + c.B * 114) / 1000; }
            var dst = new Bitmap(w, h, PixelFormat.Format32bppArgb);
            int r = Math.Max(1, Dimension);
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                {
                    long sum = 0; int n = 0;
                    for (int yy = Math.Max(0, y - r); yy <= Math.Min(h - 1, y + r); yy++)
                        for (int xx = Math.Max(0, x - r); xx <= Math.Min(w - 1, x + r); xx++) { sum += lum[yy * w + xx]; n++; }
                    bool black = lum[y * w + x] < sum / n - LocalContrast || lum[y * w + x] < 64;
                    dst.SetPixel(x, y, black ? System.Drawing.Color.Black : System.Drawing.Color.White);
                }
            return dst;
        }
    }
}
