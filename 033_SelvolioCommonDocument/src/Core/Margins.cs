/*
 * Holds four mutable side lengths used as margins or padding around a rectangle. Horizontal,
 * Vertical and Size are recomputed on each read, so they follow later Set calls or property
 * writes. RectangleExtensions subtracts or adds these sums to shrink or grow a rectangle.
 */
namespace Selvolio.Common.Document.Core
{
    public class Margins
    {
        public Length Left { get; set; }

        public Length Top { get; set; }

        public Length Right { get; set; }

        public Length Bottom { get; set; }

        /// <summary>
        /// Left plus right: 10 mm and 15 mm give 25 mm of width taken up.
        /// </summary>
        public Length Horizontal { get { return Left + Right; } }

        public Length Vertical { get { return Top + Bottom; } }

        /// <summary>
        /// The total space the margins take as a Length2D: X is Horizontal and Y is Vertical.
        /// </summary>
        public Length2D Size
        {
            get { return new Length2D(Horizontal, Vertical); }
        }

        /// <summary>
        /// True only when all four sides equal Length.Zero; one non-zero side makes it false.
        /// </summary>
        public bool IsZero
        {
            get 
            {
                return (Left == Length.Zero)
                    && (Top == Length.Zero)
                    && (Right == Length.Zero)
                    && (Bottom == Length.Zero);
            }
        }

        public Margins(Length left, Length top, Length right, Length bottom)
        {
            Left = left;
            Right = right;
            Top = top;
            Bottom = bottom;
        }

        public Margins(Length length)
           : this(length, length, length, length)
        {
        }

        /// <summary>
        /// Two-value form: the first value sets both left and right, the second sets top and
        /// bottom.
        /// </summary>
        public Margins(Length leftRight, Length topBottom)
            : this(leftRight, topBottom, leftRight, topBottom)
        {
        }

        /// <summary>
        /// A new Margins starts at zero on every side.
        /// </summary>
        public Margins()
            : this(Length.Zero)
        {
        }

        public override string ToString()
        {
            return string.Format("(L: {0}, T: {1}, R: {2}, B: {3})", Left, Top, Right, Bottom);
        }

        public void Set(Length forAll)
        {
            Left = forAll;
            Right = forAll;
            Top = forAll;
            Bottom = forAll;
        }

        public void Set(Length leftRight, Length topBottom)
        {
            Left = leftRight;
            Right = leftRight;
            Top = topBottom;
            Bottom = topBottom;
        }

        public void Set(Length left, Length top, Length right, Length bottom)
        {
            Left = left;
            Top = top;
            Right = right;
            Bottom = bottom;
        }

        /// <summary>
        /// Copies all four sides from other, which must not be null.
        /// </summary>
        internal void AssignFrom(Margins other)
        {
            Left = other.Left;
            Top = other.Top;
            Right = other.Right;
            Bottom = other.Bottom;
        }

        /// <summary>
        /// Margins does not override Equals or ==, so those compare references. This static
        /// overload compares the sides instead: two nulls are equal, and exactly one null is
        /// unequal.
        /// </summary>
        public static bool Equals(Margins margins1, Margins margins2)
        {
            if ((margins1 == null) && (margins2 == null))
            {
                return true;
            }
            if ((margins1 == null) || (margins2 == null))
            {
                return false;
            }
            return (margins1.Left == margins2.Left) &&
                (margins1.Right == margins2.Right) &&
                (margins1.Top == margins2.Top) &&
                (margins1.Bottom == margins2.Bottom);
        }
    }
}
