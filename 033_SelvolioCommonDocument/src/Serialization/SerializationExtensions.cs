/*
 * Converts the serialization types back into Core values and reads any missing piece as zero or as
 * the default.
 */
using System.Drawing;

using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    internal static class SerializationExtensions
    {
        #region Margins

        /// <summary>
        /// Each side falls back to 0 mm when the source or that side is null, so a null Margins
        /// sets all four sides of the target to zero.
        /// </summary>
        internal static void ApplyTo(this Margins source, Core.Margins target)
        {
            target.Left = (source?.Left).AsCoreLength();
            target.Top = (source?.Top).AsCoreLength();
            target.Right = (source?.Right).AsCoreLength();
            target.Bottom = (source?.Bottom).AsCoreLength();
        }

        #endregion

        #region Length

        /// <summary>
        /// A null Length gives 0 mm; a Length of 12.5 gives Core.Length.FromMillimeter(12.5).
        /// </summary>
        internal static Core.Length AsCoreLength(this Length length) => Core.Length.FromMillimeter(length?.InMilliMeter ?? 0);

        #endregion

        #region Color

        /// <summary>
        /// A null color gives default(Core.Color); otherwise alpha, red, green and blue are copied
        /// unchanged.
        /// </summary>
        internal static Core.Color AsCoreColor(this Color color)
        {
            if (color == null) { return default(Core.Color); }
            return Core.Color.FromArgb(color.A, color.R, color.G, color.B);
        }

        #endregion

        #region Length2D

        internal static Core.Length2D AsCoreLength2D(this Length2D length2D)
        {
            return new Core.Length2D((length2D?.X).AsCoreLength(), (length2D?.Y).AsCoreLength());
        }

        #endregion
    }
}
