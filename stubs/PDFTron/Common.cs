// Stand-in for the PDFTron PDFNet SDK (not served by any registry): library set-up, errors, geometry and colours.
using System;

namespace pdftron
{
    /// <summary>Library set-up. Initialize takes the key it is given and checks nothing.</summary>
    public static class PDFNet
    {
        public enum CMSType { e_lcms, e_icm, e_no_cms }
        static string tempPath;
        public static void Initialize(string licenseKey) { }
        public static void Initialize() { }
        /// <summary>
        /// This does nothing here, unlike PDFNet, where it releases the library's resources.
        /// </summary>
        public static void Terminate() { }
        /// <summary>
        /// The chosen colour management module is dropped, unlike PDFNet, where it selects the
        /// module used for colour conversion.
        /// </summary>
        public static void SetColorManagement(CMSType t) { }
        public static void SetColorManagement() { }
        /// <summary>
        /// The setting is ignored here, unlike PDFNet, where it switches disk caching of new
        /// documents.
        /// </summary>
        public static void SetDefaultDiskCachingEnabled(bool enabled) { }
        public static void SetTempPath(string path) { tempPath = path; }
        internal static string TempPath => string.IsNullOrEmpty(tempPath) ? System.IO.Path.GetTempPath() : tempPath;
    }
}

namespace pdftron.Common
{
    public class PDFNetException : Exception
    {
        public PDFNetException(string message) : base(message) { }
        public PDFNetException(string message, Exception inner) : base(message, inner) { }
    }

    public class Matrix2D
    {
        public double m_a = 1, m_b, m_c, m_d = 1, m_h, m_v;
        public Matrix2D() { }
        public Matrix2D(double a, double b, double c, double d, double h, double v) { m_a = a; m_b = b; m_c = c; m_d = d; m_h = h; m_v = v; }
    }
}

namespace pdftron.PDF
{
    /// <summary>A rectangle in PDF points, corners (x1,y1) and (x2,y2).</summary>
    public class Rect : IDisposable
    {
        public double x1, y1, x2, y2;
        public Rect() { }
        public Rect(double x1, double y1, double x2, double y2) { this.x1 = x1; this.y1 = y1; this.x2 = x2; this.y2 = y2; }
        public double Width() => Math.Abs(x2 - x1);
        public double Height() => Math.Abs(y2 - y1);
        public void Normalize()
        {
            if (x1 > x2) { var t = x1; x1 = x2; x2 = t; }
            if (y1 > y2) { var t = y1; y1 = y2; y2 = t; }
        }
        public void Inflate(double amount) { Normalize(); x1 -= amount; y1 -= amount; x2 += amount; y2 += amount; }
        public void Inflate(double x, double y) { Normalize(); x1 -= x; y1 -= y; x2 += x; y2 += y; }
        public bool Contains(double x, double y) => x >= Math.Min(x1, x2) && x <= Math.Max(x1, x2) && y >= Math.Min(y1, y2) && y <= Math.Max(y1, y2);
        public void Set(double x1, double y1, double x2, double y2) { this.x1 = x1; this.y1 = y1; this.x2 = x2; this.y2 = y2; }
        public void Dispose() { }
    }

    /// <summary>A colour point; components 0..1.</summary>
    public class ColorPt : IDisposable
    {
        readonly double[] c = new double[4];
        public ColorPt() { }
        public ColorPt(double x, double y, double z) { Set(x, y, z); }
        public ColorPt(double x, double y, double z, double w) { Set(x, y, z, w); }
        public void Set(double x, double y, double z) { c[0] = x; c[1] = y; c[2] = z; }
        public void Set(double x, double y, double z, double w) { Set(x, y, z); c[3] = w; }
        public double Get(int i) => c[i];
        internal System.Drawing.Color ToColor()
        {
            // Values above 1 are taken as 0..255.
            double s = (c[0] > 1 || c[1] > 1 || c[2] > 1) ? 1 : 255;
            int Clamp(double v) => (int)Math.Max(0, Math.Min(255, Math.Round(v * s)));
            return System.Drawing.Color.FromArgb(Clamp(c[0]), Clamp(c[1]), Clamp(c[2]));
        }
        public void Dispose() { }
    }

    /// <summary>A PDF date.</summary>
    public class Date
    {
        public short year; public byte month, day, hour, minute, second, UT_hour;
        public Date() { }
        public Date(short year, byte month, byte day, byte hour, byte minute, byte second)
        { this.year = year; this.month = month; this.day = day; this.hour = hour; this.minute = minute; this.second = second; }
        internal static Date From(DateTime d) => new Date((short)d.Year, (byte)d.Month, (byte)d.Day, (byte)d.Hour, (byte)d.Minute, (byte)d.Second);
        public void SetCurrentTime() { var n = DateTime.Now; year = (short)n.Year; month = (byte)n.Month; day = (byte)n.Day; hour = (byte)n.Hour; minute = (byte)n.Minute; second = (byte)n.Second; }
        public bool IsValid() => year > 0 && month > 0 && day > 0;
    }
}
