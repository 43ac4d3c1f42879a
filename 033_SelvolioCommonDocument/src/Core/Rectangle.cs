/*
 * An immutable axis-aligned rectangle stored as a top-left corner plus width and height; every
 * edge and corner is derived from those three. Y grows downward, since Bottom is Top plus Height.
 * The GetChanged methods return moved copies, and RectangleExtensions builds margin, alignment and
 * bounding-box operations on top.
 */
namespace Selvolio.Common.Document.Core
{
    public sealed class Rectangle
    {
        public Length2D TopLeft { get; }

        public Length Width { get; }

        public Length Height { get; }

        public Length Left
        {
            get { return TopLeft.X; }
        }

        public Length Top
        {
            get { return TopLeft.Y; }
        }

        public Length Right
        {
            get { return Left + Width; }
        }

        public Length Bottom
        {
            get { return Top + Height; }
        }

        public Length2D TopRight
        {
            get { return TopLeft.TranslateX(Width); }
        }

        public Length2D BottomLeft
        {
            get { return TopLeft.TranslateY(Height); }
        }

        public Length2D BottomRight
        {
            get { return TopLeft.Translate(Width, Height); }
        }

        public Length2D Size
        {
            get { return new Length2D(Width, Height); }
        }

        /// <summary>
        /// Needs both sides to be zero: a 0 × 5 mm line is not empty.
        /// </summary>
        public bool IsEmpty
        {
            get { return Width == Length.Zero && Height == Length.Zero; }
        }

        public Rectangle(Length2D topLeft, Length width, Length height)
        {
            TopLeft = topLeft;
            Width = width;
            Height = height;
        }

        public Rectangle(Length topLeftX, Length topLeftY, Length width, Length height)
            : this(new Length2D(topLeftX, topLeftY), width, height)
        {
        }

        public Rectangle(Length2D topLeft, Length2D size)
            : this(topLeft, size.X, size.Y)
        {
        }

        /// <summary>
        /// Moves the top edge down by length while keeping the bottom: top 10, height 50 and length
        /// 5 give top 15 and height 45, with the bottom still at 60.
        /// </summary>
        public Rectangle GetChangedTop(Length length)
        {
            return new Rectangle(TopLeft.TranslateY(length), Width, Height - length);
        }

        /// <summary>
        /// Only extends downward; a negative length pulls the bottom up.
        /// </summary>
        public Rectangle GetChangedBottom(Length length)
        {
            return new Rectangle(TopLeft, Width, Height + length);
        }

        /// <summary>
        /// Like GetChangedTop but for the left edge, with the right edge staying put.
        /// </summary>
        public Rectangle GetChangedLeft(Length length)
        {
            return new Rectangle(TopLeft.TranslateX(length), Width - length, Height);
        }

        public Rectangle GetChangedRight(Length length)
        {
            return new Rectangle(TopLeft, Width + length, Height);
        }

        public static Rectangle Empty()
        {
            return Empty(Length2D.Zero);
        }

        public static Rectangle Empty(Length2D location)
        {
            return new Rectangle(location, Length2D.Zero);
        }

        /// <summary>
        /// The size is bottomRight minus topLeft. If bottomRight lies left of or above topLeft, the
        /// width or height comes out negative.
        /// </summary>
        public static Rectangle CreateFrom(Length2D topLeft, Length2D bottomRight)
        {
            return new Rectangle(topLeft, bottomRight - topLeft);
        }

        public override string ToString()
        {
            return string.Format("{0}; w: {1}, h: {2}", TopLeft, Width, Height);
        }
    }
}
