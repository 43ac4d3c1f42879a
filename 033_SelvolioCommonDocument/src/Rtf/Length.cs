/*
 * Holds a length as a whole number of twips and converts to and from centimetres and pixels at the
 * edges, rounding up whenever a fractional twip would result. Arithmetic, ordering and equality
 * all work on the twip value alone, so two instances built from different units compare equal when
 * their twips match. The equality operators accept null on either side, while +, -, the ordering
 * operators, Max and Min reject null through ThrowIfNull.
 */
using System;

namespace Selvolio.Common.Document.Rtf
{
    public sealed class Length
    {
        /// <summary>
        /// The two factors are rounded reciprocals, so converting to twips and back rarely gives
        /// exactly the starting value.
        /// </summary>
        private const double _twipsPerCm = 566.929;
        private const double _cmPerTwip = 0.00176389;

        private int _valueInTwips;

        public int InTwips
        {
            get => _valueInTwips;
            set => _valueInTwips = value;
        }

        public double InCm
        {
            get => _valueInTwips * _cmPerTwip;
            // Ceiling rounds up to the next whole twip: 1 cm gives 566.929, stored as 567, which
            // reads back as about 1.0001 cm.
            set => _valueInTwips = (int) Math.Ceiling(value * _twipsPerCm);
        }

        public Length()
        {
            _valueInTwips = 0;
        }

        public static Length FromTwips(int valueInTwips)
        {
            return new Length {InTwips = valueInTwips};
        }

        public static Length FromCm(double valueInCm)
        {
            return new Length { InCm = valueInCm };
        }

        public static Length FromPixel(double valueInPixel, double dpi)
        {
            // 1440 twips make an inch, so the pixel count is turned into inches through dpi: 96
            // pixels at 96 dpi give 1440 twips.
            return FromTwips((int) Math.Ceiling(valueInPixel * 1440 / dpi));
        }

        public static double TwiptsToCM(double valueInTwips)
        {
            return valueInTwips * _cmPerTwip;
        }

        public static int CmToTwips(double valueInCm)
        {
            return (int) Math.Ceiling(valueInCm * _twipsPerCm);
        }

        public override string ToString()
        {
            // Produces text like "567 twips (1.0001 cm)", with the centimetre value shown to four
            // decimals.
            return $"{this.InTwips} twips ({this.InCm:0.0000} cm)";
        }

        /// <summary>
        /// Both operands must be non-null; the result is a new instance and neither operand is
        /// changed.
        /// </summary>
        public static Length operator +(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return new Length
            {
                InTwips = l1.InTwips + l2.InTwips
            };
        }

        public static Length operator -(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return new Length
            {
                InTwips = l1.InTwips - l2.InTwips
            };
        }

        /// <summary>
        /// Compares by twip value rather than by reference, so two separate instances holding 567
        /// twips are equal.
        /// </summary>
        public static bool operator ==(Length l1, Length l2)
        {
            // If both are null then they are the same object
            if (l1 is null && l2 is null)
            {
                return true;
            }

            // If one is null and the other not then they are not the same object
            if (l1 is null || l2 is null)
            {
                return false;
            }

            return l1.InTwips == l2.InTwips;
        }

        public static bool operator !=(Length l1, Length l2)
        {
            return !(l1 == l2);
        }

        public static bool operator <(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return l1.InTwips < l2.InTwips;
        }

        public static bool operator <=(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return l1.InTwips <= l2.InTwips;
        }

        public static bool operator >(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return l1.InTwips > l2.InTwips;
        }

        public static bool operator >=(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return l1.InTwips >= l2.InTwips;
        }

        /// <summary>
        /// On a tie the first argument is returned; the result is always one of the two given
        /// instances, not a new one.
        /// </summary>
        public static Length Max(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);
            return l1 >= l2 ? l1 : l2;
        }

        public static Length Min(Length l1, Length l2)
        {
            ThrowIfNull(l1, l2);

            return l1 <= l2 ? l1 : l2;
        }

        public bool Equals(Length other)
        {
            // The != here is the overloaded operator, so a null argument yields false instead of
            // throwing.
            return (other != null) && (this.InTwips == other.InTwips);
        }

        public override bool Equals(object other)
        {
            // Checks the exact runtime type before casting, so objects of any other type are
            // unequal instead of failing the cast.
            return (other != null) && (this.GetType() == other.GetType()) && Equals((Length)other);
        }

        public override int GetHashCode()
        {
            // Hashes only the twip value, which keeps it consistent with Equals: equal lengths
            // give equal hash codes.
            return this.InTwips.GetHashCode();
        }

        /// <summary>
        /// Throws at the first null element; a null or empty array passes without error.
        /// </summary>
        private static void ThrowIfNull(params Length[] lengths)
        {
            if (lengths != null && lengths.Length > 0)
            {
                foreach (var length in lengths)
                {
                    if (length is null)
                    {
                        throw new ArgumentNullException("Given Length is null");
                    }
                }
            }
        }
    }
}
