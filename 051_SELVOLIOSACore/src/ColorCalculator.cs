/*
 * Turns an integer on a 0..maxVal scale into a colour by placing the given colours as evenly
 * spaced stops and blending linearly between the two stops around the value, while Lerp blends two
 * colours by a fraction. Both calculations are static, and the constructor only checks and keeps a
 * table of at least two colours.
 */
using System;
using System.Collections.Generic;
using System.Drawing;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Rechnet zu einem Wert eine interpolierte Farbe aus einer Dictionary von Farbwerten aus
    /// </summary>
    public class ColorCalculator
    {
        // Die verwendeten Farbwerte/Grenzwerte
        private Dictionary<int, Color> _colors = null;

        /// <summary>
        /// Instanziert ein neues ColorCalculator-Objekt
        /// </summary>
        /// <param name="colors">Der Color-Rechner erhält erforderliche Grenzwerte und die entsprechenden Farbwerte</param>
        public ColorCalculator(Dictionary<int, Color> colors)
        {
            if (colors == null) throw new ArgumentNullException("colors");
            if (colors.Count < 2) throw new ArgumentOutOfRangeException("colors");

            this._colors = colors;
        }

        public static Color GetColor(int value, Color[] colors, byte alpha, int maxVal)
        {
            var stops = new Dictionary<double, Color>();
            double maxValDouble = maxVal;
            // Three colours and maxVal 300 put stops at 100, 200 and 300; maxVal 0 with two or
            // more colours puts every stop at 0, so Add throws on the duplicate key.
            double eachPart = maxValDouble / (double)colors.Length;

            for (int i = 0; i < colors.Length; i++)
            {
                stops.Add((i + 1) * eachPart, colors[i]);
            }

            if (value > maxVal)
                value = maxVal;
            // The first segment runs from -1 to the first stop with colors[0] at both ends, so
            // lower values yield colors[0]; for 150 in the example above, prev is 100 and p =
            // 50/100 = 0.5.
            var prev = new KeyValuePair<double, Color>(-1, colors[0]);
            foreach (var stop in stops)
                if (stop.Key > value)
                {
                    var p = (value - prev.Key) / (stop.Key - prev.Key);

                    var colorFrom = prev.Value;
                    var colorTo = stop.Value;

                    //blending colors
                    var newColor = Color.FromArgb(
                    alpha,
                    interpolate(colorFrom.R, colorTo.R, p),
                    interpolate(colorFrom.G, colorTo.G, p),
                    interpolate(colorFrom.B, colorTo.B, p));

                    return newColor;
                }
                else if (stop.Key == value)
                {
                    return stop.Value;
                }
                else prev = stop;
            // Reached when every stop key lies below the value.
            return colors[colors.Length - 1];
        }

        private static byte interpolate(byte a, byte b, double p)
        {
            // The cast truncates, so blending 0 to 255 at p 0.5 gives 127.
            return (byte)(a * (1 - p) + b * p);
        }

        public static Color Lerp(Color fromColour, Color toColor, float amount)
        {
            // Alpha comes from fromColour unchanged and only R, G and B move.
            var a = fromColour.A;
            var r = (float)fromColour.R;
            var g = (float)fromColour.G;
            var b = (float)fromColour.B;
            var r2 = (float)toColor.R;
            var g2 = (float)toColor.G;
            var b2 = (float)toColor.B;

            var rNew = (byte)Lerp(r, r2, amount);
            var gNew = (byte)Lerp(g, g2, amount);
            var bNew = (byte)Lerp(b, b2, amount);

            return Color.FromArgb((int)a, (int)rNew, (int)gNew, (int)bNew);
        }

        private static float Lerp(float start, float end, float amount)
        {
            float difference = end - start;
            float adjusted = difference * amount;
            return start + adjusted;
        }

    }
}
