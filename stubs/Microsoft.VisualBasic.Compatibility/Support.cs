// Stand-in for the twip conversions of Microsoft.VisualBasic.Compatibility.VB6.Support (VB6 compatibility library),
// reachable as VB6.X from Visual Basic (a standard module). 15 twips are one pixel at 96 dpi.
using System.Drawing;
using Microsoft.VisualBasic.CompilerServices;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    [StandardModule]
    public static class Support
    {
        private static float DpiX { get { using (var g = Graphics.FromHwnd(System.IntPtr.Zero)) return g.DpiX; } }
        private static float DpiY { get { using (var g = Graphics.FromHwnd(System.IntPtr.Zero)) return g.DpiY; } }

        public static double PixelsToTwipsX(double x) => x * 1440.0 / DpiX;
        public static double PixelsToTwipsY(double y) => y * 1440.0 / DpiY;
        public static double TwipsToPixelsX(double x) => x * DpiX / 1440.0;
        public static double TwipsToPixelsY(double y) => y * DpiY / 1440.0;
    }
}
