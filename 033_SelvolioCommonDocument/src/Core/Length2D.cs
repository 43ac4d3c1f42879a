/*
 * An immutable pair of Lengths that is read either as a point (x, y) or as a size (width, height),
 * and Rectangle uses it both ways. Equality is by value: both components are compared with
 * Length's own equality. Every operator and Translate method returns a new value and leaves the
 * operands unchanged. The static properties give ready-made portrait paper sizes.
 */
using System;

namespace Selvolio.Common.Document.Core
{
    public struct Length2D : IEquatable<Length2D>
    {
        /// <summary>
        /// The origin and the empty size; Rectangle.Empty builds its zero-sized rectangles from it.
        /// </summary>
        public static Length2D Zero { get; } = new Length2D(Length.Zero, Length.Zero);

        /// <summary>
        /// ISO 216 A series in portrait, in whole millimetres: X holds the shorter side and Y the
        /// longer. Each step halves the longer side of the size before it, rounded down; for
        /// example A4's 297 becomes A5's 148.
        /// </summary>
        public static Length2D A0  { get; } = new Length2D(new Length(841, LengthUnit.Millimeter), new Length(1189, LengthUnit.Millimeter));
        public static Length2D A1  { get; } = new Length2D(new Length(594, LengthUnit.Millimeter), new Length(841, LengthUnit.Millimeter));
        public static Length2D A2  { get; } = new Length2D(new Length(420, LengthUnit.Millimeter), new Length(594, LengthUnit.Millimeter));
        public static Length2D A3  { get; } = new Length2D(new Length(297, LengthUnit.Millimeter), new Length(420, LengthUnit.Millimeter));
        public static Length2D A4  { get; } = new Length2D(new Length(210, LengthUnit.Millimeter), new Length(297, LengthUnit.Millimeter));
        public static Length2D A5  { get; } = new Length2D(new Length(148, LengthUnit.Millimeter), new Length(210, LengthUnit.Millimeter));
        public static Length2D A6  { get; } = new Length2D(new Length(105, LengthUnit.Millimeter), new Length(148, LengthUnit.Millimeter));
        public static Length2D A7  { get; } = new Length2D(new Length( 74, LengthUnit.Millimeter), new Length(105, LengthUnit.Millimeter));
        public static Length2D A8  { get; } = new Length2D(new Length( 52, LengthUnit.Millimeter), new Length( 74, LengthUnit.Millimeter));
        public static Length2D A9  { get; } = new Length2D(new Length( 37, LengthUnit.Millimeter), new Length( 52, LengthUnit.Millimeter));
        public static Length2D A10 { get; } = new Length2D(new Length( 26, LengthUnit.Millimeter), new Length( 37, LengthUnit.Millimeter));

        /// <summary>
        /// ISO 216 B series, also portrait in whole millimetres; from B0 at 1000 × 1414, each later
        /// size again halves the longer side.
        /// </summary>
        public static Length2D B0  { get; } = new Length2D(new Length(1000, LengthUnit.Millimeter), new Length(1414, LengthUnit.Millimeter));
        public static Length2D B1  { get; } = new Length2D(new Length( 707, LengthUnit.Millimeter), new Length(1000, LengthUnit.Millimeter));
        public static Length2D B2  { get; } = new Length2D(new Length( 500, LengthUnit.Millimeter), new Length( 707, LengthUnit.Millimeter));
        public static Length2D B3  { get; } = new Length2D(new Length( 353, LengthUnit.Millimeter), new Length( 500, LengthUnit.Millimeter));
        public static Length2D B4  { get; } = new Length2D(new Length( 250, LengthUnit.Millimeter), new Length( 353, LengthUnit.Millimeter));
        public static Length2D B5  { get; } = new Length2D(new Length( 176, LengthUnit.Millimeter), new Length( 250, LengthUnit.Millimeter));
        public static Length2D B6  { get; } = new Length2D(new Length( 125, LengthUnit.Millimeter), new Length( 176, LengthUnit.Millimeter));
        public static Length2D B7  { get; } = new Length2D(new Length(  88, LengthUnit.Millimeter), new Length( 125, LengthUnit.Millimeter));
        public static Length2D B8  { get; } = new Length2D(new Length(  62, LengthUnit.Millimeter), new Length(  88, LengthUnit.Millimeter));
        public static Length2D B9  { get; } = new Length2D(new Length(  44, LengthUnit.Millimeter), new Length(  62, LengthUnit.Millimeter));
        public static Length2D B10 { get; } = new Length2D(new Length(  31, LengthUnit.Millimeter), new Length(  44, LengthUnit.Millimeter));

        /// <summary>
        /// C series, laid out and halved the same way; C4's long side of 324 halves to C5's short
        /// side of 162.
        /// </summary>
        public static Length2D C0  { get; } = new Length2D(new Length( 917, LengthUnit.Millimeter), new Length(1297, LengthUnit.Millimeter));
        public static Length2D C1  { get; } = new Length2D(new Length( 648, LengthUnit.Millimeter), new Length( 917, LengthUnit.Millimeter));
        public static Length2D C2  { get; } = new Length2D(new Length( 458, LengthUnit.Millimeter), new Length( 648, LengthUnit.Millimeter));
        public static Length2D C3  { get; } = new Length2D(new Length( 324, LengthUnit.Millimeter), new Length( 458, LengthUnit.Millimeter));
        public static Length2D C4  { get; } = new Length2D(new Length( 229, LengthUnit.Millimeter), new Length( 324, LengthUnit.Millimeter));
        public static Length2D C5  { get; } = new Length2D(new Length( 162, LengthUnit.Millimeter), new Length( 229, LengthUnit.Millimeter));
        public static Length2D C6  { get; } = new Length2D(new Length( 114, LengthUnit.Millimeter), new Length( 162, LengthUnit.Millimeter));
        public static Length2D C7  { get; } = new Length2D(new Length(  81, LengthUnit.Millimeter), new Length( 114, LengthUnit.Millimeter));
        public static Length2D C8  { get; } = new Length2D(new Length(  57, LengthUnit.Millimeter), new Length(  81, LengthUnit.Millimeter));
        public static Length2D C9  { get; } = new Length2D(new Length(  40, LengthUnit.Millimeter), new Length(  57, LengthUnit.Millimeter));
        public static Length2D C10 { get; } = new Length2D(new Length(  28, LengthUnit.Millimeter), new Length(  40, LengthUnit.Millimeter));

        /// <summary>
        /// D0 to D7 follow the same portrait layout and halving, starting from 771 × 1091 mm.
        /// </summary>
        public static Length2D D0  { get; } = new Length2D(new Length( 771, LengthUnit.Millimeter), new Length(1091, LengthUnit.Millimeter));
        public static Length2D D1  { get; } = new Length2D(new Length( 545, LengthUnit.Millimeter), new Length( 771, LengthUnit.Millimeter));
        public static Length2D D2  { get; } = new Length2D(new Length( 385, LengthUnit.Millimeter), new Length( 545, LengthUnit.Millimeter));
        public static Length2D D3  { get; } = new Length2D(new Length( 272, LengthUnit.Millimeter), new Length( 385, LengthUnit.Millimeter));
        public static Length2D D4  { get; } = new Length2D(new Length( 192, LengthUnit.Millimeter), new Length( 272, LengthUnit.Millimeter));
        public static Length2D D5  { get; } = new Length2D(new Length( 136, LengthUnit.Millimeter), new Length( 192, LengthUnit.Millimeter));
        public static Length2D D6  { get; } = new Length2D(new Length(  96, LengthUnit.Millimeter), new Length( 136, LengthUnit.Millimeter));
        public static Length2D D7  { get; } = new Length2D(new Length(  68, LengthUnit.Millimeter), new Length(  96, LengthUnit.Millimeter));

        /// <summary>
        /// The horizontal component: a point's x coordinate or a size's width.
        /// </summary>
        public Length X { get; }
        public Length Y { get; }

        /// <summary>
        /// Chaining to this() zero-initialises the struct, so assigning the get-only
        /// auto-properties in the body meets the definite-assignment rules.
        /// </summary>
        public Length2D(Length x, Length y)
            : this()
        {
            X = x;
            Y = y;
        }

        /// <summary>
        /// Both values take the same unit; to mix units, use the Length overload.
        /// </summary>
        public Length2D(double x, double y, LengthUnit unit)
            : this(new Length(x, unit), new Length(y, unit))
        {
        }

        /// <summary>
        /// Shorthand factories, one per LengthUnit, each giving both values in that unit.
        /// </summary>
        public static Length2D FromMillimeter(double x, double y) => new Length2D(x, y, LengthUnit.Millimeter);
        public static Length2D FromInch(double x, double y) => new Length2D(x, y, LengthUnit.Inch);
        public static Length2D FromDocument(double x, double y) => new Length2D(x, y, LengthUnit.Document);
        public static Length2D FromPoint(double x, double y) => new Length2D(x, y, LengthUnit.Point);
        public static Length2D FromTwip(double x, double y) => new Length2D(x, y, LengthUnit.Twip);

        /// <summary>
        /// Value equality through Equals, which compares X and Y with Length's ==.
        /// </summary>
        public static bool operator ==(Length2D point1, Length2D point2) => point1.Equals(point2);
        public static bool operator !=(Length2D point1, Length2D point2) => !(point1 == point2);

        /// <summary>
        /// Works component by component. Subtracting a top-left corner from a bottom-right one
        /// gives a size, which Rectangle.CreateFrom relies on.
        /// </summary>
        public static Length2D operator +(Length2D summand1, Length2D summand2) => new Length2D(summand1.X + summand2.X, summand1.Y + summand2.Y);
        public static Length2D operator -(Length2D minuend, Length2D subtraend) => new Length2D(minuend.X - subtraend.X, minuend.Y - subtraend.Y);
        /// <summary>
        /// Scales both components. The reversed overload below only swaps the operands, so 2 * p
        /// and p * 2 agree.
        /// </summary>
        public static Length2D operator *(double factor, Length2D length2D) => new Length2D(factor * length2D.X, factor * length2D.Y);
        public static Length2D operator *(Length2D length2D, double factor) => factor * length2D;
        /// <summary>
        /// A zero divisor throws ArithmeticException. Otherwise it multiplies by the reciprocal:
        /// (10 mm, 4 mm) / 4 becomes 0.25 * (10 mm, 4 mm) = (2.5 mm, 1 mm).
        /// </summary>
        public static Length2D operator /(Length2D length2D, double divisor)
        {
            if (divisor == 0)
            {
                throw new ArithmeticException("Divison by zero is prohibited");
            }
            return 1.0 / divisor * length2D;
        }

        /// <summary>
        /// Returns a moved copy; the struct itself is never changed.
        /// </summary>
        public Length2D Translate(Length dx, Length dy) => new Length2D(X + dx, Y + dy);

        public Length2D TranslateX(Length delta) => new Length2D(X + delta, Y);
        public Length2D TranslateY(Length delta) => new Length2D(X, Y + delta);

        /// <summary>
        /// Uses only the matching component of the delta, so TranslateX((3, 7)) moves by 3 along X
        /// and ignores the 7.
        /// </summary>
        public Length2D TranslateX(Length2D delta) => new Length2D(X + delta.X, Y);
        public Length2D TranslateY(Length2D delta) => new Length2D(X, Y + delta.Y);

        public override string ToString() => String.Format("({0}, {1})", X, Y);
        /// <summary>
        /// Only a boxed Length2D can be equal; null or any other type gives false.
        /// </summary>
        public override bool Equals(object obj) => obj is Length2D ? Equals((Length2D)obj) : false;
        /// <summary>
        /// Built from the same two components that Equals compares, so equal values hash alike.
        /// </summary>
        public override int GetHashCode() => X.GetHashCode() + 99923 * Y.GetHashCode();
        public bool Equals(Length2D other) => other.X == X && other.Y == Y;
    }
}
