/*
 * Border helpers: a border counts as present only when it has a color and a thickness above zero.
 * SetBorder writes both values.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular.Extensions
{
    public static class IBorderExtensions
    {
        public static bool HasBorder(this IBorder iBorder)
        {
            return iBorder.Border.Color.HasValue && iBorder.Border.Thickness > Length.Zero;
        }
        
        public static void SetBorder(this IBorder iBorder, Length thickness, Color color)
        {
            iBorder.Border.Thickness = thickness;
            iBorder.Border.Color = color;
        }
    }
}
