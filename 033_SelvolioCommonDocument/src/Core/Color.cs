using System;

namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// Immutable ARGB color of the document model; default(Color) is transparent black (all
    /// channels zero).
    /// </summary>
    public struct Color : IEquatable<Color>
    {
        public static Color Black { get; } = FromArgb(255, 0, 0, 0);
        public static Color Control { get; } = FromArgb(255, 240, 240, 240);
        public static Color LightGray { get; } = FromArgb(255, 211, 211, 211);
        public static Color LightCoral { get; } = FromArgb(255, 240, 128, 128);

        public byte A { get; }
        public byte R { get; }
        public byte G { get; }
        public byte B { get; }

        private Color(byte a, byte r, byte g, byte b)
            : this()
        {
            A = a;
            R = r;
            G = g;
            B = b;
        }

        public static Color FromArgb(int alpha, int red, int green, int blue)
        {
            return new Color(Channel(alpha, nameof(alpha)), Channel(red, nameof(red)), Channel(green, nameof(green)), Channel(blue, nameof(blue)));
        }

        private static byte Channel(int value, string name)
        {
            if (value < 0 || value > 255)
            {
                throw new ArgumentOutOfRangeException(name, "A color channel must be between 0 and 255.");
            }
            return (byte)value;
        }

        public static bool operator ==(Color color1, Color color2) => color1.Equals(color2);
        public static bool operator !=(Color color1, Color color2) => !(color1 == color2);

        public override string ToString() => $"#{A:X2}{R:X2}{G:X2}{B:X2}";
        public override bool Equals(object obj) => obj is Color ? Equals((Color)obj) : false;
        public override int GetHashCode() => (A << 24) | (R << 16) | (G << 8) | B;
        public bool Equals(Color other) => other.A == A && other.R == R && other.G == G && other.B == B;
    }
}
