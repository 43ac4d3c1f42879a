/*
 * Gathers colour utilities for drawing: a checkerboard dither brush, a fixed palette, percentage
 * darkening, conversions between packed ARGB words, HTML codes and Color, and a wrapper over
 * native calls for the system's immersive colour sets. AccentColorSet caches the set list in a
 * static field on first read and recomputes the active set on every read, moving the Active flag
 * from the old set to the new one.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;

namespace SELVOLIO.SA.Core
{
    public class ColorHelper
    {
        /// <summary>
        /// Creates a dither brush from 2 colors.
        /// The brush is suitable for filling a 2x2 pixels
        /// rectangle, where pixels are colored alternatively
        /// by the 2 colors. This creates a strong dithering effect.
        /// </summary>
        /// <param name="color1">Color of the first pixel.</param>
        /// <param name="color2">Color of the second pixel.</param>
        /// <returns>Dither brush</returns>
        public static Brush CreateDitherBrush(Color color1, Color color2)
        {
            using (Bitmap ditherBitmap = new Bitmap(2, 2))
            {
                // Pixels (0,0) and (1,1) take color1 and the other two take color2, so tiling the
                // 2x2 bitmap gives a checkerboard where neighbouring pixels always differ.
                ditherBitmap.SetPixel(0, 0, color1);
                ditherBitmap.SetPixel(0, 1, color2);
                ditherBitmap.SetPixel(1, 1, color1);
                ditherBitmap.SetPixel(1, 0, color2);
                return new TextureBrush(ditherBitmap);
            }
        }

        public class OfficeColor
        {
            /// <summary>
            /// Fixed RGB palette; each value is fully opaque because this FromArgb overload sets
            /// alpha to 255.
            /// </summary>
            public static readonly Color Red = Color.FromArgb(0xE6, 0x84, 0x97);
            public static readonly Color DarkRed = Color.FromArgb(0xD8, 0x63, 0x44);
            public static readonly Color LightRed = Color.FromArgb(0xFF, 0x9D, 0xB0);

            public static readonly Color Green = Color.FromArgb(0x76, 0xA7, 0x97);

            public static readonly Color Blue = Color.FromArgb(0x4D, 0x82, 0xB8);

            public static readonly Color Yellow = Color.FromArgb(0xED, 0xC8, 0x7E);

            public static readonly Color Purple = Color.FromArgb(0xB3, 0x4E, 0xE5);

            public static readonly Color Black = Color.FromArgb(0x25, 0x25, 0x25);
            public static readonly Color White = Color.FromArgb(0xFC, 0xFC, 0xFC);
            public static readonly Color LightGray = Color.FromArgb(0xCA, 0xCA, 0xCA);
            public static readonly Color DarkGray = Color.FromArgb(0x80, 0x80, 0x80);
            public static readonly Color Skin = Color.FromArgb(0xEF, 0xC1, 0xB4);

            public static readonly Color DefaultSelectedBackColor = Color.FromArgb(0x92, 0xc0, 0xe0);
            public static readonly Color DefaultSelectedForeColor = Color.FromArgb(0x44, 0x44, 0x44);
            public static readonly Color DefaultHoverBackColor = Color.FromArgb(0xE6, 0xF2, 0xFA);
            public static readonly Color DefaultHoverForeColor = Color.FromArgb(0x44, 0x44, 0x44);
            public OfficeColor()
            {
            }
        }

        public static Color Darken(Color color, int percent)
        {
            // Each channel loses percent of itself with integer division, so R 200 at 20 percent
            // becomes 200 - 4000/100 = 160. Math.Min caps only the top, so a negative percent
            // brightens up to 255, while a percent over 100 gives negative channels and FromArgb
            // throws; the input alpha is dropped.
            int shiftRedValue = (int)color.R - (percent * (int)color.R / (int)100);
            int shiftGreenValue = (int)color.G - (percent * (int)color.G / (int)100);
            int shiftBlueValue = (int)color.B - (percent * (int)color.B / (int)100);

            return Color.FromArgb(Math.Min(shiftRedValue, 255),
              Math.Min(shiftGreenValue, 255), Math.Min(shiftBlueValue, 255));
        }

        public class AccentColorSet
        {
            private static AccentColorSet[] _allSets;
            private readonly UInt32 _colorSet;
            private static AccentColorSet _activeSet;

            public static AccentColorSet[] AllSets
            {
                get
                {
                    // After the first read the cached array is returned and the native count is
                    // not queried again.
                    if (_allSets != null) return _allSets;

                    uint count = NativeMethods.GetImmersiveColorSetCount();
                    var list = new List<AccentColorSet>();

                    for (uint i = 0; i < count; i++)
                    {
                        list.Add(new AccentColorSet(i, false));
                    }
                    AllSets = list.ToArray();

                    return _allSets;
                }
                private set => _allSets = value;
            }

            public static AccentColorSet ActiveSet
            {
                get
                {
                    try
                    {
                        uint index = NativeMethods.GetImmersiveUserColorSetPreference(false, false);
                        // Min clamps the preferred index to the last set; if there are no sets or
                        // a native call fails, the exception is swallowed and the previously
                        // stored set is returned, which is null before any success.
                        ActiveSet = AllSets[Math.Min(index, AllSets.Length - 1)];
                    }
                    catch { }
                    return _activeSet;
                }
                private set
                {
                    // Clears the flag on the old set before setting it on the new one, so at most
                    // one cached set reports Active.
                    if (_activeSet != null) _activeSet.Active = false;
                    if (value != null) { value.Active = true; }
                    _activeSet = value;
                }
            }
            public bool Active { get; private set; }

            public static Color GetImmersiveColor(ImmersiveColor immersiveColor)
            {
                try
                {
                    // The native lookup takes the colour type name as an unmanaged UTF-16 string,
                    // "Immersive" followed by the enum member name, and the buffer is released
                    // right after the type lookup.
                    IntPtr lpptr = Marshal.StringToHGlobalUni("Immersive" + immersiveColor.ToString());
                    UInt32 colorSet = NativeMethods.GetImmersiveUserColorSetPreference(false, false);
                    UInt32 val = NativeMethods.GetImmersiveColorTypeFromName(lpptr);
                    Marshal.FreeHGlobal(lpptr);
                    UInt32 dwcolor = NativeMethods.GetImmersiveColorFromColorSetEx(colorSet, val, false, 0);
                    return (ColorHelper.ColorFromArgbDWord(dwcolor));
                }
                catch (Exception)
                {
                    // Any failure in the native chain falls back to DarkGray instead of throwing.
                    return Color.DarkGray;
                }
            }

            private AccentColorSet(uint colorSet, bool active)
            {
                this._colorSet = colorSet;
                this.Active = active;
            }





            public static List<string> GetAllColorNames()
            {
                var output = new List<string>();
                const uint colorSetCount = 4095;
                // Probes each index below the fixed bound and skips those for which the call
                // returns a null pointer; for the rest, the returned address holds a pointer to a
                // UTF-16 name, read in two steps.
                for (uint i = 0; i < colorSetCount; i++)
                {
                    IntPtr namedColorType = NativeMethods.GetImmersiveColorNamedTypeByIndex(i);
                    if (namedColorType == IntPtr.Zero)
                    {
                        continue;
                    }
                    IntPtr namedColorStructPtr = (IntPtr)Marshal.PtrToStructure(namedColorType, typeof(IntPtr));
                    output.Add(Marshal.PtrToStringUni(namedColorStructPtr));
                }

                return output;
            }

        }

        [Obsolete("Bitte FromArgbDWord verwenden")]
        public static Color ColorFromArgbDWord(uint dwcolor)
        {
            // Splits the packed word high byte first into A, R, G, B, so 0xFF336699 gives alpha
            // 255, R 0x33, G 0x66, B 0x99; FromArgbDWord has the same body and result.
            return Color.FromArgb(
                        (byte)((dwcolor & 0xFF000000) >> 24),
                        (byte)((dwcolor & 0x00FF0000) >> 16),
                        (byte)((dwcolor & 0x0000FF00) >> 8),
                        (byte)((dwcolor & 0x000000FF) >> 0));
        }

        public static Color FromArgbDWord(uint dwcolor)
        {
            return Color.FromArgb(
                        (byte)((dwcolor & 0xFF000000) >> 24),
                        (byte)((dwcolor & 0x00FF0000) >> 16),
                        (byte)((dwcolor & 0x0000FF00) >> 8),
                        (byte)((dwcolor & 0x000000FF) >> 0));
        }

        /// <summary>
        /// Farbe aus einem Html-ColorCode in ein Color-Objekt konvertieren
        /// </summary>
        /// <param name="htmlColor">HTML-ColorCode</param>
        /// <returns>Konvertiertes Color-Objekt</returns>
        public static Color FromHtml(string htmlColor)
        {
            // Accepts codes such as "#FF0000" as well as HTML colour names, through the
            // framework's ColorTranslator.
            return ColorTranslator.FromHtml(htmlColor);
        }

        /// <summary>
        /// Farbe aus einem Color-Objekt in einen Html-Colorcode umwandeln
        /// </summary>
        /// <param name="color">Zu konvertierendes Color-Objekt</param>
        /// <returns>Konvertierter ColorCode in Html</returns>
        public static string ToHtml(Color color)
        {
            // Named colours come back as their name, others as "#RRGGBB"; alpha is not written.
            return ColorTranslator.ToHtml(color);
        }
    }

}
